' Loads rows from an uploaded Excel sheet into the SQL Server table Lon_tCersaiUpload and reads
' back staging results. FnInsertData parses the request XML for the user, menu, timestamp and
' business date, then opens the workbook through OLE DB. It selects rows that carry an account,
' security or property ID, tags each row with the creator fields and streams the reader into
' SqlBulkCopy. FnUpdate runs Lon_sTaging and returns its result as XML. FnInitComp fills the
' connection string and database type from CBS_Config; FnInsertData reads its own connection
' strings, so it does not depend on FnInitComp having run.
Imports WELNONO.DAL_Errorhandling
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONO.DAL_WELNONO.clsStnd
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTErrorHandler
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports System.Data.OleDb
Imports System.Data.Common
Imports WELNONO.WELNONOGEN
Imports WELNONO.BRValidation


Namespace DAL_CustInfo
 Public Class DAL_Cersai_Bulk
Inherits MarshalByRefObject
#Region "Class Level Variable"
    Private P_CnStr As String
    Private P_strType As String
    Private p_Result As Integer
    Dim dataread As SqlDataReader

    Private intResult As Integer
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private intRet As Integer
    Private DSObj As DataSet
    Private colParam As Collection
    Private colparamName As Collection
    Private cnSQL As New SqlConnection
    Private Coln() As Collection
    Private DS As New DataSet
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Private strerrmsg As String = "<ERRMSG></ERRMSG>"
    Private objBConfg As New CBS_Config
    Private objXMLMsg As New clsXMLMessage
    Private objTheDll As New StrManip
    Private objdb As New DataAccess
    Private objDATxn As New DAComCon
    Private objbr As New ClsBRValidation
    Private objBnkSysGen As New clsWELNONOGEN
    Dim ObjDb1 As New DAComCon
    Dim strConn As String
    Dim datast As DataSet
    Private objTxn As New DAComCon

#End Region
#Region "Initialize Components"
    ''' <summary>
    ''' CInt throws if the configured database type is not numeric.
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

#Region " Bulk Import "
    ''' <summary>
    ''' Returns the shared StrLclRet field, so every call hands back the same array. Only element 0
    ''' is set: "-1" for a completed bulk copy, and "0" for an empty file path or a failed write.
    ''' </summary>
    Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal filename As String) As String()
        Dim struniqueid As String
        Dim con As New OleDbConnection
        Try


            Dim strquery As String



            If filepath <> "" Then
                Dim ds As New DataSet
                Dim objparamname As New Collection
                Dim objparamvalue As New Collection
                Dim strBusnDt As String
                Dim strUserId As String
                Dim strMnuId As String
                Dim dreader As DbDataReader

                objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg)
                strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)
                strUserId = objBnkSysGen.FnRtnEntColValue(Coln, "evUsrId")
                strMnuId = objBnkSysGen.FnRtnEntColValue(Coln, "evMnuId")
                Dim strCrdDt As String = objBnkSysGen.FnRtnEntColValue(Coln, "evDateTime")
                strBusnDt = objBnkSysGen.FnRtnEntColValue(Coln, "evBusnsDt")

                ' The connection key concatenates user, menu and timestamp, e.g. "U01" & "M22" &
                ' "0930" gives "U01M220930". The Finally block closes the connection under the
                ' same key.
                struniqueid = strUserId & strMnuId & strCrdDt

                strConn = objBConfg.GetCnStr
                objDATxn.FuncCreateConnection(struniqueid, strConn)
                Dim csb As New OleDbConnectionStringBuilder()
                ' A flag of "1" opens the workbook through Jet with Excel 8.0 properties. Any
                ' other value uses ACE with Excel 12.0 and HDR=Yes.
                If flag = "1" Then
                    csb.Provider = "Microsoft.Jet.OLEDB.4.0"
                    csb.DataSource = filepath
                    csb("Extended Properties") = "Excel 8.0;IMEX=2"
                Else
                    csb.Provider = "Microsoft.ACE.OLEDB.12.0"
                    csb.DataSource = filepath
                    csb("Extended Properties") = "Excel 12.0;HDR=Yes;IMEX=2"
                End If
                con = New OleDbConnection(csb.ConnectionString)

                con.Open()
                ' Single quotes in the three tagged values are doubled so the values stay valid
                ' string literals, e.g. O'Brien becomes 'O''Brien'. Rows where AcctID, SecID and
                ' PropID are all null are skipped.
                strquery = "SELECT *,'" & Replace(strUserId, "'", "''") & "' As CrtdBy ,'" & Replace(strCrdDt, "'", "''") & "' as CrtdDt,'" & Replace(strBusnDt, "'", "''") & "' as BusnsDt from [Sheet1$] where  [AcctID] Is Not Null OR[SecID] Is Not Null OR[PropID] Is Not Null"
                Dim cmd As New OleDbCommand(strquery, con)
                dreader = cmd.ExecuteReader


                'Data Access Programming 
                Using dreader
                    Dim connectionString As String
                    connectionString = ObjDb1.FuncGetConnString()
                    ' KeepIdentity writes source identity values instead of letting the server
                    ' assign new ones. Only the six mapped columns are copied, so any other sheet
                    ' columns are ignored.
                    Using bulkCopy As New SqlBulkCopy(connectionString, SqlBulkCopyOptions.KeepIdentity)
                        bulkCopy.ColumnMappings.Add("AcctID", "AcctID")
                        bulkCopy.ColumnMappings.Add("SecID", "SecID")
                        bulkCopy.ColumnMappings.Add("PropID", "PropID")
                        bulkCopy.ColumnMappings.Add("CrtdBy", "CrtdBy")
                        bulkCopy.ColumnMappings.Add("CrtdDt", "CrtdDt")
                        bulkCopy.ColumnMappings.Add("BusnsDt", "BusnsDt")
                        bulkCopy.DestinationTableName = "Lon_tCersaiUpload"
                        Try
                            bulkCopy.WriteToServer(dreader)
                            dreader.Close()
                            ' p_Result becomes -1 only after WriteToServer finishes. A failure
                            ' sets it to 0.
                            p_Result = -1
                        Catch ex As Exception
                            ' The exception is swallowed here, so a failed write comes back as
                            ' status "0" rather than as a thrown exception.
                            p_Result = 0
                        End Try
                    End Using
                End Using

                'end of data access


                con.Close()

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

        Catch ex As Exception
            Throw
        Finally
            ' Runs on every exit path. Close on an already closed OleDbConnection raises no error,
            ' so it can follow the earlier Close.
            con.Close()
            objDATxn.FuncCloseConnection(struniqueid)

        End Try
    End Function
#End Region

#Region "Update"
    ''' <summary>
    ''' The flags are the inverse of the bulk import: "0" with the XML when the first table has
    ''' rows, and "-1" when that table is empty or absent.
    ''' </summary>
    Public Function FnUpdate(ByVal strUnqID As String) As String()
        Dim StrRetValue(2) As String
        Try

            DSObj = objTxn.FuncSPRtnDS(strUnqID, "Lon_sTaging")

            If DSObj.Tables.Count > 0 Then
                If DSObj.Tables(0).Rows.Count > 0 Then
                    StrRetValue(0) = "0"
                    StrRetValue(1) = objTheDll.FnDSToXML(DSObj)
                Else
                    StrRetValue(0) = "-1"
                End If

            Else
                StrRetValue(0) = "-1"
            End If

            Return StrRetValue
        Catch ex As Exception
            Throw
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
#End Region


End Class
End Namespace
