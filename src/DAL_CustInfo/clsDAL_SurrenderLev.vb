' Wraps stored-procedure reads for customer, pay and branch screens, plus a sequence-based
' customer-id check and a business-rule validation pass. Most public functions put argument values
' into the shared colParam collection and run a named procedure through objTxn. FnChkAcctID and
' FnPayBillPost instead use a DAComCon they create after calling FuncCreateConnection. A non-empty
' first table is turned into XML, and a status string goes into element 0 of a three-element
' array. Fields such as DSobj and colParam are scratch space that each function reassigns before
' use, and every Catch block rethrows with a bare Throw so callers see the original exception and
' stack trace.
#Region "Options declaration"
Option Explicit On
Imports Microsoft.VisualBasic
#End Region

#Region "NameSpace Imports"
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports TTDal_Req = WELNONOFRW.FRW.WELNONODriver
Imports ttGen = WELNONOFRW.FRW.TTGeneral
Imports TTLog = WELNONOFRW.FRW.TTLogging
Imports TTTransErr = WELNONOFRW.FRW.TTTrnsErr
Imports WELNONOFRW.FRW
Imports WELNONO_GNL = WELNONO.WELNONOGEN
Imports TTQryExe = WELNONOFRW.FRW.TTQryExec.queryexecution
#End Region
'************************************************************************************
'Name             : clsDAL_SurrenderLev
'Created          : 07 Apr 2003
'History          :
'************************************************************************************
Namespace DAL_CustInfo
#Region "Entities"
#End Region
#Region "Class Definitions "
'*******************************************************************************************
Public Class clsDAL_SurrenderLev

    'Data members related to XML and DB
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private P_strType As String
    Dim P_cnStr As String
    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Dim cnSQL As New System.Data.SqlClient.SqlConnection
    Dim cnOLE As New System.Data.OleDb.OleDbConnection
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim drSqlRead As System.Data.SqlClient.SqlDataReader
    Dim droleRead As System.Data.OleDb.OleDbDataReader
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
#Region "Member variables"
    Dim DSobj As DataSet
    Dim colResult() As Collection
    Dim _ScrXmlSchema As String
    ''' <summary>
    ''' ObjTTdll and objTDll are both StrManip instances and are used interchangeably here to
    ''' serialise DataSets with FnDSToXML.
    ''' </summary>
    Dim ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim StrRetValue As String
    Dim colnEntVar() As Collection
    Dim Result As Integer
    Dim strerrmsg As String
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Most functions declare a local StrLclRet that shadows this field; only FnCheckChildApprvl
    ''' writes the field itself, so it keeps the last validation result.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim StrLclRtn(2) As String
    Dim intResult As Integer
    Dim dsup As New DataSet
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim objWELNONOGEN As New WELNONO_GNL.clsWELNONOGEN
    Dim dss, dsby As DataSet
    Dim objdss As DataSet
    Dim colParam As Collection
    Dim colparamname As Collection
    Dim ds As New DataSet
    ''' <summary>
    ''' Sequence helper used only by FuncGenCusIDChk to read, initialise and advance named
    ''' sequences.
    ''' </summary>
    Dim objseq As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
    Dim strlang As String
    Dim StrRet(2) As String
    Dim mode As String
    ''' <summary>
    ''' Business-rule validator used only by FnCheckChildApprvl.
    ''' </summary>
    Dim objBr As New WELNONO.BRValidation.ClsBRValidation
    Dim strCrtdDtTime As String
    Dim _ScrXmlCaption As String

#End Region
    ''' <summary>
    ''' Runs CUS_sConstIndividual with no parameters and returns the whole result set as XML; unlike
    ''' the array-returning functions there is no empty-result check and no status flag.
    ''' </summary>
    Public Function Fn_CUS_sConstIndividual(ByVal uniqueid As String) As String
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
    ''' Element 0 is "-1" when the first returned table has at least one row, with element 1 holding
    ''' the whole DataSet as XML. It is "0" when no table or no row comes back, leaving element 1 as
    ''' Nothing; element 2 is never set. For example, a Month and Year that match nothing give {"0",
    ''' Nothing, Nothing}.
    ''' </summary>
    Public Function FnCheckSSLDmd(ByVal uniqueid As String, ByVal Month As String, ByVal Year As String) As String()
        Dim StrLclRet(2) As String
        Try
            colParam = New Collection
            colparamname = New Collection
            ' colParam carries no names, so the order of these Add calls is the order in which the
            ' values are handed to the procedure: month, then year.
            colParam.Add(Month)
            colParam.Add(Year)
            ' The empty DataSet made here is replaced by the one FuncSPRtnDS returns on the next
            ' line.
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sChkPaySSLDmd", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrLclRet(0) = "-1"
                    StrLclRet(1) = objTDll.FnDSToXML(DSobj)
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
    ''' Builds its own DAComCon and calls FuncCreateConnection before running
    ''' PAY_sPayAcctValidations, instead of using the shared objTxn. It reports the same "-1"/"0"
    ''' status as FnCheckSSLDmd, with the XML in element 1 on "-1".
    ''' </summary>
    Public Function FnChkAcctID(ByVal uniqueid As String, ByVal Month As String, ByVal Year As String, ByVal StrBrID As String, ByVal StrDate As String) As String()
        Dim chCreConObj As TTDataAccess.FRW.TTDataAccess.DAComCon
        Dim blnRetValue As Boolean
        Dim StrLclRet(2) As String
        Try
            chCreConObj = New TTDataAccess.FRW.TTDataAccess.DAComCon
            Dim chStrConnStr As String
            Dim chIntConnTimeOut As String
            blnRetValue = chCreConObj.FuncCreateConnection(chStrConnStr, chIntConnTimeOut)
            colParam = New Collection
            colparamname = New Collection
            ' The names list the procedure's parameters in the same order as the values added to
            ' colParam below: month, year, branch id, business date.
            colparamname.Add("@p_Month")
            colparamname.Add("@p_Year")
            colparamname.Add("@P_BrID")
            colparamname.Add("@p_BusnDt")
            colParam.Add(Month)
            colParam.Add(Year)
            colParam.Add(StrBrID)
            colParam.Add(StrDate)
            DSobj = New DataSet
            DSobj = chCreConObj.FuncSPRtnDS(uniqueid, "PAY_sPayAcctValidations", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrLclRet(0) = "-1"
                    StrLclRet(1) = objTDll.FnDSToXML(DSobj)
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
    ''' Element 0 is "-1" when the first row's Msg column is "-1", and "0" for any other Msg value
    ''' or when no row comes back.
    ''' </summary>
    Public Function FnPayBillPost(ByVal uniqueid As String, ByVal StrbrID As String, ByVal StrMnth As String, ByVal StrYr As String, ByVal StrDate As String, ByVal StrUsrId As String) As String()
        Dim StrLclRet(2) As String
        Dim chCreConObj As TTDataAccess.FRW.TTDataAccess.DAComCon
        Dim blnRetValue As Boolean
        Try
            chCreConObj = New TTDataAccess.FRW.TTDataAccess.DAComCon
            Dim chStrConnStr As String
            Dim chIntConnTimeOut As String
            blnRetValue = chCreConObj.FuncCreateConnection(chStrConnStr, chIntConnTimeOut)
            colParam = New Collection
            colparamname = New Collection
            ' The parameter names follow the same order as the values added below, ending with the
            ' creating user.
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
            DSobj = New DataSet
            ' Only the Msg column of the first row is inspected, and no XML is produced, so
            ' element 1 stays Nothing on every path.
            DSobj = chCreConObj.FuncSPRtnDS(uniqueid, "PAY_sPayBillPosting_LON", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    ' Option Strict is not switched on in this file, so the Object taken from the
                    ' row is compared with "-1" through late binding.
                    If DSobj.Tables(0).Rows(0)("Msg") = "-1" Then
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
    ''' Values go in as employee number, year, month, unlike FnCheckPayProc's month-then-year order.
    ''' The status follows the same "-1"/"0" rule, with the XML in element 1.
    ''' </summary>
    Public Function FnFetchPayProc(ByVal uniqueid As String, ByVal Empno As String, ByVal Yr As String, ByVal Month As String) As String()
        Dim StrLclRet(2) As String
        Try
            colParam = New Collection
            colParam.Add(Empno)
            colParam.Add(Yr)
            colParam.Add(Month)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sGetPay", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrLclRet(0) = "-1"
                    StrLclRet(1) = objTDll.FnDSToXML(DSobj)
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
    ''' Yr is an Integer, so colParam holds it boxed as an Integer rather than as a string.
    ''' </summary>
    Public Function FnCheckPayProc(ByVal uniqueid As String, ByVal Month As String, ByVal Yr As Integer) As String()
        Dim StrLclRet(2) As String
        Try
            colParam = New Collection
            colParam.Add(Month)
            colParam.Add(Yr)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sChkProccess", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrLclRet(0) = "-1"
                    StrLclRet(1) = objTDll.FnDSToXML(DSobj)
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
    ''' The status is inverted compared with the pay lookups. A matching row yields "0" with the XML
    ''' in element 1, while no table or no row yields "-1". For example, a checksum with no row for
    ''' that customer returns {"-1", Nothing, Nothing}.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim StrLclRet(2) As String
            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrLclRet(0) = "0"
                    StrLclRet(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    StrLclRet(0) = "-1"
                End If
            Else
                StrLclRet(0) = "-1"
            End If
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Parses the incoming XML message and reads menu id, operation tag, browser language, user id
    ''' and date-time from the entity collection by their ev keys. It then re-serialises the parsed
    ''' DataSet and hands everything to FnBrValidation, returning that array unchanged.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg)
            ' Reads the first table straight after parsing, so a message that yields no table
            ' fails here, and the exception is rethrown.
            strTblName = ds.Tables(0).TableName
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            ' The parsed DataSet is serialised again instead of forwarding strXML, so
            ' FnBrValidation receives the data as it was parsed.
            strxmlstring = ObjTTdll.FnDSToXML(ds)
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, AllowOverride, ScrXmlCaption, strCrtdDtTime, strCrtdBy)
            Return StrLclRet

        Catch ex As Exception
            Throw
        End Try

    End Function


    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Follows the same "-1"/"0" convention as the pay lookups, but returns from inside each
    ''' branch. The branch id is the procedure's single parameter.
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Dim StrLclRet(2) As String
        'Function to execute query with the input value and return a dataset of values
        Try

            DSobj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)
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
    ''' Compares a candidate customer id with the sequence named by strPurpose and moves the
    ''' sequence on. Element 0 is "-1" on every return path, and element 1 carries a sequence value.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Dim strNextSeq As String
        Dim strCurSeq As String
        Try
            With objseq
                strCurSeq = .GetCurrentValue(struniqueid, strPurpose, "")
                ' When no current value exists, the sequence is initialised with the fixed
                ' arguments shown. strCurSeq is not re-read afterwards, so the comparison below
                ' still uses the value read before initialisation.
                If strCurSeq = "" Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000")
                End If

                ' The next value is fetched on both paths, although only the mismatch branch uses
                ' it.
                strNextSeq = .GetNextValue(struniqueid, strPurpose, "")
                StrLclRet(0) = "-1"
                ' Example: with a current value of "100007" and CusID "100007", the sequence is
                ' set to "100007" and that value is returned. With CusID "100006", the sequence is
                ' set to the fetched next value, and element 1 is whatever GetCurrentValue reports
                ' afterwards.
                If CusID = strCurSeq Then
                    .SetNextValue(struniqueid, strCurSeq, strPurpose, "", "")
                    StrLclRet(1) = strCurSeq
                    Return StrLclRet
                Else
                    .SetNextValue(struniqueid, strNextSeq, strPurpose, "", "")
                    ' On a mismatch, the current value after the update is returned in element 1.
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose, "")
                    Return StrLclRet
                End If
            End With
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Adds ItmName as a string column to the first table and writes ItmVal into that table's first
    ''' row. DSet therefore needs a table with at least one row and no existing column of that name,
    ''' or the Add or the row access throws; a Nothing ItmVal throws on ToString. Having no As
    ''' clause and no Return, it returns Nothing as Object.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
#End Region

End Namespace
