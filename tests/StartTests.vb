Public Class StartTests

    <Fact>
    Public Sub ProgramStartsWithBlankMapDrawn()
        Dim f As frmMain = Program()
        Assert.NotNull(f.Display)
        Dim Picture As PictureBox = Member(f, "picMain")
        Dim Shown As Bitmap = Picture.Image
        Assert.Equal(CType(Member(f, "BackgroundColor"), Color).ToArgb, Shown.GetPixel(Shown.Width \ 2, Shown.Height \ 2).ToArgb)
        Assert.Empty(Boxes)
    End Sub

    <Fact>
    Public Sub MapZoomStepKeepsViewCentre()
        Dim f As frmMain = Program()
        Dim View As MapView = Member(f, "MapView")
        Dim Width As Integer = View.ImageDestination.Width
        Dim Centre As Double = (View.PicX + Width / 2) / View.ZoomFactor
        View.AdjustZoom(1)
        Pump()
        Assert.Equal(1.5F, View.ZoomFactor)
        Assert.InRange((View.PicX + Width / 2) / View.ZoomFactor, Centre - 1, Centre + 1)
    End Sub

    <Fact>
    Public Sub DrawTrackDrawsLoadedTrackWithAndWithoutPlayback()
        Dim f As frmMain = Program()
        Answer = AddressOf SelectAllTracks
        Invoke(f, "OpenUnknownFile", Data("tracks.gpx"))
        Dim Loaded As Track = Tracks(f)(0)

        Dim Whole As Integer = DrawnPixels(Loaded, False, 0)
        Assert.True(Whole > 100)
        Assert.False(Loaded.Playback)

        Dim Half As Integer = DrawnPixels(Loaded, True, CInt(Loaded.FinishTime.Subtract(Loaded.StartTime).TotalMilliseconds / 2))
        Assert.InRange(Half, Whole \ 4, Whole * 3 \ 4)
        Assert.True(Loaded.Playback)

        Assert.Equal(0, DrawnPixels(Loaded, True, -1000))
        Assert.False(Loaded.Playback)
    End Sub

    Private Function DrawnPixels(ByVal Loaded As Track, ByVal Playing As Boolean, ByVal PlaybackTime As Integer) As Integer
        Dim Destination As New frmMain.ImageDestinationStructure With {.Width = 800, .Height = 800, .ZoomFactor = 1}
        Dim Count As Integer = 0
        Loaded.ZeroTime = Loaded.StartTime
        Using Image As New Bitmap(800, 800), g As Graphics = Graphics.FromImage(Image)
            Destination.Graphics = g
            Loaded.DrawTrack(Destination, Program().Display.TrackChecked, True, Playing, PlaybackTime)
            For x As Integer = 0 To 799
                For y As Integer = 0 To 799
                    If Image.GetPixel(x, y).A <> 0 Then Count += 1
                Next
            Next
        End Using
        Return Count
    End Function

End Class
