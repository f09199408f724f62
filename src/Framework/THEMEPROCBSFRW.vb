Imports System.IO
Imports System.Xml
Imports TTDataAccess.FRW.TTDataAccess

Namespace Global.THEMEPROCBSFRW.FRW.CBS_Config

    ''' <summary>The settings of the host program's configuration file (appSettings).</summary>
    Public Class CBS_Config
        Public Function GetCnStr() As String
            Return System.Configuration.ConfigurationManager.AppSettings("CnStr")
        End Function

        Public Function GetDBType() As String
            Return System.Configuration.ConfigurationManager.AppSettings("DBType")
        End Function
    End Class

End Namespace

Namespace Global.THEMEPROCBSFRW.FRW.TTDeveloper

    Public Class StrManip
        ''' <summary>The set as XML, its text escaped as XML does.</summary>
        Public Function FnDSToXML(ByVal ds As DataSet) As String
            Return ds.GetXml()
        End Function
    End Class

End Namespace

Namespace Global.THEMEPROCBSFRW.FRW.TTXMLMessage

    ''' <summary>
    ''' The request message: &lt;Message&gt;&lt;Entity&gt;&lt;evUsrId&gt;U1&lt;/evUsrId&gt;...&lt;/Entity&gt;&lt;Data&gt;
    ''' the data set's XML &lt;/Data&gt;&lt;/Message&gt;. Its entity values go into Coln(0), keyed by
    ''' name, with their names in order in Coln(1).
    ''' </summary>
    Public Class clsXMLMessage
        ''' <summary>-1 when the message was read, else 0 with the reason in strErrMsg.</summary>
        Public Function FuncGetXMLString(ByVal strXML As String, ByRef Coln() As Collection, ByRef DS As DataSet, ByRef strErrMsg As String, Optional ByVal strUnused As String = "") As Integer
            Coln = {New Collection(), New Collection()}
            DS = New DataSet()
            strErrMsg = ""
            Try
                Dim doc As New XmlDocument()
                doc.LoadXml(strXML)
                Dim entity = doc.SelectSingleNode("/Message/Entity")
                If entity IsNot Nothing Then
                    For Each node As XmlNode In entity.ChildNodes
                        If node.NodeType <> XmlNodeType.Element OrElse Coln(0).Contains(node.Name) Then Continue For
                        Coln(0).Add(node.InnerText, node.Name)
                        Coln(1).Add(node.Name)
                    Next
                End If
                Dim data = doc.SelectSingleNode("/Message/Data/*")
                If data IsNot Nothing Then DS.ReadXml(New StringReader(data.OuterXml))
                Return -1
            Catch ex As XmlException
                strErrMsg = ex.Message
                Return 0
            End Try
        End Function

        Public Function FuncSetXMLString(ByVal Coln() As Collection, ByVal DS As DataSet, ByRef strErrMsg As String) As String
            strErrMsg = ""
            Dim entity As New Text.StringBuilder()
            If Coln IsNot Nothing Then
                For Each name As String In Coln(1)
                    entity.Append("<" & name & ">" & Security.SecurityElement.Escape(CStr(Coln(0)(name))) & "</" & name & ">")
                Next
            End If
            Return "<Message><Entity>" & entity.ToString() & "</Entity><Data>" & If(DS Is Nothing, "", New TTDeveloper.StrManip().FnDSToXML(DS)) & "</Data></Message>"
        End Function
    End Class

End Namespace

Namespace Global.THEMEPROCBSFRW.FRW.TTErrorHandler
    Public Class ErrorHandler
    End Class
End Namespace

Namespace Global.THEMEPROCBSFRW.FRW.TTUnAuthorized
    Public Class TTUnAuthorized
    End Class
End Namespace

Namespace Global.THEMEPROCBSFRW.FRW.TTSeqCreator

    ''' <summary>
    ''' Named number sequences (one per purpose), kept in the table SYS_tSeqCreator and read and
    ''' written through the caller's connection. A sequence starts at its start value, moves by
    ''' its step, and goes no further than its limit.
    ''' </summary>
    Public Class DAComCon_SeqCreator
        Private ReadOnly objTxn As New DAComCon()

        ''' <summary>The purpose's current value, or "" when it has no sequence.</summary>
        Public Function GetCurrentValue(ByVal strUniqueId As String, ByVal strPurpose As String, Optional ByVal strUnused As String = "") As String
            Dim seq = FnSeqRow(strUniqueId, strPurpose)
            Return If(seq Is Nothing, "", seq("CurrentValue").ToString())
        End Function

        ''' <summary>Sets the purpose up so that its first next value is decStart.</summary>
        Public Sub InitializeSeqProperties(ByVal strUniqueId As String, ByVal strPurpose As String, ByVal decStart As Decimal, ByVal decStep As Decimal, ByVal strLimit As String, ByVal ParamArray arrUnused() As Object)
            Dim colParam As New Collection()
            colParam.Add(strPurpose)
            colParam.Add(decStart - decStep)
            colParam.Add(decStep)
            colParam.Add(strLimit)
            objTxn.FuncSPRtnDS(strUniqueId, "SYS_sSeqInitialize", colParam)
        End Sub

        ''' <summary>The current value plus the step; nothing is stored.</summary>
        Public Function GetNextValue(ByVal strUniqueId As String, ByVal strPurpose As String, Optional ByVal strUnused As String = "") As String
            Dim seq = FnSeqRow(strUniqueId, strPurpose)
            If seq Is Nothing Then Throw New InvalidOperationException("No sequence is set up for '" & strPurpose & "'.")
            Dim decNext As Decimal = CDec(seq("CurrentValue")) + CDec(seq("StepValue"))
            If decNext > CDec(seq("LimitValue")) Then Throw New InvalidOperationException("The sequence for '" & strPurpose & "' has reached its limit.")
            Return decNext.ToString()
        End Function

        ''' <summary>Stores the value as the purpose's current one.</summary>
        Public Sub SetNextValue(ByVal strUniqueId As String, ByVal strValue As String, ByVal strPurpose As String, ByVal ParamArray arrUnused() As Object)
            Dim colParam As New Collection()
            colParam.Add(strPurpose)
            colParam.Add(strValue)
            objTxn.FuncSPRtnDS(strUniqueId, "SYS_sSeqSetValue", colParam)
        End Sub

        Private Function FnSeqRow(ByVal strUniqueId As String, ByVal strPurpose As String) As DataRow
            Dim colParam As New Collection()
            colParam.Add(strPurpose)
            Dim ds = objTxn.FuncSPRtnDS(strUniqueId, "SYS_sSeqSelect", colParam)
            Return If(ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0, ds.Tables(0).Rows(0), Nothing)
        End Function
    End Class

    Public Class clsDAL_SeqCreator
        Inherits DAComCon_SeqCreator
    End Class

End Namespace
