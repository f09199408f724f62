Imports System.Data.SqlClient
Imports System.Data
Imports TTDataAccess.FRW.TTDataAccess

Namespace CustInfo.DAL
''' <summary>
''' Inherits MarshalByRefObject, so a caller in another application domain works on this one
''' instance through a proxy, and every field below stays with that remote instance between calls.
''' </summary>
Public Class DAL_GOIOpening
    Inherits MarshalByRefObject

#Region "Variable Declaration"
    Private objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objBnkSys As New WELNONO.DAL_WELNONO.clsWELNONO
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objSeq As WELNONOFRW.FRW.TTSeqCreator.clsDAL_SeqCreator
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private DSObj As DataSet
    Private colResult() As Collection
    Private colParam As Collection
    Private colParamName As Collection
    Private intResult As Integer
    Private p_Result As Integer
    ''' <summary>
    ''' StrRet(2) declares three slots, indexes 0 through 2, the same shape as the String() results
    ''' built by Fn_sSelBrName.
    ''' </summary>
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private StrErrMsg As String
    Private XMLSchema As String
#End Region

    ''' <summary>
    ''' Holds the schema string exactly as assigned; no code in this class reads or checks it.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property


End Class
End Namespace
