' Checks a branch through a stored procedure and keeps connection settings for a data-access
' class. FuncInitComp fills P_cnStr and P_strType from clsTHEMEPROCBS and sets the database type
' on a fresh DataAccess. FnSAM_sChkBrid sends one XML string to SAM_sChkBrid through objTxn under
' the caller's unique id and reads back the Result column. FnAssignToDS adds one string value as a
' new column of a DataSet's first row.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Math
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTUnAuthorized
Imports THEMEPROCBSFRW.FRW.TTDeveloper

Imports THEMEPROCBS.BRValidation

Namespace Loans_DAL

Public Class DAL_15GH_mst_Add

    Dim P_strType, P_cnStr, strerrmsg, StrRetValue, _ScrXmlSchema, _ScrXmlCaption As String
    Dim Result As Integer
    Dim StrLclRet(2), strUnAuth(2), StrRet(2) As String
    Dim strscreen, strCrtdBy, strCrtdDt, strMnuId, strOprn, strTblName As String
    Dim strxmlstring, IsHistory, strlang, mode As String
    Dim intResult As Integer
    Dim lngRows, lngCols, lngLoop As Long
    Dim p_Result As Integer
    Dim ObjTTdll As New StrManip
    Dim objtdll As New StrManip
    Dim ObjTHEMEPROCBS As New WELNONO.DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim cnSQL As New SqlConnection
    Dim cnOLE As New OleDbConnection
    Dim objErr As New ErrorHandler
    Dim drSqlRead As SqlClient.SqlDataReader
    Dim droleRead As OleDb.OleDbDataReader
    Dim objDB As New DataAccess
    Dim objTHEMEPROCBSGEN As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Dim objTxn As New DAComCon
    Dim objxml As New clsXMLMessage
    Dim objunauth As New TTUnAuthorized
    Dim objBr As New BRValidation.ClsBRValidation
    Dim dss As DataSet, dsup As New DataSet, ds As New DataSet, dsby, objdss, DSobj As DataSet, objds As New DataSet
    Dim colParam As New Collection, colparamname As New Collection
    Dim colResult() As Collection
    Dim colDisplay As New Collection
    Dim colnEntVar() As Collection

    ''' <summary>
    ''' Leaves objDB with the configured database type; until it runs both settings are Nothing.
    ''' </summary>
    Public Function FuncInitComp() As Object
        Try
            P_cnStr = ObjTHEMEPROCBS.GetCnStr
            P_strType = ObjTHEMEPROCBS.GetDBType
            objDB = New DataAccess
            objDB.propDBType = P_strType
        Catch
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Runs SAM_sChkBrid with strBRXML: "-1" in slot 0 when the branch that it names exists, else
    ''' "0". The same array comes back on every call, so slots 1 and 2 hold whatever earlier
    ''' calls left there.
    ''' </summary>
    Public Function FnSAM_sChkBrid(ByVal strUniqueID As String, ByVal strBRXML As String) As String()
        Try
            ' A fresh collection per call keeps parameters from earlier calls out of the procedure
            ' call.
            colParam = New Collection
            colParam.Add(strBRXML)
            ' FuncSPRtnDS gets the unique id, procedure name and parameter collection; the
            ' procedure's first table must carry a Result column.
            DSobj = objTxn.FuncSPRtnDS(strUniqueID, "SAM_sChkBrid", colParam)
            ' Reads only the first row; an empty result table throws, and the exception reaches
            ' the caller through the rethrow. The Object value is compared late-bound, so a stored
            ' -1 of any numeric type matches.
            If DSobj.Tables(0).Rows(0)("Result") = -1 Then
                StrLclRet(0) = "-1"
            Else
                StrLclRet(0) = "0"
            End If
            Return StrLclRet

        Catch
            Throw
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Adding a column that already exists throws, so each ItmName can go into a given DataSet only
    ''' once.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

End Class

End Namespace
