' Runs customer, checksum and branch-name stored procedures through the DAComCon object and turns
' each resulting DataSet into XML with the StrManip helper. Each method returns either that XML
' string or a three-slot String array whose slot 0 holds a status code. The parameter Collection
' and the result DataSet are instance fields that each call replaces, so calls on one instance
' share them and must not overlap. FnCheckChildApprvl parses an incoming XML message and passes
' values from it to the business-rule validator. FuncGenCusIDChk reads and advances a named
' sequence.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports TTDataAccess.FRW.TTDataAccess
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
'FB-317 Customer Information fetch related functions allowww/ such as constitution individual and etc...
Public Class clsDAL_DAdetails
    Dim P_strType As String
    Dim P_cnStr As String
    Dim ObjTHEMEPROCBS As New DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim cnSQL As SqlConnection = New SqlConnection
    Dim cnOLE As OleDbConnection = New OleDbConnection
    Dim objErr As New ErrorHandler   'object for Error handler Framework
    Dim drSqlRead As SqlDataReader    'if we are using sql database
    Dim droleRead As OleDbDataReader   ' if we are using oracle type database
    ''' <summary>
    ''' Every stored procedure in this class runs through this object, and the caller's unique id is
    ''' always the first argument.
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
    ''' StrLclRet and the other fields are shared by every call on one instance. An upper bound of 2
    ''' gives three slots, indexes 0 to 2.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim StrLclRtn(2) As String
    Dim intResult As Integer
    Dim dsup As New DataSet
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


    Public Function Fn_CUS_sConstIndividual(ByVal uniqueid As String) As String
        Try

            ' No parameter collection is sent, and the DataSet is converted as returned, with no
            ' table renaming.
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sConstIndividual")
            StrRetValue = ObjTTdll.FnDSToXML(DSobj)
            Return StrRetValue
        Catch ex As Exception
            ' A bare Throw rethrows the same exception with its stack trace intact. Every method
            ' here ends this way, so callers see data-access errors directly.
            Throw

        Finally
        End Try
    End Function
    'Function is used to fetch the customer detail
    ' FB-101 Fund and Dividend Transfer for Banker to Banker cases
    Public Function FuncCUS_sSelCusDetl(ByVal uniqueid As String, ByVal strBrId As String, ByVal strCusId As String) As String
        Try
            ' Parameters are positional: branch id first, then customer id.
            colParam = New Collection
            colParam.Add(strBrId)
            colParam.Add(strCusId)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCusDetl", colParam)
            ' When any table comes back, all six result sets are needed. With one to five tables
            ' the indexing below throws. With zero tables renaming is skipped and the empty
            ' DataSet is converted.
            If DSobj.Tables.Count <> 0 Then
                ' These names are set before FnDSToXML runs, so the conversion works on them and
                ' not on whatever names the procedure call produced.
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
    'FB-101 Fund and Dividend Transfer for Banker to Banker cases
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim strResult(2) As String

            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)

            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)

            ' Status codes here are the reverse of Fn_sSelBrName. "0" means the first table has
            ' rows and slot 1 holds the XML. "-1" covers both no table and no rows, and slot 1 is
            ' left Nothing.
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

    'Function is used to check validation for a particular role and child-approval
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try
            ' The code relies on this call to fill colnEntVar and ds, because both are read right
            ' after it. ds.Tables(0) throws if the message yields no table.
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg, "")
            strTblName = ds.Tables(0).TableName
            ' Each value is looked up by key in the parsed entity collection. evMnuId becomes the
            ' screen, evOprtnTag the mode, evUsrBrwLang the language, evUsrId the creator and
            ' evDateTime the time.
            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            ' The parsed DataSet is turned back into XML because the validator takes a string.
            strxmlstring = ObjTTdll.FnDSToXML(ds)

            ' The validator's array replaces the StrLclRet field instead of being copied into it,
            ' so the caller receives that same array.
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
        ' This local shadows the StrLclRet field, so each call returns a new array and leaves the
        ' field untouched.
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
        ' This is a local array that shadows the field. Slot 0 is set to "-1" on both paths, so
        ' only slot 1 carries the outcome.
        Dim StrLclRet(2) As String
        Try
            Dim strCurVal As String
            Dim strNextId As String
            With objseq
                ' strCurVal is read before any initialization. For a new sequence it therefore
                ' stays empty in the comparison below, even after InitializeSeqProperties runs.
                strCurVal = .GetCurrentValue(struniqueid, strPurpose)
                If strCurVal = "" Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000")
                End If
                strNextId = .GetNextValue(struniqueid, strPurpose)
                StrLclRet(0) = "-1"
                ' Example: if the current value is "105" and CusID is "105", the next value is set
                ' to "105" itself and "105" is returned. If CusID is "200", the value from
                ' GetNextValue is stored and the current value read back is returned.
                If CusID = strCurVal Then
                    .SetNextValue(struniqueid, strCurVal, strPurpose)
                    StrLclRet(1) = strCurVal
                    Return StrLclRet
                Else
                    ' When the given id differs from the current value, the sequence moves to the
                    ' next value. Slot 1 returns the value read back afterwards.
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
    ''' Adds a string column named ItmName to the first table and writes ItmVal into its first row.
    ''' The DataSet therefore needs at least one table with at least one row, ItmName must not
    ''' already exist or Columns.Add throws DuplicateNameException, and a Nothing ItmVal fails at
    ''' ToString. No return value is assigned, so callers receive Nothing.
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
