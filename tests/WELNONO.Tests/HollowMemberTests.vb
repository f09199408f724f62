Imports WELNONO.CUS.DAL
Imports WELNONO.Loans_DAL

''' <summary>Customer relatives, lien and director checks; the loan masters' branch and agent checks.</summary>
Public Class HollowMemberTests
    <Fact>
    Public Sub Relatives_AndDirector_HoldOrNot()
        ' There is no setup here, so the customers, dependents and directors expected below must
        ' already be in the database.
        Dim strKey = Connect()
        Dim objDal As New clsDAL_CusComFunctions()
        Dim strRel = objDal.FuncHasRelatives(strKey, "C0001")
        Assert.Equal("-1", strRel(0))
        Assert.Contains("<DepName>Meera Menon</DepName>", strRel(1))
        Assert.Equal("0", objDal.FuncHasRelatives(strKey, "C0002")(0))
        ' Director status is the reverse of the relatives case: only C0002 must give "-1".
        Assert.Equal("-1", objDal.FuncIsDirector(strKey, "C0002")(0))
        Assert.Equal("0", objDal.FuncIsDirector(strKey, "C0001")(0))
    End Sub

    <Fact>
    Public Sub Lien_SetThenFound_ClearedThenNot()
        Dim strKey = Connect()
        Dim objDal As New clsDAL_CusComFunctions()
        ' The return value is ignored. Clearing first makes the test start with no lien, whatever
        ' an earlier run left behind.
        objDal.FuncClearLienDetl(strKey, "C0002")
        Assert.Equal("0", objDal.FuncIsMemHasLienMarked(strKey, "C0002")(0))
        Assert.Equal("-1", objDal.FuncSetLienDetl(strKey, "C0002")(0))
        Assert.Contains("<MemberNo>C0002</MemberNo>", objDal.FuncIsMemHasLienMarked(strKey, "C0002")(1))
        Assert.Equal("-1", objDal.FuncClearLienDetl(strKey, "C0002")(0))
        Assert.Equal("0", objDal.FuncIsMemHasLienMarked(strKey, "C0002")(0))
        ' Clearing when no lien is left must report "0", and so must setting a lien for an unknown
        ' member.
        Assert.Equal("0", objDal.FuncClearLienDetl(strKey, "C0002")(0))
        Assert.Equal("0", objDal.FuncSetLienDetl(strKey, "NOSUCH")(0))
    End Sub

    <Fact>
    Public Sub BranchCheck_InEveryLoanMaster()
        Dim strKey = Connect()
        ' Four unrelated classes are checked through late binding on Object, so each must expose
        ' FnSAM_sChkBrid with the same parameters and return shape.
        For Each objDal As Object In {New DAL_15GH_mst_Add(), New DAL_Nach_mst_Add(), New DAL_Servtax_mst_Add(), New DAL_FAMVechinsur()}
            ' The branch id is passed inside a NewDataSet/Table XML fragment, not as a plain
            ' string.
            Assert.Equal("-1", CType(objDal.FnSAM_sChkBrid(strKey, "<NewDataSet><Table><BrID>B001</BrID></Table></NewDataSet>"), String())(0))
            Assert.Equal("0", CType(objDal.FnSAM_sChkBrid(strKey, "<NewDataSet><Table><BrID>B999</BrID></Table></NewDataSet>"), String())(0))
        Next
    End Sub

    <Fact>
    Public Sub AgentCheck_MinusOneWhenNew_ZeroWithTheAgentWhenTaken()
        Dim strKey = Connect()
        Dim objDal As New DAL_FAMVechinsur()
        ' This check is inverted: an unused agent id gives "-1", and an id already taken gives "0"
        ' together with that agent's row.
        Assert.Equal("-1", objDal.FnSAM_sDSAChkExists(strKey, "<NewDataSet><Table><DSAID>DSA99</DSAID></Table></NewDataSet>")(0))
        Dim strTaken = objDal.FnSAM_sDSAChkExists(strKey, "<NewDataSet><Table><DSAID>DSA01</DSAID></Table></NewDataSet>")
        Assert.Equal("0", strTaken(0))
        Assert.Contains("<DSAName>Prime Loans Agency</DSAName>", strTaken(1))
    End Sub
End Class
