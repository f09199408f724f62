' Wraps stored-procedure lookups for leave balance, increment and benefit details, branch names
' and a checksum query. Each lookup fills a DataSet through the data-access layer and hands the
' rows back as XML. Most lookups return a three-slot string array: slot 0 is a status flag, and
' slot 1 holds the XML only when the first result table has rows. FnCheckChildApprvl instead
' unpacks an XML message and passes its entity values to business-rule validation. FuncGenCusIDChk
' reconciles a requested ID with a named sequence. Parameter collections and result DataSets are
' class fields that each call replaces before use.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports WELNONOFRW

Namespace DAL_CustInfo
Public Class clsDAL_EmpLFC
    Private objTDll As New FRW.TTDeveloper.StrManip
    Private P_strType As String
    Private P_cnStr As String
    Private ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Private cnSQL As New SqlConnection
    Private cnOLE As New OleDbConnection
    Private objErr As New FRW.TTErrorHandler.ErrorHandler
    Private drSqlRead As SqlDataReader
    Private droleRead As OleDbDataReader
    ''' <summary>
    ''' Shared data-access object used by the lookups here except FnCalLvDays, which builds its own.
    ''' </summary>
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private DSobj As DataSet
    Private colResult() As Collection
    Private _ScrXmlSchema As String
    Private ObjTTdll As New FRW.TTDeveloper.StrManip
    Private StrRetValue As String
    Private colnEntVar() As Collection
    Private Result As Integer
    Private strerrmsg As String
    Private objxml As New FRW.TTXMLMessage.clsXMLMessage
    Private StrLclRet(2) As String
    Private StrLclRtn(2) As String
    Private intResult As Integer
    Private dsup As New DataSet
    Private strscreen As String
    Private strCrtdBy As String
    Private strTblName As String
    Private strxmlstring As String
    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private dss, dsby As DataSet
    Private objdss As DataSet
    Private colParam As Collection
    Private colparamname As Collection
    Private ds As New DataSet
    Private objseq As New FRW.TTSeqCreator.DAComCon_SeqCreator
    Private strlang As String
    Private StrRet(2) As String
    Private mode As String
    Private objBr As New WELNONO.BRValidation.ClsBRValidation
    Private strCrtdDtTime As String
    Private _ScrXmlCaption As String

    ''' <summary>
    ''' This function is used to Calculate Leave Balance
    ''' </summary>
    Public Function FnCalLvDays(ByVal uniqueid As String, ByVal Empno As String, ByVal Lvtype As String, ByVal Lvdate As String) As String()
        ' An array declared (2) has three slots, 0 to 2; only slots 0 and 1 are ever filled here.
        Dim StrLclRtns(2) As String
        Dim BlnRet As Boolean
        Dim objTTDAComCon As TTDataAccess.FRW.TTDataAccess.DAComCon
        Try
            objTTDAComCon = New TTDataAccess.FRW.TTDataAccess.DAComCon
            ' A fresh DAComCon opens its own connection for this call rather than using the shared
            ' objTxn.
            BlnRet = objTTDAComCon.FuncCreateConnection(Nothing, Nothing)
            colParam = New Collection
            colparamname = New Collection
            colparamname.Add("@p_Empno")
            colparamname.Add("@p_Lvtype")
            colparamname.Add("@P_LvDate")
            ' Only colParam reaches FuncSPRtnDS, so the order of these Add calls is what lines
            ' each value up with the procedure's parameters; keep it matching the names listed
            ' above.
            colParam.Add(Empno)
            colParam.Add(Lvtype)
            colParam.Add(Lvdate)
            DSobj = New DataSet
            DSobj = objTTDAComCon.FuncSPRtnDS(uniqueid, "Emp_sIndLvBalnDetl", colParam)
            ' "-1" means rows were found, and slot 1 then carries the XML. "0" covers both no
            ' tables and an empty first table, and leaves slot 1 Nothing, e.g. one leave row gives
            ' {"-1", xml, Nothing}.
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrLclRtns(0) = "-1"
                    StrLclRtns(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrLclRtns(0) = "0"
                End If
            Else
                StrLclRtns(0) = "0"
            End If
            Return StrLclRtns
        Catch excp As Exception
            ' Throw with no operand rethrows the original exception with its stack trace intact.
            Throw
        End Try
    End Function


    ''' <summary>
    ''' This function gets the elements configured for Customer
    ''' </summary>
    Public Function Fn_CUS_sConstIndividual(ByVal uniqueid As String) As String
        Try
            ' No parameters and no status flag: whatever DataSet comes back, empty or not, is
            ' returned as XML.
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sConstIndividual")
            StrRetValue = ObjTTdll.FnDSToXML(DSobj)
            Return StrRetValue
        Catch excp As Exception
            Throw
        Finally
        End Try
    End Function

    Public Function FnFetchIncreDetl(ByVal uniqueid As String, ByVal EmpID As String, ByVal BfID As String) As String()
        Dim StrLclRtns(2) As String
        Try
            colParam = New Collection
            colParam.Add(EmpID)
            colParam.Add(BfID)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFetchIncreDetl", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrLclRtns(0) = "-1"
                    StrLclRtns(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrLclRtns(0) = "0"
                End If
            Else
                StrLclRtns(0) = "0"
            End If
            Return StrLclRtns
        Catch excp As Exception
            Throw
        End Try
    End Function
    Public Function FnSelBenefitDetl(ByVal uniqueid As String, ByVal EmpID As String, ByVal BfID As String) As String()
        Dim StrLclRtns(2) As String
        Try
            colParam = New Collection
            colParam.Add(EmpID)
            colParam.Add(BfID)
            DSobj = New DataSet
            ' Same inputs as FnFetchIncreDetl against a different procedure, with the same
            ' "-1"/"0" result shape.
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFetchBFDetails", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrLclRtns(0) = "-1"
                    StrLclRtns(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrLclRtns(0) = "0"
                End If
            Else
                StrLclRtns(0) = "0"
            End If
            Return StrLclRtns
        Catch excp As Exception
            Throw
        End Try
    End Function


    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim StrLclRtns(2) As String
            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            ' The flags are reversed compared with the other lookups: "0" means the procedure
            ' returned a row and slot 1 has its XML, while "-1" means it returned none.
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrLclRtns(0) = "0"
                    StrLclRtns(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    StrLclRtns(0) = "-1"
                End If
            Else
                StrLclRtns(0) = "-1"
            End If
            Return StrLclRtns

        Catch excp As Exception
            Throw
        End Try
    End Function

    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()

        Try

            ' FuncGetXMLString fills colnEntVar with entity variables and ds with the message
            ' data; both are fields, so the reads below depend on this call running first.
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg)
            strTblName = ds.Tables(0).TableName
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            strxmlstring = ObjTTdll.FnDSToXML(ds)

            ' CBool accepts "True"/"False" or numeric text such as "1" or "0"; any other text,
            ' including "", raises InvalidCastException, which is rethrown. FnBrValidation's array
            ' is returned as given.
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, CBool(AllowOverride), ScrXmlCaption, strCrtdDtTime, strCrtdBy)
            Return StrLclRet
        Catch excp As Exception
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
        Catch excp As Exception
            Throw
        End Try
    End Function
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String

        Try
            With objseq

                ' StrCurntVal keeps this first read even if the sequence is initialized on the
                ' next line, so the comparison below uses the pre-initialization value.
                Dim StrCurntVal As String = .GetCurrentValue(struniqueid, strPurpose)
                If StrCurntVal = "" Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000")
                End If
                Dim StrNxtVal As String = .GetNextValue(struniqueid, strPurpose)
                StrLclRet(0) = "-1"
                ' If the caller's ID equals the current value, the sequence is set to that same
                ' value and it is returned, e.g. current "100005" with CusID "100005" gives {"-1",
                ' "100005"}. Otherwise the sequence is moved to the fetched next value and slot 1
                ' is re-read from it. Slot 0 is "-1" on both paths.
                If CusID = StrCurntVal Then
                    .SetNextValue(struniqueid, StrCurntVal, strPurpose)
                    StrLclRet(1) = StrCurntVal
                    Return StrLclRet
                Else
                    .SetNextValue(struniqueid, StrNxtVal, strPurpose)
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose)
                    Return StrLclRet
                End If

            End With
        Catch excp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Adds a string column to the first table and writes ItmVal into row 0, so DSet needs a table
    ''' with at least one row. A column name already present makes Columns.Add throw, and a Nothing
    ''' ItmVal fails on ToString.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0)(ItmName) = ItmVal.ToString
        Catch excp As Exception
            Throw
        End Try
    End Function
End Class

End Namespace
