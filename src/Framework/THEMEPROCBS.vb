Imports System.IO
Imports TTDataAccess.FRW.TTDataAccess

Namespace Global.THEMEPROCBS.DAL_THEMEPROCBS

    ''' <summary>The DAL's settings, and the names of the request message's entity values.</summary>
    Public Class clsTHEMEPROCBS
        Public Const evMnuId As String = "evMnuId"
        Public Const evOprtnTag As String = "evOprtnTag"
        Public Const evUsrBrwLang As String = "evUsrBrwLang"
        Public Const evUsrId As String = "evUsrId"
        Public Const evDateTime As String = "evDateTime"

        Public Function GetCnStr() As String
            Return New THEMEPROCBSFRW.FRW.CBS_Config.CBS_Config().GetCnStr()
        End Function

        Public Function GetDBType() As String
            Return New THEMEPROCBSFRW.FRW.CBS_Config.CBS_Config().GetDBType()
        End Function
    End Class

End Namespace

Namespace Global.THEMEPROCBS.THEMEPROCBSGEN

    Public Class clsTHEMEPROCBSGEN
        ''' <summary>The entity value of that name from clsXMLMessage.FuncGetXMLString, or "".</summary>
        Public Function FnRtnEntColValue(ByVal Coln() As Collection, ByVal strKey As String) As String
            If Coln Is Nothing OrElse Not Coln(0).Contains(strKey) Then Return ""
            Return CStr(Coln(0)(strKey))
        End Function
    End Class

End Namespace

Namespace Global.THEMEPROCBS.BRValidation

    ''' <summary>
    ''' A screen's business rules, held in SYS_tBRRule with their messages in SYS_tBRRuleMsg:
    ''' REQ (the field has a value) and NUM (the field, where given, is a number). The rules of
    ''' the screen for the operation are applied to every row of the data.
    ''' </summary>
    Public Class ClsBRValidation
        Private ReadOnly objTxn As New DAComCon()

        ''' <summary>
        ''' (0) "-1" when every rule holds, overridable ones counting as holding when
        ''' blnAllowOverride is set, else "0"; (1) a &lt;ERRMSG&gt; element for each failure, in
        ''' the user's language.
        ''' </summary>
        Public Function FnBrValidation(ByVal strScreen As String, ByVal strXML As String, ByVal strMode As String, ByVal strUniqueId As String,
                                       ByVal strLang As String, ByVal blnAllowOverride As Boolean, ByVal strCaption As String,
                                       ByVal strDateTime As String, ByVal strUser As String, ByVal ParamArray arrUnused() As Object) As String()
            Dim colParam As New Collection()
            colParam.Add(strScreen)
            colParam.Add(strMode)
            colParam.Add(strLang)
            Dim rules = objTxn.FuncSPRtnDS(strUniqueId, "SYS_sBRRuleSelect", colParam).Tables(0)
            Dim data As New DataSet()
            data.ReadXml(New StringReader(strXML))

            Dim errors As New Text.StringBuilder()
            For Each table As DataTable In data.Tables
                For Each row As DataRow In table.Rows
                    For Each rule As DataRow In rules.Rows
                        If blnAllowOverride AndAlso CBool(rule("Overridable")) Then Continue For
                        Dim field = CStr(rule("FieldName"))
                        Dim value = If(table.Columns.Contains(field) AndAlso Not row.IsNull(field), CStr(row(field)).Trim(), "")
                        Dim holds = If(CStr(rule("RuleType")) = "NUM", value = "" OrElse IsNumeric(value), value <> "")
                        If Not holds Then
                            errors.Append("<ERRMSG>" & Security.SecurityElement.Escape(If(strCaption = "", "", strCaption & ": ") & CStr(rule("ErrMsg"))) & "</ERRMSG>")
                        End If
                    Next
                Next
            Next
            Dim strRet(2) As String
            strRet(0) = If(errors.Length = 0, "-1", "0")
            strRet(1) = errors.ToString()
            Return strRet
        End Function
    End Class

End Namespace
