' Keeps per-instance connection settings and two screen-related strings for remote callers.
' FnInitComp copies the connection string and database type from the configuration object into
' fields and rebuilds the data-access object with that type. It should therefore run before objdb
' is used; until then objdb is the field-initializer instance, with no type assigned here.
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.CBS_Config
Imports TTDataAccess.FRW.TTDataAccess
Namespace CUS.DAL
Public Class clsDAL_CusDirDet
    Inherits MarshalByRefObject
    Dim P_CnStr As String
    Dim P_strType As String
    Dim p_Result As Integer
    Dim dataread As SqlClient.SqlDataReader
    Dim intResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim intRet As Integer
    Dim strconn As String
    Private _ScrXmlCaption As String
    Dim DSObj As DataSet
    Dim colParam As Collection
    Dim colparamName As Collection
    Dim cnSQL As New SqlClient.SqlConnection()
    Dim objBbkConfig As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim Coln() As Collection
    Dim DS As New DataSet()
    Private _ScrXmlSchema As String
    Dim strerrmsg As String
    Dim tranmode1 As Boolean
    Dim tranmode2 As Boolean

    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon

    ''' <summary>
    ''' Declared without a return type, so it returns Object; no Return is reached and callers
    ''' receive Nothing.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType ' TTDatabase/utddatabasetype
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

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
End Class
End Namespace
