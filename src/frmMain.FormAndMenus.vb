' Handles the main form's keyboard shortcuts, its startup, mouse-wheel zoom, and the File and
' Tracks menu commands. A key first goes to the track-list shortcuts, then to the general map and
' graph navigation keys, and last to shortcuts that depend on the selected tab (calibration points
' or track point selection). The handlers edit shared form state such as the Track array, the
' Tracks count, PointDown/PointUp, CalibrationSelected and OGPSFileSaved, and then call the
' matching ...Changed method so the views refresh. Form_Load builds the map and graph views and
' restores settings before it starts a new file and opens one.
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Math

Partial Public Class frmMain
	Inherits System.Windows.Forms.Form
#Region "Form code"

#Region "General"

	''' <summary>
	''' Dispatches one released key. The stages run in order, and each stage either handles the key
	''' and exits or lets it fall through to the next stage.
	''' </summary>
	Public Sub frmMain_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
		SuppressKeys(e)

		' Up and Down match empty cases and reach Exit Sub, so the focused list handles them
		' itself. Any key without a case here jumps to the general shortcuts.
		If lstTracks.Focused And ActiveTrack <> -1 Then
			Select Case e.KeyData
				Case Keys.Up
					'Use the down/up code
				Case Keys.Down
					'Use the down/up code
				Case Keys.U
					TrackMoveUpToolStripMenuItem_Click(Nothing, Nothing)
				Case Keys.D
					TrackMoveDownToolStripMenuItem_Click(Nothing, Nothing)
				Case Keys.Delete
					TrackDeleteToolStripMenuItem_Click(Nothing, Nothing)
				Case Else
					GoTo NoItemSelectedShortcuts
			End Select
			Exit Sub
		End If

NoItemSelectedShortcuts:
		Select Case e.KeyData
			' Plain plus, numpad add and Ctrl+Up zoom the map. Ctrl with plus or add zooms the
			' graph instead, further down.
			Case Keys.Control Or Keys.Up, Keys.Oemplus, Keys.Add
				MapView.AdjustZoom(1)
				Exit Sub
			Case Keys.Control Or Keys.Down, Keys.OemMinus, Keys.Subtract
				MapView.AdjustZoom(-1)
				Exit Sub
			Case Keys.Up
				' Panning moves by a quarter of the visible box. For example, a box 800 pixels
				' high moves PicY by 200.
				MapView.PicY -= picMain.Height / 4
				MapViewChanged()
				Exit Sub
			Case Keys.Down
				MapView.PicY += picMain.Height / 4
				MapViewChanged()
				Exit Sub
			Case Keys.Left
				MapView.PicX -= picMain.Width / 4
				MapViewChanged()
				Exit Sub
			Case Keys.Right
				MapView.PicX += picMain.Width / 4
				MapViewChanged()
				Exit Sub
			' The graph shortcuts act only while the graph panel is shown, but they consume the
			' key either way.
			Case Keys.Control Or Keys.Oemplus, Keys.Control Or Keys.Add
				If Not SplitContainer2.Panel2Collapsed Then
					GraphView.AdjustZoom(1)
				End If
				Exit Sub
			Case Keys.Control Or Keys.OemMinus, Keys.Control Or Keys.Subtract
				If Not SplitContainer2.Panel2Collapsed Then
					GraphView.AdjustZoom(-1)
				End If
				Exit Sub
			Case Keys.Control Or Keys.Left
				If Not SplitContainer2.Panel2Collapsed Then
					GraphView.PicX -= picGraph.Width / 4
					GraphViewChanged()
				End If
				Exit Sub
			Case Keys.Control Or Keys.Right
				If Not SplitContainer2.Panel2Collapsed Then
					GraphView.PicX += picGraph.Width / 4
					GraphViewChanged()
				End If
				Exit Sub
			' Escape exits here only while measuring. Otherwise it falls through to the
			' tab-specific Escape handling below.
			Case Keys.Escape
				If Measuring Then
					StopMeasuring(True)
					Exit Sub
				End If
			' F5 creates a blank map image only when no map image is loaded.
			Case Keys.F5
				If Not MapImageLoaded Then
					CreateBlankMapImage()
					MapImageChanged()
				End If
				Exit Sub
		End Select

		If TabControl1.SelectedTab.Equals(tabCalibration) Then
			Select Case e.KeyData
				Case Keys.Escape
					' If the right mouse button is held while Escape is released, the typed
					' coordinates are put back to OriginalX/OriginalY before the selection is
					' dropped.
					If Control.MouseButtons And Windows.Forms.MouseButtons.Right Then
						txtX.Text = OriginalX
						txtY.Text = OriginalY
					End If
					SelectCalibration(-1, True)
				Case Keys.X
					' Letter shortcuts are ignored while a text box has focus, so typing the
					' letter does not toggle anything.
					If txtPointName.Focused Or txtX.Focused Or txtY.Focused Or txtLatitude.Focused Or txtLongitude.Focused Then Exit Sub
					chkUseThisPoint.Checked = Not chkUseThisPoint.Checked
				Case Keys.L
					If txtPointName.Focused Or txtX.Focused Or txtY.Focused Or txtLatitude.Focused Or txtLongitude.Focused Then Exit Sub
					' L toggles the lap flag of a track point whose latitude and longitude exactly
					' equal the values in the text boxes.
					If Not TrackCoordinatesValid() Then Exit Sub
					Dim dblLat As Double = txtLatitude.Text
					Dim dblLon As Double = txtLongitude.Text

					Dim intTrack As Integer
					Dim intTrackPoint As Integer
					Dim intFoundTrack As Integer = -1
					Dim intFoundTrackPoint As Integer = -1
					Dim blFound As Boolean = False
					' Searches the clickable tracks. After the first non-lap match, only lap
					' points are still considered, and a matching lap point ends the search at
					' once. The result is therefore a matching lap point if one exists, and
					' otherwise the first match.
					For Each intTrack In ClickableTracks
						With Track(intTrack)
							For intTrackPoint = 0 To .TrackPoints - 1
								With Track(intTrack).TrackPointArray(intTrackPoint)
									If (Not blFound) Or (.IsLapPoint) Then
										If (Track(intTrack).TrackPointArray(intTrackPoint).Latitude = dblLat) And (Track(intTrack).TrackPointArray(intTrackPoint).Longitude = dblLon) Then
											intFoundTrack = intTrack
											intFoundTrackPoint = intTrackPoint
											If .IsLapPoint Then
												'If the point is already a lap point, means that there are at least two points at the same coordinates and 
												'we don't know which one is the one which was clicked (if different than .IsLapPoint state), so if we would 
												'consider exiting the loop only if the point is not a lap point then at the end we would check the last point 
												'which, if not a lap point, would cause the lap point to be set.
												'With the following we are guarantying that, with the first point with this lat and lon is a lap point, the 
												'loop will be exited and so the second identical point will not cause the lap point to be unset.
												'This solves a bug of not being able to uncheck a lap point in the situation where there are two identical points.
												Exit For
											Else
												blFound = True
											End If
										End If
									End If
								End With
							Next
							' A For counter ends one past the last index when its loop completes,
							' so a smaller value means the inner loop left early on a lap point.
							' That also ends the search over tracks.
							If intTrackPoint <> Track(intTrack).TrackPoints Then Exit For
						End With
					Next

					If intFoundTrack <> -1 Then
						' For a track of 10 points, indices 0 and 9 are never toggled.
						If (intFoundTrackPoint = 0) Or (intFoundTrackPoint = (Track(intFoundTrack).TrackPoints - 1)) Then
							'Don't set the first or last point as lap point
						Else
							OGPSFileSaved = False
							With Track(intFoundTrack).TrackPointArray(intFoundTrackPoint)
								.IsLapPoint = Not .IsLapPoint
							End With
							LapPointsChanged()
						End If
					End If
				Case Keys.Enter
					' Enter is skipped when a button has focus, because Enter already acts on that
					' button.
					If btnOK.Focused Or btnDelete.Focused Then Exit Sub
					If btnOK.Enabled Then btnOK_Click(sender, e)
				Case Keys.Delete
					If txtPointName.Focused Or txtX.Focused Or txtY.Focused Or txtLatitude.Focused Or txtLongitude.Focused Then Exit Sub
					If btnDelete.Enabled Then btnDelete_Click(sender, e)
				Case Keys.PageUp
					If CalibrationSelected = -1 Then
						If CalibrationPoints <> 0 Then
							SelectCalibration(CalibrationPoints - 1, True)
						End If
					Else
						' Cycles backward with wraparound. Adding the count keeps the dividend
						' non-negative. With 4 points and point 0 selected, (4+0-1) Mod 4 = 3.
						SelectCalibration((CalibrationPoints + CalibrationSelected - 1) Mod CalibrationPoints, True)
					End If
				Case Keys.PageDown
					If CalibrationSelected = -1 Then
						If CalibrationPoints <> 0 Then
							SelectCalibration(0, True)
						End If
					Else
						' Cycles forward. With 4 points and point 3 selected, (3+1) Mod 4 = 0.
						SelectCalibration((CalibrationSelected + 1) Mod CalibrationPoints, True)
					End If
			End Select
		ElseIf TabControl1.SelectedTab.Equals(tabTrack) Then
			If Tracks = 0 Then Exit Sub
			Select Case e.KeyData
				Case Keys.PageUp
					If ActiveTrack = -1 Then
						SelectTrack(Tracks - 1, True)
					ElseIf Abs(PointUp - PointDown) + 1 = Track(ActiveTrack).TrackPoints Then
						SelectTrack((Tracks + ActiveTrack - 1) Mod Tracks, True)
					Else
						SelectTrack(ActiveTrack, True)
					End If
				Case Keys.PageDown
					If ActiveTrack = -1 Then
						SelectTrack(0, True)
					ElseIf Abs(PointUp - PointDown) + 1 = Track(ActiveTrack).TrackPoints Then
						SelectTrack((ActiveTrack + 1) Mod Tracks, True)
					Else
						SelectTrack(ActiveTrack, True)
					End If
				Case Keys.Control Or Keys.PageUp, Keys.Control Or Keys.PageDown
					' With no point selection, the lap jumps start from point 0 so that the code
					' below has a position to work from.
					If ActiveTrack <> -1 And PointDown = -1 Then
						PointDown = 0
						PointUp = 0
					End If
			End Select

			' PointDown can lie on either side of PointUp, so intLow and intHi give the ordered
			' ends of the selection.
			If PointDown <> -1 Then
				Dim intLow As Integer = Min(PointDown, PointUp)
				Dim intHi As Integer = Max(PointDown, PointUp)
				With Track(ActiveTrack)
					Select Case e.KeyData
						Case Keys.Control Or Keys.PageUp
							' Selects the previous lap. The scan goes back from just before the
							' low end to a lap point, then forward from the point after it to the
							' next lap point. With lap points 10 and 20 and a selection of 20..29,
							' the selection becomes 10..20. A low end of 0 wraps the search to the
							' end of the track.
							If intLow = 0 Then intLow = .TrackPoints - 1
							PointDown = intLow - 1
							Do While PointDown >= 0
								If .TrackPointArray(PointDown).IsLapPoint Then
									Exit Do
								End If
								PointDown -= 1
							Loop
							PointUp = PointDown + 1
							Do While PointUp <= (.TrackPoints - 1)
								If .TrackPointArray(PointUp).IsLapPoint Then
									Exit Do
								End If
								PointUp += 1
							Loop
							PointSelectionChanged()
						Case Keys.Control Or Keys.PageDown
							' Selects the next lap, mirroring Ctrl+PageUp. With lap points 10 and
							' 20 and a selection of 0..10, the selection becomes 10..20. A high
							' end at the last point wraps the search to the start.
							If intHi = (.TrackPoints - 1) Then intHi = 0
							PointUp = intHi + 1
							Do While PointUp <= (.TrackPoints - 1)
								If .TrackPointArray(PointUp).IsLapPoint Then
									Exit Do
								End If
								PointUp += 1
							Loop
							PointDown = PointUp - 1
							Do While PointDown >= 0
								If .TrackPointArray(PointDown).IsLapPoint Then
									Exit Do
								End If
								PointDown -= 1
							Loop
							PointSelectionChanged()
						Case Keys.Home
							' Home keeps the high end and moves PointDown to the first point. End
							' keeps the low end and moves PointDown to the last point.
							PointUp = intHi
							PointDown = 0
							PointSelectionChanged()
						Case Keys.End
							PointUp = intLow
							PointDown = .TrackPoints - 1
							PointSelectionChanged()
						Case Keys.Control Or Keys.Home
							' Extends the low end back to the previous lap point and keeps the
							' high end. It does nothing when the selection already starts at 0.
							If intLow = 0 Then Exit Sub
							PointDown = intLow - 1
							Do While PointDown >= 0
								If .TrackPointArray(PointDown).IsLapPoint Then
									Exit Do
								End If
								PointDown -= 1
							Loop
							PointUp = intHi
							PointSelectionChanged()
						Case Keys.Control Or Keys.End
							' Extends the high end forward to the next lap point and keeps the low
							' end. It does nothing when the selection already ends at the last
							' point.
							If intHi = (.TrackPoints - 1) Then Exit Sub
							PointDown = intHi + 1
							Do While PointDown <= (.TrackPoints - 1)
								If .TrackPointArray(PointDown).IsLapPoint Then
									Exit Do
								End If
								PointDown += 1
							Loop
							PointUp = intLow
							PointSelectionChanged()
						Case Keys.Escape
							CancelSelection(True)
						Case Keys.L
							' A lap flag can only be toggled when exactly one point is selected,
							' and never on the first or last point.
							If PointDown = PointUp Then
								If (PointDown = 0) Or (PointDown = (.TrackPoints - 1)) Then
									'Don't set the first or last point as lap point
								Else
									OGPSFileSaved = False
									.TrackPointArray(PointDown).IsLapPoint = Not .TrackPointArray(PointDown).IsLapPoint
									LapPointsChanged()
								End If
							End If
						Case Keys.Delete
							Dim blDeleted As Boolean
							OGPSFileSaved = False
							' A single point is deleted and the selection is cleared.
							If intLow = intHi Then
								blDeleted = .DeleteTrackPoints(intLow, intHi)
								PointDown = -1
								PointUp = -1
							ElseIf intHi - intLow = 1 Then
								If intLow = 0 And intHi <> .TrackPoints - 1 Then
									blDeleted = .DeleteTrackPoints(intLow, intHi - 1)
									PointDown = 0
									PointUp = 0
								ElseIf intLow <> 0 And intHi = .TrackPoints - 1 Then
									blDeleted = .DeleteTrackPoints(intLow + 1, intHi)
									' Here TrackPoints is already the count after the deletion, so
									' the selection lands on the new last point.
									PointDown = .TrackPoints - 1
									PointUp = .TrackPoints - 1
								Else
									blDeleted = .DeleteTrackPoints(intLow, intHi)
									PointDown = -1
									PointUp = -1
								End If
							Else
								' A wider range removes only the points between its ends, and the
								' two ends become neighbours. For example, a selection of 5..9
								' deletes 6..8 and leaves 5..6 selected. A range that covers the
								' whole track deletes every point.
								If intLow = 0 And intHi = .TrackPoints - 1 Then
									blDeleted = .DeleteTrackPoints(intLow, intHi)
									PointDown = -1
									PointUp = -1
								Else
									blDeleted = .DeleteTrackPoints(intLow + 1, intHi - 1)
									PointDown = intLow
									PointUp = intLow + 1
								End If
							End If
							' When DeleteTrackPoints returns True, the active track is taken out
							' of the array. Later entries shift down one slot, the count drops and
							' the array is trimmed. With 3 tracks and track 0 active, entries 1
							' and 2 move to 0 and 1.
							If blDeleted Then
								Array.ConstrainedCopy(Track, ActiveTrack + 1, Track, ActiveTrack, Tracks - ActiveTrack - 1)
								Tracks -= 1
								ReDim Preserve Track(Tracks - 1)
								TrackSetChanged()
							Else
								TrackPointsDeleted()
							End If
					End Select
				End With
			End If
		End If
	End Sub

	Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		tabCalibration.Show()
		tabCircles.Show()
		tabPlayback.Show()
		tabTrack.Show()
		' Selecting a tab hides only the page selected before, so the other shown pages go now.
		For Each Page As TabPage In TabControl1.TabPages
			If Not Page.Equals(TabControl1.SelectedTab) Then Page.Hide()
		Next
		SplitContainer2.Panel2Collapsed = True

		' The map and the graph use the same view class. The graph view also gets spacing values.
		MapView = New MapView(picMain, HScrollBar1, VScrollBar1, ZoomFactorToolStripComboBox)
		GraphView = New MapView(picGraph, HScrollBar2, VScrollBar2, cboGraphZoomHorizontal, GraphHSpace, GraphVSpace)

		' The last opened file name is read from settings but applied only after NewOGPSFile has
		' reset the document.
		Display = New DisplaySettings(My.Settings.DisplaySettings)
		Dim strLoadFile As String = My.Settings.OGPSFile
		ExportImageFormat = My.Settings.ExportImageFormat
		ShowTrackListToolStripMenuItem.Checked = My.Settings.ShowTrackList
		UncheckedTracksVisibleToolStripMenuItem.Checked = My.Settings.UncheckedTracksVisible
		UncheckedTracksClickableToolStripMenuItem.Checked = My.Settings.UncheckedTracksClickable
		ConsiderHighlightedTrackToBeCheckedToolStripMenuItem.Checked = My.Settings.ConsiderHighlightedTrackToBeChecked
		cboPlaybackSpeed.SelectedItem = My.Settings.PlaybackSpeed
		chkMassStart.Checked = My.Settings.MassStart
		SetTrackMeasurementString(My.Settings.TrackMeasurement)
		cboGraphMeasurement.SelectedItem = My.Settings.GraphMeasurement
		chkSampleSpeedAtPoints.Checked = My.Settings.SampleSpeedAtPoints
		chkShowGraph.Checked = My.Settings.ShowGraph
		cboGraphType.SelectedItem = My.Settings.GraphType
		NewOGPSFile(True)

		If My.Application.CommandLineArgs.Count Then
			' A command-line path takes the place of the saved file name. If that path does not
			' exist, a message is shown and no file is opened.
			strLoadFile = My.Application.CommandLineArgs(0)
			If Not My.Computer.FileSystem.FileExists(strLoadFile) Then
				MsgBox("Cannot find file: " + strLoadFile)
			End If
		End If
		If My.Computer.FileSystem.FileExists(strLoadFile) Then
			OpenUnknownFile(strLoadFile)
		End If
		' Runs after any opening, so the file that ends up current is the one recorded.
		SetOGPSFile(OGPSFile, True)
	End Sub

	Public Sub Form_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
		Dim m As MapView
		' The wheel zooms the map when the pointer is over it and the graph otherwise. Only the
		' sign of Delta is used, so each event is one zoom step.
		If MouseWithinMap(MousePosition) Then
			m = MapView
		Else
			m = GraphView
		End If

		If e.Delta < 0 Then
			m.AdjustZoom(-1)
		ElseIf e.Delta > 0 Then
			m.AdjustZoom(1)
		End If
	End Sub

#End Region

#Region "Menus and toolbars"

#Region "File"

	Private Sub NewMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewMenuItem.Click
		' Nothing changes if PromptSave returns False. Otherwise the file name is cleared before
		' the document is reset.
		If Not PromptSave() Then Exit Sub

		SetOGPSFile("", True)
		NewOGPSFile(True)
	End Sub

	Private Sub OpenToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
		If Not PromptSave() Then Exit Sub

		dlgOpen.FileName = OGPSFile
		If dlgOpen.ShowDialog = Windows.Forms.DialogResult.OK Then
			OpenOGPSFile(dlgOpen.FileName)
		End If
	End Sub

	Private Sub SaveToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
		' A document that has never been saved goes through Save As to get a file name.
		If OGPSFile = "" Then
			SaveAsToolStripMenuItem_Click(sender, e) 'New save file
		Else
			SaveOGPSFile(OGPSFile) 'Existing save file
		End If
	End Sub

	Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveAsToolStripMenuItem.Click
		dlgSaveAs.FileName = OGPSFile
		If dlgSaveAs.ShowDialog = Windows.Forms.DialogResult.OK Then
			SaveOGPSFile(dlgSaveAs.FileName)
		End If
	End Sub

	Private Sub OpenMapImageToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenMapImageToolStripMenuItem.Click
		dlgOpenMapImage.FileName = MapImageFile
		If dlgOpenMapImage.ShowDialog = Windows.Forms.DialogResult.OK Then
			' The document is marked unsaved only when LoadMapImage reports success.
			If LoadMapImage(dlgOpenMapImage.FileName) Then
				OGPSFileSaved = False
				MapImageChanged()
			End If
		End If
	End Sub

	Private Sub ClearMapImageToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearMapImageToolStripMenuItem.Click
		Dim blClearCalibration As Boolean
		' Without an image file, the only question is whether to clear the calibration, and No
		' cancels everything. With an image file, Yes clears both the image and the calibration,
		' No clears the image only, and Cancel stops.
		If MapImageFile = "" Then
			Select Case MsgBox("There is no map image file associated with this OGPS file. Do you want to clear the calibration points?", vbYesNo)
				Case MsgBoxResult.Yes
					blClearCalibration = True
				Case MsgBoxResult.No
					'Do nothing
					Exit Sub
			End Select
		Else
			Select Case MsgBox("This will disassociate the map image file """ & MapImageFile & """ from this OGPS file. Do you also want to clear the calibration points?", vbYesNoCancel)
				Case MsgBoxResult.Yes
					blClearCalibration = True
				Case MsgBoxResult.No
					blClearCalibration = False
				Case MsgBoxResult.Cancel
					Exit Sub
			End Select
		End If
		OGPSFileSaved = False
		ClearMapImage()
		If blClearCalibration Then
			ClearCalibration()
			MapImageAndCalibrationChanged()
		Else
			MapImageChanged()
		End If
	End Sub

	Private Sub LoadTracksFileToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LoadTracksToolStripMenuItem.Click
		' The name is cleared so that the dialog opens empty. All the chosen files go to the track
		' selection form.
		dlgLoadTracks.FileName = ""
		If dlgLoadTracks.ShowDialog = Windows.Forms.DialogResult.OK Then
			frmSelectTracks.LoadFiles(dlgLoadTracks.FileNames)
		End If
	End Sub

	Private Sub ReplaceTracksToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReplaceTracksToolStripMenuItem.Click
		' ReplacingTracks is True only around the dialog and the LoadFiles call, and it is reset
		' even when the dialog is cancelled.
		ReplacingTracks = True
		dlgLoadTracks.FileName = ""
		If dlgLoadTracks.ShowDialog = Windows.Forms.DialogResult.OK Then
			frmSelectTracks.LoadFiles(dlgLoadTracks.FileNames)
		End If
		ReplacingTracks = False
	End Sub

	Private Sub ClearTracksFileToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearTracksToolStripMenuItem.Click
		If Tracks = 0 Then Exit Sub
		Select Case MsgBox("Are you sure you want to delete all the tracks?", vbYesNo)
			Case MsgBoxResult.Yes
				OGPSFileSaved = False
				ClearTracks()
				TrackSetChanged()
		End Select
	End Sub

	Private Sub EntireMapArea100PercentToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EntireMapArea100PercentToolStripMenuItem.Click
		' Exports the whole map image at its own pixel size with zoom 1.
		Dim d As New ImageDestinationStructure
		d.PicX = 0
		d.PicY = 0
		d.Width = bmpMapImage.Width
		d.Height = bmpMapImage.Height
		d.ZoomFactor = 1

		ExportImage(d)
	End Sub

	Private Sub VisibleMapArea100PercentToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles VisibleMapArea100PercentToolStripMenuItem.Click
		Dim d As ImageDestinationStructure = MapView.ImageDestination
		' Converts the view from zoomed pixels to image pixels. At zoom 2, a PicX of 400 and a
		' width of 600 become 200 and 300 at zoom 1.
		d.PicX = d.PicX / d.ZoomFactor
		d.PicY = d.PicY / d.ZoomFactor
		d.Width = d.Width / d.ZoomFactor
		d.Height = d.Height / d.ZoomFactor
		d.ZoomFactor = 1
		ExportImage(d)
	End Sub

	Private Sub EntireMapAreaCurrentZoomToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EntireMapAreaCurrentZoomToolStripMenuItem.Click
		Dim d As New ImageDestinationStructure
		' Scales the whole image by the current zoom. At zoom 2, a 1000x800 image exports at
		' 2000x1600.
		d.ZoomFactor = MapView.ZoomFactor
		d.PicX = 0
		d.PicY = 0
		d.Width = bmpMapImage.Width * d.ZoomFactor
		d.Height = bmpMapImage.Height * d.ZoomFactor
		ExportImage(d)
	End Sub

	Private Sub VisibleMapAreaCurrentZoomToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles VisibleMapAreaCurrentZoomToolStripMenuItem.Click
		' Exports the visible area exactly as it is displayed.
		Dim d As ImageDestinationStructure = MapView.ImageDestination
		ExportImage(d)
	End Sub

	Private Sub ExitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
		Me.Close()
	End Sub

#End Region

#Region "Tracks"

	Private Sub ShowTrackListToolStripMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowTrackListToolStripMenuItem.CheckedChanged
		SplitContainer3.Panel2Collapsed = Not ShowTrackListToolStripMenuItem.Checked
	End Sub

	Private Sub UncheckedTracksVisibleToolStripMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UncheckedTracksVisibleToolStripMenuItem.CheckedChanged
		TrackCheckingChanged()
	End Sub

	Private Sub UncheckedTracksClickableToolStripMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UncheckedTracksClickableToolStripMenuItem.CheckedChanged
		TrackCheckingChanged()
	End Sub

	Private Sub ConsiderHighlightedTrackToBeCheckedToolStripMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConsiderHighlightedTrackToBeCheckedToolStripMenuItem.CheckedChanged
		' The field is updated before TrackCheckingChanged runs.
		ConsiderHighlightedTrackToBeChecked = ConsiderHighlightedTrackToBeCheckedToolStripMenuItem.Checked
		TrackCheckingChanged()
	End Sub

	Private Sub CheckAllTracksToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckAllTracksToolStripMenuItem.Click
		Dim intTrack As Integer
		If Tracks = 0 Then
			MsgBox("No tracks loaded")
			Exit Sub
		End If
		OGPSFileSaved = False
		' Node indexes are taken to match track indexes. UpdatingTrackLists is True only while
		' each node's check box is set, which marks that change as coming from code.
		For intTrack = 0 To Tracks - 1
			Track(intTrack).Checked = True
			UpdatingTrackLists = True
			lstTracks.Nodes(intTrack).Checked = True
			UpdatingTrackLists = False
		Next
		TrackCheckingChanged()
	End Sub

	Private Sub UncheckAllTracksToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UncheckAllTracksToolStripMenuItem.Click
		Dim intTrack As Integer
		If Tracks = 0 Then
			MsgBox("No tracks loaded")
			Exit Sub
		End If
		OGPSFileSaved = False
		' Mirrors Check All, clearing the flag on every track and on every node.
		For intTrack = 0 To Tracks - 1
			Track(intTrack).Checked = False
			UpdatingTrackLists = True
			lstTracks.Nodes(intTrack).Checked = False
			UpdatingTrackLists = False
		Next
		TrackCheckingChanged()
	End Sub

#End Region

#End Region

#End Region
End Class
