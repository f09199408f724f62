' Wraps stored-procedure lookups and two helper routines so that callers receive string results.
' Each lookup builds the class-level colParam, runs the procedure through objTxn.FuncSPRtnDS and,
' when the first table has rows, turns the whole DataSet into XML with FnDSToXML. The result is a
' three-slot array whose element 0 is a status flag. FnCheckChildApprvl parses an incoming XML
' message and hands its values to ClsBRValidation, and FuncGenCusIDChk reads and moves a named
' sequence. Working data such as DSobj, colParam, ds and colnEntVar are fields, so calls on one
' instance overwrite each other's state and must run one at a time.
#Region "Imports"
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Data.OleDb
Imports System.Web
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBS.BRValidation
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
Imports THEMEPROCBSFRW.FRW.TTSeqCreator

#End Region

Namespace DAL_CustInfo
Public Class clsDAL_Billupdation
#Region "Global Variables"
    ''' <summary>
    ''' objTDll and ObjTTdll are separate StrManip instances, and the methods use either one for the
    ''' same DataSet-to-XML conversion.
    ''' </summary>
    Dim objTDll As StrManip = New StrManip
    Private P_strType As String        'SQL or OLE
    Private P_cnStr As String            'Connection String
    Private ObjTHEMEPROCBS As New WELNONO.DAL_THEMEPROCBS.clsTHEMEPROCBS
    Private cnSQL As SqlClient.SqlConnection = New SqlClient.SqlConnection
    Private cnOLE As OleDb.OleDbConnection = New OleDb.OleDbConnection
    Private objErr As New ErrorHandler
    Private drSqlRead As SqlDataReader
    Private droleRead As OleDbDataReader
    ''' <summary>
    ''' Runs every named stored procedure in this class, keyed by the caller's unique id, the
    ''' procedure name and an optional ordered parameter Collection.
    ''' </summary>
    Private objTxn As New DAComCon
    Dim DSobj As DataSet
    Dim colResult() As Collection
    Private _ScrXmlSchema As String
    Private ObjTTdll As New StrManip
    Dim StrRetValue As String
    Dim colnEntVar() As Collection
    Dim Result As Integer
    Dim strerrmsg As String
    Dim objxml As New clsXMLMessage
    ''' <summary>
    ''' Holds the last FnCheckChildApprvl result; Fn_sSelBrName and FuncGenCusIDChk declare locals
    ''' of the same name that hide it.
    ''' </summary>
    Private StrLclRet(2) As String
    Private StrLclRtn(2) As String
    Dim intResult As Integer
    Dim dsup As New DataSet
    Private strscreen As String
    Private strCrtdBy As String
    Private strTblName As String
    Private strxmlstring As String
    Private objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN
    Dim dss, dsby, objdss As DataSet
    Dim colParam, colparamname As Collection
    Dim ds As New DataSet
    Dim objseq As DAComCon_SeqCreator = New DAComCon_SeqCreator
    Dim strlang As String
    Private StrRet(2) As String
    Private mode As String
    Private objBr As New ClsBRValidation
    Private strCrtdDtTime As String
    Private _ScrXmlCaption As String
#End Region


    ''' <summary>
    ''' Runs CUS_sConstIndividual with no parameters and returns the XML of whatever DataSet comes
    ''' back, with no table or row check and no status flag; the bare Throw rethrows with the
    ''' original stack trace.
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
    ''' Passes branch, year and month in that order. Rows give {"-1", xml, Nothing}, and no table or
    ''' an empty first table gives {"0", Nothing, Nothing}; element 2 is never set.
    ''' </summary>
    Public Function FnValidUpDate(ByVal uniqueid As String, ByVal BranchID As String, ByVal Year As String, ByVal Month As String) As String()
        Dim StrRetValue(2) As String
        Try
            colParam = New Collection
            colParam.Add(BranchID)
            colParam.Add(Year)
            colParam.Add(Month)
            DSobj = New DataSet

            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sValidUpDate", colParam)

            ' The table count is tested first so that Tables(0) is read only when it exists.
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRetValue(0) = "-1"
                    StrRetValue(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrRetValue(0) = "0"
                End If
            Else
                StrRetValue(0) = "0"
            End If
            Return (StrRetValue)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Uses the same flag convention as FnValidUpDate: "-1" with the XML when the first table has
    ''' rows, "0" otherwise.
    ''' </summary>
    Public Function FnFetchPayDetl(ByVal uniqueid As String, ByVal BranchID As String, ByVal EmpNo As String, ByVal Year As String, ByVal Month As String) As String()
        Dim StrRetValue(2) As String
        Try
            colParam = New Collection
            ' SAM_sGetPay takes employee, year and month; the employee's pay is his branch's.
            colParam.Add(EmpNo)
            colParam.Add(Year)
            colParam.Add(Month)
            DSobj = New DataSet

            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sGetPay", colParam)

            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrRetValue(0) = "-1"
                    StrRetValue(1) = objTDll.FnDSToXML(DSobj)
                Else
                    StrRetValue(0) = "0"
                End If
            Else
                StrRetValue(0) = "0"
            End If
            Return (StrRetValue)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' The flag is inverted compared with the other lookups: a matching row yields "0" plus the
    ''' XML, and no table or no rows yields "-1".
    ''' </summary>
    Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim strretvalue(2) As String



            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSobj = New DataSet

            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    strretvalue(0) = "0"
                    strretvalue(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    strretvalue(0) = "-1"
                End If
            Else
                strretvalue(0) = "-1"
            End If
            Return strretvalue

        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Parses strXML into the ds field and the colnEntVar entity collections, reads screen,
    ''' operation, language, user and timestamp entries, re-serialises ds and returns
    ''' FnBrValidation's array as is.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()

        Try
            Result = objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg)
            ' The parsed message must contain at least one table; otherwise Tables(0) throws and
            ' the exception reaches the caller.
            strTblName = ds.Tables(0).TableName 'to get the table name
            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            strxmlstring = ObjTTdll.FnDSToXML(ds)
            ' Arguments are positional: screen id, data XML, operation tag, unique id, language,
            ' AllowOverride, caption, timestamp, user. The caption is an empty string when the
            ' caller omits it.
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
    ''' Each call returns a new array. Element 1 is set only when rows are found.
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Dim StrLclRet(2) As String
        Try

            DSobj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)

            ' On each path the method returns at once, with "-1" when rows come back and "0"
            ' otherwise.
            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)

            If (DSobj.Tables.Count) <> 0 Then
                If (DSobj.Tables(0).Rows.Count) <> 0 Then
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
        ' Element 0 is "-1" whenever the method returns.
        Dim StrLclRet(2) As String
        Try
            With objseq
                Dim strcusid, Strnext As String


                strcusid = .GetCurrentValue(struniqueid, strPurpose)
                ' An empty current value means the sequence for strPurpose is set up here before
                ' GetNextValue is asked; strcusid is not re-read and stays empty.
                If strcusid = "" Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000")
                End If

                Strnext = .GetNextValue(struniqueid, strPurpose)

                StrLclRet(0) = "-1"
                ' Example: if the current value is "105" and CusID is "105", SetNextValue gets
                ' "105" and element 1 is "105". With CusID "104", it gets whatever GetNextValue
                ' returned. Just after initialisation only an empty CusID takes this first branch.
                If CusID = strcusid Then
                    .SetNextValue(struniqueid, strcusid, strPurpose)
                    StrLclRet(1) = strcusid
                Else
                    .SetNextValue(struniqueid, Strnext, strPurpose)
                    ' Element 1 gets the value read back after the update.
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose)
                End If

            End With


        Catch ex As Exception
            Throw
        End Try
        ' Reached only when no exception was thrown inside the Try.
        Return StrLclRet
    End Function
    ''' <summary>
    ''' Adds ItmName as a string column to the first table and writes ItmVal into its first row. It
    ''' needs a table with at least one row, and a column name already present makes Columns.Add
    ''' throw DuplicateNameException; with no return type it returns Nothing as Object.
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
