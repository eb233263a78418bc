' Fits an affine map from longitude/latitude to image X/Y by least squares over named control
' points, then applies it to new coordinates. Points live in a Collection keyed by their reference
' string, and any add, update or remove clears the calibrated flag, so Calibrate must run again
' before TransformPoint accepts calls. Calibrate builds a 2n-by-6 design matrix and solves the
' normal equations with the private transpose, multiply and in-place inverse helpers, storing six
' coefficients in TransformationMatrix.
Option Strict On
Option Explicit On 

Public Class AffineCalibration

    Private Structure Point
        Dim Reference As String
        Dim X As Double
        Dim Y As Double
        Dim Longitude As Double
        Dim Latitude As Double
    End Structure

    ''' <summary>
    ''' Set only by a successful Calibrate; every point edit resets it, since the stored
    ''' coefficients no longer match the point set.
    ''' </summary>
    Private MapCalibrated As Boolean

    ''' <summary>
    ''' Six affine coefficients as a 6-by-1 column: rows 0 to 2 give X = a*Lon + b*Lat + c, and rows
    ''' 3 to 5 give Y = d*Lon + e*Lat + f.
    ''' </summary>
    Private TransformationMatrix(5, 0) As Double
    ''' <summary>
    ''' Keyed by Reference, so a duplicate reference cannot be added; access by number is 1-based,
    ''' which Calibrate relies on.
    ''' </summary>
    Private Points As New Collection

    Public ReadOnly Property PointCount() As Integer
        Get
            PointCount = Points.Count
        End Get
    End Property

    Public ReadOnly Property Calibrated() As Boolean
        Get
            Calibrated = MapCalibrated
        End Get
    End Property

    Public Sub AddPoint(ByVal Reference As String, ByVal X As Double, ByVal Y As Double, ByVal Longitude As Double, ByVal Latitude As Double)

        'Adds a control point to the calibration data.

        Dim Pt As Point

        Pt.Reference = Reference
        Pt.X = X
        Pt.Y = Y
        Pt.Longitude = Longitude
        Pt.Latitude = Latitude

        ' Throws if Reference is already a key, and the calibrated flag is then left unchanged.
        Points.Add(Pt, CStr(Pt.Reference))

        MapCalibrated = False

    End Sub

    Public Sub Calibrate()

        'If enough control points have been defined, performs an affine
        'transformation by computing the transformation matrix relating
        'coordinates (X, Y) to map coordinates (Longitude, Latitude).

        Dim AffinePoint As Point
        Dim AffinePseudoInverseTranspose(5, 5) As Double
        Dim Count As Integer
        Dim ImageCoordinates(,) As Double
        Dim Index As Integer
        Dim Longitudes(,) As Double
        Dim Summation(5, 5) As Double
        Dim XTranspose(,) As Double

        Count = Points.Count

        ' Three points give six equations for the six coefficients, the fewest that can determine
        ' them; extra points are fitted in the least-squares sense.
        If Count < 3 Then
            Err.Raise(vbObjectError + 513, "OGPS.MapCalibration", _
                "There must be at least 3 control points defined to calibrate the map.")
            Exit Sub
        End If

        ' Each point contributes two rows, one for its X equation and one for its Y equation, so
        ' the design matrix is 2n by 6.
        ReDim Longitudes(0 To (Count * 2 - 1), 0 To 5)
        ReDim ImageCoordinates(0 To (Count * 2 - 1), 0 To 0)

        For Index = 0 To Count - 1

            ' Collection items are numbered from 1, hence Index + 1.
            AffinePoint = CType(Points.Item(Index + 1), Point)

            ' Even row [Lon, Lat, 1, 0, 0, 0] pairs with target X and odd row [0, 0, 0, Lon, Lat,
            ' 1] with target Y; three points give six rows.
            Longitudes(Index * 2, 0) = AffinePoint.Longitude
            Longitudes(Index * 2, 1) = AffinePoint.Latitude
            Longitudes(Index * 2, 2) = 1
            Longitudes(Index * 2, 3) = 0
            Longitudes(Index * 2, 4) = 0
            Longitudes(Index * 2, 5) = 0
            Longitudes(Index * 2 + 1, 0) = 0
            Longitudes(Index * 2 + 1, 1) = 0
            Longitudes(Index * 2 + 1, 2) = 0
            Longitudes(Index * 2 + 1, 3) = AffinePoint.Longitude
            Longitudes(Index * 2 + 1, 4) = AffinePoint.Latitude
            Longitudes(Index * 2 + 1, 5) = 1

            ImageCoordinates(Index * 2, 0) = AffinePoint.X
            ImageCoordinates(Index * 2 + 1, 0) = AffinePoint.Y

        Next Index

        ReDim XTranspose(0 To 5, 0 To (Count * 2 - 1))

        ' Normal equations: coefficients = (AᵀA)⁻¹ Aᵀ b with A as Longitudes and b as
        ' ImageCoordinates; Summation holds the 6-by-6 AᵀA and is inverted in place, and points
        ' all on one line make it singular.
        Call MatrixTranspose(Longitudes, XTranspose)
        Call MatrixMultiply(XTranspose, Longitudes, Summation)
        Call MatrixInverse(Summation)
        Call MatrixMultiply(Summation, XTranspose, AffinePseudoInverseTranspose)
        Call MatrixMultiply(AffinePseudoInverseTranspose, ImageCoordinates, TransformationMatrix)

        MapCalibrated = True

    End Sub

    ''' <summary>
    ''' Copies a stored point's values out; an unknown Reference makes Collection.Item throw.
    ''' </summary>
    Public Sub GetPoint(ByVal Reference As String, ByRef X As Double, ByRef Y As Double, ByRef Longitude As Double, ByRef Latitude As Double)

        Dim Pt As Point

        Pt = CType(Points.Item(Reference), Point)

        X = Pt.X
        Y = Pt.Y
        Longitude = Pt.Longitude
        Latitude = Pt.Latitude

    End Sub

    Public Sub New()

        MapCalibrated = False

    End Sub

    Public Sub RemovePoint(ByVal Reference As String)

        'Removes the specified control point from the calibration data.

        Points.Remove(Reference)
        ' Reached only if Remove found the key, since Remove throws otherwise.
        MapCalibrated = False

    End Sub

    Public Sub TransformPoint(ByRef X As Double, ByRef Y As Double, ByVal Longitude As Double, ByVal Latitude As Double)

        'If the map has been calibrated, performs an affine transformation
        'from map coordinates (Longitude, Latitude) to image coordinates (X, Y).

        If Not MapCalibrated Then
            Err.Raise(vbObjectError + 515, "OGPS.MapCalibration", "The map has not been calibrated.")
            Exit Sub
        End If

        ' Evaluates the fitted equations; with coefficients (2, 0, 10, 0, -3, 50), Lon 5 and Lat 4
        ' give X = 20 and Y = 38.
        X = Longitude * TransformationMatrix(0, 0) + _
            Latitude * TransformationMatrix(1, 0) + _
            TransformationMatrix(2, 0)
        Y = Longitude * TransformationMatrix(3, 0) + _
            Latitude * TransformationMatrix(4, 0) + _
            TransformationMatrix(5, 0)

    End Sub

    ''' <summary>
    ''' The structure is a value copy, so the edit must be written back; Collection items cannot be
    ''' replaced, hence Remove then Add, which moves the point to the end without affecting the fit.
    ''' </summary>
    Public Sub UpdatePoint(ByVal Reference As String, ByVal X As Double, ByVal Y As Double, ByVal Longitude As Double, ByVal Latitude As Double)

        Dim Pt As Point

        Pt = CType(Points.Item(Reference), Point)

        Pt.Reference = Reference
        Pt.X = X
        Pt.Y = Y
        Pt.Longitude = Longitude
        Pt.Latitude = Latitude

        Points.Remove(Reference)
        Points.Add(Pt, Reference)

        MapCalibrated = False

    End Sub

    Private Sub MatrixMultiply(ByRef AMatrix(,) As Double, _
        ByRef BMatrix(,) As Double, ByRef CMatrix(,) As Double)

        'Multiplies matrices 'AMatrix' and 'BMatrix' and places the result in 'CMatrix'.

        Const X As Integer = 0
        Const Y As Integer = 1
        Dim AColumnCount As Integer
        Dim ARowCount As Integer
        Dim BColumnCount As Integer
        Dim Column As Integer
        Dim Index As Integer
        Dim Row As Integer

        ARowCount = AMatrix.GetUpperBound(X)
        BColumnCount = BMatrix.GetUpperBound(Y)
        AColumnCount = AMatrix.GetUpperBound(Y)
        ' ReDim replaces whatever CMatrix held, sizing it by upper bounds to AMatrix rows by
        ' BMatrix columns.
        ReDim CMatrix(0 To ARowCount, 0 To BColumnCount)

        ' Despite their names, Column walks result rows and Row walks result columns.
        For Column = 0 To ARowCount

            For Row = 0 To BColumnCount
                CMatrix(Column, Row) = 0

                ' The same counter indexes AMatrix columns and BMatrix rows, so those sizes must
                ' match.
                For Index = 0 To AColumnCount
                    CMatrix(Column, Row) = CMatrix(Column, Row) + AMatrix(Column, Index) * BMatrix(Index, Row)
                Next Index

            Next Row

        Next Column

    End Sub

    Private Sub MatrixTranspose(ByRef AMatrix(,) As Double, ByRef TMatrix(,) As Double)

        'Transposes matrix 'AMatrix' and places the result in 'TMatrix'.

        Const X As Integer = 0
        Const Y As Integer = 1
        Dim AColumnCount As Integer
        Dim ARowCount As Integer
        Dim Column As Integer
        Dim Row As Integer

        ARowCount = AMatrix.GetUpperBound(X)
        AColumnCount = AMatrix.GetUpperBound(Y)
        ' TMatrix is resized to the swapped bounds, discarding its previous contents.
        ReDim TMatrix(0 To AColumnCount, 0 To ARowCount)

        For Column = 0 To ARowCount

            For Row = 0 To AColumnCount
                TMatrix(Row, Column) = AMatrix(Column, Row)
            Next Row

        Next Column

    End Sub

    ''' <summary>
    ''' Gauss-Jordan inversion in place without row exchanges: each diagonal element serves as pivot
    ''' in turn, so every pivot reached must be nonzero, and the matrix must be square.
    ''' </summary>
    Private Sub MatrixInverse(ByRef AMatrix(,) As Double)

        'Inverts matrix 'AMatrix'.

        Const X As Integer = 0
        Const Y As Integer = 1
        Dim Column As Integer
        Dim Index As Integer
        Dim MatrixSize As Integer
        Dim Row As Integer

        'Loop through the rows and columns of the matrix, inverting the
        'matrix as we go along.

        MatrixSize = AMatrix.GetUpperBound(X)

        For Column = 0 To MatrixSize

            For Row = 0 To MatrixSize

                If Row <> Column Then
                    ' Scales the pivot row by the pivot; the pivot cell then becomes its
                    ' reciprocal.
                    AMatrix(Column, Row) = AMatrix(Column, Row) / AMatrix(Column, Column)
                End If

            Next Row

            AMatrix(Column, Column) = 1 / AMatrix(Column, Column)

            For Row = 0 To MatrixSize

                If Row <> Column Then

                    For Index = 0 To MatrixSize

                        If Index <> Column Then
                            ' Eliminates the pivot column from each other row; the following step
                            ' stores that row's inverse entry in the pivot column.
                            AMatrix(Row, Index) = AMatrix(Row, Index) - AMatrix(Row, Column) * AMatrix(Column, Index)
                        End If

                    Next Index

                    AMatrix(Row, Column) = -AMatrix(Row, Column) * AMatrix(Column, Column)
                End If

            Next Row

        Next Column

    End Sub

End Class
