''' <summary>
''' The saved state of one window (index 0 is the main window). Each field is written to and read
''' from the config file as 4 bytes, open as 1.
''' </summary>
Public Structure windowType
  Public windowState As Integer
  Public top As Integer
  Public left As Integer
  Public height As Integer
  Public width As Integer
  Public open As Boolean
End Structure
