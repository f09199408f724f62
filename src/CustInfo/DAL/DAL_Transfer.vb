' Declares a remotable data-access class for transfers that holds framework helper objects and
' scratch fields but exposes only a constructor and a schema-string property. Inheriting
' MarshalByRefObject lets callers in another application domain use an instance through a proxy
' rather than a copy. The helpers declared with New are created when the instance is constructed.
' ScrXmlSchema simply stores and returns a caller-supplied string.
Option Strict On
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports TTDal_Req = WELNONOFRW.FRW.WELNONODriver
Imports ttGen = WELNONOFRW.FRW.TTGeneral
Imports TTLog = WELNONOFRW.FRW.TTLogging
Imports TTTransErr = WELNONOFRW.FRW.TTTrnsErr
Imports CMT = WELNONOFRW.FRW.TTComponent
Imports TTCustAttr = WELNONOFRW.FRW.TTCustomAttr
Imports TTEntity = WELNONOFRW.FRW.TTDataObjects
Imports TTEntity1 = WELNONOFRW.FRW.Entity.Properties
Imports ttCollxn = WELNONOFRW.FRW.TTCollections
Imports WELNONOFRW.FRW
Imports TTXMLMessage = WELNONOFRW.FRW.TTXMLMessage
Imports TTStrManipulation = WELNONOFRW.FRW.TTStringManipulation
Imports INTComCon = WELNONOFRW.FRW.TTInterfaceCommon
Imports TTQryExe = WELNONOFRW.FRW.TTQryExec.queryexecution
Imports BNK_gen = WELNONO.WELNONOGEN


Namespace CustInfo.DAL

Public Class DAL_Transfer
    Inherits MarshalByRefObject

#Region "variables"
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objBnkSys As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Declared without New, so unlike the other helpers here it is Nothing until something assigns
    ''' it.
    ''' </summary>
    Dim objSeq As WELNONOFRW.FRW.TTSeqCreator.clsDAL_SeqCreator
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objbnksysgen As New BNK_gen.clsWELNONOGEN
#End Region

#Region "Private Variables"
    ''' <summary>
    ''' The single As clause types both DSObj and ds as DataSet; both start as Nothing.
    ''' </summary>
    Dim DSObj, ds As DataSet
    Dim colResult() As Collection
    Dim colParam As Collection
    Dim colParamName As Collection
    Dim colnEntVar() As Collection
    Dim intResult As Integer
    Dim p_Result As Integer
    ''' <summary>
    ''' A bound of 2 gives three-element string arrays, indexes 0 to 2.
    ''' </summary>
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim StrErrMsg As String
    Private XMLSchema As String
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
    Dim dss, dsby As DataSet
    Dim objdss As DataSet
#End Region


    ''' <summary>
    ''' In Visual Basic the field initialisers marked New run right after this base call, as part of
    ''' construction.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ' Gets / Sets the XMLSchema property
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            ' Stores any value, including Nothing, without checking; the getter hands it back
            ' unchanged.
            XMLSchema = Value
        End Set
    End Property

End Class
End Namespace
