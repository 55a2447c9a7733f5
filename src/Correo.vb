' Sends one file as an email attachment over SMTP using settings taken from the command line, then
' moves that file into C:\CES\ENVIADOS. With no arguments it opens Form1 instead. main copies the
' arguments in order into the module fields, and Enviar reads only those fields, so they must be
' filled before it is called. ConvertBMP re-saves a bitmap in another image format beside the
' original.
Imports System
Imports System.Net
Imports System.Net.Mail
Module Correo
    Public CorreoRemitente As String
    Public CorreoDestinatario As String
    Public AsuntoCorreo As String
    Public MensajeCorreo As String
    Public RutaArchivoCorreo As String
    Public ServidorSMTP As String
    Public UsuarioCorreo As String
    Public ClaveCorreo As String
    Public Puerto As String

    ''' <summary>
    ''' Arguments are positional: sender, recipient, subject, body, attachment path, SMTP host,
    ''' user, password, port; any not given leave their field Nothing.
    ''' </summary>
    Sub main(ByVal args() As String)
        If args.Length = 0 Then
            Application.Run(New Form1)
            Exit Sub
        End If
        ' Slot 0 stays unused because filling starts at 1, so c(n) holds the nth argument.
        Dim c(10) As String
        Dim i As Long
        i = 1
        For Each s As String In args
            c(i) = s
            i = i + 1
        Next
        CorreoRemitente = c(1)
        CorreoDestinatario = c(2)
        AsuntoCorreo = c(3)
        MensajeCorreo = c(4)
        RutaArchivoCorreo = c(5)
        ServidorSMTP = c(6)
        UsuarioCorreo = c(7)
        ClaveCorreo = c(8)
        Puerto = c(9)
        ' A mail that was not sent leaves the file in place and ends with exit code 1.
        If Not Enviar() Then Environment.Exit(1)
        System.Threading.Thread.Sleep(4000)
        Dim Resultado As Boolean = False
        ' FileInfo is taken before the move so its Name builds the target, e.g. D:\out\a.pdf goes
        ' to C:\CES\ENVIADOS\a.pdf.
        Dim A As New IO.FileInfo(RutaArchivoCorreo)
        CreaCarpetaEnviados()
        i = 1
        ' Each failed MoveTo raises i; when i reaches 100, after 99 attempts, End stops the
        ' program with the file unmoved.
        While Resultado = False
            Try
                A.MoveTo("c:\CES\ENVIADOS" & "\" & A.Name)
                Resultado = True
            Catch
                Resultado = False
            End Try
            i = i + 1
            If i = 100 Then
                End
            End If
            Application.DoEvents()
        End While
    End Sub
    Sub CreaCarpetaEnviados()
        ' Errors are ignored, so an already existing folder does not stop the run.
        On Error Resume Next
        MkDir("C:\CES\ENVIADOS")
    End Sub

    ''' <summary>
    ''' Returns True only if Send completes, False on any send exception; a bad address or
    ''' attachment path throws before the Try and reaches the caller.
    ''' </summary>
    Function Enviar() As Boolean
        Dim Archivo As String = RutaArchivoCorreo
        Dim Msj As New MailMessage
        Dim Envio As New SmtpClient
        Dim Remitente As New MailAddress(CorreoRemitente)
        Dim Destino As New MailAddress(CorreoDestinatario)
        Msj.From = Remitente
        Msj.To.Add(Destino)
        Msj.Attachments.Add(New Mail.Attachment(Archivo))
        Msj.Subject = AsuntoCorreo
        Msj.Body = MensajeCorreo
        Envio.Host = ServidorSMTP
        Envio.Port = Puerto
        Envio.DeliveryMethod = SmtpDeliveryMethod.Network
        Envio.Credentials = New NetworkCredential(UsuarioCorreo, ClaveCorreo)
        Try
            Envio.Send(Msj)
            Return True
        Catch
            Return False
        Finally
            ' Disposing the message also disposes its attachment, letting go of the file that main
            ' later moves.
            Msj.Dispose()
            Envio.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' The new file keeps the folder and base name with the format name as extension, e.g.
    ''' C:\CES\x.bmp with Jpeg gives C:\CES\x.Jpeg; any load or save error returns False.
    ''' </summary>
    Function ConvertBMP(ByVal BMPFullPath As String, _
    ByVal imgFormat As System.Drawing.Imaging.ImageFormat) As Boolean
        Dim NewName As String
        Try
            Using Bmp As New System.Drawing.Bitmap(BMPFullPath)
                Dim Path As String = System.IO.Path.GetDirectoryName(BMPFullPath)
                Dim Name As String = System.IO.Path.GetFileNameWithoutExtension( _
                                               BMPFullPath)
                Name = Name & "." & imgFormat.ToString
                NewName = Path & "\" & Name
                Bmp.Save(NewName, imgFormat)
                Return True
            End Using
        Catch
            Return False
        End Try
    End Function
End Module
