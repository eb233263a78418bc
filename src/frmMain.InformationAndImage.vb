' Builds the track-information text for the current point selection and paints the map picture
' with its overlays. GenerateInformation reads the shared selection state (PointDown, PointUp,
' ActiveTrack). When PointDown is -1 it shows help text, when the two indices are equal it
' describes one point, and otherwise it summarises the inclusive range between them.
' LatitudeString, LongitudeString and PaceString format its values. DrawImage either repaints
' everything from the zoomed map bitmap upward or repaints only the tracks over a restored MapView
' state. In both cases playback points, selected points and the measuring line go on last, after
' MapView.SaveState.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' UpdateImmediately forces the textbox to repaint now through Update, instead of waiting for
    ''' the next paint message.
    ''' </summary>
    Private Sub GenerateInformation(ByRef UpdateImmediately As Boolean)
        ' PointDown of -1 means nothing is selected, so the box shows usage help instead of
        ' statistics.
        If PointDown = -1 Then
            txtTrackInformation.Text = "==== Track Information ====" & ControlChars.NewLine & ControlChars.NewLine & "This textbox will display " & ControlChars.NewLine & "track information when one " & ControlChars.NewLine & "or more track points are " & ControlChars.NewLine & "selected. To select track " & ControlChars.NewLine & "points, click or drag with " & ControlChars.NewLine & "the right mouse button." & ControlChars.NewLine & ControlChars.NewLine & "==== Keyboard Commands ====" & ControlChars.NewLine & ControlChars.NewLine & "Page Up:" & ControlChars.NewLine & "  Select previous track" & ControlChars.NewLine & "Page Down:" & ControlChars.NewLine & "  Select next track" & ControlChars.NewLine & "Home:" & ControlChars.NewLine & "  Extend selection to start" & ControlChars.NewLine & "End:" & ControlChars.NewLine & "  Extend selection to finish" & ControlChars.NewLine & "Escape:" & ControlChars.NewLine & "  Cancel selection" & ControlChars.NewLine & "L:" & ControlChars.NewLine & "  Toggle lap status of point" & ControlChars.NewLine & "Delete:" & ControlChars.NewLine & "  Delete track points" & ControlChars.NewLine & ControlChars.NewLine & "Ctrl+[PgUp/PgDn/Home/End]:" & ControlChars.NewLine & "  Leg instead of track" & ControlChars.NewLine & "Ctrl+Right-click:" & ControlChars.NewLine & "  Select the same track"
            If UpdateImmediately Then txtTrackInformation.Update()
            Exit Sub
        End If
        Dim tr As Track = Track(ActiveTrack)
        ' A single-point selection reports that point's own values plus its position relative to
        ' the track's lap points.
        If PointDown = PointUp Then 'Single point
            Dim LastLapIndex As Integer = 0
            Dim LapNumber As Integer = 0
            ' LapNumber counts lap points strictly before the selected point, and LastLapIndex
            ' keeps the last of them (0 if none). LapCount starts at -1, so it ends as the number
            ' of legs between lap points. Example with lap points at 0, 50 and 100 (the last
            ' point) and PointDown 30: LapNumber 1, LapCount 2, LastLapIndex 0, shown as "Leg: 1
            ' of 2".
            Dim LapCount As Integer = -1
            For i As Integer = 0 To tr.TrackPoints - 1
                If tr.TrackPointArray(i).IsLapPoint Then
                    If i < PointDown Then
                        LastLapIndex = i
                        LapNumber += 1
                    End If
                    LapCount += 1
                End If
            Next
            ' A lap point is labelled S at index 0, F at the last index, and otherwise with the
            ' count of lap points before it. Lap time and distance are measured from LastLapIndex,
            ' which for a lap point is the previous lap point, so they describe the lap just
            ' finished. Speed is multiplied by 3.6 to turn m/s into km/h.
            With tr.TrackPointArray(PointDown)
                txtTrackInformation.Text = "==== Track Point ====" & ControlChars.NewLine & ControlChars.NewLine & _
                    IIf(.IsLapPoint, "Lap Point:  " & IIf(PointDown = 0, "S", IIf(PointDown = tr.TrackPoints - 1, "F", LapNumber.ToString)) & ControlChars.NewLine & ControlChars.NewLine, "Leg:        " & LapNumber.ToString & " of " & LapCount.ToString & ControlChars.NewLine & ControlChars.NewLine) & _
                    "Time & Coordinates:" & ControlChars.NewLine & _
                    .Time.ToString & ControlChars.NewLine & _
                    LatitudeString(.Latitude) & " " & LongitudeString(.Longitude) & ControlChars.NewLine & ControlChars.NewLine & _
                    "Speed:      " & Math.Round(.Speed * 3.6, 2).ToString & " km/h" & ControlChars.NewLine & _
                    "Pace:       " & IIf(.Speed = 0, "", PaceString(.Speed) & " /km") & ControlChars.NewLine & _
                    "Elevation:  " & Math.Round(.Elevation).ToString & " m" & ControlChars.NewLine & _
                    "Heart Rate: " & Math.Round(.HeartRate).ToString & " bpm" & ControlChars.NewLine & ControlChars.NewLine & _
                    "==== Elapsed Values ====" & ControlChars.NewLine & ControlChars.NewLine & _
                    "Track Time: " & TimeSpan.FromSeconds(.ElapsedTime).ToString & ControlChars.NewLine & _
                    "Track Dist: " & Math.Round(.Distance).ToString & " m" & ControlChars.NewLine & ControlChars.NewLine & _
                    "Lap Time:   " & TimeSpan.FromSeconds(.ElapsedTime - tr.TrackPointArray(LastLapIndex).ElapsedTime).ToString & ControlChars.NewLine & _
                    "Lap Dist:   " & Math.Round(.Distance - tr.TrackPointArray(LastLapIndex).Distance).ToString & " m"
            End With
        Else : With tr
                ' The selection may have been dragged in either direction, so the range is
                ' normalised to ascending indices.
                Dim TrackStart As Integer = Math.Min(PointDown, PointUp)
                Dim TrackEnd As Integer = Math.Max(PointDown, PointUp)
                Dim TrackType As String
                If TrackStart = 0 And TrackEnd = .TrackPoints - 1 Then
                    TrackType = "Entire Track"
                ' When both ends are lap points, they are numbered the same way as in the
                ' single-point case.
                ElseIf .TrackPointArray(TrackStart).IsLapPoint And .TrackPointArray(TrackEnd).IsLapPoint Then
                    Dim LapNumberStart, LapNumberEnd As Integer
                    LapNumberStart = -1 : LapNumberEnd = -1
                    Dim i As Integer
                    ' LapNumberStart starts at -1 and counts lap points in 0..TrackStart. After
                    ' the loop, VB leaves i at TrackStart + 1.
                    For i = 0 To TrackStart
                        If .TrackPointArray(i).IsLapPoint Then LapNumberStart += 1
                    Next
                    LapNumberEnd = LapNumberStart
                    ' This continues from TrackStart + 1, so the start point is not counted twice.
                    ' Example with lap points at 0, 50, 100 and 150 (last) and a selection of
                    ' 50..100: start 1, end 2, shown as "Lap Points 1-2".
                    For i = i To TrackEnd
                        If .TrackPointArray(i).IsLapPoint Then LapNumberEnd += 1
                    Next
                    TrackType = "Lap Points " & IIf(TrackStart = 0, "S", LapNumberStart.ToString) & "-" & IIf(TrackEnd = .TrackPoints - 1, "F", LapNumberEnd.ToString)
                Else : TrackType = "Track Segment"
                End If
                ' Duration comes from the points' timestamps and distance from the difference of
                ' their cumulative Distance values, so these totals ignore any per-segment gaps.
                Dim TrackTime As TimeSpan = .TrackPointArray(TrackEnd).Time.Subtract(.TrackPointArray(TrackStart).Time)
                Dim TimeInSeconds As Double = TrackTime.TotalSeconds
                Dim TrackDistance As Double = .TrackPointArray(TrackEnd).Distance - .TrackPointArray(TrackStart).Distance
                Dim SpeedMin As Double = Double.MaxValue, SpeedMax As Double = Double.MinValue
                Dim ElevationTotal As Double = 0
                Dim ElevationMin As Double = Double.MaxValue, ElevationMax As Double = Double.MinValue
                Dim HeartRateTotal As Double = 0
                Dim HeartRateMin As Double = Double.MaxValue, HeartRateMax As Double = Double.MinValue
                ' Segment i runs from point i, so the segment leaving TrackEnd is skipped, while
                ' min/max of elevation and heart rate include every point in the range.
                For i As Integer = TrackStart To TrackEnd
                    If i <> TrackEnd Then
                        With .TrackSegment(i)
                            ' Zero-duration segments add no weight to the averages and are kept
                            ' out of the speed min/max.
                            If .Time <> 0 Then
                                ' Elevation and heart rate are summed weighted by segment time, so
                                ' dividing by the total seconds below gives a time-weighted
                                ' average rather than a per-point mean.
                                ElevationTotal += .Elevation * .Time
                                HeartRateTotal += .HeartRate * .Time
                                If .Speed < SpeedMin Then SpeedMin = .Speed
                                If .Speed > SpeedMax Then SpeedMax = .Speed
                            End If
                        End With
                    End If
                    With .TrackPointArray(i)
                        If .Elevation < ElevationMin Then ElevationMin = .Elevation
                        If .Elevation > ElevationMax Then ElevationMax = .Elevation
                        If .HeartRate < HeartRateMin Then HeartRateMin = .HeartRate
                        If .HeartRate > HeartRateMax Then HeartRateMax = .HeartRate
                    End With
                Next
                ' A zero-length time span makes these divisions yield NaN or infinity, and
                ' PaceString returns an empty string for NaN.
                Dim SpeedAvg As Double = TrackDistance / TimeInSeconds
                Dim ElevationAvg As Double = ElevationTotal / TimeInSeconds
                Dim HeartRateAvg As Double = HeartRateTotal / TimeInSeconds
                ' CalculateDistance on the track gives the direct distance between the two end
                ' points, which is compared with the travelled distance.
                Dim StraightLineDistance As Double = .CalculateDistance(.TrackPointArray(TrackStart), .TrackPointArray(TrackEnd))
                Dim StraightLineSpeed As Double = StraightLineDistance / TimeInSeconds
                ' Pace is the inverse of speed, so "Pace Min" is built from SpeedMax and "Pace
                ' Max" from SpeedMin.
                txtTrackInformation.Text = "==== " & TrackType & " ====" & ControlChars.NewLine & ControlChars.NewLine & _
                    "Time:       " & TimeSpan.FromSeconds(TimeInSeconds).ToString & ControlChars.NewLine & _
                    "Distance:   " & Math.Round(TrackDistance).ToString & " m" & ControlChars.NewLine & _
                    "Points:     " & (TrackEnd - TrackStart + 1).ToString & ControlChars.NewLine & ControlChars.NewLine & _
                    "Speed Min:  " & Math.Round(SpeedMin * 3.6, 2).ToString & " km/h" & ControlChars.NewLine & _
                    "Speed Avg:  " & Math.Round(SpeedAvg * 3.6, 2).ToString & " km/h" & ControlChars.NewLine & _
                    "Speed Max:  " & Math.Round(SpeedMax * 3.6, 2).ToString & " km/h" & ControlChars.NewLine & ControlChars.NewLine & _
                    "Pace Min:   " & IIf(SpeedMax = 0, "", PaceString(SpeedMax) & " /km") & ControlChars.NewLine & _
                    "Pace Avg:   " & IIf(SpeedAvg = 0, "", PaceString(SpeedAvg) & " /km") & ControlChars.NewLine & _
                    "Pace Max:   " & IIf(SpeedMin = 0, "", PaceString(SpeedMin) & " /km") & ControlChars.NewLine & ControlChars.NewLine & _
                    "Elev. Min:  " & Math.Round(ElevationMin).ToString & " m" & ControlChars.NewLine & _
                    "Elev. Avg:  " & Math.Round(ElevationAvg).ToString & " m" & ControlChars.NewLine & _
                    "Elev. Max:  " & Math.Round(ElevationMax).ToString & " m" & ControlChars.NewLine & ControlChars.NewLine & _
                    "H.R. Min:   " & Math.Round(HeartRateMin).ToString & " bpm" & ControlChars.NewLine & _
                    "H.R. Avg:   " & Math.Round(HeartRateAvg).ToString & " bpm" & ControlChars.NewLine & _
                    "H.R. Max:   " & Math.Round(HeartRateMax).ToString & " bpm" & ControlChars.NewLine & ControlChars.NewLine & _
                    "==== Straight Line ====" & ControlChars.NewLine & ControlChars.NewLine & _
                    "Distance:   " & Math.Round(StraightLineDistance).ToString & " m" & ControlChars.NewLine & _
                    "Speed:      " & Math.Round(StraightLineSpeed * 3.6, 2).ToString & " km/h" & ControlChars.NewLine & _
                    "Pace:       " & IIf(StraightLineSpeed = 0, "", PaceString(StraightLineSpeed) & " /km") & ControlChars.NewLine & ControlChars.NewLine & _
                    "==== Start/Finish ====" & ControlChars.NewLine & ControlChars.NewLine & _
                    "S: " & .TrackPointArray(TrackStart).Time.ToString & ControlChars.NewLine & _
                    "F: " & .TrackPointArray(TrackEnd).Time.ToString & ControlChars.NewLine
            End With
        End If : tr = Nothing
        ' Both branches fall through to here, so the forced repaint happens once for either kind
        ' of selection.
        If UpdateImmediately Then txtTrackInformation.Update()
    End Sub
    ''' <summary>
    ''' Latitude uses S/N with two degree digits, and longitude below uses W/E with three.
    ''' </summary>
    Private Function LatitudeString(ByRef Latitude As Double) As String
        Return LatLonString(Latitude, "S", "N", 2)
    End Function
    Private Function LongitudeString(ByRef Longitude As Double) As String
        Return LatLonString(Longitude, "W", "E", 3)
    End Function
    ''' <summary>
    ''' Produces hemisphere letter, zero-padded degrees, and decimal minutes to three places, e.g.
    ''' N51°30.000'.
    ''' </summary>
    Private Function LatLonString(ByRef Degrees As Double, ByRef NegString As String, ByRef PosString As String, ByRef DegreeDigits As Integer) As String
        ' Working in thousandths of a minute keeps rounding in one place. Example: 51.5 gives
        ' 3,090,000, so 51 degrees, 30 minutes, 000.
        Dim DegMin As Integer = CInt(Math.Round(Degrees * 60000))
        Dim NegPos As String
        ' The sign becomes the hemisphere letter and is removed first, so the integer division and
        ' Mod below work on the magnitude. Example: -0.1275 gives 7650 and "W000°07.650'".
        If DegMin < 0 Then
            DegMin = -DegMin
            NegPos = NegString
        Else : NegPos = PosString
        End If
        Return NegPos & (DegMin \ 60000).ToString.PadLeft(DegreeDigits, "0"c) & "°" & _
            ((DegMin Mod 60000) \ 1000).ToString.PadLeft(2, "0"c) & "." & _
            (DegMin Mod 1000).ToString.PadLeft(3, "0"c) & "'"
    End Function
    ''' <summary>
    ''' Converts a speed in m/s into a minutes:seconds per-kilometre string.
    ''' </summary>
    Private Function PaceString(ByRef Speed As Double) As String
        If Speed = 0 Or Double.IsNaN(Speed) Then Return ""
        ' 1000 / Speed gives seconds per kilometre. Example: 4 m/s gives 250 s and "4:10".
        Dim PaceSeconds As Integer = CInt(Math.Round(1000 / Speed))
        Dim NegString As String
        ' A negative speed keeps its sign as a leading minus, and the digits are built from the
        ' absolute value.
        If PaceSeconds < 0 Then
            NegString = "-"
            PaceSeconds = -PaceSeconds
        Else : NegString = ""
        End If
        Return NegString & (PaceSeconds \ 60).ToString & ":" & (PaceSeconds Mod 60).ToString.PadLeft(2, "0"c)
    End Function
    ''' <summary>
    ''' With UpperLayerOnly false, the whole picture is rebuilt. With true, only the tracks are
    ''' redrawn on top of the state restored from MapView.
    ''' </summary>
    Private Sub DrawImage(ByRef ImageDestination As ImageDestinationStructure, ByRef UpperLayerOnly As Boolean)
        If Not UpperLayerOnly Then
            ImageDestination.Graphics.Clear(BackgroundColor)
            ' The visible source area in map-bitmap pixels is the view offset divided by the zoom.
            ' The 3-pixel margin covers partial pixels at the edges after truncation.
            Dim PictureRegion As New Rectangle( _
                Fix(ImageDestination.PicX / ImageDestination.ZoomFactor), _
                Fix(ImageDestination.PicY / ImageDestination.ZoomFactor), _
                Fix(ImageDestination.Width / ImageDestination.ZoomFactor) + 3, _
                Fix(ImageDestination.Height / ImageDestination.ZoomFactor) + 3)
            Dim ImageRegion As New Rectangle(0, 0, bmpShadedMapImage.Width, bmpShadedMapImage.Height)
            ' Clipping to the bitmap keeps the Clone rectangle inside bmpShadedMapImage when the
            ' view extends past the map edge.
            PictureRegion.Intersect(ImageRegion)
            Dim bmpVisibleMapImage As Bitmap = bmpShadedMapImage.Clone(PictureRegion, bmpShadedMapImage.PixelFormat)
            ' Only the visible part is scaled, and the remainder of the offset shifts it into
            ' place. Example: PicX 10 and ZoomFactor 4 give source x 2 drawn at -2, i.e. 2*4-10.
            ImageDestination.Graphics.DrawImage(bmpVisibleMapImage, (-ImageDestination.PicX) Mod ImageDestination.ZoomFactor, (-ImageDestination.PicY) Mod ImageDestination.ZoomFactor, PictureRegion.Width * ImageDestination.ZoomFactor, PictureRegion.Height * ImageDestination.ZoomFactor)
            bmpVisibleMapImage.Dispose()
            ' Overlays drawn after the map blend over it instead of replacing its pixels.
            ImageDestination.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
            DrawCircles(ImageDestination)
            Dim i As Integer
            For Each i In VisibleTracks
                Track(i).DrawTrack(ImageDestination, IIf(TrackConsideredChecked(i), Display.TrackChecked, Display.TrackUnchecked), True, TabControl1.SelectedTab.Equals(tabPlayback), tbrPlayback.Value)
            Next
            ' Lap points are drawn in a second pass so that no later track line covers them.
            For Each i In VisibleTracks
                Track(i).DrawLapPoints(ImageDestination, IIf(TrackConsideredChecked(i), Display.LapPointChecked, Display.LapPointUnchecked))
            Next
            If TabControl1.SelectedTab.Equals(tabCalibration) Then
                DrawCalibrationPoints(ImageDestination)
                ' A point typed into the map X/Y boxes is previewed only while the
                ' latitude/longitude boxes are not valid.
                If MapCoordinatesValid() And Not TrackCoordinatesValid() Then
                    Dim x, y As Single
                    x = CSng(txtX.Text) : y = CSng(txtY.Text)
                    DrawFeature(ImageDestination, x, y, Display.CalibrationPoint, txtPointName.Text, chkUseThisPoint.Checked)
                End If
                If TrackCoordinatesValid() Then
                    Dim x, y As Single
                    ConvertPositionToPoint(CDbl(txtLatitude.Text), CDbl(txtLongitude.Text), x, y)
                    ' A converted position is drawn only if both coordinates are below one million
                    ' in magnitude.
                    If Math.Abs(x) < 1000000 And Math.Abs(y) < 1000000 Then DrawFeature(ImageDestination, x, y, Display.TrackPoint, "", True)
                End If
            End If
        Else  'Upper Layer Only
            ' Only the on-screen MapView destination has a saved state to restore. Other
            ' destinations get the tracks drawn straight onto their current contents.
            If ImageDestination.Graphics.Equals(MapView.ImageDestination.Graphics) Then MapView.RestoreState()
            Dim i As Integer
            For Each i In VisibleTracks
                Track(i).DrawTrack(ImageDestination, IIf(TrackConsideredChecked(i), Display.TrackChecked, Display.TrackUnchecked), False, True, tbrPlayback.Value)
            Next
        End If
        ' The state is saved after the base layers and before the playback points, selected points
        ' and measuring line. The upper-layer path restores this state before redrawing.
        If ImageDestination.Graphics.Equals(MapView.ImageDestination.Graphics) Then MapView.SaveState()
        If TabControl1.SelectedTab.Equals(tabPlayback) Then DrawPlaybackPoints(ImageDestination)
        If PointDown <> -1 Then DrawTrackPoints(ImageDestination)
        If Measuring Then DrawMeasuringLine(ImageDestination)
    End Sub
    ''' <summary>
    ''' Each of the Circles entries is drawn as a named feature, and all of them are always marked
    ''' in use.
    ''' </summary>
    Private Sub DrawCircles(ByRef ImageDestination As ImageDestinationStructure)
        For i As Integer = 0 To Circles - 1
            DrawFeature(ImageDestination, CSng(Circle(i).X), CSng(Circle(i).Y), Display.Circle, Circle(i).CircleName, True)
        Next
    End Sub
    ''' <summary>
    ''' Passes each calibration point's InUse flag in the same argument slot that the pending point
    ''' fills from chkUseThisPoint.
    ''' </summary>
    Private Sub DrawCalibrationPoints(ByRef ImageDestination As ImageDestinationStructure)
        For i As Integer = 0 To CalibrationPoints - 1
            DrawFeature(ImageDestination, CSng(Calibration(i).X), CSng(Calibration(i).Y), Display.CalibrationPoint, Calibration(i).PointName, Calibration(i).InUse)
        Next
    End Sub
    ''' <summary>
    ''' Only visible tracks whose Playback flag is set get a marker. It is placed at the track's
    ''' current PlaybackPoint and labelled with the track name.
    ''' </summary>
    Private Sub DrawPlaybackPoints(ByRef ImageDestination As ImageDestinationStructure)
        Dim i As Integer
        For Each i In VisibleTracks
            With Track(i)
                If .Playback Then
                    ' The marker takes the track's RGB colour but the opacity configured for
                    ' playback points.
                    Dim PointColor As Color = Color.FromArgb(Display.PlaybackPoint.Opacity, .Color.R, .Color.G, .Color.B)
                    DrawFeatureOnScreenWithColor(ImageDestination, .PlaybackPoint.X, .PlaybackPoint.Y, Display.PlaybackPoint, PointColor, .Name, True)
                End If
            End With
        Next
    End Sub
End Class
