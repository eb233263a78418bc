''' <summary>
''' Drives the main window through its tabs by calling its event handlers directly, then checks the
''' fields, text and pixels that result. ProgramOn loads a sample file, clears Answer and Boxes and
''' switches tab. Mouse turns map positions into picture pixels for the current zoom and scroll, and
''' Key sends a key release; both then call Pump. Tests that trigger a dialog set Answer beforehand,
''' and some reload course.ogps to work on its calibration and course.
''' </summary>
Public Class TabTests

    ''' <summary>The main window with the two GPX tracks loaded, on the given tab.</summary>
    Private Function ProgramOn(ByVal Tab As String, Optional ByVal File As String = "tracks.gpx") As frmMain
        Dim f As frmMain = Program()
        Answer = AddressOf SelectAllTracks
        Invoke(f, "OpenUnknownFile", Data(File))
        ' Answer and Boxes are reset after loading, so no reply from the load answers a later box
        ' and Boxes holds only what the test itself causes.
        Answer = Nothing
        Boxes.Clear()
        CType(Member(f, "TabControl1"), TabControl).SelectedTab = Member(f, Tab)
        Pump()
        Return f
    End Function

    ''' <summary>Presses a mouse button on the map at a map position.</summary>
    Private Sub Mouse(ByVal f As frmMain, ByVal Handler As String, ByVal Button As MouseButtons, ByVal X As Double, ByVal Y As Double, Optional ByVal Clicks As Integer = 1)
        Dim View As MapView = Member(f, "MapView")
        ' The handler takes picture pixels, so a map position is scaled by ZoomFactor and shifted
        ' by the scroll offsets. At zoom 2 with PicX 50, map X 100 becomes pixel 150.
        Invoke(f, Handler, Member(f, "picMain"), New MouseEventArgs(Button, Clicks, CInt(X * View.ZoomFactor - View.PicX), CInt(Y * View.ZoomFactor - View.PicY), 0))
        Pump()
    End Sub

    Private Sub Key(ByVal f As frmMain, ByVal KeyData As Keys)
        ' Tab keys go through frmMain_KeyUp; the Ctrl shortcuts in the measuring test go through
        ' frmMain_KeyDown instead.
        f.frmMain_KeyUp(f, New KeyEventArgs(KeyData))
        Pump()
    End Sub

    Private Function Text(ByVal f As Form, ByVal Box As String) As String
        Return CType(Member(f, Box), Control).Text
    End Function

    <Fact>
    Public Sub RightDragMakesCalibrationPointsThatTracksFollow()
        Dim f As frmMain = ProgramOn("tabCalibration")
        Dim Loaded As Track = Tracks(f)(0)
        ' Points 3 and 9 each become a calibration point. A right press on the track point reads
        ' its coordinates into the fields, the drag of 30 and 10 map units sets where the point
        ' goes, and OK stores it.
        For Each p As Integer In {3, 9}
            Dim From As Track.TrackXYPoint = Loaded.TrackXY(p)
            Mouse(f, "picMain_MouseDown", MouseButtons.Right, From.X, From.Y)
            Mouse(f, "picMain_MouseMove", MouseButtons.Right, From.X + 30, From.Y + 10)
            Assert.Equal(Loaded.TrackPointArray(p).Latitude.ToString, Text(f, "txtLatitude"))
            Invoke(f, "btnOK_Click", Nothing, EventArgs.Empty)
        Next
        ' Two stored points are enough for the information text to report a scale in metres per
        ' pixel.
        Assert.Equal(2, Member(f, "CalibrationPoints"))
        Assert.StartsWith("2 / 2" & vbCrLf, Text(f, "txtCalibrationInformation"))
        Assert.Contains("m/pixel", Text(f, "txtCalibrationInformation"))
        ' The track is now drawn through the calibration: its point sits where it was dragged.
        Dim Points() As frmMain.CalibrationPoint = Member(f, "Calibration")
        ' Track point 3 must land within 0.01 of the first calibration point, which is where the
        ' first drag ended.
        Assert.InRange(Loaded.TrackXY(3).X, Points(0).X - 0.01, Points(0).X + 0.01)
        Assert.InRange(Loaded.TrackXY(3).Y, Points(0).Y - 0.01, Points(0).Y + 0.01)
    End Sub

    <Fact>
    Public Sub CalibrationKeysSelectToggleLapAndDelete()
        Dim f As frmMain = ProgramOn("tabCalibration", "course.ogps")
        ' Keys reach the calibration tab when the track list does not have the focus.
        CType(Member(f, "TabControl1"), TabControl).Focus()
        ' PageUp from no selection picks index 1, point P2. X then changes the count line, and
        ' Escape sets the selection back to -1, meaning none.
        Key(f, Keys.PageUp)
        Assert.Equal(1, Member(f, "CalibrationSelected"))
        Assert.Equal("P2", Text(f, "txtPointName"))
        Key(f, Keys.X)
        Assert.StartsWith("1 / 2", Text(f, "txtCalibrationInformation"))
        Key(f, Keys.Escape)
        Assert.Equal(-1, Member(f, "CalibrationSelected"))

        ' The text fields make a point too; L makes the track point at its position a lap point.
        CType(Member(f, "txtLatitude"), TextBox).Text = "60.1005"
        CType(Member(f, "txtLongitude"), TextBox).Text = "24.902"
        Key(f, Keys.L)
        Assert.True(Tracks(f)(0).TrackPointArray(1).IsLapPoint)
        CType(Member(f, "txtX"), TextBox).Text = "100"
        CType(Member(f, "txtY"), TextBox).Text = "200"
        ' With X and Y filled in as well, Enter stores a third point from the fields alone.
        Key(f, Keys.Enter)
        Assert.Equal(3, Member(f, "CalibrationPoints"))

        ' PageDown moves the selection to P1, so Delete removes it and P2 moves to the front of
        ' Calibration.
        Key(f, Keys.PageDown)
        Assert.Equal("P1", Text(f, "txtPointName"))
        Key(f, Keys.Delete)
        Assert.Equal(2, Member(f, "CalibrationPoints"))
        Assert.Equal("P2", CType(Member(f, "Calibration"), frmMain.CalibrationPoint())(0).PointName)
    End Sub

    <Fact>
    Public Sub CirclesAreMadeRenamedMovedAndCleared()
        Dim f As frmMain = ProgramOn("tabCircles")
        ' Each Answer fixes the reply to the next dialog. OK accepts a new circle as proposed,
        ' while the double-click reply first types A9 into the dialog's name box.
        Answer = Function(Box) DialogResult.OK
        Mouse(f, "picMain_MouseUp", MouseButtons.Right, 100, 100)
        Answer = Function(Box)
                     CType(Member(Box, "txtCircleName"), TextBox).Text = "A9"
                     Return DialogResult.OK
                 End Function
        Mouse(f, "picMain_MouseDoubleClick", MouseButtons.Left, 100, 100, 2)
        Answer = Function(Box) DialogResult.OK
        Mouse(f, "picMain_MouseUp", MouseButtons.Right, 200, 150)
        Dim Made() As frmMain.CircleStructure = Member(f, "Circle")
        ' The first circle was renamed A9, so the third step's proposal counted on to A10.
        Assert.Equal({"A9", "A10"}, Made.Select(Function(c) c.CircleName).ToArray)
        Assert.Equal("2", Text(f, "lblNumberOfCircles"))

        ' A right press on an existing circle, dragged and released, moves that circle instead of
        ' adding one. The count stays 2, and circle 1 takes the release position.
        Mouse(f, "picMain_MouseDown", MouseButtons.Right, 200, 150)
        Mouse(f, "picMain_MouseMove", MouseButtons.Right, 250, 170)
        Mouse(f, "picMain_MouseUp", MouseButtons.Right, 250, 170)
        Made = Member(f, "Circle")
        Assert.Equal(2, Made.Length)
        Assert.Equal(250.0, Made(1).X)
        Assert.Equal(170.0, Made(1).Y)

        Answer = Function(Box) DialogResult.Yes
        ' Yes confirms the clear question.
        Invoke(f, "btnClearCircles_Click", Nothing, EventArgs.Empty)
        Assert.Equal(0, Member(f, "Circles"))
    End Sub

    <Fact>
    Public Sub NextCircleNameCountsOnTheTrailingDigits()
        Dim f As frmMain = Program()
        ' With no circles the proposal is "1". After each added name, the next one adds one to its
        ' trailing digits, so 99 grows to 100. Start has no trailing digits and is proposed
        ' unchanged.
        Assert.Equal("1", Invoke(f, "NextCircleName"))
        For Each Pair() As String In {({"A19", "A20"}), ({"99", "100"}), ({"Start", "Start"})}
            Invoke(f, "AddCircle", Pair(0), 0.0, 0.0)
            Assert.Equal(Pair(1), Invoke(f, "NextCircleName"))
        Next
    End Sub

    <Fact>
    Public Sub PlaybackGrowsTracksAlongTheClockAndStopsAtTheEnd()
        Dim f As frmMain = ProgramOn("tabPlayback")
        Dim Bar As TrackBar = Member(f, "tbrPlayback")
        Dim First As Track = Tracks(f)(0), Second As Track = Tracks(f)(1)
        ' The two 10-minute tracks are 10 minutes apart: the gap drops out of the course.
        Assert.Equal(20 * 60000, Bar.Maximum)
        ' 5 × 60000 ms is five minutes into the course, still inside the first track.
        Bar.Value = 5 * 60000
        Invoke(f, "tbrPlayback_Scroll", Nothing, EventArgs.Empty)
        Assert.Equal(First.StartTime.AddMinutes(5).ToLongTimeString, Text(f, "lblTimeOfDay"))
        Assert.Equal("00:05:00", Text(f, "lblCourseTime"))
        Assert.True(First.Playback)
        ' The second track starts later: none of it is drawn yet.
        Assert.False(Second.Playback)
        ' Point 3 of the second track, placed at the current zoom and scroll, must still show the
        ' background colour.
        Dim View As MapView = Member(f, "MapView"), Top As Track.TrackXYPoint = Second.TrackXY(3)
        Dim Shown As Bitmap = CType(Member(f, "picMain"), PictureBox).Image
        Assert.Equal(CType(Member(f, "BackgroundColor"), Color).ToArgb, Shown.GetPixel(Top.X * View.ZoomFactor - View.PicX, Top.Y * View.ZoomFactor - View.PicY).ToArgb)

        Dim Speed As ComboBox = Member(f, "cboPlaybackSpeed")
        Speed.SelectedItem = "2X"
        ' From 2X, Faster raises PlaybackSpeed to 3; Slower follows before 7200X is chosen.
        Invoke(f, "btnFaster_Click", Nothing, EventArgs.Empty)
        Assert.Equal(3.0, Member(f, "PlaybackSpeed"))
        Invoke(f, "btnSlower_Click", Nothing, EventArgs.Empty)
        Speed.SelectedItem = "7200X"
        ' Starting 2000 ms before the end at 7200X, twenty pumps are enough for playback to reach
        ' the maximum, stop by itself and label the button Play again.
        Bar.Value = Bar.Maximum - 2000
        Invoke(f, "btnPlayPause_Click", Nothing, EventArgs.Empty)
        Assert.Equal("Pause", Text(f, "btnPlayPause"))
        For i As Integer = 1 To 20
            Pump()
        Next
        Assert.Equal(Bar.Maximum, Bar.Value)
        Assert.Equal("Play", Text(f, "btnPlayPause"))
        Assert.True(Second.Playback)
        ' The second track's playback point ends on its last point's X, compared to two decimal
        ' places.
        Assert.Equal(CSng(Second.TrackXY(Second.TrackPoints - 1).X), Second.PlaybackPoint.X, 2)

        Invoke(f, "btnStop_Click", Nothing, EventArgs.Empty)
        Assert.Equal(0, Bar.Value)
        ' Mass start shrinks the bar to one track's 10 minutes and sets the date label to N/A; the
        ' box is then unticked again.
        CType(Member(f, "chkMassStart"), CheckBox).Checked = True
        Assert.Equal(10 * 60000, Bar.Maximum)
        Assert.Equal("N/A", Text(f, "lblDate"))
        CType(Member(f, "chkMassStart"), CheckBox).Checked = False
    End Sub

    <Fact>
    Public Sub TrackTabColoursTracksByMeasurement()
        Dim f As frmMain = ProgramOn("tabTrack")
        Dim Loaded As Track = Tracks(f)(0)
        ' Choosing elevation sets the measurement and the graph's combo box, and stops
        ' single-colour drawing, so the track's lowest and highest segments get different colours.
        CType(Member(f, "radElevation"), RadioButton).Checked = True
        Assert.Equal(frmMain.MeasurementEnum.Elevation, Member(f, "TrackMeasurement"))
        Assert.Equal("Elevation (m)", CType(Member(f, "cboGraphMeasurement"), ToolStripComboBox).SelectedItem)
        Assert.False(Member(Loaded, "SingleColor"))
        Dim Segments = Loaded.TrackSegment.OrderBy(Function(Segment) Segment.Elevation)
        Assert.NotEqual(Segments.First.Color, Segments.Last.Color)

        CType(Member(f, "radSpeed"), RadioButton).Checked = True
        ' With sampling at points ticked, speed colouring uses PointSpeed. Single colour then
        ' draws the track in its own Color.
        CType(Member(f, "chkSampleSpeedAtPoints"), CheckBox).Checked = True
        Assert.Equal(frmMain.MeasurementEnum.PointSpeed, Member(f, "TrackMeasurement"))
        CType(Member(f, "chkSampleSpeedAtPoints"), CheckBox).Checked = False
        CType(Member(f, "radSingleColor"), RadioButton).Checked = True
        Assert.True(Member(Loaded, "SingleColor"))
        Assert.Equal(Loaded.Color, Member(Loaded, "DrawingColor"))
    End Sub

    <Fact>
    Public Sub TrackTabSelectsPointsAndItsKeysWorkOnThem()
        Dim f As frmMain = ProgramOn("tabTrack")
        Dim Loaded As Track = Tracks(f)(0)
        ' A right press on point 3 selects one point; dragging to point 8 widens it to a segment
        ' that ends at PointUp 8.
        Mouse(f, "picMain_MouseDown", MouseButtons.Right, Loaded.TrackXY(3).X, Loaded.TrackXY(3).Y)
        Assert.StartsWith("==== Track Point ====", Text(f, "txtTrackInformation"))
        Mouse(f, "picMain_MouseMove", MouseButtons.Right, Loaded.TrackXY(8).X, Loaded.TrackXY(8).Y)
        Assert.Equal(8, Member(f, "PointUp"))
        Assert.StartsWith("==== Track Segment ====", Text(f, "txtTrackInformation"))

        ' Home moves the lower end of the selection to the first point.
        Key(f, Keys.Home)
        Assert.Equal(0, Member(f, "PointDown"))
        ' Ctrl goes by laps: the waypoint made point 6 a lap point.
        Key(f, Keys.Control Or Keys.PageDown)
        Assert.Equal(6, Member(f, "PointDown"))
        Assert.Equal(12, Member(f, "PointUp"))
        Assert.StartsWith("==== Lap Points 1-F ====", Text(f, "txtTrackInformation"))
        ' Ctrl+Home spreads the selection over points 0 to 12, and Escape then clears it to -1.
        Key(f, Keys.Control Or Keys.Home)
        Assert.Equal(0, Member(f, "PointDown"))
        Assert.Equal(12, Member(f, "PointUp"))
        Key(f, Keys.Escape)
        Assert.Equal(-1, Member(f, "PointDown"))
        ' With nothing selected, the first PageDown shows the whole track and the second moves to
        ' track 1. PageUp returns to track 0 with the whole-track text.
        Key(f, Keys.PageDown)
        Assert.StartsWith("==== Entire Track ====", Text(f, "txtTrackInformation"))
        Key(f, Keys.PageDown)
        Assert.Equal(1, Member(f, "ActiveTrack"))
        Key(f, Keys.PageUp)
        Assert.Equal(0, Member(f, "ActiveTrack"))
        Assert.StartsWith("==== Entire Track ====", Text(f, "txtTrackInformation"))

        ' One point: L makes it a lap point and Delete takes it out.
        Mouse(f, "picMain_MouseDown", MouseButtons.Right, Loaded.TrackXY(4).X, Loaded.TrackXY(4).Y)
        Key(f, Keys.L)
        Assert.True(Loaded.TrackPointArray(4).IsLapPoint)
        Assert.StartsWith("==== Track Point ====" & vbCrLf & vbCrLf & "Lap Point:", Text(f, "txtTrackInformation"))
        Dim Before As Integer = Loaded.TrackPoints
        Key(f, Keys.Delete)
        Assert.Equal(Before - 1, Loaded.TrackPoints)
        ' Deleting a point changes the track, so OGPSFileSaved turns False.
        Assert.False(f.OGPSFileSaved)
    End Sub

    <Fact>
    Public Sub TrackListTicksRenamesMovesViewsAndDeletes()
        Dim f As frmMain = ProgramOn("tabTrack")
        Dim List As TreeView = Member(f, "lstTracks")
        ' Unticking a node unticks its Track. The label edit renames the track and its entry in
        ' the graph's track list.
        List.Nodes(1).Checked = False
        Assert.False(Tracks(f)(1).Checked)
        Invoke(f, "lstTracks_AfterLabelEdit", List, New NodeLabelEditEventArgs(List.Nodes(0), "Renamed"))
        Assert.Equal("Renamed", Tracks(f)(0).Name)
        Assert.Equal("Renamed", CType(Member(f, "cboGraphTrack"), ToolStripComboBox).Items(0))

        ' The reply sets ColorDialog1 to blue before returning OK, so the handler takes blue from
        ' the dialog.
        Answer = Function(Box)
                     CType(Member(f, "ColorDialog1"), ColorDialog).Color = Color.Blue
                     Return DialogResult.OK
                 End Function
        Invoke(f, "TrackChangeColorToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        Assert.Equal(Color.Blue.ToArgb, Tracks(f)(0).Color.ToArgb)

        ' Moving down puts the renamed track at index 1 in both Tracks and the list nodes; moving
        ' up puts it back at 0.
        Invoke(f, "TrackMoveDownToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        Assert.Equal("Renamed", Tracks(f)(1).Name)
        Assert.Equal("Renamed", List.Nodes(1).Text)
        Invoke(f, "TrackMoveUpToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        Assert.Equal("Renamed", Tracks(f)(0).Name)

        Answer = Function(Box) DialogResult.Yes
        ' Yes confirms the delete, leaving one track and one node.
        Invoke(f, "TrackDeleteToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        Assert.Equal(1, Member(f, "Tracks"))
        Assert.Equal(1, List.Nodes.Count)

        ' View on map zooms so that the whole track fits the view.
        f = ProgramOn("tabCalibration", "course.ogps")
        List = Member(f, "lstTracks")
        Invoke(f, "lstTracks_NodeMouseDoubleClick", List, New TreeNodeMouseClickEventArgs(List.Nodes(0), MouseButtons.Left, 2, 0, 0))
        Pump()
        Dim View As MapView = Member(f, "MapView")
        Assert.True(View.ZoomFactor > 1)
        For Each p As Track.TrackXYPoint In Tracks(f)(0).TrackXY
            Assert.InRange(p.X * View.ZoomFactor - View.PicX, 0, View.ImageDestination.Width)
            Assert.InRange(p.Y * View.ZoomFactor - View.PicY, 0, View.ImageDestination.Height)
        Next
    End Sub

    <Fact>
    Public Sub OptionsDecideWhichTracksShowAndTheirColours()
        Dim f As frmMain = ProgramOn("tabTrack")
        CType(Member(f, "lstTracks"), TreeView).Nodes(1).Checked = False
        Dim Visible As ToolStripMenuItem = Member(f, "UncheckedTracksVisibleToolStripMenuItem")
        Visible.Checked = False
        ' With track 1 unticked and unticked tracks hidden, only track 0 is visible.
        Assert.Equal({0}, CType(Member(f, "VisibleTracks"), List(Of Integer)).ToArray)
        Invoke(f, "ActivateTrack", 1, True)
        CType(Member(f, "ConsiderHighlightedTrackToBeCheckedToolStripMenuItem"), ToolStripMenuItem).Checked = True
        ' Once the highlighted track counts as ticked, highlighting track 1 brings it back. Each
        ' option is then set back before the next one is tried.
        Assert.Equal({0, 1}, CType(Member(f, "VisibleTracks"), List(Of Integer)).ToArray)
        CType(Member(f, "ConsiderHighlightedTrackToBeCheckedToolStripMenuItem"), ToolStripMenuItem).Checked = False
        Visible.Checked = True
        CType(Member(f, "UncheckedTracksClickableToolStripMenuItem"), ToolStripMenuItem).Checked = False
        ' With unticked tracks shown but not clickable, only track 0 is clickable.
        Assert.Equal({0}, CType(Member(f, "ClickableTracks"), List(Of Integer)).ToArray)
        CType(Member(f, "UncheckedTracksClickableToolStripMenuItem"), ToolStripMenuItem).Checked = True

        Invoke(f, "UncheckAllTracksToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        Assert.False(Tracks(f)(0).Checked)
        Invoke(f, "CheckAllTracksToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        Assert.True(Tracks(f).All(Function(t) t.Checked))

        ' Track 0 is turned blue first, so the reassignment visibly replaces it with the first
        ' new-track colour.
        Tracks(f)(0).Color = Color.Blue
        Answer = Function(Box) DialogResult.Yes
        Invoke(f, "ReassignTrackColorsToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        Assert.Equal(f.Display.NewTrackColors(0), Tracks(f)(0).Color)

        Dim ShowList As ToolStripMenuItem = Member(f, "ShowTrackListToolStripMenuItem")
        ' Hiding the track list collapses the second panel of SplitContainer3; the list is shown
        ' again afterwards.
        ShowList.Checked = False
        Assert.True(CType(Member(f, "SplitContainer3"), SplitContainer).Panel2Collapsed)
        ShowList.Checked = True
    End Sub

    <Fact>
    Public Sub DisplaySettingsChangeTheDrawingAndUndo()
        Dim f As frmMain = ProgramOn("tabTrack")
        Invoke(f, "DisplaySettingsToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        ' The settings form is closed in Finally, so it is hidden even when an assertion fails;
        ' the last line checks that.
        Dim Settings As frmDisplaySettings = DefaultForm("frmDisplaySettings")
        Try
            Dim Colors As ColorList = f.Display.TrackGraphColors
            ' There are ten colour buttons, but only three are visible, matching the three colours
            ' in use; choosing 2 drops Count to 2.
            Assert.Equal(10, Colors.btnColor.Length)
            Assert.Equal(3, Colors.btnColor.Count(Function(b) b.Visible))
            Colors.cboNumberOfColors.SelectedItem = "2"
            Assert.Equal(2, Colors.Count)

            ' Typing 7 changes the width at once and enables Undo All, which brings back 3
            ' colours, width 4 and the text 4.
            f.Display.TrackChecked.txtWidth.Text = "7"
            Assert.Equal(7.0F, f.Display.TrackChecked.Width)
            Assert.True(CType(Member(Settings, "btnUndoAll"), Button).Enabled)
            Invoke(Settings, "btnUndoAll_Click", Nothing, EventArgs.Empty)
            Assert.Equal(3, Colors.Count)
            Assert.Equal(4.0F, f.Display.TrackChecked.Width)
            Assert.Equal("4", f.Display.TrackChecked.txtWidth.Text)

            ' Ctrl+Alt+C copies the settings text and Ctrl+Alt+V pastes it back.
            Invoke(Settings, "frmDisplaySettings_KeyDown", Settings, New KeyEventArgs(Keys.Control Or Keys.Alt Or Keys.C))
            ' The copy was taken at width 4, so after 5 is typed the paste sets the width back to
            ' 4.
            f.Display.TrackChecked.txtWidth.Text = "5"
            Invoke(Settings, "frmDisplaySettings_KeyDown", Settings, New KeyEventArgs(Keys.Control Or Keys.Alt Or Keys.V))
            Assert.Equal(4.0F, f.Display.TrackChecked.Width)

            ' The settings text: anything that is not the settings is refused and changes nothing.
            Assert.False(f.Display.Load("Track/Graph Colors: (1, 2)"))
            Assert.Equal(3, Colors.Count)
            ' Save's text, with only the checked-track width edited from 4 to 9, loads back and
            ' gives width 9. Reset then returns it to 4.
            Assert.True(f.Display.Load(f.Display.Save.Replace("Tracks (Checked): 255, 0, 0, 0, 0, 4", "Tracks (Checked): 255, 0, 0, 0, 0, 9")))
            Assert.Equal(9.0F, f.Display.TrackChecked.Width)
            Invoke(Settings, "btnReset_Click", Nothing, EventArgs.Empty)
            Assert.Equal(4.0F, f.Display.TrackChecked.Width)

            Invoke(Settings, "btnHelp_Click", Nothing, EventArgs.Empty)
            ' Help shows a single box, whose text starts with the colour explanation.
            Assert.StartsWith("The first set of track colors", Boxes.Single)
        Finally
            Invoke(Settings, "btnClose_Click", Nothing, EventArgs.Empty)
        End Try
        Assert.False(Settings.Visible)
    End Sub

    <Fact>
    Public Sub MeasuringToolAddsUndoesResetsAndEndsOnClose()
        Dim f As frmMain = ProgramOn("tabCalibration", "course.ogps")
        ' Ctrl+E goes through KeyDown and shows the measuring tool.
        f.frmMain_KeyDown(f, New KeyEventArgs(Keys.Control Or Keys.E))
        Dim Tool As frmMeasuringTool = DefaultForm("frmMeasuringTool")
        Assert.True(Tool.Visible)
        ' From calibration point P1 to P2.
        Mouse(f, "picMain_MouseDown", MouseButtons.Right, 50, 250)
        Mouse(f, "picMain_MouseUp", MouseButtons.Right, 50, 250)
        Mouse(f, "picMain_MouseDown", MouseButtons.Right, 350, 50)
        Mouse(f, "picMain_MouseUp", MouseButtons.Right, 350, 50)
        Assert.Equal("496 m", Text(Tool, "txtDistance"))

        ' Ctrl+Z takes back the last point, leaving one point and 0 m. Reset then clears the rest
        ' and disables Undo.
        f.frmMain_KeyDown(f, New KeyEventArgs(Keys.Control Or Keys.Z))
        Assert.Equal(1, f.MeasuringPoints.Count)
        Assert.Equal("0 m", Text(Tool, "txtDistance"))
        Invoke(Tool, "btnReset_Click", Nothing, EventArgs.Empty)
        Assert.Equal(0, f.MeasuringPoints.Count)
        Assert.False(CType(Member(Tool, "btnUndo"), Button).Enabled)

        ' Closing the tool also ends measuring in the main window.
        Tool.Close()
        Pump()
        Assert.False(Member(f, "Measuring"))
        Assert.False(Tool.Visible)
    End Sub

    <Fact>
    Public Sub HelpPagesGoToTheBrowserAndFileTypesToTheRegistry()
        Dim f As frmMain = Program()
        ' As the README start command does, stubs/ goes on PATH: Mono runs the page's URL as a
        ' program, and the stand-in browser stands there under the URL.
        Dim Log As String = IO.Path.Combine(TempFolder(), "browser.log")
        ' Each opened page adds a line to the file named by OGPS_BROWSER_LOG.
        Environment.SetEnvironmentVariable("OGPS_BROWSER_LOG", Log)
        Dim SavedPath As String = Environment.GetEnvironmentVariable("PATH")
        ' The stubs folder goes first on PATH, and the old PATH is put back in Finally so later
        ' tests see it unchanged.
        Environment.SetEnvironmentVariable("PATH", IO.Path.GetFullPath(Data("../../../../../stubs")) & IO.Path.PathSeparator & SavedPath)
        Try
            For Each Item As String In {"OnlineHelp", "CheckForUpdates", "Donate"}
                Invoke(f, Item & "ToolStripMenuItem_Click", Nothing, EventArgs.Empty)
            Next
            ' The log is polled up to 50 times at 100 ms, five seconds in all, until it has three
            ' lines.
            For i As Integer = 1 To 50
                If IO.File.Exists(Log) AndAlso IO.File.ReadAllLines(Log).Length = 3 Then Exit For
                Threading.Thread.Sleep(100)
            Next
        Finally
            Environment.SetEnvironmentVariable("PATH", SavedPath)
        End Try
        ' The three browsers run side by side, so their lines come in any order.
        Assert.Equal({"Donate", "Help", "Updates"}.Select(Function(Page) "browser: http://www.trackviewer.example/OGPS/1.0.0/" & Page & ".html"), IO.File.ReadAllLines(Log).OrderBy(Function(Line) Line))

        Answer = Function(Box) DialogResult.Yes
        ' Yes agrees to the association, which is then read from the current user's
        ' Software\Classes key.
        Invoke(f, "GPXFilesToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        Dim Classes As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Classes", True)
        Try
            Assert.Equal("OGPS.File", Classes.OpenSubKey(".gpx").GetValue(""))
            ' The open command must pass the file as a quoted %1, so a path with spaces reaches
            ' the program as one argument.
            Assert.Contains("""%1""", CStr(Classes.OpenSubKey("OGPS.File\shell\open\command").GetValue("")))
        Finally
            For Each Key As String In {".ogps", ".gpx", ".tcx", "OGPS.File"}
                ' With False, DeleteSubKeyTree skips keys that do not exist, so the clean-up still
                ' runs if some were never written.
                Classes.DeleteSubKeyTree(Key, False)
            Next
        End Try

        Boxes.Clear()
        ' Boxes was cleared first, so Single sees only the About box.
        Invoke(f, "AboutOGPSToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        Assert.StartsWith("OGPS Version 1.0.0", Boxes.Single)
    End Sub

    <Fact>
    Public Sub MapViewPansZoomsAndFollowsResize()
        Dim f As frmMain = ProgramOn("tabCalibration", "course.ogps")
        Dim View As MapView = Member(f, "MapView")
        Dim Picture As PictureBox = Member(f, "picMain")
        For i As Integer = 1 To 3
            ' Each Oemplus step from 1 adds 1 to ZoomFactor: three steps give 3 and the fourth
            ' gives 4.
            Key(f, Keys.Oemplus)
        Next
        ' A zoom step keeps the centre of the view.
        Dim Centre As Double = (View.PicX + Picture.Width / 2) / View.ZoomFactor
        Key(f, Keys.Oemplus)
        Assert.Equal(4.0F, View.ZoomFactor)
        Assert.InRange((View.PicX + Picture.Width / 2) / View.ZoomFactor, Centre - 1, Centre + 1)
        Dim Before As Integer = View.PicX
        Key(f, Keys.Right)
        ' Right scrolls by a quarter of the picture width, within a pixel of rounding.
        Assert.InRange(View.PicX, Before + Picture.Width \ 4 - 1, Before + Picture.Width \ 4 + 1)
        Key(f, Keys.Control Or Keys.Down)
        Assert.Equal(3.0F, View.ZoomFactor)
        ' After Ctrl+Down zooms out one step to 3, a wheel notch down (-120) takes the zoom to 2.
        f.Form_MouseWheel(f, New MouseEventArgs(MouseButtons.None, 0, 10, 10, -120))
        Pump()
        Assert.Equal(2.0F, View.ZoomFactor)

        Dim Bar As HScrollBar = Member(f, "HScrollBar1")
        Assert.True(Bar.Enabled)
        Bar.Value = 50
        Pump()
        ' The scrollbar value becomes PicX directly; Left then tries to go back a quarter width
        ' and stops at 0.
        Assert.Equal(50, View.PicX)
        Key(f, Keys.Left)
        Assert.Equal(0, View.PicX)

        f.Width += 60
        Pump()
        ' Widening the form by 60 must carry through to ImageDestination; the width is put back
        ' afterwards.
        Assert.Equal(Picture.Width, View.ImageDestination.Width)
        f.Width -= 60
        Pump()
    End Sub

End Class
