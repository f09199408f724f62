Imports System.Reflection
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports WELNONO.CUS.DAL
Imports WELNONO.DAL_CustInfo
Imports WELNONO.DALCommon

''' <summary>
''' Checks data-access classes found by reflection, and a few single classes, against the test
''' database. No setup runs here, so every branch, customer and checksum row these tests expect must
''' already be in that database.
''' </summary>
Public Class CoreTests
    ''' <summary>
    ''' Takes every concrete type in a namespace starting "WELNONO." from the assembly that holds
    ''' clsDAL_LoanMaster, keeping only types with a public parameterless constructor so
    ''' Activator.CreateInstance can build each one. Being Shared ReadOnly, the list is built once
    ''' and reused by every test in the class.
    ''' </summary>
    Private Shared ReadOnly DalTypes As Type() = GetType(clsDAL_LoanMaster).Assembly.GetTypes().
        Where(Function(t) t.Namespace IsNot Nothing AndAlso t.Namespace.StartsWith("WELNONO.") AndAlso Not t.IsAbstract AndAlso t.GetConstructor(Type.EmptyTypes) IsNot Nothing).ToArray()

    <Fact>
    Public Sub InitComp_ReadsTheSettingsInEveryClass()
        Dim intCount = 0
        For Each t In DalTypes
            ' FnInitComp is tried first and FuncInitComp second. Type.EmptyTypes matches only a
            ' public parameterless overload, so a version that takes arguments is skipped.
            Dim init = If(t.GetMethod("FnInitComp", Type.EmptyTypes), t.GetMethod("FuncInitComp", Type.EmptyTypes))
            If init Is Nothing Then Continue For
            ' An exception inside the method comes back wrapped in a TargetInvocationException and
            ' fails the test. A class whose settings cannot be read therefore breaks the whole
            ' loop.
            init.Invoke(Activator.CreateInstance(t), Nothing)
            intCount += 1
        Next
        ' Exactly 38 classes must carry one of the two methods. Adding or removing such a method
        ' in any class changes this count and fails the test.
        Assert.Equal(38, intCount)
    End Sub

    <Fact>
    Public Sub BranchName_FoundAndNotFound_InEveryClass()
        Dim strKey = Connect()
        Dim intCount = 0
        For Each t In DalTypes
            ' Only the overload taking (connection key, branch id) as two strings is used.
            Dim fn = t.GetMethod("Fn_sSelBrName", {GetType(String), GetType(String)})
            If fn Is Nothing Then Continue For
            Dim objDal = Activator.CreateInstance(t)
            ' Invoke returns Object, and assigning it to String() compiles only with Option Strict
            ' Off. The first element is the status and the second is the rows as XML.
            Dim strFound As String() = fn.Invoke(objDal, {strKey, "B001"})
            Assert.Equal("-1", strFound(0))
            Assert.Contains("<BrName>Head Office</BrName>", strFound(1))
            ' An unknown branch must give "0" in the first element, the opposite of the "-1"
            ' expected for a found one.
            Assert.Equal("0", CType(fn.Invoke(objDal, {strKey, "B999"}), String())(0))
            intCount += 1
        Next
        Assert.Equal(38, intCount)
    End Sub

    <Fact>
    Public Sub ConstIndividual_ListsOnlyIndividualConstitutions()
        Dim strXml = New clsDAL_LoanMaster().Fn_CUS_sConstIndividual(Connect())
        Assert.Contains("<ConstName>Individual</ConstName>", strXml)
        Assert.Contains("<ConstName>Minor</ConstName>", strXml)
        ' DoesNotContain scans the whole XML string, so "Company" anywhere, even inside another
        ' field, fails the test.
        Assert.DoesNotContain("Company", strXml)
    End Sub

    <Fact>
    Public Sub CheckSum_ZeroWhenSavedBefore_MinusOneWhenNew()
        Dim strKey = Connect()
        Dim objDal As New clsDAL_CustomerMaster()
        ' The arguments are key, checksum, then customer id. Here a match gives "0" with the
        ' stored row, and an unmatched customer gives "-1", the reverse of the branch lookup
        ' above.
        Dim strFound = objDal.FuncCUS_sSelCheckSum(strKey, "9f2c7a", "C0001")
        Assert.Equal("0", strFound(0))
        Assert.Contains("<CheckSum>9f2c7a</CheckSum>", strFound(1))
        Assert.Equal("-1", objDal.FuncCUS_sSelCheckSum(strKey, "9f2c7a", "C0002")(0))
    End Sub

    <Fact>
    Public Sub CustomerDetails_SixNamedTables()
        Dim strXml = New clsDAL_CustomerMaster().FuncCUS_sSelCusDetl(Connect(), "B001", "C0001")
        Dim ds As New DataSet()
        ' With no schema, ReadXml infers one, so every column comes back as a String; that is why
        ' the values are read through CStr.
        ds.ReadXml(New IO.StringReader(strXml))
        ' The root element must be DETAIL, and each of the six tables must be reachable by its own
        ' element name, so renaming a table in the procedure's output breaks these lookups.
        Assert.Equal("DETAIL", ds.DataSetName)
        Assert.Equal("Asha Menon", CStr(ds.Tables("CUS_tCusMst").Rows(0)("CusName")))
        Assert.Equal(2, ds.Tables("CUS_tDependentDetl").Rows.Count)
        Assert.Equal("ABCDE1234F", CStr(ds.Tables("CUS_tMemSubmittedId").Rows(0)("IdNo")))
        Assert.Equal("SH0001", CStr(ds.Tables("CUS_tShrAcctMst").Rows(0)("AcctID")))
        Assert.Equal(1, ds.Tables("TBLCONTROL").Rows.Count)
        Assert.Equal("LEDGER", CStr(ds.Tables("CUS_tAcctCharges").Rows(0)("ChargeID")))
    End Sub

    <Fact>
    Public Sub SellerMaster_RenamedTable()
        Dim strXml = New clsDAL_Depreciation().FuncCUS_sUpdmst(Connect(), "B001", "S01")
        ' The rows must appear under the element FAM_tMasterCreation, so the method must name the
        ' table before it is written as XML.
        Assert.Contains("<FAM_tMasterCreation>", strXml)
        Assert.Contains("<SellerName>Office Supplies Ltd</SellerName>", strXml)
    End Sub

    <Fact>
    Public Sub CustomerLists_EachFromItsProcedure()
        Dim strKey = Connect()
        Dim objDal As New clsDAL_CusComFunctions()
        ' Unlike the lookups returning a status array, each list method takes only the key and
        ' returns the XML text itself.
        Assert.Contains("<CusName>Ravi Kumar</CusName>", objDal.FuncGetCusID(strKey))
        Assert.Contains("<AssetName>House</AssetName>", objDal.FuncGetAssets(strKey))
        Assert.Contains("<ConstituentName>Partner</ConstituentName>", objDal.FuncGetConstituents(strKey))
        Assert.Contains("<ConstName>Company</ConstName>", objDal.FuncGetConstitution(strKey))
        Assert.Contains("<IdName>Passport</IdName>", objDal.FuncGetIdentities(strKey))
        Assert.Contains("<InvName>Mutual Fund</InvName>", objDal.FuncPrefInvestments(strKey))
        Assert.Contains("<VehicleName>Car</VehicleName>", objDal.FuncGetVehicles(strKey))
    End Sub

    <Fact>
    Public Sub ImageUploadPath_FromTheDatabase()
        ' The path is compared exactly, so a trailing separator or different case in the stored
        ' value fails the test.
        Assert.Equal("/tmp/welnono-uploads", New DAL_Linkletter().FnGetImgUploadPath(Connect()))
    End Sub

    <Fact>
    Public Sub TagValues_SetThenGet()
        Dim objDal As New clsDAL_Constitution()
        ' An empty self-closing element is filled in place: the value "two" turns <c/> into
        ' <c>two</c>, and the rest of the string is kept as it was.
        Dim strXml = objDal.SetTagValue("<a><b>1</b><c/></a>", "c", "two")
        Assert.Equal("<a><b>1</b><c>two</c></a>", strXml)
        ' A second class must give the same result. Here it replaces the existing text of b,
        ' turning 1 into 3.
        Assert.Equal("<a><b>3</b><c>two</c></a>", New DAL_SalaryAccountLink().SetTagValue(strXml, "b", "3"))
        Assert.Equal("two", objDal.GetTagValue(strXml, "c"))
        ' A tag that is absent yields an empty string rather than an exception.
        Assert.Equal("", objDal.GetTagValue(strXml, "d"))
    End Sub

    <Fact>
    Public Sub Connections_UnknownOrMissingKey()
        Dim objCon As New DAComCon()
        ' A Nothing key with a Nothing connection string must return False rather than throw.
        Assert.False(objCon.FuncCreateConnection(Nothing, Nothing))
        ' The lambda form lets Assert.Throws catch the exception from a call that returns a value.
        ' A key never opened must raise InvalidOperationException.
        Assert.Throws(Of InvalidOperationException)(Function() objCon.FuncSPRtnDS("no-such-key", "CUS_sCOMAssets"))
        Dim strKey = Connect()
        ' Once closed, the key must be unusable; the next call throws just as it does for an
        ' unknown key.
        Assert.True(objCon.FuncCloseConnection(strKey))
        Assert.Throws(Of InvalidOperationException)(Function() objCon.FuncSPRtnDS(strKey, "CUS_sCOMAssets"))
    End Sub

    <Fact>
    Public Sub Procedures_TakeValuesByPosition_MissingOnesAsNull()
        Dim objCon As New DAComCon()
        Dim strKey = Connect()
        Dim colParam As New Collection()
        ' Values are matched to the procedure's parameters by their order in the Collection, not
        ' by name. Customer id first and checksum second finds no row.
        colParam.Add("C0001")
        colParam.Add("9f2c7a")
        Assert.Equal(0, objCon.FuncSPRtnDS(strKey, "CUS_sSelCheckSum", colParam).Tables(0).Rows.Count)
        colParam = New Collection()
        colParam.Add("9f2c7a")
        colParam.Add("C0001")
        ' Swapping the order to checksum then customer id finds the one stored row, so the
        ' procedure takes the checksum first.
        Assert.Equal(1, objCon.FuncSPRtnDS(strKey, "CUS_sSelCheckSum", colParam).Tables(0).Rows.Count)
        ' With no Collection passed at all, the call must still succeed and return an empty first
        ' table.
        Assert.Equal(0, objCon.FuncSPRtnDS(strKey, "SAM_sCOMBranchName").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub Message_RoundTrip()
        Dim objMsg As New clsXMLMessage()
        ' Coln, ds and strErr are filled by FuncGetXMLString through their ByRef parameters, so
        ' starting them as Nothing is enough.
        Dim Coln() As Collection = Nothing
        Dim ds As DataSet = Nothing
        Dim strErr As String = Nothing
        ' Both parts carry escaped characters, &amp; and &lt;, so the round trip must decode them
        ' and then encode them again correctly.
        Dim strXml = Message("<evUsrId>U1</evUsrId><evMnuId>M&amp;2</evMnuId>", "<Table><Name>A &lt; B</Name></Table>")
        Assert.Equal(-1, objMsg.FuncGetXMLString(strXml, Coln, ds, strErr))
        ' The message is rebuilt from the parsed collections and DataSet. Parsing it again must
        ' succeed, and the values checked below come from that second parse.
        Dim strBack = objMsg.FuncSetXMLString(Coln, ds, strErr)
        Assert.Equal(-1, objMsg.FuncGetXMLString(strBack, Coln, ds, strErr))
        Dim objGen As New WELNONO.WELNONOGEN.clsWELNONOGEN()
        Assert.Equal("M&2", objGen.FnRtnEntColValue(Coln, "evMnuId"))
        ' An entity tag missing from the message gives an empty string.
        Assert.Equal("", objGen.FnRtnEntColValue(Coln, "evUsrBrwLang"))
        Assert.Equal("A < B", CStr(ds.Tables("Table").Rows(0)("Name")))
        ' An unclosed root element must return 0 and leave a non-empty error text in strErr.
        Assert.Equal(0, objMsg.FuncGetXMLString("<Message>", Coln, ds, strErr))
        Assert.NotEqual("", strErr)
    End Sub
End Class
