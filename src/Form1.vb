Imports System.IO
Imports Shell32
Imports System.Net
Imports System.Diagnostics
Imports System.ComponentModel
Imports System.Threading

Public Class Form1
    Dim StreamBeats_Path = Application.StartupPath
    Dim StreamBeats_Process
    Dim itunesProcess
    ''' <summary>
    ''' Runs AfterDownload on a separate STA thread that is started once, from
    ''' OnFileDownloadCompleted after a successful download.
    ''' </summary>
    Dim afterDownloadThread As New Thread(AddressOf AfterDownload)

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        downloadUpdates()
    End Sub
    Public Sub AfterDownload()

        ' Kills the running programs, unpacks, deletes the zip and launches StreamBeats, pausing
        ' two seconds between steps; progress updates go through Invoke because this runs off the
        ' UI thread.
        Thread.Sleep(2000)
        Prepare()
        Invoke(Sub()
                   Label_message.Text = "Unpacking Updates.."
                   ProgressBar1.Value = 70
               End Sub)
        Thread.Sleep(2000)
        UnZip()
        Invoke(Sub()
                   Label_message.Text = "Deleting junk files.."
                   ProgressBar1.Value = 90
               End Sub)

        Thread.Sleep(2000)
        DeleteZipFile()
        Invoke(Sub()
                   Label_message.Text = "Successfully Updated. Opening StreamBeats.."
                   ProgressBar1.Value = 100
               End Sub)
        Thread.Sleep(2000)
        OpenStreamBeats()


    End Sub
    Sub UnZip()
        Dim oShell As Shell
        Dim Dest As Shell32.Folder
        Dim Src As Shell32.Folder

        oShell = New Shell32.Shell
        Directory.CreateDirectory(StreamBeats_Path)
        Dest = oShell.NameSpace(StreamBeats_Path)
        Src = oShell.NameSpace(StreamBeats_Path & "\updates.zip")
        ' The options add up to 16, the Shell "Yes to All" flag, so existing files are overwritten
        ' without a prompt.
        Dest.CopyHere(Src.Items, 4 + 12)
    End Sub
    Private Sub Prepare()
        For Each proc As Process In Process.GetProcesses
            Try
                ' Matches process names exactly and case-sensitively, without the .exe extension.
                If proc.ProcessName.Equals("iTunes") = True Or proc.ProcessName.Equals("StreamBeats") = True Then
                    ' Failures to kill a process, such as access denied or an already exited
                    ' process, are swallowed so the loop continues.
                    proc.Kill()
                End If
            Catch ex As Exception

            End Try
        Next

    End Sub
    Private Sub OpenStreamBeats()
        Process.Start(StreamBeats_Path & "\StreamBeats.exe")

        ' Disposes the form on the UI thread after StreamBeats is launched.
        Me.Invoke(Sub()
                      Me.Dispose()
                  End Sub)

    End Sub
    Public Sub downloadUpdates()
        Label_message.Text = "Downloading new updates..."
        ProgressBar1.Value = 10
        Dim client As New WebClient()

        AddHandler client.DownloadFileCompleted, AddressOf OnFileDownloadCompleted

        ' Saves to the same zip path that UnZip reads and DeleteZipFile removes.
        client.DownloadFileAsync(New Uri("https://downloads.example/streambeats/updates/updates.zip"), (StreamBeats_Path & "\updates.zip"))


    End Sub
    ' Handle the download completed event

    Private Sub OnFileDownloadCompleted(ByVal sender As Object, ByVal e As AsyncCompletedEventArgs)
        CType(sender, WebClient).Dispose()
        If e.Cancelled Then
            ' A cancelled or failed download only shows a message, and the update thread is not
            ' started.
            MsgBox(e.Cancelled)
        ElseIf e.Error IsNot Nothing Then
            MsgBox(e.Error.Message)
        Else
            Invoke(Sub()
                       Label_message.Text = "New updates downloaded successfully. Preparing.."
                       ProgressBar1.Value = 50
                   End Sub)
            Thread.Sleep(2000)
            ' The apartment state must be set before Start, and Shell32's COM objects need STA.
            afterDownloadThread.SetApartmentState(ApartmentState.STA)
            afterDownloadThread.Start()

        End If

    End Sub
    Private Sub DeleteZipFile()
        File.Delete(StreamBeats_Path & "\updates.zip")
    End Sub
End Class
