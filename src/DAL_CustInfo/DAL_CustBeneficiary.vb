' Provides two data-access classes with largely the same members. They call stored procedures
' through a DAComCon object and return the results as XML text made by StrManip.FnDSToXML. Most
' lookups fill a Collection of parameters, run the procedure into a DataSet and return a string
' array whose element 0 is a status flag and element 1 the XML. FnCheckChildApprvl instead unpacks
' an incoming XML message and forwards its values to ClsBRValidation, and FuncGenCusIDChk reads
' and sets a named sequence through DAComCon_SeqCreator. Parameters, data sets and parsed values
' sit in instance fields, so each call replaces what the previous call left there.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.String
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.Utils
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTErrorHandler
Imports System.Resources
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports WELNONOFRW.FRW.TTSeqCreator
Imports WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
Imports WELNONO.BRValidation

Namespace DAL_CustInfo
Public Class clsDAL_MedBenefit
    Dim P_strType As String
    Dim P_cnStr As String
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim cnSQL As New SqlConnection
    Dim cnOLE As New OleDbConnection
    Dim objErr As New ErrorHandler
    Dim drSqlRead As SqlDataReader
    Dim droleRead As OleDbDataReader
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private DSobj As DataSet
    Private colResult() As Collection
    Dim _ScrXmlSchema As String
    Dim ObjTTdll As New StrManip
    Dim StrRetValue As String
    Dim colnEntVar() As Collection
    Dim Result As Integer
    Dim strerrmsg As String
    Dim objxml As New clsXMLMessage
    ''' <summary>
    ''' Receives the array from FnBrValidation in FnCheckChildApprvl. Fn_sSelBrName and
    ''' FuncGenCusIDChk declare a local of the same name that hides this field.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim StrLclRtn(2) As String
    Dim intResult As Integer
    Dim dsup As New DataSet
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim objWELNONOGEN As New clsWELNONOGEN
    Dim dss As DataSet
    Dim dsby As DataSet
    Dim objdss As DataSet
    ''' <summary>
    ''' Rebuilt by each lookup before its procedure call. Items are added without names, so only
    ''' their order tells the parameters apart.
    ''' </summary>
    Dim colParam As Collection
    Dim colparamname As Collection
    ''' <summary>
    ''' Created once with the instance and reused by every FnCheckChildApprvl call. Its first table
    ''' is read after parsing, and the whole set is serialized again.
    ''' </summary>
    Dim ds As New DataSet
    Dim objseq As New DAComCon_SeqCreator
    Dim strlang As String

    Dim StrRet(2) As String
    Dim mode As String
    Dim objBr As New ClsBRValidation
    Dim strCrtdDtTime As String
    Dim _ScrXmlCaption As String


    Function Fn_CUS_sConstIndividual(ByVal uniqueid As String) As String
        Try
            ' Runs the procedure with no parameters and serializes whatever comes back, with no
            ' check on table or row counts.
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sConstIndividual")
            StrRetValue = ObjTTdll.FnDSToXML(DSobj)
            Return StrRetValue
        Catch ex As Exception
            Throw
        Finally

        End Try
    End Function

    'Assigning DS with column 
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, _
                                 ByVal ItmVal As String)
        ' Requires table 0 to exist and to have at least one row. The new column is typed String
        ' and the value goes into the first row only. Adding a name that table 0 already has makes
        ' ADO.NET raise an error, which is rethrown.
        Try
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the customer detail for a branch and a customer id as one XML document. The branch
    ''' id is added to the parameters first.
    ''' </summary>
    Public Function FuncCUS_sSelCusDetl(ByVal uniqueid As String, ByVal strBrId As String, ByVal strCusId As String) As String
        Try
            colParam = New Collection
            colParam.Add(strBrId)
            colParam.Add(strCusId)

            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCusDetl", colParam)

            ' When any table comes back, the tables are renamed so the XML carries fixed element
            ' names: the first becomes CUS_tCusMst and the sixth CUS_tAcctCharges. The indexing
            ' expects at least six tables, so a result with one to five tables raises an index
            ' error that is rethrown.
            If DSobj.Tables.Count <> 0 Then
                DSobj.DataSetName = "DETAIL"
                DSobj.Tables(0).TableName = "CUS_tCusMst"
                DSobj.Tables(1).TableName = "CUS_tDependentDetl"
                DSobj.Tables(2).TableName = "CUS_tMemSubmittedId"
                DSobj.Tables(3).TableName = "CUS_tShrAcctMst"
                DSobj.Tables(4).TableName = "TBLCONTROL"
                DSobj.Tables(5).TableName = "CUS_tAcctCharges"
            End If

            ' With no tables, the unrenamed empty set is still serialized and returned.
            Return ObjTTdll.FnDSToXML(DSobj)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' The flags here are the reverse of the other lookups. Element 0 is "0" when the checksum
    ''' query returns rows, with the XML in element 1, and "-1" when it returns none, leaving
    ''' element 1 unset.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim StrRetArr(2) As String
            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)

            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRetArr(0) = "0"
                    StrRetArr(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    StrRetArr(0) = "-1"
                End If
            Else
                StrRetArr(0) = "-1"
            End If
            Return StrRetArr
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Unpacks an XML message into entity values and a data set. It then passes the screen,
    ''' operation tag, language, user and timestamp values, together with the data, to
    ''' FnBrValidation and returns that array as it is.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try
            ' The next lines read ds.Tables(0) and colnEntVar, so this call must leave at least
            ' one table in ds. strerrmsg is not checked afterwards.
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg)

            strTblName = ds.Tables(0).TableName
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")

            ' The data set parsed from the message is serialized again and sent on in place of
            ' strXML.
            strxmlstring = ObjTTdll.FnDSToXML(ds)
            ' Replaces the StrLclRet field with the array returned by FnBrValidation.
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, _
            AllowOverride, ScrXmlCaption, strCrtdDtTime, strCrtdBy)
            Return StrLclRet

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Stores the schema string as given. No method of the class reads _ScrXmlSchema.
    ''' </summary>
    Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value

        End Set
    End Property
    ''' <summary>
    ''' Returns "-1" with the branch XML in element 1 when a row is found, and "0" when not.
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        ' This local hides the StrLclRet field, so the field keeps whatever FnCheckChildApprvl
        ' last stored.
        Dim StrLclRet(2) As String
        Try
            DSobj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)

            ' Two cases both give "0" with element 1 unset: no table at all, or a first table with
            ' no rows.
            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)
            If DSobj.Tables.Count <> 0 Then
                If DSobj.Tables(0).Rows.Count <> 0 Then
                    StrLclRet(0) = "-1"
                    StrLclRet(1) = ObjTTdll.FnDSToXML(DSobj)
                    Return StrLclRet
                Else : StrLclRet(0) = "0"
                    Return StrLclRet
                End If
            Else : StrLclRet(0) = "0"
                Return StrLclRet
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Compares a proposed customer id with the named sequence's current value and returns the id
    ''' to use in element 1. Element 0 is "-1" on both paths.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Try
            With objseq

                Dim SCurVal = .GetCurrentValue(struniqueid, strPurpose)

                ' The sequence is initialized when its current value comes back empty. SCurVal is
                ' not read again afterwards, so the comparison below still uses the value read
                ' before initialization.
                If SCurVal = "" Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000")
                End If

                ' The next value is fetched before the comparison, so it is requested on both
                ' paths even though only the Else branch stores it. For example, with a current
                ' value of "57" and CusID "57", "57" is written back and returned.
                Dim strnewCurval = .GetNextValue(struniqueid, strPurpose)

                StrLclRet(0) = "-1"
                ' When CusID matches the current value, the sequence is set back to that value,
                ' which element 1 returns.
                If CusID = SCurVal Then
                    .SetNextValue(struniqueid, SCurVal, strPurpose)
                    StrLclRet(1) = SCurVal
                    Return StrLclRet
                Else
                    ' Otherwise the sequence moves on to the fetched next value. Element 1 carries
                    ' the value read back after the update.
                    .SetNextValue(struniqueid, strnewCurval, strPurpose)
                    ' For example, with a current value of "57" and CusID "58", the value
                    ' GetNextValue returned is written back. Element 1 is then whatever
                    ' GetCurrentValue reports, not CusID.
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose)
                    Return StrLclRet
                End If

            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class

''' <summary>
''' Repeats the fields and several methods of clsDAL_MedBenefit and adds two benefit lookups keyed
''' by employee id and benefit id. It has no FuncCUS_sSelCusDetl.
''' </summary>
Public Class clsDAL_MonBenefit
    ''' <summary>
    ''' objTDll and ObjTTdll are separate StrManip instances. The two benefit lookups serialize with
    ''' objTDll; every other method uses ObjTTdll.
    ''' </summary>
    Dim objTDll As New StrManip
    Dim P_strType As String
    Dim P_cnStr As String
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim cnSQL As New SqlConnection
    Dim cnOLE As New OleDbConnection
    Dim objErr As New ErrorHandler
    Dim drSqlRead As SqlDataReader
    Dim droleRead As OleDbDataReader
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private DSobj As DataSet
    Private colResult() As Collection
    Dim _ScrXmlSchema As String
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
    Dim _ScrXmlCaption As String


    ''' <summary>
    ''' As in clsDAL_MedBenefit, the result of the parameterless procedure is serialized without any
    ''' checks.
    ''' </summary>
    Function Fn_CUS_sConstIndividual(ByVal uniqueid As String) As String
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
    ''' Looks up details for an employee id and a benefit id, employee id first. Element 0 is "-1"
    ''' with the XML in element 1 when the first table has rows. It is "0" when there is no table or
    ''' no row.
    ''' </summary>
    Public Function FnFetchIncreDetl(ByVal uniqueid As String, ByVal EmpID As String, ByVal BfID As String) As String()
        Dim StrRetArr1(2) As String
        Try
            colParam = New Collection
            colParam.Add(EmpID)
            colParam.Add(BfID)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFetchIncreDetl", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRetArr1(0) = "-1"
                    StrRetArr1(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrRetArr1(0) = "0"
                End If
            Else
                StrRetArr1(0) = "0"
            End If
            Return StrRetArr1
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns "-1" with the benefit details from SAM_sFetchBFDetails as XML in element 1 when the
    ''' procedure returns rows, else "0".
    ''' </summary>
    Public Function FnSelBenefitDetl(ByVal uniqueid As String, ByVal EmpID As String, ByVal BfID As String) As String()
        ' Parameter order and flags match FnFetchIncreDetl; only the procedure name differs.
        Dim StrRetArr2(2) As String
        Try
            colParam = New Collection
            colParam.Add(EmpID)
            colParam.Add(BfID)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sFetchBFDetails", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRetArr2(0) = "-1"
                    StrRetArr2(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrRetArr2(0) = "0"
                End If
            Else
                StrRetArr2(0) = "0"
            End If
            Return StrRetArr2
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Here "0" means rows were found and "-1" means none, the reverse of FnFetchIncreDetl and
    ''' FnSelBenefitDetl in this class.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim StrRetArr(2) As String
            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)

            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRetArr(0) = "0"
                    StrRetArr(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    StrRetArr(0) = "-1"
                End If
            Else
                StrRetArr(0) = "-1"
            End If
            Return StrRetArr
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Parses the message into the shared fields colnEntVar and ds, then forwards the entity values
    ''' exactly as the clsDAL_MedBenefit version does. The result replaces the StrLclRet field
    ''' before it is returned.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg)

            strTblName = ds.Tables(0).TableName
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")

            strxmlstring = ObjTTdll.FnDSToXML(ds)
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, _
            AllowOverride, ScrXmlCaption, strCrtdDtTime, strCrtdBy)
            Return StrLclRet

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Holds the value for callers only; nothing in this class reads _ScrXmlSchema.
    ''' </summary>
    Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value

        End Set
    End Property

    ''' <summary>
    ''' "-1" means found and "0" means not found.
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        ' The local hides the StrLclRet field. With no table or an empty first table, element 1 is
        ' left unset.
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
                Else : StrLclRet(0) = "0"
                    Return StrLclRet
                End If
            Else : StrLclRet(0) = "0"
                Return StrLclRet
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Same flow as in clsDAL_MedBenefit. A match with the current value returns it in element 1;
    ''' otherwise element 1 holds the advanced value.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Try
            With objseq

                ' The current value is read, the sequence is initialized when that value is empty,
                ' and the next value is fetched, all before CusID is compared.
                Dim SCurVal = .GetCurrentValue(struniqueid, strPurpose)

                If SCurVal = "" Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000")
                End If

                Dim strnewCurval = .GetNextValue(struniqueid, strPurpose)

                StrLclRet(0) = "-1"
                If CusID = SCurVal Then
                    .SetNextValue(struniqueid, SCurVal, strPurpose)
                    StrLclRet(1) = SCurVal
                    Return StrLclRet
                Else
                    .SetNextValue(struniqueid, strnewCurval, strPurpose)
                    ' Element 1 is read back rather than taken from strnewCurval, so it reflects
                    ' whatever the sequence holds after SetNextValue.
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose)
                    Return StrLclRet
                End If

            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
    'Assigning DS with column 
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, _
                                 ByVal ItmVal As String)
        ' Same preconditions as in the first class: table 0 must have at least one row and must
        ' not already have a column named ItmName.
        Try
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
End Namespace
