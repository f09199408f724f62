' Serves customer-screen lookups. Most run one stored procedure through objTxn.FuncSPRtnDS, with
' positional arguments collected in the shared colParam, and serialize the returned DataSet with
' StrManip.FnDSToXML. Most return a string array whose element 0 is a status and element 1 the
' XML, but the codes differ: the SAM_ lookups use "-1" for rows found and "0" for none, while
' FuncCUS_sSelCheckSum uses "0" for found and "-1" for none. FuncGenCusIDChk works on a named
' sequence through DAComCon_SeqCreator instead of a procedure. Every function's Catch rethrows the
' exception unchanged.
Imports System.Data.SqlClient
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBSFRW
Imports System
Namespace DAL_CustInfo

Public Class clsDAL_DeputationDetl
    Dim objTDll As New FRW.TTDeveloper.StrManip
    Dim P_strType As String
    Dim P_cnStr As String

#Region "Variable Declaration"
    Dim ObjTHEMEPROCBS As New clsTHEMEPROCBS
    'Connection Object Declaration
    Private cnSQL As New SqlConnection
    Private cnOLE As New OleDb.OleDbConnection
    'Error Handler object declaration
    Private objErr As New FRW.TTErrorHandler.ErrorHandler
    'Data reader declaration
    Private drSqlRead As SqlDataReader
    Private droleRead As OleDb.OleDbDataReader
    'Data Access Transaction
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private DSobj As DataSet
    Private colResult() As Collection
    Private _ScrXmlSchema As String
    Dim ObjTTdll As New FRW.TTDeveloper.StrManip
    Private StrRetValue As String
#End Region

    Private colnEntVar() As Collection
    Private Result As Integer
    Private strerrmsg As String
    Dim objxml As New FRW.TTXMLMessage.clsXMLMessage
    Private StrLclRet(2) As String
    Private StrLclRtn(2) As String
    Dim intResult As Integer
    Dim dsup As New DataSet
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Private objTHEMEPROCBSGEN As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN

    Dim dss, dsby, objdss As DataSet
    Dim colParam As Collection
    Dim colparamname As Collection
    Private ds As New DataSet
    ''' <summary>
    ''' Sequence store used only by FuncGenCusIDChk; each call there reads it and writes back to the
    ''' sequence named by the caller's purpose.
    ''' </summary>
    Dim objseq As New FRW.TTSeqCreator.DAComCon_SeqCreator
    Private strlang As String
    Dim StrRet(2) As String
    Private mode As String
    Dim objBr As New BRValidation.ClsBRValidation


#Region "Function Fn_CUS_sConstIndividual"
    ''' <summary>
    ''' Calls CUS_sConstIndividual with no arguments and serializes whatever comes back, with no
    ''' check on the table or row count.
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
#End Region

    Private strCrtdDtTime As String
    Private _ScrXmlCaption As String

#Region " Function FnEmp Details:retuns dataset of emp details"
    ''' <summary>
    ''' Sends the customer id to SAM_sEmpTransfer. This function, FnFetchtrans and FnFetchView share
    ''' the same shape and differ only in the procedure called.
    ''' </summary>
    Public Function FnEmpDetl(ByVal uniqueid As String, ByVal strCusId As String) As String()
        Dim StrlclResult(2) As String
        Try
            colParam = New Collection
            colParam.Add(strCusId)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sEmpTransfer", colParam)
            ' Example: if the first table has two rows, the result is {"-1", xml, Nothing}. With
            ' no tables or an empty first table, it is {"0", Nothing, Nothing}, and the caller
            ' must not read element 1.
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrlclResult(0) = "-1"
                    StrlclResult(1) = objTDll.FnDSToXML(DSobj)
                Else : StrlclResult(0) = "0"
                End If
            Else : StrlclResult(0) = "0"
            End If
            Return StrlclResult
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
#Region " Function FnFetchtrans:retuns dataset of emp details"
    Public Function FnFetchtrans(ByVal uniqueid As String, ByVal strCusId As String) As String()
        Dim StrlclResult(2) As String
        Try
            colParam = New Collection
            colParam.Add(strCusId)
            DSobj = New DataSet
            ' Same status rules as FnEmpDetl: "-1" with XML when the first table has rows,
            ' otherwise "0" alone.
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFtchDeput", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrlclResult(0) = "-1"
                    StrlclResult(1) = objTDll.FnDSToXML(DSobj)
                Else : StrlclResult(0) = "0"
                End If
            Else : StrlclResult(0) = "0"
            End If
            Return StrlclResult
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region " Function FnFetchView:retuns dataset of emp details"
    Public Function FnFetchView(ByVal uniqueid As String, ByVal strCusId As String) As String()
        Dim StrlclResult(2) As String
        Try
            colParam = New Collection
            colParam.Add(strCusId)
            DSobj = New DataSet
            ' Same status rules as FnEmpDetl, using SAM_sFtchView.
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFtchView", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrlclResult(0) = "-1"
                    StrlclResult(1) = objTDll.FnDSToXML(DSobj)
                Else : StrlclResult(0) = "0"
                End If
            Else : StrlclResult(0) = "0"
            End If
            Return StrlclResult
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Arguments are sent in the order checksum, customer id.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim StrlclResult(2) As String
            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            ' Uses the opposite codes from the SAM_ lookups: "0" means rows were found and "-1"
            ' means none, so callers must check codes per function.
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrlclResult(0) = "0"
                    StrlclResult(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    StrlclResult(0) = "-1"
                End If
            Else
                StrlclResult(0) = "-1"
            End If
            Return StrlclResult
        Catch ex As Exception
            Throw
        End Try
    End Function

#Region "ScrXmlSchema"
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' The local StrLclRet hides the class field of the same name, so each call returns a fresh
    ''' array.
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Dim StrLclRet(2) As String

        Try
            DSobj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)
            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)
            ' Each branch returns directly: "-1" with XML when the first table has rows, and "0"
            ' with element 1 left Nothing when there are no tables or no rows.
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


#Region " Function FuncGenCusIDChk:retuns Customer ID for a branch"
    ''' <summary>
    ''' Always returns "-1" in element 0 and a sequence value in element 1. The sequence named by
    ''' strPurpose is advanced unless the caller passes back the current value.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Try
            Dim strCurValue, strNextValue As String
            With objseq
                strCurValue = .GetCurrentValue(struniqueid, strPurpose)
                ' An empty current value sets the sequence up first. strCurValue is not read again
                ' afterwards, so the comparison below still uses the empty string.
                If strCurValue = "" Then .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000")
                strNextValue = .GetNextValue(struniqueid, strPurpose)
                StrLclRet(0) = "-1"
                ' Example: if the current value is "5" and CusID is "5", "5" is stored again
                ' through SetNextValue and returned. For any other CusID, the value from
                ' GetNextValue is stored, then read back and returned.
                If CusID = strCurValue Then
                    .SetNextValue(struniqueid, strCurValue, strPurpose)
                    StrLclRet(1) = strCurValue
                    Return StrLclRet
                Else
                    .SetNextValue(struniqueid, strNextValue, strPurpose)
                    ' The result is read back from the store, not taken from strNextValue, so the
                    ' caller gets what the sequence now holds.
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose)
                    Return StrLclRet
                End If
            End With
        Catch ex As Exception

            Throw
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Adds a string column named ItmName to the first table and sets it on the first row. The set
    ''' must have at least one table with one row, and must not already have that column, or
    ''' DataColumnCollection.Add throws. ItmVal must not be Nothing, since ToString is called on it.
    ''' The function returns Nothing.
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
