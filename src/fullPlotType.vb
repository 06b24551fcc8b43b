''' <summary>
''' The whole-run overview of a frmPlot axis. timeScreen and yScreen (point, channel 0 to 32) are
''' Nothing until frmPlot.loadData sizes them.
''' </summary>
Public Structure fullPlotType
  Public top As Single
  Public left As Single
  Public height As Single
  Public width As Single
  Public timeScreen() As Single
  Public yScreen(,) As Single
End Structure
