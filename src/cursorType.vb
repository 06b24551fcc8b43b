' One plot cursor, with its screen time, sample index, thickness and color.
Option Strict On
Option Explicit On

Public Structure cursorType
  Public timeScreen As Single
  Public index As Integer
  Public thickness As Single
  Public color As System.Drawing.Color
End Structure
