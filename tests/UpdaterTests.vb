Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Net.Sockets
Imports Xunit

' Runs Updater.exe as a user would, from a copy of its build output that holds an older notes.txt,
' against the stand-in update server, with an iTunes and a StreamBeats process running. The server
' speaks only TLS, with a certificate for the update server's name that only Mono under HOME trusts.
Public Class UpdaterTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own fresh temporary folders, because xUnit builds a new instance for
    ''' every test; Dispose deletes all three.
    ''' </summary>
    Private ReadOnly built As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly appDir As String = NewFolder()
    Private ReadOnly served As String = NewFolder()
    Private ReadOnly home As String = NewFolder()
    Private ReadOnly port As Integer
    Private ReadOnly server, iTunes, mainProgram As Process

    Public Sub New()
        File.Copy(Path.Combine(built, "Updater.exe"), Path.Combine(appDir, "Updater.exe"))
        File.Copy(Path.Combine(built, "Shell32.dll"), Path.Combine(appDir, "Shell32.dll"))
        File.WriteAllText(Path.Combine(appDir, "notes.txt"), "old")
        ' Binding port 0 lets the system pick a free port, which is read and released so that the
        ' server and every child's http_proxy can share it.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        ' Runs in home, so key.pem, cert.pem and server.pfx land there; the name matches the host
        ' the updater asks for.
        Run("openssl", "req -x509 -newkey rsa:2048 -nodes -subj /CN=downloads.example -days 1 -keyout key.pem -out cert.pem")
        ' The empty export password matches the empty one UpdateServer passes when it loads
        ' server.pfx.
        Run("openssl", "pkcs12 -export -in cert.pem -inkey key.pem -out server.pfx -passout pass: -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1")
        Run("cert-sync", "--user cert.pem")
        server = Start(Path.Combine(built, "UpdateServer.exe") & " " & port & " " & served & " " & Path.Combine(home, "server.pfx"))
        ' Waits for the server's "Serving" line, so no updater starts before the listener is
        ' accepting.
        server.StandardOutput.ReadLine()
        iTunes = StartSleeper("iTunes")
        mainProgram = StartSleeper("StreamBeats")
    End Sub

    <Fact>
    Public Sub UpdateReplacesFilesEndsRunningProgramsAndOpensTheMainProgram()
        Dim package = Directory.CreateDirectory(Path.Combine(served, "package")).FullName
        File.Copy(Path.Combine(built, "StreamBeats.exe"), Path.Combine(package, "StreamBeats.exe"))
        File.WriteAllText(Path.Combine(package, "notes.txt"), "new")
        Directory.CreateDirectory(Path.Combine(package, "sub"))
        File.WriteAllText(Path.Combine(package, "sub", "data.txt"), "data")
        ' The server answers any GET whose path ends in updates.zip with this file, and with 404
        ' when it is missing.
        ZipFile.CreateFromDirectory(package, Path.Combine(served, "updates.zip"))

        Dim updater = Start(Path.Combine(appDir, "Updater.exe"))
        Assert.True(updater.WaitForExit(60000))
        ' Passes only if the updater opened the StreamBeats.exe unpacked into appDir and its line
        ' reached the updater's redirected output.
        Assert.Contains("StreamBeats started from " & appDir, updater.StandardOutput.ReadToEnd())
        Assert.Equal("new", File.ReadAllText(Path.Combine(appDir, "notes.txt")))
        Assert.Equal("data", File.ReadAllText(Path.Combine(appDir, "sub", "data.txt")))
        ' The downloaded archive must be gone once it is unpacked.
        Assert.False(File.Exists(Path.Combine(appDir, "updates.zip")))
        ' The sleepers would run for 600 seconds, so exiting within 5 shows the updater ended them
        ' by name.
        Assert.True(iTunes.WaitForExit(5000))
        Assert.True(mainProgram.WaitForExit(5000))
    End Sub

    <Fact>
    Public Sub FailedDownloadWaitsAtItsMessageAndChangesNothing()
        ' No updates.zip is served here, so the download gets 404.
        Dim updater = Start(Path.Combine(appDir, "Updater.exe"))
        ' Still running after 12 seconds means the updater is waiting at its message rather than
        ' going on or quitting.
        Assert.False(updater.WaitForExit(12000))
        updater.Kill()
        Assert.DoesNotContain("StreamBeats started", updater.StandardOutput.ReadToEnd())
        Assert.Equal("old", File.ReadAllText(Path.Combine(appDir, "notes.txt")))
        Assert.False(iTunes.HasExited)
        Assert.False(mainProgram.HasExited)
    End Sub

    Private Function Start(arguments As String) As Process
        Dim info As New ProcessStartInfo("mono", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("http_proxy") = "http://127.0.0.1:" & port
        ' Keeps the certificate trust from cert-sync inside the test's own home folder.
        info.EnvironmentVariables("HOME") = home
        Return Process.Start(info)
    End Function

    Private Sub Run(command As String, arguments As String)
        Dim info As New ProcessStartInfo(command, arguments) With {.UseShellExecute = False, .WorkingDirectory = home}
        info.EnvironmentVariables("HOME") = home
        Process.Start(info).WaitForExit()
    End Sub

    ' A copy of /bin/sleep under the given name, so that the process has that name.
    Private Function StartSleeper(name As String) As Process
        Dim copy = Path.Combine(served, name)
        ' The process name comes from the file name, so the copy is named iTunes or StreamBeats.
        File.Copy("/bin/sleep", copy)
        Return Process.Start(copy, "600")
    End Function

    Private Shared Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In {server, iTunes, mainProgram}
            ' Only processes still running are killed, since the updater may already have ended
            ' the sleepers.
            If Not p.HasExited Then p.Kill()
        Next
        Directory.Delete(appDir, True)
        Directory.Delete(served, True)
        Directory.Delete(home, True)
    End Sub
End Class
