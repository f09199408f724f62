' Wraps stored procedures for interest demand, customer master lookups, checksum checks and branch
' names, plus customer ID sequencing, returning XML strings or small status arrays. Most methods
' fill the colParam field, run a procedure through the DAComCon helper into the DSobj field, and
' convert the result to XML with StrManip. colParam and DSobj are overwritten by every such call.
' FnCheckChildApprvl instead parses an incoming XML message and hands it to the business-rule
' validator, and FuncGenCusIDChk drives the sequence helper rather than a procedure. Status arrays
' use "-1" for rows found and "0" for none, except the checksum method, which reverses them.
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
    Public Class clsDAL_SSLInt


#Region "Declarations"
        Private objTDll As New StrManip
        Private P_strType As String
        Private P_cnStr As String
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
        Dim strscreen, strCrtdBy, strTblName, strxmlstring As String
        Dim objTHEMEPROCBSGEN As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN
        Dim dss, dsby, objdss As DataSet
        Private colParam, colparamname As Collection
        Dim ds As New DataSet
        ''' <summary>
        ''' Sequence helper, used only by FuncGenCusIDChk.
        ''' </summary>
        Private objseq As New DAComCon_SeqCreator
        Dim strlang As String
        Dim StrRet(2) As String
        Dim mode As String
        Private objBr As New BRValidation.ClsBRValidation
        Dim strCrtdDtTime As String
        Dim _ScrXmlCaption As String
#End Region

#Region "Check To  Execute SSL Interest demand"

        ''' <summary>
        ''' Returns "-1" with the check's rows as XML in slot 1 when rows come back, otherwise "0".
        ''' The local StrRet shadows the field, so each call gets a fresh array.
        ''' </summary>
        Public Function FnCheckSSLDmd(ByVal uniqueid As String, ByVal srtdate As String, ByVal Month As String, ByVal Year As Integer) As String()
            Dim StrRet(2) As String
            Try
                colParam = New Collection
                ' Values go in start date, month, year order, and Year is added as an Integer, not
                ' a string.
                colParam.Add(srtdate)
                colParam.Add(Month)
                colParam.Add(Year)

                DSobj = New DataSet
                DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sChkSSLDmd", colParam)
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

#End Region


#Region "Execute SL Interest demand"
        ''' <summary>
        ''' Runs the demand procedure first and then the check procedure, reusing the same colParam.
        ''' The status and XML come only from the second call's dataset.
        ''' </summary>
        Public Function FnExecSSLDmd(ByVal uniqueid As String, ByVal srtdate As String, ByVal Month As String, ByVal Year As Integer) As String()
            Dim StrRet(2) As String
            Try
                colParam = New Collection
                colParam.Add(srtdate)
                colParam.Add(Month)
                colParam.Add(Year)
                DSobj = New DataSet
                DSobj = objTxn.FuncSPRtnDS(uniqueid, "SAM_sSSLIntDmnd", colParam)
                Dim tblCount As New DataSet
                tblCount = objTxn.FuncSPRtnDS(uniqueid, "SAM_sChkIntDmnd", colParam)
                ' For example, if the check returns one table with two rows, the result is "-1"
                ' plus that XML; an empty table or no table gives "0".
                If tblCount.Tables.Count > 0 Then
                    If tblCount.Tables(0).Rows.Count > 0 Then
                        StrRet(0) = "-1"
                        StrRet(1) = objTDll.FnDSToXML(tblCount)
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
#End Region


#Region "Customer Master Select"

        ''' <summary>
        ''' Returns the XML directly, with no status slot.
        ''' </summary>
        Public Function FuncCUS_sSelCusDetl(ByVal uniqueid As String, ByVal strBrId As String, ByVal strCusId As String) As String
            Try
                colParam = New Collection

                colParam.Add(strBrId)
                colParam.Add(strCusId)
                DSobj = New DataSet
                DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCusDetl", colParam)

                ' Naming Tables(0) through Tables(5) requires at least six result sets whenever
                ' the procedure returns any. With none, the empty dataset is converted under its
                ' default names.
                If DSobj.Tables.Count <> 0 Then
                    DSobj.DataSetName = "DETAIL"
                    DSobj.Tables(0).TableName = "CUS_tCusMst"
                    DSobj.Tables(1).TableName = "CUS_tDependentDetl"
                    DSobj.Tables(2).TableName = "CUS_tMemSubmittedId"
                    DSobj.Tables(3).TableName = "CUS_tShrAcctMst"
                    DSobj.Tables(4).TableName = "TBLCONTROL"
                    DSobj.Tables(5).TableName = "CUS_tAcctCharges"
                End If

                Return ObjTTdll.FnDSToXML(DSobj)

            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Reverses the usual status: "0" with the rows as XML when the checksum lookup returns
        ''' rows, and "-1" when it returns none.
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
#End Region
        ''' <summary>
        ''' Picks the screen, operation, language, user and date-time values out of the parsed
        ''' entity collection and re-serialises the parsed dataset. It then returns the
        ''' business-rule validator's array unchanged.
        ''' </summary>
        Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()

            ' The lines below read colnEntVar and ds after this call, so the message must leave at
            ' least one table in ds.
            objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg)
            strTblName = ds.Tables(0).TableName
            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, evMnuId)
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, evOprtnTag)
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, evUsrBrwLang)
            strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, evUsrId)
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, evDateTime)
            ' The validator receives this re-serialised XML rather than strXML itself.
            strxmlstring = ObjTTdll.FnDSToXML(ds)
            ' ScrXmlCaption here is the optional parameter, empty unless given, and AllowOverride
            ' is passed through unchanged.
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


#Region "Validate Branch Name"
        'Get the BranchName From Master Table
        Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
            ' Uses a local array per call: slot 0 is "-1" with the branch rows as XML when found,
            ' otherwise "0". For example, an unknown branch ID yields "0" with slot 1 left
            ' Nothing.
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
        ''' Returns the customer ID to use for strPurpose from the sequence helper, with slot 0
        ''' always "-1" unless an exception is thrown.
        ''' </summary>
        Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
            Dim StrLclRet(2) As String
            Try
                With objseq
                    Dim strCurValue As String = .GetCurrentValue(struniqueid, strPurpose, "")
                    ' An empty current value leads to initialising the sequence before the next
                    ' value is requested. strCurValue is not re-read afterwards, so on that call
                    ' it stays empty.
                    If strCurValue = "" Then
                        .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000", "", "", "", "", "", 0, 0)
                    End If
                    Dim strNextValue As String = .GetNextValue(struniqueid, strPurpose, "")
                    StrLclRet(0) = "-1"
                    ' If the caller's ID equals the current value, SetNextValue receives that
                    ' current value and it is returned. Otherwise the fetched next value is
                    ' stored, and the result is whatever the helper reports as current afterwards.
                    ' For example, with current "7" and CusID "7", the result is "7".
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

        ''' <summary>
        ''' Adds a string column named ItmName to the first table and fills it on row 0. It needs a
        ''' table with a row, and a repeated name makes Columns.Add throw.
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
