' Bulk-loads worksheet rows into the SQL Server table Lon_tCollDet. FnInsertData parses the
' request XML, forms an id from its user, menu and date-time entries and registers a connection
' under it. It then opens the workbook through OLE DB and streams a reader over Sheet1 into a
' SqlBulkCopy that maps four columns. Success is reported as "-1" and an empty path or a failed
' copy as "0", in element 0 of an array the instance keeps and returns each time.
Option Explicit On


Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports WELNONOFRW
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.CBS_Config.CBS_Config
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports TTDataAccess.FRW.TTDataAccess.DataAccess.UdtDataAccessType

Namespace DAL_CustInfo
    ''' <summary>
    ''' MarshalByRefObject as base lets callers in another application domain reach the instance by
    ''' reference through a proxy.
    ''' </summary>
    Public Class DAL_Notification
        Inherits MarshalByRefObject

        Dim P_CnStr As String
        Dim P_strType As String

        Dim p_Result As Integer
        Dim dataread As SqlDataReader
        Dim intResult As Integer
        Private StrRet(2) As String
        ''' <summary>
        ''' Returned by FnInsertData as the same array object on every call. Element 0 is
        ''' overwritten each time, and nothing here sets elements 1 and 2.
        ''' </summary>
        Private StrLclRet(2) As String
        Dim intRet As Integer
        Dim DSObj As DataSet
        Private colParam As Collection
        Private colparamName As Collection
        Dim cnSQL As New SqlConnection
        Dim Coln() As Collection
        Dim DS As New DataSet
        Private _ScrXmlSchema As String
        Private _ScrXmlCaption As String
        Private strerrmsg As String = "<ERRMSG></ERRMSG>"

        Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
        Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Private objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
        Private objDATxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Private objbr As New WELNONO.BRValidation.ClsBRValidation
        Private objBnkSysGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
        Private ObjDb1 As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Private strConn As String
        Dim datast As DataSet
        Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
#Region " Class Initialization "
        ''' <summary>
        ''' Returns Nothing for want of an As clause. FnInsertData gets its connection strings
        ''' elsewhere, so it works whether or not this ran first.
        ''' </summary>
        Public Function FnInitComp()
            Try
                P_CnStr = objBConfg.GetCnStr
                P_strType = objBConfg.GetDBType
                objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
                objdb.propDBType = P_strType
            Catch ex As Exception
                Throw
            End Try
        End Function
#End Region

        Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal filename As String) As String()
            Dim OleDbConnect As New OleDb.OleDbConnection
            Try

                ' With no path given, the method answers "0" at once and never reads the XML.
                If filepath <> "" Then
                    Dim OleDbCommand As OleDb.OleDbCommand
                    Dim colparam As Collection
                    Dim colparamname As Collection
                    Dim strQuery As String
                    Dim ds As New DataSet
                    Dim strFiledt As String
                    Dim strUniqueId As String
                    Dim strusr As String
                    Dim strScrid As String
                    colparam = New Collection
                    colparamname = New Collection
                    objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg, "")
                    strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)
                    With objBnkSysGen
                        strusr = .FnRtnEntColValue(Coln, "evUsrId")
                        strScrid = .FnRtnEntColValue(Coln, "evMnuId")
                        strFiledt = .FnRtnEntColValue(Coln, "evDateTime")
                    End With
                    ' Joined without separators: user "A", menu "B" and time "C" give "ABC", the
                    ' key for the connection registered next.
                    strUniqueId = strusr & strScrid & strFiledt

                    strConn = objBConfg.GetCnStr
                    objDATxn.FuncCreateConnection(strUniqueId, strConn)

                    ' "1" selects Jet 4.0 and Excel 8.0. Every other flag selects ACE 12.0 and
                    ' Excel 12.0 with HDR=Yes, so the first row gives the column names.
                    If flag = "1" Then
                        OleDbConnect = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filepath & ";Extended Properties=""Excel 8.0;IMEX=2""")
                    Else
                        OleDbConnect = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filepath & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2""")
                    End If

                    OleDbConnect.Open()

                    ' The reader returns every sheet column plus a further Status column. A row is
                    ' dropped only when AcctID, FromDt, ToDt and Status are all null.
                    strQuery = "SELECT *,[Status]   FROM [Sheet1$]  where   [AcctID] Is Not Null OR [FromDt] Is Not Null OR [ToDt] Is Not Null or [Status] Is Not Null"
                    OleDbCommand = New OleDb.OleDbCommand(strQuery, OleDbConnect)
                    Using dr As Common.DbDataReader = OleDbCommand.ExecuteReader
                        Dim connStr As String = ObjDb1.FuncGetConnString()
                        ' KeepIdentity writes any identity values coming from the source instead
                        ' of letting the table generate them. The copy opens its own connection
                        ' from ObjDb1's string.
                        Dim copy As New SqlClient.SqlBulkCopy(connStr, SqlClient.SqlBulkCopyOptions.KeepIdentity)
                        Using copy
                            ' Once mappings are given, only these four columns are copied and
                            ' other reader columns are ignored. A mapped name missing on either
                            ' side makes WriteToServer throw.
                            copy.ColumnMappings.Add("AcctID", "AcctID")
                            copy.ColumnMappings.Add("FromDt", "FromDt")
                            copy.ColumnMappings.Add("ToDt", "ToDt")
                            copy.ColumnMappings.Add("Status", "Status")

                            copy.DestinationTableName = "Lon_tCollDet"
                            Try

                                ' An error from the copy is not rethrown: it sets p_Result to 0,
                                ' so the method returns "0".
                                copy.WriteToServer(dr)
                                dr.Close()
                                p_Result = -1
                            Catch ex As Exception
                                p_Result = 0
                            End Try

                        End Using
                    End Using

                    OleDbConnect.Close()
                    ' p_Result holds -1 or 0 from the copy block just above, so the result depends
                    ' only on whether the write completed.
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
                ' Runs after the earlier Close and on the empty-path route too. Closing an already
                ' closed OLE DB connection is allowed.
                OleDbConnect.Close()
            End Try
        End Function

        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema

            End Get
            Set(ByVal Value As String)
                _ScrXmlSchema = Value
            End Set

        End Property

        Public Property ScrXmlCaption() As String
            Get
                Return _ScrXmlCaption

            End Get
            Set(ByVal Value As String)
                _ScrXmlCaption = Value
            End Set

        End Property
    End Class

End Namespace
