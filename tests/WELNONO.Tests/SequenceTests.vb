Imports THEMEPROCBSFRW.FRW.TTSeqCreator
Imports WELNONO.DAL_CustInfo

''' <summary>Id sequences through FuncGenCusIDChk.</summary>
Public Class SequenceTests
    Public Sub New()
        ' Removing every TST sequence makes each test's first call start a fresh sequence.
        Exec("DELETE FROM SYS_tSeqCreator WHERE Purpose LIKE 'TST%'")
    End Sub

    <Fact>
    Public Sub FirstCall_SetsUpAndAdvances_ThenAdvancesByStep()
        Dim strKey = Connect()
        Dim objDal As New clsDAL_TransactionEntry()
        objDal.Fn_sSelBrName(strKey, "B999")
        Dim strFirst = objDal.FuncGenCusIDChk(strKey, "new", "TSTA")
        Assert.Equal({"-1", "1", Nothing}, strFirst)
        ' A different class continues the same purpose with "2", so the count is kept per purpose,
        ' not per instance.
        Assert.Equal("2", New clsDAL_LoanMaster().FuncGenCusIDChk(strKey, "new", "TSTA")(1))
        objDal.FuncGenCusIDChk(strKey, "new", "TSTA")
        ' The array returned by the first call is unchanged by later calls.
        Assert.Equal("1", strFirst(1))
    End Sub

    <Fact>
    Public Sub CurrentId_DoesNotAdvance()
        Dim strKey = Connect()
        Dim objDal As New clsDAL_MedBenefit()
        Assert.Equal("1", objDal.FuncGenCusIDChk(strKey, "new", "TSTB")(1))
        ' Passing an existing id instead of "new" returns that id without advancing the sequence,
        ' as GetCurrentValue confirms.
        Assert.Equal({"-1", "1", Nothing}, objDal.FuncGenCusIDChk(strKey, "1", "TSTB"))
        Assert.Equal("1", New DAComCon_SeqCreator().GetCurrentValue(strKey, "TSTB"))
    End Sub

    <Fact>
    Public Sub Purposes_KeptApart()
        Dim strKey = Connect()
        Dim objDal As New clsDAL_HouseLoan()
        objDal.FuncGenCusIDChk(strKey, "new", "TSTC")
        objDal.FuncGenCusIDChk(strKey, "new", "TSTC")
        Assert.Equal("1", objDal.FuncGenCusIDChk(strKey, "new", "TSTD")(1))
        Dim objSeq As New DAComCon_SeqCreator()
        Assert.Equal("2", objSeq.GetCurrentValue(strKey, "TSTC"))
        ' A purpose never set up gives an empty string, not an exception.
        Assert.Equal("", objSeq.GetCurrentValue(strKey, "TSTE"))
    End Sub

    <Fact>
    Public Sub Sequence_StopsAtItsLimit()
        Dim strKey = Connect()
        Dim objSeq As New DAComCon_SeqCreator()
        objSeq.InitializeSeqProperties(strKey, "TSTF", 5, 5, "10")
        ' GetNextValue is paired with SetNextValue to store the value and advance the sequence
        ' once.
        objSeq.SetNextValue(strKey, objSeq.GetNextValue(strKey, "TSTF"), "TSTF")
        Assert.Equal("10", objSeq.GetNextValue(strKey, "TSTF"))
        objSeq.SetNextValue(strKey, "10", "TSTF")
        ' Once the value "10", given as the last argument at setup, has been stored, asking for
        ' another value throws InvalidOperationException.
        Assert.Throws(Of InvalidOperationException)(Function() objSeq.GetNextValue(strKey, "TSTF"))
    End Sub
End Class
