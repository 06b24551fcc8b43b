''' <summary>
''' The grid lines of a frmPlot axis: xNum by yNum divisions.
''' </summary>
Public Structure gridType
  Public enable As Boolean
  Public xNum As Integer
  Public yNum As Integer
  Public foreColor As Color
  Public thickness As Single
End Structure
