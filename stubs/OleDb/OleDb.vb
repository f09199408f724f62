' Stand-in for System.Data.OleDb with the Excel (Jet 4.0 / ACE 12.0) provider, which exists on
' Windows only. It reads the workbook named by "Data Source" with the ExcelDataReader package
' (.xls and .xlsx alike) and answers the one query form that the project sends:
'   SELECT *, [col], 'text' As name FROM [Sheet$] [WHERE test OR test ...]
' where a test is "[col] Is [Not] Null" or a comparison with Null, which, as in Jet, is never true.
' The sheet's first row holds the column names unless Extended Properties say HDR=No.
Imports System.Data.Common
Imports System.IO
Imports System.Text.RegularExpressions
Imports ExcelDataReader

Namespace System.Data.OleDb

    Public NotInheritable Class OleDbConnectionStringBuilder
        Inherits DbConnectionStringBuilder

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Property Provider As String
            Get
                Return Text("Provider")
            End Get
            Set(value As String)
                Me("Provider") = value
            End Set
        End Property

        Public Property DataSource As String
            Get
                Return Text("Data Source")
            End Get
            Set(value As String)
                Me("Data Source") = value
            End Set
        End Property

        Friend Function Text(key As String) As String
            Dim value As Object = Nothing
            Return If(TryGetValue(key, value), CStr(value), "")
        End Function
    End Class

    Public NotInheritable Class OleDbConnection
        Implements IDisposable

        Friend Sheets As Dictionary(Of String, DataTable)

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Property ConnectionString As String

        ''' <summary>Reads every sheet of the workbook, its header row turned into column names.</summary>
        Public Sub Open()
            Dim csb As New OleDbConnectionStringBuilder(ConnectionString)
            If Not Regex.IsMatch(csb.Provider, "^Microsoft\.(Jet\.OLEDB\.4\.0|ACE\.OLEDB\.12\.0)$", RegexOptions.IgnoreCase) Then
                Throw New InvalidOperationException("The '" & csb.Provider & "' provider is not registered on the local machine.")
            End If
            Dim header = Not Regex.IsMatch(csb.Text("Extended Properties"), "(^|;)\s*HDR\s*=\s*No\s*(;|$)", RegexOptions.IgnoreCase)
            Sheets = New Dictionary(Of String, DataTable)(StringComparer.OrdinalIgnoreCase)
            Text.Encoding.RegisterProvider(Text.CodePagesEncodingProvider.Instance)
            Using stream = File.OpenRead(csb.DataSource), reader = ExcelReaderFactory.CreateReader(stream)
                Do
                    Dim table As New DataTable(reader.Name)
                    Dim first = True
                    While reader.Read()
                        While table.Columns.Count < reader.FieldCount
                            Dim name = "F" & (table.Columns.Count + 1)
                            If header AndAlso first AndAlso reader.GetValue(table.Columns.Count) IsNot Nothing Then
                                name = reader.GetValue(table.Columns.Count).ToString()
                            End If
                            ' Every column here is typed Object and keeps each cell's own value
                            ' type, whereas the Jet and ACE providers give a column a single type
                            ' guessed from its first rows.
                            table.Columns.Add(name, GetType(Object))
                        End While
                        If Not (header AndAlso first) Then
                            Dim row = table.NewRow()
                            For i = 0 To reader.FieldCount - 1
                                row(i) = If(reader.GetValue(i), DBNull.Value)
                            Next
                            table.Rows.Add(row)
                        End If
                        first = False
                    End While
                    Sheets(reader.Name) = table
                Loop While reader.NextResult()
            End Using
        End Sub

        Public Sub Close()
            Sheets = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public NotInheritable Class OleDbCommand
        Private ReadOnly _text As String
        Private ReadOnly _connection As OleDbConnection

        Public Sub New(cmdText As String, connection As OleDbConnection)
            _text = cmdText
            _connection = connection
        End Sub

        ''' <summary>
        ''' Returns a DbDataReader, where the real OleDbCommand.ExecuteReader returns an
        ''' OleDbDataReader.
        ''' </summary>
        Public Function ExecuteReader() As DbDataReader
            ' Only this one SELECT form is understood, and any other text throws, whereas the real
            ' providers run general Jet SQL.
            Dim query = Regex.Match(_text, "^\s*SELECT\s+(?<list>.+?)\s+FROM\s+\[(?<sheet>[^\]]+)\$\]\s*(WHERE\s+(?<where>.+?))?\s*$",
                                    RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not query.Success Then Throw New InvalidOperationException("Syntax error in query: " & _text)
            Dim sheet As DataTable = Nothing
            If _connection.Sheets Is Nothing OrElse Not _connection.Sheets.TryGetValue(query.Groups("sheet").Value, sheet) Then
                Throw New InvalidOperationException("The sheet '" & query.Groups("sheet").Value & "$' is not in the workbook, or the connection is not open.")
            End If

            ' Each output column: where it comes from (a sheet column or a constant) and its name.
            Dim sources As New List(Of Func(Of DataRow, Object))
            Dim result As New DataTable(sheet.TableName)
            For Each item As Match In Regex.Matches(query.Groups("list").Value, "\s*('(?:[^']|'')*'\s+As\s+\w+|\[[^\]]+\]|\*)\s*(,|$)", RegexOptions.IgnoreCase)
                Dim term = item.Groups(1).Value
                If term = "*" Then
                    For Each column As DataColumn In sheet.Columns
                        AddColumn(result, sources, column.ColumnName, Function(r) r(column))
                    Next
                ElseIf term.StartsWith("[") Then
                    Dim c = SheetColumn(sheet, term)
                    AddColumn(result, sources, c.ColumnName, Function(r) r(c))
                Else
                    Dim constant = Regex.Match(term, "^'(?<v>(?:[^']|'')*)'\s+As\s+(?<n>\w+)$", RegexOptions.IgnoreCase)
                    Dim value = constant.Groups("v").Value.Replace("''", "'")
                    AddColumn(result, sources, constant.Groups("n").Value, Function(r) value)
                End If
            Next

            ' The WHERE clause: tests joined by OR, each of them true, false or Null.
            Dim tests As New List(Of Func(Of DataRow, Boolean?))
            If query.Groups("where").Success Then
                For Each part In Regex.Split(query.Groups("where").Value, "\bOR\b", RegexOptions.IgnoreCase)
                    Dim test = Regex.Match(part, "^\s*(?<c>\[[^\]]+\])\s*(?<op>Is\s+Not\s+Null|Is\s+Null|(<>|=|<=|>=|<|>)\s*Null)\s*$", RegexOptions.IgnoreCase)
                    If Not test.Success Then Throw New InvalidOperationException("Syntax error in WHERE clause: " & part.Trim())
                    Dim c = SheetColumn(sheet, test.Groups("c").Value)
                    Dim op = Regex.Replace(test.Groups("op").Value, "\s+", " ").ToUpperInvariant()
                    If op = "IS NULL" Then
                        tests.Add(Function(r) r.IsNull(c))
                    ElseIf op = "IS NOT NULL" Then
                        tests.Add(Function(r) Not r.IsNull(c))
                    Else
                        tests.Add(Function(r) Nothing)
                    End If
                Next
            End If

            For Each row As DataRow In sheet.Rows
                If tests.Count = 0 OrElse tests.Any(Function(t) t(row).GetValueOrDefault()) Then
                    result.Rows.Add(sources.Select(Function(s) s(row)).ToArray())
                End If
            Next
            Return result.CreateDataReader()
        End Function

        Private Shared Function SheetColumn(sheet As DataTable, bracketed As String) As DataColumn
            Dim name = bracketed.Substring(1, bracketed.Length - 2)
            If Not sheet.Columns.Contains(name) Then Throw New InvalidOperationException("No value given for one or more required parameters: [" & name & "]")
            Return sheet.Columns(name)
        End Function

        Private Shared Sub AddColumn(result As DataTable, sources As List(Of Func(Of DataRow, Object)), name As String, source As Func(Of DataRow, Object))
            Dim unique = name
            Dim n = 1
            While result.Columns.Contains(unique)
                unique = name & n
                n += 1
            End While
            result.Columns.Add(unique, GetType(Object))
            sources.Add(source)
        End Sub
    End Class

    ''' <summary>The files only declare fields of this type; ExecuteReader hands back a DbDataReader.</summary>
    Public NotInheritable Class OleDbDataReader
    End Class

End Namespace
