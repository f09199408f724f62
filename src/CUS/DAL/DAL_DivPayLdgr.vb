' Follows the same remotable arrangement as the installment ledger holder: the object is reached
' by reference across application domains through MarshalByRefObject. It creates its framework
' helpers and a DataSet when constructed, and keeps working fields for parameters, entity values
' and results. ScrXmlSchema is the only member with behaviour; it stores a schema string unchanged
' and returns Nothing until set.
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports TTDataAccess.FRW.TTDataAccess
Imports TTDataAccess.FRW.Logger
Imports DAL_THEMEPROCBS.clsTHEMEPROCBS
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTSeqCreator
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTUnAuthorized
Imports THEMEPROCBS.BRValidation
Namespace CUS.DAL
Public Class DAL_DivPayLdgr
    Inherits MarshalByRefObject
    Dim objTDll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Dim objBnkSys As New DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objSeq As THEMEPROCBSFRW.FRW.TTSeqCreator.clsDAL_SeqCreator
    Dim objXMLMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim DSObj As DataSet
    Dim colResult() As Collection
    Dim colParam As Collection
    Dim colParamName As Collection
    Dim colnEntVar() As Collection
    Dim intResult As Integer
    Dim p_Result As Int32
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim StrErrMsg As String
    Dim XMLSchema As String
    ''' <summary>
    ''' Created with the instance, unlike DSObj, which stays Nothing until assigned.
    ''' </summary>
    Dim ds As New DataSet
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property
End Class
End Namespace
