''' <summary>
''' A folder holding the built BNeedsBackup.exe and old BNeedsNew.exe and BNeeds_Installation.exe,
''' with the vendor's stand-ins started again (vendor/start.sh), from which the program runs as
''' its users run it.
''' </summary>
Public Class Updater
    ''' <summary>
    ''' Each instance gets its own folder under the temp path, named with a fresh GUID, so no two
    ''' tests share files.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "bneeds-" & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal withWinRAR As Boolean)
        Directory.CreateDirectory(Folder)
        For Each name In {"BNeedsBackup.exe", "BNeedsBackup.exe.config"}
            ' The names are relative, so the built program and its config are copied from the
            ' current directory, and the tests must run from the folder that holds them.
            File.Copy(name, Path.Combine(Folder, name))
        Next
        File.WriteAllText(Path.Combine(Folder, "BNeedsNew.exe"), "old BNeedsNew")
        File.WriteAllText(Path.Combine(Folder, "BNeeds_Installation.exe"), "old BNeeds_Installation")
        ' vendor/start.sh is given the folder only when withWinRAR is True; a nonzero exit fails
        ' the test here, before the program is started.
        Assert.Equal(0, Run("bash", "vendor/start.sh" & If(withWinRAR, " " & Folder, "")).ExitCode)
    End Sub

    Public Shared Function Run(ByVal program As String, ByVal arguments As String, Optional ByVal display As String = Nothing) As Process
        Dim process = Start(program, arguments, Environment.CurrentDirectory, display)
        process.WaitForExit()
        Return process
    End Function

    Public Shared Function Start(ByVal program As String, ByVal arguments As String, ByVal folder As String, Optional ByVal display As String = Nothing) As Process
        ' Output is redirected so callers can read what a process prints, such as the window id
        ' from xdotool or the display number from Xvfb.
        Dim info As New ProcessStartInfo(program, arguments) With {.WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardOutput = True}
        ' MONO_IOMAP=all makes Mono map Windows-style paths, with backslashes and any letter case,
        ' onto the files that exist.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        If display IsNot Nothing Then info.EnvironmentVariables("DISPLAY") = display
        Return Process.Start(info)
    End Function

    Public Function StartProgram(Optional ByVal display As String = Nothing) As Process
        Return Start("mono", "BNeedsBackup.exe", Folder, display)
    End Function

    Public Function Read(ByVal name As String) As String
        Dim file = Path.Combine(Folder, name)
        ' A missing file gives Nothing instead of throwing, so tests can assert that a file is
        ' absent with Assert.Null.
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file), Nothing)
    End Function

    ''' <summary>WinRAR runs on after the program ends, so the new files are waited for.</summary>
    Public Sub AssertUnpacked()
        For Each name In {"BNeedsNew.exe", "BNeeds_Installation.exe"}
            Dim expected = File.ReadAllText(Path.Combine("vendor/gst", name))
            Dim waited = 0
            ' Polls every 100 ms for at most 10000 ms, which is 100 polls; if the file still
            ' differs after that, the assertion below fails on its current text.
            While Read(name) <> expected AndAlso waited < 10000
                Threading.Thread.Sleep(100)
                waited += 100
            End While
            Assert.Equal(expected, Read(name))
        Next
    End Sub
End Class
