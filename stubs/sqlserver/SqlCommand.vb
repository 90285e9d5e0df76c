' Stand-in for SQL Server's SqlCommand (see SqlConnection.vb): it runs its text, turned into
' SQLite's by its connection, through a Mono.Data.Sqlite command that also holds its parameters.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.SqlClient

    Public NotInheritable Class SqlCommand
        Public Property CommandText As String
        Public Property Connection As SqlConnection
        Public Property Transaction As SqlTransaction
        Friend ReadOnly Inner As New SqliteCommand()

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As SqlConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
            Me.New(cmdText, connection)
            Me.Transaction = transaction
        End Sub

        Public ReadOnly Property Parameters As SqliteParameterCollection
            Get
                Return Inner.Parameters
            End Get
        End Property

        Public Function ExecuteNonQuery() As Integer
            Connection.Prepare(Inner, CommandText)
            Return Inner.ExecuteNonQuery()
        End Function
    End Class
End Namespace
