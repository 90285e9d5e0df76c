Imports System.Data.SqlClient
Imports System.IO

Imports System.Net.Mail
Imports System.Runtime.Serialization.Formatters.Binary


Imports System.Net

''' <summary>
''' Runs once, as soon as the form is activated, to update the program files in the application's
''' startup folder and then end the process. Button1_Click first lists the FTP location to see
''' whether it is reachable. It then downloads gst.zip over HTTPS and renames the current
''' BNeedsNew.exe and BNeeds_Installation.exe to backup names. Finally, it hands the zip to WinRAR
''' for extraction into the startup folder. If WinRAR cannot be found, the backups get their names
''' back.
''' </summary>
Public Class Form1
    Dim MobileNo As String
    Dim msgdet As String
    Dim FileName As String
    Dim FilePath As String
    Dim FileName1 As String
    Dim FilePath1 As String
    Dim insid As String
    Dim Token As String
    Dim Wapuserid As String

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Try
            Try

                Dim ftpUrl As String = "ftp://vendor.example/Downloads/gst.zip" 'Replace with your FTP server URL and path
                Dim username As String = "FTP_USERNAME_PLACEHOLDER"
                Dim password As String = "FTP_PASSWORD_PLACEHOLDER"


                ' Create a FtpWebRequest object to connect to the FTP server
                Dim request As FtpWebRequest = DirectCast(WebRequest.Create(ftpUrl), FtpWebRequest)

                ' Set the request credentials (username and password)
                request.Credentials = New NetworkCredential(username, password)
                ' The listing is only a reachability check and nothing is read from it; if
                ' GetResponse throws, the inner Catch skips the download and renames.
                request.Method = WebRequestMethods.Ftp.ListDirectory

                ' Get the FTP server response
                Dim response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)
                Dim reader As New StreamReader(response.GetResponseStream())

                reader.Close()
                response.Close()

                ' Dir returns an empty string when nothing matches, so any earlier zip is deleted
                ' before DownloadFile writes a fresh one.
                If Dir(Application.StartupPath & "\gst.zip") <> "" Then
                    Kill(Application.StartupPath & "\gst.zip")
                End If
                Using client As New WebClient()
                    ' This sets TLS 1.2 for the whole process before the HTTPS download starts.
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    client.DownloadFile("https://www.vendor.example/downloads/gst.zip", Application.StartupPath & "\gst.zip")
                End Using
                ' The old backup is deleted first because File.Move throws when the destination
                ' already exists.
                If Dir(Application.StartupPath & "\BNeedsNewold.exe") <> "" Then
                    Kill(Application.StartupPath & "\BNeedsNewold.exe")
                End If
                If System.IO.File.Exists(Application.StartupPath & "\BNeedsNew.exe") = True Then
                    System.IO.File.Move(Application.StartupPath & "\BNeedsNew.exe", Application.StartupPath & "\BNeedsNewold.exe")
                End If


                If Dir(Application.StartupPath & "\BNeeds_InstallationOLD.exe") <> "" Then
                    Kill(Application.StartupPath & "\BNeeds_InstallationOLD.exe")
                End If
                If System.IO.File.Exists(Application.StartupPath & "\BNeeds_Installation.exe") = True Then
                    System.IO.File.Move(Application.StartupPath & "\BNeeds_Installation.exe", Application.StartupPath & "\BNeeds_InstallationOLD.exe")
                End If

                Dim zipFilePath As String = Application.StartupPath & "\gst.zip"
                ' The trailing backslash gives WinRAR the startup folder as the place to extract
                ' into.
                Dim extractFolder As String = Application.StartupPath & "\" ' Replace with the desired extraction folder path

                ' The backups are only renamed back when no WinRAR executable was found; after a
                ' successful launch they stay as they are.
                If ExtractZipUsingWinRAR(zipFilePath, extractFolder) = False Then
                    ' Nothing was unpacked, so the old programs take back their names.
                    If System.IO.File.Exists(Application.StartupPath & "\BNeedsNewold.exe") = True Then
                        System.IO.File.Move(Application.StartupPath & "\BNeedsNewold.exe", Application.StartupPath & "\BNeedsNew.exe")
                    End If
                    If System.IO.File.Exists(Application.StartupPath & "\BNeeds_InstallationOLD.exe") = True Then
                        System.IO.File.Move(Application.StartupPath & "\BNeeds_InstallationOLD.exe", Application.StartupPath & "\BNeeds_Installation.exe")
                    End If
                End If
            Catch ex As Exception
                ' The error is only written to the console, and End below still closes the
                ' application.
                Console.WriteLine("Error: " & ex.Message)
            End Try

            End
        Catch ex As Exception
            MsgBox(ex.Message)
            End
        End Try
    End Sub
    Public Function ExtractZipUsingWinRAR(ByVal zipFilePath As String, ByVal extractFolder As String) As Boolean
        ' The x86 install path is tried first, then Program Files; the message shows the second
        ' path tried.
        Dim winrarPath As String = "C:\Program Files (x86)\WinRAR\WinRAR.exe" ' Update this path if WinRAR is installed in a different location

        ' Check if WinRAR exists
        If Dir(winrarPath) = "" Then
            winrarPath = "C:\Program Files\WinRAR\WinRAR.exe"
            If Dir(winrarPath) = "" Then
                MsgBox("WinRAR not found at: " & winrarPath, vbExclamation)
                Return False
            End If

        End If
        ' Construct the extraction command
        Dim cmdArgs As String = " x -o+ """ & zipFilePath & """ """ & extractFolder & """"

        ' Execute the WinRAR command
        Shell("""" & winrarPath & """" & cmdArgs, vbNormalFocus, False)

        ' Shell is called with Wait set to False, so True means WinRAR was started, and extraction
        ' may still be running when the application ends.
        Return True
    End Function
    Private Sub Form1_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        Try
            ' Passing Nothing is fine because Button1_Click uses neither argument; its End stops
            ' the process, so this runs only once.
            Button1_Click(Nothing, Nothing)
        Catch ex As Exception
            ' Err.Description reports the exception that was just caught.
            MsgBox(Err.Description)
        End Try
    End Sub

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

  
End Class
