' Holds a labelled raw and calibrated Single reading, with its format and a cellType.
Option Strict On
Option Explicit On

Public Structure RealTimeUserSubType
  Public cell As cellType
  Public label As String
  Public raw As Single
  Public cal As Single
  Public format As String
End Structure
