''' <summary>
''' Holds a progress fraction clamped to the range 0 to 1. It is built from either a fraction or a
''' part and a whole, and it is read back as the raw value, a 0 to 100 integer or a percent string.
''' </summary>
Public Structure Progress
  Private _progressValue As Decimal
  Friend Sub New(ByVal progressPercent As Decimal)
    If progressPercent > 1 Then
      _progressValue = 1
    ElseIf progressPercent < 0 Then
      _progressValue = 0
    Else
      _progressValue = progressPercent
    End If
  End Sub
  Friend Sub New(ByVal part As Decimal, ByVal whole As Decimal)
    If whole > 0 Then
      ' A whole of zero or less gives 0 instead of dividing; for example, part 3 and whole 4 give
      ' 0.75.
      _progressValue = part / whole
    Else
      _progressValue = 0
    End If
    If _progressValue > 1 Then
      _progressValue = 1
    ElseIf _progressValue < 0 Then
      _progressValue = 0
    End If
  End Sub
  Public ReadOnly Property Progress_Value As Decimal
    Get
      Return _progressValue
    End Get
  End Property
  Public ReadOnly Property Progress_ForProgressBar As Integer
    Get
      Return CInt(_progressValue * 100)
    End Get
  End Property
  Public ReadOnly Property Progress_String(Optional ByVal numberOfDecimalPlaces As Integer = 0) As String
    Get
      ' A decimal count outside 0 to 6 falls back to 0. The "p" format multiplies by 100, so 0.5
      ' with one place shows as 50.0 %.
      If numberOfDecimalPlaces < 0 OrElse numberOfDecimalPlaces > 6 Then numberOfDecimalPlaces = 0
      Dim fmt As String = "p" & numberOfDecimalPlaces.ToString
      Return _progressValue.ToString(fmt)
    End Get
  End Property
End Structure
