' Prepares a data-access object for this component from CBS_Config. The class inherits
' MarshalByRefObject, so callers across application domain boundaries use it by reference.
Imports THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.CBS_Config.CBS_Config
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBS.BRValidation.ClsBRValidation
Imports System.Data.SqlDbType
Imports System.Data.SqlClient
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports System.Data.OleDb
Imports System.Data.Common

Namespace DAL_CustInfo
''' <summary>
''' Holds only connection setup and the screen schema property.
''' </summary>
Public Class DAL_EligilityMst

    Inherits MarshalByRefObject
    Private P_CnStr, P_strType As String
    Private p_Result As Integer
    Private dataread As SqlDataReader
    Private intResult As Integer
    Private StrRet(2), StrLclRet(2) As String
    Private intRet As Integer
    Private DSObj As DataSet
    Private colParam, colparamName As Collection
    Private cnSQL As New SqlConnection
    Private Coln() As Collection
    Private DS As New DataSet
    Private _ScrXmlSchema As String
    Dim strerrmsg As String
    Dim strmsgparam1 As String
    Dim strmsgparam2 As String
    Dim strerrmsg1 As String
    Dim objBConfg As New CBS_Config
    Dim objXMLMsg As New clsXMLMessage
    Dim objTheDll As New StrManip
    Dim objdb As New DataAccess
    Dim objTxn As New DAComCon
    Dim objbr As New ClsBRValidation

    ''' <summary>
    ''' Call this before using objdb with a database type. It swaps the DataAccess created with the
    ''' field for one whose propDBType holds the configured type. The connection string stays only
    ''' in P_CnStr, and failures are rethrown.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr()
            P_strType = objBConfg.GetDBType()


            objdb = New DataAccess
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
