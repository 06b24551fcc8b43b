''' <summary>
''' The gradient and tracer settings of a grid. gradientType and tracerType are Bytes and numAverages
''' a Single, as the config file stores them.
''' </summary>
Public Structure myGradientStruct
  Public format As String
  Public gradientEnable As Boolean
  Public gradientType As Byte
  Public tracerEnable As Boolean
  Public tracerType As Byte
  Public tracerColor As Color
  Public minValue As Single
  Public maxValue As Single
  Public minLambdaValue As Single
  Public maxLambdaValue As Single
  Public numAverages As Single
  Public gridMin As Single
  Public gridMax As Single
End Structure

''' <summary>
''' One of the five colour stops of a gradient: the value it stands at and its colour.
''' </summary>
Public Structure myGradientColorStruct
  Public value As Single
  Public red As Integer
  Public green As Integer
  Public blue As Integer
  Public rgb As Color
End Structure
