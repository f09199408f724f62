' Runs named stored procedures and returns the outcome as a three-slot string array. Usually slot
' 0 is "-1", with the result DataSet as XML in slot 1, when the first table has rows, and "0"
' otherwise. Most lookups go through the shared objTxn DAComCon with a Collection of values in a
' fixed order. FnChkAcctID and FnPayBillPost instead create their own DAComCon, call
' FuncCreateConnection and run the procedure on it, and FnPayBillPost judges success from a Msg
' column value rather than from row presence. The XML validation, sequence, checksum and schema
' members have the same code as in clsDAL_SuplBillupdation.
Imports System
Imports System.Security.Cryptography
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.OleDb

Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTSeqCreator
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports TTDataAccess.FRW.TTDataAccess

Namespace DAL_CustInfo
''' <summary>
''' Working values such as DSobj, colParam and colparamname live in instance fields, so each call
''' replaces whatever the previous call left in them.
''' </summary>
Public Class clsDAL_Supplementary

    Dim objTDll As New StrManip
    Dim P_strType As String
    Dim P_cnStr As String
    Dim ObjTHEMEPROCBS As New WELNONO.DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim cnSQL As New SqlConnection
    Dim cnOLE As New OleDbConnection
    Dim objErr As New ErrorHandler
    Dim drSqlRead As SqlDataReader '''' Represents a forward only SqlDataReader
    Dim droleRead As OleDbDataReader '''' Represents a forward only OLEDbDatareader
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon

    Dim DSobj As DataSet
    Dim colResult() As Collection
    '--Table Schema
    Private _ScrXmlSchema As String
    Dim ObjTTdll As New StrManip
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
    Dim objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN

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
    Dim objBr As New WELNONO.BRValidation.ClsBRValidation
    Dim strCrtdDtTime As String
    Private _ScrXmlCaption As String

#Region " Function Fn_CUS_sConstIndividual "

    ''' <summary>
    ''' This function will fetch all the CustIDs for Individual.
    ''' </summary>
    ''' <param name="uniqueid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Fn_CUS_sConstIndividual(ByVal uniqueid As String) As String
        ' Converts the complete DataSet returned by the call without parameters, with no row or
        ' table check, and lets any exception propagate unchanged.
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

#Region " Function FnCheckSupl "
    ''' <summary>
    ''' Seven values are added in the order EmpNo, OldEmpNo, BranchID, Month, Yr, SupplType,
    ''' Narration, and FuncSPRtnDS receives only colParam, so the call gets them in that order. Slot
    ''' 0 is "-1" with XML in slot 1 when the first table has rows, and "0" when there are no tables
    ''' or no rows.
    ''' </summary>
    Public Function FnCheckSupl(ByVal EmpNo As String, ByVal OldEmpNo As String, ByVal BranchID As String, ByVal Month As String, ByVal Yr As Integer, _
                                 ByVal SupplType As String, ByVal Narration As String, ByVal uniqueid As String) As String()
        Dim StrRet(2) As String
        Try
            colParam = New Collection
            colparamname = New Collection
            colparamname.Add("@p_Empno")
            colparamname.Add("@p_OldEmpno")
            colparamname.Add("@p_BranchID")
            colparamname.Add("@p_Month")
            colparamname.Add("@p_Year")
            colparamname.Add("@p_SupplType")
            colparamname.Add("@Narration")
            colParam.Add(EmpNo)
            colParam.Add(OldEmpNo)
            colParam.Add(BranchID)
            colParam.Add(Month)
            ' Yr goes in as an Integer while the other values are strings, so the Collection holds
            ' mixed types.
            colParam.Add(Yr)
            colParam.Add(SupplType)
            colParam.Add(Narration)

            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sChkSuplProcess", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRet(0) = "-1"
                    StrRet(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrRet(0) = "0"
                End If
            Else
                StrRet(0) = "0"
            End If
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region " Function FnChkAcctID "

    ''' <summary>
    ''' Function to validate the pay accounts of a branch for the month and year
    ''' </summary>
    ''' <param name="uniqueid"></param>
    ''' <param name="Month"></param>
    ''' <param name="Year"></param>
    ''' <param name="StrBrID"></param>
    ''' <param name="StrDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FnChkAcctID(ByVal uniqueid As String, ByVal Month As String, ByVal Year As String, ByVal StrBrID As String, ByVal StrDate As String) As String()
        Dim StrRet(2) As String
        ' A separate DAComCon is created for this call, so the connection set up below is made on
        ' this local object and not on objTxn.
        Dim objLclTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Try

            Dim strAppPath As String
            Dim strConnUniqueId As String
            Dim boolret As Boolean

            ' FuncCreateConnection gets the two locals as declared. The procedure call that
            ' follows still uses the caller's uniqueid.
            boolret = objLclTxn.FuncCreateConnection(strConnUniqueId, strAppPath)
            colParam = New Collection
            colparamname = New Collection

            colparamname.Add("@p_Month")
            colparamname.Add("@p_Year")
            colparamname.Add("@P_BrID")
            colparamname.Add("@p_BusnDt")
            colParam.Add(Month)
            colParam.Add(Year)
            colParam.Add(StrBrID)
            colParam.Add(StrDate)

            DSobj = New DataSet
            ' Slot 0 is "-1", with the whole DataSet as XML, when the first table has any row, and
            ' "0" otherwise. Slot 2 is never set.
            DSobj = objLclTxn.FuncSPRtnDS(uniqueid, "PAY_sPayAcctValidations", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRet(0) = "-1"
                    StrRet(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrRet(0) = "0"
                End If
            Else
                StrRet(0) = "0"
            End If
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region


#Region " Function FnPayBillPost "

    ''' <summary>
    ''' Posts the pay bill for a branch and period as user StrUsrId.
    ''' </summary>
    Public Function FnPayBillPost(ByVal uniqueid As String, ByVal StrbrID As String, ByVal StrMnth As String, _
                                  ByVal StrYr As String, ByVal StrDate As String, ByVal StrUsrId As String) As String()

        ' Like FnChkAcctID, this runs on its own DAComCon and passes month, year, branch, date and
        ' user id in that order. Unlike the lookups, slot 0 is "-1" only when the first row's Msg
        ' value equals "-1", and slot 1 is never filled.
        Dim StrLclRet(2) As String
        Dim objLclTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Try

            Dim strAppPath As String
            Dim strConnUniqueId As String
            Dim boolret As Boolean

            boolret = objLclTxn.FuncCreateConnection(strConnUniqueId, strAppPath)
            colParam = New Collection
            colparamname = New Collection

            colparamname.Add("@p_Month")
            colparamname.Add("@p_Year")
            colparamname.Add("@P_BrID")
            colparamname.Add("@P_BUSNSDT")
            colparamname.Add("@P_CRTDBY")
            colParam.Add(StrMnth)
            colParam.Add(StrYr)
            colParam.Add(StrbrID)
            colParam.Add(StrDate)
            colParam.Add(StrUsrId)

            DSobj = New DataSet
            DSobj = objLclTxn.FuncSPRtnDS(uniqueid, "PAY_sPayBillPosting_LON", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then

                    ' The first table must contain a Msg column, or the Item lookup throws. The
                    ' Object value is compared with the string "-1" through late binding. Only row
                    ' 0 is examined, so later rows do not affect the result.
                    If DSobj.Tables(0).Rows(0).Item("Msg") = "-1" Then

                        StrLclRet(0) = "-1"
                        Return StrLclRet
                    Else
                        StrLclRet(0) = "0"

                    End If

                Else
                    StrLclRet(0) = "0"
                End If
            Else
                StrLclRet(0) = "0"
            End If


            ' Every case other than success reaches this line, with slot 0 set to "0" by one of
            ' the three branches above.
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region " Function FnFetchPayProc "
    ''' <summary>
    ''' The values go in as Empno, Yr, Month, so the year comes before the month here, as in
    ''' FnCheckPayProc. The status scheme is the same as in FnCheckSupl.
    ''' </summary>
    Public Function FnFetchPayProc(ByVal uniqueid As String, ByVal Empno As String, ByVal Yr As String, ByVal Month As String) As String()
        Dim StrRet(2) As String
        Try
            colParam = New Collection
            colParam.Add(Empno)
            colParam.Add(Yr)
            colParam.Add(Month)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sGetPay", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRet(0) = "-1"
                    StrRet(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrRet(0) = "0"
                End If
            Else
                StrRet(0) = "0"
            End If
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region " Function FnCheckPayProc "
    ''' <summary>
    ''' Only Month and Yr are sent, Month first, with Yr as an Integer. A "-1" here means the
    ''' procedure returned at least one row for that month and year.
    ''' </summary>
    Public Function FnCheckPayProc(ByVal uniqueid As String, ByVal Month As String, ByVal Yr As Integer) As String()
        Dim StrRet(2) As String
        Try
            colParam = New Collection
            colParam.Add(Month)
            colParam.Add(Yr)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sChkProccess", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRet(0) = "-1"
                    StrRet(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrRet(0) = "0"
                End If
            Else
                StrRet(0) = "0"
            End If
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region " Function FuncCUS_sSelCheckSum "

    ''' <summary>
    ''' This function is used to identify if any duplication of SB account exists.
    ''' </summary>
    ''' <param name="uniqueid"></param>
    ''' <param name="StrCheckSum"></param>
    ''' <param name="cusid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        ' The codes are reversed: matching rows give "0" plus XML, and no match gives "-1", so
        ' "-1" here means the opposite of what it means in the other lookups.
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

#End Region

#Region " Function FnCheckChildApprvl "

    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, _
                                     ByVal AllowOverride As String, _
                                     Optional ByVal ScrXmlCaption As String = "") As String()
        Try

            ' strXML must parse into at least one table, because ds.Tables(0) is read next. The
            ' entity values are looked up in colnEntVar by the keys evMnuId, evOprtnTag,
            ' evUsrBrwLang, evUsrId and evDateTime.
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg, "")
            strTblName = ds.Tables(0).TableName
            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evDateTime")

            strxmlstring = ObjTTdll.FnDSToXML(ds)

            ' The arguments go in this order: screen, data XML, operation tag, uniqueid, language,
            ' override flag, caption, timestamp, user, then two empty strings. CBool throws
            ' InvalidCastException when AllowOverride is neither "True"/"False" nor a number. The
            ' returned array is also left in the StrLclRet field.
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, CBool(AllowOverride), ScrXmlCaption, strCrtdDtTime, strCrtdBy, "", "")

            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Form Header Part"


#Region "ScrXmlSchema as String"

    ''' <summary>
    ''' Set or Get XMLSchema String 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
#End Region

#End Region

#Region " Function Fn_sSelBrName "

    ''' <summary>
    ''' This fuction is used to fetch the particular branchname for validation.
    ''' </summary>
    ''' <param name="struniqueid"></param>
    ''' <param name="strBrID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        ' A local StrLclRet hides the field, so nothing here changes the array that
        ' FnCheckChildApprvl left in the field.
        Dim StrLclRet(2) As String
        Try
            DSobj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)
            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)
            ' The counts serve as Boolean conditions, so zero tables or zero rows give "0", and
            ' any positive count takes the "-1" branch with XML.
            If DSobj.Tables.Count Then
                If DSobj.Tables(0).Rows.Count Then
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

#Region " Sequence Generation Function "

    ''' <summary>
    ''' Compares a caller-held ID with the sequence counter for strPurpose.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        ' Slot 0 is always "-1". The sequence for strPurpose is read for its current and next
        ' values, and CusID picks which one is written back. A match writes the current value, and
        ' anything else writes the next value and returns the counter as read after that write.
        Dim StrLclRet(2) As String
        Dim StrCurrValue As String
        Dim StrNextValue As String
        Try
            With objseq
                StrCurrValue = .GetCurrentValue(struniqueid, strPurpose, "")
                If StrCurrValue = "" Then
                    ' This runs only when GetCurrentValue returns an empty string. It sets up the
                    ' sequence for strPurpose with the fixed arguments shown before GetNextValue
                    ' is asked for a value.
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000", "", "", "", "", "", 0, 0)
                End If
                StrNextValue = .GetNextValue(struniqueid, strPurpose, "")
                StrLclRet(0) = "-1"
                ' For example, with current "2001" and CusID "2001", SetNextValue receives "2001"
                ' and slot 1 is "2001". With CusID "1999", SetNextValue receives the GetNextValue
                ' result and slot 1 is whatever GetCurrentValue returns afterwards.
                If CusID = StrCurrValue Then
                    .SetNextValue(struniqueid, StrCurrValue, strPurpose, "", "")
                    StrLclRet(1) = StrCurrValue
                    Return StrLclRet
                Else
                    .SetNextValue(struniqueid, StrNextValue, strPurpose, "", "")
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose, "")
                    Return StrLclRet
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region " FnAssignToDS "

    ''' <summary>
    ''' Adds one string column to the first table of DSet and stores ItmVal in its first row. This
    ''' needs a first table with a row and a column name not already present, since Columns.Add
    ''' rejects duplicates, and an ItmVal of Nothing fails at ToString.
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
