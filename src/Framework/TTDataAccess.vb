Imports System.Data.SqlClient

Namespace Global.TTDataAccess.FRW.TTDataAccess

    ''' <summary>
    ''' The open connections of a process, each under the key ("uniqueid") that its caller chose,
    ''' shared by every DAComCon, and the stored procedures run on them.
    ''' </summary>
    Public Class DAComCon

        Private Shared ReadOnly Connections As New Dictionary(Of String, SqlConnection)

        ''' <summary>Opens a connection and keeps it under the key; without a key there is nothing to keep.</summary>
        Public Function FuncCreateConnection(ByVal strUniqueId As String, ByVal strCnStr As String) As Boolean
            If String.IsNullOrEmpty(strUniqueId) Then Return False
            Dim cn As New SqlConnection(strCnStr)
            cn.Open()
            SyncLock Connections
                Dim old As SqlConnection = Nothing
                If Connections.TryGetValue(strUniqueId, old) Then old.Close()
                Connections(strUniqueId) = cn
            End SyncLock
            Return True
        End Function

        ''' <summary>
        ''' Runs the stored procedure on the key's connection and returns each of its result sets
        ''' as a table. The values of colParam go to the procedure's parameters by position; a
        ''' parameter left without one is sent as NULL.
        ''' </summary>
        Public Function FuncSPRtnDS(ByVal strUniqueId As String, ByVal strSPName As String, Optional ByVal colParam As Collection = Nothing) As DataSet
            Dim cn As SqlConnection = Nothing
            SyncLock Connections
                If strUniqueId Is Nothing OrElse Not Connections.TryGetValue(strUniqueId, cn) Then
                    Throw New InvalidOperationException("No connection is open under the key '" & strUniqueId & "'.")
                End If
            End SyncLock
            Dim ds As New DataSet()
            SyncLock cn
                Using cmd As New SqlCommand(strSPName, cn)
                    cmd.CommandType = CommandType.StoredProcedure
                    SqlCommandBuilder.DeriveParameters(cmd)
                    Dim position As Integer = 0
                    For Each prm As SqlParameter In cmd.Parameters
                        If prm.Direction = ParameterDirection.ReturnValue Then Continue For
                        position += 1
                        If colParam IsNot Nothing AndAlso position <= colParam.Count AndAlso colParam(position) IsNot Nothing Then
                            prm.Value = colParam(position)
                        Else
                            prm.Value = DBNull.Value
                        End If
                    Next
                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(ds)
                    End Using
                End Using
            End SyncLock
            Return ds
        End Function

        Public Function FuncGetConnString() As String
            Return New THEMEPROCBSFRW.FRW.CBS_Config.CBS_Config().GetCnStr()
        End Function

        Public Function FuncCloseConnection(ByVal strUniqueId As String) As Boolean
            Dim cn As SqlConnection = Nothing
            SyncLock Connections
                If strUniqueId Is Nothing OrElse Not Connections.TryGetValue(strUniqueId, cn) Then Return False
                Connections.Remove(strUniqueId)
            End SyncLock
            cn.Close()
            Return True
        End Function
    End Class

    Public Class DataAccess

        Public Enum UdtDataAccessType
            SqlServer = 1
        End Enum

        Public Property propDBType As UdtDataAccessType
    End Class

End Namespace
