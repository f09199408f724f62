Imports System.Data

Namespace DAL_CustInfo
''' <summary>
''' Declares state only: a default language, an empty error-message element, working DataSets and
''' Collections, and framework helper instances, all created for each object; no members act on
''' them.
''' </summary>
Public Class DAL_IBUserCreation
#Region "DECLARATIONS"
    Dim DSObj As DataSet
    Dim dsOM As New DataSet
    ''' <summary>
    ''' strLang starts as "en-US" on every new instance until something assigns it.
    ''' </summary>
    Dim strLang As String = "en-US"
    Dim p_Result As Integer
    Dim intResult As Integer
    Dim colParam As Collection
    Dim colParamName As Collection
    Dim ColnEntVar() As Collection
    Dim strTName As String
    Dim XMLSchema As String
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    ''' <summary>
    ''' strerrmsg starts as an empty ERRMSG element instead of Nothing, so code that reads it gets
    ''' well-formed XML even before an error is recorded.
    ''' </summary>
    Dim strerrmsg As String = "<ERRMSG></ERRMSG>"
    Dim strUnqID As String
    Dim strLogDtTime As String
    Dim strUsrID As String
    Dim strMnuID As String
    Dim strScrID As String
    Dim strLogDt As String
    Dim strOPRTN As String

    Private objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' objTDll, ObjTTdll, objTTDepr and objTheDll are four distinct StrManip objects; because VB
    ''' names ignore case, no second field spelled objTTdll can be added to this class.
    ''' </summary>
    Private ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Private objUnAuth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Private objbr As New WELNONO.BRValidation.ClsBRValidation

#End Region
End Class

''' <summary>
''' Carries the same field list and starting values as DAL_IBUserCreation but is a separate type, so
''' a change to one declaration block does not reach the other.
''' </summary>
Public Class DAL_IBUserCreationPWD
#Region "DECLARATIONS"
    Dim DSObj As DataSet
    Dim dsOM As New DataSet
    Dim strLang As String = "en-US"
    Dim p_Result As Integer
    Dim intResult As Integer
    Dim colParam As Collection
    Dim colParamName As Collection
    Dim ColnEntVar() As Collection
    Dim strTName As String
    Dim XMLSchema As String
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    ''' <summary>
    ''' Starts with the same empty ERRMSG value as DAL_IBUserCreation.
    ''' </summary>
    Dim strerrmsg As String = "<ERRMSG></ERRMSG>"
    Dim strUnqID As String
    Dim strLogDtTime As String
    Dim strUsrID As String
    Dim strMnuID As String
    Dim strScrID As String
    Dim strLogDt As String
    Dim strOPRTN As String

    Private objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Private objUnAuth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Private objbr As New WELNONO.BRValidation.ClsBRValidation

#End Region
End Class
End Namespace
