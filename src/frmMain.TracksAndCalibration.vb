' Maintains the main form's track list, measurement choices, map calibration, circles, playback
' timeline and point selection, keeping form-level arrays and their count fields (Track/Tracks,
' Calibration/CalibrationPoints, Circle/Circles) in step. Control changes feed the selectors
' (SetMeasurements, UpdateCalibrationPoint, SelectTrack), which write shared fields and then call
' notifiers such as MeasurementsChanged, GraphViewChanged, CalibrationChanged or ViewsChanged.
' Calibrate builds WeightCalibration either from two synthetic points fitted around the tracks or
' from the user's points, then calibrates every track against it. UpdateTrackAbilities fills
' VisibleTracks, which the playback routines read, so it must run before them.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Track Lists "

    ''' <summary>
    ''' Rebuilds the graph-track combo, the tree view and its image list from the Track array,
    ''' keeping each node's image index equal to its track index, then restores the scroll position
    ''' and re-activates a track. The UpdatingTrackLists flag is True for the whole rebuild so other
    ''' code can tell the list is being rebuilt.
    ''' </summary>
    Private Sub UpdateTrackLists(ByRef ResetActiveTrack As Boolean)

        'Updates the list of tracks
        Dim i As Integer

        'Declare arrays to hold text and tree nodes
        Dim Text(0 To Tracks - 1) As String
        ' Tree nodes and swatch bitmaps are collected first and added with AddRange in one call
        ' per control, not one node at a time.
        Dim ImageNode() As System.Windows.Forms.TreeNode
        Dim Bitmap() As System.Drawing.Bitmap
        ReDim ImageNode(0 To Tracks - 1)
        ReDim Bitmap(0 To Tracks - 1)

        ' Index of the node scrolled to the top before clearing, or -1 when the tree had no top
        ' node.
        Dim TopNode As Integer

        'Set update-in-progress flag
        UpdatingTrackLists = True

        'Get top track
        If IsNothing(lstTracks.TopNode) Then
            TopNode = -1
        Else
            TopNode = lstTracks.TopNode.Index
        End If

        'Clear track lists
        cboGraphTrack.Items.Clear()
        lstTracks.Nodes.Clear()
        If IsNothing(lstTracks.ImageList) Then
            lstTracks.ImageList = New ImageList
        End If
        lstTracks.ImageList.Images.Clear()

        'Add to track list
        For i = 0 To Tracks - 1
            Text(i) = Track(i).Name
            ' Image and selected-image index both equal i, matching the bitmap added at position i
            ' below.
            ImageNode(i) = New TreeNode(Me.Track(i).Name, i, i) : ImageNode(i).Checked = Track(i).Checked
            ImageNode(i).ContextMenuStrip = Me.TrackContextMenuStrip

            ' Each swatch is a 16x16 bitmap with a 4-pixel line in the track's color across its
            ' middle row.
            Bitmap(i) = New Drawing.Bitmap(16, 16)

            Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(Bitmap(i))
            Dim p As New Pen(Track(i).Color, 4)
            g.DrawLine(p, 0, 8, 16, 8)
            ' The Graphics and Pen are released at once; only the bitmap itself is kept.
            g.Dispose() : g = Nothing
            p.Dispose() : p = Nothing

        Next
        cboGraphTrack.Items.AddRange(Text)
        lstTracks.Nodes.AddRange(ImageNode)
        ' The bitmaps are not disposed: the image list may copy them only when it first draws.
        lstTracks.ImageList.Images.AddRange(Bitmap)

        'Restore top track
        If TopNode <> -1 And TopNode < Tracks Then
            lstTracks.Nodes(TopNode).Text = ""
            lstTracks.TopNode = lstTracks.Nodes(TopNode)
            lstTracks.Nodes(TopNode).Text = Text(TopNode)
        End If

        'Select track
        If Tracks = 0 Then
            ActivateTrack(-1, False)
        ElseIf ResetActiveTrack = True Then
            ActivateTrack(0, False)
        Else
            If ActiveTrack >= Tracks Then
                ActivateTrack(Tracks - 1, False)
            Else
                ActivateTrack(ActiveTrack, False)
            End If
        End If

        'Clear update-in-progress flag
        UpdatingTrackLists = False

    End Sub


    ''' <summary>
    ''' Recomputes both index lists from scratch on every call, so removed or re-ordered tracks
    ''' leave no stale entries.
    ''' </summary>
    Private Sub UpdateTrackAbilities()

        'Maintains VisibleTracks and ClickableTracks based on UncheckedTracksVisible and UncheckedTracksClickable
        VisibleTracks = New System.Collections.Generic.List(Of Integer)
        ClickableTracks = New System.Collections.Generic.List(Of Integer)

        Dim i As Integer
        Dim Trk As Track
        For i = 0 To Tracks - 1
            Trk = Track(i)
            ' Tracks counted as checked are both visible and clickable regardless of the menu
            ' options.
            If TrackConsideredChecked(i) Then
                Trk.Visible = True
                Trk.Clickable = True
            Else
                Trk.Visible = UncheckedTracksVisibleToolStripMenuItem.Checked
                ' An unchecked track is clickable only when both menu items are checked.
                Trk.Clickable = UncheckedTracksVisibleToolStripMenuItem.Checked And UncheckedTracksClickableToolStripMenuItem.Checked
            End If
            If Trk.Visible = True Then VisibleTracks.Add(i)
            If Trk.Clickable = True Then ClickableTracks.Add(i)
            Trk = Nothing
        Next

    End Sub

    ''' <summary>
    ''' The active track counts as checked when ConsiderHighlightedTrackToBeChecked is set, even if
    ''' its check box is clear.
    ''' </summary>
    Private Function TrackConsideredChecked(ByRef TrackNumber As Integer) As Boolean

        'Returns a boolean value that takes into account checked and highlighted tracks
        Return Track(TrackNumber).Checked Or (TrackNumber = ActiveTrack And ConsiderHighlightedTrackToBeChecked)

    End Function

#End Region

#Region " Track Measurements "

    ''' <summary>
    ''' Recolors every track's segments from the low and high of the range that matches the current
    ''' TrackMeasurement.
    ''' </summary>
    Private Sub SetTrackSegmentColors()

        'Changes the color of track segments in response to a color change
        Dim i As Integer
        Dim ColorRange As MeasurementRangeStructure

        ' Only the low and high limits are copied into a plain MeasurementRangeStructure before
        ' being passed to each track.
        ColorRange.ValueLow = TrackRange.ValueLow
        ColorRange.ValueHigh = TrackRange.ValueHigh

        For i = 0 To Tracks - 1
            Track(i).SetTrackSegmentColors(Display.TrackGraphColors, TrackMeasurement, ColorRange)
        Next

    End Sub

    ''' <summary>
    ''' Cycles through the palette by remainder; with 6 colors, track 7 gets color 1 and track 6
    ''' gets color 0.
    ''' </summary>
    Private Function NewTrackColor(ByRef TrackNumber As Integer) As System.Drawing.Color

        'Returns a new track color based on current settings
        Return Display.NewTrackColors(TrackNumber Mod Display.NewTrackColors.Count)

    End Function

#End Region

#Region " Track Measurement Boxes "

    ''' <summary>
    ''' Reads the color radio buttons and graph combo into new measurement values and applies them,
    ''' choosing a broad or narrow notification depending on what changed.
    ''' </summary>
    Private Sub SetMeasurements()

        'Updates the TrackMeasurement, GraphMeasurement variable based on the track measurement and graph measurement boxes
        Dim NewGraphMeasurement As MeasurementEnum
        Dim NewTrackMeasurement As MeasurementEnum

        If radSingleColor.Checked = True Then
            NewTrackMeasurement = MeasurementEnum.Track
        ElseIf radSpeed.Checked = True Then
            ' The sample-at-points box chooses PointSpeed over Speed for both the track coloring
            ' and the graph.
            If chkSampleSpeedAtPoints.Checked = True Then
                NewTrackMeasurement = MeasurementEnum.PointSpeed
            Else
                NewTrackMeasurement = MeasurementEnum.Speed
            End If
        ElseIf radElevation.Checked = True Then
            NewTrackMeasurement = MeasurementEnum.Elevation
        ElseIf radHeartRate.Checked = True Then
            NewTrackMeasurement = MeasurementEnum.HeartRate
        End If

        ' With nothing selected in the combo the current graph measurement is kept.
        If IsNothing(cboGraphMeasurement.SelectedItem) Then
            NewGraphMeasurement = GraphMeasurement
        Else
            ' These cases compare against the exact display text of the combo items, so renaming
            ' an item means changing its case here too.
            Select Case cboGraphMeasurement.SelectedItem.ToString
                Case "Speed (km/h)"
                    If chkSampleSpeedAtPoints.Checked = True Then
                        NewGraphMeasurement = MeasurementEnum.PointSpeed
                    Else
                        NewGraphMeasurement = MeasurementEnum.Speed
                    End If
                Case "Elevation (m)" : NewGraphMeasurement = MeasurementEnum.Elevation
                Case "Heart Rate (bpm)" : NewGraphMeasurement = MeasurementEnum.HeartRate
            End Select
        End If

        ' A track-measurement change also applies any graph change and calls MeasurementsChanged;
        ' a graph-only change calls just GraphViewChanged; no change calls nothing.
        If TrackMeasurement <> NewTrackMeasurement Then
            TrackMeasurement = NewTrackMeasurement
            GraphMeasurement = NewGraphMeasurement
            MeasurementsChanged()
        ElseIf GraphMeasurement <> NewGraphMeasurement Then
            GraphMeasurement = NewGraphMeasurement
            GraphViewChanged()
        End If

    End Sub

    ''' <summary>
    ''' Gives the name of the checked color radio button, or an empty string when none is checked;
    ''' SetTrackMeasurementString accepts the same four names.
    ''' </summary>
    Private Function GetTrackMeasurementString() As String

        'Returns a string based on the current track measurement selection
        Dim Measurement As String = ""

        If radSingleColor.Checked = True Then
            Measurement = "Single Color"
        ElseIf radSpeed.Checked = True Then
            Measurement = "Speed"
        ElseIf radElevation.Checked = True Then
            Measurement = "Elevation"
        ElseIf radHeartRate.Checked = True Then
            Measurement = "Heart Rate"
        End If

        Return Measurement

    End Function

    ''' <summary>
    ''' A name outside the four cases leaves the radio buttons unchanged.
    ''' </summary>
    Private Sub SetTrackMeasurementString(ByRef Measurement As String)

        'Sets the track measurement based on a string value
        Select Case Measurement
            Case "Single Color" : radSingleColor.Checked = True
            Case "Speed" : radSpeed.Checked = True
            Case "Elevation" : radElevation.Checked = True
            Case "Heart Rate" : radHeartRate.Checked = True
        End Select

    End Sub

    ''' <summary>
    ''' Recomputes the stored range for each of the five measurements from the current tracks,
    ''' passing the reset flag to each.
    ''' </summary>
    Private Sub CalculateRanges(ByRef ResetGraphRanges As Boolean)

        'Calculate data limits for statistics
        TrackNumberRange.SetValueRange(CalculateRange(MeasurementEnum.Track), ResetGraphRanges)
        SpeedRange.SetValueRange(CalculateRange(MeasurementEnum.Speed), ResetGraphRanges)
        PointSpeedRange.SetValueRange(CalculateRange(MeasurementEnum.PointSpeed), ResetGraphRanges)
        ElevationRange.SetValueRange(CalculateRange(MeasurementEnum.Elevation), ResetGraphRanges)
        HeartRateRange.SetValueRange(CalculateRange(MeasurementEnum.HeartRate), ResetGraphRanges)

    End Sub

    ''' <summary>
    ''' For Track it returns 0 to Tracks-1; otherwise it merges every track's per-measurement range,
    ''' so speed ranges 2–10 and 5–15 give 2–15.
    ''' </summary>
    Private Function CalculateRange(ByRef Measurement As MeasurementEnum) As MeasurementRangeStructure

        'Returns the low and high limits of the dataset for the current measurement
        Dim Totals, TrackTotals As MeasurementRangeStructure
        Dim i As Integer

        If Measurement = MeasurementEnum.Track Then
            'Return track number information
            Totals.ValueLow = 0
            Totals.ValueHigh = Tracks - 1
        Else
            'Find minimum and maximum values
            Totals.ValueLow = Double.MaxValue
            Totals.ValueHigh = Double.MinValue

            For i = 0 To Tracks - 1
                Select Case Measurement
                    Case MeasurementEnum.Speed : TrackTotals = Track(i).SpeedRange
                    Case MeasurementEnum.PointSpeed : TrackTotals = Track(i).PointSpeedRange
                    Case MeasurementEnum.Elevation : TrackTotals = Track(i).ElevationRange
                    Case MeasurementEnum.HeartRate : TrackTotals = Track(i).HeartRateRange
                End Select
                If TrackTotals.ValueLow < Totals.ValueLow Then Totals.ValueLow = TrackTotals.ValueLow
                If TrackTotals.ValueHigh > Totals.ValueHigh Then Totals.ValueHigh = TrackTotals.ValueHigh
            Next
        End If

        Return Totals

    End Function

    ''' <summary>
    ''' Maps TrackMeasurement to its range object; GraphRange does the same for GraphMeasurement,
    ''' and both return Nothing for any other value.
    ''' </summary>
    Private Function TrackRange() As DataRange

        'Returns the current track range
        Select Case TrackMeasurement
            Case MeasurementEnum.Track : Return TrackNumberRange
            Case MeasurementEnum.Speed : Return SpeedRange
            Case MeasurementEnum.PointSpeed : Return PointSpeedRange
            Case MeasurementEnum.Elevation : Return ElevationRange
            Case MeasurementEnum.HeartRate : Return HeartRateRange
            Case Else : Return Nothing
        End Select

    End Function

    Private Function GraphRange() As DataRange

        'Returns the current range from the graph measurement
        Select Case GraphMeasurement
            Case MeasurementEnum.Track : Return TrackNumberRange
            Case MeasurementEnum.Speed : Return SpeedRange
            Case MeasurementEnum.PointSpeed : Return PointSpeedRange
            Case MeasurementEnum.Elevation : Return ElevationRange
            Case MeasurementEnum.HeartRate : Return HeartRateRange
            Case Else : Return Nothing
        End Select

    End Function

#End Region

#Region " Calibration "

    ''' <summary>
    ''' ReDim to 0 To -1 leaves an empty array, and the count is reset with it so loops over
    ''' CalibrationPoints do nothing.
    ''' </summary>
    Private Sub ClearCalibration()

        'Clears out all calibration points
        ReDim Calibration(0 To -1)
        CalibrationPoints = 0

    End Sub

    ''' <summary>
    ''' Rebuilds the pixel-to-coordinate calibration when the map, tracks or points changed, then
    ''' reports points in use, meters per pixel and rotation in the information box.
    ''' </summary>
    Private Sub Calibrate(ByRef MapChanged As Boolean, ByRef TrackChanged As Boolean, ByRef CalibrationChanged As Boolean)

        'Performs calibration
        Dim i As Integer

        'Calibration variables
        Dim CalibrationLatitude As Double
        Dim CalibrationLongitude As Double
        Dim CalibrationX As Double
        Dim CalibrationY As Double
        Dim ImageLatitudeRange As Double
        Dim ImageLongitudeRange As Double
        Dim MapZoom As Double

        'Tracks
        Dim Trk As Track

        'Picture limits
        Dim NorthBound As Double
        Dim SouthBound As Double
        Dim WestBound As Double
        Dim EastBound As Double

        'Zoom variables
        Dim LeftDistance As Double
        Dim TopDistance As Double
        Dim RightDistance As Double
        Dim BottomDistance As Double
        Dim WestLongitudeRange As Double

        'Other variables
        Dim SouthLatitudeRange As Double
        Dim MeanCos As Double

        Dim CalibrationPointsInUse As Integer

        'Get number of calibration points being used
        CalibrationPointsInUse = 0
        ' Only points with InUse set take part; the box shows in-use over total, for example "1 /
        ' 3".
        For i = 0 To CalibrationPoints - 1
            If Calibration(i).InUse = True Then CalibrationPointsInUse += 1
        Next

        txtCalibrationInformation.Text = CalibrationPointsInUse.ToString & " / " & CalibrationPoints.ToString

        If MapChanged = True Or TrackChanged = True Or CalibrationChanged = True Then
            ' With fewer than two usable points, a calibration is synthesized that fits all tracks
            ' onto the shaded map image with north up.
            If CalibrationPointsInUse < 2 Then
                'Create new weight calibration
                WeightCalibration = New WeightCalibration

                'Reference values
                If CalibrationPointsInUse = 0 Then
                    ' Bounds start inverted so the first track sets them; with one point they
                    ' start at that point so it lies inside the fitted area.
                    NorthBound = -90
                    SouthBound = 90
                    WestBound = 180
                    EastBound = -180
                Else
                    For i = 0 To CalibrationPoints - 1
                        If Calibration(i).InUse = True Then
                            CalibrationX = Calibration(i).X
                            CalibrationY = Calibration(i).Y
                            CalibrationLatitude = Calibration(i).Latitude
                            CalibrationLongitude = Calibration(i).Longitude
                            Exit For
                        End If
                    Next
                    NorthBound = CalibrationLatitude
                    SouthBound = CalibrationLatitude
                    WestBound = CalibrationLongitude
                    EastBound = CalibrationLongitude
                End If

                'Include tracks in image bounds
                If Tracks = 0 Then
                    NorthBound = 90
                    SouthBound = -90
                    WestBound = -180
                    EastBound = 180
                Else
                    For i = 0 To Tracks - 1
                        Trk = Track(i)
                        If Trk.NorthBound > NorthBound Then NorthBound = Trk.NorthBound
                        If Trk.SouthBound < SouthBound Then SouthBound = Trk.SouthBound
                        If Trk.WestBound < WestBound Then WestBound = Trk.WestBound
                        If Trk.EastBound > EastBound Then EastBound = Trk.EastBound
                        Trk = Nothing
                    Next
                End If

                'Create calibration
                MeanCos = Math.Cos((NorthBound + SouthBound) * Math.PI / 360) 'Longitude degrees times MeanCos give lengths in latitude degrees
                ImageLongitudeRange = (EastBound - WestBound) * MeanCos
                ImageLatitudeRange = NorthBound - SouthBound
                ' A tiny range replaces zero so the margin and zoom divisions below stay finite
                ' for a single-point area.
                If ImageLongitudeRange = 0 Then ImageLongitudeRange = 0.0000001
                If ImageLatitudeRange = 0 Then ImageLatitudeRange = 0.0000001

                ' Pads every side by 2.5% of the larger span; longitude padding is divided by
                ' MeanCos to keep the same ground length.
                LeftDistance = Math.Max(ImageLongitudeRange, ImageLatitudeRange) * 0.025
                NorthBound += LeftDistance
                SouthBound -= LeftDistance
                WestBound = WestBound - LeftDistance / MeanCos
                EastBound = EastBound + LeftDistance / MeanCos

                ' Without user points the image centre is pinned to the centre of the padded
                ' bounds.
                If CalibrationPointsInUse = 0 Then
                    CalibrationX = bmpShadedMapImage.Width / 2
                    CalibrationY = bmpShadedMapImage.Height / 2
                    CalibrationLatitude = (NorthBound + SouthBound) / 2
                    CalibrationLongitude = (WestBound + EastBound) / 2
                End If

                ' Distances from the anchor pixel to each image edge and from the anchor
                ' coordinate to each bound, both measured in latitude-degree units.
                TopDistance = CalibrationY
                BottomDistance = (bmpShadedMapImage.Height - CalibrationY)
                LeftDistance = CalibrationX
                RightDistance = bmpShadedMapImage.Width - CalibrationX
                ImageLatitudeRange = NorthBound - CalibrationLatitude
                SouthLatitudeRange = CalibrationLatitude - SouthBound
                WestLongitudeRange = (CalibrationLongitude - WestBound) * MeanCos
                ImageLongitudeRange = (EastBound - CalibrationLongitude) * MeanCos

                'Determine how much to zoom in by
                MapZoom = (TopDistance / ImageLatitudeRange)
                MapZoom = Math.Min(MapZoom, BottomDistance / SouthLatitudeRange)
                MapZoom = Math.Min(MapZoom, LeftDistance / WestLongitudeRange)
                MapZoom = Math.Min(MapZoom, RightDistance / ImageLongitudeRange)

                WeightCalibration.AddPoint(CalibrationLongitude, CalibrationLatitude, CalibrationX, CalibrationY)
                ' The second point lies 0.01 degrees north and MapZoom/100 pixels up, giving scale
                ' MapZoom with no rotation.
                WeightCalibration.AddPoint(CalibrationLongitude, CalibrationLatitude + 0.01, CalibrationX, CalibrationY - MapZoom / 100)
                WeightCalibration.Calibrate()
                For i = 0 To Tracks - 1
                    Track(i).Calibrate()
                Next

            ElseIf TrackChanged = True Or CalibrationChanged = True Then
                If CalibrationChanged = True Then
                    WeightCalibration = New WeightCalibration
                    For i = 0 To CalibrationPoints - 1
                        If Calibration(i).InUse = True Then
                            WeightCalibration.AddPoint(Calibration(i).Longitude, Calibration(i).Latitude, Calibration(i).X, Calibration(i).Y)
                        End If
                    Next
                    WeightCalibration.Calibrate()
                End If
                For i = 0 To Tracks - 1
                    Track(i).Calibrate()
                Next
            End If
        End If

        If CalibrationPointsInUse >= 2 Or Tracks <> 0 Then
            'Continue being verbose
            With txtCalibrationInformation
                ' Scale is taken as pixels per degree, so 111111.11 divided by it gives the
                ' meters-per-pixel figure; rotation is shown in degrees with its sign turned into
                ' CW or CCW.
                .Text = .Text & vbCrLf & Math.Round(111111.11111111111 / WeightCalibration.Scale, 6).ToString & " m/pixel" & vbCrLf & Math.Round(Math.Abs(WeightCalibration.Rotation) * 180 / Math.PI, 6).ToString & IIf(WeightCalibration.Rotation <= 0, "° CCW", "° CW")
            End With
        End If

        'Clear stuff
        Call UpdateMeasuringForm(False)

    End Sub

    ''' <summary>
    ''' Fills the edit boxes from a point, or blanks them for a new point when Point is -1, and only
    ''' then stores the selection.
    ''' </summary>
    Private Sub SelectCalibration(ByRef Point As Integer, ByRef ProcessChanges As Boolean)

        'Selects a calibration point
        CalibrationSelected = -2
        If Point = -1 Then
            txtPointName.Text = ""
            txtX.Text = ""
            txtY.Text = ""
            txtLatitude.Text = ""
            txtLongitude.Text = ""
            chkUseThisPoint.Checked = True

            btnOK.Enabled = False
            btnDelete.Enabled = False
        Else
            With Calibration(Point)
                txtPointName.Text = .PointName
                txtX.Text = .X.ToString
                txtY.Text = .Y.ToString
                txtLatitude.Text = .Latitude.ToString
                txtLongitude.Text = .Longitude.ToString
                chkUseThisPoint.Checked = .InUse
            End With

            btnOK.Enabled = True
            btnDelete.Enabled = True
        End If

        CalibrationSelected = Point
        If ProcessChanges = True Then ViewsChanged()

    End Sub

    ''' <summary>
    ''' Applies the edit boxes to the selected point: valid values create or update it, while
    ''' invalid values on an existing point delete it.
    ''' </summary>
    Private Sub UpdateCalibrationPoint(ByRef Recalibrate As Boolean)

        'Updates the calibration point from the text values
        If CalibrationSelected = -2 Then
            ' Undefined calibration point; do nothing
            Exit Sub
        ElseIf MapCoordinatesValid() And TrackCoordinatesValid() Then
            OGPSFileSaved = False

            ' A selection of -1 appends a new slot at the end and makes it the selected point.
            If CalibrationSelected = -1 Then
                'Create new calibration point
                ReDim Preserve Calibration(0 To CalibrationPoints)
                CalibrationSelected = CalibrationPoints
                CalibrationPoints += 1
            End If

            'Update existing calibration point
            With Calibration(CalibrationSelected)
                .PointName = txtPointName.Text
                ' CDbl is reached only after both validity checks have passed on the same text.
                .X = CDbl(txtX.Text)
                .Y = CDbl(txtY.Text)
                .Latitude = CDbl(txtLatitude.Text)
                .Longitude = CDbl(txtLongitude.Text)
                .InUse = chkUseThisPoint.Checked
            End With

            btnOK.Enabled = True
        ElseIf CalibrationSelected = -1 Then
            ' Invalid values cannot create a new calibration point
        Else
            OGPSFileSaved = False

            ' Shifts later points down one place; with 4 points and point 1 selected, entries 2
            ' and 3 move to 1 and 2, the count becomes 3 and the array is trimmed to 0 To 2.
            Array.ConstrainedCopy(Calibration, CalibrationSelected + 1, Calibration, CalibrationSelected, CalibrationPoints - CalibrationSelected - 1)
            CalibrationPoints -= 1
            ReDim Preserve Calibration(0 To CalibrationPoints - 1)
            CalibrationSelected = -1
            btnOK.Enabled = False
        End If

        btnDelete.Enabled = True
        ' Recalibrate calls CalibrationChanged; otherwise only ViewsChanged is called.
        If Recalibrate = True Then
            CalibrationChanged()
        Else
            ViewsChanged()
        End If

    End Sub

    ''' <summary>
    ''' Both pixel values must be numeric and within plus or minus one million.
    ''' </summary>
    Private Function MapCoordinatesValid() As Boolean

        'Determines if the values in the text boxes make for a valid map calibration point
        Dim Valid As Boolean = False

        If IsNumeric(txtX.Text) And IsNumeric(txtY.Text) Then
            If Math.Abs(CDbl(txtX.Text)) < 1000000 And Math.Abs(CDbl(txtY.Text)) < 1000000 Then
                Valid = True
            End If
        End If

        Return Valid

    End Function

    ''' <summary>
    ''' Latitude must lie within ±90 and longitude within ±180, both inclusive.
    ''' </summary>
    Private Function TrackCoordinatesValid() As Boolean

        'Determines if the values in the text boxes make for a valid track calibration point
        Dim Valid As Boolean = False

        If IsNumeric(txtLatitude.Text) And IsNumeric(txtLongitude.Text) Then
            If Math.Abs(CDbl(txtLatitude.Text)) <= 90 And Math.Abs(CDbl(txtLongitude.Text)) <= 180 Then
                Valid = True
            End If
        End If

        Return Valid

    End Function

#End Region

#Region " Circles "

    ''' <summary>
    ''' Empties the array, resets the count and clears CircleDown to -1 so no circle stays selected.
    ''' </summary>
    Private Sub ClearCircles()

        'Clears out all circles
        ReDim Circle(0 To -1) : Circles = 0 : CircleDown = -1
        lblNumberOfCircles.Text = Circles.ToString

    End Sub

    ''' <summary>
    ''' Grows the array by one slot, fills it and only then increments the count shown in the label.
    ''' </summary>
    Private Sub AddCircle(ByRef CircleName As String, ByRef X As Double, ByRef Y As Double)

        'Adds a circle to the array
        ReDim Preserve Circle(0 To Circles)
        With Circle(Circles)
            .CircleName = CircleName
            .X = X
            .Y = Y
        End With
        Circles += 1
        lblNumberOfCircles.Text = Circles.ToString

    End Sub

    ''' <summary>
    ''' Proposes a name by incrementing the trailing digits of the last circle's name, carrying as
    ''' needed: "12" gives "13", "A9" gives "A10" and "99" gives "100".
    ''' </summary>
    Private Function NextCircleName() As String

        'Returns the proper name for the next circle
        Dim i As Integer
        Dim s As String

        If Circles = 0 Then Return "1"

        s = Circle(Circles - 1).CircleName
        ' Padding with a space makes this Mid pick the last character; a name not ending in a
        ' digit is returned unchanged.
        If "0123456789".Contains(Mid(" " & s, s.Length + 1, 1)) = False Then Return s

        ' Walks from the right; each 9 becomes 0 and carries, and the first other digit is raised
        ' by one and returned.
        For i = s.Length To 1 Step -1
            If "0123456789".Contains(Mid(s, i, 1)) = False Then
                Exit For
            ElseIf Mid(s, i, 1) = "9" Then
                Mid(s, i, 1) = "0"
            Else
                Mid(s, i, 1) = Mid("0123456789", InStr("0123456789", Mid(s, i, 1)) + 1, 1)
                Return s
            End If
        Next

        ' The carry ran past every digit: i is at the first non-digit or 0, so "1" is inserted
        ' there, turning "A00" into "A100".
        Return Mid(s, 1, i) & "1" & Mid(s, i + 1)

    End Function

#End Region

#Region " Playback "

    ''' <summary>
    ''' Refuses to start without any tracks or without a visible track, since the timeline is built
    ''' from VisibleTracks.
    ''' </summary>
    Private Sub StartPlayback()

        'Starts playback
        If Tracks = 0 Then
            MsgBox("No tracks loaded")
            Exit Sub
        End If
        If VisibleTracks.Count = 0 Then
            MsgBox("No tracks visible")
            Exit Sub
        End If

        'Disable controls whose use should be eliminated during playback
        FileToolStripMenuItem.Enabled = False
        OptionsToolStripMenuItem.Enabled = False
        ViewToolStripMenuItem.Enabled = False
        HelpToolStripMenuItem.Enabled = False
        lstTracks.Enabled = False
        chkMassStart.Enabled = False

        'Set button to pause
        btnPlayPause.Text = "Pause"

        'Start playback
        Me.DrewPicture = False
        ' ReferenceTime and the cleared DrewPicture flag are set before the timer starts so the
        ' first tick sees them.
        Me.ReferenceTime = Now()
        tmrPlayback.Start()

    End Sub

    ''' <summary>
    ''' Returns at once if the timer is not running, so calling it twice leaves the controls alone.
    ''' </summary>
    Private Sub StopPlayback()

        'Stops playback
        If tmrPlayback.Enabled = False Then Exit Sub

        tmrPlayback.Stop()

        'Reenable disabled controls
        FileToolStripMenuItem.Enabled = True
        OptionsToolStripMenuItem.Enabled = True
        ViewToolStripMenuItem.Enabled = True
        HelpToolStripMenuItem.Enabled = True
        lstTracks.Enabled = True
        chkMassStart.Enabled = True

        'Set button to play
        btnPlayPause.Text = "Play"

    End Sub

    ''' <summary>
    ''' Gives each visible track a ZeroTime so that slider value plus ZeroTime is that track's real
    ''' time, and sets the slider length to the total course time in milliseconds.
    ''' </summary>
    Private Sub UpdatePlaybackControls()

        'Updates the range of the playback bar and total course time based on values in the track list
        Dim CourseTime As Double
        Dim CourseFinish As Date
        Dim BoundingTrack As Integer
        Dim TracksMinimumStartTime As Date
        Dim Trk As Track

        If VisibleTracks.Count = 0 Then
            tbrPlayback.Maximum = 0
        Else
            ' Mass start lines every track up at its own start; the course lasts as long as the
            ' longest track.
            If MassStart = True Then
                CourseTime = 0
                For Each BoundingTrack In VisibleTracks
                    Trk = Track(BoundingTrack)
                    Trk.ZeroTime = Trk.StartTime
                    If Trk.FinishTime().Subtract(Trk.StartTime()).TotalMilliseconds > CourseTime Then CourseTime = Trk.FinishTime().Subtract(Trk.StartTime()).TotalMilliseconds
                    Trk = Nothing
                Next
            Else
                ' Otherwise overlapping tracks are grouped and each group follows the previous one
                ' with the idle gap between them removed.
                CourseTime = 0
                Dim TracksAccountedFor(0 To Tracks - 1) As Boolean
                Dim FoundTrack As Boolean

                Do
                    'Find minimum start time
                    FoundTrack = False
                    For Each BoundingTrack In VisibleTracks
                        ' Picks the earliest start among visible tracks not yet placed; its finish
                        ' opens the current group.
                        If TracksAccountedFor(BoundingTrack) = False And (FoundTrack = False Or Track(BoundingTrack).StartTime < TracksMinimumStartTime) Then
                            FoundTrack = True
                            TracksMinimumStartTime = Track(BoundingTrack).StartTime
                            CourseFinish = Track(BoundingTrack).FinishTime
                        End If
                    Next

                    'If no tracks found, then we're finished
                    If FoundTrack = False Then Exit Do

                    'Account for all tracks with start time <= finish time
                    For BoundingTrack = 0 To Tracks - 1
                        With Track(BoundingTrack)
                            If .Visible = True And TracksAccountedFor(BoundingTrack) = False Then
                                If .StartTime <= CourseFinish Then
                                    .ZeroTime = TracksMinimumStartTime.AddMilliseconds(-CourseTime)
                                    TracksAccountedFor(BoundingTrack) = True
                                    If .FinishTime > CourseFinish Then
                                        CourseFinish = .FinishTime
                                        ' Extending the group's end restarts the scan at track 0
                                        ' so tracks skipped earlier are checked again.
                                        BoundingTrack = -1
                                    End If
                                End If
                            End If
                        End With
                    Next

                    'Add on to course time
                    CourseTime += CourseFinish.Subtract(TracksMinimumStartTime).TotalMilliseconds
                Loop
            End If

            ' Clamped because the slider's Maximum is an Integer.
            tbrPlayback.Maximum = Math.Min(CourseTime, System.Int32.MaxValue)
        End If

        UpdatePlaybackStatusLabels()

    End Sub

    ''' <summary>
    ''' Shows the real date and time of the first visible track active at the slider position, plus
    ''' the elapsed course time.
    ''' </summary>
    Private Sub UpdatePlaybackStatusLabels()

        'Updates the text on playback display labels
        Dim DisplayTime As Date
        Dim BoundingTrack As Integer

        If MassStart = True Then
            lblDate.Text = ("N/A")
            lblTimeOfDay.Text = ("N/A")
        ElseIf VisibleTracks.Count = 0 Then
            lblDate.Text = ("")
            lblTimeOfDay.Text = ("")
        Else
            ' If no visible track covers the moment, the time computed for the last visible track
            ' is shown.
            For Each BoundingTrack In VisibleTracks
                With Track(BoundingTrack)
                    DisplayTime = .ZeroTime.AddMilliseconds(tbrPlayback.Value)
                    If DisplayTime >= .StartTime And DisplayTime <= .FinishTime Then
                        Exit For
                    End If
                End With
            Next
            lblDate.Text = (DisplayTime.ToLongDateString)
            lblTimeOfDay.Text = (DisplayTime.ToLongTimeString)
        End If

        If VisibleTracks.Count = 0 Then
            lblCourseTime.Text = ("")
        Else
            ' Whole seconds only: 65,432 ms is truncated to 65 and shown as 00:01:05.
            lblCourseTime.Text = (TimeSpan.FromSeconds(Fix(tbrPlayback.Value / 1000)).ToString())
        End If

    End Sub

#End Region

#Region " Selection "

    ''' <summary>
    ''' Activates the track and selects all of its points, from 0 to TrackPoints-1.
    ''' </summary>
    Private Sub SelectTrack(ByRef TrackNumber As Integer, ByRef ProcessChanges As Boolean)

        'Selects a track
        ActivateTrack(TrackNumber, False)
        PointDown = 0
        PointUp = Track(TrackNumber).TrackPoints - 1
        If ProcessChanges = True Then ActiveTrackAndPointSelectionChanged()

    End Sub

    ''' <summary>
    ''' Both ends set to -1 mean no point selection.
    ''' </summary>
    Private Sub CancelSelection(ByRef ProcessChanges As Boolean)

        'Cancels point selection, probably due to finishing a track
        PointDown = -1
        PointUp = -1
        If ProcessChanges = True Then PointSelectionChanged()

    End Sub

#End Region

End Class
