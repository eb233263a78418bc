''' <summary>
''' Drives the main form's file commands by calling its handlers by name, then reads its members to
''' check what they loaded, cleared or wrote. Each step first sets Answer, which replies to the
''' dialog or message box the step will raise. Boxes gathers the message texts that appear, and
''' tests clear it before a check that counts them. Sample files come from Data, and written files
''' go to a TempFolder. The closing test changes saved settings, so it resets them and restarts in a
''' Finally block so later tests begin from the defaults.
''' </summary>
Public Class FileTests

    ''' <summary>
    ''' Runs a menu or button handler with no sender and empty event arguments, then calls Pump
    ''' before any assertion follows the click.
    ''' </summary>
    Private Sub Click(ByVal f As frmMain, ByVal Handler As String)
        Invoke(f, Handler, Nothing, EventArgs.Empty)
        Pump()
    End Sub

    <Fact>
    Public Sub NewAsksToSaveUnsavedChangesFirst()
        Dim f As frmMain = Program()
        Invoke(f, "OpenOGPSFile", Data("course.ogps"))
        ' Marking the file unsaved makes New ask first; with no answer set, that single prompt
        ' leaves the one loaded track in place.
        f.OGPSFileSaved = False
        Click(f, "NewMenuItem_Click")
        Assert.Equal("Save changes to OGPS file?", Boxes.Single)
        Assert.Equal(1, Member(f, "Tracks"))

        ' Answering No discards the changes, so New empties the tracks, circles and calibration
        ' points and unloads the map image.
        Answer = Function(Box) DialogResult.No
        Click(f, "NewMenuItem_Click")
        Assert.Equal(0, Member(f, "Tracks"))
        Assert.Equal(0, Member(f, "Circles"))
        Assert.Equal(0, Member(f, "CalibrationPoints"))
        Assert.False(Member(f, "MapImageLoaded"))
    End Sub

    <Fact>
    Public Sub OpenReadsFormatsFourAndTwoWithMapBesideTheFile()
        Dim f As frmMain = Program()
        ' Choosing gives the open dialog course.ogps; the map.png beside it should load as well,
        ' 400 pixels wide, and the title should take the file name.
        Answer = Choosing(Member(f, "dlgOpen"), Data("course.ogps"))
        Click(f, "OpenToolStripMenuItem_Click")
        Assert.Equal("Lake loop", Tracks(f)(0).Name)
        Assert.Equal(Color.Red.ToArgb, Tracks(f)(0).Color.ToArgb)
        Assert.Equal(5, Tracks(f)(0).TrackPoints)
        Assert.Equal("Bridge", CType(Member(f, "Circle"), frmMain.CircleStructure())(0).CircleName)
        Assert.Equal(2, Member(f, "CalibrationPoints"))
        Assert.Equal(Data("map.png"), Member(f, "MapImageFile"))
        Assert.Equal(400, CType(Member(f, "bmpMapImage"), Bitmap).Width)
        Assert.Equal("course.ogps - OGPS", f.Text)

        ' With no answer set, old.ogps must open without any message, giving the default name
        ' "Track 1" and an empty circle name, yet still loading its map.
        Answer = Nothing
        Boxes.Clear()
        Invoke(f, "OpenOGPSFile", Data("old.ogps"))
        Assert.Equal("Track 1", Tracks(f)(0).Name)
        Assert.Equal(5, Tracks(f)(0).TrackPoints)
        Assert.Equal("", CType(Member(f, "Circle"), frmMain.CircleStructure())(0).CircleName)
        Assert.True(Member(f, "MapImageLoaded"))
        Assert.Empty(Boxes)
    End Sub

    <Fact>
    Public Sub SaveAsWritesFormatFourThatReadsBackTheSame()
        Dim f As frmMain = Program()
        Invoke(f, "OpenOGPSFile", Data("course.ogps"))
        ' Keeps the track from the first open so it can be compared with the one read back from
        ' the saved copy.
        Dim Before As Track = Tracks(f)(0)
        Dim Saved As String = IO.Path.Combine(TempFolder(), "saved.ogps")
        Answer = Choosing(Member(f, "dlgSaveAs"), Saved)
        Click(f, "SaveAsToolStripMenuItem_Click")
        Assert.True(f.OGPSFileSaved)
        ' The second line of the saved file holds the format version, after the "OGPS File" header
        ' line that the hand-built file later in this class also starts with.
        Assert.Equal("File format version: 4", IO.File.ReadAllLines(Saved)(1))

        Invoke(f, "OpenOGPSFile", Saved)
        Dim After As Track = Tracks(f)(0)
        Assert.Equal(Before.Name, After.Name)
        Assert.Equal(Before.Color.ToArgb, After.Color.ToArgb)
        Assert.Equal(Before.TrackPoints, After.TrackPoints)
        ' Compares the time, latitude and lap flag of every point, so a rounding or order change
        ' on save would fail here.
        For i As Integer = 0 To After.TrackPoints - 1
            Assert.Equal(Before.TrackPointArray(i).Time, After.TrackPointArray(i).Time)
            Assert.Equal(Before.TrackPointArray(i).Latitude, After.TrackPointArray(i).Latitude)
            Assert.Equal(Before.TrackPointArray(i).IsLapPoint, After.TrackPointArray(i).IsLapPoint)
        Next
        Assert.Equal(2, Member(f, "CalibrationPoints"))
        Assert.Equal("Bridge", CType(Member(f, "Circle"), frmMain.CircleStructure())(0).CircleName)
        Assert.Equal(Data("map.png"), Member(f, "MapImageFile"))
    End Sub

    <Fact>
    Public Sub CommandLineFileIsOpenedAndMissingOneReported()
        ' SelectAllTracks answers the track selection form, so both tracks in tracks.gpx load when
        ' the program starts with that file.
        Answer = AddressOf SelectAllTracks
        Dim f As frmMain = Restart(Data("tracks.gpx"))
        Assert.Equal(2, Member(f, "Tracks"))

        Answer = Nothing
        Boxes.Clear()
        Dim Missing As String = Data("missing.gpx")
        ' A path that does not exist on the command line should give one "Cannot find file"
        ' message and load no tracks.
        f = Restart(Missing)
        Assert.Equal("Cannot find file: " & Missing, Boxes.Single)
        Assert.Equal(0, Member(f, "Tracks"))
    End Sub

    <Fact>
    Public Sub LoadReplaceAndClearTracks()
        Dim f As frmMain = Program()
        Answer = AddressOf SelectAllTracks
        Dim Selecting As frmSelectTracks = DefaultForm("frmSelectTracks")
        Selecting.LoadFiles({Data("tracks.gpx"), Data("activities.tcx")})
        Dim Listed As String = String.Join("|", CType(Member(Selecting, "lstTracks"), ListBox).Items.Cast(Of TrackListing).Select(Function(t) t.TrackName))
        ' Four names are listed from the two files, in file order.
        Assert.Equal("Running|Biking|Morning loop|Second loop", Listed)
        Assert.Equal(4, Member(f, "Tracks"))
        ' Each loaded track is named by its source file, " > ", then its own name.
        Assert.Equal("tracks.gpx > Morning loop", Tracks(f)(2).Name)
        ' The untimed first trk is not listed, but the later tracks still load their own points.
        Assert.Equal(60.1005, Tracks(f)(3).TrackPointArray(0).Latitude)
        ' Tracks loaded together should be given different colours.
        Assert.NotEqual(Tracks(f)(0).Color, Tracks(f)(1).Color)

        ' One track alone loads at once, and Replace drops the old set.
        Boxes.Clear()
        Answer = Choosing(Member(f, "dlgLoadTracks"), Data("course.ogps"))
        ' Replace with a one-track file skips the selection list, and exactly one message box is
        ' expected along the way.
        Click(f, "ReplaceTracksToolStripMenuItem_Click")
        Assert.Equal(1, Member(f, "Tracks"))
        Assert.Equal("course.ogps > Lake loop", Tracks(f)(0).Name)
        Assert.Equal(1, Boxes.Count)

        ' With Yes as the reply, loading old.ogps adds its track after the existing one at index
        ' 1.
        Answer = Function(Box) DialogResult.Yes
        Selecting.LoadFiles({Data("old.ogps")})
        Assert.Equal(5, Tracks(f)(1).TrackPoints)
        Click(f, "ClearTracksFileToolStripMenuItem_Click")
        Assert.Equal(0, Member(f, "Tracks"))
    End Sub

    <Fact>
    Public Sub OpenClearAndBlankMapImage()
        Dim f As frmMain = Program()
        Invoke(f, "OpenOGPSFile", Data("course.ogps"))
        Answer = Function(Box) DialogResult.No
        ' Answering No unloads the map but keeps both calibration points.
        Click(f, "ClearMapImageToolStripMenuItem_Click")
        Assert.False(Member(f, "MapImageLoaded"))
        Assert.Equal(2, Member(f, "CalibrationPoints"))

        Answer = Choosing(Member(f, "dlgOpenMapImage"), Data("map.png"))
        Click(f, "OpenMapImageToolStripMenuItem_Click")
        Assert.True(Member(f, "MapImageLoaded"))
        Assert.Equal(300, CType(Member(f, "bmpMapImage"), Bitmap).Height)

        ' Answering Yes clears the calibration points along with the map.
        Answer = Function(Box) DialogResult.Yes
        Click(f, "ClearMapImageToolStripMenuItem_Click")
        Assert.Equal(0, Member(f, "CalibrationPoints"))

        ' With no map image file, No leaves the calibration alone.
        Invoke(f, "OpenOGPSFile", Data("course.ogps"))
        Invoke(f, "ClearMapImage")
        Answer = Function(Box) DialogResult.No
        Click(f, "ClearMapImageToolStripMenuItem_Click")
        Assert.Equal(2, Member(f, "CalibrationPoints"))

        ' F5 makes a blank map the size of the view.
        SetMember(f, "bmpMapImage", New Bitmap(5, 5))
        f.frmMain_KeyUp(f, New KeyEventArgs(Keys.F5))
        Assert.Equal(CType(Member(f, "picMain"), PictureBox).Width, CType(Member(f, "bmpMapImage"), Bitmap).Width)
    End Sub

    <Fact>
    Public Sub ExportImageWritesEachAreaInEachFormat()
        Dim f As frmMain = Program()
        Invoke(f, "OpenOGPSFile", Data("course.ogps"))
        Dim View As MapView = Member(f, "MapView")
        ' After zooming, Pump runs before ImageDestination is read for the expected sizes.
        View.AdjustZoom(1)
        Pump()
        Dim Folder As String = TempFolder()
        Dim Formats() As Imaging.ImageFormat = {Imaging.ImageFormat.Bmp, Imaging.ImageFormat.Gif, Imaging.ImageFormat.Jpeg, Imaging.ImageFormat.Png, Imaging.ImageFormat.Tiff}
        Dim Names() As String = {"BMP", "GIF", "JPEG", "PNG", "TIFF"}
        Dim Areas() As String = {"EntireMapArea100Percent", "VisibleMapArea100Percent", "EntireMapAreaCurrentZoom", "VisibleMapAreaCurrentZoom"}
        ' Expected sizes per area: the whole 400 by 300 map at 100%; the visible destination
        ' divided by 1.5; the whole map at the current zoom, 400 × 1.5 = 600 by 300 × 1.5 = 450;
        ' and the visible destination as it is.
        Dim Sizes() As Size = {New Size(400, 300), New Size(CInt(View.ImageDestination.Width / 1.5), CInt(View.ImageDestination.Height / 1.5)),
                               New Size(600, 450), New Size(View.ImageDestination.Width, View.ImageDestination.Height)}
        For a As Integer = 0 To 3
            For n As Integer = 0 To 4
                Dim File As String = IO.Path.Combine(Folder, Areas(a) & "." & Names(n).ToLower)
                ' The export format is chosen by name before each click, so each of the four areas
                ' is written in each of the five formats.
                SetMember(f, "ExportImageFormat", Names(n))
                Answer = Choosing(Member(f, "dlgExportImage"), File)
                Click(f, Areas(a) & "ToolStripMenuItem_Click")
                Using Exported As Image = Image.FromFile(File)
                    ' Comparing the raw format GUID checks the actual encoding, not just the file
                    ' extension.
                    Assert.Equal(Formats(n).Guid, Exported.RawFormat.Guid)
                    ' One pixel either way allows for rounding when the size is scaled by 1.5.
                    Assert.InRange(Exported.Width, Sizes(a).Width - 1, Sizes(a).Width + 1)
                    Assert.InRange(Exported.Height, Sizes(a).Height - 1, Sizes(a).Height + 1)
                End Using
            Next
        Next
        ' The track runs from calibration point P1 (50, 250) to P2 (350, 50): red in the middle.
        Using Exported As New Bitmap(IO.Path.Combine(Folder, "EntireMapArea100Percent.png"))
            ' The point (200, 150) is midway between P1 and P2: (50 + 350) / 2 = 200 and (250 +
            ' 50) / 2 = 150, so the red track line should cover it.
            Dim Middle As Color = Exported.GetPixel(200, 150)
            Assert.True(Middle.R > 200 And Middle.G < 60, Middle.ToString)
        End Using
    End Sub

    <Fact>
    Public Sub WaypointsImportAsCirclesAndExportBack()
        Dim f As frmMain = Program()
        Invoke(f, "OpenOGPSFile", Data("course.ogps"))
        ' Clearing circles first means only the imported waypoints are counted.
        Invoke(f, "ClearCircles")
        Dim Folder As String = TempFolder()
        Dim Waypoints As String = IO.Path.Combine(Folder, "in.gpx")
        ' The first waypoint has a name and the second has none, which should import as an empty
        ' circle name.
        IO.File.WriteAllText(Waypoints, "<gpx><wpt lat=""60.101"" lon=""24.904""><name>Mid</name></wpt><wpt lat=""60.1"" lon=""24.9""/></gpx>")
        Answer = Choosing(Member(f, "dlgImportWaypoints"), Waypoints)
        Click(f, "btnImportWaypoints_Click")
        Dim Imported() As frmMain.CircleStructure = Member(f, "Circle")
        Assert.Equal(2, Imported.Length)
        Assert.Equal("Mid", Imported(0).CircleName)
        Assert.Equal("", Imported(1).CircleName)
        ' The second waypoint is calibration point P1.
        Assert.Equal(50.0, Imported(1).X, 3)
        Assert.Equal(250.0, Imported(1).Y, 3)

        Dim Exported As String = IO.Path.Combine(Folder, "out.gpx")
        Answer = Choosing(Member(f, "dlgExportWaypoints"), Exported)
        Click(f, "btnExportWaypoints_Click")
        Dim Gpx As XElement = XElement.Load(Exported)
        ' The XML axis property reads the version attribute, and there should be one child element
        ' for each circle.
        Assert.Equal("1.0", Gpx.@version)
        Assert.Equal(2, Gpx.Elements().Count)

        Invoke(f, "ClearCircles")
        Answer = Choosing(Member(f, "dlgImportWaypoints"), Exported)
        Click(f, "btnImportWaypoints_Click")
        Dim Back() As frmMain.CircleStructure = Member(f, "Circle")
        Assert.Equal("Mid", Back(0).CircleName)
        ' Half a pixel either way allows for rounding on the trip out to coordinates and back.
        Assert.InRange(Back(0).X, Imported(0).X - 0.5, Imported(0).X + 0.5)
        Assert.InRange(Back(0).Y, Imported(0).Y - 0.5, Imported(0).Y + 0.5)
        Assert.Equal("", Back(1).CircleName)
    End Sub

    <Fact>
    Public Sub ClosingAsksToSaveAndWritesSettingsThatComeBack()
        Dim f As frmMain = Program()
        ' With unsaved changes and no answer, Close shows the save prompt and the form stays open.
        f.OGPSFileSaved = False
        f.Close()
        Assert.Equal("Save changes to OGPS file?", Boxes.Single)
        Assert.True(f.Visible)

        Answer = Function(Box) DialogResult.No
        CType(Member(f, "ShowTrackListToolStripMenuItem"), ToolStripMenuItem).Checked = False
        CType(Member(f, "cboPlaybackSpeed"), ComboBox).SelectedItem = "2X"
        ' Display round-trips through its Save text; raising the last Tracks (Checked) value from
        ' 4 to 9 gives the width checked after restart.
        f.Display.Load(f.Display.Save.Replace("Tracks (Checked): 255, 0, 0, 0, 0, 4", "Tracks (Checked): 255, 0, 0, 0, 0, 9"))
        Click(f, "ExitToolStripMenuItem_Click")
        Assert.True(f.IsDisposed)
        ' Exiting writes the track list setting at once, before any restart.
        Assert.False(Settings.ShowTrackList)
        Try
            f = Restart()
            Assert.False(CType(Member(f, "ShowTrackListToolStripMenuItem"), ToolStripMenuItem).Checked)
            Assert.Equal("2X", CType(Member(f, "cboPlaybackSpeed"), ComboBox).SelectedItem)
            Assert.Equal(9.0F, f.Display.TrackChecked.Width)
        Finally
            Settings.Reset()
            Restart()
        End Try
    End Sub

    <Fact>
    Public Sub OpeningReportsFilesItCannotRead()
        Dim f As frmMain = Program()
        Dim Folder As String = TempFolder()
        Invoke(f, "OpenOGPSFile", Data("tracks.gpx"))
        ' A GPX file passed to the OGPS opener is refused with a message naming it.
        Assert.Equal("The file """ & Data("tracks.gpx") & """ does not appear to be an OGPS file.", Boxes.Single)

        ' A later format version is read as the newest one if the user says so.
        Dim Later As String = IO.Path.Combine(Folder, "later.ogps")
        ' A copy marked as version 9: answering No loads nothing, and Yes reads it as the newest
        ' known format.
        IO.File.WriteAllText(Later, IO.File.ReadAllText(Data("course.ogps")).Replace("version: 4", "version: 9"))
        Answer = Function(Box) DialogResult.No
        Invoke(f, "OpenOGPSFile", Later)
        Assert.Equal(0, Member(f, "Tracks"))
        Answer = Function(Box) DialogResult.Yes
        Invoke(f, "OpenOGPSFile", Later)
        Assert.Equal(1, Member(f, "Tracks"))

        ' A track of one point cannot be opened.
        Dim BadTrack As String = IO.Path.Combine(Folder, "bad.ogps")
        ' A format-4 file whose only track declares a single point, which the opener must reject.
        IO.File.WriteAllText(BadTrack, "OGPS File" & vbCrLf & "File format version: 4" & vbCrLf & vbCrLf & "0" & vbCrLf & "0" & vbCrLf & "1" & vbCrLf &
                             "One" & vbCrLf & "True" & vbCrLf & "-65536" & vbCrLf & "1" & vbCrLf & "2024-05-04T09:00:00Z" & vbCrLf & "60" & vbCrLf & "24" & vbCrLf & "0" & vbCrLf & "0" & vbCrLf & "True" & vbCrLf)
        Boxes.Clear()
        Invoke(f, "OpenOGPSFile", BadTrack)
        Assert.Equal("Error opening OGPS file: " & BadTrack, Boxes.First)
        ' After the failed open, the title falls back to Untitled.
        Assert.Equal("Untitled - OGPS", f.Text)

        Dim Other As String = IO.Path.Combine(Folder, "other.xml")
        IO.File.WriteAllText(Other, "<kml/>")
        Boxes.Clear()
        ' An XML file of an unknown kind gets "Unrecognized file format", whereas the PNG image
        ' brings the general error message instead.
        Invoke(f, "OpenUnknownFile", Other)
        Assert.Equal("Unrecognized file format: " & Other, Boxes.Single)
        Boxes.Clear()
        Invoke(f, "OpenUnknownFile", Data("map.png"))
        Assert.Equal("Error opening file: " & Data("map.png"), Boxes.Single)
    End Sub

End Class
