' Copies account rows from the first worksheet of an Excel workbook into the SQL Server table
' Lon_tCollDet. FnInitComp reads the configured database type into a fresh DataAccess.
' FnInsertData reads the user, menu and date-time entries from the request XML to build a
' transaction id and opens that id's connection through objDATxn. It then reads the workbook over
' OLE DB and streams the rows through SqlBulkCopy to the connection string from ObjDb1. The
' outcome is returned in element 0 of StrLclRet, a field array that every call reuses.
Imports THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.CBS_Config.CBS_Config
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBS.BRValidation.ClsBRValidation
Imports System.Data.SqlDbType
Imports System.Data.SqlClient
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports System.Data.OleDb
Imports System.Data.Common

Namespace DAL_CustInfo
Public Class DAL_AcctEnq

    Inherits MarshalByRefObject
    Private P_CnStr, P_strType As String
    Private p_Result As Integer
    Private dataread As SqlDataReader
    Private intResult As Integer
    ''' <summary>
    ''' Each array has three elements, indices 0 to 2, and no code in this class writes elements 1
    ''' or 2.
    ''' </summary>
    Private StrRet(2), StrLclRet(2) As String
    Private intRet As Integer
    Private DSObj As DataSet
    Private colParam, colparamName As Collection
    Private cnSQL As New SqlConnection
    Private Coln() As Collection
    Private DS As New DataSet
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim strerrmsg As String = "<ERRMSG></ERRMSG>"
    Dim objBConfg As New CBS_Config
    Dim objXMLMsg As New clsXMLMessage
    Dim objTheDll As New StrManip
    Dim objdb As New DataAccess
    Dim objDATxn As New DAComCon
    Dim objbr As New ClsBRValidation
    Dim objBnkSysGen As New clsTHEMEPROCBSGEN
    Dim ObjDb1 As New DAComCon
    Dim strConn As String
    Dim datast As DataSet
    Dim objTxn As New DAComCon

    ''' <summary>
    ''' Replaces objdb with a new DataAccess tagged with the configured database type. The
    ''' connection string is only kept in P_CnStr, and configuration errors are rethrown unchanged.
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

    ''' <summary>
    ''' An empty filepath returns "0" without touching the XML or any connection. Errors from the
    ''' XML step, the connections or the query reach the caller, and the workbook connection is
    ''' still closed.
    ''' </summary>
    Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal filename As String) As String()
        Dim cn As New System.Data.OleDb.OleDbConnection
        Try
            If filepath <> "" Then
                Dim objColVal As New Collection
                Dim objCol As New Collection
                Dim dsTemp As New DataSet
                Dim strCommand As String
                ' Coln and DS go through the XML helper together with the request, and Coln is
                ' then read below for the ev* entries.
                objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg, "")
                strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)

                Dim UsrId As String
                Dim MnuId As String
                Dim DateTime As String
                With objBnkSysGen



                    UsrId = .FnRtnEntColValue(Coln, "evUsrId")
                    MnuId = .FnRtnEntColValue(Coln, "evMnuId")
                    DateTime = .FnRtnEntColValue(Coln, "evDateTime")

                End With
                ' The three values are joined with no separator, so "U1", "M2" and "D3" give
                ' "U1M2D3".
                Dim TxnId As String = UsrId & MnuId & DateTime
                strConn = objBConfg.GetCnStr
                objDATxn.FuncCreateConnection(TxnId, strConn)

                ' flag "1" uses Jet 4.0 with Excel 8.0. Any other value uses ACE 12.0 with Excel
                ' 12.0 and HDR=Yes, so the first row gives the column names that the mappings
                ' match.
                If flag = "1" Then
                    cn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filepath & ";Extended Properties=""Excel 8.0;IMEX=2""")
                Else

                    cn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filepath & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2""")
                End If
                cn.Open()
                ' A row is kept when any of the four columns has a value, so rows blank in all
                ' four are skipped.
                strCommand = "SELECT *,[Status]   FROM [Sheet1$]  where   [AcctID] Is Not Null OR [FromDt] Is Not Null OR [ToDt] Is Not Null or [Status] Is Not Null"

                Dim dbCommand As OleDbCommand = New OleDb.OleDbCommand(strCommand, cn)
                Dim dbReader As DbDataReader = dbCommand.ExecuteReader()
                Try

                    Dim strDestConn As String = ObjDb1.FuncGetConnString
                    ' KeepIdentity makes the server keep identity values from the source instead
                    ' of generating its own. Only the four mapped columns are copied.
                    Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(strDestConn, SqlBulkCopyOptions.KeepIdentity)
                        bulkCopy.ColumnMappings.Add("AcctID", "AcctID")
                        bulkCopy.ColumnMappings.Add("FromDt", "FromDt")
                        bulkCopy.ColumnMappings.Add("ToDt", "ToDt")
                        bulkCopy.ColumnMappings.Add("Status", "Status")
                        bulkCopy.DestinationTableName = "Lon_tCollDet"

                        ' Write from the source to the destination.
                        Try

                            bulkCopy.WriteToServer(dbReader)
                            dbReader.Close()

                            ' Set only when WriteToServer returns. A caught exception sets
                            ' p_Result to 0, so the check below reports the failure.
                            p_Result = -1
                        Catch ex As Exception
                            p_Result = 0
                        End Try
                    End Using

                Finally
                    If Not (dbReader Is Nothing) Then
                        dbReader.Dispose()
                    End If
                End Try
                cn.Close()

                ' This method only assigns -1 or 0 here: a completed copy gives "-1" and a caught
                ' copy error gives "0".
                If p_Result >= 1 Or p_Result = -1 Then
                    StrLclRet(0) = "-1"              'Success

                Else
                    StrLclRet(0) = "0"
                    intResult = 0
                End If
                Return StrLclRet
            Else
                StrLclRet(0) = "0"
                Return StrLclRet
            End If
        Catch
            Throw
        Finally
            ' Runs on every path, including rethrown errors, and closing an already closed
            ' connection has no effect.
            cn.Close()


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
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
End Class
End Namespace
