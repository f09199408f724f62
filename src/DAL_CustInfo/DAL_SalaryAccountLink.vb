Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Xml
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW

Namespace DAL_CustInfo
Public Class DAL_SalaryAccountLink
    Inherits MarshalByRefObject
    Private DSObj As DataSet
    Private dsOM As DataSet = New DataSet
    Private strLang As String
    Dim p_Result As Integer
    Private intResult As Integer
    Private colParam As Collection
    Private colParamName As Collection
    Private ColnEntVar() As Collection
    Private strTName As String
    Dim StrErrMsg As String
    Dim XMLSchema As String
    Dim XMLCaption As String
    Private StrRet(2), StrLclRet(2) As String
    Dim strUnqID As String, strUsrID As String, strMnuID As String
    Dim strScrID As String, strLogDt As String, strOPRTN As String
    Dim P_CnStr As String                               'Object of CBS_Config.CBS_Config    
    Dim P_strType As String                             'Object of CBS_Config.CBS_Config    
    Dim strLogDtTime As String
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objdb As New DataAccess
    Dim objTxn As New DAComCon
    Dim objTTDepr As New FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objBConfg As New FRW.CBS_Config.CBS_Config
    Dim objUnAuth As New FRW.TTUnAuthorized.TTUnAuthorized
    Dim objbr As New BRValidation.ClsBRValidation

    Public Property ScrXmlSchema() As String
        Set(ByVal value As String)
            XMLSchema = value
        End Set
        Get
            ScrXmlSchema = XMLSchema
        End Get
    End Property
    Public Property ScrXmlCaption() As String
        Set(ByVal value As String)
            XMLCaption = value
        End Set
        Get
            ScrXmlCaption = XMLCaption
        End Get
    End Property
    ''' <summary>
    ''' Returns slot 0 as "-1" when PAY_sSalAcctExists reports Msg "-1" in its first row, and "0"
    ''' for any other Msg or when no row comes back. Values go to the procedure by position:
    ''' branch, employee, account type.
    ''' </summary>
    Public Function FnAcctExists(ByVal strUnqID As String, ByVal StrbrID As String, ByVal StrEmpID As String, ByVal straccType As String) As String()

        Dim StrLclRet(2) As String
        Try
            colParam = New Collection
            colParamName = New Collection

            colParamName.Add("@p_BrID")
            colParamName.Add("@p_EmpID")
            colParamName.Add("@p_AccType")

            colParam.Add(StrbrID)
            colParam.Add(StrEmpID)
            colParam.Add(straccType)

            DSObj = New DataSet
            DSObj = objTxn.FuncSPRtnDS(strUnqID, "PAY_sSalAcctExists", colParam)

            If DSObj.Tables.Count <> 0 Then
                If DSObj.Tables(0).Rows.Count <> 0 Then
                    If DSObj.Tables(0).Rows(0).Item("Msg") = "-1" Then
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
            Return StrLclRet

        Catch ex As Exception
            Throw
        End Try
    End Function

    '<summary>
    'Objective:    Set values in XML
    'Inputs   :   XML string, tag name and its value
    'Outputs  : Modified XML
    '<summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String

        Dim objDoc As New XmlDocument
        ' No external resources are resolved while the document loads.
        objDoc.XmlResolver = Nothing
        objDoc.LoadXml(XMLStr)
        Dim objNode As XmlElement

        ' Only the first element with this tag name changes. If none exists, objNode is Nothing
        ' and the next line throws.
        objNode = objDoc.GetElementsByTagName(TagName).Item(0)
        ' InnerXml parses value as markup, so a value with a bare '<' or '&' throws instead of
        ' being stored as text.
        objNode.InnerXml = value

        SetTagValue = objDoc.InnerXml

    End Function

    '<summary>
    'Objective:    Assign the value to the dataset
    'Inputs   : dataset, item name and item value as a string
    'Outputs  : Modified dataset with the less details for display purpose
    '<summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)

        Try
            ' Adding a column that already exists throws, so each item name can be assigned once
            ' per dataset.
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            ' Only the first row is set, so the table must have at least one row.
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try

    End Function

End Class
End Namespace
