' Holds the per-instance state of a customer tax deduction data layer: helper objects for strings,
' XML messages, data access and general routines, working datasets, parameter collections, result
' arrays and screen values such as creator, table name and mode. Most helper objects are created
' with New as each instance is built, while objSeq, DSObj and ds start as Nothing. The only public
' member is a property that stores and returns a schema string through the XMLSchema field.
' Inheriting MarshalByRefObject lets callers in another application domain use an instance by
' reference.
Imports System.Configuration.ConfigurationManager
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.CBS_Config
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTSeqCreator
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Data.DataSet
Namespace CustInfo.DAL
    Public Class DAL_Cus_TaxDeduction
        Inherits MarshalByRefObject
        Dim objTDll As New StrManip
        Dim objBnkSys As New clsTHEMEPROCBS
        Dim objTxn As New DAComCon
        Dim objTTDepr As New StrManip
        Dim objTheDll As New StrManip
        Dim objSeq As clsDAL_SeqCreator
        Dim objXMLMsg As New clsXMLMessage
        Dim objbnksysgen As New clsTHEMEPROCBSGEN
        Dim DSObj As DataSet
        Dim ds As DataSet
        Dim colResult() As Collection
        Dim colParam As Collection
        Dim colParamName As Collection
        Dim colnEntVar() As Collection
        Dim intResult As Integer
        Dim p_Result As Integer
        Dim StrRet(2) As String
        Dim StrLclRet(2) As String
        Dim StrErrMsg As String
        Dim XMLSchema As String
        Dim dsup As New DataSet
        Dim strxml As String
        Dim strscreen As String
        Dim strCrtdBy As String
        Dim strCrtdDtTime As String
        Dim strTblName As String
        Dim strxmlstring As String
        Dim mode As String
        Dim dsDep As New DataSet
        Dim strlang As String
        ''' <summary>
        ''' Stores the value as given with no check, so a read before any set returns Nothing.
        ''' </summary>
        Public Property ScrXmlSchema() As String
            Get
                Return XMLSchema
            End Get
            Set(ByVal value As String)
                XMLSchema = value
            End Set
        End Property
        Dim dss As DataSet
        Dim dsby As DataSet
        Dim objdss As DataSet
        Dim StrRetValue As String

    End Class
End Namespace
