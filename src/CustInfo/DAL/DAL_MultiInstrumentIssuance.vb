Imports System
Imports System.Data
Imports TTDataAccess.FRW.TTDataAccess

Namespace CustInfo.DAL
''' <summary>
''' Like DAL_GOIOpening it derives from MarshalByRefObject, so remote callers share one instance and
''' the fields below persist from one call to the next.
''' </summary>
Public Class DAL_MultiInstrumentIssuance
    Inherits MarshalByRefObject

#Region "Variable Declaration"
    Private objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objBnkSys As New WELNONO.DAL_WELNONO.clsWELNONO
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    ''' <summary>
    ''' objTDll, objTTDepr and objTheDll are three separate StrManip instances, each created when
    ''' the class is constructed.
    ''' </summary>
    Private objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objSeq As WELNONOFRW.FRW.TTSeqCreator.clsDAL_SeqCreator
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objbnksysgen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private DSObj As DataSet
    Private ds As DataSet
    Private colResult() As Collection
    Private colParam As Collection
    Private colParamName As Collection
    Private colnEntVar() As Collection
    Private intResult As Integer
    Private p_Result As Integer
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private StrErrMsg As String
    Private XMLSchema As String
    ''' <summary>
    ''' A class-level Dim is Private, so these fields are as private as the ones above; dsup and
    ''' dsDep are created with the object, while the other DataSets start as Nothing.
    ''' </summary>
    Dim dsup As New DataSet
    Dim strxml As String
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strCrtdDtTime As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim mode As String
    Dim dsDep As New DataSet
    Dim strlang As String
    Dim dss As DataSet
    Dim dsby As DataSet
    Dim objdss As DataSet
    Dim StrRetValue As String
#End Region


    ''' <summary>
    ''' The getter and setter pass the value straight through the XMLSchema field with no check.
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
