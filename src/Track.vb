' Holds one recorded route as timestamped positions and derives the per-segment and per-point
' figures used to color and draw it on a map. Points and lap times are collected with
' AddTrackPoint and AddLap, directly or through OpenTrack. ProcessTrack then merges the laps into
' the points, fills TrackPointArray and calls UpdateTrack for bounds, segments, cumulative
' distance, speeds and outlier-trimmed ranges. Before drawing, Calibrate must fill TrackXY and
' SetTrackSegmentColors must choose the coloring, because DrawTrack and DrawLapPoints read both.
' DeleteTrackPoints shrinks the array and reruns UpdateTrack, and SaveTrack writes the layout that
' OpenTrack reads for format version 4.
Option Strict On
Option Explicit On

Imports System.Drawing

Public Class Track

    Public Name As String
    Public Checked As Boolean
    Public Color As Color
    Public Visible, Clickable As Boolean

    ''' <summary>
    ''' Points after ProcessTrack, with interpolated lap points inserted before the point that
    ''' follows them. TrackPoints is its length and stays 0 until processing, which is how
    ''' ProcessTrack tells that it has already run.
    ''' </summary>
    Public TrackPointArray() As TrackPoint
    Public TrackPoints As Integer = 0
    ''' <summary>
    ''' Entry i covers points i and i + 1, so there are TrackPoints - 1 entries. UpdateTrack fills
    ''' all of each entry but Color, which SetTrackSegmentColors sets.
    ''' </summary>
    Public TrackSegment() As TrackSegmentStructure
    ''' <summary>
    ''' Map coordinates for each point, filled by Calibrate. ScreenPoint scales them by the zoom
    ''' factor and shifts them by the view offset.
    ''' </summary>
    Public TrackXY() As TrackXYPoint
    Public NorthBound As Double ' Latitude
    Public SouthBound As Double ' Latitude
    Public WestBound As Double ' Longitude
    Public EastBound As Double ' Longitude
    ''' <summary>
    ''' Each range is the mean plus or minus two standard deviations of the segment values after
    ''' outliers are dropped, as computed by CalculateRange.
    ''' </summary>
    Public SpeedRange, PointSpeedRange, ElevationRange, HeartRateRange As frmMain.MeasurementRangeStructure
    ''' <summary>
    ''' DrawTrack adds the playback time in milliseconds to this to get the clock it compares with
    ''' point times.
    ''' </summary>
    Public ZeroTime As Date
    Public Playback As Boolean
    Public PlaybackPoint As PointF

    ''' <summary>
    ''' Staging lists filled by AddLap and AddTrackPoint. ProcessTrack sets both to Nothing, so
    ''' those two methods cannot be called once the track is processed.
    ''' </summary>
    Private LapList As New List(Of Date)
    Private PointList As New List(Of TrackPoint)
    ''' <summary>
    ''' Set by SetTrackSegmentColors: when SingleColor is True, every segment is drawn in
    ''' DrawingColor instead of its own TrackSegment color.
    ''' </summary>
    Private SingleColor As Boolean
    Private DrawingColor As Color

    ''' <summary>
    ''' Index of the first point an upper-layer DrawTrack call draws from. A base-layer call resets
    ''' it to 0, and each call leaves it at the last point drawn to.
    ''' </summary>
    Private PointFrom As Integer = 0

    Public Structure LapPoint
        Dim Time As Date
        Dim TrackPointCount As Integer
    End Structure

    Public Structure TrackPoint
        Dim Time As Date
        Dim Latitude, Longitude As Double ' in degrees
        Dim Elevation As Double ' in metres (m)
        Dim HeartRate As Double ' in beats per minute (bpm)
        Dim IsLapPoint As Boolean
        ''' <summary>
        ''' Filled by UpdateTrack: seconds since the first point, cumulative distance from the first
        ''' point in the unit of CalculateDistance, and the averaged speed at the point.
        ''' </summary>
        Dim ElapsedTime, Distance, Speed As Double
    End Structure

    Public Structure TrackSegmentStructure
        ''' <summary>
        ''' Time is the seconds between the two end points and Speed is Distance over Time.
        ''' PointSpeed is the mean of the two end-point speeds, and Elevation and HeartRate are the
        ''' means of the end-point values.
        ''' </summary>
        Dim Time, Distance, Speed, PointSpeed, Elevation, HeartRate As Double
        Dim Color As Color
    End Structure

    Public Structure TrackXYPoint
        Dim X, Y As Double
    End Structure

    ''' <summary>
    ''' Lap times can arrive in any order and need not match a point; ProcessTrack sorts them and
    ''' turns each into a lap point.
    ''' </summary>
    Public Sub AddLap(ByRef Time As Date)
        LapList.Add(Time)
    End Sub

    ''' <summary>
    ''' Only the raw values are stored; ElapsedTime, Distance and Speed stay zero until UpdateTrack
    ''' runs.
    ''' </summary>
    Public Sub AddTrackPoint(ByRef Time As Date, ByRef Latitude As Double, ByRef Longitude As Double,
                             ByRef Elevation As Double, ByRef HeartRate As Double, ByRef IsLapPoint As Boolean)
        Dim TrackPoint As TrackPoint
        TrackPoint.Time = Time
        TrackPoint.Latitude = Latitude
        TrackPoint.Longitude = Longitude
        TrackPoint.Elevation = Elevation
        TrackPoint.HeartRate = HeartRate
        TrackPoint.IsLapPoint = IsLapPoint
        PointList.Add(TrackPoint)
    End Sub

    ''' <summary>
    ''' Merges lap times into the point list and builds TrackPointArray. It returns True at once if
    ''' already processed, and False when fewer than two points were added. Points are walked in
    ''' order while the lap index j only moves forward. A lap equal to a point's time marks that
    ''' point, and a lap before it is inserted as a new point interpolated between the previous
    ''' point and this one. A lap earlier than the first point or later than the last adds nothing.
    ''' </summary>
    Public Function ProcessTrack() As Boolean

        Dim LapTime As Date
        Dim LapTrackPoint, TrackPoint1, TrackPoint2 As TrackPoint
        Dim i As Integer

        If TrackPoints <> 0 Then Return True
        If PointList.Count <= 1 Then Return False

        ' Sorting is required because j never moves back; an unsorted list would insert laps
        ' before the wrong points.
        LapList.Sort()

        Dim Interval2, Interval1 As Double

        Dim MergedPoints As New List(Of TrackPoint)
        Dim j As Integer = 0
        For i = 0 To PointList.Count - 1
            TrackPoint1 = PointList(i)
            ' For j = j continues from the lap where the previous point stopped, so each lap is
            ' handled once. Exit For leaves j on the first lap later than this point.
            For j = j To LapList.Count - 1
                LapTime = LapList(j)
                If LapTime > TrackPoint1.Time Then Exit For
                If LapTime = TrackPoint1.Time Then
                    TrackPoint1.IsLapPoint = True
                ElseIf i <> 0 Then
                    TrackPoint2 = PointList(i - 1)
                    ' Interval2 runs from the previous point to the lap and Interval1 from the lap
                    ' to this point. Each point is weighted by the other interval, which is linear
                    ' interpolation in time. Example: previous point at 10 s, this point at 20 s
                    ' and a lap at 14 s give weights 6 and 4, so the lap point lies 40% of the way
                    ' from the previous point.
                    Interval2 = LapTime.Subtract(TrackPoint2.Time).TotalSeconds
                    Interval1 = TrackPoint1.Time.Subtract(LapTime).TotalSeconds
                    LapTrackPoint.Time = LapTime
                    LapTrackPoint.Latitude = (TrackPoint2.Latitude * Interval1 + TrackPoint1.Latitude * Interval2) / (Interval2 + Interval1)
                    LapTrackPoint.Longitude = (TrackPoint2.Longitude * Interval1 + TrackPoint1.Longitude * Interval2) / (Interval2 + Interval1)
                    LapTrackPoint.Elevation = (TrackPoint2.Elevation * Interval1 + TrackPoint1.Elevation * Interval2) / (Interval2 + Interval1)
                    LapTrackPoint.HeartRate = (TrackPoint2.HeartRate * Interval1 + TrackPoint1.HeartRate * Interval2) / (Interval2 + Interval1)
                    LapTrackPoint.IsLapPoint = True
                    MergedPoints.Add(LapTrackPoint)
                End If
            Next j
            ' The point itself follows any lap points inserted before it.
            MergedPoints.Add(TrackPoint1)
        Next i

        ' The staging lists are released; from here on the track lives only in TrackPointArray.
        LapList = Nothing
        PointList = Nothing
        TrackPointArray = MergedPoints.ToArray
        TrackPoints = MergedPoints.Count

        UpdateTrack()

        Return True

    End Function

    ''' <summary>
    ''' Removes points PointFrom through PointTo inclusive; PointFrom here is the parameter, which
    ''' hides the field of the same name. It returns True and changes nothing when fewer than two
    ''' points would remain. Otherwise it shifts the tail down, shrinks the array, recomputes
    ''' through UpdateTrack and returns False. Example: with 10 points, deleting 3 to 5 removes 3
    ''' points, the 4 points from index 6 move to index 3, and 7 remain.
    ''' </summary>
    Public Function DeleteTrackPoints(ByRef PointFrom As Integer, ByRef PointTo As Integer) As Boolean

        Dim TrackPointsDeleted As Integer = PointTo - PointFrom + 1

        If TrackPointsDeleted >= TrackPoints - 1 Then Return True

        ' Source and destination are the same array: the tail after PointTo is copied down onto
        ' PointFrom.
        Array.ConstrainedCopy(TrackPointArray, PointTo + 1, TrackPointArray, PointFrom, TrackPoints - PointTo - 1)
        TrackPoints -= TrackPointsDeleted
        ReDim Preserve TrackPointArray(0 To TrackPoints - 1)

        UpdateTrack()

        Return False

    End Function

    ''' <summary>
    ''' Reads one track in the given file format version and processes it. The local TrackPoints
    ''' hides the field, so the field stays 0 and ProcessTrack does not take its early return.
    ''' </summary>
    Public Sub OpenTrack(ByRef FileReader As IO.StreamReader, ByRef FileFormatVersion As Integer)

        Dim LapPoint() As LapPoint
        Dim LapPoints As Integer
        Dim TrackPoints As Integer
        Dim Time As Date
        Dim Latitude, Longitude, Elevation, HeartRate As Double
        Dim IsLapPoint As Boolean
        Dim i, j As Integer

        ' Version 4 and later start with the name, the checked flag and the color as an ARGB
        ' integer.
        If FileFormatVersion >= 4 Then
            Name = FileReader.ReadLine
            Checked = ParseBoolean(FileReader.ReadLine)
            Color = System.Drawing.Color.FromArgb(ParseInteger(FileReader.ReadLine))
        End If

        ' Version 3 and later store a point count followed by six lines per point, the layout
        ' SaveTrack writes.
        If FileFormatVersion >= 3 Then

            TrackPoints = ParseInteger(FileReader.ReadLine)
            For i = 1 To TrackPoints
                Time = ParseDateTime(FileReader.ReadLine)
                Latitude = ParseDouble(FileReader.ReadLine)
                Longitude = ParseDouble(FileReader.ReadLine)
                Elevation = ParseDouble(FileReader.ReadLine)
                HeartRate = ParseDouble(FileReader.ReadLine)
                IsLapPoint = ParseBoolean(FileReader.ReadLine)
                AddTrackPoint(Time, Latitude, Longitude, Elevation, HeartRate, IsLapPoint)
            Next i

        Else

            ' Older formats begin with four lines that are skipped.
            FileReader.ReadLine()
            FileReader.ReadLine()
            FileReader.ReadLine()
            FileReader.ReadLine()

            LapPoints = ParseInteger(FileReader.ReadLine)
            ' LapPoints + 1 entries of four lines each are read: the time, two skipped lines and
            ' the point count at which the lap starts.
            ReDim LapPoint(0 To LapPoints)

            For i = 0 To LapPoints
                With LapPoint(i)
                    .Time = ParseDateTime(FileReader.ReadLine())
                    FileReader.ReadLine()
                    FileReader.ReadLine()
                    .TrackPointCount = ParseInteger(FileReader.ReadLine)
                End With
            Next i

            TrackPoints = ParseInteger(FileReader.ReadLine)

            ' Formats before version 2 carry no elevation or heart rate, so both stay 0 for every
            ' point.
            Elevation = 0
            HeartRate = 0
            For i = 0 To LapPoints - 1
                AddLap(LapPoint(i).Time)
                ' IIf evaluates both branches, so LapPoint(i + 1) is read even for the last lap;
                ' the extra entry read above keeps that index in range. Example: counts 0 and 5
                ' with 12 points in all mean lap 0 reads points 1 to 5 and lap 1 reads points 6 to
                ' 12.
                For j = LapPoint(i).TrackPointCount + 1 To CInt(IIf(i = LapPoints - 1, TrackPoints, LapPoint(i + 1).TrackPointCount))
                    Time = ParseDateTime(FileReader.ReadLine)
                    Latitude = ParseDouble(FileReader.ReadLine)
                    Longitude = ParseDouble(FileReader.ReadLine)
                    If FileFormatVersion >= 2 Then
                        Elevation = ParseDouble(FileReader.ReadLine)
                        HeartRate = ParseDouble(FileReader.ReadLine)
                    End If
                    ' Lap flags are passed as False because the laps were added with AddLap and
                    ' are merged by ProcessTrack.
                    AddTrackPoint(Time, Latitude, Longitude, Elevation, HeartRate, False)
                Next j
            Next i

        End If

        ' Fewer than two points in the file make ProcessTrack return False, which is reported as
        ' an exception.
        If Not ProcessTrack() Then Throw New Exception("Error opening track")

    End Sub

    ''' <summary>
    ''' Writes the version 4 layout. Times go out as UTC with a Z suffix. Laps are kept only as
    ''' IsLapPoint flags, so interpolated lap points are saved as ordinary points.
    ''' </summary>
    Public Sub SaveTrack(ByRef FileWriter As IO.StreamWriter)

        Dim i As Integer

        FileWriter.WriteLine(Name)
        FileWriter.WriteLine(EncodeBoolean(Checked))
        FileWriter.WriteLine(EncodeInteger(Color.ToArgb))
        FileWriter.WriteLine(EncodeInteger(TrackPoints))
        For i = 0 To TrackPoints - 1
            FileWriter.WriteLine(EncodeDateTime(TrackPointArray(i).Time.ToUniversalTime, "yyyy-MM-ddTHH:mm:ssZ"))
            FileWriter.WriteLine(EncodeDouble(TrackPointArray(i).Latitude))
            FileWriter.WriteLine(EncodeDouble(TrackPointArray(i).Longitude))
            FileWriter.WriteLine(EncodeDouble(TrackPointArray(i).Elevation))
            FileWriter.WriteLine(EncodeDouble(TrackPointArray(i).HeartRate))
            FileWriter.WriteLine(EncodeBoolean(TrackPointArray(i).IsLapPoint))
        Next i

    End Sub

    ''' <summary>
    ''' Recomputes everything derived from TrackPointArray. It needs at least two points, since it
    ''' sizes TrackSegment as TrackPoints - 1 and reads the first and last points. Bounds start at
    ''' the opposite extremes so that the first point replaces all four.
    ''' </summary>
    Private Sub UpdateTrack()

        Dim StartTime As Date
        Dim PointDistance As Double = 0
        Dim i As Integer

        NorthBound = -90
        SouthBound = 90
        WestBound = 180
        EastBound = -180
        For i = 0 To TrackPoints - 1
            With TrackPointArray(i)
                If .Latitude > NorthBound Then NorthBound = .Latitude
                If .Latitude < SouthBound Then SouthBound = .Latitude
                If .Longitude < WestBound Then WestBound = .Longitude
                If .Longitude > EastBound Then EastBound = .Longitude
            End With
        Next i

        ' The first and last points always count as lap points, so DrawLapPoints labels them S and
        ' F.
        TrackPointArray(0).IsLapPoint = True
        TrackPointArray(TrackPoints - 1).IsLapPoint = True

        ReDim TrackSegment(0 To TrackPoints - 2)
        For i = 0 To TrackPoints - 2
            With TrackSegment(i)
                .Time = TrackPointArray(i + 1).Time.Subtract(TrackPointArray(i).Time).TotalSeconds
                .Distance = CalculateDistance(TrackPointArray(i), TrackPointArray(i + 1))
                ' Two points with the same time give speed 0 instead of a division by zero.
                If .Time = 0 Then
                    .Speed = 0
                Else
                    .Speed = .Distance / .Time
                End If
                .Elevation = (TrackPointArray(i).Elevation + TrackPointArray(i + 1).Elevation) / 2
                .HeartRate = (TrackPointArray(i).HeartRate + TrackPointArray(i + 1).HeartRate) / 2
            End With
        Next i

        StartTime = TrackPointArray(0).Time
        ' Distance accumulates the segment distances. The first and last points take the speed of
        ' their only segment, and inner points average the two segments around them. Segment i - 1
        ' gets its PointSpeed once both of its end points have a speed. Example: segments at 2 and
        ' 4 give the point between them a speed of 3.
        For i = 0 To TrackPoints - 1
            With TrackPointArray(i)
                .ElapsedTime = TrackPointArray(i).Time.Subtract(StartTime).TotalSeconds
                If i = 0 Then
                    TrackPointArray(i).Distance = 0
                    TrackPointArray(i).Speed = TrackSegment(0).Speed
                Else
                    PointDistance += TrackSegment(i - 1).Distance
                    TrackPointArray(i).Distance = PointDistance
                    If i < TrackPoints - 1 Then
                        TrackPointArray(i).Speed = (TrackSegment(i - 1).Speed + TrackSegment(i).Speed) / 2
                    Else
                        TrackPointArray(i).Speed = TrackSegment(TrackPoints - 2).Speed
                    End If
                    TrackSegment(i - 1).PointSpeed = (TrackPointArray(i - 1).Speed + TrackPointArray(i).Speed) / 2
                End If
            End With
        Next i

        ' Ranges are computed last because PointSpeed is only complete once the loop above has
        ' finished.
        SpeedRange = CalculateRange(frmMain.MeasurementEnum.Speed)
        PointSpeedRange = CalculateRange(frmMain.MeasurementEnum.PointSpeed)
        ElevationRange = CalculateRange(frmMain.MeasurementEnum.Elevation)
        HeartRateRange = CalculateRange(frmMain.MeasurementEnum.HeartRate)

    End Sub

    ''' <summary>
    ''' Returns a display range for one measurement over all segments. It takes the mean and
    ''' population standard deviation, flags segments more than 3 standard deviations from the mean,
    ''' and recomputes both over the rest. The result is the mean plus or minus 2 standard
    ''' deviations; for example, a trimmed mean of 5 and a deviation of 1.5 give 2 to 8. Speeds and
    ''' heart rate are floored at 0, while elevation may stay negative.
    ''' </summary>
    Private Function CalculateRange(ByRef Measurement As frmMain.MeasurementEnum) As frmMain.MeasurementRangeStructure
        Dim i As Integer
        ' All entries start False, so the first two passes use every segment; only one round of
        ' trimming is done.
        Dim Flagged(0 To TrackPoints - 2) As Boolean
        Dim Value, Average, StandardDeviation, Score As Double
        Dim N As Integer
        Dim MeasurementRange As New frmMain.MeasurementRangeStructure

        N = 0
        Average = 0
        For i = 0 To TrackPoints - 2
            If Not Flagged(i) Then
                Select Case Measurement
                    Case frmMain.MeasurementEnum.Speed
                        Value = TrackSegment(i).Speed
                    Case frmMain.MeasurementEnum.PointSpeed
                        Value = TrackSegment(i).PointSpeed
                    Case frmMain.MeasurementEnum.Elevation
                        Value = TrackSegment(i).Elevation
                    Case frmMain.MeasurementEnum.HeartRate
                        Value = TrackSegment(i).HeartRate
                End Select
                N += 1
                Average += Value
            End If
        Next i

        Average /= N

        StandardDeviation = 0
        For i = 0 To TrackPoints - 2
            If Not Flagged(i) Then
                Select Case Measurement
                    Case frmMain.MeasurementEnum.Speed
                        Value = TrackSegment(i).Speed
                    Case frmMain.MeasurementEnum.PointSpeed
                        Value = TrackSegment(i).PointSpeed
                    Case frmMain.MeasurementEnum.Elevation
                        Value = TrackSegment(i).Elevation
                    Case frmMain.MeasurementEnum.HeartRate
                        Value = TrackSegment(i).HeartRate
                End Select
                StandardDeviation += (Value - Average) ^ 2
            End If
        Next i
        StandardDeviation = Math.Sqrt(StandardDeviation / N)

        For i = 0 To TrackPoints - 2
            If Not Flagged(i) Then
                Select Case Measurement
                    Case frmMain.MeasurementEnum.Speed
                        Value = TrackSegment(i).Speed
                    Case frmMain.MeasurementEnum.PointSpeed
                        Value = TrackSegment(i).PointSpeed
                    Case frmMain.MeasurementEnum.Elevation
                        Value = TrackSegment(i).Elevation
                    Case frmMain.MeasurementEnum.HeartRate
                        Value = TrackSegment(i).HeartRate
                End Select
                ' If the standard deviation is 0, this is 0/0, which is NaN, and NaN > 3 is false,
                ' so nothing is flagged.
                Score = (Value - Average) / StandardDeviation
                If Math.Abs(Score) > 3 Then Flagged(i) = True
            End If
        Next i

        N = 0
        Average = 0
        For i = 0 To TrackPoints - 2
            If Not Flagged(i) Then
                Select Case Measurement
                    Case frmMain.MeasurementEnum.Speed
                        Value = TrackSegment(i).Speed
                    Case frmMain.MeasurementEnum.PointSpeed
                        Value = TrackSegment(i).PointSpeed
                    Case frmMain.MeasurementEnum.Elevation
                        Value = TrackSegment(i).Elevation
                    Case frmMain.MeasurementEnum.HeartRate
                        Value = TrackSegment(i).HeartRate
                End Select
                N += 1
                Average += Value
            End If
        Next i

        Average /= N

        StandardDeviation = 0
        For i = 0 To TrackPoints - 2
            If Not Flagged(i) Then
                Select Case Measurement
                    Case frmMain.MeasurementEnum.Speed
                        Value = TrackSegment(i).Speed
                    Case frmMain.MeasurementEnum.PointSpeed
                        Value = TrackSegment(i).PointSpeed
                    Case frmMain.MeasurementEnum.Elevation
                        Value = TrackSegment(i).Elevation
                    Case frmMain.MeasurementEnum.HeartRate
                        Value = TrackSegment(i).HeartRate
                End Select
                StandardDeviation += (Value - Average) ^ 2
            End If
        Next i
        StandardDeviation = Math.Sqrt(StandardDeviation / N)

        MeasurementRange.ValueLow = Average - StandardDeviation * 2
        MeasurementRange.ValueHigh = Average + StandardDeviation * 2

        If (Measurement = frmMain.MeasurementEnum.Speed Or Measurement = frmMain.MeasurementEnum.PointSpeed Or Measurement = frmMain.MeasurementEnum.HeartRate) AndAlso MeasurementRange.ValueLow < 0 Then
            MeasurementRange.ValueLow = 0
        End If

        Return MeasurementRange

    End Function

    ''' <summary>
    ''' Flat-earth approximation: the longitude difference is scaled by the cosine of the mean
    ''' latitude, since the sum times pi/360 is the mean in radians. Degrees become distance at
    ''' 1000000 / 9, about 111111 metres per degree. Example: two points 0.001 degrees of latitude
    ''' apart are about 111 m apart.
    ''' </summary>
    Public Function CalculateDistance(ByRef TrackPoint1 As TrackPoint, ByRef TrackPoint2 As TrackPoint) As Double

        Return Math.Sqrt((TrackPoint1.Latitude - TrackPoint2.Latitude) ^ 2 +
                         ((TrackPoint1.Longitude - TrackPoint2.Longitude) * Math.Cos((TrackPoint1.Latitude + TrackPoint2.Latitude) * Math.PI / 360)) ^ 2) *
                         1000000 / 9

    End Function

    ''' <summary>
    ''' Chooses how DrawTrack colors segments. The Track measurement uses the track's own color, a
    ''' one-color list uses that color, and a zero-width range uses the middle of the gradient.
    ''' Otherwise each segment gets a color from where its value falls in the range. Values outside
    ''' the range give positions below 0 or above 1, which BlendColors clamps.
    ''' </summary>
    Public Sub SetTrackSegmentColors(ByRef TrackColors As ColorList, ByRef Measurement As frmMain.MeasurementEnum,
                                     ByRef MeasurementRange As frmMain.MeasurementRangeStructure)

        Dim i As Integer
        Dim Value, ValueRange As Double

        If Measurement = frmMain.MeasurementEnum.Track Then
            SingleColor = True
            DrawingColor = Color
        ElseIf TrackColors.Count = 1 Then
            SingleColor = True
            DrawingColor = TrackColors(0)
        ElseIf MeasurementRange.ValueLow = MeasurementRange.ValueHigh Then
            SingleColor = True
            DrawingColor = BlendColors(TrackColors, 0.5)
        Else
            SingleColor = False
            ValueRange = MeasurementRange.ValueHigh - MeasurementRange.ValueLow
            For i = 0 To TrackPoints - 2
                Select Case Measurement
                    Case frmMain.MeasurementEnum.Speed
                        Value = TrackSegment(i).Speed
                    Case frmMain.MeasurementEnum.PointSpeed
                        Value = TrackSegment(i).PointSpeed
                    Case frmMain.MeasurementEnum.Elevation
                        Value = TrackSegment(i).Elevation
                    Case frmMain.MeasurementEnum.HeartRate
                        Value = TrackSegment(i).HeartRate
                End Select
                TrackSegment(i).Color = BlendColors(TrackColors, (Value - MeasurementRange.ValueLow) / ValueRange)
            Next i
        End If

    End Sub

    ''' <summary>
    ''' Maps a position from 0 to 1 onto the color list. The position is scaled by the last index
    ''' and clamped, then either picks that color exactly or mixes the two neighbours linearly.
    ''' Example: three colors and 0.75 give 1.5, halfway between colors 1 and 2. The result is
    ''' opaque; DrawTrack applies the opacity.
    ''' </summary>
    Private Function BlendColors(ByRef TrackColors As ColorList, ByVal Score As Double) As Color

        Dim BaseColor, Color1, Color2 As Color
        Dim Factor1, Factor0 As Double

        Dim ColorCount As Integer = TrackColors.Count - 1
        Score *= ColorCount
        If Score < 0 Then
            Score = 0
        ElseIf Score > ColorCount Then
            Score = ColorCount
        End If
        ' The exact case also covers the top end, where Int(Score) + 1 would be past the last
        ' color.
        If Score = Int(Score) Then
            BaseColor = TrackColors(CInt(Int(Score)))
            Return System.Drawing.Color.FromArgb(BaseColor.R, BaseColor.G, BaseColor.B)
        Else
            Color1 = TrackColors(CInt(Int(Score)))
            Color2 = TrackColors(CInt(Int(Score) + 1))
            Factor1 = Score - Int(Score)
            Factor0 = 1 - Factor1
            Return System.Drawing.Color.FromArgb(CInt(Color1.R * Factor0 + Color2.R * Factor1),
                                                 CInt(Color1.G * Factor0 + Color2.G * Factor1),
                                                 CInt(Color1.B * Factor0 + Color2.B * Factor1))
        End If

    End Function

    ''' <summary>
    ''' Fills TrackXY with one map position per point from frmMain.ConvertPositionToPoint. It must
    ''' run again after the point array changes, because DrawTrack and DrawLapPoints index TrackXY
    ''' by point.
    ''' </summary>
    Public Sub Calibrate()

        Dim i As Integer

        ReDim TrackXY(0 To TrackPoints - 1)

        For i = 0 To TrackPoints - 1
            frmMain.ConvertPositionToPoint(TrackPointArray(i).Latitude, TrackPointArray(i).Longitude, TrackXY(i).X, TrackXY(i).Y)
        Next i

    End Sub

    ''' <summary>
    ''' Draws the segments between the TrackXY points. With playback the clock is ZeroTime plus
    ''' PlaybackTime milliseconds and only segments that end by then are drawn: a base-layer call
    ''' starts from the first point, an upper-layer call goes on from PointFrom, where the last call
    ''' stopped. Playback and PlaybackPoint tell where the track's marker is.
    ''' </summary>
    Public Sub DrawTrack(ByRef ImageDestination As frmMain.ImageDestinationStructure, ByRef Feature As Feature,
                         ByRef BaseLayer As Boolean, ByRef Playing As Boolean, ByRef PlaybackTime As Integer)

        Dim Clock As Date = ZeroTime.AddMilliseconds(PlaybackTime)
        Dim PointTo As Integer = TrackPoints - 1
        Dim SegmentColor As Color
        Dim TrackPen As Pen
        Dim i As Integer

        If BaseLayer Then PointFrom = 0
        Playback = False
        If Playing Then
            ' Steps back to the last point not later than the clock. PointTo ends at -1 when
            ' playback has not reached the first point; then no marker is shown and nothing is
            ' drawn.
            Do While PointTo >= 0 AndAlso TrackPointArray(PointTo).Time > Clock
                PointTo -= 1
            Loop
            If PointTo >= 0 Then
                Playback = True
                If PointTo = TrackPoints - 1 Then
                    PlaybackPoint = ScreenPoint(ImageDestination, TrackXY(PointTo).X, TrackXY(PointTo).Y)
                Else
                    ' The marker lies between the two points around the clock.
                    Dim Fraction As Double = Clock.Subtract(TrackPointArray(PointTo).Time).TotalSeconds / TrackSegment(PointTo).Time
                    ' The next point is later than the clock and this one is not, so the segment
                    ' time is above 0. Example: points at 10 s and 14 s with the clock at 11 s
                    ' give a Fraction of 0.25.
                    PlaybackPoint = ScreenPoint(ImageDestination, TrackXY(PointTo).X + (TrackXY(PointTo + 1).X - TrackXY(PointTo).X) * Fraction,
                                                TrackXY(PointTo).Y + (TrackXY(PointTo + 1).Y - TrackXY(PointTo).Y) * Fraction)
                End If
            End If
        End If

        ' One pen is reused for every segment; only its color changes, combined with the feature's
        ' opacity.
        TrackPen = New Pen(DrawingColor, Feature.Width)
        TrackPen.StartCap = Drawing2D.LineCap.Round
        TrackPen.EndCap = Drawing2D.LineCap.Round
        For i = PointFrom To PointTo - 1
            If SingleColor Then SegmentColor = DrawingColor Else SegmentColor = TrackSegment(i).Color
            TrackPen.Color = System.Drawing.Color.FromArgb(Feature.Opacity, SegmentColor)
            ImageDestination.Graphics.DrawLine(TrackPen, ScreenPoint(ImageDestination, TrackXY(i).X, TrackXY(i).Y),
                                               ScreenPoint(ImageDestination, TrackXY(i + 1).X, TrackXY(i + 1).Y))
        Next i
        TrackPen.Dispose()
        ' Math.Max keeps PointFrom from moving back, so the next upper-layer call draws only
        ' segments reached since this one.
        PointFrom = Math.Max(PointFrom, PointTo)

    End Sub

    ''' <summary>
    ''' Converts map coordinates to image coordinates: scale by the zoom factor, then subtract the
    ''' view offset.
    ''' </summary>
    Private Function ScreenPoint(ByRef ImageDestination As frmMain.ImageDestinationStructure, ByVal X As Double, ByVal Y As Double) As PointF
        Return New PointF(CSng(X * ImageDestination.ZoomFactor - ImageDestination.PicX), CSng(Y * ImageDestination.ZoomFactor - ImageDestination.PicY))
    End Function

    ''' <summary>
    ''' Labels each lap point: S at the first point, F at the last, and inner ones by how many lap
    ''' points come before them. Since the first point is always a lap point, the first inner lap is
    ''' labelled 1.
    ''' </summary>
    Public Sub DrawLapPoints(ByRef ImageDestination As frmMain.ImageDestinationStructure, ByRef Feature As Feature)

        Dim LapPoint As Integer = 0
        Dim Text As String

        For i As Integer = 0 To TrackPoints - 1
            If TrackPointArray(i).IsLapPoint Then
                Select Case i
                    Case 0
                        Text = "S"
                    Case TrackPoints - 1
                        Text = "F"
                    Case Else
                        Text = LapPoint.ToString
                End Select
                frmMain.DrawFeature(ImageDestination, CSng(TrackXY(i).X), CSng(TrackXY(i).Y), Feature, Text, True)
                LapPoint += 1
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Both this and FinishTime need a processed track, as they read TrackPointArray directly.
    ''' </summary>
    Public Function StartTime() As Date
        Return TrackPointArray(0).Time
    End Function

    Public Function FinishTime() As Date
        Return TrackPointArray(TrackPoints - 1).Time
    End Function

End Class
