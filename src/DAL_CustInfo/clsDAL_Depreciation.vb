' Runs date-fetch, master, checksum and branch-name stored procedures through the DAComCon object
' and converts each result DataSet to XML with the StrManip helper. Each method returns either
' that XML string or a three-slot String array with a status code in slot 0. Apart from
' FnFetchBasic and FuncCUS_sUpdmst, the methods mirror those of clsDAL_DAdetails. Status codes
' differ by method, so each caller must read slot 0 by the rule of the method it calls. The
' parameter Collection and the result DataSet are instance fields replaced on each call, so one
' instance must not run calls concurrently.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTStrManip
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTSeqCreator
Imports System.Web
Imports System
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBS.BRValidation

Namespace DAL_CustInfo
'DAL for FAS module Code start

Public Class clsDAL_Depreciation

    Dim P_strType As String
    Dim P_cnStr As String

    'Object Initialization 
    Dim objXMLMsg As New clsXMLMessage
    Dim objTheDll As New StrManip
    Dim ObjTHEMEPROCBS As New DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim cnSQL As SqlConnection = New SqlConnection
    Dim cnOLE As OleDbConnection = New OleDbConnection
    Dim objErr As New ErrorHandler   'object for Error handler Framework
    Dim drSqlRead As SqlDataReader    'if we are using sql database
    Dim droleRead As OleDbDataReader   ' if we are using oracle type database
    ''' <summary>
    ''' Every stored procedure in this class runs through this object, with the caller's unique id
    ''' as the first argument.
    ''' </summary>
    Dim objTxn As New DAComCon
    Dim DSobj As DataSet
    Dim colResult As Collection()
    Dim _ScrXmlSchema As String
    Dim ObjTTdll As New StrManip
    Dim StrRetValue As String
    Dim colnEntVar As Collection()
    Dim Result As Integer
    Dim strerrmsg As String
    Dim objxml As New clsXMLMessage
    ''' <summary>
    ''' These fields are shared by every call on one instance. An upper bound of 2 gives three slots,
    ''' indexes 0 to 2.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim StrLclRtn(2) As String
    Dim intResult As Integer
    Dim dsup As New DataSet
    Dim strXmlText As String
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim objTHEMEPROCBSGEN As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Dim dss As DataSet
    Dim dsby As DataSet
    Dim objdss As DataSet
    Dim colParam As Collection
    Dim colparamname As Collection
    Dim ds As New DataSet
    ''' <summary>
    ''' Only FuncGenCusIDChk uses this sequence creator.
    ''' </summary>
    Dim objseq As New THEMEPROCBSFRW.FRW.TTSeqCreator.DAComCon_SeqCreator


    Dim strlang As String
    Dim StrRet(2) As String
    Dim mode As String
    Dim objBr As New WELNONO.BRValidation.ClsBRValidation
    Dim strCrtdDtTime As String
    Dim _ScrXmlCaption As String

    ''' <summary>
    ''' Sends no parameter collection and returns the DataSet's XML without renaming tables. Any
    ''' exception is rethrown with its stack trace by the bare Throw.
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
    ' Function is used to check the validation to check the check sum

    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim strResult(2) As String

            ' Checksum goes first and customer id second, because the values are passed by
            ' position.
            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)

            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)


            ' "0" means the first table has rows, with the XML in slot 1. "-1" covers both an
            ' empty DataSet and an empty first table, leaving slot 1 Nothing.
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strResult(0) = "0"
                    strResult(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    strResult(0) = "-1"

                End If
            Else
                strResult(0) = "-1"
            End If


            Return strResult

        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Returns "-1" with the XML in slot 1 when FAM_sfetchDate yields rows, and "0" otherwise.
    ''' strResult is local, so each call gets a fresh array.
    ''' </summary>
    Public Function FnFetchBasic(ByVal strUnqID As String, ByVal StrBrId As String, ByVal strPrdId As String, ByVal StrAcctId As String) As String()
        Dim strResult(2) As String
        Try

            colparamname = New Collection

            colparamname.Add("@p_BrID")
            colparamname.Add("@p_PrdID")
            colparamname.Add("@p_AcctID")

            ' The values are positional: branch, then product, then account.
            colParam = New Collection
            colParam.Add(StrBrId)
            colParam.Add(strPrdId)
            colParam.Add(StrAcctId)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(strUnqID, "FAM_sfetchDate", colParam)
            ' Only the first table's row count decides the status, so rows in later tables alone
            ' still give "0".
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strResult(0) = "-1"
                    strResult(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    strResult(0) = "0"
                End If
            Else
                strResult(0) = "0"
            End If


            Return strResult
        Catch ex As Exception
            Throw
        End Try
    End Function
    'Function is used to check validation for a particular role and child-approval
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try
            ' Both colnEntVar and ds are read right after this call, so the code relies on it to
            ' fill them. A message that yields no table makes ds.Tables(0) throw.
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg, "")
            strTblName = ds.Tables(0).TableName
            ' The screen comes from evMnuId, the mode from evOprtnTag, the language from
            ' evUsrBrwLang, the creator from evUsrId and the time from evDateTime, all looked up
            ' by key.
            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            ' The validator takes the data as an XML string, so the parsed DataSet is serialized
            ' again here.
            strxmlstring = ObjTTdll.FnDSToXML(ds)

            ' The validator's array becomes the StrLclRet field itself and is returned as is. Slot
            ' meanings are whatever the validator sets.
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, AllowOverride, ScrXmlCaption, strCrtdDtTime, strCrtdBy)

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
    ''' "-1" means the branch was found, with the XML in slot 1; "0" means none, and slot 1 is empty.
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        ' This local shadows the StrLclRet field, so every call gets its own array.
        Dim StrLclRet(2) As String
        Try
            DSobj = New DataSet
            colParam = New Collection()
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
    ' functionality for the validation of cust id.
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        ' This local array shadows the field. Slot 0 is "-1" on both paths, so the result is read
        ' from slot 1.
        Dim StrLclRet(2) As String
        Try
            Dim strCurVal As String
            Dim strNextId As String
            With objseq
                ' strCurVal is captured before the sequence is initialized, so for a new sequence
                ' it is still empty when compared with CusID below.
                strCurVal = .GetCurrentValue(struniqueid, strPurpose)
                If strCurVal = "" Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000")
                End If
                strNextId = .GetNextValue(struniqueid, strPurpose)
                StrLclRet(0) = "-1"
                ' Example: with a current value of "105", a CusID of "105" stores "105" as the
                ' next value and returns it. Any other CusID stores the GetNextValue result and
                ' returns the current value read back afterwards.
                If CusID = strCurVal Then
                    .SetNextValue(struniqueid, strCurVal, strPurpose)
                    StrLclRet(1) = strCurVal
                    Return StrLclRet
                Else
                    ' When the given id differs from the current value, the sequence moves to the
                    ' next value and slot 1 returns the value read back afterwards.
                    .SetNextValue(struniqueid, strNextId, strPurpose)
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose)
                    Return StrLclRet
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Runs FAM_sSELMasterCreation with the branch id and then the seller code. It returns the
    ''' whole result as a single XML string, with no status code.
    ''' </summary>
    Public Function FuncCUS_sUpdmst(ByVal strUnqID As String, ByVal strBrId As String, ByVal strSellerCode As String) As String
        Try


            colParam = New Collection
            colParam.Add(strBrId)
            colParam.Add(strSellerCode)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(strUnqID, "FAM_sSELMasterCreation", colParam)
            ' Only the first table is renamed, so any further tables keep the names they arrived
            ' with. With no tables the empty DataSet is converted as it is.
            If DSobj.Tables.Count <> 0 Then
                DSobj.DataSetName = "DETAIL"

                DSobj.Tables(0).TableName = "FAM_tMasterCreation"


            End If
            Return ObjTTdll.FnDSToXML(DSobj)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Adds a string column ItmName to the first table and sets it in the first row. At least one
    ''' table with one row is required, a column of that name must not already exist, and ItmVal
    ''' must not be Nothing. The function assigns no return value, so callers receive Nothing.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            'Add another column for date string
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            'Assign the date string to the new coloum
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString

        Catch ex As Exception
            Throw
        Finally

        End Try
    End Function
End Class
End Namespace
