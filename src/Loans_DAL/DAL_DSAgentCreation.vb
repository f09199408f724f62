' Prepares a data-access object for its callers. FuncInitComp takes the connection string and
' database type from the clsTHEMEPROCBS helper and replaces the DataAccess instance with one set
' to that type. FnAssignToDS adds a named string value to the first row of a DataSet, and
' ScrXmlCaption and ScrXmlSchema store strings given by the caller. Many helpers, DataSets and
' collections are created with each instance, so construction builds them all even when only one
' method is used.
Imports DAL_THEMEPROCBS
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports DAL_THEMEPROCBS.clsTHEMEPROCBS
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports TTDataAccess.FRW.logger
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.CBS_Config
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTUnAuthorized

Namespace Loans_DAL
Public Class DAL_DSAgentCreation
    Dim P_strType As String
    Dim P_cnStr As String

    Dim StrRetValue As String

    Dim _ScrXmlCaption As String
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
    Private _ScrXmlSchema As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    Dim Result As Integer
    Dim strerrmsg As String
    Dim StrLclRet(2) As String
    Dim strUnAuth(2) As String
    Dim StrRet(2) As String

    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strCrtdDt As String
    Dim strMnuId As String
    Dim strOprn As String

    Dim strTblName As String
    Dim strxmlstring As String
    Dim IsHistory As String
    Dim strlang As String
    Dim mode As String
    Dim intResult As Integer
    Dim lngRows As Long
    Dim lngCols As Long
    Dim lngLoop As Long
    Dim p_Result As Int32

    Dim ObjTTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Dim objStrManip As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Dim ObjTHEMEPROCBS As New DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim cnSQL As New SqlConnection
    Dim cnOLE As New OleDbConnection

    Dim objErr As New ErrorHandler
    Dim drSqlRead As SqlDataReader
    Dim droleRead As OleDbDataReader
    Dim objDB As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objxml As New clsXMLMessage
    Dim objunauth As New THEMEPROCBSFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Dim objBr As New BRValidation.ClsBRValidation

    Dim dss As DataSet
    Dim dsup As New DataSet
    Dim ds As New DataSet
    Dim dsby As DataSet
    Dim objdss As DataSet
    Dim DSobj As DataSet
    Dim objds As New DataSet
    Dim colParam As New Collection
    Dim colparamname As New Collection
    Dim colResult() As Collection
    Dim colDisplay As New Collection
    Dim colnEntVar() As Collection

    ''' <summary>
    ''' Unlike DAL_DDReconciliation.FnInitComp, the settings come from clsTHEMEPROCBS rather than
    ''' CBS_Config. CInt fails on non-numeric type text, and the exception is rethrown unchanged.
    ''' The function declares no return type and returns Nothing.
    ''' </summary>
    Public Function FuncInitComp()

        Try
            P_cnStr = ObjTHEMEPROCBS.GetCnStr
            P_strType = ObjTHEMEPROCBS.GetDBType
            objDB = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objDB.propDBType = CInt(P_strType)

        Catch
            Throw
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Same rules as the copy in DAL_CustomerMob_Upt: table 0 needs a row, the column name must be
    ''' new, and ItmVal must not be Nothing. The DataSet passed in is changed in place.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)

        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
            Exit Function
        Catch ex As Exception
            Throw
        End Try

    End Function

End Class

End Namespace
