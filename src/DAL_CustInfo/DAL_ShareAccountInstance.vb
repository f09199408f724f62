' Reads share account instance details for one branch, product and account through a stored
' procedure, and returns them as XML with a status flag. FuncCUS_sSelShrAccInst fills the
' class-level colParam and runs the procedure through the DAComCon helper. It then renames the
' resulting dataset and its first table, and converts the dataset with the StrManip helper.
' Results come back in the class-level StrRet array, so each call returns that same array
' instance.
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBS.DAL_THEMEPROCBS.clsTHEMEPROCBS
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports System.Data

Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBS.BRValidation

Namespace DAL_CustInfo
Public Class DAL_ShareAccountInstance
    Dim objDB As New DataAccess
    Dim objErr As New ErrorHandler
    Dim ObjTHEMEPROCBS As New DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim objtdll As New StrManip
    Dim objtxn As New DAComCon
    Dim objxml As New clsXMLMessage
    Dim objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN
    Dim StrRet(2) As String
    Dim DSObj, objds As DataSet
    Dim ds As New DataSet
    Dim colResult() As Collection
    Dim colParam As Collection
    Dim _ScrXmlSchema, _ScrXmlCaption As String
    Dim intResult As Integer
    Dim colnEntVar() As Collection
    Dim colparamname As Collection
    Dim StrLclRet(2) As String
    Dim strchanges, strxmlstring As String
    Dim dsby As DataSet
    Dim BusnsDt As String
    Dim objBr As New BRValidation.ClsBRValidation
    Dim StrRetValue As String
    Dim strMemType As String
    Dim strerrmsg As String = "<ERRMSG></ERRMSG>"

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
    ''' <summary>
    ''' Returns slot 0 as "-1" with the XML in slot 1 when the first table has rows. Otherwise it
    ''' returns "0" and leaves slot 1 unset by this call; for example, an account the procedure
    ''' finds no row for yields "0".
    ''' </summary>
    Public Function FuncCUS_sSelShrAccInst(ByVal uniqueid As String, ByVal strBrId As String, ByVal strPrdId As String, ByVal strAcctId As String) As String()
        Try
            colParam = New Collection
            colparamname = New Collection
            colparamname.Add("@P_BrID")
            colparamname.Add("@P_PrdID")
            colparamname.Add("@P_AcctID")
            ' Values go in branch, product, account order, and the procedure call receives only
            ' this collection.
            colParam.Add(strBrId)
            colParam.Add(strPrdId)
            colParam.Add(strAcctId)
            DSObj = New DataSet
            DSObj = objtxn.FuncSPRtnDS(uniqueid, "CUS_sSelShrAcctInst", colParam)
            DSObj.DataSetName = "DETAIL"
            DSObj.Tables(0).TableName = "CUS_tShrAcctMst"
            If DSObj.Tables.Count > 0 Then
                If DSObj.Tables(0).Rows.Count > 0 Then
                    StrRet(0) = "-1"
                    StrRet(1) = objtdll.FnDSToXML(DSObj)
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
    ''' Adds ItmName as a string column to the first table and sets its value on row 0. DSet must
    ''' already hold a table with at least one row, and the column name must not already exist, or
    ''' Columns.Add throws.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString()
        Catch ex As Exception
            Throw
        End Try
    End Function


End Class
End Namespace
