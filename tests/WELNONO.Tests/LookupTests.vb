Imports WELNONO.DAL_CustInfo

''' <summary>Staff, leave, benefit, loan, pay and asset lookups: "-1" with the rows as XML, else "0".</summary>
Public Class LookupTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own connection key.
    ''' </summary>
    Private ReadOnly strKey As String

    Public Sub New()
        ' The staff rows are reloaded before the connection is opened, and this happens again for
        ' each test.
        LoadStaff()
        strKey = Connect()
    End Sub

    ''' <summary>
    ''' Both elements of the result are checked: the status must be "-1", and the row XML must
    ''' contain the given text.
    ''' </summary>
    Private Shared Sub Found(strRet As String(), strText As String)
        Assert.Equal("-1", strRet(0))
        Assert.Contains(strText, strRet(1))
    End Sub

    <Fact>
    Public Sub Staff_PersonalFamilyQualificationLanguage()
        ' The three classes are called late-bound through Object. The returned Object is passed to
        ' Found's String() parameter by an implicit conversion, which needs Option Strict Off.
        For Each objDal As Object In {New clsDAL_CustomerMaster(), New DAL_CDSCRecon(), New DAL_CustomerMob_Upt()}
            Found(objDal.FNFetchEmpDep(strKey, "E001"), "<DepName>Arun Nair</DepName>")
            Found(objDal.FNFetchQualification(strKey, "E001"), "<Qualification>B.Com</Qualification>")
            Found(objDal.FNFtchEmpPersonal(strKey, "E001"), "<EmpName>Priya Nair</EmpName>")
            Found(objDal.FNFetchLang(strKey, "E001"), "<LangName>Malayalam</LangName>")
            Assert.Equal("0", CType(objDal.FNFetchEmpDep(strKey, "E002"), String())(0))
        Next
    End Sub

    <Fact>
    Public Sub Staff_TransfersDeputationsAndCareer()
        Dim objDep As New clsDAL_DeputationDetl()
        Found(objDep.FnEmpDetl(strKey, "E001"), "<BrName>Head Office</BrName>")
        ' The deputation class's FnFetchtrans must return deputation rows only; the next line
        ' makes sure transfer T1 is absent.
        Found(objDep.FnFetchtrans(strKey, "E001"), "<TransID>D1</TransID>")
        Assert.DoesNotContain("<TransID>T1</TransID>", objDep.FnFetchtrans(strKey, "E001")(1))
        Found(New clsDAL_TransferDetl().FnFetchtrans(strKey, "E001"), "<TransID>T1</TransID>")
        ' The same method name gives different kinds of row in different classes. The transfer
        ' class's FnFetchtrans returns T1, while its FnFetchView returns deputation D1.
        Found(New clsDAL_TransferDetl().FnFetchView(strKey, "E001"), "<TransID>D1</TransID>")
        Assert.Equal("0", New clsDAL_TransferDetl().FnFetchtrans(strKey, "E002")(0))
        Dim objCareer As New clsDAL_EmpCareer()
        Found(objCareer.FnEmpPrvExp(strKey, "E001"), "<Employer>Canara Traders</Employer>")
        Found(objCareer.FnSelCareerDetl(strKey, "E001"), "<Designation>Clerk</Designation>")
        Found(objCareer.FnSelDeputation(strKey, "E001"), "<ToBrID>B002</ToBrID>")
        Found(New clsDAL_BrMaster().FnFetchBrMst(strKey, "B002"), "<BrName>City Branch</BrName>")
    End Sub

    <Fact>
    Public Sub Leave_Details()
        Found(New clsDAL_EmpLeave().FnSelLVDetl(strKey, "E001", "B001", "LV1"), "<Days>2.0</Days>")
        ' The lookup is keyed by employee, branch and leave id, so the same leave under another
        ' branch is not found.
        Assert.Equal("0", New clsDAL_EmpLeave().FnSelLVDetl(strKey, "E001", "B002", "LV1")(0))
    End Sub

    <Fact>
    Public Sub Benefits_IncrementsAreNotBenefits()
        For Each objDal As Object In {New clsDAL_EmpLFC(), New clsDAL_MonBenefit()}
            ' The increment rows come from FnFetchIncreDetl. FnSelBenefitDetl on the same benefit
            ' id must return the benefit without any increment dates.
            Found(objDal.FnFetchIncreDetl(strKey, "E001", "BF1"), "<IncrDt>")
            Dim strBenefit As String() = objDal.FnSelBenefitDetl(strKey, "E001", "BF1")
            Found(strBenefit, "<BfType>LFC</BfType>")
            Assert.DoesNotContain("<IncrDt>", strBenefit(1))
        Next
        Dim objPer As New clsDAL_PerBenefit()
        Found(objPer.FnSelmain(strKey, "E001", "PF1"), "<PfType>Medical</PfType>")
        Found(objPer.FnSelPRBenefitDetl(strKey, "E001", "PF1"), "<Item>Hospital</Item>")
        Found(objPer.FnSelTrainingDetl(strKey, "E001", "PF1"), "<Course>Leadership</Course>")
        Found(objPer.FnFetchBasic(strKey, "E001"), "<Basic>30000.00</Basic>")
        Assert.Equal("0", objPer.FnSelmain(strKey, "E001", "PF2")(0))
    End Sub

    <Fact>
    Public Sub Loans_RunningLoansOfAType()
        For Each objDal As Object In {New clsDAL_LoanMaster(), New clsDAL_HouseLoan()}
            ' Both loan classes must find E001's running HBL loan and nothing for E002.
            Found(objDal.Fnloanvalid(strKey, "E001", "HBL"), "<LoanID>L1</LoanID>")
            Assert.Equal("0", CType(objDal.Fnloanvalid(strKey, "E002", "HBL"), String())(0))
        Next
        Found(New clsDAL_LoanMaster().FnFetchLoanDetl(strKey, "E001", "L2"), "<LoanType>SSL</LoanType>")
        Found(New clsDAL_HouseLoan().FnFetchHBLLoanDetl(strKey, "E001", "L1"), "<EMI>6000.00</EMI>")
        Assert.Equal("0", New clsDAL_HouseLoan().FnFetchHBLLoanDetl(strKey, "E001", "L2")(0))
    End Sub

    <Fact>
    Public Sub Pay_MasterSupplementaryAndSalaryAccount()
        Dim objPay As New clsDAL_PayMst()
        Found(objPay.Fnvalidpay(strKey, "E002"), "<EmpNo>E002</EmpNo>")
        Assert.Equal("0", objPay.Fnvalidpay(strKey, "E009")(0))
        Found(objPay.FnSelPayDetl(strKey, "E001", "B001"), "<HRA>3000.00</HRA>")
        Dim objSupl As New clsDAL_SuplBillupdation()
        ' The two supplementary methods take their arguments in different orders. FnValidUpDate
        ' takes employee then branch, while FnFetchPayDetl takes branch then employee.
        Found(objSupl.FnValidUpDate(strKey, "E001", "B001", "2026", "11"), "<SupplType>ARREAR</SupplType>")
        Found(objSupl.FnFetchPayDetl(strKey, "B001", "E001", "2026", "11"), "<Narration>DA arrear</Narration>")
        Assert.Equal("0", objSupl.FnFetchPayDetl(strKey, "B001", "E001", "2026", "10")(0))
        Dim objLink As New DAL_SalaryAccountLink()
        Assert.Equal("-1", objLink.FnAcctExists(strKey, "B001", "E001", "SB")(0))
        Assert.Equal("0", objLink.FnAcctExists(strKey, "B001", "E001", "CA")(0))
    End Sub

    <Fact>
    Public Sub Pay_ProcessedPayOfAMonth()
        ' The VALUES list is positional, so it depends on the column order of SAM_tPayProcess. Its
        ' last value, 38500, equals 39000 less the 500 before it, and it is the net pay asserted
        ' below.
        Exec("INSERT INTO SAM_tPayProcess VALUES ('E001', 'B001', 10, 2026, 39000, 0, 500, 38500)")
        For Each objDal As Object In {New clsDAL_PayProcess(), New clsDAL_LeaveCalculation(), New clsDAL_FASExecution(), New clsDAL_Supplementary(), New clsDAL_SurrenderLev()}
            Found(objDal.FnFetchPayProc(strKey, "E001", "2026", "10"), "<NetPay>38500.00</NetPay>")
            ' Month "9" is written without a leading zero, and the row was inserted for month 10,
            ' so nothing is found.
            Assert.Equal("0", CType(objDal.FnFetchPayProc(strKey, "E001", "2026", "9"), String())(0))
        Next
        Dim objBill As New clsDAL_Billupdation()
        ' The bill-update class's FnValidUpDate takes branch, year and month with no employee,
        ' unlike the supplementary class's method of the same name.
        Found(objBill.FnValidUpDate(strKey, "B001", "2026", "10"), "<EmpNo>E001</EmpNo>")
        Found(objBill.FnFetchPayDetl(strKey, "B001", "E001", "2026", "10"), "<NetPay>38500.00</NetPay>")
        Assert.Equal("0", objBill.FnFetchPayDetl(strKey, "B001", "E002", "2026", "10")(0))
    End Sub

    <Fact>
    Public Sub Assets_SharesAndDividends()
        Found(New clsDAL_Depreciation().FnFetchBasic(strKey, "B001", "FA", "CHAIR01"), "<PurchaseDt>2024-04-01")
        Dim strShare = New DAL_ShareAccountInstance().FuncCUS_sSelShrAccInst(strKey, "B001", "SH", "SH0001")
        Found(strShare, "<CUS_tShrAcctMst>")
        Assert.Equal("0", New DAL_ShareAccountInstance().FuncCUS_sSelShrAccInst(strKey, "B001", "SH", "SH0009")(0))
        Dim ds As New DataSet()
        ' The dividend XML is read with an inferred schema, so the amounts come back as strings in
        ' the form "1000.00". The three tables are found by their element names.
        ds.ReadXml(New IO.StringReader(New ClsDal_DivCalc().FuncCUS_sSelCusDetl(strKey, "B001", "SH")))
        Assert.Equal("1000.00", CStr(ds.Tables("Cus_tDivcalc").Rows(0)("DivAmt")))
        Assert.Equal("2025", CStr(ds.Tables("Cus_tDivcalc_h").Rows(0)("Yr")))
        Assert.Equal("SH0001", CStr(ds.Tables("CUS_tShrAcctMst").Rows(0)("AcctID")))
    End Sub
End Class
