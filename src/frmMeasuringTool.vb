Public Class frmMeasuringTool

    ''' <summary>
    ''' StopMeasuring(True) runs on every close attempt, including those cancelled below, so the
    ''' measuring points are removed even when the window stays open.
    ''' </summary>
    Private Sub frmMeasuringTool_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' when the point measuring tool window is closed. this tool can only be
        ' opened if the MAP view is visible. for this reason the tool is closed
        ' when the MAP view is closed so the windows shouldn't be busy closing
        ' then the close reason will be the user hitting the X on the window.
        ' cancel the close. during the shutdown phase the tool will be closed
        ' from outside (VIEW - MAP or MEASURE POINT DISTANCE on the menu) so
        ' the closereason will be other

        ' remove the temporary measure points from the image
        frmMain.StopMeasuring(True)

        ' Any close reported as UserClosing is cancelled and the window stays open. Only other
        ' reasons, such as application shutdown, let it close.
        If e.CloseReason = CloseReason.UserClosing Then

            e.Cancel = True

        End If

    End Sub

    ''' <summary>
    ''' KeyPreview is True on this form, so keys arrive here before the child controls and are
    ''' passed to the main form's handler. Shortcuts keep working while the tool has focus.
    ''' </summary>
    Private Sub frmMeasuringTool_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        frmMain.frmMain_KeyDown(sender, e)

    End Sub

    Private Sub frmMeasuringTool_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        frmMain.frmMain_KeyUp(sender, e)

    End Sub

    Private Sub frmMeasuringTool_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel

        frmMain.Form_MouseWheel(sender, e)

    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click

        ' when the reset button is clicking new points are selected by the
        ' user and the previous points are not counted in distance calculations

        ' causes the point value to be reset to nothing
        frmMain.StartMeasuring()

    End Sub

    Private Sub btnUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUndo.Click

        frmMain.RemoveLastMeasuringPoint()

    End Sub

    ''' <summary>
    ''' Recomputes the path length over all measuring points in order, not just from the first point
    ''' to the last, then sets the Undo button and the distance text.
    ''' </summary>
    Public Sub UpdateControls(ByRef UpdateImmediately As Boolean)

        ' updates the tools demonstration so that the change to the
        ' calibration are demonstrated. must be refreshed every
        ' so often because track may have moved or be missing

        ' then there is the TEXT measurement display and the UNDO button
        ' can be enabled or disabled according to whether there are any
        ' points to undo


        ' total displacement, local temporary and ultimate
        Dim TotalDistance As Double = 0
        ' Latitude0 and Longitude0 start at 0, but they are never read until the first point has
        ' set them.
        Dim IsFirstPoint As Boolean
        Dim Latitude0, Latitude1, Longitude0, Longitude1 As Double
        Dim MeasuringPoint As PointF

        ' can only measure distance if there are measuring
        ' points defined

        If Not IsNothing(frmMain.MeasuringPoints) AndAlso frmMain.MeasuringPoints.Count >= 1 Then

            IsFirstPoint = True

            'this is the calculation of the distance along the measuring points
            For Each MeasuringPoint In frmMain.MeasuringPoints
                ' as the function starts the cycle it doesn't have a point to compare with
                ' immediately so the first time into the loop is skipped, but the second
                ' time into the loop and after the distance between the two points is
                ' added to the TotalDistance

                'Convert the point location to position values
                frmMain.ConvertPointToPosition(MeasuringPoint.X, MeasuringPoint.Y, Latitude1, Longitude1)

                ' The longitude difference is scaled by the cosine of the mean latitude, and
                ' degrees become metres at 1,000,000 / 9, about 111,111 m per degree. For example,
                ' 0.001 apart in latitude gives 111.1 m, and 0.001 apart in longitude at latitude
                ' 60 gives 55.6 m.
                If Not IsFirstPoint Then
                    ' the distance in degrees is converted into metres
                    TotalDistance = TotalDistance _
                              + Math.Sqrt((Latitude0 - Latitude1) ^ 2 _
                                        + ((Longitude0 - Longitude1) * Math.Cos((Latitude0 + Latitude1) * Math.PI / 360)) ^ 2) _
                                        * 1000000 / 9
                End If
                'the most recent point is identified as the earlier point when the function
                'next loops
                IsFirstPoint = False
                'After the calculation has been done the values for the most recent point must
                'be stored so they can be referred to again, the previous values are replaced.
                Latitude0 = Latitude1
                Longitude0 = Longitude1
            Next

            ' Undo is enabled for a single point too, though the total stays 0 m because there is
            ' no pair yet.
            btnUndo.Enabled = True

        Else

            btnUndo.Enabled = False

        End If

        ' the TotalDistance is then displayed in either meters [m] with the appropriate
        ' amount of decimal places. this allows accuracy while maintaining comprehension
        If TotalDistance < 1 Then

            ' Fewer decimal places are shown as the distance grows: 0.12345 shows 0.123 m and
            ' 12.345 shows 12.3 m. Math.Round rounds halves to even, so 100.5 shows 100 m.
            ' ToString uses the current culture's decimal separator.
            txtDistance.Text = Math.Round(TotalDistance, 3).ToString & " m"

        ElseIf TotalDistance < 10 Then

            txtDistance.Text = Math.Round(TotalDistance, 2).ToString & " m"

        ElseIf TotalDistance < 100 Then

            txtDistance.Text = Math.Round(TotalDistance, 1).ToString & " m"

        Else

            txtDistance.Text = Math.Round(TotalDistance).ToString & " m"

        End If

        If UpdateImmediately Then

            ' Update repaints the text box at once instead of waiting for the next paint message.
            txtDistance.Update()

        End If

    End Sub

End Class
