Imports System.Data
Imports TTDataAccess.FRW.TTDataAccess

Namespace DAL_CustInfo

''' <summary>
''' Derives from MarshalByRefObject, so remote callers work through a proxy on one instance whose
''' fields persist across calls.
''' </summary>
Public Class DAL_LON_ReVal
    Inherits MarshalByRefObject


#Region "Variable Declaration"
    Dim P_CnStr As String
    Dim P_strType As String
    Dim p_Result As Integer
    Dim dataread As SqlClient.SqlDataReader
    Dim intResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim intRet As Integer
    Dim DSObj As DataSet
    Dim colParam As Collection
    Dim colparamName As Collection
    ''' <summary>
    ''' cnSQL is created with no connection string; FnInitComp fills P_CnStr but does not assign it
    ''' to this connection.
    ''' </summary>
    Dim cnSQL As New SqlClient.SqlConnection
    Dim Coln() As Collection
    Dim DS As New DataSet
    Dim _ScrXmlSchema As String
    Dim strerrmsg As String
    Dim strmsgparam1 As String
    Dim strmsgparam2 As String
    Dim strerrmsg1 As String
    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objbr As New WELNONO.BRValidation.ClsBRValidation
#End Region

    ''' <summary>
    ''' Reads the connection string and database type from CBS_Config, then replaces objdb with a
    ''' fresh DataAccess whose propDBType is set, discarding the instance made by the field
    ''' initializer. It is declared without As, so it returns Object, in this case Nothing. Any
    ''' configuration error is rethrown unchanged.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objdb.propDBType = P_strType

        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set


    End Property
End Class
End Namespace
