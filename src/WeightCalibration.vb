''' <summary>
''' Fits a uniform scale and rotation mapping model coordinates V, W onto calibration coordinates X,
''' Y from point pairs, then converts points either way. Points are added first; Calibrate must then
''' run before either conversion, since it sets the AdjustmentFactor, Scale and Rotation both read.
''' V differences are scaled by the cosine of the mean W in degrees and W differences negated before
''' distances or angles are measured. Each conversion blends per-point predictions by inverse
''' distance.
''' </summary>
Public Class WeightCalibration

    Public Structure CalibrationPoint

        Dim V As Double
        Dim W As Double
        Dim X As Double
        Dim Y As Double

    End Structure

    ''' <summary>
    ''' Upper bound tracks CalibrationPoints, so after the first AddPoint the array holds exactly
    ''' the added points.
    ''' </summary>
    Private Calibration(0) As CalibrationPoint
    Private CalibrationPoints As Integer = 0

    Private LatitudeSum As Double = 0
    Private AdjustmentFactor As Double
    Public Scale As Double
    Public Rotation As Double

    Public Sub AddPoint(ByRef V As Double, ByRef W As Double, ByRef X As Double, ByRef Y As Double)

        ReDim Preserve Calibration(CalibrationPoints)

        With Calibration(CalibrationPoints)
            .V = V
            .W = W
            .X = X
            .Y = Y
        End With

        CalibrationPoints += 1

        LatitudeSum += W

    End Sub

    Public Sub Calibrate()

        Dim PointA As CalibrationPoint
        Dim PointB As CalibrationPoint
        Dim DeltaV As Double
        Dim DeltaW As Double
        Dim DeltaX As Double
        Dim DeltaY As Double
        Dim ModelDistance As Double
        Dim CalibrationDistance As Double
        Dim RotationAngle As Double

        ' Cosine of the mean W in degrees; a mean of 60 gives 0.5, halving V differences.
        AdjustmentFactor = Math.Cos((LatitudeSum / CalibrationPoints) * Math.PI / 180)

        Dim TotalModel As Double = 0
        Dim TotalCalibration As Double = 0
        Dim sumX As Double = 0
        Dim sumY As Double = 0

        For i As Integer = 0 To CalibrationPoints - 1

            PointA = Calibration(i)

            For j As Integer = i + 1 To CalibrationPoints - 1

                PointB = Calibration(j)

                DeltaV = (PointB.V - PointA.V) * AdjustmentFactor
                ' Negated so the W axis is mirrored before its angle is compared with the X, Y
                ' angle.
                DeltaW = (PointB.W - PointA.W) * -1
                DeltaX = PointB.X - PointA.X
                DeltaY = PointB.Y - PointA.Y

                ModelDistance = Math.Sqrt(DeltaV ^ 2 + DeltaW ^ 2)
                CalibrationDistance = Math.Sqrt(DeltaX ^ 2 + DeltaY ^ 2)

                ' Pairs coinciding in either system are skipped, since their angle is undefined.
                If (ModelDistance <> 0) And (CalibrationDistance <> 0) Then

                    RotationAngle = CalculateAngle(DeltaX, DeltaY) - CalculateAngle(DeltaV, DeltaW)

                    TotalModel += ModelDistance
                    TotalCalibration += CalibrationDistance

                    ' Summing directions weighted by model distance averages rotations without
                    ' wrap-around at plus or minus pi.
                    sumX += Math.Cos(RotationAngle) * ModelDistance
                    sumY += Math.Sin(RotationAngle) * ModelDistance

                End If

            Next j

        Next i

        ' Example: A at V,W,X,Y = 0,0,0,0 and B at 1,0,0,2 with mean W 0 give model distance 1,
        ' calibration distance 2 and angle pi/2, so Scale is 2 and Rotation pi/2. At least one
        ' qualifying pair is needed or TotalModel is zero.
        Scale = TotalCalibration / TotalModel
        Rotation = CalculateAngle(sumX, sumY)

    End Sub

    Public Sub TransformPoint(ByRef V As Double, ByRef W As Double, ByRef X As Double, ByRef Y As Double)

        Dim PointA As CalibrationPoint
        Dim DeltaV As Double
        Dim DeltaW As Double
        Dim ModelDistance As Double
        Dim ModelAngle As Double
        Dim CalibrationDistance As Double
        Dim CalibrationAngle As Double
        Dim TransformX As Double
        Dim TransformY As Double
        Dim Weight As Double

        Dim sumX As Double = 0
        Dim sumY As Double = 0
        Dim sumWeight As Double = 0

        For i As Integer = 0 To CalibrationPoints - 1

            PointA = Calibration(i)

            DeltaV = (V - PointA.V) * AdjustmentFactor
            DeltaW = (W - PointA.W) * -1

            ModelDistance = Math.Sqrt(DeltaV ^ 2 + DeltaW ^ 2)

            ' An exact match returns that point's X, Y directly, which also keeps the
            ' inverse-distance weight below from dividing by zero.
            If ModelDistance = 0 Then
                X = PointA.X
                Y = PointA.Y
                Exit Sub
            End If

            ModelAngle = CalculateAngle(DeltaV, DeltaW)

            CalibrationDistance = ModelDistance * Scale
            CalibrationAngle = ModelAngle + Rotation

            TransformX = PointA.X + (CalibrationDistance * Math.Cos(CalibrationAngle))
            TransformY = PointA.Y + (CalibrationDistance * Math.Sin(CalibrationAngle))

            ' Inverse-distance weight: at distances 1 and 3 the weights are 1 and 1/3, so the
            ' nearer prediction supplies three quarters of the result.
            Weight = 1 / ModelDistance

            sumX += TransformX * Weight
            sumY += TransformY * Weight

            sumWeight += Weight

        Next i

        X = sumX / sumWeight
        Y = sumY / sumWeight

    End Sub

    Public Sub UntransformPoint(ByRef X As Double, ByRef Y As Double, ByRef V As Double, ByRef W As Double)

        Dim PointA As CalibrationPoint
        Dim DeltaX As Double
        Dim DeltaY As Double
        Dim CalibrationDistance As Double
        Dim CalibrationAngle As Double
        Dim ModelDistance As Double
        Dim ModelAngle As Double
        Dim TransformV As Double
        Dim TransformW As Double
        Dim Weight As Double

        Dim sumV As Double = 0
        Dim sumW As Double = 0
        Dim sumWeight As Double = 0

        For i As Integer = 0 To CalibrationPoints - 1

            PointA = Calibration(i)

            DeltaX = X - PointA.X
            DeltaY = Y - PointA.Y

            CalibrationDistance = Math.Sqrt(DeltaX ^ 2 + DeltaY ^ 2)

            If CalibrationDistance = 0 Then
                V = PointA.V
                W = PointA.W
                Exit Sub
            End If

            CalibrationAngle = CalculateAngle(DeltaX, DeltaY)

            ' Reverses TransformPoint: divide by Scale and subtract Rotation; weights here use
            ' distance in X, Y space.
            ModelDistance = CalibrationDistance / Scale
            ModelAngle = CalibrationAngle - Rotation

            TransformV = PointA.V + (ModelDistance * Math.Cos(ModelAngle) / AdjustmentFactor)
            ' Dividing by -1 undoes the W negation, as dividing by AdjustmentFactor undoes the V
            ' scaling.
            TransformW = PointA.W + (ModelDistance * Math.Sin(ModelAngle) / -1)

            Weight = 1 / CalibrationDistance

            sumV += TransformV * Weight
            sumW += TransformW * Weight

            sumWeight += Weight

        Next i

        V = sumV / sumWeight
        W = sumW / sumWeight

    End Sub

    Private Function CalculateAngle(ByRef DeltaX As Double, ByRef DeltaY As Double) As Double

        Return Math.Atan2(DeltaY, DeltaX)

    End Function

End Class
