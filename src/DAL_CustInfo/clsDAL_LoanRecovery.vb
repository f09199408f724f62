' Wraps customer, process-check and branch lookups around stored procedures. Each lookup passes a
' unique id and its parameters to DAComCon.FuncSPRtnDS and turns the returned DataSet into XML
' with StrManip.FnDSToXML. Most lookups return a string array whose element 0 is a status flag and
' element 1 the XML, but what the flag values mean differs between methods. FnCheckChildApprvl
' instead parses an incoming XML message and passes its values to FnBrValidation. FuncGenCusIDChk
' drives a sequence generator. Working data such as colParam, DSobj and the parsed message fields
' are instance fields that each method reassigns before use.
Imports System
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.OleDb
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTSeqCreator
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBS.SYSParameters.ErrorDescription
Imports THEMEPROCBS.BRValidation


Namespace DAL_CustInfo
Public Class clsDAL_LoanRecovery

    Dim objTDll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip

    Private P_strType As String
    Private P_cnStr As String
    Dim ObjTHEMEPROCBS As New WELNONO.DAL_THEMEPROCBS.clsTHEMEPROCBS
    Private cnSQL As New SqlConnection
    Private cnOLE As New OleDbConnection
    Private objErr As New ErrorHandler

    Private drSqlRead As SqlDataReader
    Private droleRead As OleDbDataReader
    Private objTxn As New DAComCon
    Dim DSobj As DataSet
    Private colResult() As Collection  ' Declare array of collection to carry the result dataset
    Private _ScrXmlSchema As String
    Dim ObjTTdll As New StrManip
    Dim StrRetValue As String
    Dim colnEntVar() As Collection
    Dim Result As Integer
    Dim strerrmsg As String
    Dim objxml As New clsXMLMessage
    ''' <summary>
    ''' Holds the last result of FnCheckChildApprvl. Methods that declare a local StrLclRet leave
    ''' this field unchanged.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim StrLclRtn(2) As String
    Dim intResult As Int32
    Dim dsup As New DataSet
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Dim dss As DataSet
    Dim dsby As DataSet
    Dim objdss As DataSet
    Dim colParam As Collection ' Design time Variable
    Dim colparamname As Collection
    Dim ds As New DataSet
    Dim objseq As New DAComCon_SeqCreator
    Dim strlang As String
    Dim StrRet(2) As String
    Dim mode As String
    Dim objBr As New BRValidation.ClsBRValidation
    Dim strCrtdDtTime As String
    Dim _ScrXmlCaption As String

    ''' <summary>
    ''' Runs CUS_sConstIndividual with no parameters and returns the whole result as XML. An empty
    ''' result is converted as it is, with no status flag.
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
    ''' Month and Year go to SAM_sChkPayProcess in that order. The array has indices 0 to 2. When
    ''' the first table has rows, element 0 is "-1" and element 1 holds the XML. Otherwise element 0
    ''' is "0" and element 1 stays Nothing. Element 2 is never set.
    ''' </summary>
    Public Function FnCheckPayPRoc(ByVal uniqueid As String, ByVal Month As String, ByVal Year As String) As String()
        Dim strLoc(2) As String
        Try
            colParam = New Collection
            colParam.Add(Month)
            colParam.Add(Year)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sChkPayProcess", colParam)
            ' A result with no tables and a first table with no rows both give "0". Only the first
            ' table is checked for rows, yet the whole DataSet is passed to FnDSToXML.
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strLoc(0) = "-1"
                    strLoc(1) = objTDll.FnDSToXML(DSobj)
                Else
                    strLoc(0) = "0"
                End If
            Else
                strLoc(0) = "0"
            End If
            Return strLoc
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Uses the same flag scheme as FnCheckPayPRoc, but the year arrives as an Integer, so colParam
    ''' holds a String and a boxed Integer.
    ''' </summary>
    Public Function FnCheckRecvProc(ByVal uniqueid As String, ByVal Month As String, ByVal Yr As Integer) As String()
        Dim strLoc(2) As String
        Try
            colParam = New Collection
            colParam.Add(Month)
            colParam.Add(Yr)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sChkRecvProc", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strLoc(0) = "-1"
                    strLoc(1) = objTDll.FnDSToXML(DSobj)
                Else
                    strLoc(0) = "0"
                End If
            Else
                strLoc(0) = "0"
            End If
            Return strLoc
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' The flags are the reverse of the check methods above: "0" means rows were found and element
    ''' 1 holds the XML, while "-1" means none. StrCheckSum and cusid are passed in that order.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim strloc(2) As String
            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strloc(0) = "0"
                    strloc(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    strloc(0) = "-1"
                End If
            Else
                strloc(0) = "-1"
            End If

            Return strloc
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try
            ' The lines after this call read colnEntVar and ds, so it must fill both from strXML.
            ' ds.Tables(0) throws IndexOutOfRangeException if the message yields no table.
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg, "")
            strTblName = ds.Tables(0).TableName  '  as passed from seqcreine not used currently
            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            ' The parsed DataSet is converted back to XML for FnBrValidation instead of strXML
            ' being passed through.
            strxmlstring = ObjTTdll.FnDSToXML(ds)

            ' CBool accepts "True", "False" or numeric text. An empty or other string throws
            ' InvalidCastException. The returned array replaces StrLclRet.
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, CBool(AllowOverride), ScrXmlCaption, strCrtdDtTime, strCrtdBy, "", "")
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
    ''' Element 0 is "-1" with the XML in element 1 when SAM_sCOMBranchName returns rows for
    ''' strBrID, otherwise "0". The local StrLclRet hides the field of the same name.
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

    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        ' Declaration of variables
        Dim strDBSeq, strNewSeq As String
        Try
            With objseq
                ' An empty current value is treated as a missing sequence for strPurpose, which is
                ' created before the next value is taken.
                strDBSeq = .GetCurrentValue(struniqueid, strPurpose, "")
                If strDBSeq = "" Then    ' To check for database dependency is satisfied
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000", "", "", "", "", "", 0, 0)
                End If
                strNewSeq = .GetNextValue(struniqueid, strPurpose, "")
                ' Element 0 is "-1" on every path that returns. Failures reach the caller only as
                ' rethrown exceptions.
                StrLclRet(0) = "-1"
                ' This is a plain string comparison, so "0005" and "5" do not match. On a match
                ' the sequence is set back to its current value, which element 1 returns.
                If CusID = strDBSeq Then
                    ' For example, with a current value of "7" and CusID "7", the sequence is set
                    ' to "7" and the result is {"-1", "7", Nothing}.
                    .SetNextValue(struniqueid, strDBSeq, strPurpose, "", "")
                    StrLclRet(1) = strDBSeq
                    Return StrLclRet
                Else
                    ' The value from GetNextValue is stored, and element 1 then reads it back from
                    ' the sequence rather than returning strNewSeq directly.
                    .SetNextValue(struniqueid, strNewSeq, strPurpose, "", "")
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose, "")
                    Return StrLclRet
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Adds a String column named ItmName to the first table and writes ItmVal into its first row.
    ''' DataColumnCollection.Add throws DuplicateNameException if the column already exists, and
    ''' Rows.Item(0) throws when the table has no rows. Both exceptions are rethrown.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            ' Adding new column for pkid
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            'Assigning New Pkid Value for the current batch ID
            DSet.Tables(0).Rows.Item(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
End Namespace
