''' <summary>
''' Converts colors between an RGB form and an HSV form in which all three HSV components, hue
''' included, are scaled to 0..255, and carries one RGB and HSV pair in an event-argument object.
''' HSVtoRGB(HSV) does the real HSV-to-RGB work; the integer overloads and HSVtoColor wrap their
''' inputs in an HSV and route through it, and HSVtoColor then builds a System.Drawing.Color from
''' the result. RGBtoHSV runs the reverse path. Both conversions work on Decimal fractions of 0..1
''' and round back to integers with CInt, so a round trip can move a value by a step. The
''' conversions keep no state and depend only on their arguments.
''' </summary>
Public Class ColorChangedEventArgs
  Inherits EventArgs
  ''' <summary>
  ''' Both values are set only by the constructor and exposed through read-only properties, and
  ''' since RGB and HSV are structures each Get hands back a copy.
  ''' </summary>
  Private mRGB As ColorHandler.RGB
  Private mHSV As ColorHandler.HSV

  Public Sub New(ByVal RGB As ColorHandler.RGB, ByVal HSV As ColorHandler.HSV)
    mRGB = RGB
    mHSV = HSV
  End Sub

  Public ReadOnly Property RGB() As ColorHandler.RGB
    Get
      Return mRGB
    End Get
  End Property

  Public ReadOnly Property HSV() As ColorHandler.HSV
    Get
      Return mHSV
    End Get
  End Property

End Class

Public Class ColorHandler

#Region "Structures"

  Public Structure RGB
    Public Red As Integer
    Public Green As Integer
    Public Blue As Integer

    Public Sub New(ByVal R As Integer, ByVal G As Integer, ByVal B As Integer)
      Red = R
      Green = G
      Blue = B
    End Sub

    Public Overrides Function ToString() As String
      Return String.Format("({0}, {1}, {2})", Red, Green, Blue)
    End Function

  End Structure

  Public Structure HSV
    Public Hue As Integer
    Public Saturation As Integer
    Public Value As Integer

    Public Sub New(ByVal H As Integer, ByVal S As Integer, ByVal V As Integer)
      Hue = H
      Saturation = S
      Value = V
    End Sub

    Public Overrides Function ToString() As String
      Return String.Format("({0}, {1}, {2})", Hue, Saturation, Value)
    End Function

  End Structure

#End Region

#Region "Conversions"

  Public Shared Function HSVtoRGB(ByVal H As Integer, ByVal S As Integer, ByVal V As Integer) As RGB
    Return HSVtoRGB(New HSV(H, S, V))
  End Function

  Public Shared Function HSVtoColor(ByVal HSV As HSV) As Color
    Dim RGB As RGB = HSVtoRGB(HSV)
    ' Color.FromArgb gives full alpha and rejects any component outside 0..255.
    Return Color.FromArgb(RGB.Red, RGB.Green, RGB.Blue)
  End Function

  Public Shared Function HSVtoColor(ByVal H As Integer, ByVal S As Integer, ByVal V As Integer) As Color
    Return HSVtoColor(New HSV(H, S, V))
  End Function


  ''' <summary>
  ''' Implements the conversion from HSV to RGB color
  ''' </summary>
  Public Shared Function HSVtoRGB(ByVal HSV As HSV) As RGB
    Dim H, S, V, F, P, Q, T, R, G, B As Decimal
    Dim I As Integer

    ' Hue 0..255 is stretched to 0..360 degrees, and Mod 360 folds Hue 255 (360 degrees) back to
    ' 0, so Hue 0 and Hue 255 both give red.
    H = CDec(HSV.Hue) / 255 * 360 Mod 360
    S = CDec(HSV.Saturation) / 255
    V = CDec(HSV.Value) / 255
    If S = 0 Then
      '' achromatic (grey)
      R = V
      G = V
      B = V
    Else
      Dim Sector As Decimal = H / 60              '' sector 0 to 5
      ' With H below 360 the floor gives sectors 0 to 5; for example Hue 128 gives H of about
      ' 180.7, I = 3 and F of about 0.012.
      I = CInt(Math.Floor(Sector))
      F = Sector - I         '' fractional part of h
      P = V * (1 - S)
      Q = V * (1 - S * F)
      T = V * (1 - S * (1 - F))

      ' P, Q and T are the low, falling and rising channel levels, and the sector decides which
      ' channel gets which; with S = V = 1 and Hue 128, G = Q is about 0.988, which becomes 252.
      Select Case I
        Case 0
          R = V
          G = T
          B = P
        Case 1
          R = Q
          G = V
          B = P
        Case 2
          R = P
          G = V
          B = T
        Case 3
          R = P
          G = Q
          B = V
        Case 4
          R = T
          G = P
          B = V
        Case 5
          R = V
          G = P
          B = Q
      End Select
    End If

    ' Each 0..1 channel is scaled back and rounded by CInt, with ties to even; HSV(0, 255, 255)
    ' gives P = T = 0 in sector 0, so the result is RGB(255, 0, 0).
    Return New RGB(CInt(R * 255), CInt(G * 255), CInt(B * 255))
  End Function

  ''' <summary>
  ''' Implements the conversion from RGB to HSV color
  ''' </summary>
  Public Shared Function RGBtoHSV(ByVal RGB As RGB) As HSV
    Dim Min, Max, Delta, R, G, B As Decimal
    Dim H, S, V As Decimal

    R = CDec(RGB.Red) / 255
    G = CDec(RGB.Green) / 255
    B = CDec(RGB.Blue) / 255

    Min = Math.Min(Math.Min(R, G), B)
    Max = Math.Max(Math.Max(R, G), B)

    V = Max                '' v
    Delta = Max - Min
    ' Black and every grey have no hue, so hue and saturation are both set to zero.
    If Max = 0 Or Delta = 0 Then

      S = 0
      H = 0                '' h is undefined

    Else

      S = Delta / Max        '' s
      ' The largest channel picks the hue third; red is tested first, so a tie between channels
      ' goes to the earlier branch.
      If R = Max Then
        H = (G - B) / Delta    '' between yellow & magenta
      ElseIf G = Max Then
        H = 2 + (B - R) / Delta  '' between cyan & yellow
      Else
        H = 4 + (R - G) / Delta  '' between magenta & cyan
      End If

    End If

    H *= 60                '' degrees
    ' Only the red branch can go negative, when B exceeds G; for example RGB(255, 0, 255) gives
    ' -1, then -60 degrees, then 300.
    If H < 0 Then
      H += 360
    End If

    ' Degrees are scaled back to 0..255, so 300 degrees becomes about 212.5 and CInt yields 212.
    Return New HSV(CInt(H / 360 * 255), CInt(S * 255), CInt(V * 255))

  End Function


#End Region


End Class
