' Checks the engine configuration and the live status flags reported by the ECU, builds one text
' of configuration error messages, and shows or hides the configuration window from that text. It
' also holds helpers that classify the crank trigger wheel and sync mode, and sub-procedures that
' refresh whichever forms are visible after units, names or inputs and outputs change. Smoothing
' filters for two-dimensional tables, unit setup, a preset MAF calibration and the conversion of
' logged ECU units are kept here too. SetupUnits fills the unit and format strings that
' ecuUnitsToLc later reads for the MAP channel, so it has to run before that conversion.
Partial Module frmGlobal
    Function checkForConfigErrors() As Boolean
        ' When checking is turned off, the function leaves at once and returns the Boolean default
        ' False, and neither the message text nor the window is touched.
        If okToCheckForErrorsFlag = False Then Exit Function
        Dim rtn As Boolean
        Dim tempString As String = ""
        Dim myTemp As Byte

        'only do this if ecu is online
        'should work, also if the ecu is doing a reset
        If ecuOnline = True Then
            ' Bit 0 of p2SystemStatus must be set for a valid configuration; it is tested only
            ' while the ECU is online, because offline status data is not current.
            If (realTimeData.p2SystemStatus And 1) = 0 Then
                tempString &= "Invalid Configuration" & vbNewLine
            End If
        End If

        ' A count of -1 skips every ignition check in this block, so no ignition message can be
        ' added while it holds.
        If numberOfCoilsAndInjectors = -1 Then ' this code does not work if ecu is reseting
            rtn = False
        Else

            'ignition settings
            If numberOfCoilsAndInjectors = 0 Then
                If engineData.ignitionType = IGNITION_SYSTEM_TYPE_NONE Then
                    'this is a valid config
                Else
                    tempString &= "This configuration is not supported!" & vbNewLine
                End If
            Else
                If engineData.referenceFrame = REFERENCE_FRAME_REVOLUTION Then
                    If engineData.ignitionEnable > 0 Then
                        ' An ignition type outside the known constants adds a diagnostic line that
                        ' carries the raw type value.
                        Select Case engineData.ignitionType
                            Case IGNITION_SYSTEM_TYPE_NONE
                                'this is a valid config
                            Case IGNITION_SYSTEM_TYPE_WASTED_SPARK
                            Case IGNITION_SYSTEM_TYPE_DISTRIBUTOR
                            Case IGNITION_SYSTEM_TYPE_SEQUENTIAL
                                tempString &= "This ignition type needs a cycle based reference frame!" & vbNewLine
                            Case Else
                                ' if we reset the ecu then this error code appears
                                tempString = tempString & "checkForConfigError 2:" & engineData.ignitionType & vbNewLine
                        End Select
                    End If
                End If
            End If
        End If

        myTemp = engineData.triggerWheelType
        'check for SyncMode always activated by RPM
        If (myTemp = CRANK_WHEEL_TYPE_12_0 Or
            myTemp = CRANK_WHEEL_TYPE_2_0 Or
            myTemp = CRANK_WHEEL_TYPE_4_0 Or
            myTemp = CRANK_WHEEL_TYPE_8_0 Or
            myTemp = CRANK_WHEEL_TYPE_24_0 Or
            myTemp = CRANK_WHEEL_TYPE_3_0) Then

            If engineData.syncSensorType = 0 Then
                If engineData.ignitionEnable > 0 Then
                    If engineData.ignitionType <> IGNITION_SYSTEM_TYPE_NONE And
                        engineData.ignitionType <> IGNITION_SYSTEM_TYPE_DISTRIBUTOR Then
                        ' When all teeth are present, the ECU will not be able to fire a coil until
                        ' it receives the specific cam signal associated with that coil.
                    End If
                End If
            End If
        End If

        ' Sequential ignition with a sync sensor on a cylinder type above CYLINDER_TYPE_4 passes
        ' only when smart coils are enabled or the hardware id is the smart coil board.
        If engineData.ignitionEnable > 0 Then
            If engineData.syncSensorType <> 0 Then
                If engineData.ignitionType = IGNITION_SYSTEM_TYPE_SEQUENTIAL Then
                    If engineData.numberOfCylindersType > CYLINDER_TYPE_4 Then
                        If engineData.smartCoilEnable > 0 Or hardwareId = HARDWARE_ID_SMART_COIL Then
                        Else
                            tempString &= "This configuration requires you to enable external coil drivers." & vbNewLine
                        End If
                    End If
                End If
            End If
        End If

        ' Wasted spark on 3 or 5 cylinders is rejected only when engineType is 0.
        If engineData.ignitionEnable > 0 Then
            If engineData.ignitionType = IGNITION_SYSTEM_TYPE_WASTED_SPARK Then
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Or engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then
                    If engineData.engineType = 0 Then
                        tempString &= "This configuration is not supported." & vbNewLine
                    End If
                End If
            End If
        End If

        ' The Honda Y cam pattern is accepted only with the 12-0 crank wheel, and only when a sync
        ' sensor is set.
        If engineData.syncSensorType > 0 Then
            If engineData.syncPulsesType = CAM_WHEEL_TYPE_HONDA_Y Then
                If engineData.triggerWheelType <> CRANK_WHEEL_TYPE_12_0 Then
                    tempString &= "Honda Y sync only valid with a 12-0 trigger wheel!" & vbNewLine
                End If
            End If
        End If

        ' Bit 7 (value 128) of p2SystemStatus reports overcurrent; this message is added whatever
        ' the configuration.
        If (realTimeData.p2SystemStatus And 128) = 128 Then
            tempString &= "System Overcurrent! All outputs disabled." & vbNewLine
        End If

        ' Sync sensor type 4 needs a crank wheel with missing teeth; checkForPulse2Sync returns
        ' False for any wheel outside that list, which adds the message.
        If engineData.syncSensorType = 4 Then
            If checkForPulse2Sync() = False Then
                tempString &= "Pulse-2-Sync NOT supported with this configuration." & vbNewLine
            End If
        End If

        ' Bit 1 (value 2) of p2ConfigStatus3 asks for cylinder pairing.
        If (realTimeData.p2ConfigStatus3 And 2) = 2 Then
            tempString &= "This configuration requires you to Define Cylinder Pairing." & vbNewLine
        End If

        ' The generic message is used only when no specific check matched but the ECU still
        ' reports a nonzero config status byte, so every ECU-side error produces some text; the
        ' three bytes are appended in hex.
        If tempString = "" Then
            If realTimeData.p2ConfigStatus1 > 0 Or
                realTimeData.p2ConfigStatus2 > 0 Or
                realTimeData.p2ConfigStatus3 > 0 Then
                tempString = "Unexpected configuration error! Please Contact Contoso Motorsport."

                tempString = tempString & vbNewLine &
                    "(" & fenvoTec.hex1(realTimeData.p2ConfigStatus1) & "  " & fenvoTec.hex1(realTimeData.p2ConfigStatus2) & "  " & fenvoTec.hex1(realTimeData.p2ConfigStatus3) & ")"

            End If
        End If

        configErrorString = tempString

        ' An empty text hides the window. A non-empty text shows it only when it differs from the
        ' text of the previous call, so repeated calls with the same error don't keep bringing the
        ' window to the front.
        If configErrorString = "" Then
            frmConfig.Visible = False
        Else
            If configErrorString <> configErrorStringOld Then
                'new message
                'show window
                frmConfig.Visible = True
                frmConfig.updateMessage()
                frmConfig.BringToFront()
            End If
        End If
        ' The old text is saved on every call, including empty ones, so an error that clears and
        ' then comes back is shown again.
        configErrorStringOld = configErrorString

        Return rtn
    End Function

    Function checkForRandom2Sync() As Boolean
        ' Returns False for every configuration.
        Dim rtn As Boolean
        Dim myTemp As Byte
        rtn = False
        Return rtn
    End Function

    Function checkForRun2Sync() As Boolean
        Dim rtn As Boolean
        Dim myTemp As Byte
        ' True only for a wheel with missing teeth and a sync sensor type other than 0 or 4.
        rtn = doesCrankWheelHaveMissingTooth()
        If (engineData.syncSensorType = 4 Or
            engineData.syncSensorType = 0) Then
            rtn = False
        End If
        Return rtn
    End Function

    Function checkForPulse2Sync() As Boolean
        Dim rtn As Boolean

        ' True only when sync sensor type is 4 and the wheel has missing teeth;
        ' checkForConfigErrors uses this to reject pulse-2-sync.
        rtn = doesCrankWheelHaveMissingTooth()

        If engineData.syncSensorType <> 4 Then
            rtn = False
        End If
        Return rtn
    End Function

    Private Function doesCrankWheelHaveMissingTooth() As Boolean
        Dim rtn As Boolean
        Dim myTemp As Byte
        rtn = False
        myTemp = engineData.triggerWheelType
        ' Only the eight listed wheel types count as having missing teeth; the "_0" types and any
        ' other value return False.
        Select Case myTemp
            Case CRANK_WHEEL_TYPE_12_1 : rtn = True
            Case CRANK_WHEEL_TYPE_24_1 : rtn = True
            Case CRANK_WHEEL_TYPE_24_2 : rtn = True
            Case CRANK_WHEEL_TYPE_30_2 : rtn = True
            Case CRANK_WHEEL_TYPE_32_2 : rtn = True
            Case CRANK_WHEEL_TYPE_36_1 : rtn = True
            Case CRANK_WHEEL_TYPE_36_2 : rtn = True
            Case CRANK_WHEEL_TYPE_HONDA_K : rtn = True
        End Select
        Return rtn
    End Function

    Sub checkForDisabledSensors()
        Dim myFlag As Boolean = False
        With engineData
            ' A sensor channel of 0 means no sensor is assigned, so the ignition compensation that
            ' needs it is switched off.
            If .waterTempSensorChannel = 0 Then
                If .ignitionCompWaterEnable = 1 Then
                    .ignitionCompWaterEnable = 0
                    myFlag = True
                End If
            End If
            If .airTempSensorChannel = 0 Then
                If .ignitionCompAirEnable = 1 Then
                    .ignitionCompAirEnable = 0
                    myFlag = True
                End If
            End If
        End With
        ' The setup block is written to the ECU only when at least one compensation flag was
        ' changed.
        If myFlag Then
            WriteSetupBlock()
        End If
    End Sub

    ''' <summary>
    ''' This sub is called when an update of all forms is needed
    ''' </summary>
    Sub updateAllFormsWithUnits()
        ' Each step refreshes only visible forms, so calling this with forms closed only changes
        ' the menus and the lambda label.
        updateAllFormsWithTempUnits()
        updateAllFormsWithPressureUnits()
        updateAllFormsWithLambdaUnits()
        updateAllFormsWithUserNames()
    End Sub

    Sub updateAllFormsWithTempUnits()
        Dim i As Integer

        If frmOutput.Visible = True Then
            frmOutput.UpdateForm()
        End If
        If frmStart.Visible = True Then
            frmStart.loadData()
            frmStart.updateUnits()
        End If
        ' Only the first two compensation forms are refreshed here, while the pressure refresh
        ' loops over the whole array.
        If frmMain.frmCompArray(0).Visible = True Then
            frmMain.frmCompArray(0).updateFrame()
            frmMain.frmCompArray(0).UpdateText()
        End If
        If frmMain.frmCompArray(1).Visible = True Then
            frmMain.frmCompArray(1).updateFrame()
            frmMain.frmCompArray(1).UpdateText()
        End If
        For i = 0 To UBound(frmMain.frmUserArray)
            If frmMain.frmUserArray(i).Visible = True Then
                frmMain.frmUserArray(i).SetupWindow()
            End If
        Next i
        If frmAnalog1.Visible = True Then
            frmAnalog1.updateWindow()
        End If
    End Sub

    Sub updateAllFormsWithPressureUnits()
        Dim i As Integer

        ' Each form is refreshed only when it is visible, so hidden forms are left as they are.
        If frmTables.Visible = True Then
            frmTables.SetupWindow()
        End If
        For i = 0 To UBound(frmMain.frmCompArray)
            If frmMain.frmCompArray(i).Visible = True Then
                frmMain.frmCompArray(i).updateFrame()
                frmMain.frmCompArray(i).UpdateText()
            End If
        Next i
        If frmOutput.Visible = True Then
            frmOutput.UpdateForm()
        End If
        If frmMain.frmIgnitionGrid.Visible = True Then
            frmMain.frmIgnitionGrid.updateLoadRpmLables()
        End If
        For i = 0 To UBound(frmMain.frmUserArray)
            If frmMain.frmUserArray(i).Visible = True Then
                frmMain.frmUserArray(i).loadData()
            End If

        Next i
    End Sub

    Sub resetInsAndOuts()
        Dim i As Integer

        ' Every digital input and output type and every analog cut channel is reset to off or 0,
        ' and every user channel to none, before anything is sent.
        For i = 0 To UBound(engineData.digitalInputType)
            engineData.digitalInputType(i) = DIGITAL_INPUT_TYPE_OFF ' currently there is no default value
        Next i

        For i = 0 To UBound(engineData.digitalOutputType)
            engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_OFF
        Next i

        For i = 0 To UBound(engineData.analogCutChannel)
            engineData.analogCutChannel(i) = 0
        Next i

        For i = 0 To UBound(engineData.user)
            engineData.user(i).channel = USER_CHANNEL_NONE
        Next i

        ' The arrays are sent only after all of them are cleared, so the ECU gets the reset values
        ' in one pass.
        WriteDigitalArrays()
        WriteAnalogArrays()

        ' The visible forms are rebuilt after the write, so they show the cleared values.
        If frmDigitalInput.Visible Then
            frmDigitalInput.SetupWindow()
        End If
        If frmAnalog1.Visible Then
            frmAnalog1.updateWindow()
        End If


        If frmDigitalInput.Visible = True Then
            frmDigitalInput.UpdateForm()
        End If
        If frmOutput.Visible = True Then
            frmOutput.UpdateForm()
        End If
    End Sub

    Sub updateAllFormsWithUserNames()
        If frmStart.Visible = True Then
            frmStart.loadData()
        End If

        ' The menus are rebuilt whether or not the start form is visible.
        frmMain.setupMenus()
    End Sub

    Sub updateDigitalInputNames()
        If frmDigitalInput.Visible = True Then
            frmDigitalInput.UpdateForm()
        End If
    End Sub

    Sub updateDigitalOutputNames()
        If frmOutput.Visible = True Then
            frmOutput.UpdateForm()
        End If
        If frmOutputDiagnostics.Visible = True Then
            frmOutputDiagnostics.updateForm()
        End If
    End Sub
    Sub updateAllFormsWithLambdaUnits()
        Dim i As Integer


        ' A lambdaDisplayType of 0 gives "Lambda", and any other value gives "AFR".
        If engineData.lambdaDisplayType = 0 Then
            realTimeData.lambda.label = "Lambda"
        Else
            realTimeData.lambda.label = "AFR"
        End If

        If frmData.Visible = True Then
            frmData.SetupWindow()
        End If

        ' The label is set before the displays are rebuilt, so the rebuilt name lists pick up the
        ' new label.
        For i = 0 To UBound(frmMain.frmDisplayArray)
            If frmMain.frmDisplayArray(i).Visible Then frmMain.frmDisplayArray(i).createDisplayNameArray()
        Next i

        frmMain.setupCan() ' the can window contains lambda info

    End Sub

    ''' <summary>
    ''' Use to smooth ignition maps
    ''' </summary>
    ''' <param name="inArray">source values</param>
    ''' <param name="d1Min"></param>
    ''' <param name="d1Max"></param>
    ''' <param name="d2Min"></param>
    ''' <param name="d2Max"></param>
    ''' <returns>Returns new values in a two dimentional array</returns>
    ''' <remarks></remarks>
    Public Function smoothFilter(ByVal inArray(,) As UShort, ByVal d1Min As Integer, ByVal d1Max As Integer,
                                 ByVal d2Min As Integer, ByVal d2Max As Integer) As UShort(,)
        ' A 3 by 3 kernel: the centre weighs 9 and each of the eight neighbours weighs 1, each
        ' divided by 17, so the weights add up to 1 and a flat table stays flat.
        Dim filter(2, 2) As Single
        Dim max1 As Integer = UBound(inArray, 1)
        Dim max2 As Integer = UBound(inArray, 2)
        Dim outArray(max1, max2) As UShort
        Dim i As Integer
        Dim j As Integer
        Dim myTemp As Integer

        filter(0, 0) = 1 : filter(1, 0) = 1 : filter(2, 0) = 1
        filter(0, 1) = 1 : filter(1, 1) = 9 : filter(2, 1) = 1
        filter(0, 2) = 1 : filter(1, 2) = 1 : filter(2, 2) = 1
        For i = 0 To 2
            For j = 0 To 2
                filter(i, j) = filter(i, j) / (1 + 1 + 1 + 1 + 9 + 1 + 1 + 1 + 1)
            Next j
        Next i
        ' The whole input is copied first, so the edge cells and the cells outside the given range
        ' keep their values.
        For i = 0 To max1
            For j = 0 To max2
                outArray(i, j) = inArray(i, j)
            Next j
        Next i
        ' Only cells strictly inside d1Min..d1Max and d2Min..d2Max are changed, and i-1 and i+1
        ' must stay within the array bounds. If a range spans fewer than three indexes, nothing
        ' changes.
        For i = d1Min + 1 To d1Max - 1
            For j = d2Min + 1 To d2Max - 1
                ' Neighbours are read from inArray and not outArray, so each result uses the
                ' unsmoothed values. For example, a centre of 200 with all neighbours at 100 gives
                ' (8*100 + 9*200)/17 ≈ 152.9, stored as 153.
                myTemp = (filter(0, 0) * inArray(i - 1, j - 1)) +
                    (filter(0, 1) * inArray(i, j - 1)) +
                    (filter(0, 2) * inArray(i + 1, j - 1)) +
                    (filter(1, 0) * inArray(i - 1, j)) +
                    (filter(1, 1) * inArray(i, j)) +
                    (filter(1, 2) * inArray(i + 1, j)) +
                    (filter(2, 0) * inArray(i - 1, j + 1)) +
                    (filter(2, 1) * inArray(i, j + 1)) +
                    (filter(1, 2) * inArray(i + 1, j + 1))
                outArray(i, j) = myTemp
            Next j
        Next i
        Return outArray
    End Function
    Public Function smoothFilterR(ByVal inArray(,) As UShort, ByVal d1Min As Integer, ByVal d1Max As Integer,
                                  ByVal d2Min As Integer, ByVal d2Max As Integer) As UShort(,)
        ' Weights 1, 3, 1 divided by 5 give 0.2, 0.6 and 0.2.
        Dim filter(2) As Single
        Dim max1 As Integer = UBound(inArray, 1)
        Dim max2 As Integer = UBound(inArray, 2)
        Dim outArray(max1, max2) As UShort
        Dim i As Integer
        Dim j As Integer
        Dim myTemp As Integer

        filter(0) = 1
        filter(1) = 3
        filter(2) = 1
        For i = 0 To 2
            filter(i) = filter(i) / (1 + 3 + 1)
        Next i
        For i = 0 To max1
            For j = 0 To max2
                outArray(i, j) = inArray(i, j)
            Next j
        Next i
        ' Smooths along the first dimension only, for every second index from d2Min to d2Max
        ' inclusive, while the first index stays strictly inside its range; for example 100, 200,
        ' 100 gives 20 + 120 + 20 = 160 for the middle cell.
        For j = d2Min To d2Max
            For i = d1Min + 1 To d1Max - 1
                myTemp = (filter(0) * inArray(i - 1, j)) +
                    (filter(1) * inArray(i, j)) +
                    (filter(2) * inArray(i + 1, j))
                outArray(i, j) = myTemp
            Next i
        Next j
        Return outArray
    End Function
    Public Function smoothFilterC(ByVal inArray(,) As UShort, ByVal d1Min As Integer, ByVal d1Max As Integer,
                                  ByVal d2Min As Integer, ByVal d2Max As Integer) As UShort(,)
        Dim filter(2) As Single
        Dim max1 As Integer = UBound(inArray, 1)
        Dim max2 As Integer = UBound(inArray, 2)
        Dim outArray(max1, max2) As UShort
        Dim i As Integer
        Dim j As Integer
        Dim myTemp As Integer

        filter(0) = 1
        filter(1) = 3
        filter(2) = 1
        For i = 0 To 2
            filter(i) = filter(i) / (1 + 3 + 1)
        Next i
        For i = 0 To max1
            For j = 0 To max2
                outArray(i, j) = inArray(i, j)
            Next j
        Next i
        ' Smooths along the second dimension only, for every first index from d1Min to d1Max
        ' inclusive, reading from inArray so each result uses unsmoothed neighbours.
        For i = d1Min To d1Max
            For j = d2Min + 1 To d2Max - 1

                myTemp = (filter(0) * inArray(i, j - 1)) +
                    (filter(1) * inArray(i, j)) +
                    (filter(2) * inArray(i, j + 1))
                outArray(i, j) = myTemp
            Next j
        Next i
        Return outArray
    End Function

    Sub setupSmartCoils()
    End Sub

    Sub updateAllFormsWithDigitalOutputs()

        If frmOutput.Visible Then
            frmOutput.UpdateForm()
        End If

    End Sub
#Region "units"
    Sub SetupUnits()
        'remember to update HelpFiles/Symbols.txt
        'Celsius (" °C")
        'Fahrenheit (" °F")
        'kPa (" kPa")
        'psi (" psi")
        Debug.Print("frmGlobal: setupUnits")
        With realTimeData
            ' Type 0 sets Fahrenheit and type 1 Celsius on the air, water and oil temperature
            ' channels; any other value sets " TBD".
            Select Case engineData.systemTempType
                Case 0 : .air.unit = " " & myDegChar & "F" : .water.unit = " " & myDegChar & "F" : .oilTemperature.unit = " " & myDegChar & "F"
                Case 1 : .air.unit = " " & myDegChar & "C" : .water.unit = " " & myDegChar & "C" : .oilTemperature.unit = " " & myDegChar & "C"
                Case Else : .air.unit = " TBD" : .water.unit = " TBD" : .oilTemperature.unit = " TBD"
            End Select

            'moved code from frmkPaBar
            'frmsetup.KPABarComboBox.SelectedIndex states PSI =0, KPA = 1
            Select Case engineData.systemPressureType
                ' Pressure type 0 gives psi and type 1 gives kPa for MAP, oil and fuel pressure.
                ' In the other case only MAP is set, so oil and fuel pressure keep their earlier
                ' unit and format.
                Case 0 : .map.unit = " psi" : .map.format = "F1" : .oilPressure.unit = " psi" : .oilPressure.format = "F0" : .fuelPressure.unit = " psi" : .fuelPressure.format = "F0"
                Case 1 : .map.unit = " kPa" : .map.format = "F1" : .oilPressure.unit = " kPa" : .oilPressure.format = "F0" : .fuelPressure.unit = " kPa" : .fuelPressure.format = "F0"
                Case Else : .map.unit = " TBD" : .map.format = "F0"
            End Select

        End With
    End Sub
#End Region
    Sub initMaf()
        ' Only the Mustang type loads a table; the user-defined and Ecotec types leave the stored
        ' calibration unchanged.
        Select Case engineData.mafSensorType
            Case MAF_SENSOR_TYPE_USER_DEFINED ' User Defined
            Case MAF_SENSOR_TYPE_MUSTANG ' Mustang
                With engineData
                    ' Sixteen voltage points rising from 32 to 5000, each matched to the
                    ' grams-per-second entry at the same index below.
                    .mafSensorVoltageCal(0) = 32 'm=32
                    .mafSensorVoltageCal(1) = 528 'm=528
                    .mafSensorVoltageCal(2) = 743 'm=743
                    .mafSensorVoltageCal(3) = 964 'm=964
                    .mafSensorVoltageCal(4) = 1195 'm=1195
                    .mafSensorVoltageCal(5) = 1450 'm=1450
                    .mafSensorVoltageCal(6) = 1660 'm=1660
                    .mafSensorVoltageCal(7) = 1992 'm=1992
                    .mafSensorVoltageCal(8) = 2316 'm=2316
                    .mafSensorVoltageCal(9) = 2582 'm=2582
                    .mafSensorVoltageCal(10) = 2997 'm=2997
                    .mafSensorVoltageCal(11) = 3214 'm=3214
                    .mafSensorVoltageCal(12) = 3580 'm=3580
                    .mafSensorVoltageCal(13) = 3884 'm=3884
                    .mafSensorVoltageCal(14) = 4381 'm=4381
                    .mafSensorVoltageCal(15) = 5000 'm=5000

                    ' Sixteen airflow points rising from 0 to 15047; for example index 7 pairs
                    ' voltage 1992 with 1354.
                    .mafSensorGramsPerSecCal(0) = 0 'm=0
                    .mafSensorGramsPerSecCal(1) = 138 'm=138
                    .mafSensorGramsPerSecCal(2) = 212 'm=212
                    .mafSensorGramsPerSecCal(3) = 320 'm=320
                    .mafSensorGramsPerSecCal(4) = 468 'm=468
                    .mafSensorGramsPerSecCal(5) = 694 'm=694
                    .mafSensorGramsPerSecCal(6) = 922 'm=922
                    .mafSensorGramsPerSecCal(7) = 1354 'm=1354
                    .mafSensorGramsPerSecCal(8) = 1931 'm=1931
                    .mafSensorGramsPerSecCal(9) = 2524 'm=2524
                    .mafSensorGramsPerSecCal(10) = 3652 'm=3652
                    .mafSensorGramsPerSecCal(11) = 4414 'm=4414
                    .mafSensorGramsPerSecCal(12) = 5924 'm=5924
                    .mafSensorGramsPerSecCal(13) = 7386 'm=7386
                    .mafSensorGramsPerSecCal(14) = 10370 'm=10370
                    .mafSensorGramsPerSecCal(15) = 15047 'm=15047
                End With
            Case MAF_SENSOR_TYPE_ECOTEC ' Ecotec
        End Select
    End Sub

    ''' <summary>
    ''' Converts ecuUnitsToLc (as defined at monitor 3.x)
    ''' The converted values depend on the channel type:
    ''' channelType = LC_CHANNEL_ANALOG_1...LC_CHANNEL_ANALOG_8 =>  volt
    ''' channelType = LC_CHANNEL_DIGITAL_INPUT_1...LC_CHANNEL_DIGITAL_INPUT_7
    ''' channelType = LC_CHANNEL_TPS => percent
    ''' channelType = LC_CHANNEL_MAP => pressure
    ''' channelType = LC_CHANNEL_MAF => grams per revolution
    ''' channelType = LC_CHANNEL_RPM => Revolution per minute
    ''' </summary>
    ''' <param name="channelType">The Channel Type of eculable</param>
    ''' <param name="channelValue">ecuUnits from datalog record</param>
    ''' <param name="myFormat">is returned as format type</param>
    ''' <param name="myUnit">is returend as a combination of unit and label</param>
    ''' <returns> The converted value</returns>
    ''' <remarks></remarks>
    Function ecuUnitsToLc(ByVal channelType As Byte, ByVal channelValue As Short,
                                 ByRef myFormat As String, ByRef myUnit As String) As Single
        Dim rtn As Single

        ' myUnit is cleared on entry, but myFormat is not assigned for the RPM channel, so for RPM
        ' the caller keeps whatever format it passed in.
        myUnit = ""
        Select Case channelType
            Case LC_CHANNEL_ANALOG_1 To LC_CHANNEL_ANALOG_8
                myFormat = "F2"
                myUnit = "(V)"
                rtn = EcuUnitsToVolts(channelValue)
            ' Digital input channels return 0 with format "F0" and no unit.
            Case LC_CHANNEL_DIGITAL_INPUT_1 To LC_CHANNEL_DIGITAL_INPUT_7
                myFormat = "F0"
                rtn = 0
            Case LC_CHANNEL_TPS
                rtn = EcuUnitsToPercent(channelValue)
                myFormat = "F1"
                myUnit = "(%)"
            Case LC_CHANNEL_MAP
                rtn = EcuUnitsToPressure(channelValue)
                ' The MAP format and unit come from realTimeData, as filled by SetupUnits; Trim
                ' removes the leading space, so " kPa" becomes "(kPa)".
                myFormat = realTimeData.map.format
                myUnit = "(" & Trim(realTimeData.map.unit) & ")"
            Case LC_CHANNEL_MAF
                rtn = EcuUnitsToGramsPerRev(channelValue)
                myFormat = "F1"
                myUnit = "(g/rev)"
            Case LC_CHANNEL_RPM
                ' RPM is clamped to the range 0 to MAX_RPM and returned with no conversion, so -5
                ' gives 0.
                If channelValue < 0 Then channelValue = 0
                If channelValue > MAX_RPM Then channelValue = MAX_RPM
                rtn = channelValue
            ' An unknown channel type returns 0 with format "F0" and an empty unit.
            Case Else
                'something is wrong
                rtn = 0
                myFormat = "F0"
        End Select


        Return rtn
    End Function


End Module
