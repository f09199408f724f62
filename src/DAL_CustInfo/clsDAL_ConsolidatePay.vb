' Wraps stored-procedure calls for customer and payment screens. Each call goes through
' objTxn.FuncSPRtnDS with a session id and an ordered parameter collection, and the DataSet it
' returns is turned into an XML string by FnDSToXML. Some methods return only that XML; others
' return a three-slot string array whose slot 0 is a status code and slot 1 holds data, and the
' code meaning "found" differs between methods. Further methods pass a screen's XML to
' business-rule validation or keep a customer-id sequence through objseq. DSobj, colParam and the
' other working fields are instance-wide, and each call overwrites them, so one instance serves
' one call at a time.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports THEMEPROCBS.DAL_THEMEPROCBS

Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTErrorHandler

Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTUnAuthorized
Imports THEMEPROCBSFRW.FRW.TTSeqCreator
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports System.Xml

Namespace DAL_CustInfo
    Public Class clsDAL_ConsolidatePay
        Dim P_strType, P_cnStr As String
        Dim ObjTHEMEPROCBS As New DAL_THEMEPROCBS.clsTHEMEPROCBS
        Dim cnSQL As New SqlConnection
        Dim cnOLE As New OleDb.OleDbConnection
        Dim objErr As New THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler
        Dim drSqlRead As SqlDataReader
        Dim droleRead As OleDb.OleDbDataReader
        Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Dim DSobj As DataSet
        Dim colResult() As Collection
        Private _ScrXmlSchema As String
        Dim ObjTTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Dim StrRetValue As String
        Dim colnEntVar() As Collection
        Dim Result As Integer
        Dim strerrmsg As String
        Dim objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
        Dim StrLclRet(2), StrLclRtn(2) As String
        Dim intResult As Integer
        Dim dsup As New DataSet
        Dim strscreen, strCrtdBy, strTblName, strxmlstring As String
        Dim objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
        Dim dss, dsby, objdss As DataSet
        Dim colParam As Collection
        Dim colparamname As Collection
        Dim ds As New DataSet
        ''' <summary>
        ''' Sequence helper that FuncGenCusIDChk uses to read, start and advance a sequence named by
        ''' a purpose string.
        ''' </summary>
        Dim objseq As New THEMEPROCBSFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
        Dim strlang As String
        Dim StrRet(2) As String
        Dim mode As String
        Dim objBr As New WELNONO.BRValidation.ClsBRValidation
        Dim strCrtdDtTime As String
        Dim _ScrXmlCaption As String

#Region "Forms Functions"

        ''' <summary>
        ''' Passes only the session id to the procedure, with no parameters, and returns the whole
        ''' result as XML.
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

        Public Function FuncCUS_sSelCusDetl(ByVal uniqueid As String, ByVal strBrId As String, ByVal strCusId As String) As String
            Try
                ' Parameters are passed by position, branch id first and customer id second.
                colParam = New Collection
                colParam.Add(strBrId)
                colParam.Add(strCusId)


                DSobj = New DataSet
                DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCusDetl", colParam)


                ' When any table comes back, all six tables are renamed, so a result with one to
                ' five tables throws on the missing index. A result with no tables goes to
                ' FnDSToXML with no names set.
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
        ''' Returns status "0" with the XML in slot 1 when the first table has rows, and "-1" when
        ''' the first table is empty or no tables come back; slot 1 is then Nothing and slot 2 is
        ''' never set.
        ''' </summary>
        Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
            Try
                Dim StrLclRet(2) As String
                colParam = New Collection
                colParam.Add(StrCheckSum)
                colParam.Add(cusid)


                DSobj = New DataSet
                DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)

                If DSobj.Tables.Count > 0 Then
                    If DSobj.Tables(0).Rows.Count > 0 Then
                        StrLclRet(0) = "0"
                        StrLclRet(1) = ObjTTdll.FnDSToXML(DSobj)
                    Else
                        StrLclRet(0) = "-1"

                    End If
                Else
                    StrLclRet(0) = "-1"
                End If
                Return StrLclRet
            Catch ex As Exception
                Throw
            End Try
        End Function

        Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
            Try
                ' objxml.FuncGetXMLString fills colnEntVar with entity values and ds with the
                ' screen data, and the lines below read both, so this call must come first. ds
                ' must contain at least one table.
                objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg)
                strTblName = ds.Tables(0).TableName
                strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
                mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
                strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
                strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
                strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
                strxmlstring = ObjTTdll.FnDSToXML(ds)

                ' The validator receives the menu id, the data re-serialised as XML, the operation
                ' tag, the session id, the language, the override flag, the caption, and the
                ' date-time and user id from the message. Its result array is stored in the shared
                ' StrLclRet field and then returned.
                StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, AllowOverride, ScrXmlCaption, strCrtdDtTime, strCrtdBy)
                Return StrLclRet
            Catch ex As Exception
                Throw
            End Try
        End Function


        Public Property ScrXmlSchema() As String
            Get
                ScrXmlSchema = _ScrXmlSchema
            End Get
            Set(ByVal value As String)
                _ScrXmlSchema = value
            End Set
        End Property

        ''' <summary>
        ''' Uses codes opposite to FuncCUS_sSelCheckSum: "-1" means a branch row was found and slot
        ''' 1 holds its XML, and "0" means no row or no table.
        ''' </summary>
        Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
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

        Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
            Dim StrLclRet(2) As String
            Try
                With objseq
                    Dim CurrNo As String
                    Dim NextNo As String
                    CurrNo = .GetCurrentValue(struniqueid, strPurpose, "")
                    ' An empty current value means the sequence for strPurpose does not exist yet,
                    ' so it is created with the fixed arguments shown. CurrNo stays "", so a
                    ' non-empty CusID then takes the Else branch.
                    If CurrNo = "" Then

                        .InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000", "", "", "", "", "", 0, 0)
                    End If

                    ' NextNo is fetched before the comparison, so both branches below work from
                    ' the same value.
                    NextNo = .GetNextValue(struniqueid, strPurpose, "")

                    ' Slot 0 is "-1" on every path that returns normally.
                    StrLclRet(0) = "-1"
                    ' If the caller's id equals the current value, CurrNo is stored back and
                    ' returned. For example, CusID "100005" with current value "100005" returns
                    ' "100005".
                    If CusID = CurrNo Then

                        .SetNextValue(struniqueid, CurrNo, strPurpose, "", "")
                        StrLclRet(1) = CurrNo
                        Return StrLclRet
                    Else

                        .SetNextValue(struniqueid, NextNo, strPurpose, "", "")
                        ' Otherwise NextNo is stored, and the value returned is whatever the
                        ' sequence reports as current afterwards, not NextNo itself.
                        StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose, "")

                        Return StrLclRet
                    End If
                End With
            Catch ex As Exception
                Throw
            End Try
        End Function

#End Region
        ' Assign Dataset datas to a Column in Data Table
        Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
            Try
                ' Throws when the first table already has this column name or has no row 0; the
                ' Catch rethrows, and on success the function returns Nothing.
                DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
                DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
            Catch ex As Exception
                Throw
            End Try
        End Function

    End Class
End Namespace
