' Supplies the same setup and XML helpers for vehicle data access: FuncInitComp fills P_cnStr and
' P_strType from clsTHEMEPROCBS and gives a fresh DataAccess the database type, SetTagValue
' rewrites the contents of the first matching element and returns the whole document as text, and
' GetTagValue reads those contents back. FnAssignToDS writes a single value into row 0 of a
' DataSet's first table under a new string column. The XML helpers share no state; each call
' parses its input string anew.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Math
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTUnAuthorized
Imports THEMEPROCBSFRW.FRW.CBS_Config
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBS.BRValidation
Imports System.Xml
Namespace CUS.DAL
Public Class clsDAL_Vehicle

    Dim ObjTHEMEPROCBS As New WELNONO.DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim cnSQL As New SqlClient.SqlConnection
    Dim cnOLE As New OleDb.OleDbConnection
    Dim objErr As New ErrorHandler
    Dim objDB As New DataAccess
    Dim drSqlRead As SqlClient.SqlDataReader
    Dim droleRead As OleDb.OleDbDataReader
    Dim ObjTTdll As New StrManip
    Dim objtdll As New StrManip
    Dim objTxn As New DAComCon
    Dim objxml As New clsXMLMessage
    Dim objBr As New BRValidation.ClsBRValidation
    Dim objTHEMEPROCBSGEN As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Dim objunauth As New TTUnAuthorized

    Dim P_strType As String
    Dim P_cnStr As String
    Dim _ScrXmlSchema As String
    Dim Result As Integer
    Dim strerrmsg As String
    Dim StrRetValue As String
    Dim IsHistory As String
    Dim StrRet(2), StrLclRet(2) As String
    Dim UniqueId As String
    Dim strunauth(2) As String
    Dim strscreen, strOprn, strCrtdBy, strCrtdDt, strTblName, strlang, strMnuId, mode, strxmlstring, strqry As String
    Dim intResult As Integer
    Dim lngRows, lngCols, lngLoop As Long
    Dim DSobj As DataSet = New DataSet
    Dim dss, dsby, objdss As DataSet
    Dim ds As DataSet = New DataSet
    Dim dsup As DataSet = New DataSet
    Dim objds As DataSet = New DataSet
    Dim colparam As New Collection, colparamname As New Collection
    Dim colnEntVar() As Collection
    Dim colResult() As Collection
    Dim colDisplay As New Collection

    ''' <summary>
    ''' Until this runs, P_cnStr and P_strType are Nothing and objDB carries no database type.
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
    ''' Declared without a return type, so it returns Nothing; an empty DataSet or a Nothing ItmVal
    ''' makes it throw, and the exception is rethrown as is.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    ''' <summary>
    ''' Only the first element named TagName changes: on
    ''' "&lt;r&gt;&lt;t&gt;1&lt;/t&gt;&lt;t&gt;2&lt;/t&gt;&lt;/r&gt;" with value "9" the result is
    ''' "&lt;r&gt;&lt;t&gt;9&lt;/t&gt;&lt;t&gt;2&lt;/t&gt;&lt;/r&gt;".
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim xdoc As New XmlDocument

        xdoc.LoadXml(XMLStr)
        Dim xelem As XmlElement = xdoc.GetElementsByTagName(TagName).Item(0)
        xelem.InnerXml = value
        Return xdoc.InnerXml
    End Function
    ''' <summary>
    ''' InnerXml keeps child markup and entity escapes, so an element holding "a &amp;amp; b" comes
    ''' back escaped, not as "a &amp; b".
    ''' </summary>
    Public Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Dim xDoc As New XmlDocument
        xDoc.LoadXml(Str)
        Dim xlist As XmlNodeList
        xlist = xDoc.GetElementsByTagName(TagName)
        If xlist.Count > 0 Then
            Return xlist.Item(0).InnerXml
        End If
        Return ""
    End Function

End Class
End Namespace
