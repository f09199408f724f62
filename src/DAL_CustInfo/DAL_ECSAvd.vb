' Copies rows from the first worksheet of an Excel workbook into the SQL Server table
' LON_tEcsAdvData. FnInitComp hands the configured database type to a new DataAccess. FnInsertData
' takes the request XML and joins its user, menu and date-time entries into a transaction id.
' objDATxn opens a connection for that id before the workbook is opened. Worksheet rows then
' stream from an OLE DB reader into SqlBulkCopy, which targets the connection string from ObjDb1.
' Success or failure comes back in element 0 of the StrLclRet field, and the same array is
' returned by every call.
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
Public Class DAL_ECSAvd

    Inherits MarshalByRefObject
    Private P_CnStr, P_strType As String
    Private p_Result As Integer
    Private dataread As SqlDataReader
    Private intResult As Integer
    ''' <summary>
    ''' Declared with upper bound 2, so three slots each, of which FnInsertData fills only slot 0.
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
    ''' objdb is rebuilt here with propDBType taken from CBS_Config, and P_CnStr keeps the
    ''' connection string. Any exception is rethrown as it is.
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
    ''' filepath "" returns "0" at once, and no workbook or transaction connection is opened.
    ''' Exceptions outside the bulk write propagate after the workbook connection is closed.
    ''' </summary>
    Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal filename As String) As String()
        Dim cn As New System.Data.OleDb.OleDbConnection
        Try
            If filepath <> "" Then
                Dim objColVal As New Collection
                Dim objCol As New Collection
                Dim dsTemp As New DataSet
                Dim strCommand As String
                ' The request passes through the XML helper with Coln and DS before Coln is
                ' searched for the ev* values.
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
                ' The transaction id is plain concatenation in the order user, menu, date-time,
                ' for example "A" & "B" & "C" = "ABC".
                Dim TxnId As String = UsrId & MnuId & DateTime
                strConn = objBConfg.GetCnStr
                objDATxn.FuncCreateConnection(TxnId, strConn)

                ' Any flag other than "1" selects the ACE 12.0 provider with HDR=Yes. "1" selects
                ' Jet 4.0 with Excel 8.0, and IMEX=2 is set on both.
                If flag = "1" Then
                    cn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filepath & ";Extended Properties=""Excel 8.0;IMEX=2""")
                Else

                    cn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filepath & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2""")
                End If
                cn.Open()
                ' A row is skipped only when Amount, Consumercode, Branch, CustomerName and Status
                ' are all empty.
                strCommand = "SELECT *,[Status]   FROM [Sheet1$]  where [Amount] Is Not Null OR  [Consumercode] Is Not Null OR [Branch] Is Not Null OR [CustomerName] Is Not Null or [Status] Is Not Null"

                Dim dbCommand As OleDbCommand = New OleDb.OleDbCommand(strCommand, cn)
                Dim dbReader As DbDataReader = dbCommand.ExecuteReader()
                Try

                    Dim strDestConn As String = ObjDb1.FuncGetConnString
                    ' Without KeepIdentity the destination assigns its own identity values.
                    ' CustomerName is written to Name and Amount to Amt, and the other three
                    ' columns keep their names.
                    Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(strDestConn)
                        bulkCopy.ColumnMappings.Add("Consumercode", "Consumercode")
                        bulkCopy.ColumnMappings.Add("Branch", "Branch")
                        bulkCopy.ColumnMappings.Add("CustomerName", "Name")
                        bulkCopy.ColumnMappings.Add("Amount", "Amt")
                        bulkCopy.ColumnMappings.Add("Status", "Status")
                        bulkCopy.DestinationTableName = "LON_tEcsAdvData"

                        ' Write from the source to the destination.
                        Try

                            bulkCopy.WriteToServer(dbReader)
                            dbReader.Close()

                            ' Set only after WriteToServer returns. An exception caught below
                            ' sets p_Result to 0, so the check after it reports the failure.
                            p_Result = -1
                        Catch ex As Exception
                            p_Result = 0
                        End Try
                    End Using

                Finally
                    ' Runs even when creating the bulk copy throws, so the reader is always
                    ' released.
                    If Not (dbReader Is Nothing) Then
                        dbReader.Dispose()
                    End If
                End Try
                cn.Close()

                ' Only two values arrive here: -1 after a finished WriteToServer gives "-1", and 0
                ' after a caught error gives "0".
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
            ' Closes the workbook on success and on rethrown errors, and a second Close on a
            ' closed connection does nothing.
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
