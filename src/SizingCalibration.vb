' Fits a latitude/longitude box onto a map of given size with one uniform scale and converts
' points both ways. The constructor derives a padded origin and per-axis factors that
' TransformPoint applies and UntransformPoint inverts.
Option Strict On
Option Explicit On 

Public Class SizingCalibration
    Private FactorX As Double
    Private FactorY As Double
    Private WestEdge As Double
    Private NorthEdge As Double

    Public Sub New(ByRef NorthBound As Double, ByRef SouthBound As Double, _
        ByRef WestBound As Double, ByRef EastBound As Double, _
        ByRef MapWidth As Double, ByRef MapHeight As Double)

        Dim Factor As Double
        Dim Margin As Double
        Dim H As Double
        Dim W As Double

        ' Cosine of the mid-latitude, (N+S)/2 in degrees times π/180, shrinking longitude spans to
        ' their ground length.
        Factor = Math.Cos((NorthBound + SouthBound) * Math.PI / 360)
        W = (EastBound - WestBound) * Factor
        H = NorthBound - SouthBound

        'prevent division by zero errors
        If W = 0 Then W = 0.0000001
        If H = 0 Then H = 0.0000001

        'calculate edge margins to add
        Margin = Math.Max(W, H) * 0.025

        'add edge margins
        WestEdge = WestBound - Margin / Factor
        NorthEdge = NorthBound + Margin
        W += Margin * 2
        H += Margin * 2

        ' The tighter dimension sets the scale: with W 4.2, H 2.2 and a 400 by 400 map, width
        ' limits it and FactorY is about 95.2.
        If MapWidth / MapHeight < W / H Then
            FactorX = MapWidth / W * Factor
            FactorY = MapWidth / W
        Else
            FactorX = MapHeight / H * Factor
            FactorY = MapHeight / H
        End If

    End Sub

    Public Sub TransformPoint(ByRef Longitude As Double, ByRef Latitude As Double, _
        ByRef X As Double, ByRef Y As Double)

        X = (Longitude - WestEdge) * FactorX
        Y = (NorthEdge - Latitude) * FactorY

    End Sub

    Public Sub UntransformPoint(ByRef X As Double, ByRef Y As Double, _
        ByRef Longitude As Double, ByRef Latitude As Double)

        Longitude = X / FactorX + WestEdge
        Latitude = NorthEdge - Y / FactorY

    End Sub

End Class
