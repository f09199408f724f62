' Wraps stored-procedure calls for customer detail, checksum and branch-name lookups, and turns
' each returned DataSet into an XML string through the StrManip helper. It also runs screen
' business-rule validation and allocates customer IDs from a named sequence. Every query method
' rebuilds the shared colParam collection in the procedure's parameter order, calls
' objTxn.FuncSPRtnDS and keeps the result in the DSobj field, so one instance should not serve
' overlapping calls. Lookup methods return a string array whose element 0 is a status flag and
' element 1 the XML, but the meaning of "0" and "-1" differs between methods.
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Xml.XPath
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTSeqCreator
Imports THEMEPROCBS.BRValidation
Imports THEMEPROCBS.THEMEPROCBSGEN


Namespace DAL_CustInfo
Public Class clsDAL_LIC
    Dim P_strType As String
    Dim P_cnStr As String
    Dim ObjTHEMEPROCBS As New clsTHEMEPROCBS
    Dim cnSQL As New SqlConnection()
    Dim cnOLE As New OleDbConnection()
    Dim objErr As New ErrorHandler()
    Dim drSqlRead As SqlDataReader
    Dim droleRead As OleDbDataReader
    ''' <summary>
    ''' Executes the named stored procedures, and every data method goes through it.
    ''' </summary>
    Dim objTxn As New DAComCon()
    Dim DSobj As DataSet
    Dim colResult() As Collection
    Private _ScrXmlSchema As String
    Dim ObjTTdll As New StrManip
    Dim StrRetValue As String
    Dim colnEntVar() As Collection
    Dim Result As Integer
    Dim strerrmsg As String
    Dim objxml As New clsXMLMessage
    Private StrLclRet(2) As String
    Private StrLclRtn(2) As String
    Dim intResult As Integer
    Dim dsup As New DataSet
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN
    Dim dss As DataSet
    Dim dsby As DataSet
    Dim objdss As DataSet
    ''' <summary>
    ''' Each query replaces this with a new Collection and adds arguments in the order the procedure
    ''' expects; all methods share it.
    ''' </summary>
    Dim colParam As Collection
    Dim colparamname As Collection
    ''' <summary>
    ''' FnCheckChildApprvl fills this from the incoming XML; being a field, it keeps what that call
    ''' leaves in it.
    ''' </summary>
    Dim ds As New DataSet
    Dim objseq As New DAComCon_SeqCreator
    Dim strlang As String
    Dim StrRet(2) As String
    Dim mode As String
    Private objBr As New ClsBRValidation
    Private strCrtdDtTime As String
    Private _ScrXmlCaption As String
    ''' <summary>
    ''' Calls the procedure with no parameters and returns its whole result as XML with no status
    ''' flag; the empty Finally adds nothing, and errors reach the caller unchanged.
    ''' </summary>
    Public Function Fn_CUS_sConstIndividual(uniqueid As String) As String
        Try
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sConstIndividual")
            StrRetValue = ObjTTdll.FnDSToXML(DSobj)
            Return StrRetValue
        Catch Ex As Exception
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Parameters go in as branch ID, then customer ID.
    ''' </summary>
    Public Function FuncCUS_sSelCusDetl(ByVal uniqueid As String, ByVal strBrId As String, ByVal strCusId As String) As String
        Try
            colParam = New Collection()
            colParam.Add(strBrId)
            colParam.Add(strCusId)
            DSobj = New DataSet()
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCusDetl", colParam)

            ' If any table comes back, at least six must exist, or Tables(5) throws and the error
            ' is rethrown; the names set here become the element names in the XML. With zero
            ' tables the DataSet keeps its default names and is still converted.
            If (DSobj.Tables.Count <> 0) Then
                DSobj.DataSetName = "DETAIL"
                DSobj.Tables(0).TableName = "CUS_tCusMst"
                DSobj.Tables(1).TableName = "CUS_tDependentDetl"
                DSobj.Tables(2).TableName = "CUS_tMemSubmittedId"
                DSobj.Tables(3).TableName = "CUS_tShrAcctMst"
                DSobj.Tables(4).TableName = "TBLCONTROL"
                DSobj.Tables(5).TableName = "CUS_tAcctCharges"
            End If

            Return ObjTTdll.FnDSToXML(DSobj)
        Catch ex As Exception
            Throw
        End Try
    End Function
    
    Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Dim strRetArr(2) As String
        Try
            colParam = New Collection()
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSobj = New DataSet()
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            ' "0" means a row matched this checksum and customer, and element 1 holds the XML;
            ' "-1" covers both no tables and no rows and leaves element 1 Nothing. The array has
            ' slots 0 to 2, and slot 2 is never set.
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strRetArr(0) = "0"
                    strRetArr(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    strRetArr(0) = "-1"        'If the table contains no rows,then the record is saved first time
                End If
            Else
                strRetArr(0) = "-1"            'If the table contains no rows,then the record is saved first time
            End If

            Return strRetArr
        Catch Ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Parses the XML into colnEntVar and ds, reads the menu ID, operation tag, browser language,
    ''' user and timestamp from the entity variables, re-serialises ds and passes it all to
    ''' FnBrValidation, whose array is returned as is.
    ''' </summary>
    Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg)
            ' ds must hold at least one table after parsing, or this index throws.
            strTblName = ds.Tables(0).TableName
            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            strxmlstring = ObjTTdll.FnDSToXML(ds)
            ' CBool accepts "True"/"False" or numeric text; any other AllowOverride raises
            ' InvalidCastException, which is rethrown.
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, CBool(AllowOverride), ScrXmlCaption, strCrtdDtTime, strCrtdBy)
            Return StrLclRet
        Catch Ex As Exception
            Throw
        End Try
    End Function

    Public Property ScrXmlSchema() As String
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
        Get
            Return _ScrXmlSchema
        End Get
    End Property
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Dim StrLclRet(2) As String
        Try
            DSobj = New DataSet()
            colParam = New Collection()
            colParam.Add(strBrID)
            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)
            ' Here "-1" means the branch was found, the reverse of the checksum convention.
            ' Element 1 is set only on "-1".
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
        Catch Ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Element 0 is always "-1" on return; element 1 carries the customer ID taken from the
    ''' sequence named by strPurpose.
    ''' </summary>
    Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String

        Try
            With objseq
                Dim StrCurValue As String
                Dim strNextValue As String

                StrCurValue = .GetCurrentValue(struniqueid, strPurpose)
                ' An empty current value means this purpose has no sequence state yet, so it is
                ' set up before the next value is read.
                If StrCurValue = "" Then

                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000")
                End If
                strNextValue = .GetNextValue(struniqueid, strPurpose)
                StrLclRet(0) = "-1"
                ' If the caller already holds the current value, the sequence is set to that same
                ' value and it is returned; for example CusID "12" with current "12" returns "12".
                ' Otherwise the sequence is moved to the next value and the value read back after
                ' that move is returned.
                If CusID = StrCurValue Then
                    .SetNextValue(struniqueid, StrCurValue, strPurpose)
                    StrLclRet(1) = StrCurValue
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
    ''' <summary>
    ''' Adds ItmName to table 0 as a string column and writes ItmVal into row 0; table 0 and row 0
    ''' must exist, a name already present makes Columns.Add throw, and ItmVal must not be Nothing
    ''' because of ToString. No return value is ever set.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0)(ItmName) = ItmVal.ToString()
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
End Namespace
