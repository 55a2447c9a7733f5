' Tests of the command-line job: Sub main run as its callers run it, and the error paths it rests on.
Public Class CorreoTests

    Friend Shared Function Scratch() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        ' Assigning to the function name sets the result while still letting Stop run afterwards,
        ' so the port is free again for the server or, in the first run, left with nothing
        ' listening.
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ' Runs the built program with mono in dir, and gives its exit code, or -1 when it ran past a minute.
    Private Shared Function RunProgram(ByVal dir As String, ByVal ParamArray args() As String) As Integer
        Dim exe As String = GetType(Form1).Assembly.Location
        ' Each argument is wrapped in double quotes and the pieces are joined with
        ' quote-space-quote, so an argument with spaces, such as "Asunto de prueba", reaches the
        ' program as a single argument.
        Dim info As New ProcessStartInfo("mono", """" & exe & """ """ & String.Join(""" """, args) & """")
        ' The program runs in the scratch directory, where the test creates the attachment and
        ' afterwards looks for it and its sent copy.
        info.WorkingDirectory = dir
        info.UseShellExecute = False
        Using p As Process = Process.Start(info)
            If p.WaitForExit(60000) Then Return p.ExitCode
            p.Kill()
            Return -1
        End Using
    End Function

    ' Starts aiosmtpd on port, printing each mail it receives, and waits until it listens.
    Private Shared Function StartServer(ByVal port As Integer) As Process
        ' With -u, Python writes its output unbuffered, so every printed mail reaches the
        ' redirected standard output that the test reads after killing the server.
        Dim info As New ProcessStartInfo("/usr/bin/python3", "-u -m aiosmtpd -n -l 127.0.0.1:" & port)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        StartServer = Process.Start(info)
        ' Up to 100 tries, 100 ms apart, gives the server about ten seconds. A refused connection
        ' throws SocketException, and the process is returned even if it never listened.
        For intento As Integer = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Function

    <Fact>
    Public Sub MainSendsTheFileAndMovesItToEnviados()
        Dim dir As String = Scratch()
        File.WriteAllText(Path.Combine(dir, "adjunto.txt"), "contenido del adjunto")
        Dim port As Integer = FreePort()
        Dim args() As String = {"origen@ejemplo.org", "destino@ejemplo.org", "Asunto de prueba", "Texto del correo",
                                "adjunto.txt", "127.0.0.1", "usuario", "clave", port.ToString()}

        ' Nothing listens yet: the mail is not sent, so the file stays and the exit code tells it.
        Assert.Equal(1, RunProgram(dir, args))
        Assert.True(File.Exists(Path.Combine(dir, "adjunto.txt")))
        Assert.False(File.Exists(Path.Combine(dir, "c:\CES\ENVIADOS\adjunto.txt")))

        ' The server listens on the same port that the first run failed to reach.
        Dim server As Process = StartServer(port)
        Try
            Assert.Equal(0, RunProgram(dir, args))
        Finally
            ' Killing the server in Finally keeps it from outliving a failed assertion.
            server.Kill()
        End Try
        ' ReadToEnd returns once the killed process closes its output.
        Dim received As String = server.StandardOutput.ReadToEnd()

        ' Splitting on the marker and skipping the text before the first one leaves one piece per
        ' mail. Single therefore checks that only the second run delivered.
        Assert.Single(received.Split(New String() {"MESSAGE FOLLOWS"}, StringSplitOptions.None).Skip(1))
        Assert.Contains("From: origen@ejemplo.org", received)
        Assert.Contains("To: destino@ejemplo.org", received)
        Assert.Contains("Subject: Asunto de prueba", received)
        Assert.Contains("Texto del correo", received)
        Assert.Contains("filename=adjunto.txt", received)
        ' The attachment is expected base64-encoded, so the check encodes the ASCII bytes of the
        ' same text.
        Assert.Contains(Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("contenido del adjunto")), received)
        Assert.False(File.Exists(Path.Combine(dir, "adjunto.txt")))
        Assert.Equal("contenido del adjunto", File.ReadAllText(Path.Combine(dir, "c:\CES\ENVIADOS\adjunto.txt")))
    End Sub

    <Fact>
    Public Sub MainEndsAndLeavesTheFileWhenItsSentNameIsTaken()
        Dim dir As String = Scratch()
        File.WriteAllText(Path.Combine(dir, "adjunto.txt"), "nuevo")
        ' A file already holds the sent name before the run.
        File.WriteAllText(Path.Combine(dir, "c:\CES\ENVIADOS\adjunto.txt"), "anterior")

        Dim port As Integer = FreePort()
        Dim server As Process = StartServer(port)
        Try
            ' Exit code 0 with both files unchanged shows the mail was sent but the move did not
            ' replace the existing copy.
            Assert.Equal(0, RunProgram(dir, "origen@ejemplo.org", "destino@ejemplo.org", "Asunto", "Texto",
                                       "adjunto.txt", "127.0.0.1", "usuario", "clave", port.ToString()))
        Finally
            server.Kill()
        End Try
        Assert.Equal("nuevo", File.ReadAllText(Path.Combine(dir, "adjunto.txt")))
        Assert.Equal("anterior", File.ReadAllText(Path.Combine(dir, "c:\CES\ENVIADOS\adjunto.txt")))
    End Sub
End Class
