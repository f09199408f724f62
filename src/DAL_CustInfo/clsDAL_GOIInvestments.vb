Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports TTDataAccess.FRW.TTDataAccess

Namespace DAL_CustInfo
''' <summary>
''' Runs customer lookups, checksum lookups, branch-name lookups, master-creation fetches and
''' customer-ID sequence checks; each query passes its parameters in colParam to a stored procedure
''' through objTxn, and most results come back as dataset XML. Fields such as DSobj, colParam, ds
''' and colnEntVar are overwritten on every call, so one instance cannot serve overlapping calls.
''' </summary>
Public Class clsDAL_GOIInvestments


#Region "DDL(declaration of varibles)"

    Private P_strType As String
    Private P_cnStr As String
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Private cnSQL As New SqlConnection
    Private cnOLE As New OleDb.OleDbConnection
    Private objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Private drSqlRead As SqlClient.SqlDataReader
    Private droleRead As OleDb.OleDbDataReader
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private DSobj As DataSet
    Private colResult() As Collection
    Private _ScrXmlSchema As String
    Private objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private StrRetValue As String
    Private colnEntVar() As Collection
    Private Result As Integer
    Private strerrmsg As String
    Private objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private StrLclRet(2) As String
    Private StrLclRtn(2) As String
    Private intResult As Integer
    Private dsup As New DataSet
    Private strxml As String
    Private strscreen As String
    Private strCrtdBy As String
    Private strTblName As String
    Private strxmlstring As String
    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private dss As DataSet
    Private dsby As DataSet
    Private objdss As DataSet
    Private colParam As Collection
    Private colparamname As Collection
    Private ds As New DataSet
    Private objseq As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
    Private strlang As String
    Private StrRet(2) As String
    Private mode As String
    Private objBr As New WELNONO.BRValidation.ClsBRValidation
    Private strCrtdDtTime As String
    Private _ScrXmlCaption As String
    Private p_Result As Integer

#End Region

    ''' <summary>
    ''' Runs CUS_sConstIndividual with no parameters and returns the whole result set as XML from
    ''' FnDSToXML; the same string is also left in StrRetValue.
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
    ''' Looks up a checksum for a customer ID. Slot 0 is "0" when at least one row matches, with the
    ''' XML in slot 1, and "-1" when none match, which is the reverse of the convention in
    ''' Fn_sSelBrName.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try

            Dim StrRetArr(2) As String
            ' The collection carries no names, so position is the only link to the procedure's
            ' parameters: checksum first, then customer ID.
            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRetArr(0) = "0"
                    StrRetArr(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    StrRetArr(0) = "-1"
                End If
            Else
                StrRetArr(0) = "-1"
            End If
            Return StrRetArr
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Parses strXML into ds and colnEntVar, reads the menu ID, operation tag, browser language,
    ''' user ID and timestamp from the entity values, then hands the XML rebuilt from ds to
    ''' FnBrValidation and returns its result array unchanged. ds must contain at least one table,
    ''' or Tables(0) throws.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg, "")
            strTblName = ds.Tables(0).TableName
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")

            strxmlstring = ObjTTdll.FnDSToXML(ds)
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, AllowOverride, ScrXmlCaption, strCrtdDtTime, strCrtdBy, "", "")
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
    ''' Uses the same lookup as DAL_Linkletter.Fn_sSelBrName, where "-1" means found; the local
    ''' StrLclRet hides the field.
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
    ''' Keeps a customer-ID sequence keyed by strPurpose in step: it initialises the sequence when
    ''' it has no current value, then compares CusID with that value. Slot 0 is always "-1" and slot
    ''' 1 is the ID to use.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Try
            With objseq
                Dim Curval As String
                Dim Nextval As String
                Curval = .GetCurrentValue(struniqueid, strPurpose, "")

                ' Curval is not read again after initialisation, so on a new sequence the
                ' comparison below is made against an empty string.
                If Curval = "" Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000", "", "", "", "", "", 0, 0)
                End If

                Nextval = .GetNextValue(struniqueid, strPurpose, "")
                StrLclRet(0) = "-1"
                ' If CusID equals the current value, for example both are 100005, the next value
                ' is set back to 100005 and 100005 is returned; otherwise the sequence moves to
                ' Nextval and slot 1 holds whatever GetCurrentValue then reports.
                If CusID = Curval Then
                    .SetNextValue(struniqueid, Curval, strPurpose, "", "")
                    StrLclRet(1) = Curval
                    Return StrLclRet
                Else
                    .SetNextValue(struniqueid, Nextval, strPurpose, "", "")
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose, "")
                    Return StrLclRet
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Fetches master-creation rows for a branch and seller code through FAM_sSELMasterCreation and
    ''' returns them as XML.
    ''' </summary>
    Public Function FuncCUS_sUpdmst(ByVal strUnqID As String, ByVal strBrId As String, ByVal strSellerCode As String) As String

        Try
            colParam = New Collection
            colParam.Add(strBrId)
            colParam.Add(strSellerCode)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(strUnqID, "FAM_sSELMasterCreation", colParam)


            ' Renaming the dataset to DETAIL and its first table to FAM_tMasterCreation fixes the
            ' element names in the XML; when no table comes back, the procedure's own names are
            ' kept.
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
    ''' Adds ItmName as a string column to the first table and stores ItmVal in its first row. It
    ''' throws if the column already exists, if the table has no rows, or if ItmVal is Nothing; it
    ''' is declared without As, so it returns Nothing.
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
