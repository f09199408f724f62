' Creates configuration, XML-message, string, transaction and business-rule validation helpers,
' together with result fields, whenever an instance is made. It declares no methods, and unlike
' the ledger classes it does not inherit MarshalByRefObject, so it is not reached by reference
' across application domains.
Option Explicit On
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.CBS_Config
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports TTDataAccess.FRW.Logger
Imports THEMEPROCBSFRW.FRW.TTUnAuthorized

Namespace DAL_CustInfo
Public Class DAL_CusAccStatus
    Private p_Result As Int32
    Private StrRet(2) As String
    Dim objBConfg As New THEMEPROCBSFRW.FRW.CBS_Config.CBS_Config
    Dim objXMLMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTheDll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objbr As New WELNONO.BRValidation.ClsBRValidation
End Class
End Namespace
