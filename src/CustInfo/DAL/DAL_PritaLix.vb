' Defines a remotable class whose only shown behaviour is a read-write string property for a
' screen schema. Inheriting MarshalByRefObject lets a caller in another application domain use an
' instance through a proxy rather than a copy.
Imports System.Data.SqlClient
Imports System.Security
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Contexts
Namespace CustInfo.DAL
	Public Class DAL_PritaLix
		Inherits MarshalByRefObject
		Dim objTDll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
		Dim objBnkSys As New WELNONO.DAL_THEMEPROCBS.clsTHEMEPROCBS
		Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
		Dim objTTDepr As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
		Dim objTheDll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
		Dim objSeq As THEMEPROCBSFRW.FRW.TTSeqCreator.clsDAL_SeqCreator
		Dim objXMLMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
		Dim objbnksysgen As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
		Dim DSObj, ds As DataSet, colResult() As Collection, colParam As Collection, colParamName As Collection
		Dim intResult As Integer, p_Result As Integer
		Dim strCrtdBy, strTblName, strxmlstring, strlang As String
		Dim colnEntVar() As Collection, StrRet(2), StrLclRet(2) As String, StrErrMsg As String, XMLSchema As String
		Dim dsup As New DataSet, strxml As String, strscreen As String
		Dim strCrtdDttime, mode As String, dsDep As New DataSet
		Dim dss, dsby, objdss As DataSet
		''' <summary>
		''' Get and Set pass the value straight through the XMLSchema field with no checks, so
		''' Nothing is stored and returned as given.
		''' </summary>
		Public Property ScrXmlSchema() As String
			Get
				Return XMLSchema
			End Get
			Set(ByVal Value As String)
				XMLSchema = Value
			End Set

		End Property
	End Class
End Namespace
