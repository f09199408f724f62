' Serves branch-master lookups and related helpers, returning stored-procedure results as XML
' inside string arrays. Lookups fill colParam, call objTxn.FuncSPRtnDS and convert the DataSet
' with FnDSToXML only when the first table has rows, setting element 0 to a status flag.
' FnCheckChildApprvl turns an XML message into a DataSet plus entity values and passes them to
' business-rule validation, while FuncGenCusIDChk reads and advances a sequence kept by
' DAComCon_SeqCreator. All of these share field-level working objects, so overlapping calls on one
' instance would overwrite each other.
#Region "Imports"
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Data.OleDb
Imports System.Web
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBS.BRValidation
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
Imports THEMEPROCBSFRW.FRW.TTSeqCreator
#End Region


Namespace DAL_CustInfo
Public Class clsDAL_BrMaster
#Region "Global Variables"
    Dim objTDll As StrManip = New StrManip
    Private P_strType As String        'SQL or OLE
    Private P_cnStr As String            'Connection String
    Private ObjTHEMEPROCBS As New WELNONO.DAL_THEMEPROCBS.clsTHEMEPROCBS
    Private cnSQL As SqlClient.SqlConnection = New SqlClient.SqlConnection
    Private cnOLE As OleDb.OleDbConnection = New OleDb.OleDbConnection
    Private objErr As New ErrorHandler
    Private drSqlRead As SqlDataReader
    Private droleRead As OleDbDataReader
    ''' <summary>
    ''' Executes the stored procedures here by name, under the caller-supplied unique id, with an
    ''' optional parameter Collection.
    ''' </summary>
    Private objTxn As New DAComCon
    Dim DSobj As DataSet
    Dim colResult() As Collection
    Private _ScrXmlSchema As String
    Private ObjTTdll As New StrManip
    Dim StrRetValue As String
    Dim colnEntVar() As Collection
    Dim Result As Integer
    Dim strerrmsg As String
    Dim objxml As New clsXMLMessage
    ''' <summary>
    ''' Keeps the latest FnCheckChildApprvl result; two methods below hide it with locals of the
    ''' same name.
    ''' </summary>
    Private StrLclRet(2) As String
    Private StrLclRtn(2) As String
    Dim intResult As Integer
    Dim dsup As New DataSet
    Private strscreen As String
    Private strCrtdBy As String
    Private strTblName As String
    Private strxmlstring As String
    Private objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN
    Dim dss, dsby, objdss As DataSet
    Dim colParam, colparamname As Collection
    Dim ds As New DataSet
    Dim objseq As DAComCon_SeqCreator = New DAComCon_SeqCreator
    Dim strlang As String
    Private StrRet(2) As String
    Private mode As String
    Private objBr As New ClsBRValidation
    Private strCrtdDtTime As String
    Private _ScrXmlCaption As String
#End Region


    ''' <summary>
    ''' Returns the XML of CUS_sConstIndividual's DataSet directly, without checking tables or rows,
    ''' and gives no status flag.
    ''' </summary>
    Function Fn_CUS_sConstIndividual(ByVal uniqueid As String) As String

        Try
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sConstIndividual")
            StrRetValue = ObjTTdll.FnDSToXML(DSobj)
            Return StrRetValue
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Sends only the branch id. It returns {"-1", xml, Nothing} when the first table has rows, and
    ''' {"0", Nothing, Nothing} when there is no table or no row.
    ''' </summary>
    Public Function FnFetchBrMst(ByVal uniqueid As String, ByVal StrBrId As String) As String()
        Dim StrRetValue(2) As String
        Try
            colParam = New Collection
            colParam.Add(StrBrId)
            DSobj = New DataSet

            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFetchBrMst", colParam)

            ' Checking the table count first keeps Tables(0) from being read on an empty DataSet.
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRetValue(0) = "-1"
                    StrRetValue(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrRetValue(0) = "0"
                End If
            Else
                StrRetValue(0) = "0"
            End If
            Return (StrRetValue)
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' The flag here runs opposite to FnFetchBrMst: rows found give "0" with the XML, nothing found
    ''' gives "-1".
    ''' </summary>
    Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim strretvalue(2) As String



            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSobj = New DataSet

            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strretvalue(0) = "0"
                    strretvalue(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    strretvalue(0) = "-1"
                End If
            Else
                strretvalue(0) = "-1"
            End If
            Return strretvalue

        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' The incoming message must parse to at least one table, since Tables(0) is read straight
    ''' away.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()

        Try
            Result = objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg)
            strTblName = ds.Tables(0).TableName 'to get the table name
            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            strxmlstring = ObjTTdll.FnDSToXML(ds)


            ' The re-serialised ds goes to validation together with the screen, operation tag,
            ' language, timestamp and user taken from colnEntVar; the returned array goes back
            ' unchanged.
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, AllowOverride, ScrXmlCaption, strCrtdDtTime, strCrtdBy)
            Return StrLclRet
        Catch ex As Exception
            Throw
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

    ''' <summary>
    ''' Element 1 is set only when this call finds rows.
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        ' The result is a fresh local array per call. It holds "-1" and the XML when
        ' SAM_sCOMBranchName returns rows, and "0" with element 1 left Nothing otherwise.
        Dim StrLclRet(2) As String
        Try

            DSobj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)

            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)

            If (DSobj.Tables.Count) <> 0 Then
                If (DSobj.Tables(0).Rows.Count) <> 0 Then
                    StrLclRet(0) = "-1"
                    StrLclRet(1) = ObjTTdll.FnDSToXML(DSobj)
                    Return StrLclRet
                Else
                    StrLclRet(0) = "0"
                    Return StrLclRet
                End If
            Else
                StrLclRet(0) = "0"
                Return StrLclRet
            End If

        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' On a match the sequence is set to CusID's value, which element 1 returns.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        ' Element 0 is "-1" whenever the method returns.
        Dim StrLclRet(2) As String
        Try
            With objseq
                Dim strcusid, Strnext As String


                strcusid = .GetCurrentValue(struniqueid, strPurpose)
                ' An empty current value makes the sequence for strPurpose get initialised, but
                ' strcusid keeps the empty value read before.
                If strcusid = "" Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000")
                End If

                Strnext = .GetNextValue(struniqueid, strPurpose)

                StrLclRet(0) = "-1"
                ' For example, with current value "105" a CusID of "105" keeps "105" as the value
                ' passed to SetNextValue. Any other CusID passes the value from GetNextValue and
                ' returns the value read back.
                If CusID = strcusid Then
                    .SetNextValue(struniqueid, strcusid, strPurpose)
                    StrLclRet(1) = strcusid
                Else
                    .SetNextValue(struniqueid, Strnext, strPurpose)
                    ' Element 1 gets the value read back after the update.
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose)
                End If

            End With


        Catch ex As Exception
            Throw
        End Try
        Return StrLclRet
    End Function
    ''' <summary>
    ''' Writes ItmVal into a new string column on the first row of the first table. It throws when
    ''' the DataSet has no table or row, or when the column name already exists.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try

    End Function
End Class
End Namespace
