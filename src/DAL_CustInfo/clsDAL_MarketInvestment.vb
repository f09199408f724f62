' Offers the same check-sum, branch-name, approval-validation and sequence-check operations as
' clsDAL_LoanRecovery, plus a master-creation lookup. All of them are built on
' DAComCon.FuncSPRtnDS and StrManip.FnDSToXML. Lookups pass parameters through the shared colParam
' field and keep the DataSet in DSobj. They return either the XML string or a string array whose
' element 0 is a status flag. FnCheckChildApprvl parses an XML message into colnEntVar and ds and
' passes the extracted values to FnBrValidation. FuncGenCusIDChk reads, creates if needed and
' advances a sequence keyed by strPurpose.
Imports System
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.OleDb
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBS.SYSParameters.ErrorDescription
Imports THEMEPROCBS.BRValidation

Imports THEMEPROCBSFRW.FRW.TTSeqCreator
Imports THEMEPROCBS.THEMEPROCBSGEN
Namespace DAL_CustInfo

Public Class clsDAL_MarketInvestment

    Private P_strType As String
    Private P_cnStr As String
    Dim objXMLMsg As New clsXMLMessage
    Dim objTheDll As New StrManip
    Dim ObjTHEMEPROCBS As New DAL_THEMEPROCBS.clsTHEMEPROCBS

    Private cnSQL As New SqlConnection
    Private cnOLE As New OleDbConnection
    Private objErr As New ErrorHandler

    Private drSqlRead As SqlDataReader
    Private droleRead As OleDbDataReader
    Private objTxn As New DAComCon
    Dim DSobj As DataSet
    Private colResult() As Collection  ' Declare array of collection to carry the result dataset
    Private _ScrXmlSchema As String
    Dim objTTDepr As New StrManip
    Dim objTDll As New StrManip
    ''' <summary>
    ''' Of the three StrManip instances, ObjTTdll is the one these methods call for XML conversion.
    ''' </summary>
    Dim ObjTTdll As New StrManip
    Dim StrRetValue As String
    Dim colnEntVar() As Collection
    Dim Result As Integer
    Dim strerrmsg As String
    Dim objxml As New clsXMLMessage
    ''' <summary>
    ''' Receives the array from FnCheckChildApprvl. Fn_sSelBrName and FuncGenCusIDChk declare locals
    ''' that hide it.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim StrLclRtn(2) As String
    Dim intResult As Int32
    Dim dsup As New DataSet
    Dim strxml As String
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Dim dss As DataSet
    Dim dsby As DataSet
    Dim objdss As DataSet
    Dim colParam As Collection ' Design time Variable
    Dim colparamname As Collection
    Dim ds As New DataSet
    Dim objseq As New DAComCon_SeqCreator
    Dim strlang As String
    Dim StrRet(2) As String
    Dim mode As String
    Dim objBr As New BRValidation.ClsBRValidation
    Dim strCrtdDtTime As String
    Dim _ScrXmlCaption As String

    ''' <summary>
    ''' Returns the full CUS_sConstIndividual result as XML, with no status flag and no check for an
    ''' empty result.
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
    ''' <summary>
    ''' Here "0" means CUS_sSelCheckSum returned rows and element 1 holds the XML. "-1" covers both
    ''' no table and no rows, and element 1 is then Nothing.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim strloc(2) As String
            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strloc(0) = "0"
                    strloc(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    strloc(0) = "-1"
                End If
            Else
                strloc(0) = "-1"
            End If

            Return strloc
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try
            ' The rest of the method relies on this call filling colnEntVar with the entity values
            ' and ds with the data. If ds has no table, Tables(0) throws IndexOutOfRangeException.
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg, "")
            strTblName = ds.Tables(0).TableName  '  as passed from seqcreine not used currently
            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            ' CBool(AllowOverride) below accepts only "True", "False" or numeric text. An empty or
            ' other string throws InvalidCastException, which is rethrown.
            strxmlstring = ObjTTdll.FnDSToXML(ds)

            ' The returned array replaces StrLclRet.
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, CBool(AllowOverride), ScrXmlCaption, strCrtdDtTime, strCrtdBy, "", "")
            Return StrLclRet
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

    ''' <summary>
    ''' Returns "-1" with the XML in element 1 when the first table has rows, else "0" with element
    ''' 1 left Nothing. Indices run 0 to 2, and element 2 is never set.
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

    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        ' Declaration of variables
        Dim strDBSeq, strNewSeq As String
        Try
            With objseq
                ' An empty current value means no sequence exists yet for strPurpose, so one is
                ' created before GetNextValue is called.
                strDBSeq = .GetCurrentValue(struniqueid, strPurpose, "")
                If strDBSeq = "" Then    ' To check for database dependency is satisfied
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000", "", "", "", "", "", 0, 0)
                End If
                strNewSeq = .GetNextValue(struniqueid, strPurpose, "")
                StrLclRet(0) = "-1"
                ' A string comparison. When the IDs match, the sequence is held at its current
                ' value, which element 1 returns. Otherwise it advances and returns the stored
                ' value in element 1.
                If CusID = strDBSeq Then
                    .SetNextValue(struniqueid, strDBSeq, strPurpose, "", "")
                    StrLclRet(1) = strDBSeq
                    Return StrLclRet
                Else
                    ' When CusID differs from the stored value, the sequence takes the value from
                    ' GetNextValue, and element 1 is read back from the sequence afterwards.
                    .SetNextValue(struniqueid, strNewSeq, strPurpose, "", "")
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose, "")
                    Return StrLclRet
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Passes branch id then seller code to FAM_sSELMasterCreation and returns XML. When tables
    ''' come back, the DataSet is named "DETAIL" and the first table "FAM_tMasterCreation" before
    ''' conversion. An empty result is converted with its default names.
    ''' </summary>
    Public Function FuncCUS_sUpdmst(ByVal strUnqID As String, ByVal strBrId As String, ByVal strSellerCode As String) As String
        Try
            colParam = New Collection
            colParam.Add(strBrId)
            colParam.Add(strSellerCode)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(strUnqID, "FAM_sSELMasterCreation", colParam)
            If DSobj.Tables.Count <> 0 Then
                DSobj.DataSetName = "DETAIL"
                DSobj.Tables(0).TableName = "FAM_tMasterCreation"
            End If
            Return ObjTTdll.FnDSToXML(DSobj)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Appends a String column to the first table and sets it on row 0. Reusing an existing column
    ''' name throws DuplicateNameException, and an empty table throws on Rows.Item(0).
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            ' Adding new column for pkid
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            'Assigning New Pkid Value for the current batch ID
            DSet.Tables(0).Rows.Item(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
End Namespace
