''' <summary>
''' Four bytes giving the row and column for a label and for its data.
''' </summary>
Public Structure cellType
  Dim rowLabel As Byte
  Dim colLabel As Byte
  Dim rowData As Byte
  Dim colData As Byte
End Structure
