' Wraps stored procedures for customer detail, checksum and branch-name lookups, and turns each
' result DataSet into an XML string through ObjTTdll. It also issues customer IDs from a named
' sequence and forwards screen XML to business-rule validation. Methods returning String() put a
' status code in element 0 and XML or a value in element 1, but the codes differ between methods.
' Working results go into instance fields such as DSobj, colParam and ds, so each call overwrites
' what the previous call left there.
Imports System.Data.SqlClient
Imports System.Security
Imports System.Math
Imports System.Xml
Imports Microsoft.VisualBasic
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Contexts

Namespace DAL_CustInfo
	Public Class clsDAL_IncomeTax
		Dim P_strType, P_cnStr, StrRetValue, _ScrXmlCaption As String
		Dim ObjTHEMEPROCBS As New WELNONO.DAL_THEMEPROCBS.clsTHEMEPROCBS
		Dim cnSQL As New SqlConnection
		Dim cnOLE As New OleDb.OleDbConnection
		Dim objErr As New THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler
		Dim drSqlRead As SqlClient.SqlDataReader
		Dim droleRead As OleDb.OleDbDataReader
		Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
		Dim DSobj As DataSet
		Dim colResult() As Collection
		Dim _ScrXmlschema As String
		Dim ObjTTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
		Dim colnEntVar() As Collection
		Dim Result As Integer
		Dim strerrmsg As String
		Dim objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
		''' <summary>
		''' FnCheckChildApprvl writes this field. Fn_sSelBrName, FuncGenCusIDChk and
		''' FuncCUS_sSelCheckSum declare locals with the same name (VB ignores case), which shadow
		''' it.
		''' </summary>
		Dim StrLclRet(2), StrLclRtn(2) As String
		Dim intResult As Integer
		Dim dsup As New DataSet
		Dim strscreen, strCrtdBy, strTblName, strxmlstring As String
		Dim objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
		Dim dss, dsby, objdss As DataSet
		Dim colParam, colparamname As Collection
		Dim ds As New DataSet
		Dim objseq As New THEMEPROCBSFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
		Dim strlang As String
		Dim StrRet(2) As String
		Dim mode As String
		Dim objBr As New WELNONO.BRValidation.ClsBRValidation
		Dim strCrtdDtTime As String

		''' <summary>
		''' Calls the procedure with only the unique id. The XML is also left in StrRetValue after
		''' the method returns.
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
		''' The guard skips renaming only when no tables come back. A result with one to five tables
		''' throws at the first missing index.
		''' </summary>
		Public Function FuncCUS_sSelCusDetl(ByVal uniqueid As String, ByVal strBrId As String, ByVal strCusId As String) As String

			Try
				colParam = New Collection
				colParam.Add(strBrId)
				colParam.Add(strCusId)

				DSobj = New DataSet
				DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCusDetl", colParam)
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
		''' Returns "0" with the XML when at least one row matches, and "-1" otherwise. In the
		''' not-found case element 1 stays Nothing.
		''' </summary>
		Public Function FuncCUS_sSelCheckSum(ByVal uniqueid As String, ByVal StrCheckSum As String, ByVal cusid As String) As String()
			Try
				Dim strLclRet(2) As String
				colParam = New Collection
				colParam.Add(StrCheckSum)
				colParam.Add(cusid)
				DSobj = New DataSet
				DSobj = objTxn.FuncSPRtnDS(uniqueid, "CUS_sSelCheckSum", colParam)
				If DSobj.Tables.Count > 0 Then
					If DSobj.Tables(0).Rows.Count > 0 Then
						strLclRet(0) = "0"
						strLclRet(1) = ObjTTdll.FnDSToXML(DSobj)
					Else
						strLclRet(0) = "-1"
					End If
				Else
					strLclRet(0) = "-1"
				End If
				Return strLclRet
			Catch ex As Exception
				Throw
			End Try
		End Function
		''' <summary>
		''' Parses strXML into colnEntVar and ds, then reads menu id, operation, language, user and
		''' timestamp from the entity values. It re-serializes ds and passes everything to
		''' FnBrValidation, returning that array unchanged. CBool accepts "True", "False" or numeric
		''' text, so any other AllowOverride string throws InvalidCastException. If ds has no
		''' tables, reading Tables(0) throws.
		''' </summary>
		Public Function FnCheckChildApprvl(ByVal struniqueid As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal ScrXmlCaption As String = "") As String()
			Try
				objxml.FuncGetXMLString(strXML, colnEntVar, ds, strerrmsg, "")
				strTblName = ds.Tables(0).TableName
				strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
				mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
				strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
				strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
				strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
				strxmlstring = ObjTTdll.FnDSToXML(ds)

				StrLclRet = objBr.FnBrValidation(strscreen, strxmlstring, mode, struniqueid, strlang, CBool(AllowOverride), ScrXmlCaption, strCrtdDtTime, strCrtdBy, "", "")
				Return StrLclRet
			Catch ex As Exception
				Throw
			End Try
		End Function
		''' <summary>
		''' Stores the value in _ScrXmlschema, a field separate from _ScrXmlCaption.
		''' </summary>
		Public Property ScrXmlSchema() As String
			Get
				Return _ScrXmlschema
			End Get
			Set(ByVal Value As String)
				_ScrXmlschema = Value
			End Set
		End Property
		''' <summary>
		''' Uses the opposite codes to FuncCUS_sSelCheckSum: "-1" means the branch was found, and
		''' "0" means there was no table or no row.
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
						' Element 1 is written only when a row is found.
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
		''' <summary>
		''' Reads the current value for strPurpose and initializes the sequence when that value is
		''' empty, then takes the next value. strCurSeqNo is read before initialization, so after a
		''' fresh initialization it is still "". If CusID equals the current value, that value is
		''' written back and returned. Otherwise the new value is written and the sequence is read
		''' again for the result. Element 0 is "-1" in both branches.
		''' </summary>
		Public Function FuncGenCusIDChk(ByVal struniqueid As String, ByVal CusID As String, ByVal strPurpose As String) As String()
			Dim StrLclRet(2) As String
			Try
				With objseq
					Dim strCurSeqNo As String = .GetCurrentValue(struniqueid, strPurpose, "")
					If strCurSeqNo = "" Then
						.InitializeSeqProperties(struniqueid, strPurpose, 1, 1, "100000", "", "", "", "", "", 0, 0)
					End If
					Dim strNewSeqNo As String = .GetNextValue(struniqueid, strPurpose, "")
					StrLclRet(0) = "-1"
					If CusID = strCurSeqNo Then
						.SetNextValue(struniqueid, strCurSeqNo, strPurpose, "", "")
						StrLclRet(1) = strCurSeqNo
						Return StrLclRet
					Else
						.SetNextValue(struniqueid, strNewSeqNo, strPurpose, "", "")
						StrLclRet(1) = .GetCurrentValue(struniqueid, strPurpose, "")
						Return StrLclRet
					End If
				End With
			Catch ex As Exception
				Throw
			End Try
		End Function
		''' <summary>
		''' Writes only to table 0, row 0. It throws when the table or row is missing, when the
		''' column already exists, or when ItmVal is Nothing.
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
