Imports System.Data
Imports System.Security.Principal
Imports TTDataAccess.FRW.TTDataAccess

Namespace DALCommon
''' <summary>
''' Groups a branch-name lookup with writing and deleting files, and allows file work only inside
''' the configured image upload folder; the file methods run under impersonation when ObjIMP reports
''' that the current Windows account requires it.
''' </summary>
Public Class DAL_Linkletter
#Region "DDL(declaration of varibles)"
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objTTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private DSobj As DataSet
    Private ObjIMP As New WELNONO.SAM.ClsSecurity
    Private ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Private StrLclRet(2) As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Private strdetl As String
    Private ObjXml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' colParam is built here, but each query method replaces it with a new Collection before
    ''' adding parameters, so values never carry over between calls.
    ''' </summary>
    Private colParam As New Collection
    Private colparamname As New Collection
    Private colnEntVar() As Collection
    Private ds As New DataSet
    Private strerrmsg As String
    Private strxmlstring As String
    Private objBr As New WELNONO.BRValidation.ClsBRValidation
    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN

    Private mode As String
    Private strscreen As String
    Private strlang As String
    Private intResult As Integer
    Private strCrtdBy As String
    Private strCrtdDt As String

#End Region

    ''' <summary>
    ''' Returns a three-slot array: slot 0 is "-1" when SAM_sCOMBranchName yields at least one row,
    ''' with slot 1 holding the dataset as XML; otherwise slot 0 is "0" and slot 1 stays Nothing.
    ''' The local StrLclRet hides the field of the same name.
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Dim StrLclRet(2) As String
        Try
            DSobj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)
            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)
            ' The no-table case and the empty-table case both return "0", so callers cannot tell
            ' them apart.
            If DSobj.Tables.Count <> 0 Then
                If DSobj.Tables(0).Rows.Count <> 0 Then
                    StrLclRet(0) = "-1"
                    StrLclRet(1) = objTTDll.FnDSToXML(DSobj)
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

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get

        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Writes File to FilePath only after FnIsInUploadPath confirms that the path lies under the
    ''' upload folder. Returns True on success and False on any exception, including a File left as
    ''' Nothing, whose Length then throws inside the Try.
    ''' </summary>
    Public Function SendSignature(ByVal UniqueID As String, Optional ByVal File() As Byte = Nothing, Optional ByVal FilePath As String = "") As Boolean
        Try
            Dim FileInfo As System.IO.FileInfo
            Dim fs As System.IO.FileStream
            Dim FI As System.IO.FileInfo
            Dim FS1 As System.IO.FileStream
            ' The path check comes before any logon, so a request outside the folder never reaches
            ' the disk or the impersonated account.
            If Not FnIsInUploadPath(UniqueID, FilePath) Then
                Return False
            End If
            If ObjIMP.IsImpersonation(WindowsIdentity.GetCurrent().Name) Then ' Impersonation

                ObjIMP.Logon(Global_asax.MachineName)
                FileInfo = New System.IO.FileInfo(FilePath)
                ' An existing file is deleted first because FileMode.CreateNew throws when the
                ' file already exists.
                If FileInfo.Exists Then
                    FileInfo.Delete()
                End If
                fs = New System.IO.FileStream(FilePath, System.IO.FileMode.CreateNew)
                Try
                    fs.Write(File, 0, File.Length)
                Finally
                    fs.Close()
                    ObjIMP.Logoff()
                End Try
            Else
                FI = New System.IO.FileInfo(FilePath)
                If FI.Exists Then
                    FI.Delete()
                End If


                FS1 = New System.IO.FileStream(FilePath, System.IO.FileMode.CreateNew)
                Try
                    FS1.Write(File, 0, File.Length)
                Finally
                    FS1.Close()
                End Try

            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Removes the file at FilePath under the same folder check and impersonation rule as
    ''' SendSignature; a file that does not exist is not an error and still yields True.
    ''' </summary>
    Public Function DeleteImage(ByVal UniqueID As String, Optional ByVal File() As Byte = Nothing, Optional ByVal FilePath As String = "") As Boolean
        Try
            Dim FileInfo As System.IO.FileInfo
            If Not FnIsInUploadPath(UniqueID, FilePath) Then
                Return False
            End If
            If ObjIMP.IsImpersonation(WindowsIdentity.GetCurrent().Name) Then ' Impersonation
                ObjIMP.Logon(Global_asax.MachineName)
                FileInfo = New System.IO.FileInfo(FilePath)
                If FileInfo.Exists Then
                    FileInfo.Delete()
                End If
                ObjIMP.Logoff()
            Else
                Dim FI As System.IO.FileInfo
                FI = New System.IO.FileInfo(FilePath)
                If FI.Exists Then
                    FI.Delete()
                End If

            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Reads the upload root from CUS_sGetImgUploadPath and answers whether FilePath, once
    ''' normalised, falls inside it; a missing, null or blank root gives False. An empty or
    ''' malformed FilePath makes GetFullPath throw, and the callers' Catch turns that into False.
    ''' </summary>
    Private Function FnIsInUploadPath(ByVal UniqueID As String, ByVal FilePath As String) As Boolean
        Dim dsPath As DataSet = objTxn.FuncSPRtnDS(UniqueID, "CUS_sGetImgUploadPath")
        If dsPath Is Nothing OrElse dsPath.Tables.Count = 0 OrElse dsPath.Tables(0).Rows.Count = 0 OrElse IsDBNull(dsPath.Tables(0).Rows(0).Item(0)) Then
            Return False
        End If
        Dim strBase As String = Convert.ToString(dsPath.Tables(0).Rows(0).Item(0))
        If strBase.Trim() = "" Then
            Return False
        End If
        Dim strRoot As String = System.IO.Path.GetFullPath(strBase)
        ' The trailing separator stops a sibling folder that shares the prefix from matching: with
        ' root D:\Img, the path D:\Images\a.jpg is rejected because it does not start with
        ' D:\Img\.
        If Not strRoot.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            strRoot &= System.IO.Path.DirectorySeparatorChar
        End If
        ' GetFullPath collapses .. segments before the prefix test, so D:\Img\..\Other\a.jpg
        ' becomes D:\Other\a.jpg and is rejected; the comparison ignores case.
        Dim strFull As String = System.IO.Path.GetFullPath(FilePath)
        Return strFull.StartsWith(strRoot, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Returns the first column of the first row from CUS_sGetImgUploadPath, or an empty string
    ''' when the procedure returns no table; a table with no rows makes Rows(0) throw, and that
    ''' exception is rethrown.
    ''' </summary>
    Public Function FnGetImgUploadPath(ByVal UniqueID As String) As String
        Try
            Dim DSobj As New DataSet
            DSobj = objTxn.FuncSPRtnDS(UniqueID, "CUS_sGetImgUploadPath")
            If DSobj.Tables.Count > 0 Then
                Return DSobj.Tables(0).Rows(0).Item(0)
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw
        Finally
            ' The DSobj declared inside the Try is out of scope here, so this line clears the
            ' class-level DSobj field.
            DSobj = Nothing
        End Try
    End Function
End Class
End Namespace
