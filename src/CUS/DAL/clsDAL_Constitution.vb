' Prepares database access for a constitution screen by reading the connection string and database
' type from the clsTHEMEPROCBS service and giving a new DataAccess object that type. It also holds
' a schema string and a caption string that callers set and read back, and it has XML helpers that
' work on the first element with a given tag name. All state lives in instance fields that every
' call shares, and FuncInitComp is the only code that sets P_cnStr, P_strType and the type on
' objDB.
Imports System.Data
Imports System.Data.SqlClient
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBS.BRValidation
Imports System.Xml
Imports THEMEPROCBSFRW.FRW.TTUnAuthorized
Imports THEMEPROCBSFRW.FRW.TTLogger

Namespace CUS.DAL
    Public Class clsDAL_Constitution
#Region "Variables Declaration"
        ''' <summary>
        ''' This service object supplies the values that FuncInitComp stores in P_cnStr and
        ''' P_strType.
        ''' </summary>
        Private ObjTHEMEPROCBS As New DAL_THEMEPROCBS.clsTHEMEPROCBS
        Private cnSQL As New System.Data.SqlClient.SqlConnection
        Private cnOLE As New OleDb.OleDbConnection
        Private objErr As New THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler
        ''' <summary>
        ''' Replaced by a fresh instance each time FuncInitComp runs.
        ''' </summary>
        Private objDB As New TTDataAccess.FRW.TTDataAccess.DataAccess
        Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Private objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
        Private drSqlRead As SqlDataReader
        Private droleRead As OleDb.OleDbDataReader

        Private ObjTTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Private objtdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Private objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
        Private objBr As New WELNONO.BRValidation.ClsBRValidation
        Private objunauth As New THEMEPROCBSFRW.FRW.TTUnAuthorized.TTUnAuthorized
        Private objXMLMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage

        Dim P_strType, P_cnStr As String
        Dim StrRetValue As String
        Dim StrLclRet(2) As String
        Dim StrRet(2) As String
        Dim strunauth(2) As String
        Dim IsHistory, _ScrXmlSchema, _ScrXmlCaption As String
        Dim strerrmsg, UniqueId As String
        Dim strlang, mode As String
        Dim strscreen, strOprn, strCrtdBy, strCrtdDt, strTblName, strxmlstring, strMnuId As String
        Dim Result, intResult As Integer
        Dim lngRows, lngCols, lngLoop As Long
        Dim dss, dsby, objdss As DataSet
        Dim ds As New DataSet
        Dim DSobj As DataSet
        Dim dsup As New DataSet
        Dim colResult() As Collection, colDisplay As New Collection
        Dim colnEntVar() As Collection

#End Region
        ''' <summary>
        ''' The function sets no return value, so the result is Nothing; any exception from the
        ''' service or from DataAccess propagates to the caller.
        ''' </summary>
        Function FuncInitComp() As Object
            'To Get Connection String from  DAL Services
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

        ''' <summary>
        ''' Builds a one-value column: the column is typed String and only row 0 of the first table
        ''' receives ItmVal.
        ''' </summary>
        Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
            Try
                ' Fails when a column with this name already exists in the first table, so each
                ' name can be added only once per DataSet.
                DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
                ' Needs an existing first row and a non-Nothing ItmVal; either failure is rethrown
                ' by the Catch below.
                DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Holds a caption string for the screen; nothing in this class reads it except the getter.
        ''' </summary>
        Public Property ScrXmlCaption() As String
            Get
                ScrXmlCaption = _ScrXmlCaption
            End Get
            Set(ByVal value As String)
                _ScrXmlCaption = value
            End Set
        End Property

        Public Property ScrXmlSchema() As String
            Get
                ScrXmlSchema = _ScrXmlSchema
            End Get
            Set(ByVal value As String)
                _ScrXmlSchema = value
            End Set
        End Property

        ''' <summary>
        ''' Only the first element named TagName changes, and value is set as inner markup, so text
        ''' with unescaped "&lt;" or "&amp;" makes the assignment fail. With no match, Item(0)
        ''' yields Nothing and the next line throws.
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
        ''' Returns the markup inside the first matching element, not just its text, or an empty
        ''' string when the tag is absent; malformed input makes LoadXml throw.
        ''' </summary>
        Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String
            Dim doc As New XmlDocument
            doc.LoadXml(Str)
            Dim list As XmlNodeList = doc.GetElementsByTagName(TagName)
            If list.Count > 0 Then Return list(0).InnerXml Else Return ""
        End Function

    End Class
End Namespace
