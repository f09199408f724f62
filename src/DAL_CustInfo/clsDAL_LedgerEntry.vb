' Data-access methods for a ledger entry screen, built the same way as the leave-calculation
' class. Arguments go into the shared colParam in order, objTxn.FuncSPRtnDS returns a DataSet, and
' StrManip.FnDSToXML turns it into XML. Methods that report status fill slot 0 of a three-slot
' String array and put XML in slot 1. "-1" means rows were found, except in FuncCUS_sSelCheckSum,
' where it means none were. FuncCUS_sUpdmst returns bare XML under fixed DataSet and table names,
' and FuncGenCusIDChk keeps a named sequence in step with a caller's id.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTSeqCreator
Imports WELNONOFRW.FRW.TTErrorHandler
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO.DAL_WELNONO
Imports WELNONO.WELNONOGEN
Imports WELNONO.BRValidation
Imports WELNONOFRW
Imports WELNONOFRW.FRW.TTXMLMessage

Namespace DAL_CustInfo
Public Class clsDAL_LedgerEntry

    ''' <summary>
    ''' Class-level state: DSobj, colParam, ds and the values read in FnCheckChildApprvl stay set
    ''' between calls until a later call replaces them.
    ''' </summary>
    Dim objXMLMsg As New clsXMLMessage
    Dim objTheDll As New StrManip
    Dim P_strType As String
    Dim P_cnStr As String
    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Dim cnSQL As New SqlConnection
    Dim cnOLE As New OleDbConnection
    Dim objErr As New ErrorHandler
    Dim drSqlRead As SqlDataReader
    Dim droleRead As OleDbDataReader
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private DSobj As DataSet
    Private colResult() As Collection
    Private _ScrXmlSchema As String
    Private ObjTTdll As New StrManip
    Private StrRetValue As String
    Private colnEntVar() As Collection
    Private Result As Integer
    Private strerrmsg As String
    Dim objxml As New clsXMLMessage
    ''' <summary>
    ''' Upper bound 2 gives three elements, indices 0 to 2.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim StrLclRtn(2) As String
    Dim intResult As Integer
    Dim dsup As New DataSet
    Dim strxml As String
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim objWELNONOGEN As New clsWELNONOGEN
    Dim dss As DataSet
    Dim dsby As DataSet
    Dim objdss As DataSet
    Dim colParam As Collection
    Dim colparamname As Collection
    Dim ds As New DataSet
    Dim objseq As New DAComCon_SeqCreator
    Dim strlang As String
    Dim StrRet(2) As String
    Dim mode As String
    Dim objBr As New ClsBRValidation
    Dim strCrtdDtTime As String
    Private _ScrXmlCaption As String

    ''' <summary>
    ''' Calls CUS_sConstIndividual with no parameters and returns the whole result as XML, with no
    ''' status slot.
    ''' </summary>
    Public Function Fn_CUS_sConstIndividual(ByVal uniqueid As String) As String
        Try
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sConstIndividual")
            StrRetValue = ObjTTdll.FnDSToXML(DSobj)
            Return StrRetValue
        Catch exp As Exception
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Slot 0 is "0" when CUS_sSelCheckSum finds rows, with XML in slot 1; it is "-1" when there is
    ''' no table or the first table is empty.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim errstatus(2) As String
            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            ' Tables.Count is checked first so that Tables(0) is never read from an empty
            ' collection.
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    errstatus(0) = "0"
                    errstatus(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    errstatus(0) = "-1"
                End If
            Else
                errstatus(0) = "-1"
            End If
            Return errstatus
        Catch exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Parses strXML, takes the screen, mode, language, user and time entries from its entity
    ''' variables, and returns FnBrValidation's array unchanged; ds must contain at least one table.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, _
                                        ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try

            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg, "")
            strTblName = ds.Tables(0).TableName
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            strxmlstring = ObjTTdll.FnDSToXML(ds)
            ' AllowOverride must be "True", "False" or a numeric string, or CBool throws
            ' InvalidCastException.
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, CBool(AllowOverride), ScrXmlCaption, strCrtdDtTime, strCrtdBy, "", "")
            Return StrLclRet
        Catch exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Plain storage: no method here reads _ScrXmlSchema.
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
    ''' Element 0 is "-1" with XML in element 1 when the branch exists, else "0".
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        ' This local StrLclRet hides the class field, so the shared array is not changed here.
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
        Catch exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Creates the sequence named by strPurpose when it has no current value. Element 1 gets the
    ''' current value, advanced first when CusID differs from it.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Try
            With objseq
                ' An empty string from GetCurrentValue triggers creation of the sequence named by
                ' strPurpose.
                Dim strCurValue As String = .GetCurrentValue(struniqueid, strPurpose, "")

                If strCurValue = "" Then 'No Sequence Created yet, create it!
                    'Sequence Name itself is the Key for fetching 
                    'the Sequence Number hence no need to pass Key.
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000", "", "", "", "", "", 0, 0)
                End If

                ' The next value is read before the comparison on both paths and is written back
                ' only in the mismatch branch.
                Dim strNewSeq As String = .GetNextValue(struniqueid, strPurpose, "")
                StrLclRet(0) = "-1"
                ' Example: a current value of "57" with a CusID of "57" sets the next value back
                ' to "57" and returns "57". A CusID of "12" sets the next value to strNewSeq and
                ' returns the current value read again.
                If CusID = strCurValue Then 'compare Transaction No and Current sequence number
                    .SetNextValue(struniqueid, strCurValue, strPurpose, "", "")
                    StrLclRet(1) = strCurValue
                    Return StrLclRet
                Else
                    .SetNextValue(struniqueid, strNewSeq, strPurpose, "", "")
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose, "")
                    Return StrLclRet
                End If
            End With
        Catch exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch id and then the seller code to FAM_sSELMasterCreation and returns XML with
    ''' no status slot.
    ''' </summary>
    Public Function FuncCUS_sUpdmst(ByVal strUnqID As String, ByVal strBrId As String, ByVal strSellerCode As String) As String
        Try
            colParam = New Collection
            colParam.Add(strBrId)
            colParam.Add(strSellerCode)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(strUnqID, "FAM_sSELMasterCreation", colParam)
            ' Renaming gives the serialised result the fixed names DETAIL and FAM_tMasterCreation;
            ' with no tables, the DataSet is serialised under whatever name it came back with.
            If DSobj.Tables.Count <> 0 Then
                DSobj.DataSetName = "DETAIL"
                DSobj.Tables(0).TableName = "FAM_tMasterCreation"
            End If
            Return ObjTTdll.FnDSToXML(DSobj)
        Catch exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Adds a String column ItmName to the first table and sets it on row 0. The table needs at
    ''' least one row, and a column name that already exists makes Columns.Add throw.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch exp As Exception
            Throw
        End Try
    End Function
End Class
End Namespace
