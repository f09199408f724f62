' Runs stored procedures that fetch records by employee and ID pairs, customer, checksum or
' branch, and turns each returned DataSet into XML. It also runs screen business-rule validation
' on posted XML and checks a customer ID against a number sequence. Most lookups return a
' three-slot string array with a status flag in slot 0 and XML in slot 1. FuncCUS_sSelCusDetl
' instead returns XML directly after renaming its tables. Each lookup fills colParam afresh in a
' fixed order, so reordering the Add calls changes the order in which values reach the procedure.
Imports WELNONO.DAL_WELNONO
Imports WELNONO.DAL_WELNONO.clsWELNONO
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTUnAuthorized
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Sql
Imports System.Data.OleDb
Imports WELNONOFRW.FRW.TTErrorHandler
Imports System.Xml
Imports WELNONOFRW.FRW.TTSeqCreator
Imports WELNONO.BRValidation

Namespace DAL_CustInfo
''' <summary>
''' Data access for the benefit screens. Each method runs one stored procedure through objTxn and
''' returns XML. Working fields such as colParam, DSobj and StrLclRet are class-level and are
''' overwritten on every call, so an instance serves one call at a time.
''' </summary>
Public Class clsDAL_PerBenefit

#Region "  Class Level Declarations  "
    Private objTDll As New StrManip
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
    Dim colResult() As Collection
    Private _ScrXmlSchema As String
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
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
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
#Region "[Sel Methodes]"
    ''' <summary>
    ''' Slot 0 is "-1" with the XML in slot 1 when the first returned table has rows. Otherwise slot
    ''' 0 is "0" and slot 1 stays Nothing. EmpID is added before PfID.
    ''' </summary>
    Public Function FnSelPRBenefitDetl(ByVal uniqueid As String, ByVal EmpID As String, ByVal PfID As String) As String()
        Dim StrRtn(2) As String
        Try
            colParam = New Collection
            colParam.Add(EmpID)
            colParam.Add(PfID)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFetchPRBFDetails", colParam)
            ' Both checks are needed because a result with no tables and a result whose first
            ' table is empty both report "0". Only the first table's row count decides the flag,
            ' even though every table is serialized.
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRtn(0) = "-1"
                    StrRtn(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrRtn(0) = "0"
                End If
            Else
                StrRtn(0) = "0"
            End If
            Return StrRtn
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same flow, parameter order and status slots as FnSelPRBenefitDetl; only the procedure name
    ''' differs.
    ''' </summary>
    Public Function FnSelTrainingDetl(ByVal uniqueid As String, ByVal EmpID As String, ByVal PfID As String) As String()
        Dim StrRtn(2) As String
        Try
            colParam = New Collection
            colParam.Add(EmpID)
            colParam.Add(PfID)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFetchPRBFDetl", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRtn(0) = "-1"
                    StrRtn(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrRtn(0) = "0"
                End If
            Else
                StrRtn(0) = "0"
            End If
            Return StrRtn
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same flow and status slots as the two lookups above, run against SAM_sFetchMainPRBFT.
    ''' </summary>
    Public Function FnSelmain(ByVal uniqueid As String, ByVal EmpID As String, ByVal PfID As String) As String()
        Dim StrRtn(2) As String
        Try
            colParam = New Collection
            colParam.Add(EmpID)
            colParam.Add(PfID)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFetchMainPRBFT", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRtn(0) = "-1"
                    StrRtn(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrRtn(0) = "0"
                End If
            Else
                StrRtn(0) = "0"
            End If
            Return StrRtn
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
#Region "FuncCUS_sSelCusDetl"
    ''' <summary>
    ''' Returns XML with no status flag, even when no tables come back. In that case the DataSet
    ''' keeps its default name and holds no tables. The branch is added before the customer.
    ''' </summary>
    Public Function FuncCUS_sSelCusDetl(ByVal uniqueid As String, ByVal strBrId As String, ByVal strCusId As String) As String
        Try
            colParam = New Collection
            colParam.Add(strBrId)
            colParam.Add(strCusId)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCusDetl", colParam)
            ' Tables are renamed by position, so whenever any table is returned the procedure must
            ' return at least six, in this order, or reading Tables(5) throws.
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
#End Region
#Region " [FuncCUS_sSelCheckSum] "
    ''' <summary>
    ''' The flags are the reverse of the other lookups: "0" means the first table has rows and slot
    ''' 1 holds the XML, while "-1" means no match. The checksum is added before the customer ID.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try

            ' Visual Basic ignores case in names, so this local strRet hides the class field
            ' StrRet, and the field is not touched.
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
#Region "[Business Rule Validation]"
    ''' <summary>
    ''' Returns whatever array FnBrValidation produces. AllowOverride and ScrXmlCaption are passed
    ''' to it unchanged.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try

            ' Must run first, because it fills colnEntVar and ds, which every later line reads. ds
            ' needs at least one table, or the next line throws.
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg, "")

            strTblName = ds.Tables(0).TableName
            ' The entity values evMnuId, evOprtnTag, evUsrBrwLang, evUsrId and evDateTime become
            ' the screen, mode, language, user and timestamp arguments of FnBrValidation.
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            ' FnBrValidation receives this re-serialized ds, not strXML itself.
            strxmlstring = ObjTTdll.FnDSToXML(ds)
            ' The result also stays in the class field StrLclRet until the next call to this
            ' method overwrites it.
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
    ''' Same status slots as FnSelPRBenefitDetl: "-1" with XML when the first table has rows,
    ''' otherwise "0". The branch ID is the only parameter.
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        ' This local array hides the class field of the same name, so the field keeps its earlier
        ' contents.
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
    ''' If the sequence for strPurpose is missing, it reads as an empty string and is created first.
    ''' strCurrval is not re-read afterwards, so on a fresh sequence only an empty CusID matches. On
    ''' a match the sequence is set back to that value, which slot 1 returns. Otherwise the sequence
    ''' moves on, and slot 1 gets the value read back.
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
                ' Slot 0 is "-1" on both branches; a failure shows up only as an exception.
                StrLclRet(0) = "-1"
                ' This is a plain string comparison. With a current value of "100045", CusID
                ' "100045" matches, but "0100045" and "100045 " do not.
                If CusID = strCurrval Then
                    .SetNextValue(struniqueid, strCurrval, strPurpose)
                    StrLclRet(1) = strCurrval
                    Return StrLclRet
                Else
                    .SetNextValue(struniqueid, strnextval, strPurpose)
                    ' The value is read back after SetNextValue instead of returning strnextval,
                    ' so slot 1 holds whatever the sequence object reports now.
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose)
                    Return StrLclRet
                End If

            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
#Region "Assign Dset to Ds function "
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            ' Needs a first table with at least one row and a column name that is not already in
            ' use. Only row 0 receives ItmVal, and other rows get DBNull. ItmVal.ToString throws
            ' when ItmVal is Nothing.
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
#Region " [FnFetchPRBasic] "
    ''' <summary>
    ''' Same status slots as FnSelPRBenefitDetl. It runs CUS_sfetchBasic with strCusId as the only
    ''' value in colParam.
    ''' </summary>
    Public Function FnFetchBasic(ByVal strUnqID As String, ByVal strCusId As String) As String()
        Dim StrRtn(2) As String
        Try
            colparamname = New Collection
            colparamname.Add("@p_EmpNo")
            colParam = New Collection
            colParam.Add(strCusId)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(strUnqID, "CUS_sfetchBasic", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRtn(0) = "-1"
                    StrRtn(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrRtn(0) = "0"
                End If
            Else
                StrRtn(0) = "0"
            End If
            Return StrRtn
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
End Class
End Namespace
