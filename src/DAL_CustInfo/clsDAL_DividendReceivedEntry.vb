' Serves lookups and validation for an entry screen. Each lookup fills the shared colParam with
' positional arguments, runs one stored procedure through objTxn.FuncSPRtnDS, and serializes the
' result with StrManip.FnDSToXML. FnCheckChildApprvl parses submitted XML into colnEntVar and ds,
' then hands the extracted user and screen values to ClsBRValidation. FuncGenCusIDChk advances a
' named sequence through DAComCon_SeqCreator. Status codes differ by function:
' FuncCUS_sSelCheckSum uses "0" for found, while Fn_sSelBrName uses "-1" for found.
Imports System.Data.SqlClient
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBSFRW
Imports System
Namespace DAL_CustInfo

Public Class clsDAL_DividendReceivedEntry

#Region "Variable Declaration"
    Dim P_strType As String
    Dim P_cnStr As String
    'xml class object declared
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objTheDll As New FRW.TTDeveloper.StrManip
    Dim ObjTHEMEPROCBS As New clsTHEMEPROCBS
    'Connection Object Declaration
    Private cnSQL As New SqlConnection
    Private cnOLE As New OleDb.OleDbConnection
    'Error Handler object declaration
    Private objErr As New FRW.TTErrorHandler.ErrorHandler
    'Data reader declaration
    Private drSqlRead As SqlDataReader
    Private droleRead As OleDb.OleDbDataReader
    'Data Access Transaction
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private DSobj As DataSet
    Private colResult() As Collection
    Private _ScrXmlSchema As String
    Dim ObjTTdll As New FRW.TTDeveloper.StrManip
    Private StrRetValue As String
#End Region

    Private colnEntVar() As Collection
    Private Result As Integer
    Private strerrmsg As String
    Dim objxml As New FRW.TTXMLMessage.clsXMLMessage
    Private StrLclRet(2) As String
    Private StrLclRtn(2) As String
    Dim intResult As Integer
    Dim dsup As New DataSet
    Dim strxml As String
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Private objTHEMEPROCBSGEN As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN

    Dim dss, dsby, objdss As DataSet
    Dim colParam As Collection
    Dim colparamname As Collection
    Private ds As New DataSet
    Dim objseq As New FRW.TTSeqCreator.DAComCon_SeqCreator
    Private strlang As String
    Dim StrRet(2) As String
    Private mode As String
    Dim objBr As New BRValidation.ClsBRValidation


#Region "Function Fn_CUS_sConstIndividual"
    ''' <summary>
    ''' Runs CUS_sConstIndividual without arguments and returns its XML as is; an empty result is
    ''' serialized too.
    ''' </summary>
    Public Function Fn_CUS_sConstIndividual(ByVal uniqueid As String) As String
        Try
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sConstIndividual")

            StrRetValue = ObjTTdll.FnDSToXML(DSobj)

            Return StrRetValue
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Returns {"0", xml, Nothing} when the first table of CUS_sSelCheckSum has rows, otherwise
    ''' {"-1", Nothing, Nothing}; arguments go in the order checksum, customer id.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim StrlclResult(2) As String
            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrlclResult(0) = "0"
                    StrlclResult(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    StrlclResult(0) = "-1"
                End If
            Else
                StrlclResult(0) = "-1"
            End If
            Return StrlclResult
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private strCrtdDtTime As String
    Private _ScrXmlCaption As String
    ''' <summary>
    ''' Uses the class fields colnEntVar, ds, strscreen, mode, strlang, strCrtdBy and strCrtdDtTime
    ''' as working storage, so each call overwrites what the previous call left there.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg)
            ' The parsed XML must give at least one table, or this line throws before validation
            ' runs.
            strTblName = ds.Tables(0).TableName
            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            strxmlstring = ObjTTdll.FnDSToXML(ds)
            ' FnBrValidation gets the DataSet re-serialized, plus the entity values read above.
            ' Its array is returned without inspection.
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, AllowOverride, ScrXmlCaption, strCrtdDtTime, strCrtdBy)
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#Region "ScrXmlSchema"
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    
#End Region


    ''' <summary>
    ''' Returns {"-1", xml, Nothing} when SAM_sCOMBranchName yields rows for the branch, and {"0",
    ''' Nothing, Nothing} when it yields no tables or an empty first table.
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Dim StrLclRet(2) As String

        Try
            DSobj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)
            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)
            If DSobj.Tables.Count <> 0 Then
                If DSobj.Tables(0).Rows.Count <> 0 Then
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
    ''' Element 0 is always "-1". Element 1 is the current sequence value when CusID matches it, and
    ''' otherwise the value read back after storing the next one.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Try
            Dim strCurValue, strNextValue As String
            With objseq
                strCurValue = .GetCurrentValue(struniqueid, strPurpose)
                ' After this set-up, strCurValue is still the empty string, so only an empty CusID
                ' takes the matching branch on a fresh sequence.
                If strCurValue = "" Then .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000")
                strNextValue = .GetNextValue(struniqueid, strPurpose)
                StrLclRet(0) = "-1"
                ' Example: if the current value is "12" and CusID is "12", "12" is written back
                ' and returned unchanged. If CusID is "11", the GetNextValue result is written and
                ' then re-read as the return value.
                If CusID = strCurValue Then
                    .SetNextValue(struniqueid, strCurValue, strPurpose)
                    StrLclRet(1) = strCurValue
                    Return StrLclRet
                Else
                    .SetNextValue(struniqueid, strNextValue, strPurpose)
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose)
                    Return StrLclRet
                End If
            End With
        Catch ex As Exception

            Throw
        End Try
    End Function

#Region "FunCUS_sUpdmst"
    ''' <summary>
    ''' Sends branch and seller code, in that order, to FAM_sSELMasterCreation and returns the set
    ''' as XML.
    ''' </summary>
    Public Function FuncCUS_sUpdmst(ByVal strUnqID As String, ByVal strBrId As String, ByVal strSellerCode As String) As String
        Try
            colParam = New Collection
            colParam.Add(strBrId)
            colParam.Add(strSellerCode)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(strUnqID, "FAM_sSELMasterCreation", colParam)
            ' Only the first table is renamed. Any further tables keep their default names, and an
            ' empty result skips naming but is still serialized.
            If DSobj.Tables.Count <> 0 Then
                DSobj.DataSetName = "DETAIL"
                DSobj.Tables(0).TableName = "FAM_tMasterCreation"
            End If
            Return ObjTTdll.FnDSToXML(DSobj)
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Needs a first table holding at least one row and no existing column called ItmName, or the
    ''' Add or the row index throws. A Nothing ItmVal throws on ToString.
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
