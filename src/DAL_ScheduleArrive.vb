' Holds data-access fields and a helper that writes one string value into a column across every
' row of a DataSet's first table.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW

Public Class DAL_ScheduleArrive

    Private P_CnStr As String                               'Object of CBS_Config.CBS_Config 
    Private P_strType As String                             'Object of CBS_Config.CBS_Config 
    Private p_Result As Integer
    Private intResult As Integer
    Private StrRet(2), StrLclRet(2) As String
    Private DSObj As DataSet                                'Dataset used for many purpose
    Private colParam As Collection                          'Collection used for params
    Private Coln() As Collection                            'Collection used for output param    
    Dim ds As DataSet = New DataSet                     'Dataset
    Dim dtreader As SqlDataReader          'declare sqldatareader object
    Dim cnsql As New SqlConnection          'declare sqlconnection object    
    Dim cnole As New OleDbConnection                        'declare oledb connection object
    Private strErrMsg As String
    Private strLang As String
    Private _ScrXmlSchema As String

    Private colnEntVar() As Collection
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objUnAuth As New FRW.TTUnAuthorized.TTUnAuthorized
    Dim objTTDepr As New FRW.TTDeveloper.StrManip
    Dim objBConfg As New FRW.CBS_Config.CBS_Config
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objdb As New DataAccess
    Dim objTxn As New DAComCon

    ''' <summary>
    ''' Adds the column only when it is missing, so repeated calls with the same name are allowed.
    ''' An empty ItmVal leaves every row untouched, although the column is still added. Example: a
    ''' three-row table given ItmVal "X" ends with "X" in all three rows.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)

        Try
            If DSet.Tables(0).Columns.Contains(ItmName) = False Then DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            For intLoop As Integer = 0 To DSet.Tables(0).Rows.Count - 1
                If ItmVal <> "" Then
                    DSet.Tables(0).Rows(intLoop).Item(ItmName) = ItmVal.ToString
                End If
            Next
        Catch
            Throw
        End Try

    End Function

End Class
