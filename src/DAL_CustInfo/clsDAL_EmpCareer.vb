' Reads an employee's previous experience, career and deputation records through stored
' procedures. It also runs a checksum lookup, a branch-name lookup, a sequence-based id check and
' a business-rule validation pass. Each read puts its parameters in a Collection, sends them
' through objTxn.FuncSPRtnDS, and serializes the DataSet it gets back to XML. Most reads return a
' string array with a status code in element 0 and the XML in element 1, but the checksum lookup
' uses the opposite codes from the others. Methods share instance fields such as colParam and
' DSobj, which each call replaces, so they hold only the last call's values.
Imports System.Data.SqlClient
Imports WELNONOFRW
Imports WELNONOFRW.FRW
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTSeqCreator
Imports WELNONOFRW.FRW.Messaging
Namespace DAL_CustInfo
Public Class clsDAL_EmpCareer
    ''' <summary>
    ''' This and ObjTTdll are two separate StrManip instances used only for FnDSToXML. The
    ''' experience, career and deputation reads use this one; the other methods use ObjTTdll.
    ''' </summary>
    Dim objTDll As New FRW.TTDeveloper.StrManip
    Private P_strType, P_cnStr As String
    Dim ObjWELNONO As New clsWELNONO
    Dim cnSQL As New SqlConnection
    Dim cnOLE As New OleDb.OleDbConnection
    Dim objErr As New FRW.TTErrorHandler.ErrorHandler
    Dim drSqlRead As SqlDataReader
    Dim droleRead As OleDb.OleDbDataReader
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim DSobj As DataSet
    Dim colResult() As Collection
    Dim _ScrXmlSchema As String
    Dim ObjTTdll As New FRW.TTDeveloper.StrManip
    Dim StrRetValue As String
    Dim colnEntVar() As Collection
    Dim Result As Integer
    Dim strerrmsg As String
    Dim objxml As New FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Each array has upper bound 2, so three elements. Fn_sSelBrName and FuncGenCusIDChk declare a
    ''' local StrLclRet that hides this field. FnCheckChildApprvl overwrites the field with the
    ''' validator's array.
    ''' </summary>
    Dim StrLclRet(2) As String, StrLclRtn(2) As String
    Dim intResult As Integer
    Dim dsup As New DataSet
    Dim strscreen, strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim dss, dsby As DataSet
    Dim objdss As DataSet
    Dim colParam, colparamname As Collection
    Dim ds As New DataSet
    Dim objseq As New TTSeqCreator.DAComCon_SeqCreator
    Dim strlang As String
    Dim StrRet(2) As String
    Dim mode As String
    Dim objBr As New WELNONO.BRValidation.ClsBRValidation
    Dim strCrtdDtTime As String
    Dim _ScrXmlCaption As String

    ''' <summary>
    ''' Calls CUS_sConstIndividual with no parameters and serializes whatever comes back. It skips
    ''' the empty-result check that the array-returning methods make.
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
    ''' Returns "-1" with the XML in element 1 when the first table has at least one row, and "0"
    ''' otherwise. Example: one row gives {"-1", xml, Nothing}, while no table or no rows gives
    ''' {"0", Nothing, Nothing}.
    ''' </summary>
    Public Function FnEmpPrvExp(ByVal uniqueid As String, ByVal EmpNo As String) As String()
        Dim StrRet(2) As String
        Try
            colParam = New Collection
            ' The employee number is the only value placed in the parameter collection.
            colParam.Add(EmpNo)

            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sSelEmpPrvExp", colParam)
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

    ''' <summary>
    ''' Same status scheme as FnEmpPrvExp: "-1" when rows are found and "0" when none, read from
    ''' SAM_sSelEmpCareer.
    ''' </summary>
    Public Function FnSelCareerDetl(ByVal uniqueid As String, ByVal EmpNo As String) As String()
        Dim StrRet(2) As String
        Try
            colParam = New Collection
            colParam.Add(EmpNo)

            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sSelEmpCareer", colParam)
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
    ''' <summary>
    ''' Same scheme for deputation records; element 1 is filled only on the "-1" path.
    ''' </summary>
    Public Function FnSelDeputation(ByVal uniqueid As String, ByVal EmpNo As String) As String()
        Dim StrRet(2) As String
        Try
            colParam = New Collection
            colParam.Add(EmpNo)

            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sSelDeputation", colParam)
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

    ''' <summary>
    ''' The codes are inverted here: "0" with the XML means a row matched the checksum for cusid,
    ''' and "-1" means there was no table or no row.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
        Try
            Dim StrRet(2) As String
            colParam = New Collection
            ' Values go into the collection in order, checksum first, then customer id.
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
    ''' Takes colnEntVar and ds as set by FuncGetXMLString from strXML. It pulls the menu id,
    ''' operation tag, browser language, user id and timestamp entries, passes them with the data to
    ''' FnBrValidation, and returns that call's array unchanged.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg)
            ' ds must hold at least one table at this point, or Tables(0) throws and the exception
            ' is rethrown.
            strTblName = ds.Tables(0).TableName
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            ' The validator receives ds serialized back to XML, not the incoming strXML string.
            strxmlstring = ObjTTdll.FnDSToXML(ds)
            StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, AllowOverride, ScrXmlCaption, strCrtdDtTime, strCrtdBy)
            Return StrLclRet
        Catch ex As Exception
            Throw ex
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
    ''' Returns "-1" with the XML in element 1 when the branch is found, otherwise "0".
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Dim StrLclRet(2) As String
        Try
            DSobj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)
            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)
            ' Both not-found paths return before element 1 is set, so it stays Nothing.
            If DSobj.Tables.Count = 0 Then
                StrLclRet(0) = "0"
                Return StrLclRet
            Else
                If DSobj.Tables(0).Rows.Count = 0 Then
                    StrLclRet(0) = "0"
                    Return StrLclRet
                Else
                    StrLclRet(0) = "-1"
                    StrLclRet(1) = ObjTTdll.FnDSToXML(DSobj)
                    Return StrLclRet
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Reserves an id from the sequence named by strPurpose. Element 0 is "-1" on every path that
    ''' returns, and element 1 holds the resulting id.
    ''' </summary>
    Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
        Dim StrLclRet(2) As String
        Try
            Dim oldID As String
            Dim NewID As String
            With objseq
                oldID = .GetCurrentValue(struniqueid, strPurpose, "")
                If oldID = "" Then
                    ' A blank current value is taken to mean the sequence has no value yet, so it
                    ' is initialized with the fixed arguments before GetNextValue runs.
                    .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000", "", "", "", "", "", 0, 0)
                End If
                ' GetNextValue runs before the comparison on both paths, and one of the
                ' SetNextValue calls below then sets the stored next value.
                NewID = .GetNextValue(struniqueid, strPurpose, "")
                StrLclRet(0) = "-1"
                ' When the caller's id equals the current value, the next value is set back to
                ' that id, which element 1 returns.
                If CusID = oldID Then
                    .SetNextValue(struniqueid, oldID, strPurpose, "", "")
                    ' Example: with a blank current value and a blank CusID, this branch matches
                    ' and returns "" in element 1.
                    StrLclRet(1) = oldID
                    Return StrLclRet
                Else
                    ' Example: current value "7", CusID "3", and GetNextValue returning "8" store
                    ' "8". Element 1 is then whatever GetCurrentValue reads back.
                    .SetNextValue(struniqueid, NewID, strPurpose, "", "")
                    StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose, "")
                    Return StrLclRet
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Adds a string column named ItmName to the first table and sets it in the first row. The
    ''' table needs at least one row, and Columns.Add throws if a column with that name already
    ''' exists.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0)(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
End Namespace
