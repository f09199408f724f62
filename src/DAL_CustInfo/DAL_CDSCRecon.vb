' Wraps stored-procedure reads for customer and employee records, plus customer ID sequencing and
' a business-rule validation call. Most fetch methods put their parameters into the shared
' colParam collection, run a procedure through objTxn.FuncSPRtnDS and serialize the resulting
' DataSet to XML with ObjTTdll.FnDSToXML. They report through a string array whose element 0 is a
' status flag and element 1 the XML, but the meaning of the flag differs between methods, so check
' each one. colParam, DSobj and the parsed XML fields are class members reassigned on each call,
' so one instance carries state from call to call.
Imports WELNONO.DAL_WELNONO
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW.TTUtility
Imports WELNONOFRW.FRW.ConnectionDS
Imports System.Data.OleDb
Imports WELNONOFRW.FRW.TTErrorHandler
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.Data.Common
Imports WELNONO.WELNONOGEN
Imports WELNONO.BRValidation
Imports WELNONOFRW.FRW.TTSeqCreator
Namespace DAL_CustInfo
Public Class DAL_CDSCRecon
    Private P_strType As String
    Private P_cnStr As String
    Private ObjWELNONO As New clsWELNONO
    Private cnSQL As New SqlConnection
    Private cnOLE As New OleDbConnection
    Private objErr As New ErrorHandler
    Private drSqlRead As SqlDataReader
    Private droleRead As OleDbDataReader
    Private objTxn As New DAComCon
    Private DSobj As DataSet
    Private colResult() As Collection
    Private _ScrXmlSchema As String
    Private ObjTTdll As New StrManip
    Private StrRetValue As String
    Private colnEntVar() As Collection
    Private Result As Integer
    Private strerrmsg As String
    Private objxml As New clsXMLMessage
    Private StrLclRet(2) As String
    Private StrLclRtn(2) As String
    Private intResult As Integer
    Dim dsup As New DataSet
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Private objWELNONOGEN As New clsWELNONOGEN
    Private dss, dsby, objdss As DataSet
    ''' <summary>
    ''' Rebuilt as a new Collection at the start of each procedure call, so parameters from an
    ''' earlier call never carry over. The order of the Add calls sets the parameter order handed to
    ''' FuncSPRtnDS.
    ''' </summary>
    Private colParam As Collection
    Private colparamname As Collection
    Dim ds As New DataSet
    Private objseq As New DAComCon_SeqCreator
    Private strlang As String
    Dim StrRet(2) As String
    Private mode As String
    Private objBr As New ClsBRValidation
    Private strCrtdDtTime As String
    Private _ScrXmlCaption As String

    ''' <summary>
    ''' Returns {"-1", xml} when SAM_sFetchEmpDep returns at least one row in its first table. It
    ''' returns {"0", Nothing} when there are no tables or the first table is empty. Rows in later
    ''' tables do not count toward the check, but they are still serialized.
    ''' </summary>
    Public Function FNFetchEmpDep(ByVal uniqueid As String, ByVal strCusId As String) As String()

        ' Dimensioned (2), so the array has three slots, indices 0 to 2. Only 0 and 1 are ever
        ' filled.
        Dim StrRetValue(2) As String

        Try
            colParam = New Collection
            colParam.Add(strCusId)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFetchEmpDep", colParam)

            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRetValue(0) = "-1"
                    StrRetValue(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    StrRetValue(0) = "0"
                End If
            Else

                StrRetValue(0) = "0"
            End If

            Return StrRetValue

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Same -1/0 contract as FNFetchEmpDep, run against SAM_sFetchQualification.
    ''' </summary>
    Public Function FNFetchQualification(ByVal uniqueid As String, ByVal strCusId As String) As String()

        Dim StrRetValue(2) As String

        Try
            colParam = New Collection
            colParam.Add(strCusId)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFetchQualification", colParam)

            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRetValue(0) = "-1"
                    StrRetValue(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    StrRetValue(0) = "0"
                End If
            Else

                StrRetValue(0) = "0"
            End If

            Return StrRetValue

        Catch ex As Exception
            Throw

        End Try

    End Function
    ''' <summary>
    ''' Same -1/0 contract as FNFetchEmpDep, run against SAM_sFtchEmpPersonal.
    ''' </summary>
    Public Function FNFtchEmpPersonal(ByVal uniqueid As String, ByVal strCusId As String) As String()

        Dim StrRetValue(2) As String

        Try
            colParam = New Collection
            colParam.Add(strCusId)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFtchEmpPersonal", colParam)

            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRetValue(0) = "-1"
                    StrRetValue(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    StrRetValue(0) = "0"
                End If
            Else

                StrRetValue(0) = "0"
            End If

            Return StrRetValue

        Catch ex As Exception
            Throw

        End Try

    End Function
    ''' <summary>
    ''' Takes no procedure parameters and gives no status flag. Whatever comes back, including an
    ''' empty DataSet, is serialized straight to XML, and that string is also left in the
    ''' StrRetValue field.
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


    'FETCH LANGUAGES
    Public Function FNFetchLang(ByVal uniqueid As String, ByVal strCusId As String) As String()
        ' Same -1/0 contract as the other fetches, for SAM_sPAYFetchLangs.
        Dim StrRetValue(2) As String
        Try
            colParam = New Collection

            colParam.Add(strCusId)

            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sPAYFetchLangs", colParam)

            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRetValue(0) = "-1"
                    StrRetValue(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    StrRetValue(0) = "0"
                End If

            Else
                StrRetValue(0) = "0"
            End If

            Return StrRetValue
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Branch ID is added first and customer ID second. When any table comes back, the six result
    ''' sets are renamed and the DataSet is named DETAIL, so the XML carries these element names.
    ''' The procedure must then return at least six tables, because indexing Tables(5) throws
    ''' otherwise. With no tables, the unnamed empty DataSet is serialized.
    ''' </summary>
    Public Function FuncCUS_sSelCusDetl(ByVal uniqueid As String, ByVal strBrId As String, ByVal strCusId As String) As String
        Try
            colParam = New Collection
            colParam.Add(strBrId)
            colParam.Add(strCusId)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCusDetl", colParam)
            If DSobj.Tables.Count <> 0 Then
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

    ''' <summary>
    ''' The flags are reversed from the fetch methods above: "0" means a matching row was found and
    ''' element 1 holds the XML, while "-1" means nothing matched.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim strRtnValue(2) As String

            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strRtnValue(0) = "0"
                    strRtnValue(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    strRtnValue(0) = "-1"
                End If
            Else
                strRtnValue(0) = "-1"
            End If
            Return strRtnValue
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Parses the request XML into the fields colnEntVar and ds, then reads the menu ID, operation
    ''' tag, browser language, user ID and timestamp from the entity values. It re-serializes ds and
    ''' hands everything to FnBrValidation. That call's array is returned unchanged and is also kept
    ''' in the StrLclRet field.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try
            ' Must run before the lookups below, which read the entity collection this call fills.
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg)
            strTblName = ds.Tables(0).TableName
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            strxmlstring = ObjTTdll.FnDSToXML(ds)
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, AllowOverride, ScrXmlCaption, strCrtdDtTime, strCrtdBy)
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function

#Region "Scr_Branch Property"
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Each call returns a new array. On a "0" result, element 1 is empty.
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        ' This local array shadows the StrLclRet field, so the method leaves the field untouched.
        Dim StrLclRet(2) As String
        Try

            DSobj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)
            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)
            ' The XML is produced only when the first table has a row. Both "0" paths return
            ' before any serialization.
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
    ''' The supplied ID is checked against the sequence for strPurpose. On a mismatch, the sequence
    ''' moves on and element 1 gets the new current value. When the IDs match, the sequence stays
    ''' and element 1 gets that value.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Try
            With objseq

                Dim CurrentCustID As String
                Dim NextCustID As String

                ' An empty current value means the sequence for strPurpose has no state yet, so it
                ' is initialized before the next value is read. The arguments 1, 1 and "100000"
                ' are passed exactly as given.
                CurrentCustID = .GetCurrentValue(struniqueid, strPurpose)
                If CurrentCustID = "" Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000")
                End If
                ' The next value is read before the comparison, so it is read on both branches.
                NextCustID = .GetNextValue(struniqueid, strPurpose)

                ' Element 0 is "-1" whenever no exception occurs.
                StrLclRet(0) = "-1"
                ' This is a plain string comparison, so "00012" and "12" count as different IDs
                ' and take the mismatch branch.
                If (CusID = CurrentCustID) Then
                    .SetNextValue(struniqueid, CurrentCustID, strPurpose)
                    StrLclRet(1) = CurrentCustID
                    Return StrLclRet
                Else
                    .SetNextValue(struniqueid, NextCustID, strPurpose)
                    ' Element 1 is re-read from the sequence after the update rather than taken
                    ' from NextCustID.
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose)
                    Return StrLclRet
                End If

            End With


        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Adds a string column to the first table and sets its value on the first row. The DataSet
    ''' must have a table with at least one row, and an existing column of the same name makes
    ''' Columns.Add throw. The function is declared without a return type and returns Nothing.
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
