' Bundles byte arrays for info and password text beside string forms, rpm and load point counts
' with labels and UInt16 arrays, and a two-dimensional UInt16 ignitionSwapped array.
Imports System.Runtime.CompilerServices

Public Structure arrayDataType
  Dim ignition As engineArrayType

  Dim infoStringArray() As Byte
  Dim infoString As String

  Dim passwordArray() As Byte
  Dim passwordGuessArray() As Byte

  Dim rpmPoints As Byte
  Dim rpmFormat As String
  Dim rpmLabels() As String

  Dim rpmArray() As UInt16
  Dim rpmMax As Single
  Dim rpmMin As Single

  Dim loadPoints As Byte
  Dim loadFormat As String
  Dim loadLabels() As String

  Dim loadArray() As UInt16

  Dim ignitionSwapped(,) As UInt16
End Structure
