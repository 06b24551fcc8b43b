' Holds acquired data: a count nMax, time values, header bytes and a y array of dataAcqSubType.
#Region "Imports"
Imports System
Imports System.IO.Ports
#End Region

Public Structure dataAcqDataType
  Dim nMax As Integer
  Dim time() As Single
  Dim header() As Byte
  Dim y() As dataAcqSubType

End Structure
