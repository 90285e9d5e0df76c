' Stand-in for SQL Server's SqlBulkCopy (see SqlConnection.vb): WriteToServer inserts every row
' of the DataTable into the destination table in one SQLite transaction, matching columns by
' ordinal.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.SqlClient

    Public NotInheritable Class SqlBulkCopy
        Private ReadOnly Connection As SqlConnection
        Public Property DestinationTableName As String

        Public Sub New(ByVal connection As SqlConnection)
            Me.Connection = connection
        End Sub

        Public Sub WriteToServer(ByVal table As DataTable)
            Dim names As New List(Of String)
            Dim values As New List(Of String)
            Using command As New SqliteCommand()
                Connection.Prepare(command, "SELECT name FROM pragma_table_info(@table)")
                command.Parameters.AddWithValue("@table", DestinationTableName)
                Using reader = command.ExecuteReader()
                    While reader.Read() AndAlso names.Count < table.Columns.Count
                        names.Add("""" & reader.GetString(0).Replace("""", """""") & """")
                        values.Add("@p" & values.Count)
                    End While
                End Using
            End Using
            If names.Count < table.Columns.Count Then Throw New InvalidOperationException("The given ColumnMapping does not match up with any column in the source or destination.")
            Using transaction = Connection.Sqlite.BeginTransaction()
                Using command As New SqliteCommand()
                    Connection.Prepare(command, "INSERT INTO [" & DestinationTableName & "] (" & String.Join(", ", names) & ") VALUES (" & String.Join(", ", values) & ")")
                    For Each row As DataRow In table.Rows
                        command.Parameters.Clear()
                        For i = 0 To values.Count - 1
                            ' Every source value is inserted as given, identity columns included.
                            ' SQL Server's SqlBulkCopy without KeepIdentity lets the destination
                            ' assign identity values instead.
                            command.Parameters.AddWithValue(values(i), row(i))
                        Next
                        command.ExecuteNonQuery()
                    Next
                End Using
                transaction.Commit()
            End Using
        End Sub
    End Class
End Namespace
