' Draws the map overlays (the selected range of track points, the measuring line and feature
' markers) and the graph panel (value profile, lap bars, selection band and axis labels with grid
' lines), and turns mouse positions into track, graph, calibration or circle hits. The selection
' is kept in PointDown and PointUp on ActiveTrack, with -1 meaning nothing is selected.
' SelectionDown sets both ends and SelectionMove then moves only PointUp. DrawGraph stores
' GraphLength, which LabelAxis and FindGraphPoint then read, so the graph must have been drawn
' before graph clicks resolve correctly. StartMeasuring, StopMeasuring and
' RemoveLastMeasuringPoint manage the MeasuringPoints list that DrawMeasuringLine renders and that
' UpdateMeasuringForm reflects in the measuring tool window.
Imports System.Math

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Drawing"

    ''' <summary>
    ''' Marks every point between PointDown and PointUp, in either order, mapping track coordinates
    ''' to the screen as value times zoom minus the pan offset. With full opacity each marker is
    ''' drawn directly. Otherwise all ellipses go into one winding-mode path that is painted once,
    ''' so overlapping translucent markers are filled as a single area instead of building up.
    ''' </summary>
    Private Sub DrawTrackPoints(ByRef ImageDestination As ImageDestinationStructure)
        Dim GraphicsPath As Drawing2D.GraphicsPath = Nothing

        If PointDown = -1 Then Exit Sub

        Dim Point As Integer
        Dim PrevX As Single, PrevY As Single
        Dim X As Single, Y As Single

        Dim DrawPointOnScreen As Boolean = (Display.TrackPoint.Opacity = 255)
        If Not DrawPointOnScreen Then GraphicsPath = New Drawing2D.GraphicsPath(Drawing2D.FillMode.Winding)

        ' Starting at Single.MinValue guarantees that the first point in the range is always
        ' drawn.
        PrevX = Single.MinValue
        PrevY = Single.MinValue

        With Track(ActiveTrack)
            For Point = Min(PointDown, PointUp) To Max(PointDown, PointUp)
                X = CSng(.TrackXY(Point).X) * ImageDestination.ZoomFactor - ImageDestination.PicX
                Y = CSng(.TrackXY(Point).Y) * ImageDestination.ZoomFactor - ImageDestination.PicY
                ' A point is skipped only when it is within 0.1 pixel of the last drawn point on
                ' both axes. For example, at zoom 0.01 two points 5 units apart land 0.05 px
                ' apart, so the second one is not drawn again.
                If Abs(X - PrevX) >= 0.1 Or Abs(Y - PrevY) >= 0.1 Then
                    If DrawPointOnScreen Then
                        DrawFeatureOnScreen(ImageDestination, X, Y, Display.TrackPoint, "", True)
                    Else
                        GraphicsPath.AddEllipse(X - Display.TrackPoint.Size / 2, Y - Display.TrackPoint.Size / 2, Display.TrackPoint.Size, Display.TrackPoint.Size)
                    End If

                    PrevX = X
                    PrevY = Y
                End If
            Next
        End With

        If Not DrawPointOnScreen Then
            ' A width of 0 means a filled marker, and any other width means an outline drawn with
            ' a pen of that width. DrawFeatureOnScreenWithColor follows the same convention.
            If Display.TrackPoint.Width = 0 Then
                ImageDestination.Graphics.FillPath(New SolidBrush(Display.TrackPoint.Color), GraphicsPath)
            Else
                ImageDestination.Graphics.DrawPath(New Pen(Display.TrackPoint.Color, Display.TrackPoint.Width), GraphicsPath)
            End If

            GraphicsPath.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Maps each stored measuring point from image to screen coordinates and drops a point only
    ''' when it equals the previous kept one. A single remaining point becomes a dot as wide as the
    ''' line, and two or more become a polyline with round caps and joins.
    ''' </summary>
    Private Sub DrawMeasuringLine(ByRef ImageDestination As ImageDestinationStructure)
        If IsNothing(MeasuringPoints) Then Exit Sub
        If MeasuringPoints.Count = 0 Then Exit Sub

        Dim X As Single, Y As Single, Point As PointF
        Dim PrevPoint As PointF

        Dim ScreenPoints As New List(Of PointF)
        For Each Point In MeasuringPoints
            X = Point.X * ImageDestination.ZoomFactor - ImageDestination.PicX
            Y = Point.Y * ImageDestination.ZoomFactor - ImageDestination.PicY

            Point = New PointF(X, Y)
            ' On the first pass PrevPoint is unset, but the Count = 0 test adds the point
            ' regardless. Clicking the same spot twice in a row therefore adds only one screen
            ' point.
            If ScreenPoints.Count = 0 Or Point <> PrevPoint Then
                ScreenPoints.Add(Point)
                PrevPoint = Point
            End If
        Next

        ' DrawLines needs at least two points, so a lone distinct point is filled as a circle
        ' instead.
        If ScreenPoints.Count = 1 Then
            ImageDestination.Graphics.FillEllipse(New SolidBrush(Display.MeasuringLine.Color), ScreenPoints(0).X - Display.MeasuringLine.Width / 2, ScreenPoints(0).Y - Display.MeasuringLine.Width / 2, Display.MeasuringLine.Width, Display.MeasuringLine.Width)
        Else
            Dim FreehandPen As New Pen(Display.MeasuringLine.Color, Display.MeasuringLine.Width)
            FreehandPen.EndCap = Drawing2D.LineCap.Round
            FreehandPen.LineJoin = Drawing2D.LineJoin.Round
            FreehandPen.StartCap = Drawing2D.LineCap.Round
            ImageDestination.Graphics.DrawLines(FreehandPen, ScreenPoints.ToArray)
            FreehandPen.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Takes image coordinates and converts them to screen coordinates with the destination's zoom
    ''' and pan, while DrawFeatureOnScreen expects coordinates that are already on screen. Both draw
    ''' in the feature's own color.
    ''' </summary>
    Public Sub DrawFeature(ByRef ImageDestination As ImageDestinationStructure, ByVal x As Single, ByVal y As Single, ByRef Feature As Feature, ByRef FeatureText As String, ByRef InUse As Boolean)
        DrawFeatureOnScreenWithColor(ImageDestination, x * ImageDestination.ZoomFactor - ImageDestination.PicX, y * ImageDestination.ZoomFactor - ImageDestination.PicY, Feature, Feature.Color, FeatureText, InUse)
    End Sub

    Private Sub DrawFeatureOnScreen(ByRef ImageDestination As ImageDestinationStructure, ByVal x As Single, ByVal y As Single, ByRef Feature As Feature, ByRef FeatureText As String, ByRef InUse As Boolean)
        DrawFeatureOnScreenWithColor(ImageDestination, x, y, Feature, Feature.Color, FeatureText, InUse)
    End Sub

    ''' <summary>
    ''' Draws a circle of diameter Size centered on x, y: filled when Width is 0, outlined
    ''' otherwise. When InUse is false, an X is drawn across the circle's bounding box. The label,
    ''' if enabled, is placed at the box's lower-right corner. The pen and brush are created per
    ''' call and disposed at the end.
    ''' </summary>
    Private Sub DrawFeatureOnScreenWithColor(ByRef ImageDestination As ImageDestinationStructure, ByVal x As Single, ByVal y As Single, ByRef Feature As Feature, ByRef FeatureColor As Color, ByRef FeatureText As String, ByRef InUse As Boolean)
        With Feature
            Dim FeatureBrush As New SolidBrush(FeatureColor)
            Dim FeaturePen As New Pen(FeatureColor, .Width)
            If .Width = 0 Then
                ImageDestination.Graphics.FillEllipse(FeatureBrush, x - .Size / 2, y - .Size / 2, .Size, .Size)
            Else
                ImageDestination.Graphics.DrawEllipse(FeaturePen, x - .Size / 2, y - .Size / 2, .Size, .Size)
            End If

            If Not InUse Then
                ImageDestination.Graphics.DrawLine(FeaturePen, x - .Size / 2, y - .Size / 2, x + .Size / 2, y + .Size / 2)
                ImageDestination.Graphics.DrawLine(FeaturePen, x - .Size / 2, y + .Size / 2, x + .Size / 2, y - .Size / 2)
            End If

            If .Labels Then ImageDestination.Graphics.DrawString(FeatureText, FeatureTextFont, FeatureBrush, x + .Size / 2, y + .Size / 2)
            FeaturePen.Dispose()
            FeatureBrush.Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Longitude is passed before latitude, so it takes the x-like position in the transform.
    ''' ConvertPointToPosition uses the same order in reverse.
    ''' </summary>
    Public Sub ConvertPositionToPoint(ByRef Latitude As Double, ByRef Longitude As Double, ByRef X As Double, ByRef Y As Double)
        WeightCalibration.TransformPoint(Longitude, Latitude, X, Y)
    End Sub

    Public Sub ConvertPointToPosition(ByRef X As Double, ByRef Y As Double, ByRef Latitude As Double, ByRef Longitude As Double)
        WeightCalibration.UntransformPoint(X, Y, Longitude, Latitude)
    End Sub

    ''' <summary>
    ''' Renders the whole graph panel. The x axis covers elapsed time or distance up to the last
    ''' point, which is stored in GraphLength. A point's x is Left + value / GraphLength * Width *
    ''' zoom - PicX: with length 1000, value 250, width 400, zoom 2 and PicX 100, x is Left + 100.
    ''' The value profile is built as a polygon and filled with a vertical color gradient. Lap bars,
    ''' the selection band and both axes are drawn over it.
    ''' </summary>
    Private Sub DrawGraph(ByRef ImageDestination As ImageDestinationStructure)
        Dim Pen As New Pen(Display.GraphLapBar.Color, Display.GraphLapBar.Width)

        With ImageDestination.Graphics
            .Clear(Color.FromArgb(255, 255, 255, 255))

            ' These exits come after Clear, so an empty plotting area or a missing track still
            ' leaves a white panel.
            If PlottingArea.Width <= 0 Or PlottingArea.Height <= 0 Then Exit Sub
            If ActiveTrack = -1 Then Exit Sub

            .FillRectangle(New SolidBrush(Display.GraphBackground.Color), PlottingArea)

            Dim Low As Double, High As Double
            Low = GraphRange.GraphLow
            High = GraphRange.GraphHigh

            Dim ActivePointLow As Integer, ActivePointHigh As Integer
            Dim RangeLow As Double, RangeHigh As Double
            Dim PointX As Single
            Dim ValueRange As Double
            Dim ValueRangeValid As Boolean
            ValueRange = GraphRange.GraphRange
            ' The value profile and y axis appear only when the range is valid and the measurement
            ' is not Track.
            ValueRangeValid = GraphRange.GraphRangeValid And GraphMeasurement <> MeasurementEnum.Track

            Dim Measurement As Double, MeasurementValue As Double, MeasurementX As Single, MeasurementY As Single
            Dim GraphPath As List(Of PointF)
            With Track(ActiveTrack)
                Select Case SelectedGraphType
                    ' GraphLength is form state that LabelAxis and FindGraphPoint read later, so
                    ' it has to be set here before either of them runs.
                    Case GraphTypeEnum.Time : GraphLength = .TrackPointArray(.TrackPoints - 1).ElapsedTime
                    Case GraphTypeEnum.Distance : GraphLength = .TrackPointArray(.TrackPoints - 1).Distance
                End Select

                GraphPath = New List(Of PointF)

                Dim Lap As Integer = 0
                Dim Point As Integer
                For Point = 0 To .TrackPoints - 1
                    Select Case SelectedGraphType
                        Case GraphTypeEnum.Time : Measurement = .TrackPointArray(Point).ElapsedTime
                        Case GraphTypeEnum.Distance : Measurement = .TrackPointArray(Point).Distance
                    End Select
                    MeasurementX = PlottingArea.Left + Measurement / GraphLength * PlottingArea.Width * ImageDestination.ZoomFactor - ImageDestination.PicX

                    If ValueRangeValid Then
                        Select Case GraphMeasurement
                            Case MeasurementEnum.Track : MeasurementValue = ActiveTrack
                            ' Segment speeds belong between point i and i+1, so they are plotted
                            ' as steps. At each interior point, the new x is first added at the
                            ' previous y, then again at the new value. For segment speeds 3 and 5,
                            ' the path runs (x0,3), (x1,3), (x1,5), (x2,5). The last point has no
                            ' segment, so it keeps the previous speed.
                            Case MeasurementEnum.Speed
                                If Point <> 0 And Point <> .TrackPoints - 1 Then
                                    GraphPath.Add(New PointF(MeasurementX, MeasurementY))
                                End If

                                If Point <> .TrackPoints - 1 Then
                                    MeasurementValue = .TrackSegment(Point).Speed
                                End If
                            Case MeasurementEnum.PointSpeed
                                MeasurementValue = .TrackPointArray(Point).Speed
                            Case MeasurementEnum.Elevation
                                MeasurementValue = .TrackPointArray(Point).Elevation
                            Case MeasurementEnum.HeartRate
                                MeasurementValue = .TrackPointArray(Point).HeartRate
                        End Select

                        ' Low sits on the bottom edge and Low + ValueRange on the top edge. With
                        ' Low 100, range 50 and height 200, a value of 125 lands 100 px above
                        ' Bottom.
                        MeasurementY = PlottingArea.Bottom - (MeasurementValue - Low) / ValueRange * PlottingArea.Height
                        GraphPath.Add(New PointF(MeasurementX, MeasurementY))
                    End If

                    ' Lap counts every lap point, including those scrolled out of view, so lap
                    ' numbers stay the same while zooming and panning. A lap point at index 0 is
                    ' labeled S and one at the last index F.
                    If .TrackPointArray(Point).IsLapPoint Then
                        If MeasurementX >= PlottingArea.Left And MeasurementX <= PlottingArea.Right Then
                            ImageDestination.Graphics.DrawLine(Pen, MeasurementX, PlottingArea.Top, MeasurementX, PlottingArea.Bottom)

                            Dim ActiveText As String
                            Select Case Point
                                Case 0 : ActiveText = "S"
                                Case .TrackPoints - 1 : ActiveText = "F"
                                Case Else : ActiveText = Lap.ToString
                            End Select
                            Dim ActiveSignSize As SizeF = ImageDestination.Graphics.MeasureString(ActiveText, GraphTextFont)
                            ' Labels are centered on the bar in the strip above the plotting area.
                            ' FindGraphPoint treats clicks in that strip as lap-only searches.
                            ImageDestination.Graphics.DrawString(ActiveText, GraphTextFont, GraphTextBrush, MeasurementX - ActiveSignSize.Width / 2, PlottingArea.Top - ActiveSignSize.Height)
                        End If

                        Lap += 1
                    End If
                Next

                ' Two bottom corners close the outline so that FillPolygon fills the area under
                ' the curve.
                If ValueRangeValid Then
                    GraphPath.Add(New PointF(PlottingArea.Left + PlottingArea.Width * ImageDestination.ZoomFactor - ImageDestination.PicX, PlottingArea.Bottom))
                    GraphPath.Add(New PointF(PlottingArea.Left, PlottingArea.Bottom))
                End If

                ' Clipping keeps the selection band and the gradient fill inside the plotting area
                ' when zoomed or panned.
                ImageDestination.Graphics.SetClip(PlottingArea)

                If PointDown <> -1 Then
                    ActivePointLow = Min(PointDown, PointUp)
                    ActivePointHigh = Max(PointDown, PointUp)
                    Select Case SelectedGraphType
                        Case GraphTypeEnum.Time : RangeLow = .TrackPointArray(ActivePointLow).ElapsedTime : RangeHigh = .TrackPointArray(ActivePointHigh).ElapsedTime
                        Case GraphTypeEnum.Distance : RangeLow = .TrackPointArray(ActivePointLow).Distance : RangeHigh = .TrackPointArray(ActivePointHigh).Distance
                    End Select

                    PointX = PlottingArea.Left + RangeLow / GraphLength * PlottingArea.Width * ImageDestination.ZoomFactor - ImageDestination.PicX
                    MeasurementX = PlottingArea.Left + RangeHigh / GraphLength * PlottingArea.Width * ImageDestination.ZoomFactor - ImageDestination.PicX

                    ' A one-point selection gives equal edges, so the band is widened to 1 px to
                    ' stay visible.
                    If PointX = MeasurementX Then
                        PointX -= 0.5
                        MeasurementX += 0.5
                    End If

                    ImageDestination.Graphics.FillRectangle(New SolidBrush(Display.GraphSelection.Color), PointX, PlottingArea.Top, MeasurementX - PointX, PlottingArea.Height)
                End If
            End With

            ' Gradient stops are spread evenly over GraphRange.ValueRange starting at ValueLow,
            ' and their positions are normalized by the displayed range. With three colors,
            ' ValueLow 100, ValueRange 60, Low 90 and a displayed range of 80, the positions are
            ' 0.125, 0.5 and 0.875. Extra stops at 0 and 1 repeat the end colors, because a blend
            ' must start at 0 and end at 1.
            If ValueRangeValid Then
                Dim NumberOfColors As Integer = Display.TrackGraphColors.Count - 1
                Dim ColorStep As Double = GraphRange.ValueRange / NumberOfColors
                Dim ColorBlend As New Drawing2D.ColorBlend(NumberOfColors + 2)
                With ColorBlend
                    ' ReDim takes an upper bound, so both arrays get NumberOfColors + 3 entries:
                    ' the two end stops plus all of the palette.
                    ReDim .Colors(NumberOfColors + 2)
                    ReDim .Positions(NumberOfColors + 2)

                    .Colors(0) = Display.TrackGraphColors(0)
                    .Colors(NumberOfColors + 2) = Display.TrackGraphColors(NumberOfColors)
                    .Positions(0) = 0.0
                    .Positions(NumberOfColors + 2) = 1.0
                    For i As Integer = 0 To NumberOfColors
                        .Colors(i + 1) = Display.TrackGraphColors(i)
                        .Positions(i + 1) = (GraphRange.ValueLow + ColorStep * i - Low) / ValueRange
                    Next
                End With

                ' The brush runs from the bottom of the plotting area up to its top, so blend
                ' position 0 matches Low. The transparent end colors are replaced by
                ' InterpolationColors.
                Dim GraphBrush As New Drawing2D.LinearGradientBrush(New PointF(0, PlottingArea.Bottom), New PointF(0, PlottingArea.Top), Color.FromArgb(0, 0, 0, 0), Color.FromArgb(0, 0, 0, 0))
                GraphBrush.InterpolationColors = ColorBlend
                GraphBrush.WrapMode = Drawing2D.WrapMode.TileFlipXY
                .FillPolygon(GraphBrush, GraphPath.ToArray)

                GraphBrush.Dispose()
            End If

            .ResetClip()

            Dim GridLines As New Drawing2D.GraphicsPath

            ' Converts the pan offset back to the data range currently visible on the x axis. The
            ' left edge is PicX / zoom / Width * GraphLength, and the right edge is one plotting
            ' width further.
            MeasurementX = GraphView.PicX / ImageDestination.ZoomFactor
            PointX = (GraphView.PicX + PlottingArea.Width) / ImageDestination.ZoomFactor

            LabelAxis(ImageDestination, GridLines, AxisEnum.XAxis, PlottingArea.Width, MeasurementX / PlottingArea.Width * GraphLength, PointX / PlottingArea.Width * GraphLength, SelectedGraphType = GraphTypeEnum.Time)

            If ValueRangeValid Then
                Select Case GraphMeasurement
                    Case MeasurementEnum.Track : LabelAxis(ImageDestination, GridLines, AxisEnum.YAxis, PlottingArea.Height, Low + 1, High + 1, False)
                    ' Speed labels are scaled by 3.6 and Track labels shifted by one. Only the
                    ' label values change, while the plotted y positions stay in the unscaled
                    ' units.
                    Case MeasurementEnum.Speed, MeasurementEnum.PointSpeed : LabelAxis(ImageDestination, GridLines, AxisEnum.YAxis, PlottingArea.Height, Low * 3.6, High * 3.6, False)
                    Case MeasurementEnum.Elevation, MeasurementEnum.HeartRate : LabelAxis(ImageDestination, GridLines, AxisEnum.YAxis, PlottingArea.Height, Low, High, False)
                End Select
            End If

            ' Grid lines are clipped to the plotting area and drawn after the fill so they appear
            ' on top. The axis labels already drawn outside the area are unaffected.
            .SetClip(PlottingArea)
            .DrawPath(New Pen(Display.GraphGridLine.Color, Display.GraphGridLine.Width), GridLines)
            .ResetClip()

            GridLines.Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Decides how many labels fit by measuring a sample label: Fix(axis length / text size). It
    ''' rounds the resulting step with FindNiceStep or FindNiceTimeStep, starts at the first
    ''' multiple at or above Low, and adds one grid line and label per step until High. For example,
    ''' a 400 px axis with 50 px labels gives 8 steps. A range of 0 to 1000 then gives 125, which
    ''' rounds to 200, so ticks fall at 0, 200, …, 1000.
    ''' </summary>
    Private Sub LabelAxis(ByRef ImageDestination As ImageDestinationStructure, ByRef GridLines As Drawing2D.GraphicsPath, ByRef Axis As AxisEnum, ByRef AxisLength As Integer, ByRef Low As Double, ByRef High As Double, ByRef TimeUnits As Boolean)
        Dim GraphStepPos As Double, GraphStepSize As Double, GraphString As String
        Dim TextSize As Integer, GraphSteps As Integer
        Dim baseDate As Date
        Dim SegmentRange As Double = High - Low
        If SegmentRange <= 0 Then Exit Sub

        If TimeUnits Then
            If GraphTimeOfDay Then
                baseDate = Track(ActiveTrack).StartTime
                GraphString = New Date(863990000000).ToLongTimeString
            Else
                GraphString = TimeSpan.FromSeconds(Math.Round(GraphLength)).ToString
            End If
        Else
            GraphString = Math.Round(GraphLength).ToString
        End If
        ' The leading "0" widens the sample by one digit, which leaves a margin between
        ' neighboring labels.
        GraphString = "0" + GraphString

        Select Case Axis
            Case AxisEnum.XAxis : TextSize = ImageDestination.Graphics.MeasureString(GraphString, GraphTextFont).Width
            Case AxisEnum.YAxis : TextSize = ImageDestination.Graphics.MeasureString(GraphString, GraphTextFont).Height
        End Select

        GraphSteps = Fix(AxisLength / TextSize)
        If GraphSteps <= 0 Then Exit Sub

        GraphStepSize = SegmentRange / GraphSteps
        If TimeUnits Then
            GraphStepSize = FindNiceTimeStep(GraphStepSize)
        Else
            GraphStepSize = FindNiceStep(GraphStepSize)
        End If

        If TimeUnits And GraphTimeOfDay Then
            ' In time-of-day mode, ticks fall on round clock times. For a start at 36450 s after
            ' midnight, Low 0 and step 600, Ceiling(36450/600) = 61, so 61*600 - 36450 = 150 puts
            ' the first tick 150 s into the track.
            GraphStepPos = Math.Ceiling(((baseDate.TimeOfDay.TotalSeconds + Low) / GraphStepSize)) * GraphStepSize - baseDate.TimeOfDay.TotalSeconds
        Else
            GraphStepPos = Math.Ceiling(Low / GraphStepSize) * GraphStepSize
        End If

        Dim PointX As Single, PointY As Single
        While GraphStepPos <= High
            If TimeUnits Then
                If GraphTimeOfDay Then
                    GraphString = baseDate.AddSeconds(GraphStepPos).ToLongTimeString
                Else
                    GraphString = TimeSpan.FromSeconds(GraphStepPos).ToString
                End If
            Else
                GraphString = GraphStepPos.ToString
            End If

            Select Case Axis
                Case AxisEnum.XAxis
                    ' X ticks use the same mapping as the plotted points, with labels centered
                    ' under the bottom edge.
                    PointX = PlottingArea.Left + GraphStepPos / GraphLength * PlottingArea.Width * ImageDestination.ZoomFactor - ImageDestination.PicX
                    GridLines.StartFigure()
                    GridLines.AddLine(PointX, PlottingArea.Top, PointX, PlottingArea.Bottom)
                    PointX -= ImageDestination.Graphics.MeasureString(GraphString, GraphTextFont).Width / 2
                    PointY = PlottingArea.Bottom
                    ImageDestination.Graphics.DrawString(GraphString, GraphTextFont, GraphTextBrush, PointX, PointY)
                Case AxisEnum.YAxis
                    ' Y ticks are placed with the Low and range passed in, so scaled speed labels
                    ' stay aligned with their grid lines. Labels are right-aligned against the
                    ' left edge and vertically centered on the line.
                    PointY = PlottingArea.Bottom - (GraphStepPos - Low) / SegmentRange * PlottingArea.Height
                    GridLines.StartFigure()
                    GridLines.AddLine(PlottingArea.Left, PointY, PlottingArea.Right, PointY)
                    PointX = PlottingArea.Left - ImageDestination.Graphics.MeasureString(GraphString, GraphTextFont).Width
                    PointY -= ImageDestination.Graphics.MeasureString(GraphString, GraphTextFont).Height / 2
                    ImageDestination.Graphics.DrawString(GraphString, GraphTextFont, GraphTextBrush, PointX, PointY)
            End Select

            GraphStepPos += GraphStepSize
        End While
    End Sub

    ''' <summary>
    ''' Steps below 1 become 1, so fractional labels never occur. Otherwise Raster is the largest
    ''' power of ten not above MinStep, and the result is the first of 1, 2, 2.5, 5 and 10 times
    ''' Raster that is a whole number and at least MinStep. For example, 3.7 gives 5 (2.5 is skipped
    ''' as fractional), 130 gives 200 and 240 gives 250.
    ''' </summary>
    Private Function FindNiceStep(ByRef MinStep As Double) As Double
        If MinStep < 1 Then
            FindNiceStep = 1
        Else
            Dim Raster As Double = 10 ^ (Int(Math.Log10(MinStep)))
            Dim StepMultiplier As Double, MultipliedStep As Double
            Dim StepMultipliers() As Double = {1, 2, 2.5, 5, 10}
            For Each StepMultiplier In StepMultipliers
                MultipliedStep = StepMultiplier * Raster
                If MultipliedStep = Fix(MultipliedStep) Then
                    If MultipliedStep >= MinStep Then Exit For
                End If
            Next

            FindNiceStep = MultipliedStep
        End If
    End Function

    ''' <summary>
    ''' Works in seconds: whole seconds below a minute, minute multiples below an hour (including
    ''' 150 s), and hour divisors below a day. Longer steps become a FindNiceStep number of days.
    ''' For example, 100 s gives 120 s and 5000 s gives 7200 s. The last candidate in each table
    ''' equals the next tier's lower limit, so a large-enough candidate always exists.
    ''' </summary>
    Private Function FindNiceTimeStep(ByRef MinStep As Double) As Double
        Dim StepMultiplier As Double, Raster As Double, MultipliedStep As Double
        Dim StepMultipliers() As Double

        If MinStep < 60 Then
            StepMultipliers = {1, 2, 5, 10, 15, 20, 30, 60}
            Raster = 1
        ElseIf MinStep < 60 * 60 Then
            StepMultipliers = {1, 2, 2.5, 5, 10, 15, 20, 30, 60}
            Raster = 60
        ElseIf MinStep < 60 * 60 * 24 Then
            StepMultipliers = {1, 2, 3, 4, 6, 8, 12, 24}
            Raster = 60 * 60
        Else
            Return FindNiceStep(MinStep / (60 * 60 * 24)) * (60 * 60 * 24)
        End If

        For Each StepMultiplier In StepMultipliers
            MultipliedStep = StepMultiplier * Raster
            If MultipliedStep >= MinStep Then Exit For
        Next

        Return MultipliedStep
    End Function

#End Region

    ''' <summary>
    ''' Starts a new selection as a single point. A map click is converted from screen to image
    ''' coordinates through the map's pan and zoom. A graph click uses panel pixels. If the hit lies
    ''' on another track, that track is activated and both the track and the selection change are
    ''' reported. Otherwise only the selection change is reported.
    ''' </summary>
    Private Sub SelectionDown(ByRef ScreenPoint As Point)
        Dim TrackNumber As Integer = ActiveTrack

        Dim PointX As Single, PointY As Single

        If MouseWithinMap(ScreenPoint) Then
            'If the mouse clicked in the image window (the Splitter 1 panel)...
            PointX = (MapView.PicX + picMain.PointToClient(ScreenPoint).X) / MapView.ZoomFactor
            PointY = (MapView.PicY + picMain.PointToClient(ScreenPoint).Y) / MapView.ZoomFactor
            ' Holding Control limits the search to the current track. Without it, every clickable
            ' track is searched and TrackNumber may change.
            FindClosestPoint(PointX, PointY, TrackNumber, PointDown, KeyBeingPressed(Keys.Control))
        Else
            '...otherwise the mouse clicked in the graph window (the Splitter 2 panel...)
            PointX = picGraph.PointToClient(ScreenPoint).X
            PointY = picGraph.PointToClient(ScreenPoint).Y
            FindGraphPoint(PointX, PointY, PointDown)
        End If
        PointUp = PointDown

        If TrackNumber = ActiveTrack Then
            PointSelectionChanged()
        Else
            ActivateTrack(TrackNumber, False)
            ActiveTrackAndPointSelectionChanged()
        End If
    End Sub

    ''' <summary>
    ''' Moves only PointUp, while PointDown stays as the anchor. Map searches are always limited to
    ''' the current track, so dragging never switches tracks. Nothing happens until SelectionDown
    ''' has set PointDown.
    ''' </summary>
    Private Sub SelectionMove(ByRef ScreenPoint As Point)
        If PointDown = -1 Then Exit Sub

        Dim TrackNumber As Integer = ActiveTrack

        Dim PointX As Single, PointY As Single

        If MouseWithinMap(ScreenPoint) Then
            'If the mouse clicked in the image window (the Splitter 1 panel)...
            PointX = (MapView.PicX + picMain.PointToClient(ScreenPoint).X) / MapView.ZoomFactor
            PointY = (MapView.PicY + picMain.PointToClient(ScreenPoint).Y) / MapView.ZoomFactor
            FindClosestPoint(PointX, PointY, TrackNumber, PointUp, True)
        Else
            '...otherwise the mouse clicked in the graph window (the Splitter 2 panel...)
            PointX = picGraph.PointToClient(ScreenPoint).X
            PointY = picGraph.PointToClient(ScreenPoint).Y
            FindGraphPoint(PointX, PointY, PointUp)
        End If

        PointSelectionChanged()
    End Sub

    ''' <summary>
    ''' Uses squared distances in image coordinates. Lap points take priority: once one lies within
    ''' half its marker's size plus pen width, converted to image units (size 10, width 2 at zoom 2
    ''' gives radius 3 and limit 9), the best distance resets and only lap points compete from then
    ''' on, even on later tracks. Without such a hit, the plain nearest point wins. PointNumber is
    ''' set to -1 before the search, and TrackNumber changes only when a point is found.
    ''' </summary>
    Private Sub FindClosestPoint(ByRef ClickX As Single, ByRef ClickY As Single, ByRef TrackNumber As Integer, ByRef PointNumber As Integer, ByRef SingleTrack As Boolean)
        Dim SearchTracks As List(Of Integer)
        If SingleTrack Then
            If TrackNumber < 0 Or TrackNumber >= Tracks Then Exit Sub
            SearchTracks = New List(Of Integer) From {TrackNumber}
        Else
            SearchTracks = ClickableTracks
        End If

        PointNumber = -1

        Dim LapPointFound As Boolean = False

        Dim DistanceBetweenPoints As Single
        Dim DistanceToPointLimit As Single = Single.MaxValue
        Dim SearchPoint As Integer

        Dim ActiveFeature As Feature

        Dim CheckedTrack As Integer
        Dim SearchRange As Single
        For Each CheckedTrack In SearchTracks
            ActiveFeature = IIf(TrackConsideredChecked(CheckedTrack), Display.LapPointChecked, Display.LapPointUnchecked)
            SearchRange = ((ActiveFeature.Size + ActiveFeature.Width) / 2 / MapView.ZoomFactor) ^ 2
            With Track(CheckedTrack)
                For SearchPoint = 0 To .TrackPoints - 1
                    If LapPointFound = False Or .TrackPointArray(SearchPoint).IsLapPoint Then
                        DistanceBetweenPoints = (ClickX - .TrackXY(SearchPoint).X) ^ 2 + (ClickY - .TrackXY(SearchPoint).Y) ^ 2

                        If .TrackPointArray(SearchPoint).IsLapPoint Then
                            If LapPointFound = False And DistanceBetweenPoints <= SearchRange Then
                                LapPointFound = True
                                DistanceToPointLimit = Single.MaxValue
                            End If
                        End If

                        If DistanceBetweenPoints < DistanceToPointLimit Then
                            DistanceToPointLimit = DistanceBetweenPoints
                            TrackNumber = CheckedTrack
                            PointNumber = SearchPoint
                        End If
                    End If
                Next
            End With
        Next
    End Sub

    ''' <summary>
    ''' Compares only horizontal screen distance, using GraphView's zoom and pan and the GraphLength
    ''' from the last DrawGraph. A click above the plotting area searches lap points only. A click
    ''' within half the lap-bar width of a lap bar also switches to lap-only and restarts the
    ''' minimum. PointNumber is left unchanged when there is no active track.
    ''' </summary>
    Private Sub FindGraphPoint(ByRef ClickX As Single, ByRef ClickY As Single, ByRef PointNumber As Integer)
        If ActiveTrack = -1 Then Exit Sub

        Dim LapSearch As Boolean = ClickY < PlottingArea.Top

        Dim DistanceBetweenPoints, SearchRange As Double
        Dim DistanceToPointLimit As Double = Double.MaxValue
        Dim TrackNumber As Integer, SearchPoint As Integer

        Dim PointX As Double

        SearchRange = Display.GraphLapBar.Width / 2

        TrackNumber = ActiveTrack
        With Track(TrackNumber)
            For SearchPoint = 0 To .TrackPoints - 1
                If Not LapSearch Or .TrackPointArray(SearchPoint).IsLapPoint Then
                    Select Case SelectedGraphType
                        Case GraphTypeEnum.Time : PointX = .TrackPointArray(SearchPoint).ElapsedTime
                        Case GraphTypeEnum.Distance : PointX = .TrackPointArray(SearchPoint).Distance
                    End Select
                    PointX = PlottingArea.Left + PointX / GraphLength * PlottingArea.Width * GraphView.ZoomFactor - GraphView.PicX

                    DistanceBetweenPoints = Abs(ClickX - PointX)

                    If .TrackPointArray(SearchPoint).IsLapPoint Then
                        If Not LapSearch And DistanceBetweenPoints <= SearchRange Then
                            LapSearch = True
                            DistanceToPointLimit = Double.MaxValue
                        End If
                    End If

                    If DistanceBetweenPoints < DistanceToPointLimit Then
                        DistanceToPointLimit = DistanceBetweenPoints
                        PointNumber = SearchPoint
                    End If
                End If

            Next
        End With
    End Sub

    ''' <summary>
    ''' Returns the nearest calibration point whose center is within its marker radius, or -1 if
    ''' there is none. The threshold shrinks to each accepted distance, and with &lt;= an equally
    ''' near later point replaces an earlier one.
    ''' </summary>
    Private Function SelectedCalibration(ByRef ClickX As Single, ByRef ClickY As Single) As Integer
        Dim Distance As Single, SearchCalibrationPoint As Integer

        Dim MinimumSearchDistance As Single = (Display.CalibrationPoint.Size + Display.CalibrationPoint.Width) / 2 / MapView.ZoomFactor
        Dim MinimumSearchDistance2 As Single = MinimumSearchDistance ^ 2
        Dim PointNumber As Integer = -1

        For SearchCalibrationPoint = 0 To CalibrationPoints - 1
            Distance = (ClickX - Calibration(SearchCalibrationPoint).X) ^ 2 + (ClickY - Calibration(SearchCalibrationPoint).Y) ^ 2
            If Distance <= MinimumSearchDistance2 Then
                MinimumSearchDistance2 = Distance
                PointNumber = SearchCalibrationPoint
            End If
        Next
        Return PointNumber
    End Function

    ''' <summary>
    ''' Uses the same hit rule as SelectedCalibration, applied to the circle markers and their
    ''' display size.
    ''' </summary>
    Private Function SelectedCircle(ByRef ClickX As Single, ByRef ClickY As Single) As Integer
        Dim Distance As Single, SearchCircle As Integer

        Dim MinimumSearchDistance As Single = (Display.Circle.Size + Display.Circle.Width) / 2 / MapView.ZoomFactor
        Dim MinimumSearchDistance2 As Single = MinimumSearchDistance ^ 2
        Dim PointNumber As Integer = -1

        For SearchCircle = 0 To Circles - 1
            Distance = (ClickX - Circle(SearchCircle).X) ^ 2 + (ClickY - Circle(SearchCircle).Y) ^ 2
            If Distance <= MinimumSearchDistance2 Then
                MinimumSearchDistance2 = Distance
                PointNumber = SearchCircle
            End If
        Next
        Return PointNumber
    End Function

    ''' <summary>
    ''' When the graph panel is collapsed, every position counts as the map. Otherwise only the
    ''' vertical screen position is compared with the top of the graph panel.
    ''' </summary>
    Private Function MouseWithinMap(ByRef ScreenPoint As Point) As Boolean
        If SplitContainer2.Panel2Collapsed Then
            'The measure graph panel is not active; so the mouse can just pass...
            Return True   '...we're within our map, so stay in the map
        End If

        Return ScreenPoint.Y < SplitContainer2.Panel2.PointToScreen(New Point(0, 0)).Y
    End Function

    ''' <summary>
    ''' Calling StopMeasuring(False) first discards any previous list and updates the tool window
    ''' without raising MeasuringChanged. The new empty list is then announced once.
    ''' </summary>
    Public Sub StartMeasuring()
        StopMeasuring(False)

        Measuring = True
        MeasuringPoints = New List(Of PointF)

        MeasuringChanged()
    End Sub

    ''' <summary>
    ''' With ProcessChanges false, the only effect beyond clearing state is hiding the measuring
    ''' tool, because Measuring is already false.
    ''' </summary>
    Public Sub StopMeasuring(ByRef ProcessChanges As Boolean)
        Measuring = False
        MeasuringPoints = Nothing

        If ProcessChanges Then
            MeasuringChanged()
        Else
            UpdateMeasuringForm(False)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when no list exists or the list is empty, so it is safe to call repeatedly.
    ''' </summary>
    Public Sub RemoveLastMeasuringPoint()
        If IsNothing(MeasuringPoints) Then Exit Sub
        If MeasuringPoints.Count = 0 Then Exit Sub

        MeasuringPoints.RemoveAt(MeasuringPoints.Count - 1)

        MeasuringChanged()
    End Sub

    ''' <summary>
    ''' Shows the tool window owned by this form while measuring is on. When measuring is off, focus
    ''' is returned to this form before the tool is hidden.
    ''' </summary>
    Private Sub UpdateMeasuringForm(ByRef UpdateImmediately As Boolean)
        If Measuring Then
            If Not frmMeasuringTool.Visible Then
                frmMeasuringTool.Show(Me)
            End If

            frmMeasuringTool.UpdateControls(UpdateImmediately)
        Else
            If frmMeasuringTool.Visible Then
                Me.Focus()
                frmMeasuringTool.Hide()
            End If
        End If
    End Sub

End Class
