' Keeps configuration fields and one schema string. FnInitComp reads the connection string and
' database type from CBS_Config, then builds a new DataAccess with that type. No other member here
' touches them.
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports WELNONOFRW
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.CBS_Config.CBS_Config
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports TTDataAccess.FRW.TTDataAccess.DataAccess.UdtDataAccessType

Namespace DAL_CustInfo
    ''' <summary>
    ''' Derives from MarshalByRefObject, so across an application domain boundary callers use the
    ''' instance by reference through a proxy.
    ''' </summary>
    Public Class DAL_RefinanceClosure
        Inherits MarshalByRefObject

#Region "Class initialization"

        Dim P_CnStr As String

        Dim P_strType As String
        Dim p_Result As Integer
        Dim dataread As SqlDataReader
        Dim intResult As Integer
        Private StrRet(2) As String
        Private StrLclRet(2) As String
        Dim intRet As Integer
        Dim DSObj As DataSet
        Private colParam As Collection
        Private colparamName As Collection
        Dim cnSQL As New SqlConnection
        Dim Coln() As Collection
        Dim DS As New DataSet
        Private _ScrXmlSchema As String
        Private strerrmsg As String
        Private strmsgparam1 As String
        Private strmsgparam2 As String
        Private strerrmsg1 As String

        Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
        Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Private objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
        Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Private objbr As New WELNONO.BRValidation.ClsBRValidation


        ''' <summary>
        ''' With no As clause it returns Nothing. It swaps the DataAccess created with the instance
        ''' for one whose propDBType is the configured type, and any error is rethrown as is.
        ''' </summary>
        Public Function FnInitComp()
            Try
                P_CnStr = objBConfg.GetCnStr
                P_strType = objBConfg.GetDBType
                objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
                objdb.propDBType = P_strType
            Catch ex As Exception
                Throw
            End Try
        End Function

#End Region


        ''' <summary>
        ''' A plain holder for a caller-supplied string, not read by any code in this class.
        ''' </summary>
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
