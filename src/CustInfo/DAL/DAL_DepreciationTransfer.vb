' Declares a data-access class that derives from MarshalByRefObject, so under remoting callers
' reach one instance through a proxy instead of receiving a copy. Creating an instance also
' creates its string, data-access, XML-message and general helper objects as field initializers.
' Its only public member is ScrXmlSchema, which stores and returns a schema string in the
' XMLSchema field.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTStrManip
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTSeqCreator
Imports System.Web
Imports System
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBS.BRValidation

Namespace CustInfo.DAL
Public Class DAL_DepreciationTransfer
    Inherits MarshalByRefObject

    Dim objTDll As New StrManip
    Dim objBnkSys As New DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim objTxn As New DAComCon
    Dim objTTDepr As New StrManip
    Dim objTheDll As New StrManip
    Dim objSeq As clsDAL_SeqCreator
    Dim objXMLMsg As New clsXMLMessage
    Dim objbnksysgen As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Dim DSObj As DataSet
    Dim ds As DataSet
    Dim colResult() As Collection
    Dim colParam As Collection
    Dim colParamName As Collection
    Dim colnEntVar() As Collection
    Dim intResult As Integer
    Dim p_Result As Integer
    ''' <summary>
    ''' StrRet and StrLclRet are declared with an upper bound of 2, so each holds three strings, at
    ''' indexes 0 to 2.
    ''' </summary>
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim StrErrMsg As String
    Dim XMLSchema As String
    Dim dsup As New DataSet
    Dim strxml As String
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strCrtdDtTime As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim mode As String
    Dim dsDep As New DataSet
    Dim dsOM1 As New DataSet
    Dim strlang As String
    Dim dss As DataSet
    Dim dsby As DataSet
    Dim objdss As DataSet

    ''' <summary>
    ''' Plain pass-through to XMLSchema with no checks, so Nothing or an empty string is stored and
    ''' returned as given.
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
