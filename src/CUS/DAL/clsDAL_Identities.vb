' Keeps a data-access object set up from the connection string and database type that
' ObjTHEMEPROCBS supplies. It also offers helpers that read or replace the contents of one XML
' element, and one that adds a single string value to a DataSet. FuncInitComp is the only shown
' method that touches the database settings. The XML helpers and FnAssignToDS depend only on their
' arguments. Every handler rethrows the exception it caught, so callers see the original error.
Imports System.Data.SqlClient
Imports System.Security
Imports System.Math

Imports System.Xml


Imports Microsoft.VisualBasic
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Contexts

Namespace CUS.DAL
	Public Class clsDAL_Identities


#Region "Dim Variable"
		Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
		Dim objErr As New THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler
		Dim drSqlRead As SqlClient.SqlDataReader
		Dim cnSQL As New SqlConnection
		Dim objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
		Dim P_strType, P_cnStr, StrRetValue As String
		Dim cnOLE As New OleDb.OleDbConnection
		Dim droleRead As OleDb.OleDbDataReader
		Dim objtdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
		Dim ObjTTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
		Dim objDB As New TTDataAccess.FRW.TTDataAccess.DataAccess
		Dim ObjTHEMEPROCBS As New WELNONO.DAL_THEMEPROCBS.clsTHEMEPROCBS
		Dim objBr As New WELNONO.BRValidation.ClsBRValidation
		Dim objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
		Dim objunauth As New THEMEPROCBSFRW.FRW.TTUnAuthorized.TTUnAuthorized
		Dim IsHistory, _ScrXmlSchema, strunauth(2), StrRet(2), strerrmsg As String
		Dim intResult, Result As Integer
		Dim strMnuId, strOprn, strCrtdBy, strCrtdDt, strTblName, strxmlstring, strlang As String
		Dim lngRows, lngCols, lngLoop As Long
		Dim dss, dsby, objdss, DSobj As DataSet
		Dim strLclRet(2), UniqueId, strscreen As String
		Dim ds, dsup As New DataSet
		Dim mode As String
		Dim colnEntVar(), colResult() As Collection
		Dim colDisplay As New Collection
#End Region
		''' <summary>
		''' Replaces objDB with a new DataAccess instance and sets its database type from P_strType,
		''' so anything set on the instance created with the field is lost. P_cnStr is stored in a
		''' field but not passed to objDB here. No return value is assigned, so the call yields
		''' Nothing.
		''' </summary>
		Public Function FuncInitComp()
			Try
				P_cnStr = ObjTHEMEPROCBS.GetCnStr
				P_strType = ObjTHEMEPROCBS.GetDBType
				objDB = New TTDataAccess.FRW.TTDataAccess.DataAccess
				objDB.propDBType = P_strType

				Exit Function
			Catch
				Throw
			Finally
			End Try
		End Function
		''' <summary>
		''' Works only on the first table and its first row. It throws when the DataSet has no
		''' tables or the first table is empty, when the column name already exists (Columns.Add
		''' rejects duplicates), or when ItmVal is Nothing.
		''' </summary>
		Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
			Try
				DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
				DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString()
			Catch ex As Exception
				Throw
			End Try
		End Function
		''/ <summary>
		''/ Pass the screen name for which we need to get the schema xml
		''/ </summary>
		''/ <value></value>
		''/ <returns></returns>
		''/ <remarks></remarks>
		Public Property ScrXmlSchema() As String
			Get
				Return _ScrXmlSchema
			End Get
			Set(ByVal Value As String)
				_ScrXmlSchema = Value
			End Set

		End Property
		''/ <summary>
		''/ This function is to set values to particular tag element of given xml string
		''/ </summary>
		''/ <param name="XMLStr"></param>
		''/ <param name="TagName"></param>
		''/ <param name="value"></param>
		''/ <returns></returns>
		''/ <remarks></remarks>
		Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
			' Only the first element with that tag, in document order, is changed. The value is
			' parsed as markup through InnerXml, so "<b/>" becomes a child element and text with a
			' bare ampersand throws. When the tag is absent, nodeElement is Nothing and the
			' assignment throws NullReferenceException.
			Dim xmlDoc As XmlDocument = New XmlDocument
			Dim nodeElement As XmlElement
			xmlDoc.LoadXml(XMLStr)
			nodeElement = xmlDoc.GetElementsByTagName(TagName).Item(0)
			nodeElement.InnerXml = value
			Return xmlDoc.InnerXml
		End Function
		''/ <summary>
		''/ This function is to get values from particular tag element of given xml string
		''/ </summary>
		''/ <param name="Str"></param>
		''/ <param name="TagName"></param>
		''/ <returns></returns>
		''/ <remarks></remarks>
		Public Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String
			' Returns the markup inside the first matching element, so child tags are included and
			' entities stay escaped. A missing tag and an empty element both give "". Malformed
			' input throws XmlException from LoadXml.
			Dim xmlDoc As XmlDocument = New XmlDocument
			Dim nodelist As XmlNodeList
			xmlDoc.LoadXml(Str)
			nodelist = xmlDoc.GetElementsByTagName(TagName)
			If nodelist.Count > 0 Then
				Return nodelist(0).InnerXml
			Else
				Return ""
			End If
		End Function

	End Class

End Namespace
