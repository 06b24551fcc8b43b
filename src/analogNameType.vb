''' <summary>
''' Each structure pairs a byte array with either a name string or a Single.
''' </summary>
Public Structure analogNameType
  Dim nameArray() As Byte
  Dim nameString As String
End Structure

Public Structure analogCalType
  Dim calArray() As Byte
  Dim calValue As Single
End Structure
