''' <summary>
''' A pressure compensation table: 4 TPS rows by 8 pressure columns. The arrays are Nothing until sized.
''' </summary>
Public Structure p_compType
  Dim array(,) As Short
  Dim pressureArray() As Short
  Dim tpsArray() As Short
End Structure
