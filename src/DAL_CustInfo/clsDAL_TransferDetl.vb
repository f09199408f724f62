' Runs the stored-procedure reads behind an employee transfer screen, plus a customer checksum
' lookup, a branch-name lookup and a customer-id sequence check. Each procedure-based function
' that returns an array builds colParam from its arguments and replaces DSobj with the result of
' objTxn.FuncSPRtnDS. It then reports in element 0 whether the first table had rows, and puts the
' DataSet's XML in element 1 when it did. FuncGenCusIDChk works through the objseq sequence helper
' instead, and FnAssignToDS adds one string column to a DataSet. Exceptions are rethrown unchanged
' with a bare Throw.
#Region "Options declaration"
Option Explicit On
Imports Microsoft.VisualBasic
#End Region

#Region "NameSpace Imports"
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports TTDal_Req = WELNONOFRW.FRW.WELNONODriver
Imports ttGen = WELNONOFRW.FRW.TTGeneral
Imports TTLog = WELNONOFRW.FRW.TTLogging
Imports TTTransErr = WELNONOFRW.FRW.TTTrnsErr
Imports WELNONOFRW.FRW
Imports WELNONO_GNL = WELNONO.WELNONOGEN
Imports TTQryExe = WELNONOFRW.FRW.TTQryExec.queryexecution
#End Region
'************************************************************************************
'Name             : clsDAL_TransferDetl
'Created          : 18 Mar 2011
'History          :
'************************************************************************************
Namespace DAL_CustInfo
#Region "Entities"
#End Region
#Region "Class Definitions "
'*******************************************************************************************
Public Class clsDAL_TransferDetl

    'Data members related to XML and DB
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private P_strType As String
    Dim P_cnStr As String
    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Dim cnSQL As New System.Data.SqlClient.SqlConnection
    Dim cnOLE As New System.Data.OleDb.OleDbConnection
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim drSqlRead As System.Data.SqlClient.SqlDataReader
    Dim droleRead As System.Data.OleDb.OleDbDataReader
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
#Region "Member variables"
    Dim DSobj As DataSet
    Dim colResult() As Collection
    Dim _ScrXmlSchema As String
    ''' <summary>
    ''' ObjTTdll and objTDll are both StrManip instances, used interchangeably here for FnDSToXML.
    ''' </summary>
    Dim ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim StrRetValue As String
    Dim colnEntVar() As Collection
    Dim Result As Integer
    Dim strerrmsg As String
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Every function that uses the name StrLclRet declares its own local, so this field is never
    ''' written here.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim StrLclRtn(2) As String
    Dim intResult As Integer
    Dim dsup As New DataSet
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim objWELNONOGEN As New WELNONO_GNL.clsWELNONOGEN
    Dim dss, dsby As DataSet
    Dim objdss As DataSet
    Dim colParam As Collection
    Dim colparamname As Collection
    Dim ds As New DataSet
    ''' <summary>
    ''' Used only by FuncGenCusIDChk.
    ''' </summary>
    Dim objseq As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
    Dim strlang As String
    Dim StrRet(2) As String
    Dim mode As String
    Dim objBr As New WELNONO.BRValidation.ClsBRValidation
    Dim strCrtdDtTime As String
    Dim _ScrXmlCaption As String

#End Region
    ''' <summary>
    ''' Returns the whole CUS_sConstIndividual result as XML, with no parameters, no empty-result
    ''' check and no status flag.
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
    ''' Looks up a customer's employee transfer data via SAM_sEmpTransfer. Element 0 is "-1" with
    ''' the XML in element 1 when the first table has rows; otherwise it is "0" and element 1 stays
    ''' Nothing. Element 2 is never set.
    ''' </summary>
    Public Function FnEmpDetl(ByVal uniqueid As String, ByVal strCusId As String) As String()
        Dim StrLclRet(2) As String
        Try
            colParam = New Collection
            colParam.Add(strCusId)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sEmpTransfer", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrLclRet(0) = "-1"
                    StrLclRet(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrLclRet(0) = "0"
                End If
            Else
                StrLclRet(0) = "0"
            End If
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Uses the same status layout as FnEmpDetl, running SAM_sFtchTransfer with the customer id as
    ''' its only parameter.
    ''' </summary>
    Public Function FnFetchtrans(ByVal uniqueid As String, ByVal strCusId As String) As String()
        Dim StrLclRet(2) As String
        Try
            colParam = New Collection
            colParam.Add(strCusId)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFtchTransfer", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrLclRet(0) = "-1"
                    StrLclRet(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrLclRet(0) = "0"
                End If
            Else
                StrLclRet(0) = "0"
            End If
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Uses the same status layout as FnEmpDetl, running SAM_sFtchView with the customer id as its
    ''' only parameter.
    ''' </summary>
    Public Function FnFetchView(ByVal uniqueid As String, ByVal strCusId As String) As String()
        Dim StrLclRet(2) As String
        Try
            colParam = New Collection
            colParam.Add(strCusId)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFtchView", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrLclRet(0) = "-1"
                    StrLclRet(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrLclRet(0) = "0"
                End If
            Else
                StrLclRet(0) = "0"
            End If
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The status is inverted compared with FnEmpDetl. A matching row gives "0" plus the XML, while
    ''' no table or no row gives "-1", for example {"-1", Nothing, Nothing} for an unmatched
    ''' checksum.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim StrLclRet(2) As String
            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrLclRet(0) = "0"
                    StrLclRet(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    StrLclRet(0) = "-1"
                End If
            Else
                StrLclRet(0) = "-1"
            End If
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Follows the "-1"/"0" convention of FnEmpDetl, but returns from inside each branch.
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Dim StrLclRet(2) As String
        'Function to execute query with the input value and return a dataset of values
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
    ''' Element 0 is "-1" on every return path. Element 1 is the current sequence value when CusID
    ''' matches it, and otherwise the value read after the sequence is set to the fetched next
    ''' value.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Dim strNextSeq As String
        Dim strCurSeq As String
        Try
            With objseq
                strCurSeq = .GetCurrentValue(struniqueid, strPurpose, "")
                ' Initialisation uses the fixed arguments shown. strCurSeq keeps the value read
                ' before it, and that value is what CusID is compared with below.
                If strCurSeq = "" Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000")
                End If

                ' Fetched on both paths, although only the mismatch branch uses it.
                strNextSeq = .GetNextValue(struniqueid, strPurpose, "")
                StrLclRet(0) = "-1"
                If CusID = strCurSeq Then
                    .SetNextValue(struniqueid, strCurSeq, strPurpose, "", "")
                    StrLclRet(1) = strCurSeq
                    Return StrLclRet
                Else
                    .SetNextValue(struniqueid, strNextSeq, strPurpose, "", "")
                    ' On a mismatch, the current value after the update is returned in element 1.
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose, "")
                    Return StrLclRet
                End If
            End With
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Needs a first table with at least one row and no column already named ItmName; otherwise the
    ''' Add or the row access throws, and a Nothing ItmVal fails on ToString.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
#End Region

End Namespace
