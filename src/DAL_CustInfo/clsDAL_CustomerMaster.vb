' Reads customer-related data through stored procedures and returns it as XML; it also runs
' business-rule validation and customer-id sequence checks. Each fetch builds a positional
' Collection of arguments, calls objTxn.FuncSPRtnDS with a procedure name, and serializes the
' whole returned DataSet with ObjTTdll.FnDSToXML. Most fetches return a String(2) array whose
' element 0 is a status flag and element 1 the XML. colParam, DSobj, ds and the entity values are
' instance fields that each call overwrites, so after a call they hold only that call's data.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports WELNONOFRW.FRW.TTErrorHandler
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTSeqCreator
Imports WELNONOFRW.FRW.CBS_Config
Imports TTDataAccess
Imports WELNONO.WELNONOGEN
Imports System.DateTime
Imports WELNONOFRW
Imports System.Data

Namespace DAL_CustInfo
Public Class clsDAL_CustomerMaster


    Dim P_strType As String
    Dim P_cnStr As String
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO

    Dim cnSQL As New SqlClient.SqlConnection
    Dim cnOLE As New OleDbConnection
    Dim objErr As New ErrorHandler
    Dim drSqlRead As SqlDataReader
    Dim droleRead As OleDbDataReader
    Dim objTxn As New DAComCon
    Dim DSobj As DataSet
    Dim colResult() As Collection
    Private _ScrXmlSchema As String

    Dim ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim StrRetValue As String
    ''' <summary>
    ''' Passed to FuncGetXMLString in FnCheckChildApprvl and then queried by key through
    ''' FnRtnEntColValue.
    ''' </summary>
    Dim colnEntVar() As Collection
    Dim Result As Integer
    Private strerrmsg As String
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
    Dim dss, dsby, objdss As DataSet
    Dim colParam As Collection
    Dim colparamname As Collection
    Dim ds As New DataSet
    Dim objseq As New DAComCon_SeqCreator
    Dim strlang As String
    Dim StrRet(2) As String
    Dim mode As String
    Dim objBr As New WELNONO.BRValidation.ClsBRValidation
    Private strCrtdDtTime As String
    Private _ScrXmlCaption As String

#Region "Basic Details checking for Customer Verification"

    ''' <summary>
    ''' Runs SAM_sFetchEmpDep with the customer id as the only argument. strReturn(2) has three
    ''' slots, 0 to 2. Element 0 becomes "-1" when the first table has a row, and element 1 then
    ''' holds the XML of every returned table. Otherwise element 0 is "0" and element 1 stays
    ''' Nothing; element 2 is never assigned.
    ''' </summary>
    Public Function FNFetchEmpDep(ByVal uniqueid As String, ByVal strCusId As String) As String()
        Dim strReturn(2) As String
        Try
            colParam = New Collection
            colParam.Add(strCusId)

            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFetchEmpDep", colParam)

            ' Not Count <= 0 means at least one table, which keeps Tables(0) from being indexed on
            ' an empty set. If FuncSPRtnDS returned Nothing, reading Tables throws and the
            ' exception is rethrown unchanged.
            If Not DSobj.Tables.Count <= 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strReturn(0) = "-1"
                    strReturn(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    strReturn(0) = "0"
                End If
            Else
                strReturn(0) = "0"
            End If

            Return strReturn

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same flow as FNFetchEmpDep against SAM_sFetchQualification. Two rows in the first table give
    ''' {"-1", xml, Nothing}; none give {"0", Nothing, Nothing}.
    ''' </summary>
    Public Function FNFetchQualification(ByVal uniqueid As String, ByVal strCusId As String) As String()
        Dim strReturn(2) As String
        Try
            colParam = New Collection
            colParam.Add(strCusId)

            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFetchQualification", colParam)

            If Not DSobj.Tables.Count <= 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strReturn(0) = "-1"
                    strReturn(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    strReturn(0) = "0"
                End If
            Else
                strReturn(0) = "0"
            End If

            Return strReturn

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same contract as FNFetchEmpDep using SAM_sFtchEmpPersonal; only the first table's row count
    ''' decides the flag.
    ''' </summary>
    Public Function FNFtchEmpPersonal(ByVal uniqueid As String, ByVal strCusId As String) As String()
        Dim strReturn(2) As String
        Try
            colParam = New Collection
            colParam.Add(strCusId)

            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFtchEmpPersonal", colParam)

            If Not DSobj.Tables.Count <= 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strReturn(0) = "-1"
                    strReturn(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    strReturn(0) = "0"
                End If
            Else
                strReturn(0) = "0"
            End If

            Return strReturn

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns the serialized DataSet directly with no status flag, so an empty result is not told
    ''' apart here.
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
    ''' Same flag convention, calling SAM_sPAYFetchLangs with the customer id.
    ''' </summary>
    Public Function FNFetchLang(ByVal uniqueid As String, ByVal strCusId As String) As String()
        Dim strReturn(2) As String

        Try
            colParam = New Collection
            colParam.Add(strCusId)

            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sPAYFetchLangs", colParam)

            If Not DSobj.Tables.Count <= 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strReturn(0) = "-1"
                    strReturn(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    strReturn(0) = "0"
                End If
            Else
                strReturn(0) = "0"
            End If

            Return strReturn

        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function

    'Fetch Basic Details
    Public Function FuncCUS_sSelCusDetl(ByVal uniqueid As String, ByVal strBrId As String, ByVal strCusId As String) As String
        ' Arguments go in branch-then-customer order because the Collection is positional. The
        ' result is plain XML with no status array, even when nothing is found.
        Try
            colParam = New Collection
            colParam.Add(strBrId)
            colParam.Add(strCusId)

            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCusDetl", colParam)

            ' Once any table comes back, six names are assigned by position, so the procedure must
            ' return at least six tables or the indexer throws. The dataset is named DETAIL and
            ' each table gets a fixed name in place of the one it arrived with.
            If Not DSobj.Tables.Count = 0 Then
                DSobj.DataSetName = "DETAIL"
                DSobj.Tables(0).TableName = "CUS_tCusMst"
                DSobj.Tables(1).TableName = "CUS_tDependentDetl"
                DSobj.Tables(2).TableName = "CUS_tMemSubmittedId"
                DSobj.Tables(3).TableName = "CUS_tShrAcctMst"
                DSobj.Tables(4).TableName = "TBLCONTROL"
                DSobj.Tables(5).TableName = "CUS_tAcctCharges"
            End If
            ' Also reached when there are no tables, so that DataSet is serialized under its
            ' original name.
            Return ObjTTdll.FnDSToXML(DSobj)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Flags are reversed relative to the other fetches: "0" means the first table has rows and
    ''' element 1 holds the XML, while "-1" means nothing matched. The checksum goes first, then the
    ''' customer id.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim strReturn(2) As String
            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strReturn(0) = "0"
                    strReturn(1) = ObjTTdll.FnDSToXML(DSobj)

                Else
                    strReturn(0) = "-1"
                End If
            Else
                strReturn(0) = "-1"
            End If
            Return strReturn
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Parses strXML into ds and the entity collection, then reads the evMnuId, evOprtnTag,
    ''' evUsrBrwLang, evUsrId and evDateTime values. It reserializes ds and passes everything to
    ''' FnBrValidation, whose array is returned unchanged. AllowOverride goes through CBool: "True",
    ''' "False", "1" (True) and "0" (False) convert, and other text throws InvalidCastException.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg)
            ' Requires the parsed XML to yield at least one table; otherwise this throws before
            ' validation runs.
            strTblName = ds.Tables(0).TableName
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            strxmlstring = ObjTTdll.FnDSToXML(ds)
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, CBool(AllowOverride), ScrXmlCaption, strCrtdDtTime, strCrtdBy)
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Stores the value with no checking. This class has no ScrXmlCaption property; validation
    ''' takes the caption as a parameter instead.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Same "-1"/"0" convention.
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        ' This local shadows the field of the same name, so the field keeps whatever
        ' FnCheckChildApprvl last stored.
        Dim StrLclRet(2) As String
        Try
            DSobj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)
            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)
            If Not DSobj.Tables.Count = 0 Then
                If Not DSobj.Tables(0).Rows.Count = 0 Then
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
    ''' When no current value exists for strPurpose, the sequence is initialized with the fixed
    ''' arguments shown before being advanced. Element 0 is "-1" on both paths; failures surface as
    ''' exceptions, never as a "0" flag.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Dim strLocalId, strNextValue As String
        Try
            With objseq
                strLocalId = .GetCurrentValue(struniqueid, strPurpose)
                If strLocalId = "" Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000")
                End If
                strNextValue = .GetNextValue(struniqueid, strPurpose)
                StrLclRet(0) = "-1"
                ' If CusID equals the value read before GetNextValue, that earlier value is
                ' written back instead of strNextValue. Otherwise the next value is stored, and the
                ' resulting current value is returned in element 1 of StrLclRet.
                If CusID = strLocalId Then
                    ' Example: with a current value of "100005" and CusID "100005", "100005" is
                    ' written back and returned.
                    .SetNextValue(struniqueid, strLocalId, strPurpose)
                    StrLclRet(1) = strLocalId
                    Return StrLclRet
                Else
                    .SetNextValue(struniqueid, strNextValue, strPurpose)
                    ' Element 1 is re-read after the write rather than taken from strNextValue, so
                    ' it reflects what the sequence object reports.
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose)
                    Return StrLclRet
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Adds a string column named ItmName to the first table and stores ItmVal in its first row.
    ''' The table needs an existing row, and a repeated ItmName makes Columns.Add throw
    ''' DuplicateNameException. A Nothing ItmVal throws on ToString. With no return type, it returns
    ''' Nothing.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region


End Class
End Namespace
