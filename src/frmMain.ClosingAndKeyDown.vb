' Saves the user's choices when the form closes and maps keyboard shortcuts to form actions. On
' closing, the user is first asked about unsaved work; then playback stops and display, file,
' track-list, playback, measurement and graph options are written to My.Settings. The key handler
' calls SuppressKeys first, then sends each exact key combination to the matching menu handler or
' measuring action.
Partial Public Class frmMain

    Inherits System.Windows.Forms.Form

    Private WithEvents MapView As MapView, GraphView As MapView

    'measurements

    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' If PromptSave returns False, the close is cancelled and nothing below runs, so no
        ' settings are written.
        If (PromptSave() = False) Then

            e.Cancel = True
            Exit Sub

        End If

        'Stop
        StopPlayback()

        'settings save
        My.Settings.DisplaySettings = Display.Save()

        My.Settings.OGPSFile = OGPSFile
        My.Settings.ExportImageFormat = ExportImageFormat

        My.Settings.ShowTrackList = ShowTrackListToolStripMenuItem.Checked
        My.Settings.UncheckedTracksVisible = UncheckedTracksVisibleToolStripMenuItem.Checked
        My.Settings.UncheckedTracksClickable = UncheckedTracksClickableToolStripMenuItem.Checked
        My.Settings.ConsiderHighlightedTrackToBeChecked = ConsiderHighlightedTrackToBeCheckedToolStripMenuItem.Checked

        ' Combo box choices are stored as their displayed text.
        My.Settings.PlaybackSpeed = cboPlaybackSpeed.SelectedItem.ToString
        My.Settings.MassStart = chkMassStart.Checked

        My.Settings.TrackMeasurement = GetTrackMeasurementString()
        My.Settings.GraphMeasurement = cboGraphMeasurement.SelectedItem.ToString
        My.Settings.SampleSpeedAtPoints = chkSampleSpeedAtPoints.Checked

        My.Settings.ShowGraph = chkShowGraph.Checked()
        My.Settings.GraphType = CStr(cboGraphType.SelectedItem)

    End Sub

    Public Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        SuppressKeys(e)

        ' KeyData carries the modifier keys, so each case matches only that exact combination:
        ' Ctrl+Shift+Z matches no case.
        Select Case e.KeyData

            Case Keys.Shift Or Keys.Escape

                ActivateTrack(-1, True)

            Case Keys.Control Or Keys.D

                DisplaySettingsToolStripMenuItem_Click(sender, e)

            Case Keys.Control Or Keys.E

                MeasuringToolToolStripMenuItem_Click(sender, e)

            Case Keys.Control Or Keys.Z

                ' Ctrl+Z removes a measuring point only while measuring; otherwise the key does
                ' nothing here.
                If (Measuring = True) Then
                    RemoveLastMeasuringPoint()
                End If

        End Select

    End Sub

End Class
