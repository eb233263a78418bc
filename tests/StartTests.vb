''' <summary>
''' A fresh window must paint the map background colour at its centre and show no boxes.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub ProgramStartsWithBlankMapDrawn()
        Dim f As frmMain = Program()
        Dim Picture As PictureBox = Member(f, "picMain")
        Dim Shown As Bitmap = Picture.Image
        Assert.Equal(CType(Member(f, "BackgroundColor"), Color).ToArgb, Shown.GetPixel(Shown.Width \ 2, Shown.Height \ 2).ToArgb)
        Assert.Empty(Boxes)
    End Sub

End Class
