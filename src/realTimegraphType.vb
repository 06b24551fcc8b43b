''' <summary>
''' The plot of frmRealTimePlot. timeCounter is Integer, so the difference of two samples can go
''' negative when the unit's counter rolls over. Every array is Nothing until InitGraphicsData sizes it.
''' </summary>
Public Structure realTimegraphType
  Public indexMax As Integer
  Public indexEnd As Integer
  Public cursorAIndex As Integer
  Public cursorBIndex As Integer
  Public xMin As Single
  Public xMax As Single
  Public xRaw() As Single
  Public timeCounter() As Integer
  Public yRaw(,) As Single
  Public xData(,) As Single
  Public yData(,) As Single
  Public yMin() As Single
  Public yMax() As Single
  Public windowLeft() As Single
  Public windowTop() As Single
  Public windowWidth() As Single
  Public windowHeight() As Single
End Structure
