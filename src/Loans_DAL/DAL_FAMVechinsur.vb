' Runs branch and agent checks against stored procedures for the loans screens. FuncInitComp reads
' the connection string and database type from clsTHEMEPROCBS and gives the type to a new
' DataAccess. Each check puts the caller's XML in colParam and runs the procedure through
' objTxn.FuncSPRtnDS under the given unique id. It turns the returned DataSet into a status array
' whose element 0 is "-1" or "0". FnAssignToDS adds one string value to the first row of a
' DataSet's first table.
Imports THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.CBS_Config.CBS_Config
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBS.DAL_THEMEPROCBS.clsTHEMEPROCBS
Imports System.Data.SqlDbType
Imports System.Data.SqlClient
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports System.Data.OleDb
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTUnAuthorized


Namespace Loans_DAL
Public Class DAL_FAMVechinsur
    Private P_strType, P_cnStr As String
    Private StrRetValue, _ScrXmlSchema, _ScrXmlCaption As String
    Private Result As Integer
    Dim strerrmsg As String


    ''' <summary>
    ''' Three elements each, indices 0 to 2. FnSAM_sChkBrid writes element 0 of the shared
    ''' StrLclRet, while FnSAM_sDSAChkExists uses its own local array.
    ''' </summary>
    Dim StrLclRet(2), strUnAuth(2), StrRet(2) As String
    Dim strscreen, strCrtdBy, strCrtdDt, strMnuId, strOprn, strTblName, strxmlstring As String
    Dim IsHistory, strlang, mode As String
    Dim ObjTTdll As New StrManip
    Dim objtdll As New StrManip

    Dim intResult As Integer
    Dim lngRows, lngCols, lngLoop As Long
    Dim ObjTHEMEPROCBS As New clsTHEMEPROCBS
    Dim p_Result As Integer
    Dim cnSQL As New SqlConnection
    Dim cnOLE As New OleDbConnection
    Dim objErr As New ErrorHandler
    Dim drSqlRead As SqlDataReader
    Dim droleRead As OleDbDataReader
    Dim objDB As New DataAccess
    Dim objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN
    Dim objTxn As New DAComCon
    Dim objxml As New clsXMLMessage
    Dim objunauth As New TTUnAuthorized
    Dim objBr As New BRValidation.ClsBRValidation
    Dim dss As DataSet
    Dim dsup As New DataSet
    Dim ds As New DataSet
    Dim dsby As DataSet
    Dim objdss As DataSet
    Dim DSobj As DataSet
    Dim objds As New DataSet
    Dim colParam As New Collection
    Dim colparamname As New Collection
    Dim colResult() As Collection
    Dim colDisplay As New Collection
    Private colnEntVar() As Collection

    ''' <summary>
    ''' Any error reading the configuration is rethrown unchanged.
    ''' </summary>
    Public Function FuncInitComp()
        Try
            P_cnStr = ObjTHEMEPROCBS.GetCnStr()
            P_strType = ObjTHEMEPROCBS.GetDBType()
            objDB = New DataAccess
            objDB.propDBType = P_strType


        Catch
            Throw
        Finally
        End Try
    End Function

    '<-----------------------Begin of Function FnSAM_sDSAChkExists---------------->

    Public Function FnSAM_sDSAChkExists(ByVal strUniqueID As String, ByVal strBRXML As String) As String()
        ' Runs SAM_sDSAChkExists with strBRXML as @p_strXML. Result is the number of agents that
        ' it finds: "0" gives "-1" in element 0; otherwise "0", with the agents as XML in element 1.
        Dim StrLclRet(2) As String
        Dim dsret As DataSet
        Dim Result As String
        Try

            colParam = New Collection
            colParam.Add(strBRXML)
            colparamname = New Collection
            colparamname.Add("@p_strXML")
            DSobj = New DataSet

            With objTxn
                dsret = .FuncSPRtnDS(strUniqueID, "SAM_sDSAChkExists", colParam)
            End With

            ' The row count becomes a string here, so 3 rows give "3", and only "0" counts as no
            ' match.
            Result = dsret.Tables(0).Rows.Count
            If Result = "0" Then
                StrLclRet(0) = "-1"
            Else
                StrLclRet(0) = "0"
                ' The whole returned DataSet, every table, is serialised to XML for the caller.
                StrLclRet(1) = objtdll.FnDSToXML(dsret)
            End If
            Return StrLclRet

        Catch
            Throw
        Finally
        End Try
    End Function

    '<-----------------------Begin of Function FnSAM_sChkBrid---------------->
    Public Function FnSAM_sChkBrid(ByVal strUniqueID As String, ByVal strBRXML As String) As String()
        ' Runs SAM_sChkBrid with strBRXML as @p_strXML. Element 0 of the returned array is "-1"
        ' when the branch that it names exists, else "0".
        Try
            colParam = New Collection
            colParam.Add(strBRXML)
            colparamname = New Collection
            colparamname.Add("@p_strXML")
            DSobj = New DataSet

            With objTxn
                DSobj = .FuncSPRtnDS(strUniqueID, "SAM_sChkBrid", colParam)
            End With

            ' Reads the Result column of the first row. An empty first table throws before any
            ' status is set.
            Dim Result As String = DSobj.Tables(0).Rows(0)("Result")
            ' The string is converted to a number for this comparison, so "-1" matches and text
            ' that is not numeric raises a cast error.
            If Result = -1 Then
                StrLclRet(0) = "-1"
            Else
                StrLclRet(0) = "0"
            End If
            Return StrLclRet
        Catch
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' DSet must have a first table with at least one row and no existing column named ItmName, or
    ''' the add throws. A null ItmVal fails at ToString, and the function always returns Nothing.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            ' The new column is typed String, and earlier rows get no value for it.
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString()
        Catch ex As Exception
            Throw
        End Try
        Return Nothing
    End Function

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
End Class
End Namespace
