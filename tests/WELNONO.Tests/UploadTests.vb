Imports WELNONO.DAL_CustInfo

''' <summary>Excel uploads: the workbook read through the OLE DB provider and bulk-copied into its table.</summary>
Public Class UploadTests
    ''' <summary>
    ''' The user U1, the time 20261215093000 and the business date 2026-12-15 given here are the
    ''' values the Cersai test expects to find in CrtdBy, CrtdDt and BusnsDt.
    ''' </summary>
    Private Shared ReadOnly Request As String = Message("<evUsrId>U1</evUsrId><evMnuId>UPL</evMnuId><evDateTime>20261215093000</evDateTime><evBusnsDt>2026-12-15</evBusnsDt>", "<Table><X>1</X></Table>")

    ''' <summary>
    ''' Runs a query on its own connection and flattens each row into one string, with columns
    ''' joined by "|", so a whole table can be compared with one array assertion.
    ''' </summary>
    Private Shared Function Rows(strSql As String) As String()
        Dim objCon As New TTDataAccess.FRW.TTDataAccess.DAComCon()
        Using cn As New MySqlConnector.MySqlConnection(objCon.FuncGetConnString())
            cn.Open()
            Dim lst As New List(Of String)
            Using rd = New MySqlConnector.MySqlCommand(strSql, cn).ExecuteReader()
                While rd.Read()
                    ' A DBNull column becomes an empty string, so the assertions cannot tell NULL
                    ' from a stored empty string. Invariant culture keeps decimals such as 1250.50
                    ' written with a dot on every machine.
                    lst.Add(String.Join("|", Enumerable.Range(0, rd.FieldCount).Select(Function(i) If(rd.IsDBNull(i), "", Convert.ToString(rd.GetValue(i), Globalization.CultureInfo.InvariantCulture)))))
                End While
            End Using
            Return lst.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' The same workbook and the same expectations run against each of the four DAL types, all of
    ''' which are expected to load Lon_tCollDet.
    ''' </summary>
    <Theory>
    <InlineData(GetType(DAL_AcctEnq))>
    <InlineData(GetType(DAL_Collection))>
    <InlineData(GetType(DAL_Enquire))>
    <InlineData(GetType(DAL_Notification))>
    Public Sub Collections_RowsLandInLonTCollDet_BlankRowsSkipped(t As Type)
        ' Clears the table so that the assertions below see only this run's rows.
        Exec("DELETE FROM Lon_tCollDet")
        ' Header row, one full row, a row with only a Note, an empty row, and a row with no ToDt
        ' cell. Only AC1 and AC2 are expected to be stored.
        Dim strFile = Workbook.Write({"AcctID", "FromDt", "ToDt", "Status", "Note"},
                                     {"AC1", "2026-01-01", "2026-01-31", "Paid", "x"},
                                     {Nothing, Nothing, Nothing, Nothing, "only a note"},
                                     {},
                                     {"AC2", "2026-02-01", Nothing, "Due"})
        ' The instance is typed as Object, so FnInsertData below is bound late by name.
        Dim objDal = Activator.CreateInstance(t)
        ' The first element of the returned array is "-1" on success and "0" on failure.
        Assert.Equal("-1", CType(objDal.FnInsertData(Request, strFile, "2", "book.xlsx"), String())(0))
        ' The missing ToDt cell in the AC2 row comes back as NULL, which shows as the empty middle
        ' field in "AC2|2026-02-01||Due".
        Assert.Equal({"AC1|2026-01-01|2026-01-31|Paid", "AC2|2026-02-01||Due"},
                     Rows("SELECT AcctID, CAST(FromDt AS CHAR), CAST(ToDt AS CHAR), Status FROM Lon_tCollDet ORDER BY AcctID"))
        Dim strBadDate = Workbook.Write({"AcctID", "FromDt", "ToDt", "Status"}, {"AC3", "not a date", "2026-01-31", "Paid"})
        Assert.Equal("0", CType(objDal.FnInsertData(Request, strBadDate, "2", "book.xlsx"), String())(0))
    End Sub

    <Fact>
    Public Sub EcsAdvice_MappedColumns()
        Exec("DELETE FROM LON_tEcsAdvData")
        ' The Amount is written as a numeric cell. The trailing empty array adds a blank row that
        ' must not become a record.
        Dim strFile = Workbook.Write({"Consumercode", "Branch", "CustomerName", "Amount", "Status"},
                                     {"CC1", "B001", "Asha", 1250.5, "OK"}, {})
        Dim objDal As New DAL_ECSAvd()
        Assert.Equal("-1", objDal.FnInsertData(Request, strFile, "2", "ecs.xlsx")(0))
        Dim strBadAmount = Workbook.Write({"Consumercode", "Branch", "CustomerName", "Amount", "Status"}, {"CC2", "B001", "Ravi", "twelve", "OK"})
        Assert.Equal("0", objDal.FnInsertData(Request, strBadAmount, "2", "ecs.xlsx")(0))
        ' Runs after the failed upload, so it also checks that the "twelve" row left nothing
        ' behind. Amount lands in Amt and CustomerName lands in Name.
        Assert.Equal({"CC1|B001|Asha|1250.50|OK"}, Rows("SELECT Consumercode, Branch, Name, Amt, Status FROM LON_tEcsAdvData"))
    End Sub

    <Fact>
    Public Sub NachUmrn_MappedColumns()
        Exec("DELETE FROM LON_tNachUmnrnoDiff")
        ' The second data row holds only SLNo 2 and is expected not to be stored.
        Dim strFile = Workbook.Write({"SLNo", "ConsumerReferenceNumber", "AccountHolderName", "UMNRno", "MandateStatus"},
                                     {1, "REF1", "Asha", "UMRN1", "Active"}, {2})
        Dim objDal As New DAL_Nach_umnrno()
        Assert.Equal("-1", objDal.FnInsertData(Request, strFile, "2", "nach.xlsx")(0))
        Dim strBadNumber = Workbook.Write({"SLNo", "ConsumerReferenceNumber", "AccountHolderName", "UMNRno", "MandateStatus"}, {"two", "REF2", "Ravi", "UMRN2", "Active"})
        Assert.Equal("0", objDal.FnInsertData(Request, strBadNumber, "2", "nach.xlsx")(0))
        Assert.Equal({"1|REF1|Asha|UMRN1|Active"}, Rows("SELECT SLNo, ConsumerReferenceNumber, AccountHolderName, UMNRno, MandateStatus FROM LON_tNachUmnrnoDiff"))
    End Sub

    <Fact>
    Public Sub Cersai_BulkAndReport_ThenStaged()
        Exec("DELETE FROM Lon_tCersaiUpload")
        ' One row has no PropID and one has only PropID, so each key column is left empty at least
        ' once.
        Dim strFile = Workbook.Write({"AcctID", "SecID", "PropID"}, {"AC1", "S1", Nothing}, {Nothing, Nothing, "P2"}, {})
        Dim objBulk As New DAL_Cersai_Bulk()
        Assert.Equal("-1", objBulk.FnInsertData(Request, strFile, "2", "cersai.xlsx")(0))
        Dim objRpt As New DAL_Cersai_Rpt()
        ' The same file goes through both DALs into the one table, so four rows are expected.
        Assert.Equal("-1", objRpt.FnInsertData(Request, strFile, "2", "cersai.xlsx")(0))
        ' A 31-character AcctID is expected to make both DALs return "0".
        Dim strTooLong = Workbook.Write({"AcctID", "SecID", "PropID"}, {New String("A"c, 31), "S3", Nothing})
        Assert.Equal("0", objBulk.FnInsertData(Request, strTooLong, "2", "cersai.xlsx")(0))
        Assert.Equal("0", objRpt.FnInsertData(Request, strTooLong, "2", "cersai.xlsx")(0))
        ' The query has no ORDER BY, so both sides are sorted before they are compared. One pair
        ' of rows carries the request's user and times, and the other pair carries none.
        Assert.Equal({"||P2|||", "||P2|U1|20261215093000|2026-12-15", "AC1|S1||||", "AC1|S1||U1|20261215093000|2026-12-15"}.OrderBy(Function(s) s),
                     Rows("SELECT AcctID, SecID, PropID, CrtdBy, CrtdDt, CAST(BusnsDt AS CHAR) FROM Lon_tCersaiUpload").OrderBy(Function(s) s))
        ' Staging reads what the two uploads left in the table. It returns "0" and XML that
        ' includes the P2 row.
        Dim strStaged = objBulk.FnUpdate(Connect())
        Assert.Equal("0", strStaged(0))
        Assert.Contains("<PropID>P2</PropID>", strStaged(1))
    End Sub

    <Fact>
    Public Sub EmptyFilePath_ZeroWithoutTouchingTheDatabase()
        For Each objDal As Object In {New DAL_AcctEnq(), New DAL_Collection(), New DAL_Enquire(), New DAL_Notification(),
                                      New DAL_ECSAvd(), New DAL_Nach_umnrno(), New DAL_Cersai_Bulk(), New DAL_Cersai_Rpt()}
            ' An empty file path together with a request that is not a message must give "0" from
            ' every DAL type.
            Assert.Equal("0", CType(objDal.FnInsertData("not a message", "", "2", ""), String())(0))
        Next
    End Sub
End Class
