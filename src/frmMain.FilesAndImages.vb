' Handles the main window's playback controls, map and graph redraw events, and the saving and
' loading of OGPS files, map images and tracks. A timer advances the playback trackbar by real
' elapsed time multiplied by PlaybackSpeed, and the picture views redraw through DrawImage and
' DrawGraph. OGPS files are plain text read and written one value per line in a fixed order:
' header, version, map image path, calibration points, circles, then tracks, which read and write
' their own lines. Tracks arrive either from such a file or through AddTrack calls followed by one
' UpdateTracks call, and NewTracks suppresses drawing in between. OGPSFile and OGPSFileSaved hold
' the current file and its saved state for the title bar and for PromptSave.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Sub btnSlower_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSlower.Click
        ' Stops at the first speed in the list, so pressing Slower there has no effect.
        If cboPlaybackSpeed.SelectedIndex <> 0 Then
            cboPlaybackSpeed.SelectedIndex -= 1
        End If
    End Sub

    Private Sub btnFaster_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFaster.Click
        ' Stops at the last item in the list, so pressing Faster at the top speed does nothing.
        If cboPlaybackSpeed.SelectedIndex <> cboPlaybackSpeed.Items.Count - 1 Then
            cboPlaybackSpeed.SelectedIndex += 1
        End If
    End Sub

    Private Sub tbrPlayback_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbrPlayback.Scroll
        UpdatePlaybackStatusLabels()
        ViewsChanged()
    End Sub

    Private Sub btnPlayPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlayPause.Click
        If tmrPlayback.Enabled Then
            StopPlayback()
        Else
            ' set playback to begin at beginning if it is at the end
            If tbrPlayback.Value = tbrPlayback.Maximum Then
                tbrPlayback.Value = 0
                UpdatePlaybackStatusLabels()
                ViewsChanged()
            End If
            StartPlayback()
        End If
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        StopPlayback()
        tbrPlayback.Value = 0
        UpdatePlaybackStatusLabels()
        ViewsChanged()
    End Sub

    Private Sub chkMassStart_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMassStart.CheckedChanged
        MassStart = chkMassStart.Checked
        PlaybackSequenceChanged()
    End Sub

    ''' <summary>
    ''' Each tick moves the trackbar by the wall-clock time since the previous tick, so playback
    ''' speed does not depend on how regularly the timer fires.
    ''' </summary>
    Private Sub tmrPlayback_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrPlayback.Tick
        Dim PresentTime As Date = Now

        ' base reference time on current time if we just finished a mouse drag or scrollwheel action
        If MapView.Dragging Or DrewPicture Then 'has to stay here for scrollwheel uses to properly sync
            ' A drag or a map redraw since the last tick can take a long time, and resetting the
            ' reference here discards that time so the position does not jump forward afterwards.
            ReferenceTime = PresentTime
        End If

        ' advance the playback position
        tbrPlayback.Value = CInt(Math.Min(tbrPlayback.Value + PresentTime.Subtract(ReferenceTime).TotalMilliseconds * PlaybackSpeed, tbrPlayback.Maximum))
        UpdatePlaybackStatusLabels()

        ' redraw some aspects of the map
        UpdateUpperLayers(True, False)

        ' MapView_DrawPicture sets this after each render, so clearing it here makes the next tick
        ' re-base time only if another redraw happens.
        DrewPicture = False

        ' set ReferenceTime
        ReferenceTime = PresentTime

        ' pause playback when it finishes
        If tbrPlayback.Value = tbrPlayback.Maximum Then
            StopPlayback()
        End If
    End Sub

    Private Sub radMeasurement_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radSpeed.CheckedChanged, radElevation.CheckedChanged, radHeartRate.CheckedChanged, radSingleColor.CheckedChanged
        ' Holding Control while choosing the map colouring leaves the graph measurement unchanged,
        ' and Single Color has no graph item, so it never changes it.
        If Not KeyBeingPressed(Keys.Control) Then
            If radSpeed.Checked Then
                cboGraphMeasurement.SelectedItem = "Speed (km/h)"
            ElseIf radElevation.Checked Then
                cboGraphMeasurement.SelectedItem = "Elevation (m)"
            ElseIf radHeartRate.Checked Then
                cboGraphMeasurement.SelectedItem = "Heart Rate (bpm)"
            End If
        End If
        SetMeasurements()
    End Sub

    Private Sub chkSampleSpeedAtPoints_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSampleSpeedAtPoints.CheckedChanged
        SetMeasurements()
    End Sub

    Private Sub chkShowGraph_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowGraph.CheckedChanged
        ViewsChanged()
    End Sub

    ''' <summary>
    ''' Skipped while tracks are still being added, because NewTracks stays True until UpdateTracks
    ''' runs.
    ''' </summary>
    Private Sub MapView_DrawPicture() Handles MapView.DrawPicture
        If NewTracks Then
            Exit Sub
        End If

        ' The graph panel is visible only when the Track tab is selected and Show Graph is
        ' checked, and in every other case it is collapsed.
        Dim NewSplitContainer2Panel2Collapsed As Boolean = Not (TabControl1.SelectedTab.Equals(tabTrack) And chkShowGraph.Checked)
        If SplitContainer2.Panel2Collapsed <> NewSplitContainer2Panel2Collapsed Then
            SplitContainer2.Panel2Collapsed = NewSplitContainer2Panel2Collapsed
            ViewsChanged()
            ' redrawing the picture will automatically be called by resizing the picturebox after panel sizing, so we can just exit here
            Exit Sub
        End If

        ' The scrollable map size is the shaded image scaled by zoom, for example a 2000 × 1500
        ' image at zoom 0.5 gives 1000 × 750.
        MapView.MapWidth = CInt(bmpShadedMapImage.Width * MapView.ZoomFactor)
        MapView.MapHeight = CInt(bmpShadedMapImage.Height * MapView.ZoomFactor)
        MapView.SetScrollBars()

        DrawImage(MapView.ImageDestination(), False)

        MapView.Render()
        ' Tells the playback timer that a redraw happened, so it re-bases its reference time.
        DrewPicture = True
    End Sub

    Private Sub GraphView_DrawPicture() Handles GraphView.DrawPicture
        ' Drawing is skipped while AddTrack is collecting tracks, as for the map.
        If NewTracks Then
            Exit Sub
        End If

        ' The margins hold the value labels at the sides, the lap labels above and the time or
        ' distance labels below.
        PlottingArea = New RectangleF(GraphHSpace, GraphVSpace, picGraph.Width - 2 * GraphHSpace, picGraph.Height - 2 * GraphVSpace)

        ' The graph scrolls horizontally only.
        GraphView.MapWidth = CInt(PlottingArea.Width * GraphView.ZoomFactor)
        GraphView.MapHeight = CInt(PlottingArea.Height)
        GraphView.SetScrollBars()

        DrawGraph(GraphView.ImageDestination())

        GraphView.Render()
    End Sub

    ''' <summary>
    ''' Resets the map image, calibration, circles and tracks. Callers pass False when they will
    ''' load new data and call EntireFileChanged themselves.
    ''' </summary>
    Private Sub NewOGPSFile(ByRef ProcessChanges As Boolean)
        ClearMapImage()
        ClearCalibration()
        ClearCircles()
        ClearTracks()
        If ProcessChanges Then
            EntireFileChanged()
        End If
    End Sub

    ''' <summary>
    ''' Reads the OGPS text format line by line in the same order SaveOGPSFile writes it, then looks
    ''' for the map image. Each value takes exactly one line, so any missing or extra line shifts
    ''' every later value.
    ''' </summary>
    Private Sub OpenOGPSFile(ByRef File As String)
        Dim FileFormatVersion As Integer
        Dim r As System.IO.StreamReader = Nothing
        Dim CalibrationIndex As Integer
        Dim PossibleMapImageFile As String
        Dim CircleCount As Integer
        Dim CircleName As String

        Try
            ' determine file format version being opened
            Dim FileFormatVersionString As String
            Dim CircleX As Double
            Dim CircleY As Double
            r = My.Computer.FileSystem.OpenTextFileReader(File)
            If r.ReadLine <> "OGPS File" Then
                MsgBox("The file """ & File & """ does not appear to be an OGPS file.")
                Exit Sub
            Else
                FileFormatVersionString = r.ReadLine
                If FileFormatVersionString = "File format version: 1" Then
                    FileFormatVersion = 1
                ElseIf FileFormatVersionString = "File format version: 2" Then
                    FileFormatVersion = 2
                ElseIf FileFormatVersionString = "File format version: 3" Then
                    FileFormatVersion = 3
                ElseIf FileFormatVersionString = "File format version: 4" Then
                    FileFormatVersion = 4
                Else
                    If MsgBox("The file """ & File & """ appears to have been created by a later version of this program. Attempt to open anyway?", vbYesNo) = MsgBoxResult.No Then
                        Exit Sub
                    Else
                        ' Integer.MaxValue makes every later version test choose the newest
                        ' layout, which is the best guess for a newer file.
                        FileFormatVersion = Integer.MaxValue
                    End If
                End If
                ' The file becomes the current, saved document before its contents are read, and
                ' the catch block resets this if reading fails.
                SetOGPSFile(File, True)

                ' Old state is cleared without processing changes, because EntireFileChanged runs
                ' once after everything has been read.
                NewOGPSFile(False)

                MapImageFile = r.ReadLine
                ' Versions 1 to 3 store this extra line, and it is read and discarded.
                If FileFormatVersion <= 3 Then
                    ' named "pixels per kilometer" in earlier file formats
                    r.ReadLine()
                End If

                ' get each calibration point
                CalibrationPoints = TypeConversion.ParseInteger(r.ReadLine())
                ' A count of 0 gives ReDim Calibration(-1), an empty array, so the loop below does
                ' not run.
                ReDim Calibration(CalibrationPoints - 1)
                For CalibrationIndex = 0 To CalibrationPoints - 1
                    Calibration(CalibrationIndex).PointName = r.ReadLine
                    Calibration(CalibrationIndex).X = TypeConversion.ParseDouble(r.ReadLine)
                    Calibration(CalibrationIndex).Y = TypeConversion.ParseDouble(r.ReadLine)
                    Calibration(CalibrationIndex).Latitude = TypeConversion.ParseDouble(r.ReadLine)
                    Calibration(CalibrationIndex).Longitude = TypeConversion.ParseDouble(r.ReadLine)
                    Calibration(CalibrationIndex).InUse = TypeConversion.ParseBoolean(r.ReadLine)
                Next

                ' get circles
                CircleName = ""
                ' The circle count line is read once, when the loop starts. Each circle then uses
                ' two or three further lines.
                For CircleCount = 0 To TypeConversion.ParseInteger(r.ReadLine) - 1
                    If FileFormatVersion >= 3 Then
                        CircleName = r.ReadLine
                    End If
                    CircleX = TypeConversion.ParseDouble(r.ReadLine)
                    CircleY = TypeConversion.ParseDouble(r.ReadLine)
                    AddCircle(CircleName, CircleX, CircleY)
                Next

                ' get tracks
                If FileFormatVersion >= 3 Then
                    Tracks = TypeConversion.ParseInteger(r.ReadLine)
                Else
                    ' Versions 1 and 2 store only whether a single track exists, so the count is 0
                    ' or 1.
                    If TypeConversion.ParseBoolean(r.ReadLine) Then
                        Tracks = 1
                    Else
                        Tracks = 0
                    End If
                End If
                ReDim Track(Tracks - 1)
                For TrackIndex As Integer = 0 To Tracks - 1
                    Track(TrackIndex) = New Track
                    With Track(TrackIndex)
                        ' Names come from the position in the file, so index 0 becomes "Track 1".
                        .Name = "Track " & TypeConversion.EncodeInteger(TrackIndex + 1)
                        .Checked = True
                        .Color = NewTrackColor(TrackIndex)
                        ' OpenTrack reads from the same reader, so each track must consume exactly
                        ' its own lines before the next one starts.
                        .OpenTrack(r, FileFormatVersion)
                    End With
                Next

                EntireFileChanged()
            End If
        Catch
            ' Any read or parse error leaves the document untitled. The refresh has its own Try so
            ' that a second error from partly loaded data cannot escape.
            SetOGPSFile("", True)
            Try
                EntireFileChanged()
            Catch
            End Try
            MsgBox("Error opening OGPS file: " & File)
        Finally
            Try
                ' r is still Nothing if the file could not be opened, so Close is wrapped in its
                ' own Try.
                r.Close()
            Catch
            End Try
        End Try

        ' Reached after a successful load or after the error handler, while the earlier Exit Sub
        ' calls skip the map image search.
        If MapImageFile = "" Then
            MsgBox("There was no map image file associated with this OGPS file. You must find and open the map image file yourself.")
            Exit Sub
        End If

        ' if it looks like the map image file path has been saved to file as an absolute path, look for the file in the absolute path given
        If MapImageFile.Contains(IO.Path.DirectorySeparatorChar) Then
            If My.Computer.FileSystem.FileExists(MapImageFile) Then
                PossibleMapImageFile = MapImageFile
            Else
                ' otherwise, see if the file is located in the same directory as the OGPS file in question
                PossibleMapImageFile = (Mid(File, 1, InStrRev(File, IO.Path.DirectorySeparatorChar)) & Mid(MapImageFile, InStrRev(MapImageFile, IO.Path.DirectorySeparatorChar) + 1))
            End If
        Else
            ' otherwise, the map image path has been saved as a relative path and doesn't contain a directory separator, so we just look in the same directory as the OGPS file
            PossibleMapImageFile = (Mid(File, 1, InStrRev(File, IO.Path.DirectorySeparatorChar)) & MapImageFile)
        End If

        ' open the map image if we found it, or ask the user to manually look for it
        If My.Computer.FileSystem.FileExists(PossibleMapImageFile) Then
            MapImageFile = PossibleMapImageFile
            ' LoadMapImage shows its own error message and returns False on failure, so
            ' MapImageChanged runs only after a successful load.
            If LoadMapImage(MapImageFile) Then
                MapImageChanged()
            End If
        Else
            MsgBox("The map image file """ & MapImageFile & """ could not be found. You must find and open the map image file yourself.")
        End If
    End Sub

    ''' <summary>
    ''' Always writes version 4, which leaves out the old extra line after the map path and always
    ''' writes circle names and a numeric track count, the layout OpenOGPSFile reads for version 4.
    ''' </summary>
    Private Sub SaveOGPSFile(ByRef File As String)
        Dim TrackIndex As Integer
        Dim CalibrationIndex As Integer
        Dim Writer As System.IO.StreamWriter = Nothing
        Dim CircleIndex As Integer

        Try
            Writer = My.Computer.FileSystem.OpenTextFileWriter(File, False)

            ' write file format version
            Writer.WriteLine("OGPS File")
            Writer.WriteLine("File format version: 4")

            ' write map file
            If Mid(File, 1, InStrRev(File, IO.Path.DirectorySeparatorChar)) = Mid(MapImageFile, 1, InStrRev(MapImageFile, IO.Path.DirectorySeparatorChar)) Then
                Writer.WriteLine(Mid(MapImageFile, InStrRev(MapImageFile, IO.Path.DirectorySeparatorChar) + 1))
            Else
                Writer.WriteLine(MapImageFile)
            End If

            ' write calibration data
            Writer.WriteLine(TypeConversion.EncodeInteger(CalibrationPoints))
            For CalibrationIndex = 0 To CalibrationPoints - 1
                Writer.WriteLine(Calibration(CalibrationIndex).PointName)
                Writer.WriteLine(TypeConversion.EncodeDouble(Calibration(CalibrationIndex).X))
                Writer.WriteLine(TypeConversion.EncodeDouble(Calibration(CalibrationIndex).Y))
                Writer.WriteLine(TypeConversion.EncodeDouble(Calibration(CalibrationIndex).Latitude))
                Writer.WriteLine(TypeConversion.EncodeDouble(Calibration(CalibrationIndex).Longitude))
                Writer.WriteLine(TypeConversion.EncodeBoolean(Calibration(CalibrationIndex).InUse))
            Next

            ' write circle data
            Writer.WriteLine(TypeConversion.EncodeInteger(Circles))
            For CircleIndex = 0 To Circles - 1
                Writer.WriteLine(Circle(CircleIndex).CircleName)
                Writer.WriteLine(TypeConversion.EncodeDouble(Circle(CircleIndex).X))
                Writer.WriteLine(TypeConversion.EncodeDouble(Circle(CircleIndex).Y))
            Next

            ' write track data
            Writer.WriteLine(TypeConversion.EncodeInteger(Tracks))
            For TrackIndex = 0 To Tracks - 1
                ' Each track writes its own lines, which Track.OpenTrack reads back in the same
                ' order.
                Track(TrackIndex).SaveTrack(Writer)
            Next

            ' Reached only after every line has been written, so a failed save leaves
            ' OGPSFileSaved unchanged and PromptSave can detect it.
            SetOGPSFile(File, True)
        Catch
            MsgBox("Error saving OGPS file: " & File)
        Finally
            Try
                ' Writer is Nothing if opening failed, hence the separate Try.
                Writer.Close()
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Works out the file type before opening it. A first line of "OGPS File" means the native
    ''' format, and otherwise the XML root element decides whether it is a TCX or GPX file.
    ''' </summary>
    Private Sub OpenUnknownFile(ByRef File As String)
        Dim Format As Integer
        Const OGPSFormat As Integer = 1
        Const XMLFormat As Integer = 2
        Const UnrecognizedFormat As Integer = 3
        Dim r As System.IO.StreamReader = Nothing
        Dim xr As Xml.XmlReader = Nothing
        Dim s As String

        ' determine file type
        Try
            r = My.Computer.FileSystem.OpenTextFileReader(File)
            If r.ReadLine = "OGPS File" Then
                Format = OGPSFormat
            Else
                ' The text reader is closed before the XmlReader opens the same file.
                r.Close()
                xr = Xml.XmlReader.Create(File)
                xr.MoveToContent()
                s = xr.Name
                ' "TrainingCenterDatabase" is the TCX root element and "gpx" is the GPX root. Both
                ' are handed to the track selection window instead of being parsed here.
                If s = "TrainingCenterDatabase" OrElse s = "gpx" Then
                    Format = XMLFormat
                Else
                    Format = UnrecognizedFormat
                End If
            End If
        Catch
            MsgBox("Error opening file: " & File)
            Exit Sub
        Finally
            Try
                ' Either reader may be Nothing depending on how far detection got, so each close
                ' has its own Try.
                r.Close()
            Catch
            End Try
            Try
                xr.Close()
            Catch
            End Try
        End Try

        Select Case Format
            Case OGPSFormat
                OpenOGPSFile(File)
            Case XMLFormat
                ' LoadFiles takes an array, so the single file is wrapped in a one-element array.
                frmSelectTracks.LoadFiles((New String() {File}))
            Case Else
                MsgBox("Unrecognized file format: " & File)
        End Select
    End Sub

    Private Sub SetOGPSFile(ByRef File As String, ByRef Saved As Boolean)
        ' PromptSave reads OGPSFileSaved to decide whether to ask about unsaved changes.
        OGPSFile = File
        OGPSFileSaved = Saved

        If OGPSFile = "" Then
            Me.Text = OGPSFile & "Untitled - OGPS"
        Else
            ' The title shows only the part after the last directory separator.
            Me.Text = Mid(File, InStrRev(OGPSFile, IO.Path.DirectorySeparatorChar) + 1) & " - OGPS"
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the caller may discard the current document: it is already saved, the user
    ''' declines to save, or a chosen save succeeds.
    ''' </summary>
    Private Function PromptSave() As Boolean
        If OGPSFileSaved Then
            PromptSave = True
        Else
            Select Case MsgBox("Save changes to OGPS file?", MsgBoxStyle.YesNoCancel)
                Case MsgBoxResult.Yes
                    SaveToolStripMenuItem_Click(Nothing, Nothing)
                    ' The save handler may be cancelled or fail, so the result is the saved flag
                    ' afterwards rather than a plain True.
                    PromptSave = OGPSFileSaved
                Case MsgBoxResult.No
                    PromptSave = True
                Case MsgBoxResult.Cancel
                    PromptSave = False
            End Select
        End If
    End Function

    ''' <summary>
    ''' Writes per-user registry keys under Software\Classes. One defines an OGPS.File open command
    ''' that runs this executable with the file path, and the other points the extension at that
    ''' ProgID.
    ''' </summary>
    Private Sub PromptAssociate(ByRef FileExtension As String)
        If MsgBox("Are you sure you want to associate *." & FileExtension & " files with this copy of OGPS?", vbYesNo) = MsgBoxResult.Yes Then
            Try
                ' Both the executable path and %1 are quoted so paths containing spaces reach the
                ' program as one argument.
                My.Computer.Registry.CurrentUser.CreateSubKey("Software\Classes\OGPS.File\shell\open\command").SetValue("", """" & Application.ExecutablePath & """ ""%1""")
                My.Computer.Registry.CurrentUser.CreateSubKey("Software\Classes\." & FileExtension).SetValue("", "OGPS.File")
            Catch
                MsgBox("Error associating file type")
            End Try
        End If
    End Sub

    Private Sub ClearMapImage()
        MapImageFile = ""
        MapImageLoaded = False

        ' initialize map image
        CreateBlankMapImage()
    End Sub

    Private Sub CreateBlankMapImage()
        ' The blank image takes the size of the main picture box and is filled white below.
        ReplaceDisposable(bmpMapImage, New Bitmap(picMain.Width, picMain.Height))
        With Graphics.FromImage(bmpMapImage)
            .Clear(Color.FromArgb(255, 255, 255, 255))
            .Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Copies the loaded file into a new in-memory bitmap, so the result no longer depends on the
    ''' file-backed image, which is disposed straight away.
    ''' </summary>
    Private Function LoadMapImage(ByRef File As String) As Boolean
        Dim bmpNewMapImage As Bitmap = Nothing
        Dim bmpTemp As Bitmap = Nothing
        Dim gTemp As Graphics = Nothing

        Try
            ' Bitmap.FromFile keeps the source file open until the image is disposed, which is why
            ' it is only used as a temporary source.
            bmpTemp = Bitmap.FromFile(File)
            bmpNewMapImage = New Bitmap(bmpTemp.Width, bmpTemp.Height)
            gTemp = Graphics.FromImage(bmpNewMapImage)
            gTemp.DrawImage(bmpTemp, 0, 0, bmpTemp.Width, bmpTemp.Height)
            gTemp.Dispose()
            bmpTemp.Dispose()
        Catch
            ' Any of these three objects may still be Nothing depending on where the failure
            ' happened, so each is disposed in its own Try.
            Try
                gTemp.Dispose()
            Catch
            End Try
            Try
                bmpNewMapImage.Dispose()
            Catch
            End Try
            Try
                bmpTemp.Dispose()
            Catch
            End Try
            MsgBox("Error loading map image file: " & File)
            Return False
        End Try

        ' The file name and loaded flag change only after a successful load, so a failed load
        ' keeps the previous map.
        MapImageFile = File
        MapImageLoaded = True

        ' set new map image
        ReplaceDisposable(bmpMapImage, bmpNewMapImage)
        Return True
    End Function

    ''' <summary>
    ''' Builds bmpShadedMapImage by painting the MapShading colour over a copy of the map, and
    ''' derives BackgroundColor from the same fill over white.
    ''' </summary>
    Private Sub ShadeMapImage()
        Dim bshSolidBrush As Brush
        Dim bmpTemp As Bitmap

        ' create shading brush
        bshSolidBrush = New SolidBrush(Display.MapShading.Color)

        ' draw shaded map image
        ReplaceDisposable(bmpShadedMapImage, New Bitmap(bmpMapImage.Width, bmpMapImage.Height))
        With Graphics.FromImage(bmpShadedMapImage)
            .DrawImage(bmpMapImage, 0, 0, bmpMapImage.Width, bmpMapImage.Height)
            ' SourceOver blends the shading by its alpha, so a partly transparent colour tints the
            ' map instead of covering it.
            .CompositingMode = Drawing2D.CompositingMode.SourceOver
            .FillRectangle(bshSolidBrush, 0, 0, bmpShadedMapImage.Width, bmpShadedMapImage.Height)
            .Dispose()
        End With

        ' get background color based on shading brush
        bmpTemp = New Bitmap(1, 1)
        bmpTemp.SetPixel(0, 0, Color.FromArgb(255, 255, 255, 255))
        With Graphics.FromImage(bmpTemp)
            .CompositingMode = Drawing2D.CompositingMode.SourceOver
            .FillRectangle(bshSolidBrush, 0, 0, 1, 1)
            .Dispose()
        End With
        BackgroundColor = bmpTemp.GetPixel(0, 0)
        bmpTemp.Dispose()
        bshSolidBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Redraws the view at ImageDestination's size into a new bitmap and saves it in the format
    ''' chosen in the dialog, remembering that format for next time.
    ''' </summary>
    Private Sub ExportImage(ByRef ImageDestination As ImageDestinationStructure)
        Dim gExportImage As Graphics = Nothing
        Dim bmpExportImage As Bitmap = Nothing
        Dim eif As System.Drawing.Imaging.ImageFormat

        dlgExportImage.FileName = ""
        ' Preselects the last used format. FilterIndex is 1-based and must match the order of the
        ' dialog's filter list.
        Select Case ExportImageFormat
            Case "BMP"
                dlgExportImage.FilterIndex = 1
            Case "GIF"
                dlgExportImage.FilterIndex = 2
            Case "JPEG"
                dlgExportImage.FilterIndex = 3
            Case "PNG"
                dlgExportImage.FilterIndex = 4
            Case "TIFF"
                dlgExportImage.FilterIndex = 5
        End Select

        If dlgExportImage.ShowDialog = DialogResult.OK Then
            eif = Nothing

            Select Case dlgExportImage.FilterIndex
                Case 1
                    ExportImageFormat = "BMP"
                    eif = Imaging.ImageFormat.Bmp
                Case 2
                    ExportImageFormat = "GIF"
                    eif = Imaging.ImageFormat.Gif
                Case 3
                    ExportImageFormat = "JPEG"
                    eif = Imaging.ImageFormat.Jpeg
                Case 4
                    ExportImageFormat = "PNG"
                    eif = Imaging.ImageFormat.Png
                Case 5
                    ExportImageFormat = "TIFF"
                    eif = Imaging.ImageFormat.Tiff
            End Select

            Try
                bmpExportImage = New Bitmap(ImageDestination.Width, ImageDestination.Height)
                gExportImage = Graphics.FromImage(bmpExportImage)
                ' Pointing the destination at the export bitmap's Graphics makes DrawImage render
                ' into the file image instead of the screen.
                ImageDestination.Graphics = gExportImage
                DrawImage(ImageDestination, False)
                ' The Graphics is disposed before Save so the drawing is complete in the bitmap.
                gExportImage.Dispose()

                bmpExportImage.Save(dlgExportImage.FileName, eif)
                bmpExportImage.Dispose()
            Catch ex As Exception
                Try
                    gExportImage.Dispose()
                Catch
                End Try
                Try
                    bmpExportImage.Dispose()
                Catch
                End Try
                MsgBox("Error exporting image: " & dlgExportImage.FileName)
            End Try
        End If
    End Sub

    Private Sub ClearTracks()
        ' ReDim Track(-1) leaves an empty array, which keeps Tracks and the array length
        ' consistent at zero.
        ReDim Track(-1)
        Tracks = 0
        ' Forces a collection so the memory held by the dropped tracks is reclaimed at once.
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Appends one track and marks the set as pending. Callers add all their tracks and then call
    ''' UpdateTracks once.
    ''' </summary>
    Public Sub AddTrack(ByRef NewTrack As Track, ByRef TrackName As String)
        ' When ReplacingTracks is set, only the first track of a batch clears the old ones, and
        ' later calls in the batch append.
        If ReplacingTracks Then
            ClearTracks()
            ReplacingTracks = False
        End If

        ' For example, with Tracks = 2 the array is resized to three elements, the new track goes
        ' to index 2, and Tracks becomes 3.
        ReDim Preserve Track(Tracks)
        Track(Tracks) = NewTrack
        With Track(Tracks)
            .Name = TrackName
            .Checked = True
            .Color = NewTrackColor(Tracks)
        End With
        Tracks += 1

        ' Only the first track added to an empty set becomes active, and later additions leave
        ' ActiveTrack unchanged.
        If Tracks = 1 Then
            ActiveTrack = 0
        End If

        ' Keeps both DrawPicture handlers from drawing until UpdateTracks clears it.
        NewTracks = True
    End Sub

    Public Sub UpdateTracks()
        TrackSetChanged()

        ' Cleared only after TrackSetChanged has run, so any DrawPicture handler called during it
        ' still exits early.
        NewTracks = False
    End Sub

    ''' <summary>
    ''' Makes track T active and syncs the graph combobox and the track tree to it. T = -1 means no
    ''' track is selected.
    ''' </summary>
    Private Sub ActivateTrack(ByRef T As Integer, ByVal ProcessChanges As Boolean)
        ' This flag stays True while the two lists are changed here, so other code can tell these
        ' selection changes come from this method.
        UpdatingTrackLists = True

        ' update ActiveTrack
        If ActiveTrack = T Then
            ' Reselecting the active track still syncs the lists but skips ActiveTrackChanged.
            ProcessChanges = False
        Else
            ActiveTrack = T
        End If

        ' update combobox
        If cboGraphTrack.SelectedIndex <> T Then
            ' A value of -1 clears the combobox selection.
            cboGraphTrack.SelectedIndex = T
        End If

        ' update treeview
        If IsNothing(lstTracks.SelectedNode) Then ' streamlined way of doing the same as below
            If T <> -1 Then
                lstTracks.SelectedNode = lstTracks.Nodes.Item(T)
            End If
        ElseIf T = -1 Then
            lstTracks.SelectedNode = Nothing
        ElseIf lstTracks.SelectedNode.Index <> T Then
            lstTracks.SelectedNode = lstTracks.Nodes(T)
        End If

        ' Reset before ActiveTrackChanged runs, so selection changes made there are treated as
        ' ordinary ones.
        UpdatingTrackLists = False

        ' process changes if appropriate
        If ProcessChanges Then
            ActiveTrackChanged()
        End If
    End Sub

End Class
