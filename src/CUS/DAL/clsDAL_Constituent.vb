' Reads the connection string and database type from the clsTHEMEPROCBS service and gives a new
' DataAccess object that type. It also holds a screen schema string and has two helpers that read
' or replace the inner markup of the first element with a given tag. The fields are instance-level
' and every call on the object shares them, so objDB carries the database type only after
' FuncInitComp has run.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Xml
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBS.BRValidation
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTUnAuthorized
Imports THEMEPROCBS.THEMEPROCBSGEN

Namespace CUS.DAL
    Public Class clsDAL_Constituent
#Region "Var & Initialization"

        ''' <summary>
        ''' FuncInitComp reads both the connection string and the database type from this service
        ''' object.
        ''' </summary>
        Private ObjTHEMEPROCBS As New DAL_THEMEPROCBS.clsTHEMEPROCBS
        Private cnSQL As New SqlConnection
        Private cnOLE As New OleDb.OleDbConnection
        Private objErr As New THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler
        ''' <summary>
        ''' FuncInitComp replaces this instance, so any setting made on it before that call is lost.
        ''' </summary>
        Private objDB As New TTDataAccess.FRW.TTDataAccess.DataAccess
        Private drSqlRead As SqlDataReader
        Private droleRead As OleDb.OleDbDataReader
        Private objBr As New WELNONO.BRValidation.ClsBRValidation
        Private ObjTTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Private objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
        Private objtdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Private objunauth As New THEMEPROCBSFRW.FRW.TTUnAuthorized.TTUnAuthorized
        Private objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
        Dim P_strType, P_cnStr As String
        Dim StrRet(2), StrRetValue, _ScrXmlSchema As String
        Dim strerrmsg, StrLclRet(2), UniqueId As String
        Dim strscreen, strOprn, strCrtdBy, strCrtdDt, strTblName, strxmlstring As String
        Dim strMnuId, IsHistory As String
        Dim strunauth(2) As String

        Dim strlang, mode As String
        Dim intResult, Result As Integer
        Dim lngRows, lngCols, lngLoop As Long
        Dim dss, dsby, objdss As DataSet
        Dim ds As New DataSet
        Dim dsup As New DataSet
        Dim DSobj As DataSet
        Dim colnEntVar() As Collection, colParam As Collection
        Dim colResult() As Collection
        Dim colDisplay As New Collection
#End Region

        ''' <summary>
        ''' Declares no return value, so callers get Nothing; its effect is P_cnStr, P_strType and
        ''' the replaced objDB, and a failure from the service is rethrown unchanged.
        ''' </summary>
        Function FuncInitComp() As Object
            '-------------------------------------------------
            '-- To Get Connection String from  DAL Services
            '-------------------------------------------------
            Try
                P_cnStr = ObjTHEMEPROCBS.GetCnStr
                P_strType = ObjTHEMEPROCBS.GetDBType
                objDB = New TTDataAccess.FRW.TTDataAccess.DataAccess
                objDB.propDBType = P_strType
            Catch
                Throw
            Finally
            End Try
        End Function

        Public Property ScrXmlSchema() As String
            Get
                ScrXmlSchema = _ScrXmlSchema
            End Get
            Set(ByVal value As String)
                _ScrXmlSchema = value
            End Set
        End Property

        ''' <summary>
        ''' The first table needs at least one row and must not already have a column named ItmName,
        ''' and ItmVal must not be Nothing; otherwise the exception is rethrown.
        ''' </summary>
        Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
            Try
                DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
                DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' value is parsed as markup, so it must be well-formed;
        ''' SetTagValue("&lt;a&gt;&lt;b&gt;1&lt;/b&gt;&lt;/a&gt;", "b", "2") returns
        ''' "&lt;a&gt;&lt;b&gt;2&lt;/b&gt;&lt;/a&gt;". If no element matches, nodeElement is Nothing
        ''' and the assignment throws.
        ''' </summary>
        Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
            Dim xmlDoc As New XmlDocument
            xmlDoc.LoadXml(XMLStr)
            Dim nodeElement As XmlElement
            nodeElement = xmlDoc.GetElementsByTagName(TagName).Item(0)
            nodeElement.InnerXml = value
            Return xmlDoc.InnerXml
        End Function

        ''' <summary>
        ''' Searches the whole document, so nested matches count; for
        ''' "&lt;a&gt;&lt;b&gt;x&lt;/b&gt;&lt;/a&gt;" and "b" it returns "x", and it returns "" when
        ''' nothing matches.
        ''' </summary>
        Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String
            Dim doc As New XmlDocument
            doc.LoadXml(Str)
            Dim list As XmlNodeList = doc.GetElementsByTagName(TagName)
            If list.Count > 0 Then Return list(0).InnerXml Else Return ""
        End Function

    End Class
End Namespace
