' Copies account, security and property IDs from the first worksheet of an uploaded Excel file
' into the SQL Server table Lon_tCersaiUpload, and returns rows for a unique ID as XML.
' FnInsertData parses the request XML into the shared Coln and DS fields and builds a key from the
' user, menu and timestamp entries. It then opens the workbook through OLE DB and streams its rows
' into SqlBulkCopy. FnUpdate passes a unique ID with the name Lon_sTaging and turns the returned
' dataset into XML. Both methods return string arrays whose element 0 carries the status code.
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBS.BRValidation
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.CBS_Config
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTSeqCreator
Imports System.Configuration.ConfigurationManager
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Data.DataSet
Namespace DAL_CustInfo
    Public Class DAL_Cersai_Rpt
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
        ''' Caches the configured connection string and database type, then gives objdb a fresh
        ''' DataAccess set to that type. CInt throws when the configured type is not numeric, and
        ''' the Catch rethrows it unchanged.
        ''' </summary>
        Public Function FnInitComp()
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


#Region "Checkeddetails upload"
        ''' <summary>
        ''' Element 0 of the result is "-1" once the bulk copy has run and "0" when it fails or
        ''' filepath is empty. StrLclRet is a class field, so each call sets only element 0.
        ''' </summary>
        Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal filename As String) As String()
            Dim cnExcel As New OleDbConnection
            Try
                If filepath <> "" Then

                    Dim tempcollNode As New Collection
                    Dim params As New Collection
                    Dim strTemp As String
                    Dim cmdcheck As OleDbCommand
                    Dim dscheck As New DataSet
                    Dim strmnuid As String
                    Dim strdate As String
                    Dim uname As String
                    Dim struniqueid As String
                    Dim stuff As String

                    ' Coln and DS are class fields, so after this call they hold the parsed
                    ' request until the next call on the same instance.
                    objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg)
                    strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)
                    uname = objBnkSysGen.FnRtnEntColValue(Coln, "evUsrId")
                    strmnuid = objBnkSysGen.FnRtnEntColValue(Coln, "evMnuId")
                    strdate = objBnkSysGen.FnRtnEntColValue(Coln, "evDateTime")
                    ' The key is plain concatenation with no separator: user U1, menu M5 and time
                    ' T9 give U1M5T9, which goes with the configured connection string to
                    ' FuncCreateConnection.
                    struniqueid = uname & strmnuid & strdate

                    strConn = objBConfg.GetCnStr
                    objDATxn.FuncCreateConnection(struniqueid, strConn)

                    ' Only flag "1" picks Jet 4.0 with Excel 8.0 properties. Any other value,
                    ' empty included, picks ACE 12.0 with HDR=Yes, so the sheet's first row must
                    ' carry the headers the query names.
                    If flag = "1" Then
                        cnExcel = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filepath & ";Extended Properties=""Excel 8.0;IMEX=2""")
                    Else
                        cnExcel = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filepath & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2""")

                    End If
                    cnExcel.Open()

                    ' Keeps a row when any of the three columns has a value, so only fully blank
                    ' rows are skipped; a row with only SecID filled is copied with nulls in the
                    ' other two.
                    strTemp = "Select [AcctID],[SecID],[PropID] from [Sheet1$] where  [AcctID] Is Not Null OR[SecID] Is Not Null OR[PropID] Is Not Null"
                    cmdcheck = New OleDbCommand(strTemp, cnExcel)
                    Dim dataread As DbDataReader = cmdcheck.ExecuteReader()
                    Try
                        Dim strDestConn As String = ObjDb1.FuncGetConnString()

                        ' Rows stream from the Excel reader to the connection string given by
                        ' ObjDb1 without being loaded into memory first, and KeepIdentity keeps
                        ' identity values taken from the source.
                        Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(strDestConn, SqlBulkCopyOptions.KeepIdentity)
                            bulkCopy.ColumnMappings.Add("AcctID", "AcctID")
                            bulkCopy.ColumnMappings.Add("SecID", "SecID")
                            bulkCopy.ColumnMappings.Add("PropID", "PropID")

                            bulkCopy.DestinationTableName = "Lon_tCersaiUpload"
                            Try
                                bulkCopy.WriteToServer(dataread)
                                dataread.Close()
                                p_Result = -1

                            Catch ex As Exception
                                ' The copy error is swallowed here and only sets p_Result to 0, so
                                ' the caller gets "0" instead of an exception.
                                p_Result = 0
                            End Try

                        End Using


                    Finally
                        ' Disposes the reader even when WriteToServer throws before its Close
                        ' runs.
                        If dataread IsNot Nothing Then
                            dataread.Dispose()
                        End If
                    End Try


                    cnExcel.Close()

                    If (p_Result >= 1) Or (p_Result = -1) Then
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
                ' Also runs when an earlier step throws, so the workbook connection is released
                ' before the rethrown error leaves the method.
                cnExcel.Close()

            End Try
        End Function

#End Region

#Region "Checkedsumup"
        ''' <summary>
        ''' The result is "0" with the dataset as XML in element 1 when the first table has rows. No
        ''' table, or an empty first table, gives "-1" with element 1 left as Nothing.
        ''' </summary>
        Public Function FnUpdate(ByVal strUnqID As String) As String()

            ' This local array hides the class field of the same name, so each call returns a new
            ' array and earlier results stay unchanged.
            Dim StrRet(2) As String
            Try
                DSObj = objTxn.FuncSPRtnDS(strUnqID, "Lon_sTaging")
                If DSObj.Tables.Count > 0 Then
                    If DSObj.Tables(0).Rows.Count > 0 Then
                        StrRet(0) = "0"
                        StrRet(1) = objTheDll.FnDSToXML(DSObj)
                    Else
                        StrRet(0) = "-1"
                    End If
                Else
                    StrRet(0) = "-1"
                End If

                Return StrRet
            Catch ex As Exception
                Throw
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
