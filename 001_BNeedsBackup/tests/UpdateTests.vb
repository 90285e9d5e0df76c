''' <summary>
''' BNeedsBackup run as its users run it: a process under the display and its window manager, in a
''' folder holding the old programs, against the stand-ins for the vendor's servers and WinRAR.
''' </summary>
Public Class UpdateTests

    <Fact>
    Public Sub Opening_KeepsTheOldProgramsUnderOldNamesAndUnpacksTheNewOnes()
        Dim updater As New Updater(withWinRAR:=True)
        File.WriteAllText(Path.Combine(updater.Folder, "BNeedsNewold.exe"), "older BNeedsNew")
        File.WriteAllText(Path.Combine(updater.Folder, "gst.zip"), "a previous download")
        Using program = updater.StartProgram()
            Assert.True(program.WaitForExit(60000))
        End Using
        Assert.Equal("old BNeedsNew", updater.Read("BNeedsNewold.exe"))
        Assert.Equal("old BNeeds_Installation", updater.Read("BNeeds_InstallationOLD.exe"))
        Assert.NotEqual("a previous download", updater.Read("gst.zip"))
        updater.AssertUnpacked()
    End Sub

    <Fact>
    Public Sub ServerUnreachable_PrintsTheErrorAndEndsLeavingTheProgramsAlone()
        ' The FTP server, then the web server that gst.zip comes from.
        For Each server In {"vsftpd", "openssl"}
            Dim updater As New Updater(withWinRAR:=True)
            Updater.Run("pkill", "-x " & server)
            Using program = updater.StartProgram()
                Dim output = program.StandardOutput.ReadToEnd()
                Assert.True(program.WaitForExit(60000))
                Assert.Contains("Error: ", output)
            End Using
            Assert.Equal("old BNeedsNew", updater.Read("BNeedsNew.exe"))
            Assert.Equal("old BNeeds_Installation", updater.Read("BNeeds_Installation.exe"))
            Assert.Null(updater.Read("BNeedsNewold.exe"))
            Assert.Null(updater.Read("gst.zip"))
        Next
    End Sub

    <Fact>
    Public Sub NoWinRAR_ShowsTheMessageAndEndsWhenItIsClosed_GivingTheOldProgramsBackTheirNames()
        Dim updater As New Updater(withWinRAR:=False)
        Using program = updater.StartProgram()
            Dim message = Updater.Run("xdotool", "search --sync --name ^BNeedsBackup$").StandardOutput.ReadLine()
            Assert.False(program.HasExited)
            Assert.Equal("old BNeedsNew", updater.Read("BNeedsNewold.exe"))
            Updater.Run("xdotool", "key --window " & message & " Return")
            Assert.True(program.WaitForExit(10000))
        End Using
        Assert.Equal("old BNeedsNew", updater.Read("BNeedsNew.exe"))
        Assert.Equal("old BNeeds_Installation", updater.Read("BNeeds_Installation.exe"))
    End Sub

    ''' <summary>
    ''' On a display with no window manager the window is never activated, so only Button1 starts
    ''' the work: a click beside it does nothing.
    ''' </summary>
    <Fact>
    Public Sub Button1_UpdatesByHand()
        Dim updater As New Updater(withWinRAR:=True)
        Using screen = Updater.Start("Xvfb", "-displayfd 1 -screen 0 800x600x24", updater.Folder)
            Dim display = ":" & screen.StandardOutput.ReadLine()
            Try
                Using program = updater.StartProgram(display)
                    Dim window = Updater.Run("xdotool", "search --sync --name ^Form1$", display).StandardOutput.ReadLine()
                    Updater.Run("xdotool", "mousemove --window " & window & " 40 40 click 1", display)
                    Assert.False(program.WaitForExit(3000))
                    Assert.Null(updater.Read("BNeedsNewold.exe"))
                    Updater.Run("xdotool", "mousemove --window " & window & " 300 150 click 1", display)
                    Assert.True(program.WaitForExit(60000))
                End Using
            Finally
                screen.Kill()
            End Try
        End Using
        Assert.Equal("old BNeedsNew", updater.Read("BNeedsNewold.exe"))
        updater.AssertUnpacked()
    End Sub
End Class
