Imports WELNONO.DAL_CustInfo

''' <summary>Screen business rules through FnCheckChildApprvl.</summary>
Public Class RuleTests
    Public Sub New()
        ' The messages are deleted before the rules they refer to, so reruns start from the same
        ' two rules. Only rule 902 has 1 in the last column, and it is the one the override test
        ' lets pass.
        Exec("DELETE FROM SYS_tBRRuleMsg WHERE RuleID IN (901, 902); DELETE FROM SYS_tBRRule WHERE RuleID IN (901, 902);
              INSERT INTO SYS_tBRRule VALUES (901, 'TSTLOAN', 'A', 'EmpNo', 'REQ', 0), (902, 'TSTLOAN', 'A', 'Amount', 'NUM', 1);
              INSERT INTO SYS_tBRRuleMsg VALUES (901, 'en', 'Employee number is required'), (901, 'fr', 'Le matricule est obligatoire'),
                                                (902, 'en', 'Amount must be a number');")
    End Sub

    Private Shared Function Request(strLang As String, strRows As String) As String
        ' The menu TSTLOAN and operation A match the inserted rules, so both apply. The language
        ' tag chooses which message text is used.
        Return Message("<evMnuId>TSTLOAN</evMnuId><evOprtnTag>A</evOprtnTag><evUsrBrwLang>" & strLang & "</evUsrBrwLang><evUsrId>U1</evUsrId><evDateTime>2026-12-15</evDateTime>", strRows)
    End Function

    <Fact>
    Public Sub Submission_PassesOrFailsOnEveryRow()
        Dim strKey = Connect()
        ' Every row is checked. The second row has no Amount and still passes, so the number rule
        ' does not fail on a missing value. A pass gives "-1" with an empty second element.
        Dim strPass = New clsDAL_LoanMaster().FnCheckChildApprvl(strKey, Request("en", "<Loan><EmpNo>E1</EmpNo><Amount>500</Amount></Loan><Loan><EmpNo>E2</EmpNo></Loan>"), "False")
        Assert.Equal("-1", strPass(0))
        Assert.Equal("", strPass(1))
        Assert.Equal("-1", New clsDAL_Supplementary().FnCheckChildApprvl(strKey, Request("en", "<Loan><EmpNo>E1 &lt; E2</EmpNo><Amount>500</Amount></Loan>"), "False")(0))
        ' The fourth argument is put before each message as "House loan: ". Failures from
        ' different rows are joined, each in its own ERRMSG element.
        Dim strFail = New clsDAL_HouseLoan().FnCheckChildApprvl(strKey, Request("en", "<Loan><EmpNo>E1</EmpNo><Amount>500</Amount></Loan><Loan><Amount>x</Amount></Loan>"), "False", "House loan")
        Assert.Equal("0", strFail(0))
        Assert.Equal("<ERRMSG>House loan: Employee number is required</ERRMSG><ERRMSG>House loan: Amount must be a number</ERRMSG>", strFail(1))
    End Sub

    <Fact>
    Public Sub OverridableRule_PassesWhenOverrideIsAllowed()
        Dim strMsg = Request("en", "<Loan><EmpNo>E1</EmpNo><Amount>x</Amount></Loan>")
        ' With "True", a non-numeric amount passes, because its rule may be overridden.
        Assert.Equal("-1", New clsDAL_LoanMaster().FnCheckChildApprvl(Connect(), strMsg, "True")(0))
        Dim strNoAmount = Request("en", "<Loan><Amount>x</Amount></Loan>")
        Dim strRet = New clsDAL_LoanMaster().FnCheckChildApprvl(Connect(), strNoAmount, "True")
        Assert.Equal("0", strRet(0))
        ' The required-field rule still fails under override, and only its message is returned.
        Assert.Equal("<ERRMSG>Employee number is required</ERRMSG>", strRet(1))
    End Sub

    <Fact>
    Public Sub Messages_InTheUsersLanguage_ElseEnglish()
        Dim strRet = New clsDAL_LoanMaster().FnCheckChildApprvl(Connect(), Request("fr", "<Loan><Amount>x</Amount></Loan>"), "False")
        ' Rule 901 has a French text and is given in French. Rule 902 has only English, so its
        ' English message is used.
        Assert.Equal("<ERRMSG>Le matricule est obligatoire</ERRMSG><ERRMSG>Amount must be a number</ERRMSG>", strRet(1))
    End Sub
End Class
