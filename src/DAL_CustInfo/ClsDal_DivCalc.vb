' Fetches customer detail and checksum lookups and runs business-rule validation on submitted
' screen XML. Each lookup resets the shared colParam collection with positional arguments, runs
' one stored procedure through objTxn.FuncSPRtnDS, and converts the returned DataSet to XML with
' StrManip.FnDSToXML. FnCheckChildApprvl works the other way round: it parses incoming XML into
' the entity collection and DS fields, reads user and screen values from them, and hands a
' re-serialized copy to ClsBRValidation. Every function's Catch rethrows the original exception
' unchanged.
Imports System.Data.SqlClient
Imports System
Imports System.Data.OleDb
Imports THEMEPROCBSFRW
Namespace DAL_CustInfo

''' <summary>
''' Deriving from MarshalByRefObject lets remote callers hold the instance by reference, so all
''' calls through one reference share the fields below.
''' </summary>
Public Class ClsDal_DivCalc
    Inherits MarshalByRefObject

#Region "Variable Declaration"
    Dim P_CnStr, P_strType As String
    Dim p_Result As Integer
    Private dataread As SqlDataReader
    Dim intResult As Integer
    Dim StrRet(2) As String, StrLclRet(2) As String
    Dim intRet As Integer
    Dim DSObj As DataSet
    ''' <summary>
    ''' Each lookup builds a new colParam, and the stored procedure takes its items by position, so
    ''' the order of the Add calls is the order of the procedure's arguments.
    ''' </summary>
    Dim colParam, colparamName As Collection
    Dim cnSQL As New SqlConnection
    Dim Coln() As Collection
    Dim DS As New DataSet, dsRtn As New DataSet
    Private _ScrXmlSchema As String
    ''' <summary>
    ''' Starts as an empty ERRMSG element and is passed to FuncGetXMLString in FnCheckChildApprvl as
    ''' its error-message argument.
    ''' </summary>
    Private strerrmsg As String = "<ERRMSG></ERRMSG>"
    Private _ScrXmlCaption As String
    Dim objBConfg As New FRW.CBS_Config.CBS_Config
    'xml class object declared
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objTheDll As New FRW.TTDeveloper.StrManip
    Dim ObjTTdll As New FRW.TTDeveloper.StrManip
    Dim objTDll As New FRW.TTDeveloper.StrManip

    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objxml As New FRW.TTXMLMessage.clsXMLMessage

    Dim objbr As New BRValidation.ClsBRValidation
#End Region

    Private ColnEntVar() As Collection
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Private objTHEMEPROCBSGEN As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Dim strlang As String
    Dim mode As String
    Private strCrtdDtTime As String
    Private StrRetValue As String

#Region "Constructor_Destructor"
    ''' <summary>
    ''' Reads the connection string and database type from CBS_Config and gives a new DataAccess
    ''' object that type. The function declares no return type and returns Nothing; any
    ''' configuration failure is rethrown.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr()
            P_strType = objBConfg.GetDBType
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objdb.propDBType = P_strType
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
#End Region

#Region "Function to FuncCUS_sSelCusDetl "
    ''' <summary>
    ''' Only strBrId is sent to Cus_sDivCalcHis. If the procedure returns any table it must return
    ''' at least seven, or the renaming below throws IndexOutOfRangeException. Like its twins, it
    ''' returns the set as XML.
    ''' </summary>
    Public Function FuncCUS_sSelCusDetl(ByVal strUnqID As String, ByVal strBrId As String, _
                                        ByVal strPrdId As String) As String
        Try
            Dim objSTMan As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
            colParam = New Collection
            colParam.Add(strBrId)
            DSObj = New DataSet
            DSObj = objTxn.FuncSPRtnDS(strUnqID, "Cus_sDivCalcHis", colParam)
            ' When the procedure returns no tables, the renaming is skipped and the empty set is
            ' still serialized, so the caller gets XML rather than an exception.
            If DSObj.Tables.Count <> 0 Then
                DSObj.DataSetName = "DETAIL"
                DSObj.Tables(0).TableName = "CUS_tCusMst"
                DSObj.Tables(1).TableName = "CUS_tDependentDetl"
                DSObj.Tables(2).TableName = "CUS_tMemSubmittedId"
                DSObj.Tables(3).TableName = "CUS_tShrAcctMst"
                DSObj.Tables(4).TableName = "TBLCONTROL"
                DSObj.Tables(5).TableName = "Cus_tDivcalc"
                DSObj.Tables(6).TableName = "Cus_tDivcalc_h"

            End If
            Return objSTMan.FnDSToXML(DSObj)
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Parses strXML, takes the menu, operation tag, language, user and date-time entity values
    ''' from it, and passes them with the table data to FnBrValidation. The validator's string array
    ''' is returned unchanged.
    ''' </summary>
    Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
        Try
            objxml.FuncGetXMLString(strXML, ColnEntVar, DS, strerrmsg)
            ' The parse must produce at least one table, or this index throws.
            strTblName = DS.Tables(0).TableName
            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            ' Validation receives XML rebuilt from the parsed DataSet, not the original strXML.
            strxmlstring = ObjTTdll.FnDSToXML(DS)
            StrLclRet = objbr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, AllowOverride, ScrXmlCaption, strCrtdDtTime, strCrtdBy)
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#Region "ScrXmlSchema"
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
#End Region

#Region "ScrXmlCaption"
    Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
#End Region


#Region "Function to FuncCUS_sSelCheckSum "
    ''' <summary>
    ''' Sends the checksum and then the customer id to CUS_sSelCheckSum and returns a three-element
    ''' array.
    ''' </summary>
    Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, _
    ByVal cusid As String) As String()

        Try

            Dim strlclResult(2) As String
            colparamName = New Collection
            colParam = New Collection
            colParam.Add(StrCheckSum)
            colParam.Add(cusid)
            DSObj = New DataSet
            DSObj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
            ' Only the first table's row count decides the status, but the whole set is
            ' serialized. With one matching row the result is {"0", xml, Nothing}. With no tables
            ' or an empty first table it is {"-1", Nothing, Nothing}.
            If DSObj.Tables.Count > 0 Then
                If DSObj.Tables(0).Rows.Count > 0 Then
                    strlclResult(0) = "0"
                    strlclResult(1) = ObjTTdll.FnDSToXML(DSObj)

                Else
                    strlclResult(0) = "-1"
                End If
            Else
                strlclResult(0) = "-1"
            End If
            Return strlclResult

        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

End Class
End Namespace
