' Reads customer-related data through named stored procedures and returns it as XML, and also
' supplies a customer-ID sequence check and a business-rule validation pass. Each fetch puts its
' arguments into the shared colParam collection, runs the procedure with DAComCon.FuncSPRtnDS
' under the caller's unique id, and converts the whole DataSet with StrManip.FnDSToXML; colParam
' and DSobj are instance fields that every call replaces before use. In the array-returning
' fetches, element 0 is "-1" when the first table has rows (element 1 then holds the XML) and "0"
' otherwise, except the checksum lookup, which reverses these codes. Exceptions are rethrown to
' the caller rather than turned into status codes.
Option Explicit On
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBSFRW.FRW.TTSeqCreator
Imports THEMEPROCBSFRW.FRW.CBS_Config
Imports THEMEPROCBS.BRValidation

Namespace DAL_CustInfo
Public Class DAL_CustomerMob_Upt
    Dim P_strType As String
    Dim P_cnStr As String
    Dim ObjTHEMEPROCBS As New DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim cnSQL As New SqlConnection
    Dim cnOLE As New OleDbConnection
    Dim objErr As New ErrorHandler
    Dim drSqlRead As SqlDataReader
    Dim droleRead As OleDbDataReader
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim DSobj As DataSet
    Dim colResult() As Collection

    Private _ScrXmlSchema As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    Dim ObjTTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Dim StrRetValue As String
    Dim colnEntVar() As Collection
    Dim Result As Integer
    Dim strerrmsg As String
    Dim objxml As New clsXMLMessage
    Dim StrLclRet(2) As String
    Dim StrLclRtn(2) As String
    Dim intResult As Integer
    Dim dsup As New DataSet
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN
    Dim dss As DataSet
    Dim dsby As DataSet
    Dim objdss As DataSet
    Dim colParam As Collection
    Dim colparamname As Collection
    Dim ds As New DataSet
    Dim objseq As New DAComCon_SeqCreator
    Dim strlang As String
    Dim StrRet(2) As String
    Dim mode As String
    Dim objBr As New BRValidation.ClsBRValidation
    Dim strCrtdDtTime As String
    Private _ScrXmlCaption As String

    ''' <summary>
    ''' Passes the customer id as the only procedure parameter. Element 0 is "-1" only when table 0
    ''' exists and has at least one row, so an empty result and a missing table both give "0" with
    ''' element 1 left Nothing. strStatus(2) declares three elements, indexes 0 to 2, and element 2
    ''' is never set.
    ''' </summary>
    Public Function FNFetchEmpDep(ByVal uniqueid As String, ByVal strCusId As String) As String()
        Dim strStatus(2) As String
        Try
            colParam = New Collection()
            colParam.Add(strCusId)

            ' This new DataSet is replaced at once by the one FuncSPRtnDS returns.
            DSobj = New DataSet()
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFetchEmpDep", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strStatus(0) = "-1"
                    strStatus(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    strStatus(0) = "0"
                End If
            Else
                strStatus(0) = "0"
            End If
            Return strStatus
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same shape and status codes as FNFetchEmpDep; only the procedure name differs.
    ''' </summary>
    Public Function FNFetchQualification(ByVal uniqueid As String, ByVal strCusId As String) As String()
        Dim strStatus(2) As String
        Try
            colParam = New Collection()
            colParam.Add(strCusId)

            DSobj = New DataSet()
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFetchQualification", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strStatus(0) = "-1"
                    strStatus(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    strStatus(0) = "0"
                End If
            Else
                strStatus(0) = "0"
            End If
            Return strStatus
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same shape and status codes as FNFetchEmpDep, using the personal-details procedure.
    ''' </summary>
    Public Function FNFtchEmpPersonal(ByVal uniqueid As String, ByVal strCusId As String) As String()
        Dim strStatus(2) As String
        Try
            colParam = New Collection()
            colParam.Add(strCusId)

            DSobj = New DataSet()
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFtchEmpPersonal", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strStatus(0) = "-1"
                    strStatus(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    strStatus(0) = "0"
                End If
            Else
                strStatus(0) = "0"
            End If
            Return strStatus
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Calls the procedure with no parameter collection and converts whatever comes back without
    ''' checking tables or rows, so XML is returned even for an empty result. The value is also kept
    ''' in the StrRetValue field.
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
    ''' Same status pattern as the other single-customer fetches, using the language procedure.
    ''' </summary>
    Public Function FNFetchLang(ByVal uniqueid As String, ByVal strCusId As String) As String()
        Dim strStatus(2) As String
        Try
            colParam = New Collection()
            colParam.Add(strCusId)

            DSobj = New DataSet()
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sPAYFetchLangs", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strStatus(0) = "-1"
                    strStatus(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    strStatus(0) = "0"
                End If
            Else
                strStatus(0) = "0"
            End If
            Return strStatus
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Sends branch id then customer id, in that order, and returns the XML string directly rather
    ''' than a status array.
    ''' </summary>
    Public Function FuncCUS_sSelCusDetl(ByVal uniqueid As String, ByVal strBrId As String, ByVal strCusId As String) As String
        Try

            colParam = New Collection()
            colParam.Add(strBrId)
            colParam.Add(strCusId)
            DSobj = New DataSet()

            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCusDetl", colParam)
            ' When any table comes back, the procedure must supply at least six, because indexes 0
            ' to 5 are renamed unconditionally. The DataSet and table names are set before
            ' conversion; with no tables, the unnamed empty DataSet is still converted and
            ' returned.
            If DSobj.Tables.Count <> 0 Then
                DSobj.DataSetName = "DETAIL"
                DSobj.Tables(0).TableName = "CUS_tCusMst"
                DSobj.Tables(1).TableName = "CUS_tDependentDetl"
                DSobj.Tables(2).TableName = "CUS_tMemSubmittedId"
                DSobj.Tables(3).TableName = "CUS_tShrAcctMst"
                DSobj.Tables(4).TableName = "TBLCONTROL"
                DSobj.Tables(5).TableName = "CUS_tAcctCharges"
            End If
            Return ObjTTdll.FnDSToXML(DSobj)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Sends the checksum then the customer id. The codes are reversed from the fetches above: "0"
    ''' means a matching row was found and element 1 holds its XML, while "-1" means no table or no
    ''' rows.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            ' This local array shadows the StrRet field, so each call returns a fresh array.
            Dim StrRet(2) As String
            colParam = New Collection()
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSobj = New DataSet()
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRet(0) = "0"
                    StrRet(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    StrRet(0) = "-1"
                End If
            Else
                StrRet(0) = "-1"
            End If
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Parses the incoming XML into the shared ds DataSet and the colnEntVar entity collection. It
    ''' reads the menu id, operation tag, browser language, user id and date-time entity values,
    ''' re-serialises ds, and hands all of these to FnBrValidation, returning its array as is.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg, "")
            ' The parsed XML must yield at least one table; its name is kept in strTblName.
            strTblName = ds.Tables(0).TableName
            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            strxmlstring = ObjTTdll.FnDSToXML(ds)

            ' AllowOverride must be text that VB can convert to Boolean, such as "True", "False"
            ' or a number; other text raises InvalidCastException before validation runs. The
            ' returned array is also stored in the StrLclRet field.
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, CType(AllowOverride, Boolean), ScrXmlCaption, strCrtdDtTime, strCrtdBy)
            Return StrLclRet
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns a new array each call. On a "0" result, element 1 is empty.
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        ' Local array that shadows the field of the same name.
        Dim StrLclRet(2) As String
        Try
            DSobj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)

            ' Branch id is the only parameter; element 0 is "-1" with the XML when table 0 has
            ' rows, otherwise "0".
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
    ''' Checks a proposed customer id against the sequence named by strPurpose and returns the id to
    ''' use in element 1. Element 0 is "-1" on both branches; failures surface only as exceptions.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String

        Try
            With objseq
                Dim strCurrentValue As String
                Dim strNextValue As String

                ' An empty current value leads to initialising the sequence first. strCurrentValue
                ' is not re-read afterwards, so the comparison below still uses the empty string.
                strCurrentValue = objseq.GetCurrentValue(struniqueid, strPurpose)

                If strCurrentValue = "" Then
                    objseq.InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000")
                End If
                ' GetNextValue runs on every path, before the comparison decides which value is
                ' stored.
                strNextValue = objseq.GetNextValue(struniqueid, strPurpose)
                StrLclRet(0) = "-1"
                ' Worked case: if the current value is "1005" and CusID is "1005", SetNextValue is
                ' given "1005" and "1005" is returned. If CusID is "1004", SetNextValue is given
                ' strNextValue, and element 1 is the value read back afterwards.
                If CusID = strCurrentValue Then
                    objseq.SetNextValue(struniqueid, strCurrentValue, strPurpose)
                    StrLclRet(1) = strCurrentValue
                    Return StrLclRet
                Else
                    objseq.SetNextValue(struniqueid, strNextValue, strPurpose)
                    ' Element 1 is read back after the update, so it reflects what the sequence
                    ' now holds.
                    StrLclRet(1) = objseq.GetCurrentValue(struniqueid, strPurpose)
                    Return StrLclRet
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Adds a string column named ItmName to table 0 and stores ItmVal in row 0. Table 0 must exist
    ''' with at least one row, and the column must not already exist, since Columns.Add raises
    ''' DuplicateNameException. A Nothing ItmVal fails on ToString. The caller's DataSet is changed
    ''' in place, and the function returns Nothing.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
            Exit Function
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
End Namespace
