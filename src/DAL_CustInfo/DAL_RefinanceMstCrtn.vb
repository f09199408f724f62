Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports WELNONO.DAL_WELNONO
Imports System
Imports Microsoft.VisualBasic
Imports TTDataAccess.FRW.TTDataAccess
Imports System.Xml
Imports WELNONOFRW

Namespace DAL_CustInfo
''' <summary>
''' Holds the connection settings and data-access object for refinance master creation. FnInitComp
''' must run before objdb is used, because only it sets the database type.
''' </summary>
Public Class DAL_RefinanceMstCrtn
    Inherits MarshalByRefObject
    Private P_CnStr As String                               'Object of CBS_Config.CBS_Config    
    Private P_strType As String                             'Object of CBS_Config.CBS_Config    
    Private p_Result As Integer
    Dim dataread As SqlDataReader
    Private intResult As Integer

    Private StrRet(2), StrLclRet(2) As String
    Private intRet As Integer                               'Result

    Dim DSObj As DataSet                                    'Dataset used for many purpose

    Dim colParam As Collection                              'declare collection for params
    Dim colparamName As Collection                          'declare collection for param name
    Dim cnSQL As SqlConnection = New SqlConnection          'declare sqlconnection object    

    Dim Coln() As Collection                                        'Collection used for output param
    Dim DS As DataSet = New DataSet                         'Dataset        
    Private _ScrXmlSchema As String                         'on the client side, we have not maintained the XML Schema
    'Our DAL will send the XMLschema
    ''ALLOCATING OBJECT TO ERROR normal
    Dim strerrmsg As String, strmsgparam1 As String, strmsgparam2 As String, strerrmsg1 As String
    Dim objBConfg As FRW.CBS_Config.CBS_Config = New FRW.CBS_Config.CBS_Config
    Dim objXMLMsg As FRW.TTXMLMessage.clsXMLMessage = New FRW.TTXMLMessage.clsXMLMessage
    Dim objTheDll As FRW.TTDeveloper.StrManip = New FRW.TTDeveloper.StrManip
    Dim objdb As New DataAccess
    Dim objTxn As New DAComCon
    Dim objbr As New BRValidation.ClsBRValidation

    'Method of Initializing the component
    Public Function FnInitComp()

        Try
            'Get Connection DataSource
            P_CnStr = objBConfg.GetCnStr                    'Get connection Str.
            P_strType = objBConfg.GetDBType                 'Get DBType 

            ' A fresh DataAccess replaces the one made at declaration, so settings placed on the
            ' earlier instance are lost.
            objdb = New DataAccess
            ' The configured type must be numeric text; otherwise CInt throws and the exception
            ' reaches the caller unchanged.
            objdb.propDBType = CInt(P_strType) 
        Catch ex As Exception
            Throw
        Finally
        End Try

    End Function

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

End Class
End Namespace
