''' <summary>
''' Declared for realTimeLambda; no code reads or writes its members.
''' </summary>
Public Structure realTimeLambdaType
  Public lambda As Single
End Structure
