Imports WELNONO.DAL_CustInfo

''' <summary>The month's runs: each check finds nothing before its run and the run's rows after it.</summary>
Public Class RunTests
    Private ReadOnly strKey As String

    Public Sub New()
        LoadStaff()
        ' Each test reloads the staff rows and then opens its own connection key.
        strKey = Connect()
    End Sub

    <Fact>
    Public Sub InterestDemand_CheckedBeforeAndAfter()
        Dim objSSL As New clsDAL_SSLInt()
        ' The two checks differ in signature. The SSL check takes a date, a month and an integer
        ' year, while the pay-process one takes month and year as strings.
        Assert.Equal("0", objSSL.FnCheckSSLDmd(strKey, "2026-11-01", "11", 2026)(0))
        Assert.Equal("0", New clsDAL_PayProcess().FnCheckSSLDmd(strKey, "11", "2026")(0))
        Dim strRun = objSSL.FnExecSSLDmd(strKey, "2026-11-01", "11", 2026)
        Assert.Equal("-1", strRun(0))
        ' The demand run returns the interest rows. The pay run in the next test deducts 2125 and
        ' 150 alongside the loans' instalments.
        Assert.Contains("<IntAmt>2125.00</IntAmt>", strRun(1))
        Assert.Contains("<IntAmt>150.00</IntAmt>", strRun(1))
        ' After the run, the SSL check and each of the four classes' checks must report "-1".
        Assert.Equal("-1", objSSL.FnCheckSSLDmd(strKey, "2026-11-01", "11", 2026)(0))
        For Each objDal As Object In {New clsDAL_PayProcess(), New clsDAL_FASExecution(), New clsDAL_SurrenderLev(), New clsDAL_LeaveCalculation()}
            Assert.Equal("-1", CType(objDal.FnCheckSSLDmd(strKey, "11", "2026"), String())(0))
        Next
    End Sub

    <Fact>
    Public Sub PayRun_ComputesPayAndRecoversLoans()
        Dim objPay As New clsDAL_PayProcess()
        Dim objRecovery As New clsDAL_LoanRecovery()
        Assert.Equal("0", objPay.FnCheckPayProc(strKey, "11", 2026)(0))
        Assert.Equal("0", objRecovery.FnCheckRecvProc(strKey, "11", 2026)(0))
        ' The demand run must come first, so its interest is there for the pay run to deduct; its
        ' return value is ignored.
        Call New clsDAL_SSLInt().FnExecSSLDmd(strKey, "2026-11-01", "11", 2026)
        Dim strRun = objPay.FnExecPayProc(strKey, "11", 2026)
        Assert.Equal("-1", strRun(0))
        ' E001: 39000 gross less 500 and the loans' 6000 + 2125 and 2000 + 150; E002: no loans.
        Assert.Contains("<NetPay>28225.00</NetPay>", strRun(1))
        Assert.Contains("<NetPay>32500.00</NetPay>", strRun(1))
        For Each objDal As Object In {New clsDAL_FASExecution(), New clsDAL_Supplementary(), New clsDAL_SurrenderLev()}
            Assert.Equal("-1", CType(objDal.FnCheckPayProc(strKey, "11", 2026), String())(0))
        Next
        ' This recovery check takes month and year as strings, while FnCheckRecvProc takes the
        ' year as an integer.
        Assert.Equal("-1", objRecovery.FnCheckPayPRoc(strKey, "11", "2026")(0))
        Assert.Contains("<Principal>2000.00</Principal>", objRecovery.FnCheckRecvProc(strKey, "11", 2026)(1))
        ' The check is specific to the month, so month 12 still shows no run.
        Assert.Equal("0", objPay.FnCheckPayProc(strKey, "12", 2026)(0))
    End Sub

    <Fact>
    Public Sub LeaveRun_MonthsBalances_AndATakenLeaveReducesTheBalance()
        Dim objCalc As New clsDAL_LeaveCalculation()
        Assert.Equal("0", objCalc.FnCheckPayProc(strKey, "3", 2026)(0))
        ' The leave run also takes a branch and a leave type, unlike the pay run.
        Dim strRun = objCalc.FnExecPayProc(strKey, "B001", "3", 2026, "CL")
        Assert.Equal("-1", strRun(0))
        Assert.Contains("<Balance>10.0</Balance>", strRun(1))
        Assert.Equal("-1", objCalc.FnCheckPayProc(strKey, "3", 2026)(0))

        Dim objLeave As New clsDAL_EmpLeave()
        Assert.Contains("<Balance>10.0</Balance>", objLeave.FnCalLvDays(strKey, "E001", "CL", "2026-03-01")(1))
        Exec("INSERT INTO SAM_tLeave VALUES ('LV2', 'E001', 'B001', 'CL', '2026-03-02', '2026-03-04', 3)")
        ' The inserted leave spans 3 days, so the balance worked out by a second class falls from
        ' 10.0 to 7.0.
        Assert.Contains("<Balance>7.0</Balance>", New clsDAL_EmpLFC().FnCalLvDays(strKey, "E001", "CL", "2026-03-05")(1))
        Assert.Equal("0", objLeave.FnCalLvDays(strKey, "E009", "CL", "2026-03-05")(0))
    End Sub

    <Fact>
    Public Sub LeaveChecks_CasualLeaveOnADate_PrivilegeLeaveAfterAYear()
        Dim objLeave As New clsDAL_EmpLeave()
        ' A result of "-1" on one date and "0" on the next depends on the casual-leave rows loaded
        ' by LoadStaff.
        Assert.Equal("-1", objLeave.FnChkCLLeave(strKey, "E001", "CL", "2026-02-11")(0))
        Assert.Equal("0", objLeave.FnChkCLLeave(strKey, "E001", "CL", "2026-02-12")(0))
        Assert.Equal("-1", objLeave.FnPLElgble(strKey, "E001", "PL", "2026-12-15")(0))
        Assert.Equal("0", objLeave.FnPLElgble(strKey, "E002", "PL", "2026-12-15")(0))
    End Sub

    <Fact>
    Public Sub Posting_AccountsThenBillsOnce()
        Dim objFas As New clsDAL_FASExecution()
        ' Before any pay run, both the account check and the posting report "0".
        Assert.Equal("0", objFas.FnChkAcctID(strKey, "11", "2026", "B001", "MonPos", "2026-11-30")(0))
        Assert.Equal("0", objFas.FnPayBillPost(strKey, "B001", "11", "2026", "MonPos", "2026-11-30", "U1")(0))
        Call New clsDAL_PayProcess().FnExecPayProc(strKey, "11", 2026)
        Assert.Contains("<AcctID>SB1002</AcctID>", objFas.FnChkAcctID(strKey, "11", "2026", "B001", "MonPos", "2026-11-30")(1))
        ' The supplementary and surrender classes take no posting-type argument.
        Assert.Equal("-1", New clsDAL_Supplementary().FnChkAcctID(strKey, "11", "2026", "B001", "2026-11-30")(0))
        Assert.Equal("-1", New clsDAL_SurrenderLev().FnChkAcctID(strKey, "11", "2026", "B001", "2026-11-30")(0))
        Assert.Equal("-1", New clsDAL_SurrenderLev().FnPayBillPost(strKey, "B001", "11", "2026", "2026-11-30", "U1")(0))
        Dim objSupl As New clsDAL_Supplementary()
        objSupl.Fn_sSelBrName(strKey, "B001")
        ' The whole array is compared, so its length of three and the Nothing in the last two
        ' elements are part of what is expected.
        Assert.Equal({"0", Nothing, Nothing}, objSupl.FnPayBillPost(strKey, "B001", "11", "2026", "2026-11-30", "U1"))
        Assert.Equal("-1", objFas.FnPayBillPost(strKey, "B001", "11", "2026", "SupPos", "2026-11-30", "U1")(0))
        ' A second SupPos posting for the same branch and month must give "0", so bills post only
        ' once.
        Assert.Equal("0", objFas.FnPayBillPost(strKey, "B001", "11", "2026", "SupPos", "2026-11-30", "U1")(0))
    End Sub

    <Fact>
    Public Sub SupplementaryCheck_ByTypeAndMonth()
        Dim objSupl As New clsDAL_Supplementary()
        ' FnCheckSupl takes the connection key last. Only the ARREAR type with its narration is
        ' found for the month.
        Assert.Equal("-1", objSupl.FnCheckSupl("E001", "", "B001", "11", 2026, "ARREAR", "DA arrear", strKey)(0))
        Assert.Equal("0", objSupl.FnCheckSupl("E001", "", "B001", "11", 2026, "BONUS", "", strKey)(0))
    End Sub
End Class
