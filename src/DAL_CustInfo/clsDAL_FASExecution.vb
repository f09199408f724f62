' Wraps stored-procedure calls for pay processing, pay-bill posting, checksum and branch lookups,
' rule validation and customer-ID sequencing, and turns each result into a string array. Most
' query methods fill the shared colParam collection, call FuncSPRtnDS, store the DataSet in the
' shared DSobj field, and serialize it to XML with FnDSToXML only when the first table has rows.
' Arrays built here have three slots: slot 0 holds a "-1" or "0" flag, slot 1 holds the XML or a
' value, and slot 2 stays Nothing. DSobj, colParam and the XML-parsing fields belong to the
' instance, so each call overwrites what the previous call left there. Each Catch rethrows with a
' bare Throw, which keeps the original stack trace.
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
Public Class clsDAL_FASExecution
    ''' <summary>
    ''' This and ObjTTdll are two separate StrManip instances, and the methods use either one only
    ''' to turn a DataSet into XML with FnDSToXML.
    ''' </summary>
    Dim objTDll As New StrManip
    Dim P_strType As String
    Dim P_cnStr As String
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim cnSQL As New SqlConnection
    Dim cnOLE As New OleDb.OleDbConnection
    Dim objErr As New ErrorHandler
    Dim drSqlRead As SqlDataReader
    Dim droleRead As OleDb.OleDbDataReader
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    ''' <summary>
    ''' Every query method assigns the DataSet returned by FuncSPRtnDS here, so after a call it
    ''' holds only that call's result until the next call on this instance.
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
    ''' <summary>
    ''' FnCheckChildApprvl replaces this instance-level array with the array from FnBrValidation.
    ''' Other methods declare a local array with the same name, which hides this field inside them.
    ''' </summary>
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
    ''' <summary>
    ''' Each parameterised query builds a new Collection here, so values from an earlier call never
    ''' carry over. The order of the Add calls is the order of the values handed to FuncSPRtnDS.
    ''' </summary>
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
    ''' Runs CUS_sConstIndividual with no parameters and returns the whole DataSet as one XML
    ''' string. It does not check for tables or rows, so an empty result still goes straight to
    ''' FnDSToXML.
    ''' </summary>
    Function Fn_CUS_sConstIndividual(ByVal uniqueid As String) As String
        Try
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sConstIndividual")
            StrRetValue = ObjTTdll.FnDSToXML(DSobj)
            Return StrRetValue
        Catch ex As Exception
            ' A bare Throw rethrows the same exception object, and the empty Finally adds no
            ' cleanup.
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Checks SAM_sChkPaySSLDmd for a month and year. Example: a first table with two rows gives
    ''' {"-1", xml, Nothing}, while no table or zero rows gives {"0", Nothing, Nothing}.
    ''' </summary>
    Public Function FnCheckSSLDmd(ByVal uniqueid As String, ByVal Month As String, ByVal Year As String) As String()
        Dim StrLclRt(2) As String
        Try
            colParam = New Collection
            colparamname = New Collection
            colParam.Add(Month)
            colParam.Add(Year)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sChkPaySSLDmd", colParam)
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
    ''' Creates its own DAComCon for this call instead of using the shared objTxn. It then runs
    ''' PAY_sPayAcctValidations with month, year, branch, posting type and business date, and sets
    ''' the flag by the same rows-found rule as FnCheckSSLDmd.
    ''' </summary>
    Public Function FnChkAcctID(ByVal uniqueid As String, ByVal Month As String, ByVal Year As String, ByVal StrBrID As String, ByVal StrPosttype As String, ByVal StrDate As String) As String()
        Dim StrLclRt(2) As String
        Try
            Dim Objresult As New TTDataAccess.FRW.TTDataAccess.DAComCon
            Dim Stdmsg As String
            Dim Scrnnam As String
            Dim Effdate As String
            Dim Err As String
            Dim Successfl As Boolean
            Dim Lngn As Boolean
            Successfl = Objresult.FuncCreateConnection(Err, Stdmsg)
            colParam = New Collection
            colparamname = New Collection
            colparamname.Add("@p_Month")
            colparamname.Add("@p_Year")
            colparamname.Add("@P_BrID")
            colparamname.Add("@p_PostType")
            colparamname.Add("@p_BusnDt")
            colParam.Add(Month)
            colParam.Add(Year)
            colParam.Add(StrBrID)
            colParam.Add(StrPosttype)
            colParam.Add(StrDate)
            DSobj = New DataSet
            DSobj = Objresult.FuncSPRtnDS(uniqueid, "PAY_sPayAcctValidations", colParam)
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
    ''' Posts the pay bill for one branch and period. Element 0 is "-1" when the first row's Msg
    ''' is "-1", else "0".
    ''' </summary>
    Function FnPayBillPost(ByVal uniqueid As String, ByVal StrbrID As String, ByVal StrMnth As String, ByVal StrYr As String, ByVal StrPostType As String, ByVal StrDate As String, ByVal StrUsrId As String) As String()
        Dim StrLclRet(2) As String
        Try
            Dim Objresult As New TTDataAccess.FRW.TTDataAccess.DAComCon
            Dim Stdmsg As String
            Dim Scrnnam As String
            Dim Effdate As String
            Dim Err As String
            Dim Successfl As Boolean
            Dim Lngn As Boolean
            Successfl = Objresult.FuncCreateConnection(Err, Stdmsg)
            colParam = New Collection
            colparamname = New Collection
            colparamname.Add("@p_Month")
            colparamname.Add("@p_Year")
            colparamname.Add("@P_BrID")
            colparamname.Add("@P_BUSNSDT")
            colparamname.Add("@P_CRTDBY")

            colParam.Add(StrMnth)
            colParam.Add(StrYr)
            colParam.Add(StrbrID)
            colParam.Add(StrDate)
            colParam.Add(StrUsrId)
            ' The posting type picks the procedure: "MonPos" runs PAY_sPayBillPosting_LON and
            ' "SupPos" runs PAY_sPayBillPosting_Supl. Both get the same five values in the order
            ' month, year, branch, date, user.
            If StrPostType = "MonPos" Then
                DSobj = New DataSet
                DSobj = Objresult.FuncSPRtnDS(uniqueid, "PAY_sPayBillPosting_LON", colParam)
            ElseIf StrPostType = "SupPos" Then
                DSobj = New DataSet
                DSobj = Objresult.FuncSPRtnDS(uniqueid, "PAY_sPayBillPosting_Supl", colParam)
            End If
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    ' Item returns Object, so this line compares the Msg value with the string
                    ' "-1" through late binding. If the first table has no Msg column, the lookup
                    ' throws and the Catch rethrows it.
                    If DSobj.Tables(0).Rows(0).Item("Msg") = "-1" Then
                        StrLclRet(0) = "-1"

                        Return StrLclRet
                    Else
                        StrLclRet(0) = "0"
                    End If
                Else
                    StrLclRet(0) = "0"
                End If
            Else
                StrLclRet(0) = "0"
            End If
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Fetches SAM_sGetPay rows for one employee. The values are added as employee, year, month,
    ''' which differs from the month-then-year order the other methods use.
    ''' </summary>
    Function FnFetchPayProc(ByVal uniqueid As String, ByVal Empno As String, ByVal Yr As String, ByVal Month As String) As String()
        Dim StrLclRt(2) As String
        Try
            colParam = New Collection
            colParam.Add(Empno)
            colParam.Add(Yr)
            colParam.Add(Month)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sGetPay", colParam)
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
    Function FnCheckPayProc(ByVal uniqueid As String, ByVal Month As String, ByVal Yr As Integer) As String()
        Dim StrLclRt(2) As String
        Try
            colParam = New Collection
            colParam.Add(Month)
            ' Yr is an Integer, so it goes into the collection as a boxed Integer, not as a string
            ' like the other values.
            colParam.Add(Yr)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sChkProccess", colParam)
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
    ''' The flags are reversed compared with the other lookups: rows found for the checksum and
    ''' customer ID give "0" plus the XML, and no rows give "-1".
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
    ''' Parses the incoming XML into the shared colnEntVar and ds fields and reads the menu ID,
    ''' operation tag, browser language, user ID and date-time from the entity collection. It
    ''' re-serializes the DataSet and returns FnBrValidation's array unchanged.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try

            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg, "")
            ' Reading Tables(0) throws when the parsed XML yields no table, and that error reaches
            ' the caller through the rethrow.
            strTblName = ds.Tables(0).TableName
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            ' ds is serialized again after parsing, so FnBrValidation gets the XML that StrManip
            ' produces, not the caller's original string.
            strxmlstring = ObjTTdll.FnDSToXML(ds)
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, AllowOverride, ScrXmlCaption, strCrtdDtTime, strCrtdBy, "", "")

            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' A simple get/set over _ScrXmlSchema with no validation.
    ''' </summary>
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
            ' The branch ID is the only value passed. A non-empty first table yields "-1" with the
            ' XML in slot 1.
            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)

            ' The "0" paths set only slot 0.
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
    ''' Curval is read before any initialization, so it keeps the value seen on entry even when
    ''' InitializeSeqProperties runs. GetNextValue is always called, but only the non-matching
    ''' branch passes its result to SetNextValue.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Try
            With objseq
                Dim Curval As String
                Dim Nextval As String
                Curval = .GetCurrentValue(struniqueid, strPurpose, "")
                If Curval = "" Then
                    ' Runs only when the sequence for strPurpose has no current value. It creates
                    ' the sequence with the fixed arguments shown before GetNextValue is
                    ' requested.
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000", "", "", "", "", "", 0, 0)
                End If
                Nextval = .GetNextValue(struniqueid, strPurpose, "")
                StrLclRet(0) = "-1"
                ' When CusID equals the current value, the next value is set to that same current
                ' value, which slot 1 returns. Otherwise the sequence moves to Nextval.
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
    ''' Adds a string column named ItmName to the first table and writes ItmVal into that table's
    ''' first row. This needs at least one table with at least one row, and an existing column with
    ''' the same name makes Columns.Add throw. No return value is set, so the function returns
    ''' Nothing.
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
