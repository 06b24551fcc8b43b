' Groups ignition compensation values as Singles; its two arrays are Nothing until code sizes
' them.
Option Strict On
Option Explicit On

Public Structure FactorsDataType
  Dim airTempIgnitionComp As Single
  Dim waterTempIgnitionComp As Single
  Dim mapIgnitionComp As Single
  Dim userIgnitionComp() As Single
  Dim ignitionAngleLookup As Single
  Dim digitalInputIgnComp As Single
  Dim cylinderCompIgnition() As Single
End Structure
