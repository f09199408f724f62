' Stand-in for System.Data.SqlClient, SQL Server's ADO.NET client, which cannot be had here.
' Only the members that the project calls; each hands its work on to MariaDB through the
' MySqlConnector package. A SQL Server style connection string (Data Source, Initial Catalog,
' User ID, Password) is read by MySqlConnector as it stands.
Imports System.Collections
Imports MySqlConnector

Namespace System.Data.SqlClient

    Public NotInheritable Class SqlConnection
        Implements IDisposable

        Friend ReadOnly Inner As MySqlConnection

        Public Sub New()
            Inner = New MySqlConnection()
        End Sub

        Public Sub New(connectionString As String)
            Inner = New MySqlConnection(connectionString)
        End Sub

        Public Property ConnectionString As String
            Get
                Return Inner.ConnectionString
            End Get
            Set(value As String)
                Inner.ConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public NotInheritable Class SqlCommand
        Implements IDisposable

        Friend ReadOnly Inner As New MySqlCommand()
        Private _connection As SqlConnection

        Public Sub New(cmdText As String, connection As SqlConnection)
            Inner.CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Property Connection As SqlConnection
            Get
                Return _connection
            End Get
            Set(value As SqlConnection)
                _connection = value
                Inner.Connection = If(value Is Nothing, Nothing, value.Inner)
            End Set
        End Property

        Public Property CommandType As CommandType
            Get
                Return Inner.CommandType
            End Get
            Set(value As CommandType)
                Inner.CommandType = value
            End Set
        End Property

        Public ReadOnly Property Parameters As New SqlParameterCollection(Inner.Parameters)

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public NotInheritable Class SqlParameter
        Friend ReadOnly Inner As MySqlParameter

        Friend Sub New(inner As MySqlParameter)
            Me.Inner = inner
        End Sub

        ''' <summary>
        ''' ParameterName here, and Direction below, can only be read, whereas SqlClient lets both
        ''' be set.
        ''' </summary>
        Public ReadOnly Property ParameterName As String
            Get
                Return Inner.ParameterName
            End Get
        End Property

        Public ReadOnly Property Direction As ParameterDirection
            Get
                Return Inner.Direction
            End Get
        End Property

        Public Property Value As Object
            Get
                Return Inner.Value
            End Get
            Set(value As Object)
                Inner.Value = value
            End Set
        End Property
    End Class

    Public NotInheritable Class SqlParameterCollection
        Implements IEnumerable

        Private ReadOnly _inner As MySqlParameterCollection

        Friend Sub New(inner As MySqlParameterCollection)
            _inner = inner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _inner.Count
            End Get
        End Property

        ''' <summary>
        ''' Each read wraps the parameter afresh, so two reads of one index give different objects,
        ''' whereas SqlClient returns the same SqlParameter. Values set through either wrapper still
        ''' reach the same MySqlParameter.
        ''' </summary>
        Default Public ReadOnly Property Item(index As Integer) As SqlParameter
            Get
                Return New SqlParameter(_inner(index))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim all As New List(Of SqlParameter)
            For Each p As MySqlParameter In _inner
                all.Add(New SqlParameter(p))
            Next
            Return all.GetEnumerator()
        End Function
    End Class

    Public NotInheritable Class SqlCommandBuilder
        ''' <summary>Fills the command's parameters from the stored procedure's own list.</summary>
        Public Shared Sub DeriveParameters(command As SqlCommand)
            MySqlCommandBuilder.DeriveParameters(command.Inner)
        End Sub
    End Class

    Public NotInheritable Class SqlDataAdapter
        Implements IDisposable

        Private ReadOnly _inner As MySqlDataAdapter

        Public Sub New(selectCommand As SqlCommand)
            _inner = New MySqlDataAdapter(selectCommand.Inner)
        End Sub

        ''' <summary>Adds one table to the set for each result set that the command returns.</summary>
        Public Function Fill(dataSet As DataSet) As Integer
            Return _inner.Fill(dataSet)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _inner.Dispose()
        End Sub
    End Class

    ''' <summary>The files only declare fields of this type; nothing reads through one.</summary>
    Public NotInheritable Class SqlDataReader
    End Class

    Public Enum SqlBulkCopyOptions
        [Default] = 0
        KeepIdentity = 1
    End Enum

    Public NotInheritable Class SqlBulkCopyColumnMappingCollection
        Friend ReadOnly Pairs As New List(Of KeyValuePair(Of String, String))

        Public Sub Add(sourceColumn As String, destinationColumn As String)
            Pairs.Add(New KeyValuePair(Of String, String)(sourceColumn, destinationColumn))
        End Sub
    End Class

    ''' <summary>
    ''' Copies every row of a reader into a table on a connection of its own, one parameterised
    ''' INSERT a row, through the mapped columns alone, so identity values are the source's as
    ''' with KeepIdentity.
    ''' </summary>
    Public NotInheritable Class SqlBulkCopy
        Implements IDisposable

        Private ReadOnly _connectionString As String

        Public Sub New(connectionString As String)
            _connectionString = connectionString
        End Sub

        ''' <summary>
        ''' copyOptions is ignored, so the mapped columns, identity ones included, are always
        ''' inserted as given. Real SqlBulkCopy keeps source identity values only with KeepIdentity.
        ''' </summary>
        Public Sub New(connectionString As String, copyOptions As SqlBulkCopyOptions)
            _connectionString = connectionString
        End Sub

        Public Property DestinationTableName As String
        Public ReadOnly Property ColumnMappings As New SqlBulkCopyColumnMappingCollection()

        ''' <summary>
        ''' With no ColumnMappings, each row becomes an INSERT naming no columns, whereas real
        ''' SqlBulkCopy then maps columns by position.
        ''' </summary>
        Public Sub WriteToServer(reader As Common.DbDataReader)
            Dim pairs = ColumnMappings.Pairs
            Using cn As New MySqlConnection(_connectionString)
                cn.Open()
                Using cmd As New MySqlCommand("INSERT INTO `" & DestinationTableName.Replace("`", "``") & "` (" &
                        String.Join(", ", pairs.Select(Function(p) "`" & p.Value.Replace("`", "``") & "`")) & ") VALUES (" &
                        String.Join(", ", pairs.Select(Function(p, i) "@p" & i)) & ")", cn)
                    While reader.Read()
                        cmd.Parameters.Clear()
                        For i = 0 To pairs.Count - 1
                            cmd.Parameters.AddWithValue("@p" & i, reader(pairs(i).Key))
                        Next
                        cmd.ExecuteNonQuery()
                    End While
                End Using
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
