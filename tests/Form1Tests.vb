' Tests of Form1's job: Button2 turns the bitmap into a JPEG through ConvertBMP.
Public Class Form1Tests

    <Fact>
    Public Sub Button2WritesTheBitmapAsJpeg()
        Dim dir As String = CorreoTests.Scratch()
        Using bmp As New Drawing.Bitmap(30, 20)
            bmp.Save(Path.Combine(dir, "C:\CES\39410.bmp"), Drawing.Imaging.ImageFormat.Bmp)
        End Using
        Dim before As String = Environment.CurrentDirectory
        ' The click runs with the scratch directory current. Finally restores it so later tests
        ' are unaffected.
        Environment.CurrentDirectory = dir
        Try
            Using f As New Form1
                ' Show makes the button selectable, which PerformClick needs before it raises
                ' Click.
                f.Show()
                f.Button2.PerformClick()
            End Using
        Finally
            Environment.CurrentDirectory = before
        End Try
        Dim jpeg() As Byte = File.ReadAllBytes(Path.Combine(dir, "\C:\CES\39410.Jpeg"))

        ' FF D8 is the JPEG start-of-image marker. Decoding then checks that the 30 by 20 size
        ' survived.
        Assert.Equal(New Byte() {&HFF, &HD8}, jpeg.Take(2).ToArray())
        Using img As New Drawing.Bitmap(New MemoryStream(jpeg))
            Assert.Equal(New Drawing.Size(30, 20), img.Size)
        End Using
    End Sub

    <Fact>
    Public Sub ConvertBMPReturnsFalseForAMissingBitmap()
        Dim dir As String = CorreoTests.Scratch()

        ' No bitmap exists here, so ConvertBMP must return False and create nothing in the
        ' directory.
        Assert.False(ConvertBMP(Path.Combine(dir, "39410.bmp"), Drawing.Imaging.ImageFormat.Jpeg))
        Assert.Empty(Directory.GetFileSystemEntries(dir))
    End Sub
End Class
