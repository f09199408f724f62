' Declares a data-access class for selling whose only behaviour is the ScrXmlSchema property,
' which stores and returns a schema string. The other members are fields, and each field declared
' with New creates its helper object whenever an instance is constructed.
Imports TTDataAccess.FRW.TTDataAccess
Imports System.Data
Imports System.Data.SqlClient
Imports THEMEPROCBS.DAL_THEMEPROCBS.clsTHEMEPROCBS
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTSeqCreator
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Namespace CustInfo.DAL
Public Class DAL_Selling
    Inherits MarshalByRefObject

    Private objTDll As New StrManip
    Private objBnkSys As New DAL_THEMEPROCBS.clsTHEMEPROCBS
    Private objTxn As New DAComCon
    Private objSeq As clsDAL_SeqCreator
    Private objXMLMsg As New clsXMLMessage
    Private DSObj As DataSet
    Private colResult() As Collection
    Private colParam As Collection
    Private colParamName As Collection
    Private intResult As Integer
    Private p_Result As Integer
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private StrErrMsg As String
    Private XMLSchema As String

    Public Property ScrXmlSchema() As String
        Get
            ScrXmlSchema = XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property

End Class
End Namespace
