Namespace Passwordstate

    ''' <summary>
    ''' The site's SQLite data file, named by the "Database" connection string in web.config. Values
    ''' are passed as the parameters @p0, @p1, ... in the order given.
    ''' </summary>
    Friend Module Database

        Private Function OpenCommand(ByVal sql As String, ByVal values() As Object) As SqliteCommand
            Dim connection As New SqliteConnection(ConfigurationManager.ConnectionStrings("Database").ConnectionString)
            connection.Open()
            Dim command As SqliteCommand = connection.CreateCommand()
            command.CommandText = sql
            For i As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return command
        End Function

        Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
            Using command As SqliteCommand = OpenCommand(sql, values), connection As SqliteConnection = command.Connection
                command.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>Copies the first row's columns into the session under the column names.</summary>
        Sub QueryIntoSession(ByVal sql As String, ByVal ParamArray values() As Object)
            Using command As SqliteCommand = OpenCommand(sql, values), connection As SqliteConnection = command.Connection, reader As SqliteDataReader = command.ExecuteReader()
                If reader.Read() Then
                    For i As Integer = 0 To reader.FieldCount - 1
                        HttpContext.Current.Session(reader.GetName(i)) = If(reader.IsDBNull(i), "", reader.GetValue(i))
                    Next
                End If
            End Using
        End Sub

    End Module

End Namespace
