''' <summary>
''' One user compensation table's settings. The arrays are Nothing until InitData sizes them.
''' </summary>
Public Structure userType
  Dim enable As Byte
  Dim type As Byte
  Dim channel As Byte
  Dim typeArray() As Short
  Dim channelArray() As Short
  Dim nameArray() As Byte
  Dim nameString As String
  Dim channelFormat As String
  Dim typeFormat As String
End Structure
