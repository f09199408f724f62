Imports System.Data
Imports System.Data.SqlClient
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTErrorHandler

Namespace CUS.DAL
    ''' <summary>
    ''' Lookup lists for the customer screens. Each FuncGet method runs one parameterless procedure
    ''' and returns all of its result sets as XML.
    ''' </summary>
    Public Class clsDAL_CusComFunctions
#Region " Declarations "
        ''' <summary>
        ''' Holds one of the udtDBType values, SQL = 0 or OLE = 1.
        ''' </summary>
        Private P_strType As udtDBType
        Private P_cnStr As String
        Private P_strApp As String
        Private P_strpath As String
        Private P_blnlog As Boolean

        Private ObjTHEMEPROCBS As New DAL_THEMEPROCBS.clsTHEMEPROCBS
        'Declaration of ADO objects
        Private cnSQL As New SqlConnection
        'Error handling object
        Private objErr As THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler
        ''' <summary>
        ''' Shared by every method in this class: each call hands it the UniqueId and a procedure
        ''' name, plus one parameter collection for the member checks. The DataSet it returns is
        ''' what the XML or the flag array is built from.
        ''' </summary>
        Private objDB As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Private drSqlRead As SqlDataReader
        Dim StrLclRet(2) As String
        Dim DSobj As DataSet
        ''' <summary>
        ''' FnDSToXML on this object turns a whole DataSet into the XML string that the FuncGet
        ''' methods and FnRtnRows hand back.
        ''' </summary>
        Private ObjTTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        ''' <summary>
        ''' Instance field, so each FuncGet call overwrites it. After a call returns, it still holds
        ''' that call's XML until the next call replaces it.
        ''' </summary>
        Private StrRetValue As String
        Private colResult() As Collection
        ''' <summary>
        ''' FuncHasRelatives sets this field to Nothing in its Finally, so it is Nothing after that
        ''' method has run once.
        ''' </summary>
        Private colDisplay As New Collection
        Dim lngRows, lngCols, lngLoop As Long

#End Region
#Region " UDTs Declaration "
        Enum udtDBType
            SQL = 0
            OLE = 1
        End Enum

#End Region

#Region " Methods "

        ''' <summary>
        ''' Runs CUS_sCOMCusID. The Finally clears the DSobj field, not the local dataset, which
        ''' goes out of scope on return.
        ''' </summary>
        Public Function FuncGetCusID(ByVal UniqueId As String) As String
            ' Every method here follows the same pattern. Catch only rethrows with Throw, so the
            ' original exception and stack reach the caller. Finally runs on both the success and
            ' the failure path.
            Try
                Dim dsCusID As DataSet
                dsCusID = New DataSet
                ' The result of the procedure replaces the empty DataSet created on the line
                ' above.
                dsCusID = objDB.FuncSPRtnDS(UniqueId, "CUS_sCOMCusID")
                StrRetValue = ObjTTdll.FnDSToXML(dsCusID)

                Return StrRetValue

            Catch ex As Exception
                Throw
            Finally
                DSobj = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Runs CUS_sCOMAssets and returns every result set as XML.
        ''' </summary>
        Public Function FuncGetAssets(ByVal UniqueId As String) As String
            Try
                Dim dsAssets As DataSet
                dsAssets = New DataSet
                ' The procedure runs with no parameter collection, only the UniqueId and its name.
                ' An empty result still converts to XML rather than returning Nothing.
                dsAssets = objDB.FuncSPRtnDS(UniqueId, "CUS_sCOMAssets")
                StrRetValue = ObjTTdll.FnDSToXML(dsAssets)

                Return StrRetValue

            Catch ex As Exception
                Throw
            Finally
                DSobj = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Runs CUS_sCOMConstituents and returns every result set as XML.
        ''' </summary>
        Public Function FuncGetConstituents(ByVal UniqueId As String) As String
            Try
                Dim dsConstituents As DataSet
                dsConstituents = New DataSet
                dsConstituents = objDB.FuncSPRtnDS(UniqueId, "CUS_sCOMConstituents")
                StrRetValue = ObjTTdll.FnDSToXML(dsConstituents)

                Return StrRetValue

            Catch ex As Exception
                Throw
            Finally
                DSobj = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Runs CUS_sCOMConstitution and returns every result set as XML.
        ''' </summary>
        Public Function FuncGetConstitution(ByVal UniqueId As String) As String
            Try
                Dim dsConstitution As DataSet
                dsConstitution = New DataSet
                ' The same call shape as the other FuncGet lookups; only the procedure name
                ' differs.
                dsConstitution = objDB.FuncSPRtnDS(UniqueId, "CUS_sCOMConstitution")
                StrRetValue = ObjTTdll.FnDSToXML(dsConstitution)

                Return StrRetValue

            Catch ex As Exception
                Throw
            Finally
                DSobj = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Runs CUS_sCOMIdentities and returns every result set as XML.
        ''' </summary>
        Public Function FuncGetIdentities(ByVal UniqueId As String) As String
            Try
                Dim dsIdentities As DataSet
                dsIdentities = New DataSet
                dsIdentities = objDB.FuncSPRtnDS(UniqueId, "CUS_sCOMIdentities")
                StrRetValue = ObjTTdll.FnDSToXML(dsIdentities)

                Return StrRetValue

            Catch ex As Exception
                Throw
            Finally
                DSobj = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Runs CUS_sCOMPrefInvestments and returns every result set as XML.
        ''' </summary>
        Public Function FuncPrefInvestments(ByVal UniqueId As String) As String
            Try
                Dim dsPrefInvestments As DataSet
                dsPrefInvestments = New DataSet
                ' This method drops the Get prefix but works exactly like the FuncGet lookups
                ' above.
                dsPrefInvestments = objDB.FuncSPRtnDS(UniqueId, "CUS_sCOMPrefInvestments")
                StrRetValue = ObjTTdll.FnDSToXML(dsPrefInvestments)

                Return StrRetValue

            Catch ex As Exception
                Throw
            Finally
                DSobj = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Runs CUS_sCOMHasRelatives with CusID as the single value in the parameter collection. It
        ''' returns FnRtnRows' three-element array, so callers test element 0 rather than parsing
        ''' XML.
        ''' </summary>
        Public Function FuncHasRelatives(ByVal UniqueId As String, ByVal CusID As String) As String()

            Try

                Dim colParam, colparamname As Collection
                colParam = New Collection
                colparamname = New Collection

                ' The name list and the value list are built in parallel, one entry each, so the
                ' name at position 1 pairs with the value at position 1.
                colparamname.Add("@p_MemberNo")

                colParam.Add(CusID)
                ' The DataSet is passed straight into FnRtnRows without a local. For example, if
                ' the first table comes back with two rows, the result is {"-1", xml, Nothing}. If
                ' it has no rows, the result is {"0", Nothing, Nothing}.
                Return FnRtnRows(objDB.FuncSPRtnDS(UniqueId, "CUS_sCOMHasRelatives", colParam))
            Catch ex As Exception
                Throw
            Finally
                ' Unlike the other methods, this Finally clears colDisplay rather than DSobj.
                colDisplay = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Runs CUS_sCOMVehicles and returns every result set as XML.
        ''' </summary>
        Public Function FuncGetVehicles(ByVal UniqueId As String) As String
            Try
                Dim dsVEH As DataSet
                dsVEH = New DataSet
                dsVEH = objDB.FuncSPRtnDS(UniqueId, "CUS_sCOMVehicles")
                StrRetValue = ObjTTdll.FnDSToXML(dsVEH)

                Return StrRetValue

            Catch ex As Exception
                Throw
            Finally
                DSobj = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Runs CUS_sCOMIsMemHasLienMarked for one member number and reports whether it returned
        ''' rows, using the same array contract as FuncHasRelatives.
        ''' </summary>
        Public Function FuncIsMemHasLienMarked(ByVal UniqueId As String, ByVal MemberNo As String) As String()

            Try
                Dim dsLien As DataSet
                dsLien = New DataSet
                Dim colParam, colparamname As Collection
                colParam = New Collection
                colparamname = New Collection
                colparamname.Add("@p_MemberNo")
                colParam.Add(MemberNo)
                ' The parameter collection carries exactly one value, MemberNo, in the position
                ' named "@p_MemberNo".
                dsLien = objDB.FuncSPRtnDS(UniqueId, "CUS_sCOMIsMemHasLienMarked", colParam)
                Return FnRtnRows(dsLien)
            Catch ex As Exception
                Throw
            Finally
                DSobj = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Runs CUS_sCOMSetLienDetl with MemberNo. The outcome is judged only by whether the
        ''' procedure's first result set has rows, through FnRtnRows.
        ''' </summary>
        Public Function FuncSetLienDetl(ByVal UniqueId As String, ByVal MemberNo As String) As String()

            Try
                Dim dsLien As DataSet
                dsLien = New DataSet
                Dim colParam, colparamname As Collection
                colParam = New Collection
                colparamname = New Collection
                colparamname.Add("@p_MemberNo")
                colParam.Add(MemberNo)
                dsLien = objDB.FuncSPRtnDS(UniqueId, "CUS_sCOMSetLienDetl", colParam)
                Return FnRtnRows(dsLien)
            Catch ex As Exception
                Throw
            Finally
                DSobj = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Runs CUS_sCOMClearLienDetl with MemberNo. It follows the same single-parameter call and
        ''' the same row-based result as FuncSetLienDetl.
        ''' </summary>
        Public Function FuncClearLienDetl(ByVal UniqueId As String, ByVal MemberNo As String) As String()

            Try
                Dim dsLien As DataSet
                dsLien = New DataSet
                Dim colParam, colparamname As Collection
                colParam = New Collection
                colparamname = New Collection
                colparamname.Add("@p_MemberNo")
                colParam.Add(MemberNo)
                dsLien = objDB.FuncSPRtnDS(UniqueId, "CUS_sCOMClearLienDetl", colParam)
                Return FnRtnRows(dsLien)
            Catch ex As Exception
                Throw
            Finally
                DSobj = Nothing
            End Try
        End Function
        Public Function FuncIsDirector(ByVal UniqueId As String, ByVal CustomerId As String) As String()

            Try
                Dim dsDirector As DataSet
                dsDirector = New DataSet
                Dim colParam, colparamname As Collection
                colParam = New Collection
                colparamname = New Collection
                colparamname.Add("@p_MemberNo")
                colParam.Add(CustomerId)
                dsDirector = objDB.FuncSPRtnDS(UniqueId, "CUS_sCOMIsDirector", colParam)
                Return FnRtnRows(dsDirector)
            Catch ex As Exception
                Throw
            Finally
                DSobj = Nothing
            End Try
        End Function

        ''' <summary>
        ''' "-1" when the procedure found rows, with them as XML in element 1; "0" when it found none.
        ''' </summary>
        Private Function FnRtnRows(ByVal ds As DataSet) As String()
            ' In Visual Basic, (2) is the upper bound, so the array has three elements, indexes 0
            ' to 2. Element 2 is never assigned and stays Nothing. Element 1 stays Nothing on the
            ' "0" path.
            Dim strRet(2) As String
            ' Only the first table's row count decides the flag. For example, if table 0 has 0
            ' rows and table 1 has 5, the result is "0" and no XML is built. If ds itself is
            ' Nothing, reading ds.Tables throws NullReferenceException. AndAlso short-circuits, so
            ' a DataSet with no tables never touches Tables(0).
            If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                strRet(0) = "-1"
                ' The XML covers every table in the DataSet, not just the first one that was
                ' checked.
                strRet(1) = ObjTTdll.FnDSToXML(ds)
            Else
                strRet(0) = "0"
            End If
            Return strRet
        End Function
#End Region

    End Class
End Namespace
