' Holds a low index byte and a high index byte for rpm, and the same pair for load.
Option Strict On
Option Explicit On

Public Structure cursorDataType
  Dim rpmIndexLow As Byte
  Dim rpmIndexHigh As Byte
  Dim loadIndexLow As Byte
  Dim loadIndexHigh As Byte
End Structure
