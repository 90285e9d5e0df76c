Imports System.Reflection
Imports Mono.Data.Sqlite

''' <summary>
''' The form reads Access.nmi beside the program (Application.StartupPath, the folder of the
''' process's first argument), which in the test host is the host's own folder. So each test of the
''' form runs again in a process of this exe, started from the test folder like the program.
''' </summary>
Public Module Child
    Public Sub Main(ByVal args() As String)
        Dim test = GetType(Child).Assembly.GetType(args(0))
        Try
            test.GetMethod(args(1)).Invoke(Activator.CreateInstance(test), Nothing)
        Catch ex As TargetInvocationException
            Console.Error.WriteLine(ex.InnerException.ToString())
            Environment.Exit(1)
        End Try
        Environment.Exit(0)
    End Sub

    ''' <summary>In the test host, runs the test in a child process and returns True; in the child, False.</summary>
    Public Function RanInChild(ByVal test As Type, <Runtime.CompilerServices.CallerMemberName> Optional ByVal method As String = "") As Boolean
        If Path.GetFileName(Environment.GetCommandLineArgs()(0)) = "CloudMapping.Tests.exe" Then Return False
        Dim start As New Diagnostics.ProcessStartInfo("mono", "CloudMapping.Tests.exe " & test.FullName & " " & method) With {
            .UseShellExecute = False, .RedirectStandardError = True, .WorkingDirectory = Environment.CurrentDirectory}
        Using process = Diagnostics.Process.Start(start)
            Dim errors = process.StandardError.ReadToEnd()
            process.WaitForExit()
            Assert.True(process.ExitCode = 0, errors)
        End Using
        Return True
    End Function
End Module

''' <summary>
''' A fresh copy of the example for each test (make-example.sh), the form opened on it as the
''' program opens it, and a look at the databases that goes round the form.
''' </summary>
Public Class Example
    Implements IDisposable
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "cloudmapping-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Form As CloudMapping.frmCloudMapping

    Public Sub New()
        Dim make = Diagnostics.Process.Start("bash", "example/make-example.sh " & Root)
        make.WaitForExit()
        Assert.Equal(0, make.ExitCode)
        Environment.SetEnvironmentVariable("SQLSERVER_STUB_ROOT", Root)
        Form = New CloudMapping.frmCloudMapping()
        Form.Show()
    End Sub

    ''' <summary>Runs sql on a database of the example: "cloud", "master" or "tran".</summary>
    Public Function Query(ByVal database As String, ByVal sql As String) As DataTable
        Dim file = Path.Combine(Root, If(database = "cloud", "cloudsql.example/CloudDb.db", If(database = "master", "localhost/C01Admindb.db", "localhost/C01Trans.db")))
        Using connection As New SqliteConnection("Data Source=" & file)
            Dim table As New DataTable()
            Dim adapter As New SqliteDataAdapter(sql, connection)
            adapter.Fill(table)
            Return table
        End Using
    End Function

    Public Function CloudTables() As String
        Dim names As New List(Of String)
        For Each row As DataRow In Query("cloud", "SELECT name FROM sqlite_master WHERE type = 'table' AND name <> 'sys_procedures' ORDER BY name COLLATE NOCASE").Rows
            names.Add(row(0).ToString())
        Next
        Return String.Join(",", names)
    End Function

    ''' <summary>The rows of a table as text, ordered, for comparing the cloud with the source.</summary>
    Public Function Rows(ByVal database As String, ByVal sql As String) As String
        Dim lines As New List(Of String)
        For Each row As DataRow In Query(database, sql).Rows
            lines.Add(String.Join("|", row.ItemArray))
        Next
        Return String.Join(ControlChars.Lf, lines)
    End Function

    ''' <summary>The cloud table holds the same rows as the source database's table of that name.</summary>
    Public Sub AssertCopied(ByVal database As String, ByVal table As String)
        Assert.Equal(Rows(database, "SELECT * FROM " & table & " ORDER BY 1, 2"), Rows("cloud", "SELECT * FROM " & table & " ORDER BY 1, 2"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
    End Sub
End Class

''' <summary>Answers, in order, the message boxes that the form shows while it lives, and counts them.</summary>
Public Class MessageBoxAnswers
    Implements IDisposable
    Private ReadOnly Answers As Queue(Of DialogResult)
    Private ReadOnly Ticker As New Timer With {.Interval = 50}
    Private Answered As Form
    Public Shown As Integer

    Public Sub New(ParamArray answers() As DialogResult)
        Me.Answers = New Queue(Of DialogResult)(answers)
        AddHandler Ticker.Tick, AddressOf Answer
        Ticker.Start()
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each box As Form In Application.OpenForms
            If box IsNot Answered AndAlso box.GetType().Name.Contains("MessageBox") Then
                Answered = box
                Shown += 1
                box.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.Cancel)
                Exit For
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub
End Class
