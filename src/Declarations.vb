' DataRange tracks the extent of the measured values and a wider range for the graph axis. By
' default the axis range is the value range padded by half its width on each side, clamped at zero
' for nonnegative measurements. Setting GraphLow or GraphHigh to a new value marks the axis as
' adjusted by hand. While that mark holds, SetValueRange keeps the axis unless a reset is
' requested or the axis range is invalid.
Option Strict On
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.Drawing

#Region " Non-Form Class Declarations "


' ##########################################################################################################################
'
' CLASS DataRange
'
' ##########################################################################################################################


Public Class DataRange

   Private varNonnegative As Boolean
   Private varValueLow As Double
   Private varValueHigh As Double
   Private varGraphLow As Double
   Private varGraphHigh As Double
   ''' <summary>
   ''' Set only when GraphLow or GraphHigh receives a different value, and cleared by
   ''' ResetGraphRange.
   ''' </summary>
   Private GraphRangeAdjusted As Boolean

   Public Sub New(ByRef Measurement As frmMain.MeasurementEnum)

      Select Case Measurement
         Case frmMain.MeasurementEnum.Speed, frmMain.MeasurementEnum.PointSpeed, frmMain.MeasurementEnum.HeartRate
            varNonnegative = True
         Case Else
            varNonnegative = False
      End Select

   End Sub

   Public Sub SetValueRange(ByRef MeasurementRange As frmMain.MeasurementRangeStructure, ByRef ResetGraphRange As Boolean)
      varValueLow = MeasurementRange.ValueLow
      varValueHigh = MeasurementRange.ValueHigh
      If ResetGraphRange Or Not GraphRangeAdjusted Or Not GraphRangeValid Then Me.ResetGraphRange()
   End Sub

   Public Sub ResetGraphRange()
      ' Values from 10 to 30 give a range of 20, so the graph spans 0 to 40.
      varGraphLow = varValueLow - ValueRange * 0.5
      varGraphHigh = varValueHigh + ValueRange * 0.5
      ' For speed, point speed and heart rate, values from 2 to 10 would give -2 to 14, so the low
      ' end is clamped and the graph spans 0 to 14.
      If varNonnegative And varGraphLow < 0 Then varGraphLow = 0
      GraphRangeAdjusted = False
   End Sub
   Public ReadOnly Property Nonnegative() As Boolean
      Get
         Return varNonnegative
      End Get
   End Property
   Public ReadOnly Property ValueLow() As Double
      Get
         Return varValueLow
      End Get
   End Property
   Public ReadOnly Property ValueHigh() As Double
      Get
         Return varValueHigh
      End Get
   End Property
   Public ReadOnly Property ValueRange() As Double
      Get
         Return varValueHigh - varValueLow
      End Get
   End Property
   Public Property GraphLow() As Double
      Get
         Return varGraphLow
      End Get
      Set(ByVal value As Double)
         ' Assigning the current value does not mark the range as adjusted.
         If varGraphLow <> value Then
            varGraphLow = value
            GraphRangeAdjusted = True
         End If
      End Set
   End Property
   Public Property GraphHigh() As Double
      Get
         Return varGraphHigh
      End Get

      Set(ByVal value As Double)
         If varGraphHigh <> value Then
            varGraphHigh = value
            GraphRangeAdjusted = True
         End If
      End Set
   End Property
   Public ReadOnly Property GraphRange() As Double
      Get
         Return varGraphHigh - varGraphLow
      End Get
   End Property
   Public ReadOnly Property GraphRangeValid() As Boolean
      Get
         ' When all values are equal, as in 5 to 5, the reset gives a graph range of zero, which
         ' counts as invalid, so every later SetValueRange resets it again.
         Return GraphRange > 0 And Not Double.IsInfinity(GraphRange) And Not Double.IsNaN(GraphRange)
      End Get
   End Property
End Class
#End Region
