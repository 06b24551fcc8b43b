''' <summary>
''' Describes one plot: a time range with samples, lines, colors, thickness, a top, left, height and
''' width placement, a grid, cursors with a selected index, an index range and full-plot settings.
''' </summary>
Public Structure axisType
  Public timeMin As Single
  Public timeMax As Single
  Public time() As Single
  Public timeScreenData() As Single
  Public timeFormat As String

  Public lines() As lineType
  Public zoomState As Boolean

  Public backColor As Color
  Public borderColor As Color
  Public thickness As Single

  Public top As Single
  Public left As Single
  Public height As Single
  Public width As Single

  Public grid As gridType

  Public cursorSelectedIndex As Integer
  Public cursor() As cursorType

  Public indexMin As Integer
  Public indexMax As Integer

  Public fullPlot As fullPlotType

End Structure
