' Wraps stored-procedure queries in a common pattern. Each method passes positional values to
' objTxn.FuncSPRtnDS and keeps the result in the shared DSobj field. It then returns either the
' XML from FnDSToXML or a status array, with a flag in slot 0 and the XML in slot 1.
' FuncGenCusIDChk works a named counter through objseq instead. FnCheckChildApprvl parses an
' incoming XML message into ds and colnEntVar and hands it to business-rule validation. Because
' DSobj, colParam, ds and colnEntVar are fields, each call overwrites what the previous call left
' there.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports WELNONO.DAL_WELNONO
Imports Microsoft.VisualBasic
Imports System
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW

Namespace DAL_CustInfo
Public Class clsDAL_TransactionEntry

#Region "Data Member"
    'Following members will be common for all the component classes
    Private P_strType As String                     'Stores the Type of DBMS
    Private P_cnStr As String                       'Object of CBS_Config.CBS_Config 
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage                   'Object of TTXMLMessage.clsXMLMessage
    Private objTheDll As New FRW.TTDeveloper.StrManip                     'Object of TTDeveloper.strmanip
    Private ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Private cnSQL As New SqlConnection
    Private cnOLE As New OleDbConnection
    Private objErr As New FRW.TTErrorHandler.ErrorHandler
    Private drSqlRead As SqlDataReader
    Private droleRead As OleDbDataReader
    Private objTxn As New DAComCon

    ''' <summary>
    ''' Reused by every query method, and each call replaces it with the DataSet returned by
    ''' FuncSPRtnDS.
    ''' </summary>
    Dim DSobj As DataSet                                    'Dataset used for many purpose
    Private colResult() As Collection                       'Collection used for output param
    Private _ScrXmlSchema As String
    Dim objTTDepr As New FRW.TTDeveloper.StrManip
    Dim objTDll As New FRW.TTDeveloper.StrManip
    Dim ObjTTdll As New FRW.TTDeveloper.StrManip

    Dim StrRetValue As String
    ''' <summary>
    ''' Filled by FuncGetXMLString in FnCheckChildApprvl, then searched by key through
    ''' FnRtnEntColValue.
    ''' </summary>
    Private colnEntVar() As Collection
    Dim Result As Integer
    Private strerrmsg As String
   
    Dim objxml As New FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Fn_sSelBrName and FuncGenCusIDChk declare their own local StrLclRet, so only
    ''' FnCheckChildApprvl writes this class-level array.
    ''' </summary>
    Dim StrLclRet(2), StrLclRtn(2) As String
    Dim intResult As Integer
    Dim dsup As New DataSet
    Dim strxml As String
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Private dss, dsby, objdss As DataSet
    Private colParam, colparamname As Collection


    Dim ds As New DataSet
    Dim objseq As New FRW.TTSeqCreator.DAComCon_SeqCreator
    Dim strlang As String
    Dim StrRet(2) As String
    Dim mode As String
    Dim objBr As New BRValidation.ClsBRValidation
    Dim strCrtdDtTime As String
    Dim _ScrXmlCaption As String
#End Region
    '<summary>
    'Objective:    This function will Get the Construction Indiviudal Details
    '<summary>
    Public Function Fn_CUS_sConstIndividual(ByVal uniqueid As String) As String
        Try
            ' Called without a parameter collection, and the returned DataSet is converted to XML
            ' with no empty check.
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sConstIndividual")
            StrRetValue = ObjTTdll.FnDSToXML(DSobj)
            Return StrRetValue
        Catch ex As Exception
            Throw
        Finally

        End Try
    End Function

    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim StrErrArr(2) As String
            colParam = New Collection
            ' Values are bound by position: checksum first, then customer id.
            colParam.Add(StrCheckSum) : colParam.Add(cusid)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            ' Slot 0 is "0", with the rows as XML in slot 1, when the first table has any row. It
            ' is "-1", with slot 1 left Nothing, when there is no table or no row.
            If DSobj.Tables.Count > 0 Then
                If DSobj.Tables(0).Rows.Count > 0 Then
                    StrErrArr(0) = "0"
                    StrErrArr(1) = ObjTTdll.FnDSToXML(DSobj)
                Else
                    StrErrArr(0) = "-1"
                End If
            Else
                StrErrArr(0) = "-1"
            End If
            Return StrErrArr
        Catch ex As Exception
            Throw
        End Try
    End Function

#Region " Web Service Property "

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

#End Region
    '<summary>
    'Objective:    Select the Base Branch Names
    '<summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Dim StrLclRet(2) As String
        Try
            DSobj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)
            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)
            ' The flag runs opposite to FuncCUS_sSelCheckSum: here "-1" means a branch row was
            ' found and slot 1 carries its XML, while "0" means nothing came back.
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
    '<summary>
    'Objective:    To get the customer id based upon the counter chk
    '<summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Try


            With objseq
                ' An empty current value is treated as a missing counter for strPurpose, so the
                ' counter is initialized before the next value is requested.
                Dim strCurrVal As String = .GetCurrentValue(struniqueid, strPurpose, "")
                If (strCurrVal = "") Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000", "", "", "", "", "", 0, 0)
                End If
                ' Fetched before the comparison so it is ready for the else branch. Slot 0 is "-1"
                ' on both paths.
                Dim strNext As String = .GetNextValue(struniqueid, strPurpose, "")
                StrLclRet(0) = "-1"
                ' Example: if the counter's current value is "A" and CusID is "A", the counter is
                ' set back to "A" and "A" is returned. For any other CusID the counter is set to
                ' strNext, and the value then re-read from objseq is returned. On a freshly
                ' initialized counter strCurrVal is "", so only an empty CusID takes the first
                ' path.
                If (CusID = strCurrVal) Then
                    .SetNextValue(struniqueid, strCurrVal, strPurpose, "", "")
                    StrLclRet(1) = strCurrVal
                    Return StrLclRet
                Else
                    .SetNextValue(struniqueid, strNext, strPurpose, "", "")
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose, "")
                    Return StrLclRet
                End If

            End With

        Catch ex As Exception
            Throw
        End Try
    End Function
    '<summary>
    'Objective:    This function will return the branch names and FIN details
    '<summary>
    Public Function FuncCUS_sUpdmst(ByVal strUnqID As String, ByVal strBrId As String, ByVal strSellerCode As String) As String

        Try
            colParam = New Collection
            colParam.Add(strBrId) : colParam.Add(strSellerCode)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(strUnqID, "FAM_sSELMasterCreation", colParam)
            If (DSobj.Tables.Count <> 0) Then
                ' Renaming the DataSet and its first table fixes the names FnDSToXML receives.
                ' With no table, the XML is built under whatever names FuncSPRtnDS gave.
                DSobj.DataSetName = "DETAIL"
                DSobj.Tables(0).TableName = "FAM_tMasterCreation"
            End If
            Return ObjTTdll.FnDSToXML(DSobj)
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Adds ItmName as a string column to the first table and writes ItmVal into row 0 only. The
    ''' column must not already exist, since Columns.Add rejects a duplicate name, and the table
    ''' needs at least one row.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)

        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try

    End Function

    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try

            ' Parses strXML into ds (data tables) and colnEntVar (environment values). The first
            ' table's name is read next, so the message must hold at least one table.
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg, "")
            strTblName = ds.Tables(0).TableName

            ' Menu id, operation tag, browser language, user id and date-time are looked up by
            ' key. They go to FnBrValidation together with the re-serialized data.
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")

            strxmlstring = ObjTTdll.FnDSToXML(ds)
            ' AllowOverride goes through CBool, so it must be Boolean or numeric text such as
            ' "True" or "1". The optional ScrXmlCaption parameter hides the class property of the
            ' same name here.
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, CBool(AllowOverride), ScrXmlCaption, strCrtdDtTime, strCrtdBy, "", "")
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try

    End Function

#Region " Web Service Property "

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property

#End Region
    
End Class
End Namespace
