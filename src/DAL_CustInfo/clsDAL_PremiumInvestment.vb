' Runs stored procedures and turns each returned DataSet into XML. The procedures are a lookup
' with no parameters, a checksum lookup, a branch-name lookup and a lookup by branch and seller
' code. The class also runs screen business-rule validation on posted XML and checks a customer ID
' against a number sequence. Each lookup that passes values builds a fresh colParam before calling
' objTxn, so no call depends on values left by an earlier one. Status arrays have three slots,
' with a flag in slot 0 and XML in slot 1, but the checksum lookup uses "0" for a match where the
' branch lookup uses "-1".
Imports WELNONO.DAL_WELNONO
Imports WELNONO.DAL_WELNONO.clsWELNONO
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Sql
Imports System.Data.OleDb
Imports WELNONOFRW.FRW.TTErrorHandler
Imports System.Xml
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTSeqCreator
Imports WELNONO.BRValidation

Namespace DAL_CustInfo
''' <summary>
''' Data access for the premium-investment screens. The class-level working fields are overwritten
''' on each call, so one instance serves one call at a time.
''' </summary>
Public Class clsDAL_PremiumInvestment

#Region "  Class Level Declarations  "
    Private P_strType As String
    Private P_cnStr As String
    Private objXMLMsg As New clsXMLMessage
    Private objTheDll As New StrManip
    Private ObjWELNONO As New clsWELNONO
    Private cnSQL As New SqlConnection
    Private cnOLE As New OleDbConnection
    Private objErr As New ErrorHandler
    Private drSqlRead As SqlDataReader
    Private droleRead As OleDbDataReader
    Private objTxn As New DAComCon
    Private DSobj As DataSet
    Dim colResult() As Collection
    Private _ScrXmlSchema As String
    Private objTTDepr As New StrManip
    Private objTDll As New StrManip
    Private ObjTTdll As New StrManip
    Dim StrRetValue As String
    Dim colnEntVar() As Collection
    Dim Result As Integer
    Dim strerrmsg As String
    Dim objxml As New clsXMLMessage
    Dim StrLclRet(2) As String
    Dim StrLclRtn(2) As String
    Dim intResult As Integer
    Dim dsup As New DataSet
    Dim strxml As String
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim dss As DataSet
    Dim dsby As DataSet
    Dim objdss As DataSet
    Dim colParam As Collection
    Dim colparamname As Collection
    Dim ds As New DataSet
    Dim objseq As New DAComCon_SeqCreator
    Dim strlang As String
    Dim StrRet(2) As String
    Private mode As String
    Dim objBr As New BRValidation.ClsBRValidation
    Dim strCrtdDtTime As String
    Dim _ScrXmlCaption As String

#End Region

#Region "Fn_CUS_sConstIndividual"
    ''' <summary>
    ''' Calls the procedure without a parameter collection and returns its XML whatever it holds,
    ''' with no status flag. The result also stays in the field StrRetValue.
    ''' </summary>
    Public Function Fn_CUS_sConstIndividual(ByVal uniqueid As String) As String
        Try

            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sConstIndividual")
            StrRetValue = ObjTTdll.FnDSToXML(DSobj)
            Return StrRetValue
        Catch ex As Exception
            Throw
        Finally
            ' Nothing to do
        End Try
    End Function
#End Region
#Region " [FuncCUS_sSelCheckSum] "
    ''' <summary>
    ''' The flag is "0" when the first table has rows, with XML in slot 1, and "-1" when nothing
    ''' matched. The checksum is added before the customer ID.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try

            ' Visual Basic ignores case in names, so this local strRet hides the class field
            ' StrRet.
            Dim strRet(2) As String
            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strRet(0) = "0"
                    strRet(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    strRet(0) = "-1"
                End If
            Else
                strRet(0) = "-1"
            End If
            Return strRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
#Region " [Business Rule Validation] "
    ''' <summary>
    ''' Parses strXML into colnEntVar and ds. It then takes the screen, mode, language, user and
    ''' timestamp from the entity values evMnuId, evOprtnTag, evUsrBrwLang, evUsrId and evDateTime,
    ''' passes them to FnBrValidation, and returns its array unchanged.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try

            ' Must come first, because the lines below read colnEntVar and ds, and ds needs at
            ' least one table.
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg, "")

            strTblName = ds.Tables(0).TableName
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            ' FnBrValidation gets this re-serialized ds rather than strXML; its result also stays
            ' in the field StrLclRet.
            strxmlstring = ObjTTdll.FnDSToXML(ds)
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, AllowOverride, ScrXmlCaption, strCrtdDtTime, strCrtdBy)
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Only stores the value; no method in this class reads _ScrXmlSchema.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
#End Region
#Region "branch name"
    ''' <summary>
    ''' Slot 0 is "-1" with XML in slot 1 when the first table has rows, otherwise "0".
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        ' This local array hides the class field StrLclRet, which this method leaves unchanged.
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
#End Region


#Region "[fungencusidchk]"
    ''' <summary>
    ''' A missing sequence reads as "" and is created before the next value is taken. If CusID
    ''' equals the current value, the sequence is set back to it, which slot 1 returns.
    ''' Otherwise it advances, and slot 1 holds the value read back.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Try

            Dim strCurrval As String
            Dim strnextval As String
            With objseq
                strCurrval = .GetCurrentValue(struniqueid, strPurpose)
                If strCurrval = "" Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000")
                End If
                strnextval = .GetNextValue(struniqueid, strPurpose)
                ' Slot 0 is "-1" on both branches, so a caller can tell the two outcomes apart
                ' only by comparing slot 1 with CusID.
                StrLclRet(0) = "-1"
                ' This is a plain string comparison. With a current value of "100045", CusID
                ' "100045" matches, but "0100045" does not.
                If CusID = strCurrval Then
                    .SetNextValue(struniqueid, strCurrval, strPurpose)
                    StrLclRet(1) = strCurrval
                    Return StrLclRet
                Else
                    .SetNextValue(struniqueid, strnextval, strPurpose)
                    ' The value is read back after SetNextValue instead of returning strnextval,
                    ' so slot 1 holds whatever the sequence object now reports.
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose)
                    Return StrLclRet
                End If

            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
#Region "[FuncCUS_sUpdmst]"
    ''' <summary>
    ''' Runs FAM_sSELMasterCreation with the branch first and the seller code second, and returns
    ''' its XML with no status flag. An empty result still yields XML for a table-less DataSet with
    ''' its default name.
    ''' </summary>
    Public Function FuncCUS_sUpdmst(ByVal strUnqID As String, ByVal strBrId As String, ByVal strSellerCode As String) As String
        Try

            colParam = New Collection
            colParam.Add(strBrId)
            colParam.Add(strSellerCode)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(strUnqID, "FAM_sSELMasterCreation", colParam)
            ' Only the first table is renamed; any further tables keep the names they came back
            ' with.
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
#Region "Assign Dset to Ds function "
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            ' Needs a first table with at least one row and an unused column name. Example:
            ' ItmName "Code" and ItmVal "7" add a string column Code holding "7" in row 0, and
            ' other rows get DBNull.
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

End Class
End Namespace
