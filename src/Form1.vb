''' <summary>
''' Window shown when the program starts without arguments; its buttons call the module's Enviar and
''' ConvertBMP directly, using whatever values the module fields hold.
''' </summary>
Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Enviar()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim Resultado As Boolean
        ' Converts one fixed bitmap, writing C:\CES\39410.Jpeg beside it.
        Resultado = ConvertBMP("C:\CES\39410.bmp", Drawing.Imaging.ImageFormat.Jpeg)
        If Not Resultado Then MsgBox("No se pudo convertir C:\CES\39410.bmp")
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

    End Sub
End Class
