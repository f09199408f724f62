' Calls named database routines through objTxn.FuncSPRtnDS for a monthly pay run:
' SAM_sChkPaySSLDmd, SAM_sGetPay and SAM_sChkProccess are read-only lookups. FnExecPayProc runs
' SAM_PayCalculatin and then re-runs SAM_sChkProccess, so its answer has the same shape as
' FnCheckPayProc's. Each lookup returns a three-slot array with a status in slot 0, the DataSet as
' XML in slot 1 and slot 2 unset. The checksum, branch-name, validation, sequence and
' column-assign methods have the same code as in clsDAL_PayMst. colParam, DSobj and ds are
' instance fields rewritten on every call, so an instance only holds its last call's state.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Math
Imports System.DateTime
Imports System.Data.SqlDbType
Namespace DAL_CustInfo
Public Class clsDAL_PayProcess
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim P_strType As String
    Dim P_cnStr As String
    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Dim cnSQL As New SqlConnection
    Dim cnOLE As New OleDb.OleDbConnection
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim drSqlRead As SqlDataReader
    Dim droleRead As OleDb.OleDbDataReader
    ''' <summary>
    ''' Every database call in this class goes through this one DAComCon instance.
    ''' </summary>
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim DSobj As DataSet
    Dim colResult() As Collection
    Dim _ScrXmlSchema As String

    Dim ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim StrRetValue As String
    Dim colnEntVar() As Collection
    Dim Result As Integer
    Dim strerrmsg As String
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' FnCheckChildApprvl overwrites this field, while Fn_sSelBrName and FuncGenCusIDChk use
    ''' same-named locals that hide it.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim StrLclRtn(2) As String
    Dim intResult As Integer
    Dim dsup As New DataSet
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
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
    Dim objBr As New WELNONO.BRValidation.ClsBRValidation
    Dim strCrtdDtTime As String
    Dim _ScrXmlCaption As String
    ''' <summary>
    ''' Takes no parameters and checks no tables or rows, so an empty result still becomes an XML
    ''' string. StrRetValue is overwritten each call.
    ''' </summary>
    Public Function Fn_CUS_sConstIndividual(ByVal uniqueid As String) As String
        Try
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sConstIndividual")
            StrRetValue = ObjTTdll.FnDSToXML(DSobj)
            Return StrRetValue
        Catch ex As Exception
            ' Rethrows the original exception unchanged.
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Month then Year, both as strings, are the routine's parameters. Slot 0 is "-1" with XML when
    ''' the first table has rows, and "0" otherwise.
    ''' </summary>
    Public Function FnCheckSSLDmd(ByVal uniqueid As String, ByVal Month As String, ByVal Year As String) As String()
        Try
            Dim Str(2) As String
            colParam = New Collection
            colParam.Add(Month)
            colParam.Add(Year)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sChkPaySSLDmd", colParam)
            ' Only Tables(0) decides the flag, but when it has rows the XML in slot 1 covers every
            ' table returned.
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    Str(0) = "-1"
                    Str(1) = objTDll.FnDSToXML(DSobj)
                Else
                    Str(0) = "0"
                End If
            Else
                Str(0) = "0"
            End If
            Return Str
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Parameters go in as Empno, Yr, Month. Collection preserves insertion order, so reordering
    ''' these Add calls changes what SAM_sGetPay receives. Yr is a string here but an Integer in
    ''' FnCheckPayProc and FnExecPayProc.
    ''' </summary>
    Public Function FnFetchPayProc(ByVal uniqueid As String, ByVal Empno As String, ByVal Yr As String, ByVal Month As String) As String()
        Try
            Dim Str(2) As String
            colParam = New Collection
            colParam.Add(Empno)
            colParam.Add(Yr)
            colParam.Add(Month)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sGetPay", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    Str(0) = "-1"
                    Str(1) = objTDll.FnDSToXML(DSobj)
                Else
                    Str(0) = "0"
                End If
            Else
                Str(0) = "0"
            End If
            Return Str
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Month and the Integer Yr go to SAM_sChkProccess. Rows in the first table mean "-1" with XML,
    ''' and no table or no rows means "0". FnExecPayProc repeats this same check after its
    ''' calculation.
    ''' </summary>
    Public Function FnCheckPayProc(ByVal uniqueid As String, ByVal Month As String, ByVal Yr As Integer) As String()
        Try
            Dim Str(2) As String
            colParam = New Collection
            colParam.Add(Month)
            colParam.Add(Yr)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sChkProccess", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    Str(0) = "-1"
                    Str(1) = objTDll.FnDSToXML(DSobj)
                Else
                    Str(0) = "0"
                End If
            Else
                Str(0) = "0"
            End If
            Return Str
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Runs the calculation first and the check second. If the calculation throws, the exception
    ''' propagates and the check never runs, so no status array is produced.
    ''' </summary>
    Public Function FnExecPayProc(ByVal uniqueid As String, ByVal Month As String, ByVal Yr As Integer) As String()
        Try
            Dim Str(2) As String
            colParam = New Collection
            colParam.Add(Month)
            colParam.Add(Yr)
            DSobj = New DataSet
            ' The calculation's DataSet lands in DSobj, but the returned flag and XML come only
            ' from the follow-up check. For example, a check returning a first table of three rows
            ' gives "-1" plus XML, and an empty check gives "0" even though the calculation ran
            ' without error.
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_PayCalculatin", colParam)
            Dim DSChk As DataSet = New DataSet
            ' The same colParam object feeds both calls, so both routines get Month and Yr in the
            ' same order. The Add calls must stay before the first call.
            DSChk = objTxn.FuncSPRtnDS(uniqueid, "SAM_sChkProccess", colParam)
            If DSChk.Tables.Count > 0 Then
                If DSChk.Tables(0).Rows.Count > 0 Then
                    Str(0) = "-1"
                    Str(1) = objTDll.FnDSToXML(DSChk)
                Else
                    Str(0) = "0"
                End If
            Else
                Str(0) = "0"
            End If
            Return Str
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Reversed flags: "0" with XML means a match was found, and "-1" means none was found. This is
    ''' the opposite of this class's other lookups.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim StrLclRes(2) As String
            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrLclRes(0) = "0"
                    StrLclRes(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    StrLclRes(0) = "-1"
                End If
            Else
                StrLclRes(0) = "-1"
            End If
            Return StrLclRes
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Parses strXML into colnEntVar and ds, pulls the screen, mode, language, user and date-time
    ''' entity values, then passes them with ds re-serialized, AllowOverride and the caption to
    ''' objBr.FnBrValidation.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, "", "")
            ' Throws if the parse leaves ds with no tables.
            strTblName = ds.Tables(0).TableName
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            strxmlstring = ObjTTdll.FnDSToXML(ds)
            ' The validator's array is returned as-is, so its size and flag meanings are whatever
            ' FnBrValidation sets.
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, AllowOverride, ScrXmlCaption, strCrtdDtTime, strCrtdBy)
            Return StrLclRet

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Plain get/set over _ScrXmlSchema.
    ''' </summary>
    Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Read slot 1 only when slot 0 is "-1".
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Dim StrLclRet(2) As String
        Try
            DSobj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)
            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)
            ' "<> 0" behaves like "> 0" here because counts cannot be negative.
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
    ''' Slot 0 is always "-1". Slot 1 holds the value left current for strPurpose, chosen by
    ''' comparing CusID with the value read on entry.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Try

            With objseq
                Dim strCurVal As String
                Dim strNxtVal As String
                strCurVal = .GetCurrentValue(struniqueid, strPurpose)
                ' A purpose with no current value is initialized with fixed arguments. strCurVal
                ' keeps its pre-initialization value for the comparison below.
                If strCurVal = "" Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000")
                End If
                strNxtVal = .GetNextValue(struniqueid, strPurpose)

                StrLclRet(0) = "-1"
                ' When CusID equals the current value, the sequence is reset to that value, which
                ' slot 1 returns.
                If CusID = strCurVal Then
                    .SetNextValue(struniqueid, strCurVal, strPurpose)
                    StrLclRet(1) = strCurVal
                    Return StrLclRet
                Else
                    ' The value GetNextValue returned is written back, and slot 1 is read fresh
                    ' from the sequence. With current "105" and CusID "200", slot 1 is whatever
                    ' GetCurrentValue reports after that write, not "105".
                    .SetNextValue(struniqueid, strNxtVal, strPurpose)
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose)
                    Return StrLclRet
                End If

            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Needs Tables(0) with at least one row. A column name already present makes Columns.Add throw
    ''' DuplicateNameException, and a Nothing ItmVal fails at ToString. With no return type, the
    ''' function returns Nothing as Object.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0)(ItmName) = ItmVal.ToString()
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
End Namespace
