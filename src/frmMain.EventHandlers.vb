' Handles the main form's menu, map, graph, track-list, calibration and circle events. Each
' handler turns a mouse position or control change into an edit of the shared Track, Circle and
' calibration state, then calls the matching refresh routine such as ViewsChanged,
' GraphViewChanged or TrackOrderChanged. Map handlers convert pixel positions to view coordinates
' by adding the scroll offset MapView.PicX/PicY and dividing by MapView.ZoomFactor. Right-button
' gestures run as a MouseDown, MouseMove, MouseUp sequence sharing DraggingMeasurement and
' CircleDown, so MouseDown must set them before the later events read them. The UpdatingTrackLists
' and SelectingTrackTab flags let handlers ignore events raised by the form's own programmatic
' changes.
Imports System.Xml

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Form Event Handlers"

    ' Tools Menu
    Private Sub ReassignTrackColorsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReassignTrackColorsToolStripMenuItem.Click

        ' Tracks is the count of loaded entries in Track. With zero there is nothing to recolor,
        ' so the confirmation prompt is skipped.
        If Tracks = 0 Then
            MsgBox("No tracks loaded")
            Exit Sub
        End If

        If MsgBox("Are you sure you want to reassign track colors based on track order?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

            ' The handlers here that edit tracks or circles clear OGPSFileSaved before changing
            ' anything.
            OGPSFileSaved = False

            ' Assign all track colors by track order
            For n = 0 To Tracks - 1
                ' NewTrackColor is indexed by list position, so track n gets the color for slot n.
                ' After a reorder, colors follow the new order rather than the load order.
                Track(n).Color = NewTrackColor(n)
            Next n

            ' Update view and track list
            TrackSingleColorsChanged()
        End If

    End Sub
    Private Sub DisplaySettingsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DisplaySettingsToolStripMenuItem.Click

        ' A single frmDisplaySettings instance is reused. An already open window is only brought
        ' forward. Otherwise it is shown owned by this form, which keeps it above the main window.
        If frmDisplaySettings.Visible = True Then
            frmDisplaySettings.Focus()
        Else
            frmDisplaySettings.Show(Me)
        End If

    End Sub
    Private Sub MeasuringToolToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MeasuringToolToolStripMenuItem.Click
        StartMeasuring()
    End Sub

    ' Help Menu
    Private Sub OnlineHelpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlineHelpToolStripMenuItem.Click

        ' Process.Start with a web address opens the default browser. Version.ToString(3) gives
        ' major.minor.build, so each release opens its own help page.
        Process.Start("http://www.trackviewer.example/OGPS/" & My.Application.Info.Version.ToString(3) & "/Help.html")

    End Sub
    Private Sub CheckForUpdatesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckForUpdatesToolStripMenuItem.Click
        Process.Start("http://www.trackviewer.example/OGPS/" & My.Application.Info.Version.ToString(3) & "/Updates.html")
    End Sub
    Private Sub DonateToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DonateToolStripMenuItem.Click
        Process.Start("http://www.trackviewer.example/OGPS/" & My.Application.Info.Version.ToString(3) & "/Donate.html")
    End Sub
    Private Sub OGPSFilesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OGPSFilesToolStripMenuItem.Click
        ' Each file-type item passes its extension, without the dot, to PromptAssociate.
        PromptAssociate("ogps")
    End Sub
    Private Sub GPXFilesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GPXFilesToolStripMenuItem.Click
        PromptAssociate("gpx")
    End Sub
    Private Sub TCXFilesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TCXFilesToolStripMenuItem.Click
        PromptAssociate("tcx")
    End Sub
    Private Sub AboutOGPSToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AboutOGPSToolStripMenuItem.Click

        ' The version shown uses the same three-part string that the web page handlers use.
        MsgBox("OGPS Version " & My.Application.Info.Version.ToString(3) & vbCrLf & vbCrLf & _
               "Developed by Alex Morrow. Thanks to Sam Morrow for help with earlier versions." & vbCrLf & vbCrLf & _
               "For support, visit <www.trackviewer.example/OGPS> or e-mail <alexm@mail.example>." & vbCrLf & vbCrLf & _
               "Copyright © 2008-2012. This application is provided ""as is"" with no warranties of any kind. Use at your own risk.", MsgBoxStyle.OkOnly, "About OGPS")

    End Sub

    ' Map View
    Private Sub picMain_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMain.MouseClick

        ' Left clicks act only on the calibration and circle tabs. Right-button actions are
        ' handled by the MouseDown, MouseMove and MouseUp handlers.
        If LeftMouseButton(e) Then

            ' The offset and zoom are applied together. For example, PicX 200, e.X 100 and
            ' ZoomFactor 2 give viewX (200+100)/2 = 150.
            Dim viewX As Single = (MapView.PicX + e.X) / MapView.ZoomFactor
            Dim viewY As Single = (MapView.PicY + e.Y) / MapView.ZoomFactor

            If TabControl1.SelectedTab.Equals(tabCalibration) Then

                ' Check for ctrl + shift
                Select Case Control.ModifierKeys And (Keys.Control Or Keys.Shift)
                    ' ModifierKeys is masked to Control and Shift, so Alt and other bits are
                    ' dropped and the four cases cover every combination of those two keys.
                    ' Ctrl+Alt, for example, still matches Keys.Control.
                    Case Keys.None  ' Select calibration point without coordinates
                        ' SelectedCalibration returns -1 when no calibration point is under the
                        ' click, and nothing is selected in that case.
                        Dim calibrationHit As Integer = SelectedCalibration(viewX, viewY)
                        If Not calibrationHit = -1 Then SelectCalibration(calibrationHit, True)
                    Case Keys.Shift  ' Select calibration point with click coordinates
                        ' Setting the text raises txtCoordinate_TextChanged, which pushes the
                        ' value into the calibration point through UpdateCalibrationPoint.
                        txtX.Text = viewX.ToString
                        txtY.Text = viewY.ToString
                    Case Keys.Control  ' Select calibration point with track coordinates

                        ' With no clickable tracks there is no point to snap to, so nothing is
                        ' filled in.
                        If ClickableTracks.Count = 0 Then Exit Sub

                        Dim n As Integer
                        Dim p As Integer
                        ' FindClosestPoint fills n and p by reference with the track index and the
                        ' point index. Both are then used to read the latitude and longitude from
                        ' TrackPointArray.
                        FindClosestPoint(viewX, viewY, n, p, False)
                        txtLatitude.Text = Track(n).TrackPointArray(p).Latitude.ToString
                        txtLongitude.Text = Track(n).TrackPointArray(p).Longitude.ToString

                    Case Keys.Control Or Keys.Shift  ' Select calibration point with estimated real coordinates
                        Dim latitudeEstimate As Double
                        Dim longitudeEstimate As Double
                        ' ConvertPointToPosition fills both outputs by reference from the view
                        ' position. The results are rounded to six decimals before display.
                        ConvertPointToPosition(viewX, viewY, latitudeEstimate, longitudeEstimate)
                        txtLatitude.Text = Math.Round(latitudeEstimate, 6).ToString
                        txtLongitude.Text = Math.Round(longitudeEstimate, 6).ToString
                End Select

            ElseIf TabControl1.SelectedTab.Equals(tabCircles) Then

                ' Check for ctrl
                If KeyBeingPressed(Keys.Control) = True Then
                    ' Delete selected circle
                    Dim circleHit As Integer = SelectedCircle(viewX, viewY)

                    If Not circleHit = -1 Then

                        OGPSFileSaved = False

                        ' Deletion shifts the later circles down one slot, then shrinks the array.
                        ' With Circles = 5 and a hit at 1, elements 2..4 move to 1..3, Circles
                        ' becomes 4, and ReDim drops the leftover last slot. A hit on the last
                        ' circle copies zero elements. When the count reaches 0, ReDim Circle(-1)
                        ' leaves an empty array.
                        Array.ConstrainedCopy(Circle, circleHit + 1, Circle, circleHit, Circles - circleHit - 1)
                        Circles = Circles - 1
                        ReDim Preserve Circle(Circles - 1)

                        ' Don't try to drag circle that is to be deleted on MouseUp
                        CircleDown = -1

                        ' Update labels
                        lblNumberOfCircles.Text = Circles.ToString

                        ' Update views
                        ViewsChanged()

                    End If

                End If

            End If

        End If

    End Sub
    ''' <summary>
    ''' Double-clicking a circle on the circles tab renames it.
    ''' </summary>
    Private Sub picMain_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMain.MouseDoubleClick

        If LeftMouseButton(e) Then
            If TabControl1.SelectedTab.Equals(tabCircles) Then

                ' Uses the same pixel-to-view conversion as the other map handlers.
                Dim viewX As Single = (MapView.PicX + e.X) / MapView.ZoomFactor
                Dim viewY As Single = (MapView.PicY + e.Y) / MapView.ZoomFactor

                ' Select the target circle
                Dim circleHit As Integer = SelectedCircle(viewX, viewY)

                If Not circleHit = -1 Then

                    ' Prompt for new name
                    frmCircleName.PrepareForm("Rename Circle", Circle(circleHit).CircleName)
                    ' The dialog is modal. Cancelling leaves both the name and the saved flag
                    ' unchanged.
                    If frmCircleName.ShowDialog() = Windows.Forms.DialogResult.OK Then

                        OGPSFileSaved = False

                        ' Apply changes
                        Circle(circleHit).CircleName = frmCircleName.txtCircleName.Text

                        ' Refresh so circle label gets updated
                        ViewsChanged()

                    End If

                End If

            End If
        End If

    End Sub
    ''' <summary>
    ''' A right press starts one of several drags, depending on measuring mode and the selected tab.
    ''' MouseMove and MouseUp continue the drag using the state set here.
    ''' </summary>
    Private Sub picMain_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMain.MouseDown

        If RightMouseButton(e) Then

            Dim viewXOriginal As Single = (MapView.PicX + e.X) / MapView.ZoomFactor
            Dim viewYOriginal As Single = (MapView.PicY + e.Y) / MapView.ZoomFactor

            ' While measuring mode is on, a right press adds a measurement point. Holding Alt
            ' suspends this, so the press falls through to the tab-specific actions below.
            DraggingMeasurement = Measuring And Not KeyBeingPressed(Keys.Alt)

            ' Check for measuring
            If DraggingMeasurement = True Then

                ' Each right press adds a new point. MouseMove then keeps moving the most recent
                ' one.
                MeasuringPoints.Add(New PointF(viewXOriginal, viewYOriginal))
                MeasuringChanged()

            Else

                ' On the calibration tab the press selects or fills in a point. On the circles tab
                ' it records the circle hit in CircleDown, or -1 for none, for MouseMove and
                ' MouseUp. On the track tab it starts a selection in screen coordinates.
                If TabControl1.SelectedTab.Equals(tabCalibration) Then

                    ' The hit index, or -1, is passed straight to SelectCalibration.
                    ' OriginalX/OriginalY then record the X/Y text as it stands after that
                    ' selection.
                    SelectCalibration(SelectedCalibration(viewXOriginal, viewYOriginal), True)

                    OriginalX = txtX.Text
                    OriginalY = txtY.Text

                    ' When CalibrationSelected is still -1 after the call, no existing point was
                    ' hit, and the press supplies coordinates instead. Here the default snaps to a
                    ' track point and Shift estimates the position, the reverse of the Ctrl/Shift
                    ' choice in MouseClick.
                    If CalibrationSelected = -1 Then

                        ' Handle coordinates
                        If Not KeyBeingPressed(Keys.Shift) Then

                            ' Snap to closest track point

                            If ClickableTracks.Count = 0 Then Exit Sub

                            Dim n As Integer
                            Dim p As Integer
                            ' With no clickable tracks there is nothing to snap to, and the
                            ' handler returned above before this call.
                            FindClosestPoint(viewXOriginal, viewYOriginal, n, p, False)
                            txtLatitude.Text = Track(n).TrackPointArray(p).Latitude.ToString
                            txtLongitude.Text = Track(n).TrackPointArray(p).Longitude.ToString

                        Else

                            ' Estimate cursor position

                            Dim latitudeEstimate As Double
                            Dim longitudeEstimate As Double
                            ' Uses the current calibration to estimate latitude and longitude at
                            ' the cursor.
                            ConvertPointToPosition(viewXOriginal, viewYOriginal, latitudeEstimate, longitudeEstimate)
                            txtLatitude.Text = Math.Round(latitudeEstimate, 6).ToString
                            txtLongitude.Text = Math.Round(longitudeEstimate, 6).ToString

                        End If
                    End If

                ElseIf TabControl1.SelectedTab.Equals(tabCircles) Then

                    ' Select circle if there is one
                    CircleDown = SelectedCircle(viewXOriginal, viewYOriginal)


                ElseIf TabControl1.SelectedTab.Equals(tabTrack) Then

                    ' Draw selection if there is one in progress
                    SelectionDown(picMain.PointToScreen(New Point(e.X, e.Y)))

                End If

            End If

        End If

    End Sub
    ''' <summary>
    ''' Continues the right-button drag that MouseDown started, using the same pixel-to-view
    ''' conversion.
    ''' </summary>
    Private Sub picMain_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMain.MouseMove

        If RightMouseButton(e) Then


            Dim viewX As Single = (MapView.PicX + e.X) / MapView.ZoomFactor
            Dim viewY As Single = (MapView.PicY + e.Y) / MapView.ZoomFactor

            If DraggingMeasurement = True Then

                ' Check for measurement drag in progress
                If Measuring = True Then
                    ' A measurement drag needs a fixed start point and a moving end point. After
                    ' the first press Count is 1, so one copy is added, and from then on only the
                    ' last point is overwritten on each move.
                    While MeasuringPoints.Count < 2
                        MeasuringPoints.Add(New PointF(viewX, viewY))
                    End While
                    MeasuringPoints(MeasuringPoints.Count - 1) = New PointF(viewX, viewY)
                    MeasuringChanged()
                End If

            ElseIf TabControl1.SelectedTab.Equals(tabCalibration) Then

                ' During a calibration drag, X/Y follow the cursor while latitude and longitude
                ' keep the values set on press.
                txtX.Text = viewX.ToString
                txtY.Text = viewY.ToString

            ElseIf TabControl1.SelectedTab.Equals(tabCircles) Then

                ' Draw circle if there is one in progress
                If Not CircleDown = -1 Then

                    ' This runs on every move event while a circle is held, so the file is marked
                    ' unsaved as soon as the circle moves.
                    OGPSFileSaved = False

                    ' Move circle center point
                    Circle(CircleDown).X = viewX
                    Circle(CircleDown).Y = viewY

                    ' Update views
                    ViewsChanged()

                End If

            ElseIf TabControl1.SelectedTab.Equals(tabTrack) Then

                ' Draw selection if there is one in progress
                SelectionMove(picMain.PointToScreen(New Point(e.X, e.Y)))

            End If
        End If

    End Sub
    ''' <summary>
    ''' Finishes a right-button gesture. A measurement drag just ends. On the circles tab, a release
    ''' that did not start on a circle creates a new one.
    ''' </summary>
    Private Sub picMain_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMain.MouseUp

        If RightMouseButton(e) Then

            If DraggingMeasurement = True Then

                DraggingMeasurement = False

            ElseIf TabControl1.SelectedTab.Equals(tabCircles) Then
                ' CircleDown is -1 only when the press hit no circle. Releasing after dragging an
                ' existing circle therefore shows no prompt.
                If CircleDown = -1 Then

                    ' Prompt for name
                    frmCircleName.PrepareForm("New Circle", NextCircleName)
                    If frmCircleName.ShowDialog() = Windows.Forms.DialogResult.OK Then

                        ' Create circle
                        Dim viewX As Single = (MapView.PicX + e.X) / MapView.ZoomFactor
                        Dim viewY As Single = (MapView.PicY + e.Y) / MapView.ZoomFactor

                        OGPSFileSaved = False

                        AddCircle(frmCircleName.txtCircleName.Text, viewX, viewY)

                        ' Update views
                        ViewsChanged()

                    End If

                End If

            End If

        End If
    End Sub

    ' Graph View
    Private Sub cboGraphTrack_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboGraphTrack.SelectedIndexChanged

        ' Ignores index changes raised while the track lists are being refilled or edited in code.
        If UpdatingTrackLists Then Exit Sub

        ActivateTrack(cboGraphTrack.SelectedIndex, True)

    End Sub
    Private Sub cboGraphType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboGraphType.SelectedIndexChanged

        ' Matches on the displayed item text. "Time of Day" uses the time axis with GraphTimeOfDay
        ' set. Text matching no case keeps the previous settings but still refreshes the graph.
        Select Case cboGraphType.SelectedItem.ToString

            Case "By Time"

                SelectedGraphType = GraphTypeEnum.Time
                GraphTimeOfDay = False

            Case "By Distance"

                SelectedGraphType = GraphTypeEnum.Distance
                GraphTimeOfDay = False

            Case "Time of Day"

                SelectedGraphType = GraphTypeEnum.Time
                GraphTimeOfDay = True

        End Select

        ' Update all
        GraphViewChanged()

    End Sub
    Private Sub cboGraphMeasurement_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboGraphMeasurement.SelectedIndexChanged

        ' Update
        SetMeasurements()

    End Sub
    ''' <summary>
    ''' Double-clicking restores the default visible range and redraws.
    ''' </summary>
    Private Sub picGraph_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picGraph.MouseDoubleClick

        ' Reset current visible graph range to default
        If LeftMouseButton(e) Then GraphRange.ResetGraphRange() : GraphViewChanged()

    End Sub
    Private Sub picGraph_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picGraph.MouseDown

        ' Continue zooming
        If LeftMouseButton(e) Then
            ' Records the range and the value under the cursor at the press, so MouseMove can work
            ' from fixed reference values.
            With GraphRange()
                GraphLowDown = .GraphLow
                GraphHighDown = .GraphHigh
                ' Converts the cursor's pixel height into a graph value. For example, with
                ' GraphLow 0, range 100, Bottom 300, Height 200 and e.Y 250, the value is 0 +
                ' 100*50/200 = 25.
                GraphValueDown = .GraphLow + .GraphRange * (PlottingArea.Bottom - e.Y) / PlottingArea.Height
            End With
        End If

        ' Start drawing selection
        If RightMouseButton(e) Then

            ' A right press on the graph cancels any measurement drag, so MouseMove treats the
            ' drag as a selection.
            DraggingMeasurement = False

            If Not TabControl1.SelectedTab.Equals(tabTrack) Then
                ' SelectingTrackTab lets TabControl1_Selecting allow this switch even though the
                ' right button is down. It is cleared again straight after the switch.
                SelectingTrackTab = True
                TabControl1.SelectTab(tabTrack)
                SelectingTrackTab = False
            End If

            ' Checked again because the switch to the track tab may not have taken effect.
            If TabControl1.SelectedTab.Equals(tabTrack) Then
                SelectionDown(picGraph.PointToScreen(New Point(e.X, e.Y)))
            End If

        End If

    End Sub
    Private Sub picGraph_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picGraph.MouseMove

        If LeftMouseButton(e) Then
            ' Left-drag behavior depends on the modifiers. Ctrl+Shift pans, Ctrl alone moves the
            ' low end, and Shift alone moves the high end.
            Dim ctrl As Boolean = KeyBeingPressed(Keys.Control)
            Dim shift As Boolean = KeyBeingPressed(Keys.Shift)
            Dim graphRangeDownOriginal As Double = GraphHighDown - GraphLowDown
            ' The current value is measured against the range as it was at the press, not the live
            ' range. This keeps the mapping from drifting while the range changes during the drag.
            Dim graphValueCurrent As Double = GraphLowDown + graphRangeDownOriginal * (PlottingArea.Bottom - e.Y) / PlottingArea.Height
            With GraphRange()
                ' Panning shifts both ends by the drag distance. With press value 25 and current
                ' value 35, a 0..100 range becomes -10..90. If the axis is Nonnegative, the low
                ' end is clamped to 0 and the high end is raised by the same amount, giving 0..100
                ' and keeping the width.
                If ctrl And shift Then
                    .GraphLow = GraphLowDown + (GraphValueDown - graphValueCurrent)
                    .GraphHigh = GraphHighDown + (GraphValueDown - graphValueCurrent)
                    If .Nonnegative = True And .GraphLow < 0 Then
                        .GraphHigh = .GraphHigh - .GraphLow
                        .GraphLow = 0
                    End If
                ElseIf ctrl Then
                    ' The high end stays fixed and the low end is scaled so the grabbed value
                    ' follows the cursor. With high 100, range 100, press value 25 and current
                    ' value 50: low = 100 - 100*75/50 = -50. This is then clamped to 0 when
                    ' Nonnegative.
                    .GraphLow = GraphHighDown - graphRangeDownOriginal * (GraphHighDown - GraphValueDown) / (GraphHighDown - graphValueCurrent)
                    .GraphHigh = GraphHighDown
                    If .Nonnegative = True And .GraphLow < 0 Then
                        .GraphLow = 0
                    End If
                ElseIf shift Then
                    .GraphLow = GraphLowDown
                    ' The low end stays fixed. With low 0, range 100, press value 25 and current
                    ' value 50: high = 0 + 100*25/50 = 50, which zooms in by half.
                    .GraphHigh = GraphLowDown + graphRangeDownOriginal * (GraphValueDown - GraphLowDown) / (graphValueCurrent - GraphLowDown)
                Else
                    ' With no modifier held, the press range is restored, so releasing the keys
                    ' mid-drag undoes the zoom.
                    .GraphLow = GraphLowDown
                    .GraphHigh = GraphHighDown
                End If
                ' Any result that GraphRangeValid rejects falls back to the range captured at the
                ' press.
                If Not .GraphRangeValid = True Then
                    .GraphLow = GraphLowDown
                    .GraphHigh = GraphHighDown
                End If
            End With
            GraphViewChanged()
        End If

        If RightMouseButton(e) Then

            ' During a measurement drag, right-button moves on the graph do nothing.
            If DraggingMeasurement Then
            ElseIf TabControl1.SelectedTab.Equals(tabTrack) Then

                SelectionMove(picGraph.PointToScreen(New Point(e.X, e.Y)))

            End If

        End If

    End Sub

    ' Track List View
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged

        ' TabChanged performs all the work for a tab switch.
        TabChanged()

    End Sub
    Private Sub TabControl1_Selecting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TabControl1.Selecting

        If SelectingTrackTab Then Exit Sub  ' This allows the selecting of the track tab when dragging a point on the graph

        ' Cancels a tab change while the right button is held, so a drag in progress is not
        ' switched away. The exception is the programmatic switch guarded by SelectingTrackTab.
        If Control.MouseButtons And MouseButtons.Right Then e.Cancel = True

    End Sub
    Private Sub lstTracks_AfterCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles lstTracks.AfterCheck

        ' Check changes made in code while rebuilding the list are ignored. Only user toggles
        ' reach the track.
        If UpdatingTrackLists Then Exit Sub

        OGPSFileSaved = False

        ' Apply check box changes
        Track(e.Node.Index).Checked = e.Node.Checked

        ' Update everything
        TrackCheckingChanged()

    End Sub
    Private Sub lstTracks_AfterLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles lstTracks.AfterLabelEdit

        ' See if the label was successfully changed
        If Not IsNothing(e.Label) Then
            ' It was! Change the track name
            OGPSFileSaved = False
            Track(e.Node.Index).Name = e.Label
            ' The flag stops cboGraphTrack_SelectedIndexChanged from reactivating a track when the
            ' combo item is replaced.
            UpdatingTrackLists = True
            cboGraphTrack.Items(e.Node.Index) = e.Label
            UpdatingTrackLists = False
            UpdateUpperLayers(True, False)
        End If

    End Sub
    Private Sub lstTracks_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles lstTracks.AfterSelect

        If UpdatingTrackLists Then Exit Sub
        ' With no node selected, ActivateTrack receives -1.
        If IsNothing(lstTracks.SelectedNode) Then ActivateTrack(-1, True) Else ActivateTrack(lstTracks.SelectedNode.Index, True)

    End Sub
    Private Sub lstTracks_NodeMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles lstTracks.NodeMouseClick

        ' A right click on a node activates that track first, so the context menu items act on the
        ' node under the cursor through ActiveTrack.
        If RightMouseButton(e) Then ActivateTrack(e.Node.Index, True)

    End Sub
    Private Sub lstTracks_NodeMouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles lstTracks.NodeMouseDoubleClick

        ' Zoom to track
        If TabControl1.SelectedTab.Equals(tabTrack) Then
            ' On the track tab, a double click also selects the whole track. On other tabs it only
            ' activates it.
            SelectTrack(e.Node.Index, True)
        Else
            ActivateTrack(e.Node.Index, True)
        End If

        ' Calls the View on Map handler directly. Nothing in that handler reads its sender or
        ' arguments.
        TrackViewOnMapToolStripMenuItem_Click(Nothing, Nothing)
    End Sub

    ' Track context menu
    Private Sub TrackMoveUpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackMoveUpToolStripMenuItem.Click

        ' The first track cannot move up. Reversing two entries swaps the track with the one
        ' before it.
        If Not ActiveTrack = 0 Then

            ' Reversing a range of length two swaps the entries.
            OGPSFileSaved = False

            ' With ActiveTrack 3, indices 2 and 3 are swapped. ActiveTrack then becomes 2, so the
            ' same track stays active.
            Array.Reverse(Track, ActiveTrack - 1, 2)
            ActiveTrack = ActiveTrack - 1

            ' Update everything
            TrackOrderChanged()

        End If

    End Sub
    Private Sub TrackMoveDownToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackMoveDownToolStripMenuItem.Click

        ' The last track cannot move down. Otherwise the active track is swapped with the one
        ' after it, and the index follows it.
        If Not ActiveTrack = Tracks - 1 Then

            OGPSFileSaved = False

            Array.Reverse(Track, ActiveTrack, 2)
            ActiveTrack = ActiveTrack + 1

            ' Update everything
            TrackOrderChanged()

        End If

    End Sub
    Private Sub TrackChangeColorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackChangeColorToolStripMenuItem.Click

        ' Display color picker
        ColorDialog1.Color = Track(ActiveTrack).Color

        ' The dialog opens preloaded with the current color. Cancelling changes nothing.
        If ColorDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

            OGPSFileSaved = False

            ' Set track color
            Track(ActiveTrack).Color = ColorDialog1.Color

            ' Update everything
            TrackSingleColorsChanged()

        End If
    End Sub
    Private Sub TrackDeleteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackDeleteToolStripMenuItem.Click

        If MsgBox("Are you sure you want to delete this track?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

            OGPSFileSaved = False

            ' Uses the same shift-down-and-shrink as circle deletion: the later tracks move up one
            ' slot, and ReDim drops the last one.
            Array.ConstrainedCopy(Track, ActiveTrack + 1, Track, ActiveTrack, Tracks - ActiveTrack - 1)
            Tracks = Tracks - 1
            ReDim Preserve Track(Tracks - 1)

            ' Update everything
            TrackSetChanged()

        End If
    End Sub
    ''' <summary>
    ''' BeginEdit starts an in-place label edit. The new name is applied in lstTracks_AfterLabelEdit
    ''' when the edit ends.
    ''' </summary>
    Private Sub TrackRenameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackRenameToolStripMenuItem.Click

        ' Invoke node label editing procedure as if from a double click
        lstTracks.Nodes(ActiveTrack).BeginEdit()

    End Sub
    ''' <summary>
    ''' Fits the active track into the map picture. It finds the track's bounds in view coordinates,
    ''' adds a margin, picks a zoom from the combo list, and centers the view.
    ''' </summary>
    Private Sub TrackViewOnMapToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackViewOnMapToolStripMenuItem.Click

        ' Make sure that the track will fit in the MapView when calculating the ZoomFactor

        ' Find boundaries of track
        Dim viewTop As Double = Double.MaxValue
        ' Top and left start at MaxValue and bottom and right at MinValue, so the first point sets
        ' all four. Y grows downward, so top is the smallest Y.
        Dim viewBottom As Double = Double.MinValue
        Dim viewLeft As Double = Double.MaxValue
        Dim viewRight As Double = Double.MinValue
        With Track(ActiveTrack)
            Dim trackPoint As Integer
            For trackPoint = 0 To .TrackPoints - 1
                If .TrackXY(trackPoint).Y < viewTop Then viewTop = .TrackXY(trackPoint).Y
                If .TrackXY(trackPoint).Y > viewBottom Then viewBottom = .TrackXY(trackPoint).Y
                If .TrackXY(trackPoint).X < viewLeft Then viewLeft = .TrackXY(trackPoint).X
                If .TrackXY(trackPoint).X > viewRight Then viewRight = .TrackXY(trackPoint).X
            Next trackPoint
        End With

        ' Set pan and zoom
        Dim viewWidth As Double = viewRight - viewLeft
        Dim viewHeight As Double = viewBottom - viewTop

        ' Add margins around the view
        Dim viewMargin As Double = Math.Max(viewWidth, viewHeight) * 0.025
        viewWidth += viewMargin * 2
        viewHeight += viewMargin * 2

        ' Find the largest zoom factor such that the view can fit in the view
        Dim factor As Single
        Dim n As Integer
        ' Items are scanned from last to first. The final character, a percent sign, is dropped
        ' and the rest is divided by 100, so "150%" gives 1.5. The scan stops at the first item
        ' whose scaled box fits the picture.
        For n = ZoomFactorToolStripComboBox.Items.Count - 1 To 0 Step -1
            factor = ParseSingle(ZoomFactorToolStripComboBox.Items(n).ToString.Substring(0, ZoomFactorToolStripComboBox.Items(n).ToString.Length - 1)) / 100
            ' And binds tighter than Or, so the test reads (width fits And height fits) Or n = 0.
            ' Index 0 is therefore used when no zoom fits.
            If viewWidth * factor <= picMain.Width And viewHeight * factor <= picMain.Height Or n = 0 Then Exit For
        Next n

        ' Apply changes
        MapView.PicX = ((viewLeft + viewRight) * factor - picMain.Width) / 2
        MapView.PicY = ((viewTop + viewBottom) * factor - picMain.Height) / 2
        MapView.ZoomFactor = factor
        ZoomFactorToolStripComboBox.SelectedIndex = n

        ' Update views
        MapViewChanged()

    End Sub

    ' Calibration
    Private Sub txtPointName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPointName.TextChanged

        ' Name edits always pass False, whereas coordinate edits pass the check box state.
        UpdateCalibrationPoint(False)

    End Sub
    Private Sub txtCoordinate_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtX.TextChanged, txtY.TextChanged, txtLatitude.TextChanged, txtLongitude.TextChanged

        ' One handler serves all four coordinate boxes, including the programmatic changes made by
        ' the map mouse handlers.
        UpdateCalibrationPoint(chkUseThisPoint.Checked)

    End Sub
    Private Sub chkUseThisPoint_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUseThisPoint.CheckedChanged

        ' Passes True only when both the map and the track coordinates validate.
        UpdateCalibrationPoint(MapCoordinatesValid() And TrackCoordinatesValid())

    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        SelectCalibration(-1, True)

    End Sub
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click

        txtX.Text = ""
        ' Clearing txtX raises txtCoordinate_TextChanged before the selection is cleared, so
        ' UpdateCalibrationPoint sees the empty X value first.
        SelectCalibration(-1, True)

    End Sub

    ' Circles
    Private Sub btnClearCircles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearCircles.Click
        ' The prompt appears only when circles exist.
        If Not Circles = 0 Then
            ' The prompt appears only when circles exist.
            If MsgBox("Are you sure you want to delete all the circles?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

                OGPSFileSaved = False

                ClearCircles()

                ' Update views
                ViewsChanged()

            End If
        End If
    End Sub
    ''' <summary>
    ''' Imports every wpt element of a GPX-style file as a circle. Each waypoint's latitude and
    ''' longitude are converted to a view position through the current calibration.
    ''' </summary>
    Private Sub btnImportWaypoints_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnImportWaypoints.Click

        Dim xmlIn As XmlReader = Nothing
        Dim waypointName As String
        Dim latitude As Double
        Dim longitude As Double
        Dim x As Double
        Dim y As Double

        dlgImportWaypoints.FileName = ""
        ' A cancelled file dialog ends the handler without any change.
        If Not dlgImportWaypoints.ShowDialog = Windows.Forms.DialogResult.OK Then Exit Sub

        Dim valid As Boolean = False

        Try

            xmlIn = XmlReader.Create(dlgImportWaypoints.FileName)

            ' Find beginning
            Do While xmlIn.ReadToFollowing("wpt")

                ' ReadToFollowing leaves the reader on the wpt element, so its lat and lon
                ' attributes can be read directly.
                latitude = ParseDouble(xmlIn.GetAttribute("lat"))
                longitude = ParseDouble(xmlIn.GetAttribute("lon"))

                ' ReadToDescendant searches only inside the current wpt. Read then moves to the
                ' name's text node, and carriage returns and line feeds are removed from it.
                If xmlIn.ReadToDescendant("name") Then
                    xmlIn.Read()
                    waypointName = xmlIn.Value()
                    waypointName = waypointName.Replace(vbCr, "").Replace(vbLf, "")
                Else
                    waypointName = ""
                End If

                OGPSFileSaved = False
                ' Set on the first imported waypoint. It controls both the refresh in Finally and
                ' the "No waypoints found" message.
                valid = True
                ConvertPositionToPoint(latitude, longitude, x, y)
                ' The circle is added at the converted view position, using the waypoint name or
                ' an empty name.
                AddCircle(waypointName, x, y)

            Loop

        Catch
            ' Waypoints added before the error remain. The Finally block still closes the reader
            ' and refreshes if any were added.
            MsgBox("Error parsing waypoint file: " & dlgImportWaypoints.FileName)
            Exit Sub
        Finally
            ' xmlIn is still Nothing if Create failed. The inner Try swallows any error from Close
            ' in that case.
            Try : xmlIn.Close() : Catch : End Try
            If valid Then ViewsChanged()
        End Try

        ' Reached only when parsing completed without an exception.
        If Not valid Then MsgBox("No waypoints found")

    End Sub
    ''' <summary>
    ''' Writes every circle as a GPX 1.0 waypoint. Each circle's view position is converted back to
    ''' latitude and longitude through the current calibration.
    ''' </summary>
    Private Sub btnExportWaypoints_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExportWaypoints.Click

        Dim xmlOut As XmlWriter = Nothing
        Dim n As Integer
        Dim latitude As Double
        Dim longitude As Double

        dlgExportWaypoints.FileName = ""
        If Not dlgExportWaypoints.ShowDialog = Windows.Forms.DialogResult.OK Then Exit Sub

        Dim settings As New XmlWriterSettings
        settings.Indent = True

        Try

            xmlOut = XmlWriter.Create(dlgExportWaypoints.FileName, settings)

            With xmlOut

                ' Write header
                .WriteStartDocument()
                ' The gpx root element carries the GPX 1.0 namespace as its default namespace.
                .WriteStartElement("gpx", "http://www.topografix.com/GPX/1/0")
                .WriteAttributeString("version", "1.0")
                .WriteAttributeString("creator", "OGPS Version " & My.Application.Info.Version.ToString(3))
                ' Declares the xsi prefix explicitly, so the schemaLocation attribute below can
                ' use it.
                .WriteAttributeString("xmlns", "xsi", "http://www.w3.org/2000/xmlns/", "http://www.w3.org/2001/XMLSchema-instance")
                .WriteAttributeString("xsi", "schemaLocation", "http://www.w3.org/2001/XMLSchema-instance", "http://www.topografix.com/GPX/1/0 http://www.topografix.com/GPX/1/0/gpx.xsd")

                ' Write waypoints
                For n = 0 To Circles - 1
                    With Circle(n)
                        ' Coordinates are rounded to six decimals and written through
                        ' EncodeDouble.
                        ConvertPointToPosition(.X, .Y, latitude, longitude)
                        xmlOut.WriteStartElement("wpt")
                        xmlOut.WriteAttributeString("lat", EncodeDouble(Math.Round(latitude, 6)))
                        xmlOut.WriteAttributeString("lon", EncodeDouble(Math.Round(longitude, 6)))
                        ' A circle with an empty name is written without a name element.
                        If Not Circle(n).CircleName = "" Then
                            xmlOut.WriteElementString("name", Circle(n).CircleName)
                        End If
                        xmlOut.WriteEndElement()
                    End With
                Next n

                ' Write footer
                .WriteEndElement()

            End With

        Catch
            ' The Finally block still closes the writer, which also flushes whatever was written
            ' before the error.
            MsgBox("Error exporting waypoints to file: " & dlgExportWaypoints.FileName)
            Exit Sub
        Finally
            Try : xmlOut.Close() : Catch : End Try
        End Try

    End Sub

    Private Sub cboPlaybackSpeed_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPlaybackSpeed.SelectedIndexChanged

        ' Drops the last character of the selected item's text, a suffix after the number, and
        ' parses the rest as the playback speed.
        PlaybackSpeed = ParseDouble(cboPlaybackSpeed.SelectedItem.ToString.Substring(0, cboPlaybackSpeed.SelectedItem.ToString.Length - 1))

    End Sub

#End Region

End Class
