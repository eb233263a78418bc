Option Explicit On
Option Strict On


Partial Public Class frmMain

    Inherits System.Windows.Forms.Form

#Region "Keyboard Override"

    ''' <summary>
    ''' Runs three checks in turn and stops at the first that suppresses the key. Each case compares
    ''' the whole KeyData, modifiers included, so a combination matches only where it is listed.
    ''' Setting SuppressKeyPress also sets Handled, so the key is not passed on.
    ''' </summary>
    Private Sub SuppressKeys(ByRef e As System.Windows.Forms.KeyEventArgs)

        ' for the track list the U and D keys need to be used
        ' for expanding and collapsing lists. they should not be sent
        ' to the form
        If lstTracks.Focused Then

            Select Case e.KeyData

                ' Only unmodified U and D are taken here, and only while the track list has focus.
                ' With any modifier held they fall through to the checks below.
                Case Keys.U, Keys.D
                    e.SuppressKeyPress = True
                    Exit Sub

            End Select

        End If

        ' in Microsoft world the following is a reserved series of windows.
        ' if pressed the whole application may hang, so suppress those keys
        ' before they are 'seen' by the application
        Select Case e.KeyData

            ' Each case is a combined Keys value tested for exact equality with KeyData. An extra
            ' modifier such as Shift stops the match.
            Case Keys.LButton Or Keys.MButton Or Keys.Space Or Keys.Control,
                  Keys.RButton Or Keys.MButton Or Keys.Space Or Keys.Control,
                  Keys.LButton Or Keys.RButton Or Keys.MButton Or Keys.Space Or Keys.Control,
                  Keys.Back Or Keys.Space Or Keys.Control

                e.SuppressKeyPress = True
                Exit Sub

        End Select

        ' if the calibration tab is in use then suppress the page up
        ' and page down keys so the selector doesn't sweep around the grid
        If TabControl1.SelectedTab.Equals(tabCalibration) Then

            ' On this tab only plain PageUp and PageDown are suppressed. The Control variants pass
            ' through, unlike on the track tab.
            Select Case e.KeyData

                Case Keys.PageUp, Keys.PageDown

                    e.SuppressKeyPress = True

            End Select

        ElseIf TabControl1.SelectedTab.Equals(tabTrack) Then

            ' suppress keys that could scroll the track view window. singular
            ' key presses are simply ignored, in the case of continuous presses
            ' of keys they are simple stopped when the end of file is reached
            ' or the playback is stopped by other means
            Select Case e.KeyData

                ' The plain and Control variants are listed separately because KeyData carries the
                ' modifiers. Shift combinations are not listed and still reach the form.
                Case Keys.PageUp, Keys.PageDown,
                     Keys.PageUp Or Keys.Control, Keys.PageDown Or Keys.Control,
                     Keys.Home, Keys.End, Keys.Home Or Keys.Control,
                     Keys.End Or Keys.Control

                    e.SuppressKeyPress = True

            End Select

        End If

    End Sub

#End Region

#Region "Input Helper Functions"

    ''' <summary>
    ''' Control.ModifierKeys reports only Shift, Control and Alt, so any other flag in Key never
    ''' makes this True. One matching flag is enough: Keys.Control Or Keys.Shift returns True with
    ''' only Shift held.
    ''' </summary>
    Private Function KeyBeingPressed(ByRef Key As System.Windows.Forms.Keys) As Boolean

        'Find Status of Control Key (& Others)
        If (System.Windows.Forms.Control.ModifierKeys And Key) <> Keys.None Then

            Return True

        Else

            Return False

        End If

    End Function

    ''' <summary>
    ''' True whenever the Left flag is set, even if other buttons are held as well. The masked enum
    ''' converts to True when it is nonzero.
    ''' </summary>
    Private Function LeftMouseButton(ByRef e As System.Windows.Forms.MouseEventArgs) As Boolean

        Select Case System.Convert.ToBoolean(e.Button And MouseButtons.Left)

            Case True
                Return True

            Case False
                Return False

        End Select

    End Function

    ''' <summary>
    ''' Same rule as LeftMouseButton, applied to the Right flag.
    ''' </summary>
    Private Function RightMouseButton(ByRef e As System.Windows.Forms.MouseEventArgs) As Boolean

        Select Case System.Convert.ToBoolean(e.Button And MouseButtons.Right)

            Case True
                Return True

            Case False
                Return False

        End Select

    End Function

#End Region

#Region "Constants, Enumerations and Structures"

    ''' <summary>
    ''' Graphics is a reference type, so every copy of this structure shares one Graphics object.
    ''' </summary>
    Public Structure ImageDestinationStructure
        Public Graphics As Drawing.Graphics
        Public PicX As Integer
        Public PicY As Integer
        Public Width As Integer
        Public Height As Integer
        Public ZoomFactor As Single
    End Structure

    Public Structure CalibrationPoint
        Public PointName As String
        Public X As Double
        Public Y As Double
        Public Latitude As Double
        Public Longitude As Double
        Public InUse As Boolean
    End Structure

    ''' <summary>
    ''' Dim inside a Structure declares Public fields, the same as the Public members in the
    ''' structures above.
    ''' </summary>
    Public Structure MeasurementRangeStructure
        Dim ValueLow As Double
        Dim ValueHigh As Double
    End Structure

    Public Structure CircleStructure
        Dim CircleName As String
        Dim X As Double
        Dim Y As Double
    End Structure

    ''' <summary>
    ''' The three enums use separate ranges (101-105, 201-202, 301-302), so a value cast to Integer
    ''' still shows which enum it came from.
    ''' </summary>
    Public Enum MeasurementEnum
        Track = 101
        Speed = 102
        PointSpeed = 103
        Elevation = 104
        HeartRate = 105
    End Enum

    Public Enum GraphTypeEnum
        Time = 201
        Distance = 202
    End Enum

    Public Enum AxisEnum
        XAxis = 301
        YAxis = 302
    End Enum

#End Region

#Region "Utilities"

    ''' <summary>
    ''' OldDisposable is ByRef, so the caller's variable is replaced. The old object is disposed
    ''' before the assignment, and Nothing is skipped rather than disposed.
    ''' </summary>
    Public Sub ReplaceDisposable(ByRef OldDisposable As System.IDisposable, ByRef NewDisposable As System.IDisposable)
        If Not IsNothing(OldDisposable) Then OldDisposable.Dispose()
        OldDisposable = NewDisposable
    End Sub

#End Region

#Region "Event Handler Management"

    'Event Broadcasting

    Private Sub EntireFileChanged()

        ' all open modules are told this basic event
        ' has occured. the MAP, GRAPH, TRACK, STATS and
        ' TOOLS modes can respond to this event as
        ' they choose

        'Stop Measuring Point Tool
        StopMeasuring(False)

        ShadeMapImage()

        UpdateTrackLists(True)
        UpdateTrackAbilities()

        CalculateRanges(True)
        SetTrackSegmentColors()
        ' Across these handlers the first Calibrate flag is set only where the map image is also
        ' reshaded. The second is set where ranges or the track set change. The third is set where
        ' the calibration or the whole file changes.
        Calibrate(True, True, True)

        SelectCalibration(-1, False)
        UpdatePlaybackControls()
        CancelSelection(False)
        GenerateInformation(False)
        ' Reset is called on both views without the IsNothing check that ViewsChanged makes, so
        ' both views must exist before this handler runs.
        MapView.Reset()
        GraphView.Reset()

    End Sub

    ''' <summary>
    ''' This is the only handler here that stops playback. It does so before clearing the
    ''' calibration and point selections and before queuing the redraw of both views.
    ''' </summary>
    Private Sub TabChanged()

        ' the basic function to the TabPage Changed event. it
        ' stops playback occuring and then handles the normal
        ' view changed notification

        StopPlayback()

        SelectCalibration(-1, False)
        CancelSelection(False)
        GenerateInformation(False)

        ViewsChanged()

    End Sub

    Private Sub MapImageAndCalibrationChanged()

        ' the map image is replaced with a new copy but calibrated
        ' as the last image. this is generally done for cropping
        ' or rotation. some distortion may occur (although it's
        ' need to be the same amount of distortion) but the
        ' mapping of lat-lon to x-y should remain the same

        'Stop Measuring Point Tool
        StopMeasuring(False)

        ShadeMapImage()

        ' Unlike MapImageChanged, the third flag is set, because the previous calibration is
        ' carried over to the new image.
        Calibrate(True, False, True)
        SelectCalibration(-1, False)

        ' only the MAP portion of the display needs to be redrawn
        MapView.Reset()

    End Sub

    Public Sub AllDisplaySettingsChanged()
        ShadeMapImage()
        SetTrackSegmentColors()
        ViewsChanged()
    End Sub

    Private Sub MapImageChanged()

        ' the map image has changed from an outside source. the
        ' bitmap has to redrawn and usually recalibrated, the
        ' time and graph ranges have been reset. however, the display
        ' settings (including graph type) and track information remain.
        ' all views need to be updated

        ShadeMapImage()
        Calibrate(True, False, False)
        ' Only the map view is reset here. The graph view is not touched.
        MapView.Reset()

    End Sub

    Public Sub MapShadingChanged()
        ShadeMapImage()
        MapViewChanged()
    End Sub

    Private Sub TrackSetChanged()

        ' event indicating that the track set has been changed. the
        ' options and track list now need to be updated, along with
        ' all the current track information, then all the graphics
        ' updated, because previously selected information may be
        ' out of step with the reality

        UpdateTrackLists(False)
        ' These are the same steps as TrackPointsDeleted, plus the track list and ability updates
        ' and CancelSelection.
        UpdateTrackAbilities()
        CalculateRanges(False)
        SetTrackSegmentColors()
        Calibrate(False, True, False)
        UpdatePlaybackControls()
        CancelSelection(False)
        GenerateInformation(False)

        ViewsChanged()

    End Sub

    Private Sub TrackOrderChanged()

        ' any window that can change the order of the tracks
        ' will cause this event to occur, the main list needs
        ' to be updated as does the options list so that positions
        ' are right. the graphics need to be updated not because
        ' the information is out of step with the reality but because
        ' the superimposition between overlapping segments may
        ' cause some segments to be hidden from view or to be
        ' invisible

        UpdateTrackLists(False)
        UpdateTrackAbilities()

        ViewsChanged()

    End Sub

    Private Sub TrackSingleColorsChanged()

        ' when the color associated with a track changes
        ' and the track coloring is uniform across all
        ' track tracks (and segments) then all the colors
        ' need to be updated

        UpdateTrackLists(False)
        SetTrackSegmentColors()

        ViewsChanged()

    End Sub

    Private Sub ActiveTrackChanged()

        ' when something causes the 'active' track to change,
        ' the information and graphics need to be re-built
        ' for that change

        UpdateTrackAbilities()
        UpdatePlaybackControls()
        CancelSelection(False)
        GenerateInformation(False)

        ViewsChanged()

    End Sub

    ''' <summary>
    ''' This omits the CancelSelection call that ActiveTrackChanged makes, because the selection
    ''' change arrives together with this event.
    ''' </summary>
    Private Sub ActiveTrackAndPointSelectionChanged()

        ' when the active track changes this now also
        ' automatically causes the point selection to
        ' be 'cancelled'. therefore, this is a special
        ' event which handles changed to the two at
        ' the same time

        UpdateTrackAbilities()
        UpdatePlaybackControls()
        GenerateInformation(False)

        ViewsChanged()

    End Sub

    Private Sub TrackCheckingChanged()

        ' part of a set of events caused by a change to the
        ' displayed status of a track. this level allows
        ' individual TRACKS of multiple track files to be enabled
        ' or disabled. therefore the option boxes need updating,
        ' the time ranges and graph orientations may change, and
        ' therefore the graphics

        UpdateTrackAbilities()
        UpdatePlaybackControls()

        ViewsChanged()

    End Sub

    Private Sub TrackPointsDeleted()

        ' as the points being displayed are actually just
        ' calculated from the original data (including
        ' distance and time from the start) the deletion
        ' or creation of points causes the ranges to
        ' be recalculated and the graphics redrawn.
        ' however, the information box ranges aren't
        ' altered and therefore just need to be redrawn

        ' this basic event doesn't contain information
        ' as to which track was altered or which part
        ' of the track was deleted (if only part was
        ' deleted). all modes will simply react the same
        ' way in this case

        CalculateRanges(False)
        SetTrackSegmentColors()
        Calibrate(False, True, False)
        UpdatePlaybackControls()
        GenerateInformation(False)

        ViewsChanged()

    End Sub

    Public Sub TrackGraphColorsChanged()

        ' whenever the color or width of the track view
        ' changes then the points and marker colors need to
        ' be recalculated. the graphics and marker boxes
        ' on the graph need to be redrawn and the lists
        ' redrawn if in Graph Color mode

        SetTrackSegmentColors()

        ViewsChanged()

    End Sub

    Private Sub MeasurementsChanged()

        ' the track information has been altered. the segment
        ' colors are recalculated and the views redrawn

        SetTrackSegmentColors()

        ViewsChanged()

    End Sub


    Private Sub CalibrationChanged()

        ' the calibration has changed and the bitmaps, tracks and labels need
        ' to be moved (recalculated) without having to redraw all the layers

        Calibrate(False, False, True)

        MapViewChanged()

    End Sub

    Private Sub PlaybackSequenceChanged()

        ' the set of tracks to be viewed by the playback controls
        ' have changed. the playback button in the main menu needs
        ' to be enabled or disabled along with any other controls

        UpdatePlaybackControls()

        ViewsChanged()

    End Sub

    Private Sub LapPointsChanged()

        ' the lap points used for dispalying segment information
        ' has been edited and can now be displayed. the graphics
        ' are unaffected, just the information, the tool text boxes
        ' and track view

        GenerateInformation(False)

        ViewsChanged()

    End Sub

    Private Sub PointSelectionChanged()

        ' when a point is slected or deselected by the user
        ' it is represented on the MAP and GRAPH by the
        ' intersecting lines which point to the circle which
        ' represents that point. the INFORMATION tool box is
        ' also used to display information about the selected
        ' point. all this is affected by this one event. the
        ' points are always limited to the current active
        ' track only. therefore, when the active track changes
        ' it is automatically deselected. this also generates
        ' this event

        GenerateInformation(True)
        ' Only this handler passes True to GenerateInformation. It also draws and renders at once
        ' through UpdateUpperLayers instead of queuing a delayed redraw.
        UpdateUpperLayers(True, True)

    End Sub

    Private Sub MeasuringChanged()

        ' handles changed to the start and end points selected
        ' by the user in the measure point tool and initiates
        ' display of those points on the MAP and GRAPH and also
        ' the calculating of the displacement in real world units

        UpdateMeasuringForm(True)
        ' Measuring points are redrawn on the map only. The graph is neither rebuilt nor rendered.
        UpdateUpperLayers(True, False)

    End Sub

    Public Sub FeaturesChanged()

        ' event fired by a change to the selected and available
        ' views. if the MAP and GRAPH are visible then they are
        ' updated

        ViewsChanged()

    End Sub

    ' Drawing Updates

    Private Sub ViewsChanged()

        ' all visible views have changed, both MAP and GRAPH need updating

        If Not IsNothing(MapView) Then MapView.DelayDrawPicture()
        ' The IsNothing checks let these handlers run before either view has been created.
        If Not IsNothing(GraphView) Then GraphView.DelayDrawPicture()

    End Sub

    Private Sub MapViewChanged()

        ' just the MAP portion of the display needs to be redrawn

        If Not IsNothing(MapView) Then MapView.DelayDrawPicture()

    End Sub

    Private Sub GraphViewChanged()

        ' just the GRAPH portion of the display needs to be redrawn

        If Not IsNothing(GraphView) Then GraphView.DelayDrawPicture()

    End Sub

    ''' <summary>
    ''' Both images are built before either is rendered. There is no IsNothing check here, so a view
    ''' must exist whenever its flag is True.
    ''' </summary>
    Private Sub UpdateUpperLayers(ByRef Map As Boolean, ByRef Graph As Boolean)

        ' only the MAP and/or the GRAPH portion of the display needs to be redrawn
        ' this differs from DELAYEDDRAWPICTURE in that the images is built fresh
        ' each time increasing the load just a little. this would occur ever time the
        ' MAP was scrolled if the MAP is deemed essential

        If Map Then
            DrawImage(MapView.ImageDestination, True)
        End If

        If Graph Then
            DrawGraph(GraphView.ImageDestination)
        End If

        ' render them, Map first, Graph last doesn't flash.
        If Map Then MapView.Render()
        If Graph Then GraphView.Render()

    End Sub

#End Region

End Class
