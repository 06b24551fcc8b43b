Partial Module frmGlobal

    ''' <summary>
    ''' PWM values are halved for display, so 75 shows as "37.5".
    ''' </summary>
    Public Function EcuUnitsToIacPosition(ByVal pos As Byte) As String
        ' returns the string for the IAC position in %

        If engineData.iacType = IAC_TYPE_STAR Or engineData.iacType = IAC_TYPE_STEPPER Then
            ' steps
            Return pos.ToString("F0")
        Else
            ' pwm
            Return (pos / 2.0#).ToString("F1")
        End If
    End Function

    Public Function IacPositionToEcuUnits(ByVal pos As Single) As Byte
        ' receives the % of duty cycle or steps and returns the ECU-accepted form

        Dim desiredPos As Single    ' holds the position that will be returned by this fn

        desiredPos = pos

        ' make sure position is >= 0
        If (desiredPos < 0) Then
            desiredPos = 0
        End If

        If engineData.iacType = IAC_TYPE_STAR Or engineData.iacType = IAC_TYPE_STEPPER Then
            ' steps
            If desiredPos > 255 Then
                desiredPos = 255
            End If

            ' CByte rounds rather than truncates; the clamps keep it within 0 to 255.
            Return CByte(desiredPos)

        Else
            ' pwm
            If desiredPos > 100 Then
                desiredPos = 100
            End If

            ' Duty cycle is stored at half-percent resolution, so 37.5% becomes 75; the 100% clamp
            ' keeps the result at most 200.
            Return CByte(desiredPos * 2)
        End If
    End Function
End Module
