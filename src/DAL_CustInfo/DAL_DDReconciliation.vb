' Sets up a remotable data-access object whose database settings come from CBS_Config. FnInitComp
' reads the connection string and database type and replaces the DataAccess helper with one set to
' that type, so it has to run before objdb is used with the configured type. ScrXmlSchema only
' stores and returns a string.
Option Explicit On
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports TTDataAccess.FRW.TTDataAccess
Imports TTDataAccess.FRW.Logger
Imports THEMEPROCBSFRW.FRW.CBS_Config
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTUnAuthorized

Namespace DAL_CustInfo
Public Class DAL_DDReconciliation
    Inherits MarshalByRefObject
    Dim P_CnStr, P_strType As String
    Dim p_Result As Int32
    Dim dataread As SqlDataReader
    Dim intResult, intRet As Integer
    Dim StrRet(2), StrLclRet(2) As String
    Dim DSObj As DataSet
    Dim colParam, colparamName As Collection
    Dim cnSQL As New SqlConnection
    Dim Coln() As Collection
    Dim DS As New DataSet
    Dim _ScrXmlSchema As String
    Dim strerrmsg, strmsgparam1, strmsgparam2, strerrmsg1 As String
    Dim objBConfg As New THEMEPROCBSFRW.FRW.CBS_Config.CBS_Config
    Dim objXMLMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTheDll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objbr As New WELNONO.BRValidation.ClsBRValidation
    Dim Result As Int32

    ''' <summary>
    ''' CInt turns the configured type text into the integer that propDBType takes; non-numeric text
    ''' raises InvalidCastException, which is rethrown. The connection string is only kept in
    ''' P_CnStr here.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New DataAccess
            objdb.propDBType = CInt(P_strType)
        Catch Ex As Exception
            Throw
        Finally
        End Try
    End Function
    Public Property ScrXmlSchema() As String
        Get
            Return (_ScrXmlSchema)
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
End Class
End Namespace
