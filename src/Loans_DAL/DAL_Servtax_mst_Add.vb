' FnSAM_sChkBrid passes an XML string to the SAM_sChkBrid procedure through objTxn. It turns the
' Result column of the first returned row into a "-1" or "0" flag. Option Strict Off lets that
' column, read as Object, be compared directly with -1 through late binding.
Option Strict Off
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports WELNONO.DAL_WELNONO
Imports Microsoft.VisualBasic
Imports WELNONOFRW


Namespace Loans_DAL
''' <summary>
''' Service tax master add component. FuncInitComp reads the connection string and database type
''' from clsWELNONO.
''' </summary>
Public Class DAL_Servtax_mst_Add
#Region "Variable Declaration"


    Private P_strType As String        'Stores the Type of DBMS 
    Private P_cnStr As String          'Connection String
    Private StrRetValue As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Private Result As Integer
    Private strerrmsg As String
    Private StrLclRet(2), strUnAuth(2), StrRet(2) As String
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
    Private p_Result As Integer

    Private ObjTTdll As New FRW.TTDeveloper.StrManip
    Private objtdll As New FRW.TTDeveloper.StrManip
    Private ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Private cnSQL As New SqlConnection
    Private cnOLE As New OleDbConnection
    Private objErr As New FRW.TTErrorHandler.ErrorHandler
    Private drSqlRead As SqlDataReader
    Private droleRead As OleDbDataReader
    Private objDB As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objxml As New FRW.TTXMLMessage.clsXMLMessage
    Private objunauth As New FRW.TTUnAuthorized.TTUnAuthorized
    Private objBr As New BRValidation.ClsBRValidation
    Dim dss As DataSet, dsup As New DataSet, ds As New DataSet, dsby, objdss As DataSet
    Dim DSobj As DataSet
    Dim objds As New DataSet
    Dim colParam As New Collection
    Dim colparamname As New Collection
    Dim colResult() As Collection
    Dim colDisplay As New Collection
    Dim colnEntVar() As Collection
#End Region
    ''' <summary>
    ''' Replaces objDB with a new DataAccess so that it carries the database type read here.
    ''' GetDBType must return numeric text for CInt to succeed; otherwise the conversion error is
    ''' rethrown to the caller.
    ''' </summary>
    Public Function FuncInitComp()

        Try

            P_cnStr = ObjWELNONO.GetCnStr
            P_strType = ObjWELNONO.GetDBType
            objDB = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objDB.propDBType = CInt(P_strType) 
        Catch
            Throw
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Goes through objTxn rather than objDB, so it does not depend on FuncInitComp having run. The
    ''' procedure must return at least one table with one row, because row 0 of table 0 is read
    ''' without a count check.
    ''' </summary>
    Public Function FnSAM_sChkBrid(ByVal strUniqueID As String, ByVal strBRXML As String) As String()
        Try

            
            colParam = New Collection
            colParam.Add(strBRXML)
            DSobj = objTxn.FuncSPRtnDS(strUniqueID, "SAM_sChkBrid", colParam)
            If DSobj.Tables(0).Rows(0)("Result") = -1 Then
                ' Only slot 0 of the shared StrLclRet field is written, so slots 1 and 2 keep
                ' their earlier contents.
                StrLclRet(0) = "-1"
            Else
                StrLclRet(0) = "0"
            End If
            Return StrLclRet

        Catch
            Throw
        Finally

        End Try
    End Function

    

   
    ''' <summary>
    ''' Adds a string column to the first table and sets it on row 0 only. A name already present in
    ''' the table makes Columns.Add throw, and an empty table has no row 0 to write.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)

        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try

    End Function

   

#Region " Web Service Property "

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
