' Reads customer details and branch names, and checks checksums and sequence-generated ids,
' through stored procedures. It also hands XML messages to a business-rule validator. Each read
' sends its parameters in a Collection to objTxn.FuncSPRtnDS and serializes the returned DataSet
' with ObjTTdll.FnDSToXML. Results come back either as a bare XML string or as a string array with
' a status code in element 0 and the XML in element 1. Shared instance fields such as colParam and
' DSobj are replaced on every call.
Imports System.Data.SqlClient
Imports WELNONOFRW
Imports WELNONOFRW.FRW
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTSeqCreator
Imports WELNONOFRW.FRW.Messaging
Namespace DAL_CustInfo
Public Class clsDAL_EmpExit
    Private P_strType, P_cnStr As String
    Dim ObjWELNONO As New clsWELNONO
    Dim cnSQL As New SqlConnection
    Dim cnOLE As New OleDb.OleDbConnection
    Dim objErr As New FRW.TTErrorHandler.ErrorHandler
    Dim drSqlRead As SqlDataReader
    Dim droleRead As OleDb.OleDbDataReader
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim DSobj As DataSet
    Dim colResult() As Collection
    Dim _ScrXmlSchema As String
    Dim ObjTTdll As New FRW.TTDeveloper.StrManip
    Dim StrRetValue As String
    Dim colnEntVar() As Collection
    Dim Result As Integer
    Dim strerrmsg As String
    Dim objxml As New FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Each array has three elements, indexes 0 to 2. Fn_sSelBrName and FuncGenCusIDChk hide
    ''' StrLclRet with locals of the same name.
    ''' </summary>
    Dim StrLclRet(2) As String, StrLclRtn(2) As String
    Dim intResult As Integer
    Dim dsup As New DataSet
    Dim strscreen, strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim dss, dsby As DataSet
    Dim objdss As DataSet
    Dim colParam, colparamname As Collection
    Dim ds As New DataSet
    Dim objseq As New TTSeqCreator.DAComCon_SeqCreator
    Dim strlang As String
    Dim StrRet(2) As String
    Dim mode As String
    Dim objBr As New WELNONO.BRValidation.ClsBRValidation
    Dim strCrtdDtTime As String
    Dim _ScrXmlCaption As String

    ''' <summary>
    ''' Runs CUS_sConstIndividual without parameters and returns its XML with no empty-result check.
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
    ''' Returns the XML directly rather than a status array. When any table comes back there must be
    ''' at least six, because all six are renamed. Example: a five-table result throws at Tables(5).
    ''' </summary>
    Public Function FuncCUS_sSelCusDetl(ByVal uniqueid As String, ByVal strBrId As String, ByVal strCusId As String) As String
        Try
            colParam = New Collection
            colParam.Add(strBrId)
            ' Branch id goes in first and customer id second, in collection order.
            colParam.Add(strCusId)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCusDetl", colParam)


            ' With zero tables nothing is renamed, and the DataSet is serialized as it came back.
            If DSobj.Tables.Count <> 0 Then
                ' The renames give each result set a fixed name in the DataSet that is serialized,
                ' so none is left to be identified by position.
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
    ''' The codes are opposite to Fn_sSelBrName: "0" plus XML when a row matches the checksum and
    ''' cusid, and "-1" when nothing matches.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim StrRet(2) As String
            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)

            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRet(0) = "0"
                    StrRet(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    StrRet(0) = "-1"
                End If
            Else
                StrRet(0) = "-1"
            End If
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Reads the menu id, operation tag, language, user id and timestamp entries from colnEntVar
    ''' after FuncGetXMLString has processed strXML, then validates the re-serialized ds with them.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg)
            ' Parsing must leave at least one table in ds, or this indexing throws.
            strTblName = ds.Tables(0).TableName
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            strxmlstring = ObjTTdll.FnDSToXML(ds)
            ' The validator's array is stored in the StrLclRet field as well as returned.
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, AllowOverride, ScrXmlCaption, strCrtdDtTime, strCrtdBy)
            Return StrLclRet
        Catch ex As Exception
            Throw ex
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
    ''' Returns "-1" with the XML in element 1 when the branch is found, otherwise "0".
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Dim StrLclRet(2) As String
        Try
            DSobj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)
            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)
            ' Element 1 is set only when a row is found.
            If DSobj.Tables.Count = 0 Then
                StrLclRet(0) = "0"
                Return StrLclRet
            Else
                If DSobj.Tables(0).Rows.Count = 0 Then
                    StrLclRet(0) = "0"
                    Return StrLclRet
                Else
                    StrLclRet(0) = "-1"
                    StrLclRet(1) = ObjTTdll.FnDSToXML(DSobj)
                    Return StrLclRet
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Reserves an id from the strPurpose sequence. Element 0 is always "-1", and element 1 holds
    ''' either CusID's matching current value or the value read back after advancing.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Try
            Dim oldID As String
            Dim NewID As String
            With objseq
                oldID = .GetCurrentValue(struniqueid, strPurpose, "")
                ' An empty current value triggers initialization with the fixed arguments before
                ' the next value is fetched.
                If oldID = "" Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000", "", "", "", "", "", 0, 0)
                End If
                ' The sequence is advanced before CusID is compared, so each branch sets the next
                ' value explicitly.
                NewID = .GetNextValue(struniqueid, strPurpose, "")
                StrLclRet(0) = "-1"
                ' A matching id sets the next value back to that id, which element 1 returns.
                If CusID = oldID Then
                    .SetNextValue(struniqueid, oldID, strPurpose, "", "")
                    ' Example: a current value of "5" with CusID "5" returns "5", and "5" is
                    ' stored as the next value.
                    StrLclRet(1) = oldID
                    Return StrLclRet
                Else
                    .SetNextValue(struniqueid, NewID, strPurpose, "", "")
                    ' Re-reads the current value after the set, rather than returning NewID
                    ' directly.
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose, "")
                    Return StrLclRet
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Adds string column ItmName to the first table and sets it in the first row. This throws if
    ''' the table has no row or the column name already exists.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0)(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
End Namespace
