''' <summary>
''' One plotted channel of frmPlot. yData and yScreenData are Nothing until frmPlot.loadData sizes them.
''' </summary>
Public Structure lineType
  Public defined As Boolean
  Public enable As Boolean
  Public foreColor As Color
  Public thickness As Single
  Public format As String
  Public rescaleFlag As Boolean
  Public yData() As Single
  Public yScreenData() As Single
  Public yMin As Single
  Public yMax As Single
End Structure
