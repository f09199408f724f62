Imports System.IO
Imports System.IO.Compression

''' <summary>Writes a small .xlsx workbook with one sheet, Sheet1: strings inline, numbers as values, Nothing as no cell.</summary>
Public Module Workbook
    Private Const Main = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
    Private Const Rels = "http://schemas.openxmlformats.org/package/2006/relationships"
    Private Const DocRels = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"

    ''' <summary>
    ''' Each call writes a new file with a GUID name in the temp folder and returns its path. Every
    ''' array is one row, and within it every element is one cell from column A onward.
    ''' </summary>
    Public Function Write(ParamArray rows As Object()()) As String
        Dim strPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Dim sheet As New Text.StringBuilder("<worksheet xmlns=""" & Main & """><sheetData>")
        For r = 0 To rows.Length - 1
            ' Row numbers in the r attribute are 1-based, so rows(0) becomes row 1.
            sheet.Append("<row r=""" & (r + 1) & """>")
            For c = 0 To rows(r).Length - 1
                Dim value = rows(r)(c)
                ' Adds c to the code of "A", so the letters are right only for up to 26 columns.
                ' For example, c = 2 in the third row gives "C3".
                Dim strRef = ChrW(AscW("A"c) + c) & (r + 1)
                If TypeOf value Is String Then
                    ' Strings are written inline, so no sharedStrings part is needed. Escape keeps
                    ' characters such as "<" and "&" from breaking the sheet XML.
                    sheet.Append("<c r=""" & strRef & """ t=""inlineStr""><is><t>" & Security.SecurityElement.Escape(value) & "</t></is></c>")
                ElseIf value IsNot Nothing Then
                    ' Numbers pass through invariant culture, so 1250.5 is stored as "1250.5". A
                    ' Nothing value writes no cell at all, which leaves that column empty in the
                    ' row.
                    sheet.Append("<c r=""" & strRef & """><v>" & Convert.ToString(value, Globalization.CultureInfo.InvariantCulture) & "</v></c>")
                End If
            Next
            ' An empty array still writes an empty row element, which the uploads must treat as a
            ' blank row.
            sheet.Append("</row>")
        Next
        sheet.Append("</sheetData></worksheet>")
        Using zip = ZipFile.Open(strPath, ZipArchiveMode.Create)
            ' The content-type part and the two relationship parts chain the package root to
            ' xl/workbook.xml and on to worksheets/sheet1.xml through rId1.
            Add(zip, "[Content_Types].xml", "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/xl/workbook.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml""/><Override PartName=""/xl/worksheets/sheet1.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml""/></Types>")
            Add(zip, "_rels/.rels", "<Relationships xmlns=""" & Rels & """><Relationship Id=""rId1"" Type=""" & DocRels & "/officeDocument"" Target=""xl/workbook.xml""/></Relationships>")
            Add(zip, "xl/workbook.xml", "<workbook xmlns=""" & Main & """ xmlns:r=""" & DocRels & """><sheets><sheet name=""Sheet1"" sheetId=""1"" r:id=""rId1""/></sheets></workbook>")
            Add(zip, "xl/_rels/workbook.xml.rels", "<Relationships xmlns=""" & Rels & """><Relationship Id=""rId1"" Type=""" & DocRels & "/worksheet"" Target=""worksheets/sheet1.xml""/></Relationships>")
            Add(zip, "xl/worksheets/sheet1.xml", sheet.ToString())
        End Using
        Return strPath
    End Function

    Private Sub Add(zip As ZipArchive, strName As String, strText As String)
        ' Disposing the writer closes the entry stream before the next CreateEntry, because an
        ' archive in Create mode allows only one open entry.
        Using writer As New StreamWriter(zip.CreateEntry(strName).Open())
            writer.Write(strText)
        End Using
    End Sub
End Module
