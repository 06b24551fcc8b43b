' Resets the program's shared global state to a complete set of defaults. It clears the session
' flags, builds the default ignition grid with its rpm and load axes, describes each real-time
' gauge, and fills engineData with default setup values. Those values are converted through the
' *ToEcuUnits helpers. It then defines the data-acquisition channels. Everything it writes lives
' in module-level globals: arrayData, realTimeData, engineData, compFactors, dataAcqData and
' dataAcqHeader. Every array is rebuilt with ReDim before its fill loop runs, and the display,
' label and colour reset helpers are called only after the data they may show has been rebuilt.
Partial Module frmGlobal


    ''' <summary>
    ''' Each ReDim here without Preserve creates a fresh zero-filled array and drops the old
    ''' contents, so any edits held in these globals before the call are lost. The method is
    ''' therefore a full reset, not a merge.
    ''' </summary>
    Public Sub InitData()
        Dim rowIndex As Integer
        Dim colIndex As Integer
        Dim dIndex As Integer
        Dim analogText As String
        Dim ignitionAdvance As Single

        ' Runs before any table is rebuilt, so the displays are reset first and the data is
        ' refilled afterwards.
        resetTheDisplays()

        numberOfCoilsAndInjectors = -1

        bootLoadModeFlag = False
        OverridePaintFlag = False

        ' Cleared so that the freshly built defaults start out counted as unmodified.
        dataChangedFlag = False

        useHelpFileFlag = False
        myIpPort = 0
        passwordValidFlag = True

        'init user lambda
        For rowIndex = 0 To UBound(lambdaArray, 1)
            ' UBound on both dimensions lets the fill work for whatever size lambdaArray was
            ' given. The array must already be allocated, because UBound on an unallocated array
            ' throws.
            For colIndex = 0 To UBound(lambdaArray, 2)
                ' Every cell in every row is set to -1.
                lambdaArray(rowIndex, colIndex) = -1
            Next

        Next
        With arrayData
            ' Standard .NET format "F1", so calibrated ignition values show one decimal place.
            .ignition.format = "F1"

            ' rpmPoints and loadPoints are upper bounds, not counts. ReDim x(24, 25) yields 25
            ' rows by 26 columns, and every loop below runs 0 To these values inclusive.
            .rpmPoints = 24
            .loadPoints = 25
            ' The swapped grid gets the same shape and, in the fill loop below, the same raw
            ' values as ignition.raw.
            ReDim .ignitionSwapped(.rpmPoints, .loadPoints)
            ReDim .ignition.raw(.rpmPoints, .loadPoints)
            ReDim .ignition.cal(.rpmPoints, .loadPoints)

            ' The same size as the other ignition arrays, so its 2x2 blocks pack into the
            ' 169 marker bytes at extraArray 169..337 that the grid writes to the unit.
            ReDim .ignition.backgroundColor(.rpmPoints, .loadPoints)
            ' One axis value and one label per ignition row; the load axis has one entry per
            ' column.
            ReDim .rpmArray(.rpmPoints)
            ReDim .rpmLabels(.rpmPoints)
            ReDim .loadArray(.loadPoints)
            ReDim .loadLabels(.loadPoints)
            ' Sizes of 128 entries for the info string array and 16 for each password array (0..15
            ' inclusive).
            ReDim .infoStringArray(127)
            ReDim .passwordArray(15)
            ReDim .passwordGuessArray(15)
            .infoString = ""
            .infoString = ConvertToDisplayableString(.infoString)

            .rpmMax = 7800
            .rpmMin = 0
            .rpmFormat = "0"
            For rowIndex = 0 To .rpmPoints
                ' Evenly spaced axis. The step is (7800 - 0) / 24 = 325, so row 1 is 325, row 12
                ' is 3900 and row 24 is 7800. The `/` operator is floating division, and CUShort
                ' rounds the result to the nearest whole number.
                .rpmArray(rowIndex) = CUShort(.rpmMin + (.rpmMax - .rpmMin) / .rpmPoints * rowIndex)
                ' The label is built from the already rounded ushort with format "0". For row 1
                ' that gives "325".
                .rpmLabels(rowIndex) = .rpmArray(rowIndex).ToString(.rpmFormat)
            Next

            For rowIndex = 0 To .loadPoints
                ' Load breakpoints go 0, 4, 8 … 100 percent across the 26 columns. Column 25 gives
                ' 4 * 25 = 100.
                .loadArray(rowIndex) = CUShort(PercentToEcuUnits(4 * rowIndex))
            Next
            'init the ignition data
            ignitionAdvance = 0.0
            ' ignitionAdvance is declared outside the row loop, so it accumulates from row to row.
            ' Each row inherits the previous row's advance and may add to it.
            For rowIndex = 0 To .rpmPoints
                ' Only rows 3 through 16 add 3.6. That is 14 steps, or 50.4 in total. Rows 0–2
                ' stay at 0 extra and rows 17–24 keep the full 50.4.
                If rowIndex > 2 And rowIndex < 17 Then
                    ignitionAdvance = ignitionAdvance + 3.6
                End If

                For colIndex = 0 To .loadPoints
                    ' Every column in a row gets the same value. Row 0 gives 60, row 3 gives 60 +
                    ' 3.6 = 63.6, which rounds to 64, and row 16 gives about 110.4, which rounds
                    ' to 110. The raw table ends flat at 110 from row 16 upward.
                    .ignition.raw(rowIndex, colIndex) = CUShort(60 + ignitionAdvance)
                    .ignitionSwapped(rowIndex, colIndex) = CUShort(60 + ignitionAdvance)
                Next
            Next
            ' A separate pass, run once every raw cell is filled, derives the calibrated table
            ' from the raw one.
            For rowIndex = 0 To .rpmPoints
                For colIndex = 0 To .loadPoints
                    ' CByte throws OverflowException for values above 255. The largest raw value
                    ' produced above is 110, so the conversion holds as long as the raw defaults
                    ' stay within a byte.
                    .ignition.cal(rowIndex, colIndex) = EcuUnitsToIgnitionAngle(CByte(.ignition.raw(rowIndex, colIndex)))
                    ' Every cell starts with the same background colour.
                    .ignition.backgroundColor(rowIndex, colIndex) = System.Drawing.Color.Aquamarine
                Next
            Next
        End With

        ' Called only after the rpm and load axes and the rpm labels have been filled in.
        SetupLoadLabels()

        ' Colour pairs for the plain, error, warning and info styles of labels and data cells. The
        ' label and data pairs are assigned again near the end of the method with the same values.
        foreColorLabel = Drawing.Color.Yellow
        backColorLabel = Drawing.Color.DodgerBlue
        foreColorData = Drawing.Color.White
        backColorData = Drawing.Color.Blue

        foreColorDataError = Drawing.Color.White
        backColorDataError = Drawing.Color.Red

        foreColorDataWarning = Drawing.Color.Black
        backColorDataWarning = Drawing.Color.Yellow

        foreColorDataInfo = Drawing.Color.White
        backColorDataInfo = Drawing.Color.Black


        '****************************************************************
        'Init Realtime stuff
        With realTimeData
            ' Seven entries, indexes 0..6.
            ReDim .digitalInput(6)
            With .rpm
                ' The byte widths differ per gauge: rpm and air use 2, ignition, tps, map and
                ' water use 1, and the remaining gauges leave numBytes unset here.
                .numBytes = 2
                analogText = ""
                .unit = analogText

                analogText = "RPM"
                .label = analogText

                .format = "0"

                .raw = 0
                .cal = 0

                ' Each gauge takes a label cell and a data cell. Every cell set in this method
                ' keeps rowData equal to rowLabel and colData one column to the right of colLabel.
                ' RPM sits at row 0, columns 0/1, and Ignition sits below it at row 1, columns
                ' 0/1.
                .cell.rowLabel = 0
                .cell.colLabel = 0
                .cell.rowData = 0
                .cell.colData = 1

            End With

            With .ignition
                .numBytes = 1
                ' myDegChar is converted to a String so it can serve as the unit text.
                .unit = CStr(myDegChar)
                .label = "Ignition"
                .format = "0.0"
                .raw = 0
                .cal = 0
                .cell.rowLabel = 1
                .cell.colLabel = 0
                .cell.rowData = 1
                .cell.colData = 1
            End With

            With .tps
                .numBytes = 1

                analogText = UNIT_PECENT
                .unit = analogText

                analogText = "TPS"
                .label = analogText

                .format = "0.0"
                ' TPS starts with both raw and cal at 100 until live values replace them.
                .raw = 100
                .cal = 100
                .cell.rowLabel = 0
                ' TPS and MAP share columns 4/5 on rows 0 and 1, Air and Coolant use columns 6/7,
                ' Battery uses 8/9, and Lambda and extra use 10/11.
                .cell.colLabel = 4
                .cell.rowData = 0
                .cell.colData = 5
            End With

            With .map
                .numBytes = 1
                analogText = " psi"
                .unit = analogText

                analogText = "MAP"
                .label = analogText

                .format = "0.0"
                .raw = 100
                .cal = 0

                .cell.rowLabel = 1
                .cell.colLabel = 4
                .cell.rowData = 1
                .cell.colData = 5
            End With

            With .air
                .numBytes = 2
                analogText = CStr(" " & myDegChar & "F")
                .unit = analogText

                analogText = "Air"
                .label = analogText

                .format = "F0"
                .raw = 100
                .cal = 0

                .cell.rowLabel = 0
                .cell.colLabel = 6
                .cell.rowData = 0
                .cell.colData = 7
            End With

            With .water
                .numBytes = 1
                analogText = CStr(" " & myDegChar & "F")
                .unit = analogText

                analogText = "Coolant"
                .label = analogText

                .format = "F0"
                .raw = 100
                .cal = 0

                .cell.rowLabel = 1
                .cell.colLabel = 6
                .cell.rowData = 1
                .cell.colData = 7
            End With

            With .battery
                .unit = " V"

                analogText = "Battery"
                .label = analogText

                .format = "F1"
                .raw = 100
                ' The battery reading starts at a calibrated value of 14.5, shown with "F1" as
                ' "14.5".
                .cal = 14.5

                .cell.rowLabel = 0
                .cell.colLabel = 8
                .cell.rowData = 0
                .cell.colData = 9
            End With

            With .lambda
                .unit = " "

                analogText = "Lambda"
                .label = analogText

                .format = "F2"
                ' Lambda starts at a calibrated value of 1, formatted with two decimals as "1.00".
                .cal = 1

                .cell.rowLabel = 0
                .cell.colLabel = 10
                .cell.rowData = 0
                .cell.colData = 11
            End With
            ' Oil temperature, fuel pressure and oil pressure receive unit and format only. Their
            ' labels and cell positions keep whatever they held before.
            With .oilTemperature
                analogText = CStr(" " & myDegChar & "F")
                .unit = analogText

                analogText = "Oil Temp"
                .label = analogText

                .format = "F0"
            End With

            With .fuelPressure
                .unit = "psi"

                .format = "F1"
            End With
            With .oilPressure
                .unit = "psi"

                .format = "F1"
            End With
            ' extra sits directly under Lambda, at row 1 of the same 10/11 column pair.
            With .extra
                .unit = ""

                .label = ""

                .format = "F2"
                .cal = 1

                .cell.rowLabel = 1
                .cell.colLabel = 10
                .cell.rowData = 1
                .cell.colData = 11
            End With

            ' Eight entries each (0..7). The two compFactors arrays are resized here as well, even
            ' though compFactors is a separate global from realTimeData.
            ReDim .userAnalog(7)
            ReDim .UIextraD(7)
            ReDim .SIextraD(7)
            ReDim compFactors.userIgnitionComp(7)

            ReDim compFactors.cylinderCompIgnition(7)

        End With

        With engineData
            'first lets set the default values for ALL the parameters
            '*********************************************************************

            .systemTempType = 0
            .systemPressureType = 0
            ' From here, values in engineUnits form go through the *ToEcuUnits helpers. Plain
            ' integers such as rpm and counts are stored as they are.
            .loadType = CByte(LOAD_TYPE_TPS)
            .numberOfTachPulsesType = 1
            .tachDutyFlag = 0
            .numberOfCylindersType = 3

            .mapSensorType = CByte(MAP_SENSOR_TYPE_NONE)
            ' The MAP sensor bounds default to 1 and 18 in the pressure units PressureToEcuUnits
            ' takes.
            .mapSensorLowerBounds = PressureToEcuUnits(1)
            .mapSensorUpperBounds = PressureToEcuUnits(18)



            ' The ignition angle limits default to -20 and 100, converted to ECU units.
            .ignitionAngleMax = AngleToEcuUnits(100)
            .ignitionAngleMin = AngleToEcuUnits(-20)


            .relayType = 0
            ' The fan switches on at 220 and off at 180, a 40-degree gap between the two points.
            ' The rpm on/off pair likewise differs by 100 (12000 on, 11900 off).
            .fanOnTemp = TemperatureToEcuUnits(220)
            .fanOffTemp = TemperatureToEcuUnits(180)
            .rpmOnValue = 12000
            .rpmOffValue = 11900

            .tpsSensorType = 1

            ' Both TPS voltage limits and bounds span 0 to 5 with a second argument of 5. The
            ' bounds are also narrowed to Short.
            .tpsSensorMinVolts = VoltsToEcuUnits(0, 5)
            .tpsSensorMaxVolts = VoltsToEcuUnits(5, 5)
            .tpsSensorLowerBounds = CShort(VoltsToEcuUnits(0, 5))
            .tpsSensorUpperBounds = CShort(VoltsToEcuUnits(5, 5))


            .airTempSensorType = 1
            ' Air and coolant temperature sensors share the same default bounds, -30 to 250.
            .airTempLowerBounds = TemperatureToEcuUnits(-30)
            .airTempUpperBounds = TemperatureToEcuUnits(250)
            .waterTempSensorType = 1
            .waterTempLowerBounds = TemperatureToEcuUnits(-30)
            .waterTempUpperBounds = TemperatureToEcuUnits(250)

            .oilTempSensorType = 1
            .oilTempSensorChannel = 0
            .oilPressureSensorChannel = 0
            .oilPressureSensorType = 0


            .fuelPressureSensorChannel = 0
            .fuelPressureSensorType = 0


            .userTempEnable = 0
            .user1TempSensorType = 0
            .user2TempSensorType = 0


            ' The trigger reference angle starts at 0 degrees.
            .triggerReferenceAngle = AngleToEcuUnits(0)
            .triggerSensorType = 0
            .triggerWheelType = CByte(CRANK_WHEEL_TYPE_12_0)

            .missingToothSensitivityType = CByte(MISSING_TOOTH_SENSITIVITY_NORMAL)
            .triggerPeakType = 0
            .triggerPolarityType = 0


            ' Sync defaults to tooth 1 with sensor type 1. The remaining sync options are 0.
            .syncTooth = 1
            .syncSensorType = 1

            .syncPulsesType = 0

            .syncPeakType = 0
            .syncPolarityType = 0
            .engineType = 0


            .everyOtherRevOpenTimeEnable = 0
            ' A time of 2 is stored even though the matching enable flag is 0.
            .everOtherRevOpenTime = TimeToEcuUnits(2)
            .ignitionType = CByte(IGNITION_SYSTEM_TYPE_SEQUENTIAL)
            .smartCoilEnable = 0
            ' Five breakpoints each (0..4) and a 5 by 5 value grid.
            ReDim .chargeTimeArray(4)
            ReDim .chargeTimeVoltArray(4)
            ReDim .chargeTimeRpmArray(4)
            ReDim .chargeTimeValueArray(4, 4)

            ' Charge times run 4, 3, 2, 1.5, 1.2 by index, alongside voltages 16, 14, 12, 10, 8.
            ' Both lists decrease as the index rises.
            .chargeTimeArray(0) = TimeToEcuUnits(4)
            .chargeTimeArray(1) = TimeToEcuUnits(3)
            .chargeTimeArray(2) = TimeToEcuUnits(2)
            .chargeTimeArray(3) = TimeToEcuUnits(1.5)
            .chargeTimeArray(4) = TimeToEcuUnits(1.2)

            .chargeTimeVoltArray(0) = BatteryVoltsToEcuUnits(16)
            .chargeTimeVoltArray(1) = BatteryVoltsToEcuUnits(14)
            .chargeTimeVoltArray(2) = BatteryVoltsToEcuUnits(12)
            .chargeTimeVoltArray(3) = BatteryVoltsToEcuUnits(10)

            .chargeTimeVoltArray(4) = BatteryVoltsToEcuUnits(8)
            ' The rpm breakpoints step by 1000, from 0 to 4000.
            .chargeTimeRpmArray(0) = 0
            .chargeTimeRpmArray(1) = 1000
            .chargeTimeRpmArray(2) = 2000
            .chargeTimeRpmArray(3) = 3000
            .chargeTimeRpmArray(4) = 4000

            ' The column indexes 0..4 are written out literally, so this loop depends on the
            ' second dimension of chargeTimeValueArray staying at 4.
            For rowIndex = 0 To UBound(.chargeTimeValueArray, 1)
                .chargeTimeValueArray(rowIndex, 0) = 0
                .chargeTimeValueArray(rowIndex, 1) = 0
                .chargeTimeValueArray(rowIndex, 2) = 0
                .chargeTimeValueArray(rowIndex, 3) = 0
                .chargeTimeValueArray(rowIndex, 4) = 0
            Next
            .primaryRevLimitEnable = 0
            ' The primary rev limit is 7500 with a 250 deadband, and the two-step limit is 8000.
            ' Both limiters are disabled by their enable flags.
            .primaryRevLimitRpm = 7500
            .primaryRevLimitDeadband = 250
            .twoStepRevLimitEnable = 0
            .twoStepRevLimitRpm = 8000
            .twoStepRevLimitArmChannel = 250
            .twoStepRevLimitInvertFlag = 0
            .twoStepRevLimitArmChannel = 0

            ' Ignition output and the air and water ignition compensations are on. Starting
            ' compensation is off.
            .ignitionEnable = 1
            .ignitionCompAirEnable = 1
            .ignitionCompWaterEnable = 1
            .ignitionCompStartingEnable = 0


            ' One entry per digital input, indexes 0..6. The fill loops below use the literal 6,
            ' so a change to these ReDim sizes needs matching loop bounds.
            ReDim .digitalInputFuelComp(6)
            ReDim .digitalInputIgnComp(6)
            ReDim .digitalInputIgnCut(6)

            .digitalInputFuelCompEnable = 0
            .digitalInputFuelCompFilter = 0
            .digitalInputFuelCompInvertFlag = 0
            For dIndex = 0 To 6
                .digitalInputFuelComp(dIndex) = PercentToEcuUnits(100)
            Next


            .digitalInputIgnCompEnable = 0
            .digitalInputIgnCompFilter = 0
            .digitalInputIgnCompInvertFlag = 0
            For dIndex = 0 To 6
                .digitalInputIgnComp(dIndex) = AngleToEcuUnits(0)
            Next

            .digitalInputIgnCutEnable = 0
            .digitalInputIgnCutFilter = 0
            .digitalInputIgnCutInvertFlag = 0
            For dIndex = 0 To 6
                .digitalInputIgnCut(dIndex) = 0
            Next

            ' These arrays are qualified with realTimeData explicitly because the enclosing With
            ' block targets engineData.
            ReDim realTimeData.userInput(7)
            ReDim realTimeData.userOutput(8)
            ReDim realTimeData.userInputIgnitionCutPercent(7)

            ReDim .analogCutType(3)
            ReDim .analogCutChannel(3)
            ' Four analog cut slots, each with two points (second index 0 and 1), all starting at
            ' 0.
            ReDim .analogCutPoints(3, 1)

            For dIndex = 0 To 3
                .analogCutType(dIndex) = 0
                .analogCutChannel(dIndex) = 0
                .analogCutPoints(dIndex, 0) = 0
                .analogCutPoints(dIndex, 1) = 0
            Next

            .digitalInputDirection = 0
            ReDim .digitalOutputTestLightFlag(9)
            ReDim .digitalOutputType(0)
            ReDim .digitalOutputValues(19)
            ReDim .digitalInputType(1)
            ReDim .digitalInputFixedAdvance(6)
            ReDim .iacRpmBump(6)

            ' The bound comes from digitalOutputType, which has one element. Only index 0 of
            ' digitalOutputTestLightFlag is written, and its other nine entries keep the zero that
            ' ReDim gives.
            For dIndex = 0 To UBound(.digitalOutputType, 1)
                .digitalOutputType(dIndex) = 0
                .digitalOutputTestLightFlag(dIndex) = 0
            Next
            For dIndex = 0 To UBound(.digitalOutputValues, 1)
                .digitalOutputValues(dIndex) = 0
            Next
            For dIndex = 0 To UBound(.digitalInputType, 1)
                .digitalInputType(dIndex) = 0
            Next
            For dIndex = 0 To UBound(.digitalInputFixedAdvance, 1)
                .digitalInputFixedAdvance(dIndex) = AngleToEcuUnits(0)
            Next

            ' The IAC curves have eight breakpoints each. The load axis has four, and the park
            ' table has 4 load rows by 8 temperature columns.
            ReDim .iacTargetRpmArray(7)
            ReDim .iacStartPositionArray(7)
            ReDim .iacMinPositionArray(7)
            ReDim .iacMaxPositionArray(7)
            ReDim .iacTargetPositionArray(7)
            ReDim .iacLoadArray(3)
            ReDim .iacTempArray(7)
            ReDim .iacParkArray(3, 7)
            ReDim .iacIgnCompArray(7)
            ReDim .iacIgnTargetErrorArray(7)
            ReDim .iacFuelCompArray(7)
            ReDim .iacFuelPositionArray(7)

            .iacIgnCompEnable = 0
            .iacFuelCompEnable = 0

            .iacFuelCompRangeEnable = 0

            ' IAC starts in manual mode at a desired position of 75. The IAC type is set to not
            ' used further down.
            .iacMode = CByte(IAC_MODE_MANUAL)
            .iacLoadType = CByte(IAC_LOAD_TYPE_TPS)
            .iacTempType = CByte(IAC_TEMP_TYPE_WATER)
            .iacRangeExtender = CByte(IAC_RANGE_ENTENDER_OFF)
            .iacDesiredPositionManual = 75
            .iacPowerLevelType = CByte(IAC_POWER_LEVEL_ON)
            .iacStepRateType = CByte(IAC_STEP_RATE_100)
            ' CByte throws if the converted 0.1 time exceeds 255 units.
            .iacControlTime = CByte(TimeToEcuUnits(0.1))
            For dIndex = 0 To UBound(.iacLoadArray, 1)
                ' Load breakpoints run downward: 80, 60, 40, 20 percent for indexes 0..3.
                .iacLoadArray(dIndex) = PercentToEcuUnits(80 - 20 * dIndex)
            Next

            For rowIndex = 0 To UBound(.iacTempArray, 1)
                ' Temperature breakpoints are 20, 40 … 160. Every other IAC curve is filled in the
                ' same pass, so all eight-entry curves share index positions.
                .iacTempArray(rowIndex) = TemperatureToEcuUnits(20 + 20 * rowIndex)
                ' Target rpm falls by 50 per breakpoint, starting from 1200 at
                ' the first one.
                .iacTargetRpmArray(rowIndex) = CShort(1200 - 50 * rowIndex)
                ' CByte throws OverflowException outside 0..255, so 40 + 70 must
                ' stay within a byte.
                .iacStartPositionArray(rowIndex) = CByte(40 + rowIndex * 10)
                ' Target position rises by 12 per step, from 50 to 50 + 7 * 12 = 134, which stays
                ' inside CByte's range.
                .iacTargetPositionArray(rowIndex) = CByte(50 + rowIndex * 12)
                ' Target error runs -175, -125 … 175, which is symmetric around zero. Index 7
                ' gives -175 + 350 = 175.
                .iacIgnTargetErrorArray(rowIndex) = CShort(-175 + rowIndex * 50)
                .iacFuelPositionArray(rowIndex) = CShort(0 + rowIndex * 10)
                .iacFuelCompArray(rowIndex) = PercentToEcuUnits(100)
                ' The minimum position goes 0..70 and the maximum goes 170..240, both in steps of
                ' 10. Index 7 gives 240, still within a byte.
                .iacMinPositionArray(rowIndex) = CByte(0 + rowIndex * 10)
                .iacMaxPositionArray(rowIndex) = CByte(170 + rowIndex * 10)
            Next
            ' The ignition compensation is symmetric: +30, +20, +10, 0, 0, -10, -20, -30 across
            ' the eight error breakpoints.
            .iacIgnCompArray(0) = AngleToEcuUnits(30)
            .iacIgnCompArray(1) = AngleToEcuUnits(20)
            .iacIgnCompArray(2) = AngleToEcuUnits(10)
            .iacIgnCompArray(3) = AngleToEcuUnits(0)
            .iacIgnCompArray(4) = AngleToEcuUnits(0)
            .iacIgnCompArray(5) = AngleToEcuUnits(-10)
            .iacIgnCompArray(6) = AngleToEcuUnits(-20)
            .iacIgnCompArray(7) = AngleToEcuUnits(-30)
            For rowIndex = 0 To UBound(.iacParkArray, 1)
                For colIndex = 0 To UBound(.iacParkArray, 2)
                    ' The value is 10 * row + column, so the tens digit gives the row and the ones
                    ' digit gives the column. Row 2, column 5 holds 25, and the largest cell, row
                    ' 3, column 7, holds 37.
                    .iacParkArray(rowIndex, colIndex) = CByte(10 * rowIndex + colIndex)
                Next
            Next

            ' Seven bump entries (0..6), each 100.
            For rowIndex = 0 To UBound(.iacRpmBump, 1)
                .iacRpmBump(rowIndex) = 100
            Next
            .iacType = CByte(IAC_TYPE_NOT_USED)
            .iacRpmFilterType = 0
            ' The IAC timers are all converted through TimeToEcuUnits. They include a start time
            ' of 1 and update rates of 0.1 to 0.5.
            .iacStartTime = TimeToEcuUnits(1)
            .iacUpdateRate = TimeToEcuUnits(0.5)
            .iacUpdateRateDecrease = TimeToEcuUnits(0.5)
            .iacUpdateRateIncrease = TimeToEcuUnits(0.1)
            .iacUpdateRatePark = TimeToEcuUnits(0.1)
            .iacUpdateRateStart = TimeToEcuUnits(0.2)
            .iacGainP = 1
            .iacPolarity = 0
            .iacRpmStart = 300
            ' The two idle targets are 1000 and 850 rpm, with a 100 rpm deadband and a start
            ' threshold of 300 rpm.
            .iacIdleRpm0 = 1000
            .iacIdleRpm1 = 850
            .iacTpsPercent = PercentToEcuUnits(20)
            .iacRpmDeadBand = 100
            .iacDesiredPositionMin = 0
            .iacDesiredPositionMax = 100
            .iacDesiredPositionStart = 50
            .iacDesiredPositionPark = 10
            .iacEnable = 0
            .iacDisableChannel = 0
            .iacDisableCondition = 0
            .iacDisableValue = 0
            .iacFiveWireUserOtherPortsFlag = 0
            .iacAdaptiveEnable = 0
            .iacAdaptiveMinTemp = TemperatureToEcuUnits(180)
            .iacAdaptiveMinTemp = TemperatureToEcuUnits(200)
            .iacAdaptivePosition = 20
            .iacAdaptiveTime = TimeToEcuUnits(5)
            .iacAdaptiveMaxTime = TimeToEcuUnits(60)
            .iacBumpEnable = 0
            .iacBumpInputChannel = CByte(IAC_BUMP_INPUT_NONE)
            .iacBumpInputInvertFlag = 0
            .iacBumpOutputInvertFlag = 0
            .iacBumpOutputChannel = CByte(IAC_BUMP_OUTPUT_NONE)
            .iacBumpOutputDuration = TimeToEcuUnits(1)
            .iacBumpOutputOnWithInputFlag = 0
            .iacBumpPercentFuel = PercentToEcuUnits(100)
            .iacBumpOutputOnWithInputFlag = 0

            ' 16 is the upper bound, so there are 17 breakpoints. The pressure axis is 0, 1 … 16
            ' converted through PressureToEcuUnits, and every compensation starts at 0 degrees.
            .mapCompPoints = 16
            ReDim .mapCompMapArray(.mapCompPoints)
            ReDim .mapCompIgnitionArray(.mapCompPoints)

            For rowIndex = 0 To .mapCompPoints
                .mapCompMapArray(rowIndex) = PressureToEcuUnits(rowIndex)
                .mapCompIgnitionArray(rowIndex) = AngleToEcuUnits(0)
            Next


            ' The baro compensation likewise has 17 entries (0..16), all at 0 degrees.
            .baroIgnCompPoints = 16
            ReDim .baroIgnCompArray(.baroIgnCompPoints)


            For rowIndex = 0 To .baroIgnCompPoints
                .baroIgnCompArray(rowIndex) = AngleToEcuUnits(0)
            Next

            ' Eight analog channels (0..7) and ten digital output names (0..9).
            ReDim .analogChannelFilter(7)
            ReDim .analogChannelName(7)
            ReDim .analogChannelScale(7)
            ReDim .analogChannelOffset(7)
            ReDim .analogChannelCalRange(7)
            ReDim .analogChannelCalVoltage1(7)
            ReDim .analogChannelCalVoltage2(7)
            ReDim .analogChannelCalValue1(7)
            ReDim .analogChannelCalValue2(7)
            ReDim .digitalOutputName(9)

            For dIndex = 0 To UBound(.digitalOutputName, 1)
                ' The outputs are named "DO # 1" to "DO # 10", and each name goes through pad(…,
                ' 8). The byte form is derived from the padded string, so the string must be set
                ' first.
                analogText = "DO # " & CStr(dIndex + 1)
                analogText = pad(analogText, 8)
                .digitalOutputName(dIndex).nameString = analogText
                .digitalOutputName(dIndex).nameArray = StringToByteArray(.digitalOutputName(dIndex).nameString)
            Next
            ReDim .digitalInputName(6)
            For dIndex = 0 To UBound(.digitalInputName, 1)
                ' The input names "DI #1" to "DI #7" have no space after '#', unlike the output
                ' names.
                analogText = "DI #" & CStr(dIndex + 1)
                analogText = pad(analogText, 8)
                .digitalInputName(dIndex).nameString = analogText
                .digitalInputName(dIndex).nameArray = StringToByteArray(.digitalInputName(dIndex).nameString)
            Next
            ReDim .UIextraS(7)
            ReDim .SIextraS(7)

            ' The literal bound 7 matches the ReDim(7) sizes of every analog channel array above.
            For dIndex = 0 To 7
                analogText = "Anlg #" & CStr(dIndex + 1)
                analogText = pad(analogText, 8)
                .analogChannelName(dIndex).nameString = analogText

                .analogChannelScale(dIndex).calValue = 1
                .analogChannelOffset(dIndex).calValue = 0

                ' Each byte array is built from calValue, so the scale of 1 and offset of 0 must
                ' be assigned before these calls.
                .analogChannelScale(dIndex).calArray = SingleToByteArray(.analogChannelScale(dIndex).calValue)
                .analogChannelOffset(dIndex).calArray = SingleToByteArray(.analogChannelOffset(dIndex).calValue)


                .analogChannelName(dIndex).nameArray = StringToByteArray(.analogChannelName(dIndex).nameString)


                .analogChannelFilter(dIndex) = 0

                ' Two-point calibration defaults: voltage point 1 is 0 V with value 0, and voltage
                ' point 2 is 5 V with value 5000.
                .analogChannelCalRange(dIndex) = 3
                .analogChannelCalVoltage1(dIndex) = CShort(VoltsToEcuUnits(0, 5))
                .analogChannelCalVoltage2(dIndex) = CShort(VoltsToEcuUnits(5, 5))
                .analogChannelCalValue1(dIndex) = 0
                .analogChannelCalValue2(dIndex) = 5000
            Next


            .airTempFilterType = 0
            .waterTempFilterType = 0
            .mapFilterType = 0
            .tpsFilterType = 0
            .lambda1FilterType = 0

            ' Fallback values per sensor: 68 for air, 180 for coolant, 14.7 for MAP and 0 percent
            ' for TPS.
            .airTempSensorOutOfRangeValue = TemperatureToEcuUnits(68)
            .waterTempSensorOutOfRangeValue = TemperatureToEcuUnits(180)
            .mapSensorOutOfRangeValue = PressureToEcuUnits(14.7)
            .tpsSensorOutOfRangeValue = PercentToEcuUnits(0)


            .fuelPumpPrimeTime = TimeToEcuUnits(6)
            ' Starting ignition is 10 degrees up to 400 rpm for 10 cycles.
            .startingIgnitionAngle = AngleToEcuUnits(10)
            .startingIgnitionRpm = 400
            .startingIgnitionCycles = 10
            .startingIgnitionFireOnToothEdgeFlag = 0


            .cylinderCompIgnitionEnable = 0
            ReDim .cylinderCompIgnitionInputArray(7)
            ReDim .cylinderCompIgnitionValueArray(7, 7)

            For rowIndex = 0 To UBound(.cylinderCompIgnitionInputArray, 1)
                ' The input axis runs 0, 500 … 3500 across the eight rows. Every cylinder column
                ' in each row starts at 0 degrees.
                .cylinderCompIgnitionInputArray(rowIndex) = CShort(500 * rowIndex)
                For colIndex = 0 To UBound(.cylinderCompIgnitionValueArray, 2)
                    .cylinderCompIgnitionValueArray(rowIndex, colIndex) = AngleToEcuUnits(0)
                Next
            Next

            ReDim .runningCounter(7)

            ' 652 bytes (0..651), all zeroed first so that only the range written below differs
            ' from zero.
            ReDim .extraArray(651)
            For dIndex = 0 To UBound(.extraArray, 1)
                .extraArray(dIndex) = 0
            Next
            ReDim .dataAcqSaveList(22)
            For dIndex = 0 To UBound(.dataAcqSaveList, 1)
                .dataAcqSaveList(dIndex) = 0
            Next
            .dataAcqStartCondition = 0
            ' Encoding.Unicode is UTF-16 little-endian, so a space becomes two bytes with the low
            ' byte first. arrayTemp always has exactly two elements.
            Dim arrayTemp As Byte() = System.Text.Encoding.Unicode.GetBytes(" ")

            ' The loop starts at 510 and steps by 2 up to 648. It writes 70 two-byte spaces
            ' covering bytes 510..649, while bytes 650 and 651 keep their zero.
            For dIndex = 510 To UBound(.extraArray, 1) - 2 Step 2
                .extraArray(dIndex) = arrayTemp(0)
                .extraArray(dIndex + 1) = arrayTemp(1)

            Next
            ' The counter array sizes are 9 entries for injectors and coils, 11 for digital
            ' outputs, 2 for clipping and 16 for sensor ranges. Each live counter has a matching
            ' running total, and both are zeroed together.
            ReDim .injectorOverCurrentCounter(8)
            ReDim .injectorOverCurrentCounterTotal(8)
            For dIndex = 0 To UBound(.injectorOverCurrentCounter, 1)
                .injectorOverCurrentCounter(dIndex) = 0
                .injectorOverCurrentCounterTotal(dIndex) = 0

            Next
            ReDim .coilOverCurrentCounter(8)
            ReDim .coilOverCurrentCounterTotal(8)
            For dIndex = 0 To UBound(.coilOverCurrentCounter, 1)
                .coilOverCurrentCounter(dIndex) = 0
                .coilOverCurrentCounterTotal(dIndex) = 0
            Next
            ReDim .digitalOutputOverCurrentCounter(10)
            ReDim .digitalOutputOverCurrentCounterTotal(10)
            For dIndex = 0 To UBound(.digitalOutputOverCurrentCounter, 1)
                .digitalOutputOverCurrentCounter(dIndex) = 0
                .digitalOutputOverCurrentCounterTotal(dIndex) = 0
            Next
            ReDim .coilInjectorClippedCounter(1)
            ReDim .coilInjectorClippedCounterTotal(1)
            For dIndex = 0 To UBound(.coilInjectorClippedCounter, 1)
                .coilInjectorClippedCounter(dIndex) = 0
                .coilInjectorClippedCounterTotal(dIndex) = 0
            Next
            ReDim .sensorOutOfRangeCounters(15)
            ReDim .sensorOutOfRangeCountersTotal(15)
            For dIndex = 0 To UBound(.sensorOutOfRangeCounters, 1)
                .sensorOutOfRangeCounters(dIndex) = 0
                .sensorOutOfRangeCountersTotal(dIndex) = 0
            Next
            .lambdaDisplayType = (0)
            .lambdaStochRatio = 1470
            .lambdaSensorChannel = 0
            .fastInterruptDelayTimeIndex = 0
            .fastInterruptCutTimeIndex = 0
            .fastInterruptType = 0
            .fastInterruptResetTimeIndex = 0
            ' The ETC arrays hold 2 PPS types, 4 TPS types and 2 each of enable, open-loop voltage
            ' and gains. Each setpoint curve has 11 points (0..10).
            ReDim .etcPpsType(1)
            ReDim .etcTpsType(3)
            ReDim .etcEnable(1)
            ReDim .etcOpenLoopVoltage(1)
            ReDim .etcGainP(1)
            ReDim .etcGainI(1)
            ReDim .etcPpsSetpointArray(10)
            ReDim .etcTpsPrimarySetpointArray(10)
            ReDim .etcTpsSecondarySetpointArray(10)
            For rowIndex = 0 To UBound(.etcPpsSetpointArray, 1)
                ' The PPS and primary TPS setpoints run 0, 10 … 100. The secondary runs 0, 8 … 80,
                ' so index 10 gives 80.
                .etcPpsSetpointArray(rowIndex) = PwmToEcuUnits(rowIndex * 10)
                .etcTpsPrimarySetpointArray(rowIndex) = PwmToEcuUnits(rowIndex * 10)
                .etcTpsSecondarySetpointArray(rowIndex) = PwmToEcuUnits(rowIndex * 8)
            Next
            .etcEnable(0) = 0
            .etcEnable(1) = 0

            ' All four TPS types are set to not defined. For PPS only index 0 is assigned, and
            ' index 1 keeps the zero from ReDim.
            .etcTpsType(0) = CByte(ETC_SENSOR_TYPE_NOT_DEFINED)
            .etcTpsType(1) = CByte(ETC_SENSOR_TYPE_NOT_DEFINED)
            .etcTpsType(2) = CByte(ETC_SENSOR_TYPE_NOT_DEFINED)

            .etcTpsType(3) = CByte(ETC_SENSOR_TYPE_NOT_DEFINED)
            .etcPpsType(0) = CByte(ETC_SENSOR_TYPE_NOT_DEFINED)

            .etcMode = CByte(ETC_MODE_MANUAL)
            .etcGainP(0) = 1
            .etcGainI(0) = 0
            .etcGainP(1) = 1
            .etcGainI(1) = 0

            .pulse2syncChannel = 0

            ' Pulse-to-sync defaults are a voltage delta of 4 (on a 5 V scale), 2 percent and 1000
            ' rpm. Both run-to-sync and random-to-sync are disabled.
            .pulse2SyncDelta = VoltsToEcuUnits(4, 5)
            .pulse2SyncPercent = CUShort(PercentToEcuUnits(2))
            .pulse2SyncRpm = 1000
            .pulse2SyncMinFlag = 0
            .run2SyncEnable = 0
            .random2SyncEnable = 0
            ' Eight-entry acceleration and deceleration curves, all filled in the one loop below.
            ReDim .accelBaseArray(7)
            ReDim .accelRateArray(7)
            ReDim .decelBaseArray(7)
            ReDim .decelRateArray(7)
            ReDim .accelTimeArray(7)
            ReDim .decelTimeArray(7)
            ReDim .accelTimeRpmArray(7)
            ReDim .accelLoadCompArray(7)
            ReDim .decelLoadCompArray(7)
            ReDim .accelLoadArray(7)
            ReDim .accelTempCompArray(7)
            ReDim .decelTempCompArray(7)
            ReDim .accelTempArray(7)
            ReDim .accelRpmCompArray(7)
            ReDim .decelRpmCompArray(7)
            ReDim .accelRpmArray(7)
            .accelType = CByte(ACCEL_TYPE_TPS)
            .accelTempType = CByte(ACCEL_TEMP_TYPE_WATER)
            .accelFilterType = 0
            .accelMinLoad = PercentToEcuUnits(2)
            For rowIndex = 0 To UBound(.accelBaseArray, 1)
                .accelBaseArray(rowIndex) = PercentToEcuUnits(100)
                ' The accel rate runs 30, 170 … 1010 and the decel rate runs -1010 … -30. Both
                ' step by 140, so the decel curve is the negated accel curve in reverse order.
                .accelRateArray(rowIndex) = CShort(30 + rowIndex * 140)
                .decelBaseArray(rowIndex) = PercentToEcuUnits(100)
                .decelRateArray(rowIndex) = CShort(-1010 + rowIndex * 140)
                ' Times 0..7 are converted through TimeToEcuUnits and then narrowed to Short.
                .accelTimeArray(rowIndex) = CShort(TimeToEcuUnits(rowIndex))
                .decelTimeArray(rowIndex) = CShort(TimeToEcuUnits(rowIndex))
                .accelTimeRpmArray(rowIndex) = CShort(rowIndex * 500)
                ' The accel load axis is 0..70 percent, the temperature axis is 0..140 and the rpm
                ' axis is 0..3500. All their compensations start at 100 percent.
                .accelLoadArray(rowIndex) = PercentToEcuUnits(rowIndex * 10)
                .accelLoadCompArray(rowIndex) = PercentToEcuUnits(100)
                .decelLoadCompArray(rowIndex) = PercentToEcuUnits(100)
                .accelTempArray(rowIndex) = TemperatureToEcuUnits(rowIndex * 20)
                .accelTempCompArray(rowIndex) = PercentToEcuUnits(100)
                .decelTempCompArray(rowIndex) = PercentToEcuUnits(100)
                .accelRpmArray(rowIndex) = CShort(rowIndex * 500)
                .accelRpmCompArray(rowIndex) = PercentToEcuUnits(100)
                .decelRpmCompArray(rowIndex) = PercentToEcuUnits(100)
            Next
            .canBusRate = 0
            ' cylinderOrder has four entries, while cylinderTooth and cylinderOffsetAngle have
            ' eight (0..7) and are zeroed by the literal-7 loop.
            ReDim .cylinderOrder(3)
            ReDim .cylinderTooth(7)
            ReDim .cylinderOffsetAngle(7)
            For dIndex = 0 To 7
                .cylinderOffsetAngle(dIndex) = 0
                .cylinderTooth(dIndex) = 0
            Next
            ' Only the first four cylinders get tooth values: 15, 21, 3 and 9. Entries 4..7 stay
            ' 0.
            .cylinderTooth(0) = 15
            .cylinderTooth(1) = 21
            .cylinderTooth(2) = 3
            .cylinderTooth(3) = 9

            '**************************************THERMISTOR STUFF*********************************************
            ReDim .tempSensorResistance(3, 2)
            Dim temperatureTypeIndex As Integer
            ' Four compensation tables (0..3), each built with the same shape of 4 load rows by 8
            ' temperature columns.
            ReDim .comp(3)

            For temperatureTypeIndex = 0 To UBound(.comp, 1)
                With .comp(temperatureTypeIndex)
                    Dim iTemp As Integer
                    ReDim .array(3, 7)
                    ReDim .loadArray(3)
                    ReDim .tempArray(7)

                    For iTemp = 0 To UBound(.tempArray, 1)
                        ' Temperature breakpoints start at -40 and rise by 40 per
                        ' column.
                        .tempArray(iTemp) = TemperatureToEcuUnits(-40 + iTemp * 40)
                    Next

                    'Init load
                    For iTemp = 0 To UBound(.loadArray, 1)
                        ' Load rows run 80, 60, 40, 20 percent, in the same descending order as
                        ' the IAC load axis.
                        .loadArray(iTemp) = PercentToEcuUnits(80 - 20 * iTemp)
                    Next
                    'init the compensation corrections
                    For iTemp = 0 To UBound(.array, 1)
                        For colIndex = 0 To UBound(.array, 2)
                            ' The table index chooses the fill. Tables 0 and 1 get percentage
                            ' curves that depend only on the column, so every load row is
                            ' identical. Tables 2 and 3 get 0 degrees of angle.
                            Select Case temperatureTypeIndex
                                Case 0
                                    Select Case colIndex
                                        Case 0
                                            ' Table 0 falls with temperature: 125, 116, 108, 100,
                                            ' 93.1, 86.8, 81, 77 percent. It crosses 100 at the
                                            ' column for -40 + 3 * 40 = 80.
                                            .array(iTemp, colIndex) = PercentToEcuUnits(125)
                                        Case 1
                                            .array(iTemp, colIndex) = PercentToEcuUnits(116)
                                        Case 2
                                            .array(iTemp, colIndex) = PercentToEcuUnits(108)
                                        Case 3
                                            .array(iTemp, colIndex) = PercentToEcuUnits(100)
                                        Case 4
                                            .array(iTemp, colIndex) = PercentToEcuUnits(93.1)
                                        Case 5
                                            .array(iTemp, colIndex) = PercentToEcuUnits(86.8)
                                        Case 6
                                            .array(iTemp, colIndex) = PercentToEcuUnits(81)
                                        Case 7
                                            .array(iTemp, colIndex) = PercentToEcuUnits(77)
                                    End Select
                                Case 1
                                    Select Case colIndex
                                        Case 0
                                            ' Table 1 falls from 160 by 10 per column to 100 and
                                            ' then stays at 100 for the last two columns.
                                            .array(iTemp, colIndex) = PercentToEcuUnits(160)
                                        Case 1
                                            .array(iTemp, colIndex) = PercentToEcuUnits(150)
                                        Case 2
                                            .array(iTemp, colIndex) = PercentToEcuUnits(140)
                                        Case 3
                                            .array(iTemp, colIndex) = PercentToEcuUnits(130)
                                        Case 4
                                            .array(iTemp, colIndex) = PercentToEcuUnits(120)
                                        Case 5
                                            .array(iTemp, colIndex) = PercentToEcuUnits(110)
                                        Case 6
                                            .array(iTemp, colIndex) = PercentToEcuUnits(100)
                                        Case 7
                                            .array(iTemp, colIndex) = PercentToEcuUnits(100)
                                    End Select
                                Case Else
                                    ' Tables 2 and 3 are filled with an angle conversion rather
                                    ' than a percentage, so their cells are in angle units.
                                    .array(iTemp, colIndex) = AngleToEcuUnits(0)
                            End Select
                        Next
                    Next
                End With
            Next

            '***********************************************PRESSURE COMPENSATION*********************************************************
            ReDim .pComp(1)
            Dim fuelCompTypeIndex As Integer

            ' Two pressure compensation tables, each 4 TPS rows by 8 pressure columns, with every
            ' cell at 100 percent.
            For fuelCompTypeIndex = 0 To UBound(.pComp, 1)
                With .pComp(fuelCompTypeIndex)
                    Dim iTemp As Integer
                    ReDim .array(3, 7)
                    ReDim .pressureArray(7)
                    ReDim .tpsArray(3)
                    For iTemp = 0 To UBound(.array, 1)
                        For colIndex = 0 To UBound(.array, 2)
                            .array(iTemp, colIndex) = PercentToEcuUnits(100)
                        Next
                    Next
                    For iTemp = 0 To UBound(.pressureArray, 1)
                        ' The pressure axis is 0, 2 … 14 across the eight columns.
                        .pressureArray(iTemp) = PressureToEcuUnits(2 * iTemp)
                    Next
                    For iTemp = 0 To UBound(.tpsArray, 1)
                        ' TPS rows run downward: 100, 75, 50, 25 percent.
                        .tpsArray(iTemp) = PercentToEcuUnits(100 - iTemp * 25)
                    Next
                End With
            Next
            '***********************************************************************************************************************************

            ReDim .user(2)

            ' Three user entries (0..2).
            For rowIndex = 0 To UBound(.user, 1)
                With .user(rowIndex)
                    ' Seventeen channel and type slots each (0..16). The channel numbers run 1..17
                    ' and every type value starts at 0 degrees.
                    ReDim .channelArray(16)
                    ReDim .typeArray(16)
                    ReDim .nameArray(7)
                    ' The names are "User #1 " to "User #3 ", each with a trailing space.
                    ' nameArray is replaced by the converted string, so the eight-element array
                    ' from ReDim does not survive.
                    .nameString = "User #" & CStr(rowIndex + 1) & " "
                    .nameArray = StringToByteArray(.nameString)
                    .enable = 0
                    .type = CByte(USER_TYPE_MODIFY_IGNITION)
                    .channel = CByte(USER_CHANNEL_NONE)

                    For colIndex = 0 To UBound(.channelArray, 1)
                        .channelArray(colIndex) = CShort(colIndex + 1)
                        .typeArray(colIndex) = AngleToEcuUnits(0)
                    Next
                End With
            Next
            '***********************************************************************************************************************************

            .dataAcqStartCondition = 0
            ' Called after the three sensor types were set above (each 1). The second argument is
            ' 0 for air, 1 for water and 2 for oil.
            pickThermistorResistance(.airTempSensorType, 0)
            pickThermistorResistance(.waterTempSensorType, 1)
            pickThermistorResistance(.oilTempSensorType, 2)

            ' Runs after the MAP compensation arrays and the rest of engineData have been rebuilt.
            mapFuelCompInit()

            ' The bound is taken from the crank array alone. The cam array must be at least as
            ' long, or indexing it throws IndexOutOfRangeException.
            For dIndex = 0 To UBound(triggerDiagnosticsArrayCrank, 1)
                triggerDiagnosticsArrayCrank(dIndex) = 0
                triggerDiagnosticsArrayCam(dIndex) = 0
            Next
            ' Accessing the form through its default instance creates it if needed and hides it.
            frm3DFuelPlot.Visible = False

            ' The plot, colour, label and index resets all run after the engine data has been
            ' rebuilt.
            ResetRealTimePlot()
            frmFuelFactorsIndex = 0
            frmIgnitionFactorsIndex = 0
            dataWindowLabel = "Engine Data"
            setupWindowLabel = "Setup Engine"


            ResetSystemColors()
            myMacAddressNoDashes = ""
            ' The hardware id is set to offline, and the stored address string is emptied.
            hardwareId = CByte(HARDWARE_ID_OFFLINE)
            setupLables()
            resetPlotColors()
        End With

        With dataAcqData
            ' Allocates 48 header entries, indexed from 0.
            ReDim .header(47)
            ' nMax is the upper bound of the time axis, so .time gets 101 samples (0..100).
            .nMax = 100
            ReDim .time(.nMax)
            ' Thirty-three channels (0..32), each first given its own index as text. Channels not
            ' renamed below (12, 13, 14, 19 and 32) keep that number, and y(6) keeps "6" with a
            ' "deg" unit.
            ReDim .y(32)
            For rowIndex = 0 To UBound(.y, 1)
                .y(rowIndex).text = CStr(rowIndex)
            Next
            ' This loop runs to 100, as .nMax does, so every element of .time gets a value.
            ' At 1/50 per step, index 50 is 1.0 and each sample is 0.02 apart.
            For rowIndex = 0 To 100
                .time(rowIndex) = CSng((rowIndex) / 50)
            Next

            For rowIndex = 0 To UBound(.y, 1)
                ' Every channel first gets a 101-sample data array.
                ReDim .y(rowIndex).data(100)
            Next
            For rowIndex = 0 To UBound(.y, 1)
                ' This second ReDim replaces the 101-sample arrays, so each channel ends with two
                ' elements (0 and 1).
                ReDim .y(rowIndex).data(1)
            Next

            ' The named channels begin with RPM, air, coolant, TPS, MAP and battery at 0..5.
            ' Lambda is at 15, oil and fuel at 16..18, and the "EX" placeholders at 20..31.
            With .y(0)

                .format = "F0"
                .text = "RPM"
                .unit = ""
            End With
            With .y(1)
                .text = "Air Temp"
                .format = "F0"
                .unit = CStr(myDegChar & "F")
            End With
            With .y(2)
                .text = "Coolant Temp"
                .format = "F0"
                .unit = CStr(myDegChar & "F")
            End With
            With .y(3)
                .text = "TPS"
                .format = "F1"
                .unit = "%"
            End With
            With .y(4)
                .text = "MAP"
                .format = "F2"
                .unit = "psi"
            End With

            With .y(15)
                .text = "Lambda"
                .format = "F2"
                .unit = ""
            End With

            With .y(6)
                .format = "F1"
                .unit = "deg"
            End With
            With .y(7)
                .text = "Air Temp Comp"
                .format = "F1"
                .unit = "deg"
            End With
            With .y(8)
                .text = "Coolant Temp Comp"
                .format = "F1"
                .unit = "deg"
            End With
            With .y(16)
                .text = "Oil Temp"
                .format = "F0"
                .unit = CStr(myDegChar & "F")
            End With
            With .y(17)
                .text = "Oil Pressure"
                .format = "F0"
                .unit = "psi"
            End With
            With .y(18)
                .text = "Fuel Pressure"
                .format = "F0"
                .unit = "psi"
            End With
            With .y(5)
                .text = "Battery"
                .format = "F1"
                .unit = "v"
            End With
            With .y(9)
                .text = "User 1"
                .format = "F1"
                .unit = ""
            End With
            With .y(10)
                .text = "User 2"
                .format = "F1"
                .unit = ""
            End With
            With .y(11)
                .text = "User 3"
                .format = "F1"
                .unit = ""
            End With

            With .y(20)
                .text = "EX 20"
                .format = "F0"
                .unit = ""
            End With
            With .y(21)
                .text = "EX 21"
                .format = "F0"
                .unit = ""
            End With
            With .y(22)
                .text = "EX 22"
                .format = "F0"
                .unit = ""
            End With
            With .y(23)
                .text = "EX 23"
                .format = "F0"
                .unit = ""
            End With
            With .y(24)
                .text = "EX 24"
                .format = "F0"
                .unit = ""
            End With
            With .y(25)
                .text = "EX 25"
                .format = "F0"
                .unit = ""
            End With
            With .y(26)
                .text = "EX 26"
                .format = "F0"
                .unit = ""
            End With
            With .y(27)
                .text = "EX 27"
                .format = "F0"
                .unit = ""
            End With
            With .y(28)
                .text = "EX 28"
                .format = "F0"
                .unit = ""
            End With
            With .y(29)
                .text = "EX 29"
                .format = "F0"
                .unit = ""
            End With
            With .y(30)
                .text = "EX 30"
                .format = "F0"
                .unit = ""
            End With
            With .y(31)
                .text = "EX 31"
                .format = "F0"
                .unit = ""
            End With
        End With

        ' The label and data colours are set again to the same values assigned earlier in this
        ' method.
        foreColorLabel = Drawing.Color.Yellow
        backColorLabel = Drawing.Color.DodgerBlue
        'main menu
        foreColorData = Drawing.Color.White
        backColorData = Drawing.Color.Blue
        ' The header arrays hold 2 digital input types and 3 user input enables and types.
        With dataAcqHeader
            ReDim .digitalInputType(1)
            ReDim .userInputEnable(2)
            ReDim .userInputType(2)
        End With
        '*******************************END SETUP**********************
    End Sub


End Module
