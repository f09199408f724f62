' Sets up the data-access object and provides DataSet and XML helpers. FuncInitComp reads the
' connection string and database type from clsWELNONO and builds a new objDB with that type, so
' any data access through objDB depends on it having run. FnAssignToDS adds one string value to
' the first row of a data set. SetTagValue and GetTagValue each parse their own XML string, share
' no state with each other or with objDB, and change or read only the first element with a given
' tag.
Imports WELNONO.DAL_WELNONO
Imports WELNONO.DAL_WELNONO.clsWELNONO
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTErrorHandler
Imports System.Data.SqlClient
Imports System.Data.Sql
Imports System.Data.OleDb
Imports WELNONOFRW.FRW.TTDeveloper
Imports System.Data
Imports System.Xml
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTUnAuthorized
Imports WELNONO.BRValidation
Imports WELNONO.WELNONOGEN

Namespace CUS.DAL

    Public Class clsDAL_PrefInvestments

#Region "  Class Level Declarations  "

        Private ObjWELNONO As New clsWELNONO
        Private cnSQL As New SqlConnection
        Private cnOLE As New OleDbConnection
        Private objErr As New ErrorHandler
        Private objDB As New DataAccess
        Private drSqlRead As SqlDataReader
        Private droleRead As OleDbDataReader
        Private objtdll As New StrManip
        Private objxml As New clsXMLMessage
        Private objTxn As New DAComCon
        Private ObjTTdll As New StrManip
        Private objBr As New BRValidation.ClsBRValidation
        Private objWELNONOGEN As New clsWELNONOGEN
        Private objunauth As New TTUnAuthorized
        Private P_strType As String
        Private P_cnStr As String
        Private StrRetValue As String
        Private IsHistory As String
        Private _ScrXmlSchema As String
        Private strunauth(2) As String
        Private StrLclRet(2) As String
        Private StrRet(2) As String
        Private UniqueId As String
        Private strerrmsg As String
        Private strMnuId As String
        Private strscreen As String
        Private strOprn As String
        Private strCrtdBy As String
        Private strCrtdDt As String
        Private strTblName As String
        Private strxmlstring As String
        Private strlang As String
        Private mode As String
        Private Result As Integer
        Private intResult As Integer
        Private lngRows, lngCols, lngLoop As Long
        Private dsup As New DataSet
        Private DSobj As DataSet
        Private dss As DataSet
        Private dsby As DataSet
        Private objdss As DataSet
        Private colnEntVar() As Collection
        Private ds As New DataSet

#End Region

        ' FuncInitComp
        Public Function FuncInitComp()
            ' Must run before objDB is used, because objDB is replaced here and given the database
            ' type from clsWELNONO.
            Try
                ' Both values come from clsWELNONO. P_cnStr is kept in a field, while only the
                ' type is handed to the new objDB.
                P_cnStr = ObjWELNONO.GetCnStr
                P_strType = ObjWELNONO.GetDBType
                objDB = New DataAccess
                objDB.propDBType = P_strType
            Catch ex As Exception
                ' Throw with no argument rethrows the same exception with its original stack
                ' trace, so callers see where the failure happened.
                Throw
            Finally
                ' Nothing to do
            End Try
        End Function

#Region "Assign Dset to Ds function "
        Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
            Try
                ' The first table must exist and hold at least one row, and ItmName must not
                ' already be a column, because adding a duplicate column name throws. Example:
                ' ItmName "Status" and ItmVal "A" add a string column Status and set row 0 to "A".
                ' Any other rows get DBNull in that column.
                DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
                DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
            Catch ex As Exception
                Throw
            End Try
        End Function
#End Region

#Region "ScrXmlSchema"
        ''' <summary>
        ''' Stores a schema string set by callers; no method in this class reads or writes
        ''' _ScrXmlSchema.
        ''' </summary>
        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal Value As String)
                _ScrXmlSchema = Value
            End Set
        End Property
#End Region

#Region "Set Tag Value "
        'setting tagvalues
        Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
            Dim xmlDoc As New XmlDocument
            ' Clearing the resolver stops LoadXml from fetching external DTDs or entities named in
            ' the input.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(XMLStr)
            ' Only the first match in document order is changed. With no match, Item(0) is Nothing
            ' and the assignment on the next line throws, so the tag must exist.
            Dim ele As XmlElement = CType(xmlDoc.GetElementsByTagName(TagName).Item(0), XmlElement)
            ' InnerXml parses value as markup: "<b/>" becomes a child element, and text with a
            ' bare & or < throws, so plain text must be escaped before it is passed in.
            ele.InnerXml = value 'assign value
            ' Returns the whole document serialized again, not just the changed element.
            Return xmlDoc.InnerXml
        End Function

        'Getting tagvalues
        Public Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String
            ' Returns the InnerXml of the first match, so entities stay escaped: "<n>a &amp;
            ' b</n>" gives "a &amp; b". A missing tag and an empty element both give "".
            Dim xmldoc As New XmlDocument
            xmldoc.XmlResolver = Nothing
            xmldoc.LoadXml(Str)
            Dim xmlNods As XmlNodeList
            ' GetElementsByTagName matches the qualified name at any depth, so when same-named
            ' elements are nested, the outermost one, which comes first, wins.
            xmlNods = xmldoc.GetElementsByTagName(TagName)
            If xmlNods.Count > 0 Then
                Return xmlNods.Item(0).InnerXml
            End If
            Return "" 'if it is empty string


        End Function
#End Region

    End Class

End Namespace
