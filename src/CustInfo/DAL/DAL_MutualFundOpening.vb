' Declares a data-access class whose constructor creates its string helper, data-access, system
' and XML message objects, and whose only public member is a schema string property. Because the
' class derives from MarshalByRefObject, a caller in another application domain works with an
' instance through a proxy rather than a copy.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.String
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports WELNONO.BRValidation
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTSeqCreator
Imports WELNONO.DAL_WELNONO

Namespace CustInfo.DAL
Public Class DAL_MutualFundOpening
    Inherits System.MarshalByRefObject

    Private objTDll As New StrManip
    Private objBnkSys As WELNONO.DAL_WELNONO.clsWELNONO
    Private objTheDll As StrManip
    Private objTxn As TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objSeq As clsDAL_SeqCreator
    Private objXMLMsg As clsXMLMessage
    Private DSObj As DataSet
    Private colResult() As Collection
    Private colParam As Collection
    Private colParamName As Collection
    Private intResult As Integer
    Private p_Result As Integer
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private StrErrMsg As String
    Private XMLSchema As String

#Region "Constructor"
    ''' <summary>
    ''' Creates the helper objects held in fields. objTDll is already set by its field initializer,
    ''' so the constructor leaves it alone.
    ''' </summary>
    Public Sub New()
        objTheDll = New StrManip
        objTxn = New TTDataAccess.FRW.TTDataAccess.DAComCon
        objBnkSys = New clsWELNONO
        objXMLMsg = New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    End Sub
#End Region

#Region "Property"
    ''' <summary>
    ''' Stores and returns the schema string unchanged.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property
#End Region


End Class


End Namespace
