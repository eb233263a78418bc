''' <summary>
''' Fits an affine mapping from longitude and latitude to map X and Y using three to eight control
''' points, then applies it to new positions. The control points live in a keyed Collection of
''' value-type records. AddPoint, UpdatePoint and RemovePoint edit that collection and clear the
''' calibrated flag, so Calibrate must run again before TransformPoint, which raises an error until
''' then. Calibrate builds a least-squares system and solves it with the private transpose, multiply
''' and in-place inverse helpers, then stores six coefficients in TransformationMatrix.
''' </summary>
Public Class MapCalibration

    Private Structure Point
        Dim Reference As String
        Dim X As Double
        Dim Y As Double
        Dim Longitude As Double
        Dim Latitude As Double
    End Structure

    Public ReadOnly Property PointCount() As Integer
        Get
            Return Points.Count
        End Get
    End Property

    Public ReadOnly Property Calibrated() As Boolean
        Get
            Return MapCalibrated
        End Get
    End Property

    ''' <summary>
    ''' Reference is the collection key, so reusing a key already present makes Collection.Add fail
    ''' and nothing is added.
    ''' </summary>
    Public Sub AddPoint(ByVal Reference As String, ByVal X As Double, ByVal Y As Double, ByVal Longitude As Double, ByVal Latitude As Double)
        Dim PointToAdd As Point

        PointToAdd.Reference = Reference
        PointToAdd.X = X
        PointToAdd.Y = Y
        PointToAdd.Longitude = Longitude
        PointToAdd.Latitude = Latitude
        Points.Add(PointToAdd, Reference)
        MapCalibrated = False
    End Sub

    Public Sub Calibrate()
        Dim AMatrix(,) As Double, TMatrix(,) As Double
        Dim XMatrix(,) As Double, YMatrix(,) As Double, ZMatrix(,) As Double
        Dim PointToAdd As Point
        Dim Count As Integer, i As Integer

        ReDim XMatrix(5, 5), ZMatrix(5, 5)

        Count = Points.Count
        If Count < 3 Then
            Err.Raise(vbObjectError + 513, "OGPS.MapCalibration", "There must be at least 3 control points defined to calibrate the map.")
            Exit Sub
        ElseIf Count > 8 Then
            Err.Raise(vbObjectError + 514, "OGPS.MapCalibration", "You cannot have more than 8 control points defined.")
            Exit Sub
        End If

        ' Each control point gives two equations, one for X and one for Y, so A has 2·Count rows
        ' and six unknowns; with 4 points, A is 8×6 and Y is 8×1.
        ReDim AMatrix(2 * Count - 1, 5), YMatrix(2 * Count - 1, 0)

        For i = 0 To Count - 1
            ' Collection indices start at 1, hence i + 1.
            PointToAdd = Points(i + 1)

            ' Even rows carry longitude, latitude and 1 in the X coefficient columns 0–2, odd rows
            ' carry them in the Y columns 3–5, so each unknown only sees the equations for its own
            ' axis.
            AMatrix(2 * i, 0) = PointToAdd.Longitude
            AMatrix(2 * i, 1) = PointToAdd.Latitude
            AMatrix(2 * i, 2) = 1
            AMatrix(2 * i, 3) = 0
            AMatrix(2 * i, 4) = 0
            AMatrix(2 * i, 5) = 0

            AMatrix(2 * i + 1, 0) = 0
            AMatrix(2 * i + 1, 1) = 0
            AMatrix(2 * i + 1, 2) = 0
            AMatrix(2 * i + 1, 3) = PointToAdd.Longitude
            AMatrix(2 * i + 1, 4) = PointToAdd.Latitude
            AMatrix(2 * i + 1, 5) = 1

            YMatrix(2 * i, 0) = PointToAdd.X
            YMatrix(2 * i + 1, 0) = PointToAdd.Y
        Next i

        ' These steps compute the least-squares solution (AᵀA)⁻¹Aᵀy; with exactly three points A
        ' is square, and if it is invertible the fit passes through every point exactly.
        ReDim TMatrix(5, 2 * Count - 1)
        MatrixTranspose(AMatrix, TMatrix)

        MatrixMultiply(TMatrix, AMatrix, XMatrix)
        MatrixInverse(XMatrix)
        MatrixMultiply(XMatrix, TMatrix, ZMatrix)

        ' The result is 6×1: rows 0 to 2 feed X and rows 3 to 5 feed Y, in the order TransformPoint
        ' reads them.
        MatrixMultiply(ZMatrix, YMatrix, TransformationMatrix)

        MapCalibrated = True
    End Sub

    Public Sub GetPoint(ByVal Reference As String, ByRef X As Double, ByRef Y As Double, ByRef Longitude As Double, ByRef Latitude As Double)
        Dim PointToGet As Point

        ' Lookup is by key, so an unknown Reference makes the Collection raise an error.
        PointToGet = Points.Item(Reference)

        X = PointToGet.X
        Y = PointToGet.Y
        Longitude = PointToGet.Longitude
        Latitude = PointToGet.Latitude
    End Sub

    Public Sub New()

        'define an empty collection
        Points = New Collection
        MapCalibrated = False
    End Sub

    Public Sub RemovePoint(ByVal Reference As String)
        Points.Remove(Reference)
        MapCalibrated = False
    End Sub

    Public Sub TransformPoint(ByRef X As Double, ByRef Y As Double, ByVal Longitude As Double, ByVal Latitude As Double)
        If Not MapCalibrated Then
            Err.Raise(vbObjectError + 515, "OGPS.MapCalibration", "The map has not been calibrated.")
            Exit Sub
        End If

        ' Example: coefficients 2, 0, 10, 0, -3, 5 with longitude 1 and latitude 2 give X = 12 and
        ' Y = -1.
        X = Longitude * TransformationMatrix(0, 0) + Latitude * TransformationMatrix(1, 0) + TransformationMatrix(2, 0)
        Y = Longitude * TransformationMatrix(3, 0) + Latitude * TransformationMatrix(4, 0) + TransformationMatrix(5, 0)
    End Sub

    Public Sub UpdatePoint(ByVal Reference As String, ByVal X As Double, ByVal Y As Double, ByVal Longitude As Double, ByVal Latitude As Double)
        Dim PointToUpdate As Point

        ' Point is a structure, so this is a copy and changing it leaves the stored entry
        ' untouched; that is why the entry is removed and re-added under the same key. Re-adding
        ' moves it to the end of the collection, which changes the row order in Calibrate but not
        ' the fitted result.
        PointToUpdate = Points(Reference)
        PointToUpdate.Reference = Reference
        PointToUpdate.X = X
        PointToUpdate.Y = Y
        PointToUpdate.Longitude = Longitude
        PointToUpdate.Latitude = Latitude
        Points.Remove(Reference)
        Points.Add(PointToUpdate, Reference)
        MapCalibrated = False
    End Sub

    ''' <summary>
    ''' Computes C = A·B. It sizes C from A's rows and B's columns and sums over A's columns, so B
    ''' must have as many rows as A has columns. ReDim replaces the caller's array, which is how
    ''' TransformationMatrix receives its 6×1 result.
    ''' </summary>
    Private Sub MatrixMultiply(ByRef AMatrix(,) As Double, ByRef BMatrix(,) As Double, ByRef CMatrix(,) As Double)
        Dim Index As Integer, Row As Integer, Column As Integer
        Dim Mdim As Integer, Kdim As Integer, Ndim As Integer

        Mdim = AMatrix.GetUpperBound(0)
        Kdim = BMatrix.GetUpperBound(1)
        Ndim = AMatrix.GetUpperBound(1)

        ReDim CMatrix(Mdim, Kdim)

        For Row = 0 To Mdim
            For Column = 0 To Kdim
                CMatrix(Row, Column) = 0
                For Index = 0 To Ndim
                    CMatrix(Row, Column) = CMatrix(Row, Column) + AMatrix(Row, Index) * BMatrix(Index, Column)
                Next Index
            Next Column
        Next Row
    End Sub

    Private Sub MatrixTranspose(ByRef AMatrix(,) As Double, ByRef TMatrix(,) As Double)
        Dim Row As Integer, Column As Integer
        Dim Mdim As Integer, Ndim As Integer

        Mdim = AMatrix.GetUpperBound(0)
        Ndim = AMatrix.GetUpperBound(1)

        ReDim TMatrix(Ndim, Mdim)

        For Row = 0 To Mdim
            For Column = 0 To Ndim
                TMatrix(Column, Row) = AMatrix(Row, Column)
            Next Column
        Next Row
    End Sub

    ''' <summary>
    ''' Inverts a square matrix in place by Gauss-Jordan elimination, pivoting on each diagonal
    ''' entry in turn. The pivot row is scaled, the pivot is replaced by its reciprocal and every
    ''' other row is reduced, so afterward the array holds the inverse without a separate identity
    ''' matrix. A zero on the diagonal in any pass yields infinities or NaN instead of an inverse.
    ''' </summary>
    Private Sub MatrixInverse(ByRef AMatrix(,) As Double)
        Dim Index As Integer, j As Integer, i As Integer
        Dim n As Integer

        n = AMatrix.GetUpperBound(0)

        For Index = 0 To n
            For j = 0 To n
                If j <> Index Then
                    AMatrix(Index, j) = AMatrix(Index, j) / AMatrix(Index, Index)
                End If
            Next j
            AMatrix(Index, Index) = 1 / AMatrix(Index, Index)

            For i = 0 To n
                If i <> Index Then
                    For j = 0 To n
                        If j <> Index Then
                            AMatrix(i, j) = AMatrix(i, j) - AMatrix(i, Index) * AMatrix(Index, j)
                        End If
                    Next j
                    AMatrix(i, Index) = -AMatrix(i, Index) * AMatrix(Index, Index)
                End If
            Next i
        Next Index
    End Sub

    ''' <summary>
    ''' Set only by Calibrate and cleared by every change to Points.
    ''' </summary>
    Private MapCalibrated As Boolean
    ''' <summary>
    ''' Holds zeros until the first Calibrate replaces it.
    ''' </summary>
    Private TransformationMatrix(5, 0) As Double

    'the following collection holds the control points
    Private Points As Collection
End Class
