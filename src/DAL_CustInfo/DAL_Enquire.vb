' Imports rows from an uploaded Excel workbook into Lon_tCollDet and carries screen settings for
' two remotable classes. DAL_Enquire.FnInsertData parses the request XML for user, menu and time,
' creates a connection keyed on them, reads the first sheet through an OLE DB provider chosen by
' flag, and streams the rows to SQL Server with SqlBulkCopy. The outcome is "-1" or "0" in slot 0
' of a string array held in a field. DAL_AssetsLiab holds only the configuration setup and screen
' properties.
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.CBS_Config
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Math
Imports THEMEPROCBS.BRValidation
Imports THEMEPROCBS.THEMEPROCBSGEN
Namespace DAL_CustInfo
Public Class DAL_Enquire
    Inherits MarshalByRefObject
    Dim P_CnStr, P_strType As String
    Dim p_Result As Integer
    Dim dataread As SqlClient.SqlDataReader
    Dim intResult As Integer
    Dim StrRet(2), StrLclRet(2) As String
    Dim intRet As Integer
    Dim DSObj As DataSet
    Dim colParam, colparamName As Collection
    Dim cnSQL As New SqlClient.SqlConnection
    Dim Coln() As Collection
    Dim DS As New DataSet
    Dim _ScrXmlSchema, _ScrXmlCaption As String

    Dim strerrmsg As String = "<ERRMSG></ERRMSG>"
    Dim objBConfg As New CBS_Config
    Dim objXMLMsg As New clsXMLMessage
    Dim objTheDll As New StrManip
    Dim objdb As New DataAccess
    Dim objDATxn As New DAComCon
    Dim objbr As New BRValidation.ClsBRValidation
    Dim objBnkSysGen As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Dim ObjDb1 As New DAComCon
    Dim strConn As String
    Dim datast As DataSet
    Dim objTxn As New DAComCon
    ''' <summary>
    ''' Reads the connection string and database type from CBS_Config and sets that type on a new
    ''' DataAccess.
    ''' </summary>
    Public Function FnInitComp() As Object
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New DataAccess
            objdb.propDBType = P_strType
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' An empty filepath skips all work and returns "0"; StrLclRet is a field, so every call
    ''' returns the same array and slots 1 and 2 keep earlier contents.
    ''' </summary>
    Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal filename As String) As String()
        Dim cnExcel As New System.Data.OleDb.OleDbConnection
        Try
            If filepath <> "" Then
                Dim colparam As New Collection
                Dim colparamname As New Collection
                Dim dss As New DataSet
                ' Fills Coln and DS from the request; Coln then supplies the user, menu and time
                ' values read below.
                objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg, "")
                strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)
                Dim strUserId, strMnuId, strDateTm As String
                With objBnkSysGen
                    strUserId = .FnRtnEntColValue(Coln, "evUsrId")
                    strMnuId = .FnRtnEntColValue(Coln, "evMnuId")
                    strDateTm = .FnRtnEntColValue(Coln, "evDateTime")
                End With
                ' The unique id is plain concatenation, e.g. user "U1", menu "M7" and time "T9"
                ' give "U1M7T9", and is passed with the configured connection string to
                ' FuncCreateConnection.
                Dim strUniqueId As String = strUserId & strMnuId & strDateTm
                strConn = objBConfg.GetCnStr
                objDATxn.FuncCreateConnection(strUniqueId, strConn)
                ' flag "1" selects the Jet 4.0 provider for Excel 8.0 workbooks; any other value
                ' selects ACE 12.0 for Excel 12.0 with the first row read as headers.
                If flag = "1" Then
                    cnExcel = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + filepath + ";Extended Properties=""Excel 8.0;IMEX=2""")
                Else
                    cnExcel = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + filepath + ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2""")
                End If
                cnExcel.Open()
                Dim strQuery As String
                ' Rows where all four of AcctID, FromDt, ToDt and Status are null are left out, so
                ' blank lines at the end of the sheet are not copied.
                strQuery = "SELECT *,[Status]   FROM [Sheet1$]  where   [AcctID] Is Not Null OR [FromDt] Is Not Null OR [ToDt] Is Not Null or [Status] Is Not Null"
                Dim excelCommand = New OleDbCommand(strQuery, cnExcel)
                Dim dataRead As Common.DbDataReader = excelCommand.ExecuteReader()
                Try
                    Dim strConnection As String = ObjDb1.FuncGetConnString()
                    ' The bulk copy opens its own connection from FuncGetConnString rather than
                    ' the one created above, and KeepIdentity writes source identity values
                    ' instead of letting the table assign them.
                    Using bulkCopy As SqlClient.SqlBulkCopy = New SqlClient.SqlBulkCopy(strConnection, SqlClient.SqlBulkCopyOptions.KeepIdentity)
                        ' Only mapped columns are copied; other sheet columns are ignored, and a
                        ' missing mapped header makes WriteToServer fail.
                        bulkCopy.ColumnMappings.Add("AcctID", "AcctID")
                        bulkCopy.ColumnMappings.Add("FromDt", "FromDt")
                        bulkCopy.ColumnMappings.Add("ToDt", "ToDt")
                        bulkCopy.ColumnMappings.Add("Status", "Status")
                        bulkCopy.DestinationTableName = "Lon_tCollDet"
                        Try
                            bulkCopy.WriteToServer(dataRead)
                            dataRead.Close()
                            p_Result = -1
                        Catch Ex As Exception
                            p_Result = 0
                        End Try
                    End Using
                Finally
                    If dataRead IsNot Nothing Then
                        dataRead.Dispose()
                    End If
                End Try
                cnExcel.Close()
                ' Only -1 or 0 is stored in p_Result above, so success gives "-1" and a failed
                ' copy "0".
                If p_Result >= 1 Or p_Result = -1 Then
                    StrLclRet(0) = "-1"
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
            ' Closing an already closed OLE DB connection does nothing, so this also runs after
            ' the close above or when opening failed.
            cnExcel.Close()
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

''' <summary>
''' Shares DAL_Enquire's configuration setup and screen properties but has no data methods of its
''' own.
''' </summary>
Public Class DAL_AssetsLiab
    Inherits MarshalByRefObject
    Dim P_CnStr, P_strType As String
    Dim p_Result As Integer
    Dim dataread As SqlClient.SqlDataReader
    Dim intResult As Integer
    Dim StrRet(2), StrLclRet(2) As String
    Dim intRet As Integer
    Dim DSObj As DataSet
    Dim colParam, colparamName As Collection
    Dim cnSQL As New SqlClient.SqlConnection
    Dim Coln() As Collection
    Dim DS As New DataSet
    Dim _ScrXmlSchema, _ScrXmlCaption As String

    Dim strerrmsg As String = "<ERRMSG></ERRMSG>"
    Dim objBConfg As New CBS_Config
    Dim objXMLMsg As New clsXMLMessage
    Dim objTheDll As New StrManip
    Dim objdb As New DataAccess
    Dim objTxn As New DAComCon
    Dim objbr As New BRValidation.ClsBRValidation

    Public Function FnInitComp() As Object
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New DataAccess
            objdb.propDBType = P_strType
        Catch ex As Exception
            Throw
        Finally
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
