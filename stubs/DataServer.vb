' Stands in for the office's data service, which has SQL Server behind it: this one runs the SQL on
' MariaDB through MySqlConnector. Only the members that TempStaff2 calls are here.
Imports MySqlConnector

Namespace RSObjectModel
    Public Class Application
        Public Shared ReadOnly Property DataService As New DataService
    End Class

    Public Class DataService
        Public ReadOnly Property DataServer As New DataServer
    End Class

    Public Class DataServer
        Private ConnectionString As String = If(Environment.GetEnvironmentVariable("RSDB_CONNECTION"),
            "Server=localhost;Database=tempstaff;User ID=tempstaff;Password=tempstaff")

        ''' <summary>
        ''' Runs the SQL as it is and returns its rows, or Nothing when it fails.
        ''' </summary>
        Public Function SQLQuery(sql As String) As DataTable
            Try
                Dim dt As New DataTable
                Using adapter As New MySqlDataAdapter(sql, ConnectionString)
                    adapter.Fill(dt)
                End Using
                Return dt
            Catch ex As MySqlException
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns as text the field of the row whose primary key equals id, or "" where none does.
        ''' </summary>
        Public Function GetItem(table As String, id As String, field As String) As String
            Using connection As New MySqlConnection(ConnectionString)
                connection.Open()
                Dim command As New MySqlCommand("SELECT COLUMN_NAME FROM information_schema.KEY_COLUMN_USAGE " &
                    "WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = @table AND CONSTRAINT_NAME = 'PRIMARY'", connection)
                command.Parameters.AddWithValue("@table", table)
                Dim key As String = command.ExecuteScalar()
                command = New MySqlCommand(String.Format("SELECT `{0}` FROM `{1}` WHERE `{2}` = @id", field, table, key), connection)
                command.Parameters.AddWithValue("@id", id)
                Return If(command.ExecuteScalar(), "").ToString
            End Using
        End Function
    End Class
End Namespace
