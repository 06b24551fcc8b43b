' Converts between display values and the scaled integers the ECU stores, checks the shared
' engineData settings, and supplies byte, string and label helpers. Every XToEcuUnits function
' clamps its input to a range whose scaled result fits the return type, then multiplies by a fixed
' factor; the matching EcuUnitsTo function divides by that factor. Pressure, temperature and
' lambda conversions also read unit flags in engineData, so those flags must hold valid values
' before anything is converted. CheckForBadData resets out-of-range settings and then rebuilds the
' load and RPM axis labels from arrayData. createLoadControlDefaults builds load breakpoints with
' the same converters that SetupLoadLabels uses to turn them back into text.
Imports System.IO
Imports System.Text

Partial Module frmGlobal


    ''' <summary>
    ''' Stored value is hundredths of a gram per rev, so 250 units reads 2.5; VB's / always divides
    ''' in floating point, so no fraction is lost.
    ''' </summary>
    Public Function EcuUnitsToGramsPerRev(ByVal x As Short) As Single
        EcuUnitsToGramsPerRev = CSng(x / 100)
    End Function
    ''' <summary>
    ''' Clamping to 0..100 caps the result at 10000 units; CShort rounds to nearest, so 1.234
    ''' becomes 123.
    ''' </summary>
    Public Function GramsPerRevToEcuUnits(ByVal x As Single) As Short
        Dim sTmp As Single = x
        If sTmp > 100 Then sTmp = 100
        If sTmp < 0 Then sTmp = 0
        GramsPerRevToEcuUnits = CShort(sTmp * 100)
    End Function
    ''' <summary>
    ''' Fiftieths of a gram per second: 100 units reads 2.0.
    ''' </summary>
    Public Function EcuUnitsToGramsPerSec(ByVal x As Short) As Single
        EcuUnitsToGramsPerSec = CSng(x / 50)
    End Function
    ''' <summary>
    ''' The 0..650 clamp keeps 650 × 50 = 32500 within Short range, so the pass through UShort
    ''' returns the same number as a Short.
    ''' </summary>
    Public Function GramsPerSecToEcuUnits(ByVal x As Single) As Short
        Dim sTmp As Single = x
        If sTmp < 0 Then sTmp = 0
        If sTmp > 650 Then sTmp = 650
        Dim sValue As UShort = CUShort(sTmp * 50)
        GramsPerSecToEcuUnits = CShort(sValue)
    End Function
    ''' <summary>
    ''' Tenths of a degree: 12.5 becomes 125, and the ±3000 clamp keeps results within ±30000.
    ''' </summary>
    Public Function AngleToEcuUnits(ByVal angle As Single) As Short
        Dim tmpAngle As Single
        tmpAngle = angle
        If (tmpAngle > 3000) Then tmpAngle = 3000
        If (tmpAngle < -3000) Then tmpAngle = -3000
        AngleToEcuUnits = CShort(tmpAngle * 10)
    End Function
    ''' <summary>
    ''' Inverse of AngleToEcuUnits: -200 units reads -20.0.
    ''' </summary>
    Public Function EcuUnitsToAngle(ByVal angle As Short) As Single
        EcuUnitsToAngle = CSng(angle / 10)
    End Function
    ''' <summary>
    ''' Unsigned hundredths: 1500 units reads 15.0.
    ''' </summary>
    Public Function EcuUnitsToTime(ByVal time As UShort) As Single
        EcuUnitsToTime = CSng(time / 100)
    End Function
    ''' <summary>
    ''' The 0..600 clamp allows up to 60000 units, which needs the unsigned return type; the
    ''' parameter is ByVal, so clamping leaves the caller's variable alone.
    ''' </summary>
    Public Function TimeToEcuUnits(ByVal time As Single) As UShort
        If (time > 600) Then time = 600
        If (time < 0) Then time = 0
        TimeToEcuUnits = CUShort(time * 100)
    End Function
    ''' <summary>
    ''' Tenths: 125 units reads 12.5.
    ''' </summary>
    Public Function EcuUnitsToCurrent(ByVal current As UShort) As Single
        EcuUnitsToCurrent = CSng(current / 10)
    End Function
    ''' <summary>
    ''' The 0..6000 clamp gives at most 60000 units.
    ''' </summary>
    Public Function CurrentToEcuUnits(ByVal current As Single) As UShort
        If (current > 6000) Then current = 6000
        If (current < 0) Then current = 0
        CurrentToEcuUnits = CUShort(current * 10)
    End Function
    ''' <summary>
    ''' The ECU value is hundredths of psi; when systemPressureType is 1 the input is taken as kPa
    ''' and converted first. Example: 101.325 kPa gives 14.696 psi, and ×100 rounds to 1470. The
    ''' ±327 clamp keeps the result within ±32700.
    ''' </summary>
    Public Function PressureToEcuUnits(ByVal pressure As Single) As Short
        Dim pressurePSI As Single
        Dim ret As Short

        If (engineData.systemPressureType = 1) Then
            pressurePSI = kpa2psi((pressure))
        Else
            pressurePSI = pressure
        End If

        If (pressurePSI > 327) Then pressurePSI = 327
        If (pressurePSI < -327) Then pressurePSI = -327
        ret = CShort((pressurePSI * 100))

        Return (ret)
    End Function
    ''' <summary>
    ''' Uses the same systemPressureType flag as PressureToEcuUnits: with flag 1, 1470 units becomes
    ''' about 10135 after psi2kpa and 101.35 kPa after the division; otherwise it reads 14.70.
    ''' </summary>
    Public Function EcuUnitsToPressure(ByVal pressure As Short) As Single
        Dim pressurePSI As Single
        Dim ret As Single

        pressurePSI = pressure
        If (engineData.systemPressureType = 1) Then
            ret = psi2kpa(pressurePSI)
        Else
            ret = pressure
        End If

        Return ((ret / 100.0))
    End Function
    ''' <summary>
    ''' Twentieths of a millisecond: 50 units reads 2.5.
    ''' </summary>
    Public Function EcuUnitsToDwellTime(ByVal x As Byte) As Single
        EcuUnitsToDwellTime = CSng(x / 20)
    End Function
    Public Function DwellTimeToEcuUnits(ByVal x As Single) As Byte
        ' 12.5 × 20 = 250 is the largest scaled value kept, which fits in a Byte.
        If x > 12.5 Then x = 12.5
        If x < 0 Then x = 0

        DwellTimeToEcuUnits = CByte(x * 20)  ' msec to .05 msec
    End Function
    ''' <summary>
    ''' Hundredths of a volt: 1380 units reads 13.8.
    ''' </summary>
    Public Function EcuUnitsToBatteryVolts(ByVal x As UShort) As Single
        EcuUnitsToBatteryVolts = CSng(x / 100)
    End Function
    Public Function BatteryVoltsToEcuUnits(ByVal x As Single) As UShort
        If x > 30 Then x = 30
        If x < 0 Then x = 0

        BatteryVoltsToEcuUnits = CUShort(x * 100) ' v to 0.01 v
    End Function
    ''' <summary>
    ''' Tenths of a percent with a 0..3000 clamp: 45.5 becomes 455, and the top is 30000.
    ''' </summary>
    Public Function PercentToEcuUnits(ByVal percent As Single) As Short
        If (percent > 3000) Then percent = 3000
        If (percent < 0) Then percent = 0
        PercentToEcuUnits = (CShort((percent) * 10))
    End Function
    ''' <summary>
    ''' 455 units reads 45.5.
    ''' </summary>
    Public Function EcuUnitsToPercent(ByVal percent As Short) As Single
        EcuUnitsToPercent = CSng(percent / 10)
    End Function
    ''' <summary>
    ''' Thousandths of lambda. With scaleFlag set and lambdaDisplayType 1, the result is multiplied
    ''' by lambdaStochRatio / 100; for example, with a ratio field of 1470, 1000 units gives 1.0 and
    ''' then 14.7. Without scaleFlag the display setting is ignored.
    ''' </summary>
    Public Function EcuUnitsToLambda(ByVal lambda As Short, Optional scaleFlag As Boolean = False) As Single
        Dim tmpLambda As Single
        tmpLambda = CSng(lambda / 1000)
        If scaleFlag Then
            If engineData.lambdaDisplayType = 1 Then tmpLambda = tmpLambda * engineData.lambdaStochRatio / 100
        End If
        Return (tmpLambda)
    End Function
    ''' <summary>
    ''' Display scaling is undone before clamping, so the 0..30 limit applies to the unscaled value;
    ''' with a ratio field of 1470 and scaling on, 14.7 becomes 1.0 and then 1000 units.
    ''' </summary>
    Public Function LambdaToEcuUnits(ByVal lambda As Single, Optional scaleFlag As Boolean = False) As Short
        Dim x1 As Single

        x1 = lambda
        If scaleFlag Then
            If engineData.lambdaDisplayType = 1 Then x1 = CSng(x1 / (engineData.lambdaStochRatio / 100))
        End If
        If (x1 > 30) Then x1 = 30
        If (x1 < 0) Then x1 = 0

        LambdaToEcuUnits = CShort((x1 * 1000))
    End Function
    ''' <summary>
    ''' Hundredths of lambda, so 0..2.5 spans 0..250. Unlike EcuUnitsToLambda, display scaling
    ''' applies whenever lambdaDisplayType is 1, with no flag to turn it off.
    ''' </summary>
    Public Function EcuUnitsToLambdaByte(ByVal lambda As Short) As Single
        Dim tmpLambda As Single
        tmpLambda = CSng(lambda / 100)
        If engineData.lambdaDisplayType = 1 Then
            tmpLambda = tmpLambda * engineData.lambdaStochRatio / 100
        End If
        Return (tmpLambda)
    End Function
    ''' <summary>
    ''' Same order as LambdaToEcuUnits: unscale, clamp to 0..2.5, then multiply by 100.
    ''' </summary>
    Public Function LambdaByteToEcuUnits(ByVal lambda As Single) As Short
        If engineData.lambdaDisplayType = 1 Then
            lambda = CSng(lambda / (engineData.lambdaStochRatio / 100))
        End If
        If (lambda > 2.5) Then lambda = 2.5
        If (lambda < 0) Then lambda = 0

        LambdaByteToEcuUnits = CShort((lambda * 100))
    End Function
    ''' <summary>
    ''' Half-percent steps: 100 becomes 200, and 37.5 becomes 75.
    ''' </summary>
    Public Function PwmToEcuUnits(ByVal pwm As Single) As Byte
        If (pwm > 100) Then pwm = 100
        If (pwm < 0) Then pwm = 0
        PwmToEcuUnits = CByte(pwm * 2)
    End Function
    ''' <summary>
    ''' The raw value is clamped to the Byte range before halving, so anything above 255 reads
    ''' 127.5.
    ''' </summary>
    Public Function EcuUnitsToPwm(pwm As Short) As Single
        If pwm > 255 Then pwm = 255
        If pwm < 0 Then pwm = 0
        EcuUnitsToPwm = CSng(pwm / 2)
    End Function
    ''' <summary>
    ''' With systemTempType 1 the input is scaled by 9/5 and offset by 32.2 before storing, and the
    ''' ECU holds tenths on that scale. Example: 100 gives 212.2 and then 2122 units. The ±3200
    ''' clamp keeps the result inside Short range.
    ''' </summary>
    Public Function TemperatureToEcuUnits(ByVal temp As Single) As Short
        Dim tmpTemp As Single
        Dim ECUUnits As Short

        If (engineData.systemTempType = 1) Then
            tmpTemp = CSng(((temp * 9.0F / 5.0F) + 32.2))
        Else
            tmpTemp = temp
        End If

        If (tmpTemp > 3200.0F) Then tmpTemp = 3200
        If (tmpTemp < -3200.0F) Then tmpTemp = -3200
        ECUUnits = CShort((tmpTemp * 10))
        Return (ECUUnits)

    End Function
    ''' <summary>
    ''' Inverse of TemperatureToEcuUnits: 2122 units reads 212.2, and with systemTempType 1,
    ''' subtracting 32.2 and scaling by 5/9 returns 100.
    ''' </summary>
    Public Function EcuUnitsToTemperature(ByVal tempF As Short) As Single
        Dim tempTempF As Single
        Dim ret As Single

        tempTempF = CSng((tempF / 10))
        If (engineData.systemTempType = 1) Then
            ret = CSng(((tempTempF - 32.2) * 5.0 / 9.0))
        Else
            ret = tempTempF
        End If
        Return (ret)
    End Function
    ''' <summary>
    ''' Each selector field in engineData indexes a lookup array; a value outside that array's
    ''' bounds is reset, mostly to 0, and its name is appended to tmpMsg. If anything was reset, the
    ''' user gets one message listing every change, and the corrected data goes out through
    ''' SendDataToECU(0). Labels are rebuilt on every call, so engineData and arrayData must already
    ''' be loaded.
    ''' </summary>
    Sub CheckForBadData()
        Dim tmpMsg As String = ""
        With engineData
            If (.triggerWheelType > UBound(triggerWheelTypeArray)) Or
                   (.triggerWheelType < LBound(triggerWheelTypeArray)) Then
                .triggerWheelType = 0
                tmpMsg = tmpMsg & "Trigger Wheel" & vbCrLf
            End If
            If (.triggerSensorType > UBound(triggerSensorTypeArray)) Or
                   (.triggerSensorType < LBound(triggerSensorTypeArray)) Then
                .triggerSensorType = 0
                tmpMsg = tmpMsg & "Trigger Sensor" & vbCrLf
            End If
            If (.triggerFilterType > UBound(triggerFilterTypeArray)) Then
                .triggerFilterType = 0
                tmpMsg = tmpMsg & "Trigger Filter Type" & vbCrLf
            End If
            If (.syncSensorType > UBound(syncSensorTypeArray)) Or
                   (.syncSensorType < LBound(syncSensorTypeArray)) Then
                .syncSensorType = 0
                tmpMsg = tmpMsg & "Sync Sensor" & vbCrLf
            End If
            If (.syncPulsesType > UBound(syncPulsesArray)) Or
                    (.syncPulsesType < LBound(syncPulsesArray)) Then
                .syncPulsesType = 0
                tmpMsg = tmpMsg & "Sync Pulses" & vbCrLf
            End If
            If (.systemPressureType > UBound(systemPressureTypeArray)) Or
                   (.systemPressureType < LBound(systemPressureTypeArray)) Then
                .systemPressureType = 0
                tmpMsg = tmpMsg & "Pressure Units" & vbCrLf
            End If
            If (.ignitionType > UBound(ignitionTypeArray)) Or
                   (.ignitionType < LBound(ignitionTypeArray)) Then
                .ignitionType = 0
                tmpMsg = tmpMsg & "Ignition Type" & vbCrLf
            End If
            If (.tpsSensorType > UBound(tpsSensorArray)) Or
                   (.tpsSensorType < LBound(tpsSensorArray)) Then
                .tpsSensorType = 0
                tmpMsg = tmpMsg & "TPS Type" & vbCrLf
            End If
            If (.mapSensorType > UBound(mapSensorArray)) Or
                   (.mapSensorType < LBound(mapSensorArray)) Then
                .mapSensorType = 0
                tmpMsg = tmpMsg & "MAP Type" & vbCrLf
            End If
            If (.airTempSensorType > UBound(tempSensorArray)) Or
                   (.airTempSensorType < LBound(tempSensorArray)) Then
                .airTempSensorType = 0
                tmpMsg = tmpMsg & "Air Temp Type" & vbCrLf
            End If
            If (.waterTempSensorType > UBound(tempSensorArray)) Or
                  (.waterTempSensorType < LBound(tempSensorArray)) Then
                .waterTempSensorType = 0
                tmpMsg = tmpMsg & "Coolant Temp Type" & vbCrLf
            End If
            If (.numberOfCylindersType > UBound(numberOfCylindersArray)) Or
                   (.numberOfCylindersType < LBound(numberOfCylindersArray)) Then
                .numberOfCylindersType = 0
                tmpMsg = tmpMsg & "Number of Cylinders" & vbCrLf
            End If
            If (.numberOfTachPulsesType > UBound(numberOfTachPulsesArray)) Or
                   (.numberOfTachPulsesType < LBound(numberOfTachPulsesArray)) Then
                .numberOfTachPulsesType = 0
                tmpMsg = tmpMsg & "Number of Tach Pulses" & vbCrLf
            End If
            If (.loadType > UBound(loadControlArray)) Or
                   (.loadType < LBound(loadControlArray)) Then
                .loadType = 0
                tmpMsg = tmpMsg & "Load Control" & vbCrLf
            End If
            If (.systemTempType > UBound(systemTemperatureTypeArray)) Or
                   (.systemTempType < LBound(systemTemperatureTypeArray)) Then
                .systemTempType = 0
                tmpMsg = tmpMsg & "System Temperature Type" & vbCrLf
            End If
            If (.systemPressureType > UBound(systemPressureTypeArray)) Or
                   (.systemPressureType < LBound(systemPressureTypeArray)) Then
                .systemPressureType = 0
                tmpMsg = tmpMsg & "System Pressure Type" & vbCrLf
            End If
            If (.lambdaSensorChannel > UBound(lambdaChannelArray)) Or
                 (.lambdaSensorChannel < LBound(lambdaChannelArray)) Then
                .lambdaSensorChannel = 0
                tmpMsg = tmpMsg & "Lambda Sensor Channel" & vbCrLf
            End If
            ' Values of 200 and above are left as they are; only values between the array's upper
            ' bound and 199 are reset.
            For i As Integer = 0 To UBound(.digitalInputType)
                If .digitalInputType(i) > UBound(digitalInputTypeArray) Then
                    If .digitalInputType(i) < 200 Then
                        .digitalInputType(i) = 0
                        tmpMsg = tmpMsg & "Digital Input #" & CStr(i + 1) & vbCrLf
                    End If
                End If
            Next i
            For i As Integer = 0 To UBound(.digitalOutputType)
                If .digitalOutputType(i) > UBound(digitalOutputTypeArray) Then
                    If .digitalOutputType(i) < 200 Then
                        .digitalOutputType(i) = 0
                        tmpMsg = tmpMsg & "Digital Output #" & CStr(i + 1) & vbCrLf
                    End If
                End If
            Next i
            If .dataAcqStartCondition > UBound(dataAcqStartConditionArray) Then
                .dataAcqStartCondition = 0
                tmpMsg = tmpMsg & "Data Acquisition Start Condition" & vbCrLf
            End If
            If (.triggerReferenceAngle > 6000) Then
                .triggerReferenceAngle = 0
                tmpMsg = tmpMsg & "Trigger Reference Angle Overflow" & vbCrLf
            End If
            For i As Integer = 0 To UBound(.baroIgnCompArray)
                If (.baroIgnCompArray(i) > 6000) Then
                    .baroIgnCompArray(i) = 0
                    tmpMsg = tmpMsg & "Ignition Comp Baro Overflow" & vbCrLf
                End If
            Next
            ' These fields are checked against fixed limits rather than the bounds of a lookup
            ' array.
            If (.cylinderCompIgnitionType > 2) Then
                .cylinderCompIgnitionType = 0
                tmpMsg = tmpMsg & " Ignition Cylinder Comp Type" & vbCrLf
            End If
            If .startingIgnitionAngle > 6000 Then
                .startingIgnitionAngle = 0
                tmpMsg = tmpMsg & "Ignition Starting Angle OverFlow" & vbCrLf
            End If
            For i As Integer = 0 To UBound(.digitalOutputValues)
                If .digitalOutputValues(i) > MAX_RPM Then
                    .digitalOutputValues(i) = 0
                    tmpMsg = tmpMsg & "Digital Output Overflow" & vbCrLf
                End If
            Next
            ' A staged index may equal one past the last breakpoint; only larger values are reset.
            If (.stagedLoadIndex > UBound(arrayData.loadArray) + 1) Then
                .stagedLoadIndex = 0
                tmpMsg = tmpMsg & "Staged Load Index" & vbCrLf
            End If
            If (.stagedRpmIndex > UBound(arrayData.rpmArray) + 1) Then
                .stagedRpmIndex = 0
                tmpMsg = tmpMsg & "Staged RPM Index" & vbCrLf
            End If
            If (.fastInterruptType > 2) Then
                .fastInterruptType = 0
                tmpMsg = tmpMsg & "Shift Cut Type" & vbCrLf
            End If
            If (.fastInterruptCutTimeIndex > 15) Then
                .fastInterruptCutTimeIndex = 0
                tmpMsg = tmpMsg & "Shift Cut Time" & vbCrLf
            End If
            If (.fastInterruptDelayTimeIndex > 16) Then
                .fastInterruptDelayTimeIndex = 0
                tmpMsg = tmpMsg & "Shift Cut Delay" & vbCrLf
            End If
            If (.engineType > UBound(engineTypeArray)) Then
                .engineType = 0
                tmpMsg = tmpMsg & "Engine Type" & vbCrLf
            End If
            For i As Integer = 0 To UBound(engineData.analogChannelFilter)
                If (engineData.analogChannelFilter(i) > UBound(filterTypeArray)) Then
                    engineData.analogChannelFilter(i) = 0
                    tmpMsg = tmpMsg & "Analog Filter " & CStr(i + 1) & vbCrLf
                End If
            Next
            If (.accelType > UBound(accelTypeArray)) Then
                .accelType = 0
                tmpMsg = tmpMsg & "Accel Type" & vbCrLf
            End If
            If (.accelTempType > UBound(accelTempTypeArray)) Then
                .accelTempType = 0
                tmpMsg = tmpMsg & "Accel Temp Type" & vbCrLf
            End If
            If (engineData.accelFilterType > UBound(filterTypeArray)) Then
                engineData.accelFilterType = 0
                tmpMsg = tmpMsg & "Accel Filter " & vbCrLf
            End If
            For i As Integer = 0 To UBound(.user)
                ' An invalid user channel falls back to USER_CHANNEL_NONE rather than 0, and an
                ' invalid IAC type below likewise falls back to IAC_TYPE_NOT_USED.
                If (.user(i).channel > UBound(userInputChannelArray)) Then
                    .user(i).channel = CByte(USER_CHANNEL_NONE)
                    tmpMsg = tmpMsg & "User Input Channel " & CStr(i + 1) & vbCrLf
                End If
            Next
            ' Equal limits are replaced with 100 and -20 degrees (1000 and -200 units); the line
            ' added to the message carries no field name.
            If (.ignitionAngleMax = .ignitionAngleMin) Then
                .ignitionAngleMax = AngleToEcuUnits(100)
                .ignitionAngleMin = AngleToEcuUnits(-20)
                tmpMsg = tmpMsg & " " & vbCrLf
            End If
            If (.iacType > UBound(iacOutputTypeArray)) Then
                .iacType = CByte(IAC_TYPE_NOT_USED)
                tmpMsg = tmpMsg & "IAC Type " & vbCrLf
            End If
            If (.iacRpmFilterType > UBound(filterTypeArray)) Then
                .iacRpmFilterType = 0
                tmpMsg = tmpMsg & "IAC Filter Type" & vbCrLf
            End If
            ' Equal first two MAP compensation breakpoints cause mapFuelCompInit to rebuild the
            ' whole table; this adds nothing to tmpMsg, so on its own it does not trigger
            ' SendDataToECU.
            If engineData.mapCompMapArray(0) = engineData.mapCompMapArray(1) Then
                mapFuelCompInit()
            End If
            If (.lambdaDisplayType > UBound(lambdaDisplayTypeArray)) Then
                .lambdaDisplayType = 0
                tmpMsg = tmpMsg & "Lambda Display Type" & vbCrLf
            End If
            If (.mafSensorChannel > UBound(mafSensorChannelArray)) Then
                .mafSensorChannel = 0
                tmpMsg = tmpMsg & "MAF Channel" & vbCrLf
            End If
            If (.mafSensorType > UBound(mafSensorTypeArray)) Then
                .mafSensorType = 0
                tmpMsg = tmpMsg & "MAF Sensor" & vbCrLf
            End If
            If (.missingToothSensitivityType > UBound(missingToothSensitivityArray)) Then
                .missingToothSensitivityType = 0
                tmpMsg = tmpMsg & "Missing Tooth Sensitivity" & vbCrLf
            End If
            For i As Integer = 0 To UBound(.analogCutType)
                If (.analogCutType(i) > UBound(analogCutTypeArray)) Then
                    .analogCutType(i) = 0
                    tmpMsg = tmpMsg & "Analog Cut Type " & CStr(i + 1) & vbCrLf
                End If
                If (.analogCutChannel(i) > UBound(analogCutChannelArray)) Then
                    .analogCutChannel(i) = 0
                    tmpMsg = tmpMsg & "Analog Cut Channel " & CStr(i + 1) & vbCrLf
                End If
            Next
            If (.airTempFilterType > UBound(filterTypeArray)) Then
                .airTempFilterType = 0
                tmpMsg = tmpMsg & "Air Temp Filter " & vbCrLf
            End If
            If (.waterTempFilterType > UBound(filterTypeArray)) Then
                .waterTempFilterType = 0
                tmpMsg = tmpMsg & "Coolant Temp Filter " & vbCrLf
            End If
            If (.mapFilterType > UBound(filterTypeArray)) Then
                .mapFilterType = 0
                tmpMsg = tmpMsg & "MAP Filter " & vbCrLf
            End If
            If (.tpsFilterType > UBound(filterTypeArray)) Then
                .tpsFilterType = 0
                tmpMsg = tmpMsg & "TPS Filter " & vbCrLf
            End If
            If (.lambda1FilterType > UBound(filterTypeArray)) Then
                .lambda1FilterType = 0
                tmpMsg = tmpMsg & "Lambda #1 Filter " & vbCrLf
            End If
        End With

        ' The message and the send to the ECU happen only when at least one field was reset.
        If (tmpMsg <> "") Then
            tmpMsg = "Data Errors Found and fixed!" & vbCrLf & tmpMsg
            MsgBox(tmpMsg, MsgBoxStyle.Critical, msgBoxTitle)
            frmMain.SendDataToECU(0)
        End If
        ' Labels are rebuilt whether or not anything was fixed, using the corrected loadType.
        SetupLoadLabels()
        setupRpmLables()
    End Sub
    ''' <summary>
    ''' Fills the MAP compensation axis with evenly spaced defaults and zeroes the matching ignition
    ''' entries. With systemPressureType 1 the steps are 1000, 2000, 3000 and so on; otherwise each
    ''' step adds 87.5 to 200, and CShort rounds halves to even, so step 1 gives 288 and step 3
    ''' gives 462.
    ''' </summary>
    Public Sub mapFuelCompInit()
        With engineData
            If .systemPressureType = 1 Then
                For i As Integer = 0 To UBound(.mapCompMapArray)
                    .mapCompMapArray(i) = CShort((i + 1) * 1000)
                    .mapCompIgnitionArray(i) = 0
                Next
            Else
                For i As Integer = 0 To UBound(.mapCompMapArray)
                    .mapCompMapArray(i) = CShort(200 + i * 87.5)
                    .mapCompIgnitionArray(i) = 0
                Next
            End If
        End With
    End Sub
    ''' <summary>
    ''' Low byte of the value's 16-bit two's-complement form: 300 (&amp;H012C) gives &amp;H2C.
    ''' </summary>
    Public Function LowbyteSI(ByVal data As Short) As Byte
        Dim data2 As UShort

        If data < 0 Then
            ' A negative Short plus 65536 gives its two's-complement bit pattern as an unsigned
            ' value, so -1 becomes 65535 and splits into bytes FF and FF.
            data2 = CUShort(data + 65536)
        Else
            ' A non-negative Short already has the same bit pattern as its unsigned value.
            data2 = CUShort((data And &HFFFF&))
        End If
        LowbyteSI = LowByteUI(data2)

    End Function
    ''' <summary>
    ''' High byte of the same pattern: -2 becomes 65534 (&amp;HFFFE) and yields &amp;HFF, while 300
    ''' yields &amp;H01.
    ''' </summary>
    Public Function HighByteSI(ByVal data As Short) As Byte
        Dim data2 As UShort

        If data < 0 Then
            data2 = CUShort(data + 65536)
        Else
            data2 = CUShort((data And &HFFFF&))
        End If
        HighByteSI = HighByteUI(data2)

    End Function
    ''' <summary>
    ''' Masks off everything but the low 8 bits.
    ''' </summary>
    Public Function LowByteUI(ByVal data As UShort) As Byte
        LowByteUI = CByte(data And &HFF)
    End Function
    Public Function HighByteUI(ByVal data As UShort) As Byte
        ' Integer division by 256 drops the low byte. Example: &H1234 gives &H12.
        HighByteUI = (CByte((data \ 256)))
    End Function
    ''' <summary>
    ''' Treats the input as a 10-bit count over a 5 V span: 512 reads 2.5 V, and 1023 reads about
    ''' 4.995 V.
    ''' </summary>
    Public Function BitsToVolts(ByVal data As UShort) As Single
        BitsToVolts = CSng((data / 1024 * 5!))
    End Function
    ''' <summary>
    ''' Same count over a 22 V span: 512 reads 11 V.
    ''' </summary>
    Public Function BitsToVolts22(ByVal data As UShort) As Single
        BitsToVolts22 = CSng((data / 1024 * 22!))
    End Function
    ''' <summary>
    ''' The loop includes rpmPoints, so rpmArray and rpmLabels each need rpmPoints + 1 entries.
    ''' </summary>
    Public Sub setupRpmLables()
        With arrayData
            For i As Integer = 0 To .rpmPoints
                .rpmLabels(i) = .rpmArray(i).ToString(.rpmFormat)
            Next
        End With
    End Sub
    ''' <summary>
    ''' Labels are stored in the reverse order of loadArray: loadLabels(loadPoints - i) holds
    ''' breakpoint i, so label 0 shows the highest load. Each branch converts raw breakpoints back
    ''' to display units with the converter used to build them.
    ''' </summary>
    Public Sub SetupLoadLabels()
        Dim i As Integer
        Select Case engineData.loadType
            Case LOAD_TYPE_TPS
                arrayData.loadFormat = "F1"
                With arrayData
                    For i = 0 To .loadPoints
                        .loadLabels(.loadPoints - i) = EcuUnitsToPercent(CShort(.loadArray(i))).ToString("F1")
                    Next
                End With
            Case LOAD_TYPE_MAP
                arrayData.loadFormat = "F2"
                With arrayData
                    For i = 0 To .loadPoints
                        ' EcuUnitsToPressure makes the labels follow the current
                        ' systemPressureType.
                        .loadLabels(.loadPoints - i) = EcuUnitsToPressure(CShort(.loadArray(i))).ToString("F1")
                    Next
                End With
            Case LOAD_TYPE_MAF
                arrayData.loadFormat = "F2"
                With arrayData
                    For i = 0 To .loadPoints
                        .loadLabels(.loadPoints - i) = EcuUnitsToGramsPerRev(CShort(.loadArray(i))).ToString("F2")
                    Next
                End With
        End Select

        ' LOAD_TYPE_NONE blanks every entry up to UBound(loadLabels), not just up to loadPoints.
        If engineData.loadType = LOAD_TYPE_NONE Then
            With arrayData
                For i = 0 To UBound(.loadLabels)
                    .loadLabels(i) = ""
                Next i
            End With
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds loadArray as evenly spaced breakpoints for the current load type, then refreshes
    ''' the labels and, if it is shown, the ignition grid. A load type not listed here leaves
    ''' loadArray unchanged.
    ''' </summary>
    Sub createLoadControlDefaults()
        Dim Pmin As Single = 0
        Dim Pinc As Single = 1
        With arrayData
            Select Case engineData.loadType
                Case LOAD_TYPE_MAP
                    ' With systemPressureType 0, the start and step are given in psi; for a 2 ATM
                    ' sensor, breakpoint 3 is 2.5 + 3 = 5.5, stored as 550.
                    If (engineData.systemPressureType = 0) Then
                        Select Case engineData.mapSensorType
                            Case MAP_SENSOR_TYPE_2_ATM
                                Pmin = 2.5!
                                Pinc = 1
                            Case MAP_SENSOR_TYPE_3_ATM
                                Pmin = 2.5!
                                Pinc = 1.5!
                            Case Else
                                Pmin = 2.5!
                                Pinc = 0.5!
                        End Select
                        For i As Integer = 0 To .loadPoints
                            .loadArray(i) = CUShort(PressureToEcuUnits(Pmin + (Pinc * i)))
                        Next
                    Else
                        ' In the other pressure mode the start and steps are in kPa, and
                        ' PressureToEcuUnits converts them: 10 kPa becomes about 1.45 psi and so
                        ' 145 units.
                        Select Case engineData.mapSensorType
                            Case MAP_SENSOR_TYPE_2_ATM
                                Pmin = 10.0!
                                Pinc = 7.6!
                            Case MAP_SENSOR_TYPE_3_ATM
                                Pmin = 10.0!
                                Pinc = 11.4!
                            Case Else
                                Pmin = 10.0!
                                Pinc = 3.8!
                        End Select
                        For i As Integer = 0 To .loadPoints
                            .loadArray(i) = CUShort(PressureToEcuUnits(Pmin + (Pinc * i)))
                        Next
                    End If
                Case LOAD_TYPE_TPS
                    ' Four percent per step: breakpoint 5 is 20% and 200 units.
                    For i As Integer = 0 To .loadPoints
                        .loadArray(i) = CUShort(PercentToEcuUnits(i * 4))
                    Next
                Case LOAD_TYPE_MAF
                    ' Half a gram per rev per step: breakpoint 4 is 2.0 and 200 units.
                    For i As Integer = 0 To .loadPoints
                        .loadArray(i) = CUShort(GramsPerRevToEcuUnits(CSng(i * 0.5)))
                    Next
            End Select
        End With
        SetupLoadLabels()
        If (frmMain.frmIgnitionGrid.Visible) Then frmMain.frmIgnitionGrid.SetupWindow()
    End Sub
    ''' <summary>
    ''' Two uppercase hex digits: 10 gives "0A", and 255 gives "FF".
    ''' </summary>
    Public Function hex1(ByVal x As Byte) As String
        If x < &H10 Then
            hex1 = "0" & Hex(x)
        Else
            hex1 = Hex(x)
        End If
    End Function
    ''' <summary>
    ''' BinaryWriter writes the four IEEE 754 bytes of the Single in little-endian order, and
    ''' ToArray copies them out before the streams are disposed.
    ''' </summary>
    Public Function SingleToByteArray(ByVal data As Single) As Byte()
        Using stream As New MemoryStream()
            Using writer As New BinaryWriter(stream)
                writer.Write(data)
                Return stream.ToArray()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Reads the first four bytes as a little-endian Single; extra bytes are ignored, and fewer
    ''' than four make ReadSingle throw EndOfStreamException.
    ''' </summary>
    Public Function ByteArrayToSingle(ByVal data As Byte()) As Single
        Using stream As New MemoryStream(data)
            Using reader As New BinaryReader(stream)
                Return reader.ReadSingle()
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Encodes as UTF-8, then turns every comma (byte 44) into a space; characters outside ASCII
    ''' become several bytes. An empty string gives an empty array, so the loop does not run.
    ''' </summary>
    Public Function StringToByteArray(ByVal tmpStr As String) As Byte()
        Dim dataArray() As Byte
        Dim enc As New UTF8Encoding
        dataArray = enc.GetBytes(tmpStr)

        For i As Integer = 0 To UBound(dataArray)
            If dataArray(i) = 44 Then
                dataArray(i) = CByte(Asc(" "))
            End If
        Next
        Return dataArray
    End Function

    ''' <summary>
    ''' Chr turns each byte into one character, so the string is exactly as long as the array is;
    ''' commas replaced by StringToByteArray stay as spaces.
    ''' </summary>
    Public Function ByteArrayToString(ByVal dataArray() As Byte) As String
        Dim tmpStr As String = ""
        For i As Integer = 0 To UBound(dataArray)
            tmpStr = tmpStr & Chr(dataArray(i))
        Next
        Return tmpStr
    End Function

    ''' <summary>
    ''' Appends spaces up to length; a longer string comes back unchanged, not cut.
    ''' </summary>
    Public Function padEnd(ByVal tmpStr As String, ByVal length As Integer) As String
        padEnd = tmpStr
        If Len(padEnd) < length Then
            padEnd = tmpStr & Space(length - Len(padEnd))
        End If
    End Function
    ''' <summary>
    ''' Left-pads with spaces: pad("7", 3) gives "  7".
    ''' </summary>
    Public Function pad(ByVal tmpStr As String, ByVal length As Integer) As String
        pad = tmpStr
        If Len(pad) < length Then
            pad = Space(length - Len(pad)) & tmpStr
        End If
    End Function
    ''' <summary>
    ''' Uses one standard atmosphere, 101.325 kPa = 14.696 psi, as the ratio: 100 kPa gives about
    ''' 14.50 psi.
    ''' </summary>
    Public Function kpa2psi(ByVal kpa As Single) As Single
        Return CSng(kpa * 14.696 / 101.325)
    End Function
    ''' <summary>
    ''' Inverse ratio: 14.696 psi gives 101.325 kPa.
    ''' </summary>
    Public Function psi2kpa(ByVal psi As Single) As Single
        Return CSng(psi * 101.325 / 14.696)
    End Function

End Module
