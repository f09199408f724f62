' Declares four data-access classes with identical shape. Each is remotable through
' MarshalByRefObject and creates its own configuration, XML, string-manipulation, data-access,
' transaction and business-rule helpers at construction. FnInitComp is the behavior they share: it
' copies the connection string and database type from the configuration helper into fields and
' swaps objdb for a new DataAccess carrying that type, so it belongs before any use of objdb. The
' ScrXmlSchema and ScrXmlCaption properties only store and return strings. No instance shares
' state with another, since every helper is a per-object field.
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.CBS_Config
Imports TTDataAccess.FRW.TTDataAccess
Imports System.DateTime
Imports WELNONOFRW
Imports WELNONO.WELNONOGEN
Namespace DAL_CustInfo


''' <summary>
''' A remote caller holds a proxy, so values such as P_CnStr persist on the server-side object
''' between calls.
''' </summary>
Public Class DAL_PrefInv
    Inherits MarshalByRefObject

    Dim P_CnStr As String
    Dim P_strType As String
    Dim p_Result As Integer
    Dim dataread As SqlClient.SqlDataReader
    Dim intResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim intRet As Integer
    Dim DSObj As DataSet
    Dim colParam As Collection
    Dim colparamName As Collection
    Dim cnSQL As New SqlClient.SqlConnection()
    Dim Coln() As Collection
    Dim DS As New DataSet()
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    ''' <summary>
    ''' Starts as an empty ERRMSG XML element rather than Nothing.
    ''' </summary>
    Dim strerrmsg As String = "<ERRMSG></ERRMSG>"
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objbr As New WELNONO.BRValidation.ClsBRValidation
    ''' <summary>
    ''' Returns Nothing, since it has neither a return type nor a Return; its effect lies in the
    ''' field updates. Exceptions from the configuration helper are rethrown with their original
    ''' stack.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType ' TTDatabase/utddatabasetype
            ' The instance built by the field initializer is replaced here, and any settings it
            ' carried are not copied to the new one.
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objdb.propDBType = P_strType
        Catch ex As Exception
            Throw
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Plain backing-field property; values are not checked.
    ''' </summary>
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
End Class
''' <summary>
''' Same members and initialization as DAL_PrefInv, with FnInitComp grouped under a region.
''' </summary>
Public Class DAL_OthBnkAcct
    Inherits MarshalByRefObject

    Dim P_CnStr As String
    Dim P_strType As String
    Dim p_Result As Integer
    Dim dataread As SqlClient.SqlDataReader
    Dim intResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim intRet As Integer
    Dim DSObj As DataSet
    Dim colParam As Collection
    Dim colparamName As Collection
    Dim cnSQL As New SqlClient.SqlConnection()
    Dim Coln() As Collection
    Dim DS As New DataSet()
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim strerrmsg As String = "<ERRMSG></ERRMSG>"
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objbr As New WELNONO.BRValidation.ClsBRValidation
#Region "Functional Components"

    ''' <summary>
    ''' Each call rereads configuration and creates a fresh DataAccess.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType ' TTDatabase/utddatabasetype
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objdb.propDBType = P_strType
        Catch ex As Exception
            Throw
        Finally

        End Try
    End Function

#End Region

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

End Class
''' <summary>
''' Structured exactly like DAL_PrefInv; the two classes differ only in name.
''' </summary>
Public Class DAL_SrcofExpenses
    Inherits MarshalByRefObject

    Dim P_CnStr As String
    Dim P_strType As String
    Dim p_Result As Integer
    Dim dataread As SqlClient.SqlDataReader
    Dim intResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim intRet As Integer
    Dim DSObj As DataSet
    Dim colParam As Collection
    Dim colparamName As Collection
    Dim cnSQL As New SqlClient.SqlConnection()
    Dim Coln() As Collection
    Dim DS As New DataSet()
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim strerrmsg As String = "<ERRMSG></ERRMSG>"
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objbr As New WELNONO.BRValidation.ClsBRValidation

    ''' <summary>
    ''' Must run before objdb is relied on, because only here does objdb receive the configured
    ''' database type.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType ' TTDatabase/utddatabasetype
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objdb.propDBType = P_strType
        Catch ex As Exception
            Throw
        Finally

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

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

End Class
''' <summary>
''' Another copy of the same layout. strerrmsg is declared before _ScrXmlCaption here, which has no
''' effect on behavior.
''' </summary>
Public Class DAL_SrcofIncome
    Inherits MarshalByRefObject

    Dim P_CnStr As String
    Dim P_strType As String
    Dim p_Result As Integer
    Dim dataread As SqlClient.SqlDataReader
    Dim intResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim intRet As Integer
    Dim DSObj As DataSet
    Dim colParam As Collection
    Dim colparamName As Collection
    Dim cnSQL As New SqlClient.SqlConnection()
    Dim Coln() As Collection
    Dim DS As New DataSet()
    Private _ScrXmlSchema As String
    Dim strerrmsg As String = "<ERRMSG></ERRMSG>"
    Private _ScrXmlCaption As String
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objbr As New WELNONO.BRValidation.ClsBRValidation
#Region "Functional Components"

    ''' <summary>
    ''' Same sequence as the other classes: connection string, then database type, then a new
    ''' DataAccess given that type.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType ' TTDatabase/utddatabasetype
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objdb.propDBType = P_strType
        Catch ex As Exception
            Throw
        Finally

        End Try
    End Function

#End Region

    ''' <summary>
    ''' Stores the schema string as given; an empty or Nothing value is accepted.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Like ScrXmlSchema, a pass-through property with no side effects.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

End Class
End Namespace
