''' <summary>
''' The capture plot of frmTriggerDiagnostics. Column j of the two-dimensional arrays is plot row j + 1.
''' yRaw is Single because each value is saved to a .peDiag file as 4 bytes. Every array is Nothing
''' until LoadGraphicsData sizes it.
''' </summary>
Public Structure graphType
  Public indexMin As Integer
  Public indexMax As Integer
  Public indexOffset As Integer
  Public cursorAIndex As Integer
  Public cursorBIndex As Integer
  Public frameWidth As Integer
  Public xMin As Single
  Public xMax As Single
  Public xRaw() As Single
  Public yRaw(,) As Single
  Public xData(,) As Single
  Public yData(,) As Single
  Public yMin() As Single
  Public yMax() As Single
  Public yMinAxis() As Single
  Public yMaxAxis() As Single
  Public windowLeft() As Single
  Public windowTop() As Single
  Public windowWidth() As Single
  Public windowHeight() As Single
End Structure
