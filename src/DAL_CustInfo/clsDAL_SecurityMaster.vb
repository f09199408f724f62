' Provides customer-information data access: a constant list for individuals, checksum and
' branch-name lookups, customer ID sequencing, business-rule validation of an incoming message,
' and a master-creation query. Query methods fill the colParam field, run a stored procedure
' through DAComCon into DSobj and convert the result to XML with StrManip. They return either the
' XML itself or a status array whose slot 0 marks rows found or not found. FuncGenCusIDChk works
' through the sequence helper instead of a procedure, and FnCheckChildApprvl hands the parsed
' message to the validator.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBS.DAL_THEMEPROCBS.clsTHEMEPROCBS
Imports System.Xml
Imports System.Data
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBSFRW.FRW.TTSeqCreator
Imports THEMEPROCBS.BRValidation

Namespace DAL_CustInfo
Public Class clsDAL_SecurityMaster

#Region "Declarations"

    Private P_strType As String
    Private P_cnStr As String
    Private objXMLMsg As New clsXMLMessage
    Private objTheDll As New StrManip
    Private ObjTHEMEPROCBS As New DAL_THEMEPROCBS.clsTHEMEPROCBS
    Private cnSQL As New SqlClient.SqlConnection
    Private cnOLE As New OleDb.OleDbConnection
    Private objErr As New ErrorHandler
    Private drSqlRead As SqlClient.SqlDataReader
    Private droleRead As OleDb.OleDbDataReader
    Private objTxn As New DAComCon
    Private DSobj As DataSet
    Private colResult() As Collection
    Private _ScrXmlSchema As String
    Dim ObjTTdll As New StrManip
    Dim StrRetValue As String
    Private colnEntVar() As Collection
    Private Result As Integer
    Private strerrmsg As String
    Private objxml As New clsXMLMessage
    Dim StrLclRet(2), StrLclRtn(2) As String
    Private intResult As Integer
    Dim dsup As New DataSet
    Dim strxml, strscreen, strCrtdBy, strTblName, strxmlstring As String
    Dim objTHEMEPROCBSGEN As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Dim dss, dsby, objdss As DataSet
    Private colParam, colparamname As Collection
    Dim ds As New DataSet
    Private objseq As New DAComCon_SeqCreator
    Dim strlang As String
    Dim StrRet(2) As String
    Dim mode As String
    Private objBr As New BRValidation.ClsBRValidation
    Dim strCrtdDtTime As String
    Dim _ScrXmlCaption As String
    ''' <summary>
    ''' Calls the procedure with no parameters and returns its whole result as XML; the XML is also
    ''' kept in the StrRetValue field.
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
    ''' Status is "0" with rows as XML when the checksum lookup returns rows, and "-1" when it
    ''' returns none, the reverse of Fn_sSelBrName.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Dim StrRet(2) As String
        Try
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
    ''' Returns the validator's array unchanged. The screen, mode, language, user and date-time it
    ''' passes come from the entity values parsed out of strXML, and the caption is the optional
    ''' parameter, empty unless given.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()

        objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg)
        ' Reading Tables(0) requires the parse above to leave at least one table in ds.
        strTblName = ds.Tables(0).TableName
        strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, evMnuId)
        mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, evOprtnTag)
        strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, evUsrBrwLang)
        strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, evUsrId)
        strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, evDateTime)
        strxmlstring = ObjTTdll.FnDSToXML(ds)
        StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, AllowOverride, ScrXmlCaption, strCrtdDtTime, strCrtdBy)
        Return StrLclRet
    End Function
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

#End Region

#Region "Validate Branch Name"

    'Get the BranchName From Master Table
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        ' Uses a fresh local array each call: "-1" with the branch rows as XML, or "0" with slot 1
        ' left Nothing when no table or no row comes back.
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
#End Region
#Region "Sequence Generator"
    ''' <summary>
    ''' Slot 0 is always "-1". Slot 1 is the current sequence value when CusID matches it; otherwise
    ''' it is the value the helper reports after storing the next value. A sequence found empty is
    ''' initialised, but strCurValue is not re-read, so on that call only an empty CusID takes the
    ''' matching branch.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Try
            With objseq
                Dim strCurValue As String = .GetCurrentValue(struniqueid, strPurpose, "")
                If strCurValue = "" Then
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000", "", "", "", "", "", 0, 0)
                End If
                Dim strNextValue As String = .GetNextValue(struniqueid, strPurpose, "")
                StrLclRet(0) = "-1"
                If CusID = strCurValue Then
                    .SetNextValue(struniqueid, strCurValue, strPurpose, "", "")
                    StrLclRet(1) = strCurValue
                    Return StrLclRet
                Else
                    .SetNextValue(struniqueid, strNextValue, strPurpose, "", "")
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose, "")
                    Return StrLclRet
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "SellerMasterCreation"

    ''' <summary>
    ''' Runs the master-creation query for the branch and seller code and returns the result as XML,
    ''' with no status slot.
    ''' </summary>
    Public Function FuncCUS_sUpdmst(ByVal strUnqID As String, ByVal strBrId As String, ByVal strSellerCode As String) As String
        Try
            colParam = New Collection

            colParam.Add(strBrId)
            colParam.Add(strSellerCode)
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(strUnqID, "FAM_sSELMasterCreation", colParam)

            ' When any result set comes back, the dataset and its first table are renamed before
            ' conversion; an empty result is converted under its default names.
            If DSobj.Tables.Count <> 0 Then
                DSobj.DataSetName = "DETAIL"
                DSobj.Tables(0).TableName = "FAM_tMasterCreation"
            End If

            Return ObjTTdll.FnDSToXML(DSobj)

        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region
#Region "user functions"
    
    ''' <summary>
    ''' Adds a string column named ItmName to the first table and sets it on row 0. DSet needs a
    ''' table with a row, and the name must be new, or Columns.Add throws.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString()
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
End Class
End Namespace
