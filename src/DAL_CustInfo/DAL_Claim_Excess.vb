' Keeps configuration, XML message, string, data access and business-rule helpers for a claim
' excess data layer, along with result arrays, message strings and a stored screen schema.
' FnInitComp has to run first to load the connection string and database type. Until then, the
' DataAccess made with the objdb field has no type set by this class.
Imports System.Data.SqlClient
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBS.BRValidation
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.CBS_Config

Namespace DAL_CustInfo
    Public Class DAL_Claim_Excess
        Inherits MarshalByRefObject
#Region "Class Level Variable Declaration Part Begin.."
        Dim P_CnStr As String
        Dim P_strType As String
        Dim p_Result As Integer
        Dim dataread As SqlDataReader
        Dim intResult As Integer

        Dim StrRet(2) As String
        Dim StrLclRet(2) As String
        Dim intRet As Integer
        Dim DSObj As DataSet
        Dim colParam As Collection
        Dim colparamName As Collection
        Dim cnSQL As New SqlConnection
        Dim Coln As Collection()
        Dim DS As New DataSet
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


#End Region

#Region "Combo Base Data Fill"

        ''' <summary>
        ''' Stores the configured connection string and type in P_CnStr and P_strType, then replaces
        ''' objdb so the new instance carries that type. If the type is not numeric, CInt fails and
        ''' the Catch rethrows the same exception.
        ''' </summary>
        Public Function FnInitComp()
            'Purpose : Initialization of Component Level Variable

            Try
                P_CnStr = objBConfg.GetCnStr
                P_strType = objBConfg.GetDBType

                objdb = New DataAccess
                objdb.propDBType = CInt(P_strType)

            Catch ex As Exception
                Throw

            Finally

            End Try
        End Function
#End Region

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
