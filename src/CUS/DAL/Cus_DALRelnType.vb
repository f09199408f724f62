' Sets up database settings and offers XML string helpers for a data-access class. FuncInitComp
' pulls the connection string and database type from the shared clsTHEMEPROCBS object and rebuilds
' objDB with that type, so P_cnStr and P_strType stay Nothing until it runs. SetTagValue and
' GetTagValue each parse the whole string afresh and touch only the first element carrying the
' tag, and FnAssignToDS adds one string column to a DataSet.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Math
Imports System.Xml
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.CBS_Config
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTUnAuthorized

Imports THEMEPROCBS.BRValidation
Imports THEMEPROCBSFRW.FRW.TTDeveloper


Namespace CUS.DAL
Public Class Cus_DALRelnType

    Dim objxml As New clsXMLMessage

    Dim ObjTHEMEPROCBS As New WELNONO.DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim cnSQL As New SqlConnection
    Dim cnOLE As New OleDbConnection

    Dim objTxn As New DAComCon
    Dim objunauth As New TTUnAuthorized

    Dim objErr As New ErrorHandler
    Dim objDB As New DataAccess

    Dim drSqlRead As SqlClient.SqlDataReader
    Dim droleRead As OleDb.OleDbDataReader
    Dim objTHEMEPROCBSGEN As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Dim ObjTTdll As New StrManip
    Dim objtdll As New StrManip
    Dim objBr As New BRValidation.ClsBRValidation
    Dim objXMLMsg As New clsXMLMessage
    Dim objTheDll As StrManip

    Dim P_strType, P_cnStr, _ScrXmlSchema, StrRetValue, strerrmsg As String
    Dim StrRet(2), StrLclRet(2), UniqueId, IsHistory, strunauth(2) As String
    Dim strscreen, strOprn, strCrtdBy, strCrtdDt, strTblName, strxmlstring, strMnuId, strCrtdDttime, strlang, mode As String
    Dim intResult, Result As Integer
    Dim lngRows, lngCols, lngLoop As Long
    Dim dss, dsby, objdss As DataSet, ds As New DataSet, dsup As New DataSet, DSobj As DataSet

    Dim colResult() As Collection
    Dim colDisplay As New Collection
    Dim colnEntVar() As Collection

    ''' <summary>
    ''' Drops the DataAccess built at field initialisation and makes a new one; exceptions pass to
    ''' the caller unchanged.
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
    ''' Needs a first table with at least one row; a column name already present raises
    ''' DuplicateNameException, which is rethrown.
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
    ''' Throws NullReferenceException when no element has the tag; value is parsed as markup, so
    ''' "&lt;b&gt;2&lt;/b&gt;" nests an element while "a&lt;b" raises XmlException.
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim xdoc As New XmlDocument

        xdoc.LoadXml(XMLStr)
        Dim xelem As XmlElement = xdoc.GetElementsByTagName(TagName).Item(0)
        xelem.InnerXml = value
        Return xdoc.InnerXml
    End Function
    ''' <summary>
    ''' Yields "" both when the tag is absent and when it is empty; for
    ''' "&lt;r&gt;&lt;t&gt;x&lt;/t&gt;&lt;/r&gt;" and "t" it returns "x".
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
