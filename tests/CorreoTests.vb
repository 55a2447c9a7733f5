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
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ' Runs the built program with mono in dir, and tells whether it ended within a minute.
    Private Shared Function RunProgram(ByVal dir As String, ByVal ParamArray args() As String) As Boolean
        Dim exe As String = GetType(Form1).Assembly.Location
        Dim info As New ProcessStartInfo("mono", """" & exe & """ """ & String.Join(""" """, args) & """")
        info.WorkingDirectory = dir
        info.UseShellExecute = False
        Using p As Process = Process.Start(info)
            If p.WaitForExit(60000) Then Return True
            p.Kill()
            Return False
        End Using
    End Function

    <Fact>
    Public Sub MainSendsTheFileAndMovesItToEnviados()
        Dim dir As String = Scratch()
        File.WriteAllText(Path.Combine(dir, "adjunto.txt"), "contenido del adjunto")
        Dim port As Integer = FreePort()
        Dim info As New ProcessStartInfo("/usr/bin/python3", "-u -m aiosmtpd -n -l 127.0.0.1:" & port)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Dim server As Process = Process.Start(info)
        Try
            For intento As Integer = 1 To 100
                Try
                    Using c As New TcpClient("127.0.0.1", port)
                    End Using
                    Exit For
                Catch ex As SocketException
                    Threading.Thread.Sleep(100)
                End Try
            Next
            Assert.True(RunProgram(dir, "origen@ejemplo.org", "destino@ejemplo.org", "Asunto de prueba",
                                   "Texto del correo", "adjunto.txt", "127.0.0.1", "usuario", "clave", port.ToString()))
        Finally
            server.Kill()
        End Try
        Dim received As String = server.StandardOutput.ReadToEnd()

        Assert.Single(received.Split(New String() {"MESSAGE FOLLOWS"}, StringSplitOptions.None).Skip(1))
        Assert.Contains("From: origen@ejemplo.org", received)
        Assert.Contains("To: destino@ejemplo.org", received)
        Assert.Contains("Subject: Asunto de prueba", received)
        Assert.Contains("Texto del correo", received)
        Assert.Contains("filename=adjunto.txt", received)
        Assert.Contains(Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("contenido del adjunto")), received)
        Assert.False(File.Exists(Path.Combine(dir, "adjunto.txt")))
        Assert.Equal("contenido del adjunto", File.ReadAllText(Path.Combine(dir, "c:\CES\ENVIADOS\adjunto.txt")))
    End Sub

    <Fact>
    Public Sub MainEndsAndLeavesTheFileWhenItsSentNameIsTaken()
        Dim dir As String = Scratch()
        File.WriteAllText(Path.Combine(dir, "adjunto.txt"), "nuevo")
        File.WriteAllText(Path.Combine(dir, "c:\CES\ENVIADOS\adjunto.txt"), "anterior")

        Assert.True(RunProgram(dir, "origen@ejemplo.org", "destino@ejemplo.org", "Asunto", "Texto",
                               "adjunto.txt", "127.0.0.1", "usuario", "clave", FreePort().ToString()))
        Assert.Equal("nuevo", File.ReadAllText(Path.Combine(dir, "adjunto.txt")))
        Assert.Equal("anterior", File.ReadAllText(Path.Combine(dir, "c:\CES\ENVIADOS\adjunto.txt")))
    End Sub

    <Fact>
    Public Sub EnviarReturnsFalseWhenNothingListens()
        RutaArchivoCorreo = Path.Combine(Scratch(), "adjunto.txt")
        File.WriteAllText(RutaArchivoCorreo, "contenido")
        CorreoRemitente = "origen@ejemplo.org"
        CorreoDestinatario = "destino@ejemplo.org"
        ServidorSMTP = "127.0.0.1"
        Puerto = FreePort().ToString()

        Assert.False(Enviar())
    End Sub
End Class
