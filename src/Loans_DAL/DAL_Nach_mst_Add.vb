' Checks whether a branch exists by calling the stored procedure SAM_sChkBrid through objTxn under
' a caller-supplied id, and reports "-1" or "0". FuncInitComp takes its configuration from
' clsWELNONO rather than CBS_Config. A private helper appends one string column to the first table
' of a DataSet and fills its first row. Two properties hold caller strings.
Option Explicit On
Option Strict Off

Imports System
Imports WELNONOFRW
Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
Imports WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
Imports WELNONO.WELNONOGEN.clsWELNONOGEN
Imports TTDataAccess.FRW.TTDataAccess.DataAccess
Imports TTDataAccess.FRW.TTDataAccess.DataAccess.UdtDataAccessType

Namespace Loans_DAL
Public Class DAL_Nach_mst_Add

#Region "Member Variables"

    Private P_strType As String
    Private P_cnStr As String
    Private StrRetValue As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim Result As Integer
    Private strerrmsg As String
    ''' <summary>
    ''' Shared result array of FnSAM_sChkBrid; a caller that keeps it sees it change on the next
    ''' check.
    ''' </summary>
    Private StrLclRet(2) As String
    Private strUnAuth(2) As String
    Private StrRet(2) As String
    Private strscreen As String
    Private strCrtdBy As String
    Private strCrtdDt As String
    Private strMnuId As String
    Private strOprn As String
    Private strTblName As String
    Private strxmlstring As String
    Private IsHistory As String
    Private strlang As String
    Private mode As String
    Private intResult As Integer
    Private lngRows As Long
    Private lngCols As Long
    Private lngLoop As Long
    Dim p_Result As Integer

    Dim ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objtdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Private cnSQL As New System.Data.SqlClient.SqlConnection
    Private cnOLE As New System.Data.OleDb.OleDbConnection
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim drSqlRead As System.Data.SqlClient.SqlDataReader
    Dim droleRead As System.Data.OleDb.OleDbDataReader
    Dim objDB As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objunauth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Dim objBr As New WELNONO.BRValidation.ClsBRValidation
    Dim dss As DataSet
    Dim dsup As New DataSet
    Dim ds As New DataSet
    Dim dsby As DataSet
    Dim objdss As DataSet
    Dim DSobj As DataSet
    Dim objds As New DataSet
    Private colParam As New Collection
    Private colparamname As New Collection
    Private colResult() As Collection
    Private colDisplay As New Collection
    Private colnEntVar() As Collection
#End Region

#Region "Class initialization"
    ''' <summary>
    ''' Reads the connection string and database type from clsWELNONO, then replaces objDB with a
    ''' new DataAccess of that type. Errors are rethrown unchanged.
    ''' </summary>
    Public Function FuncInitComp()
        Try
            P_cnStr = ObjWELNONO.GetCnStr
            P_strType = ObjWELNONO.GetDBType
            objDB = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objDB.propDBType = P_strType
        Catch
            Throw

        End Try
    End Function

#End Region


#Region "Check for Branch ID"
    'Purpose:Check for Branch ID
    Public Function FnSAM_sChkBrid(ByVal strUniqueID As String, ByVal strBRXML As String) As String()
        Try
            ' A fresh collection per call keeps parameters from an earlier call from piling up
            ' ahead of this one.
            colParam = New Collection
            ' Answers "-1" in element 0 when the branch that strBRXML names exists, else "0". The
            ' same field array is returned on every call, and nothing in this class sets elements
            ' 1 and 2.
            colParam.Add(strBRXML)
            DSobj = objTxn.FuncSPRtnDS(strUniqueID, "SAM_sChkBrid", colParam)
            ' Reads only the first row of the first result table. An empty result raises an error
            ' that the Catch rethrows. Option Strict Off lets the untyped cell be compared with -1
            ' directly.
            If DSobj.Tables(0).Rows(0)("Result") = -1 Then
                StrLclRet(0) = "-1"
            Else
                StrLclRet(0) = "0"
            End If
            Return StrLclRet
        Catch
            Throw
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Requires DSet to hold a table 0 with at least one row, and returns Nothing. Given ItmName
    ''' "Br" and ItmVal "001", it adds a String column Br and puts "001" in row 0. Any later rows
    ''' get DBNull. A name already present makes Columns.Add throw, and a Nothing value fails at
    ''' ToString; both errors are rethrown.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function

#Region " NACH Entry Maintanence Add "
    ''' <summary>
    ''' Holds a caller string; nothing in this class reads it.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption

        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set

    End Property


    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema

        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set

    End Property
#End Region

End Class
End Namespace
