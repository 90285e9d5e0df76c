' Stand-in for SQL Server's SqlDataAdapter (see SqlConnection.vb). Fill opens a closed connection
' for the read and closes it again, as ADO.NET does. Each value comes back as SQLite stored it:
' text as a String, whatever the column's declared type, so that a date copied as text keeps
' its form; a number as its column's type.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.SqlClient

    Public NotInheritable Class SqlDataAdapter
        Public Property SelectCommand As SqlCommand

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommand As SqlCommand)
            Me.SelectCommand = selectCommand
        End Sub

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Dim connection = SelectCommand.Connection
            Dim wasClosed = connection.State = ConnectionState.Closed
            If wasClosed Then connection.Open()
            Try
                connection.Prepare(SelectCommand.Inner, SelectCommand.CommandText)
                Using reader = SelectCommand.Inner.ExecuteReader()
                    For i = 0 To reader.FieldCount - 1
                        If Not dataTable.Columns.Contains(reader.GetName(i)) Then dataTable.Columns.Add(reader.GetName(i), GetType(Object))
                    Next
                    Dim count = 0
                    While reader.Read()
                        Dim row = dataTable.NewRow()
                        For i = 0 To reader.FieldCount - 1
                            row(reader.GetName(i)) = StoredValue(reader, i)
                        Next
                        dataTable.Rows.Add(row)
                        count += 1
                    End While
                    Return count
                End Using
            Finally
                If wasClosed Then connection.Close()
            End Try
        End Function

        Private Shared Function StoredValue(ByVal reader As SqliteDataReader, ByVal i As Integer) As Object
            If reader.IsDBNull(i) Then Return DBNull.Value
            Try
                Return reader.GetString(i)
            Catch ex As InvalidCastException
                Return reader.GetValue(i)
            End Try
        End Function
    End Class
End Namespace
