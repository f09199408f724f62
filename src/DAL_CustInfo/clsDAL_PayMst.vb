' Runs named database routines through objTxn.FuncSPRtnDS (SAM_sValidPay, SAM_sFetchPayMst,
' CUS_sSelCheckSum, SAM_sCOMBranchName and others) and turns each returned DataSet into XML with
' FnDSToXML. Five public methods return a three-slot string array with a status flag in slot 0,
' the XML in slot 1 and slot 2 left unset. FnCheckChildApprvl instead parses screen XML and hands
' it to objBr.FnBrValidation, and FuncGenCusIDChk works the objseq sequence kept for a given
' purpose. colParam, DSobj, ds and the parsed-value fields are instance fields that every call
' overwrites, so an instance only ever holds the state of its last call.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Math
Imports System.DateTime
Imports System.Data.SqlDbType
Namespace DAL_CustInfo
Public Class clsDAL_PayMst
    ''' <summary>
    ''' objTDll and ObjTTdll are two separate StrManip instances, and both are used only for
    ''' FnDSToXML.
    ''' </summary>
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim P_strType As String
    Dim P_cnStr As String
    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Dim cnSQL As New SqlConnection
    Dim cnOLE As New OleDb.OleDbConnection
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim drSqlRead As SqlDataReader
    Dim droleRead As OleDb.OleDbDataReader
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
    ''' FnCheckChildApprvl replaces this field, while Fn_sSelBrName and FuncGenCusIDChk declare
    ''' locals of the same name that hide it.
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
    ''' <summary>
    ''' The sequence helper that FuncGenCusIDChk alone uses.
    ''' </summary>
    Dim objseq As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
    Dim strlang As String
    Dim StrRet(2) As String
    Dim mode As String
    Dim objBr As New WELNONO.BRValidation.ClsBRValidation
    Dim strCrtdDtTime As String
    Dim _ScrXmlCaption As String
    ''' <summary>
    ''' EmpNo is the routine's only parameter. Slot 0 is "-1" with the whole DataSet as XML in slot
    ''' 1 when the first table has rows, and "0" with slot 1 left Nothing otherwise.
    ''' </summary>
    Public Function Fnvalidpay(ByVal uniqueid As String, ByVal EmpNo As String) As String()
        Try
            Dim Str(2) As String
            colParam = New Collection
            colParam.Add(EmpNo)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sValidPay", colParam)
            ' Only the first table is checked, so a DataSet whose first table is empty gives "0"
            ' even if later tables have rows.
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
            ' The bare Throw rethrows the original exception with its stack, so the Try adds no
            ' handling of its own.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Takes no parameters and does no table or row checks, so an empty result is still serialized.
    ''' It returns a plain string rather than a status array.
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
    ''' Empno goes in first and BranchID second. Since Collection keeps insertion order, swapping
    ''' these Add calls changes what the routine receives.
    ''' </summary>
    Public Function FnSelPayDetl(ByVal uniqueid As String, ByVal Empno As String, ByVal BranchID As String) As String()
        Try
            Dim Str(2) As String
            colParam = New Collection
            colParam.Add(Empno)
            colParam.Add(BranchID)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFetchPayMst", colParam)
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
    ''' The flags are reversed from the other lookups: "0" means rows were found (XML in slot 1),
    ''' and "-1" means nothing matched. Callers cannot share one check across these methods.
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
    ''' Parses strXML into colnEntVar and ds, then reads the menu id, operation tag, browser
    ''' language, user id and date-time entity values. It sends them with ds re-serialized,
    ''' AllowOverride and the caption to the validator.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, "", "")
            ' If the parse leaves ds without a table, Tables(0) throws before the validator is
            ' reached.
            strTblName = ds.Tables(0).TableName
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            strxmlstring = ObjTTdll.FnDSToXML(ds)
            ' The validator's array replaces the StrLclRet field.
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, AllowOverride, ScrXmlCaption, strCrtdDtTime, strCrtdBy)
            Return StrLclRet

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Plain get/set over _ScrXmlSchema with no checks.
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
    ''' Slot 1 is meaningful only when slot 0 is "-1".
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Dim StrLclRet(2) As String
        Try
            DSobj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)
            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)
            ' The "<> 0" tests give the same outcome as the "> 0" tests elsewhere, because counts
            ' are never negative.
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
    ''' Slot 0 is "-1" on every return. Slot 1 carries the sequence value that is left current for
    ''' strPurpose after CusID is compared with the value read on entry.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Try

            With objseq
                Dim strCurVal As String
                Dim strNxtVal As String
                strCurVal = .GetCurrentValue(struniqueid, strPurpose)
                ' strCurVal is not re-read after initializing, so the comparison below still uses
                ' the value read before InitializeSeqProperties ran.
                If strCurVal = "" Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000")
                End If
                strNxtVal = .GetNextValue(struniqueid, strPurpose)

                StrLclRet(0) = "-1"
                ' The sequence is set back to its current value, which slot 1 returns.
                If CusID = strCurVal Then
                    .SetNextValue(struniqueid, strCurVal, strPurpose)
                    StrLclRet(1) = strCurVal
                    Return StrLclRet
                Else
                    ' For example, if the current value was "105" and CusID is "105", the first
                    ' branch sets "105" back and returns it. If CusID is "200", whatever
                    ' GetNextValue returned is written, and slot 1 is whatever GetCurrentValue
                    ' then reports.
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
    ''' Adds a string column to the first table and fills it on the first row, so that table must
    ''' have at least one row. An existing column name makes Columns.Add throw
    ''' DuplicateNameException, and a Nothing ItmVal fails on ToString. With no return type, the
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
