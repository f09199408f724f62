' Declares a class that holds only a result code, a three-element string array and helper objects
' for configuration, XML messages, string handling, data access and rule validation.
Option Explicit On 
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTSeqCreator
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.CBS_Config

Namespace DAL_CustInfo
    Public Class DAL_ChgCusID
        Dim p_Result As Integer
        Dim StrRet(2) As String
        Dim objBConfg As New CBS_Config
        Dim objXMLMsg As New clsXMLMessage
        Dim objTheDll As New StrManip
        Dim objTxn As New DAComCon
        Dim objbr As New BRValidation.ClsBRValidation

    End Class
End Namespace
