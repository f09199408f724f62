' Runs stored-procedure checks for staff loans: loan validity by employee and loan type, and
' house-loan details by employee and loan ID. It also has checksum, branch-name, rule-validation
' and customer-ID sequence helpers. Each query fills the shared colParam, calls FuncSPRtnDS on the
' shared objTxn, stores the DataSet in DSobj, and converts it to XML only when the first table has
' rows. Arrays built here have three slots: slot 0 is a "-1" or "0" flag and slot 1 holds the XML
' or a value.
Imports WELNONOFRW.FRW.TTDeveloper
Imports System.Xml
Imports System.Data.SqlClient
Imports TTDataAccess.FRW.TTDataAccess
Imports System.Web.UI.WebControls
Imports WELNONOFRW.FRW.TTAuditTrail.AuditTrail
Imports WELNONOFRW.FRW.TTErrorHandler
Imports System.Security.Cryptography
Imports WELNONOFRW.FRW.TTXMLMessage

Namespace DAL_CustInfo
''' <summary>
''' Data access for staff house-loan checks. It has the same helper methods and class-level fields as
''' clsDAL_FASExecution.
''' </summary>
Public Class clsDAL_HouseLoan
    Dim objTDll As New StrManip
    Dim P_strType As String
    Dim P_cnStr As String
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim cnSQL As New SqlConnection
    Dim cnOLE As New OleDb.OleDbConnection
    Dim objErr As New ErrorHandler
    Dim drSqlRead As SqlDataReader
    Dim droleRead As OleDb.OleDbDataReader
    ''' <summary>
    ''' Every query in this class uses this one DAComCon. No method here creates its own connection
    ''' object.
    ''' </summary>
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    ''' <summary>
    ''' Each query overwrites this field, so after a call it holds that call's DataSet until the
    ''' next call on this instance.
    ''' </summary>
    Dim DSobj As DataSet
    Dim colResult() As Collection
    Private _ScrXmlSchema As String
    Dim ObjTTdll As New StrManip
    Dim StrRetValue As String
    Dim colnEntVar() As Collection
    Private Result As Integer
    Dim strerrmsg As String

    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim StrLclRet(2) As String
    Dim StrLclRtn(2) As String
    Dim intResult As Integer
    Dim dsup As New DataSet
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Dim dss As DataSet
    Dim dsby As DataSet
    Dim objdss As DataSet
    Dim colParam As Collection
    Dim colparamname As Collection
	Dim ds As New DataSet
    Dim objseq As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
    Dim strlang As String
    Dim StrRet(2) As String
    Dim mode As String
    Dim objBr As New BRValidation.ClsBRValidation
    Dim strCrtdDtTime As String
    Dim _ScrXmlCaption As String
    ''' <summary>
    ''' Returns the parameterless CUS_sConstIndividual result as XML without checking for tables or
    ''' rows.
    ''' </summary>
    Function Fn_CUS_sConstIndividual(ByVal uniqueid As String) As String
        Try
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sConstIndividual")
            StrRetValue = ObjTTdll.FnDSToXML(DSobj)
            Return StrRetValue
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Example: SAM_sLoanValid returning one row for the employee and loan type gives {"-1", xml,
    ''' Nothing}, while an empty first table or no table gives {"0", Nothing, Nothing}.
    ''' </summary>
    Public Function Fnloanvalid(ByVal uniqueid As String, ByVal EmpNo As String, ByVal Loantype As String) As String()
        Dim StrLclRt(2) As String
        Try
            colParam = New Collection
            colParam.Add(EmpNo)
            colParam.Add(Loantype)
            DSobj = New DataSet
            ' The collection holds the employee number first and then the loan type, in the order
            ' they were added.
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sLoanValid", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrLclRt(0) = "-1"
                    StrLclRt(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrLclRt(0) = "0"
                End If
            Else
                StrLclRt(0) = "0"
            End If
            Return StrLclRt
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Uses the same rows-found rule as Fnloanvalid, keyed on employee number and loan ID against
    ''' SAM_sFtchHBL.
    ''' </summary>
    Function FnFetchHBLLoanDetl(ByVal uniqueid As String, ByVal EmpNo As String, ByVal LoanID As String) As String()
        Dim StrLclRt(2) As String
        Try
            colParam = New Collection
            colParam.Add(EmpNo)
            colParam.Add(LoanID)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFtchHBL", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrLclRt(0) = "-1"
                    StrLclRt(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrLclRt(0) = "0"
                End If
            Else
                StrLclRt(0) = "0"
            End If
            Return StrLclRt
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Uses the opposite flag convention: "0" with the XML when the checksum and customer ID match
    ''' rows, and "-1" when nothing comes back.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim StrLclret(2) As String
            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)

            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrLclret(0) = "0"
                    StrLclret(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    StrLclret(0) = "-1"
                End If
            Else
                StrLclret(0) = "-1"
            End If
            Return StrLclret
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Each call overwrites the shared ds, colnEntVar and entity-value fields. The method returns
    ''' the array from FnBrValidation unchanged, so the array's size and meaning come from that
    ''' method.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try

            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg, "")
            ' Throws if the parsed XML produced no table, because Tables(0) is read directly.
            strTblName = ds.Tables(0).TableName
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            strxmlstring = ObjTTdll.FnDSToXML(ds)
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, AllowOverride, ScrXmlCaption, strCrtdDtTime, strCrtdBy, "", "")

            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal schema As String)
            _ScrXmlSchema = schema
        End Set
    End Property
    'Function to get Branch Name by Passing BranchID
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Dim StrLclRet(2) As String
        Try
            DSobj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)
            ' Tables.Count and Rows.Count are tested with <> 0, which for a count means the same
            ' as the > 0 tests in the other methods.
            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)

            If DSobj.Tables.Count <> 0 Then
                If DSobj.Tables(0).Rows.Count <> 0 Then
                    StrLclRet(0) = "-1"
                    StrLclRet(1) = ObjTTdll.FnDSToXML(DSobj)
                    Return StrLclRet

                Else
                    StrLclRet(0) = "0"

                    Return StrLclRet
                End If
            Else
                StrLclRet(0) = "0"

                Return StrLclRet
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' When the sequence has no current value, InitializeSeqProperties is called first. A CusID
    ''' equal to the current value returns that value in slot 1. Any other CusID advances the
    ''' sequence and returns the new current value in slot 1.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Try
            With objseq
                Dim Curval As String
                Dim Nextval As String
                Curval = .GetCurrentValue(struniqueid, strPurpose, "")
                ' An empty string means no sequence exists yet for strPurpose, so the sequence is
                ' created before the next value is requested.
                If Curval = "" Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000", "", "", "", "", "", 0, 0)
                End If
                Nextval = .GetNextValue(struniqueid, strPurpose, "")
                StrLclRet(0) = "-1"
                If CusID = Curval Then
                    .SetNextValue(struniqueid, Curval, strPurpose, "", "")
                    StrLclRet(1) = Curval
                    Return StrLclRet
                Else
                    .SetNextValue(struniqueid, Nextval, strPurpose, "", "")
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose, "")
                    Return StrLclRet
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Table 0 needs at least one row and no existing column named ItmName; otherwise the error is
    ''' rethrown. The function sets no return value, so it returns Nothing.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0)(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
End Namespace
