' Draws the GPS track held by frmMain into a scrollable, zoomable picture, and lets a
' Ctrl+left-click select the nearest track point. MapView owns scrolling, zoom and the drawing
' surface, and it raises DrawPicture whenever a redraw is needed. Each redraw first runs
' CalculateConversionFactors, which sets the edges and scale factors that ConvertPositionToPoint
' relies on, so the track is only drawn after that succeeds. Positions map to unzoomed picture
' units through a flat projection whose horizontal scale is reduced by the cosine of the track's
' mean latitude.
Option Explicit On

Public Class frmTrackView
    Private WithEvents MapView As MapView

    ''' <summary>
    ''' Pixels per degree at zoom 1; FactorX already includes the cosine of the mean latitude.
    ''' </summary>
    Private FactorX As Double
    Private FactorY As Double
    ''' <summary>
    ''' Longitude and latitude at the left and top of the map, including the margin.
    ''' </summary>
    Private WestEdge As Double
    Private NorthEdge As Double

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        MapView = New MapView(picMain, HScrollBar1, VScrollBar1, ZoomFactorToolStripComboBox)
        ResetViewSettings()
    End Sub

    ''' <summary>
    ''' Only the sign of Delta matters, so each wheel event changes the zoom by one step however far
    ''' the wheel turned.
    ''' </summary>
    Private Sub Form_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        If e.Delta < 0 Then
            MapView.AdjustZoom(-1)
        ElseIf e.Delta > 0 Then
            MapView.AdjustZoom(1)
        End If
    End Sub

    Private Sub picMain_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMain.MouseClick
        Dim X As Single, Y As Single, Distance As Single, DistanceMin As Single
        Dim TrackX As Single, TrackY As Single
        Dim Point As Integer, NearestPoint As Integer

        If e.Button <> MouseButtons.Left Then
            Exit Sub
        End If

        If Control.ModifierKeys <> Keys.Control Then
            Exit Sub
        End If

        ' Adds the scroll offset and divides by the zoom, putting the click in the same unzoomed
        ' units that ConvertPositionToPoint returns.
        X = (MapView.PicX + e.X) / MapView.ZoomFactor
        Y = (MapView.PicY + e.Y) / MapView.ZoomFactor

        With frmMain
            If Not .TrackLoaded Then Exit Sub

            ' Squared distances are compared, so no square root is needed; the large starting
            ' value ensures the first point replaces it.
            DistanceMin = 1.0E+30

            For Point = 0 To .TrackPoints - 1
                ConvertPositionToPoint(.Track(Point).Latitude, .Track(Point).Longitude, TrackX, TrackY)

                Distance = (X - TrackX) ^ 2 + (Y - TrackY) ^ 2
                If Distance < DistanceMin Then
                    DistanceMin = Distance
                    NearestPoint = Point
                End If
            Next Point

            .SetTrackCoordinates(.Track(NearestPoint).Latitude, .Track(NearestPoint).Longitude)
        End With
    End Sub

    Private Sub MapView_DrawPicture() Handles MapView.DrawPicture
        Dim Latitude As Double, Longitude As Double
        Dim OldHeight As Single, OldWidth As Single
        Dim X As Single, Y As Single

        If IsNothing(MapView) Then Exit Sub

        OldWidth = MapView.MapWidth
        OldHeight = MapView.MapHeight

        If Not CalculateConversionFactors() Then
            MapView.gphMain.Clear(frmMain.BackgroundColor)
            Exit Sub
        End If

        'IF Old* = 0, then we're drawing the first time
        If OldWidth <> 0 Then
            ' Scales the scroll offset by the change in map size so the view stays on the same
            ' part of the track after a zoom or resize; for example, PicX 100 with a width growing
            ' from 800 to 1600 becomes 200.
            MapView.PicX = MapView.PicX * MapView.MapWidth / OldWidth
        End If
        If OldHeight <> 0 Then
            MapView.PicY = MapView.PicY * MapView.MapHeight / OldHeight
        End If

        MapView.SetScrollBars()

        MapView.gphMain.Clear(frmMain.BackgroundColor)

        'Draw the track
        DrawTrack()

        'Draw the trackpoint
        If frmMain.GetTrackCoordinates(Latitude, Longitude) Then
            ConvertPositionToPoint(Latitude, Longitude, X, Y)
            frmMain.DrawFeature(MapView.ImageDestination, X, Y, frmMain.TrackPointFeature)
        End If
    End Sub

    Public Sub DelayDrawPicture()
        If IsNothing(MapView) Then Exit Sub
        MapView.DelayDrawPicture()
    End Sub

    Public Sub ResetViewSettings()
        If IsNothing(MapView) Then Exit Sub
        MapView.Reset()
    End Sub

    Private Sub DrawTrack()
        Dim i As Integer
        Dim X1 As Single, Y1 As Single, X2 As Single, Y2 As Single
        Dim MapX As Single, MapY As Single
        Dim Pen As Pen

        With frmMain
            Pen = New Pen(Color.Black, .TrackFeature.Width)
            Pen.EndCap = Drawing2D.LineCap.Round

            ConvertPositionToPoint(.Track(0).Latitude, .Track(0).Longitude, MapX, MapY)
            ' Converted positions are multiplied by the zoom and shifted by the scroll offset to
            ' reach picture pixels. Each segment runs from the previous point (X2, Y2) to the
            ' current one and takes the colour of segment i - 1.
            X2 = MapX * MapView.ZoomFactor - MapView.PicX
            Y2 = MapY * MapView.ZoomFactor - MapView.PicY

            For i = 1 To .TrackPoints - 1
                ConvertPositionToPoint(.Track(i).Latitude, .Track(i).Longitude, MapX, MapY)

                'calculate coordinates
                X1 = MapX * MapView.ZoomFactor - MapView.PicX
                Y1 = MapY * MapView.ZoomFactor - MapView.PicY

                'draw segment
                Pen.Color = .TrackSegment(i - 1).Color
                MapView.gphMain.DrawLine(Pen, X2, Y2, X1, Y1)
                X2 = X1
                Y2 = Y1
            Next i

            ' Runs to .Laps inclusive, so .Laps is used as the last lap index.
            For i = 0 To .Laps
                ConvertPositionToPoint(.Lap(i).Latitude, .Lap(i).Longitude, MapX, MapY)
                .DrawFeature(MapView.ImageDestination, MapX, MapY, .LapPointFeature)
            Next i
            Pen.Dispose()
        End With
    End Sub

    Private Function CalculateConversionFactors() As Boolean
        Dim MeanCos As Double, Margin As Double
        Dim DeltaLongitude As Double, DeltaLatitude As Double

        With frmMain
            If Not .TrackLoaded Then
                Return False
            End If

            ' (North + South)·π/360 is the mean latitude in radians; for example, bounds of 50 and
            ' 52 give 51° and a cosine of about 0.63, so a degree of longitude counts as 0.63 of a
            ' degree of latitude.
            MeanCos = Math.Cos((.NorthBound + .SouthBound) * Math.PI / 360)
            DeltaLongitude = (.EastBound - .WestBound) * MeanCos
            DeltaLatitude = .NorthBound - .SouthBound

            ' A track with no east-west or no north-south extent cannot be scaled, so the caller
            ' only clears the picture.
            If DeltaLongitude = 0 Or DeltaLatitude = 0 Then
                Return False
            End If

            ' Adds 2.5% of the larger span on every side; the west edge divides by MeanCos to turn
            ' that margin back into degrees of longitude.
            Margin = Math.Max(DeltaLongitude, DeltaLatitude) * 0.025
            WestEdge = .WestBound - Margin / MeanCos
            NorthEdge = .NorthBound + Margin

            DeltaLongitude = DeltaLongitude + 2 * Margin
            DeltaLatitude = DeltaLatitude + 2 * Margin
            ' Fits whichever dimension is limiting. Example: a 400×300 picture (ratio 1.33) with
            ' spans of 2 by 1 (ratio 2) takes the first branch, so MapWidth is 400·zoom, MapHeight
            ' is 200·zoom and FactorY is 200 pixels per degree of latitude. The factors leave out
            ' the zoom, which callers apply themselves.
            If (picMain.Width / picMain.Height) < (DeltaLongitude / DeltaLatitude) Then
                MapView.MapHeight = picMain.Width * MapView.ZoomFactor * DeltaLatitude / DeltaLongitude
                MapView.MapWidth = picMain.Width * MapView.ZoomFactor
                FactorX = picMain.Width / DeltaLongitude * MeanCos
                FactorY = picMain.Width / DeltaLongitude
            Else
                MapView.MapHeight = picMain.Height * MapView.ZoomFactor
                MapView.MapWidth = picMain.Height * MapView.ZoomFactor * DeltaLongitude / DeltaLatitude
                FactorX = picMain.Height / DeltaLatitude * MeanCos
                FactorY = picMain.Height / DeltaLatitude
            End If
        End With

        Return True
    End Function

    ''' <summary>
    ''' y grows downward from NorthEdge because picture coordinates increase down the screen.
    ''' </summary>
    Private Sub ConvertPositionToPoint(ByRef Latitude As Double, ByRef Longitude As Double, ByRef x As Double, ByRef y As Double)
        With frmMain
            x = (Longitude - WestEdge) * FactorX
            y = (NorthEdge - Latitude) * FactorY
        End With
    End Sub
End Class
