Imports MySqlConnector
Imports TTDataAccess.FRW.TTDataAccess

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The caller's part of each test: a connection under a key, and the test's own rows.</summary>
Public Module Db
    ''' <summary>Opens a connection through DAComCon under a new key, as the business layer does.</summary>
    Public Function Connect() As String
        Dim strKey = Guid.NewGuid().ToString("N")
        Dim objCon As New DAComCon()
        Assert.True(objCon.FuncCreateConnection(strKey, objCon.FuncGetConnString()))
        Return strKey
    End Function

    ''' <summary>Runs SQL on the test database directly, to set up a test's own rows.</summary>
    Public Sub Exec(strSql As String)
        Using cn As New MySqlConnection(New DAComCon().FuncGetConnString())
            cn.Open()
            Using cmd As New MySqlCommand(strSql, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>Lays the tests' staff, pay and loan rows anew.</summary>
    Public Sub LoadStaff()
        Exec(IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "staff.sql")))
    End Sub

    ''' <summary>A request message as the business layer builds it.</summary>
    Public Function Message(strEntity As String, strData As String) As String
        Return "<Message><Entity>" & strEntity & "</Entity><Data><NewDataSet>" & strData & "</NewDataSet></Data></Message>"
    End Function
End Module
