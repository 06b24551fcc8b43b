Option Explicit On
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This reads the body in exactly the order SaveDataToFile writes it, so any change here must
    ''' be mirrored there. It returns True only when all eight marker bytes (Q through X) and the
    ''' 85, 170 trailer match. There is no rollback: engineData and arrayData fields read before a
    ''' mismatch or an exception keep their new values.
    ''' </summary>
    Private Function ReadData_V_6(ByVal bReader As BinaryReader, ByVal index As Integer, ByVal versionFlag As Byte) As Boolean
        'notes:
        'versionFlag is fileValue(3) in file that was opened.
        'port is not active, only writeing to file.
        'this returns true for reading the ASCII data.  old files will only return the data before this point
        Dim i As Integer
        Dim message As String
        ' There are at most eight marker checks, so a Byte cannot overflow.
        Dim failCounter As Byte                            'count number of incorrect file format test readings
        Dim comma As Byte
        Dim returnValue As Boolean

        ' The file's axis values are held here first so they can be compared with the current ones
        ' before being copied in.
        Dim tempRpmArray(UBound(arrayData.rpmArray)) As Object
        Dim tempLoadArray(UBound(arrayData.loadArray)) As Object

        'with version 1 the last read is a character "Q", before that the ASCII infoString is stored
        'with version 2, -1 is a character "Q", then all coil confiurations is added
        'with version 3, -1 is a character "Q", then all coil confiurations is added, plus V_3 arrays, and data smoothing
        failCounter = 0 'initialize this to zero.
        returnValue = True

        Try
            Dim testForCorrectFormatFlag As Boolean
            testForCorrectFormatFlag = True
            ' Reading starts at loadType, so the stream must already be past the header. The
            ' header is the 50-byte title, byte 26, the two version bytes and check byte 170,
            ' which puts loadType at offset 54 for an ASCII title.
            engineData.loadType = bReader.ReadByte 'read load type.  0 = maniforld preasure
            'note: use temp arrays to test the data against the arrays in frmGlobal.
            With arrayData
                For i = 0 To UBound(.loadArray)
                    tempLoadArray(i) = bReader.ReadUInt16
                    If tempLoadArray(i) <> .loadArray(i) Then
                        testForCorrectFormatFlag = False
                    End If
                Next

                For i = 0 To UBound(.rpmArray)
                    tempRpmArray(i) = bReader.ReadUInt16
                    If tempRpmArray(i) <> .rpmArray(i) Then
                        testForCorrectFormatFlag = False
                    End If
                Next

                ' The file's breakpoints always replace the current axis values, even when a
                ' comparison above found a difference.
                For i = 0 To UBound(.rpmArray)
                    .rpmArray(i) = tempRpmArray(i)
                Next
                For i = 0 To UBound(.loadArray)
                    .loadArray(i) = tempLoadArray(i)
                Next


                ' These bounds must equal the UBound values the writer loops over. If they differ,
                ' every field after the tables is read from the wrong offset and all the marker
                ' checks fail.
                For i = 0 To .rpmPoints
                    For index = 0 To .loadPoints
                        ' The first table block always lands in ignition.raw and the second in
                        ' ignitionSwapped. Which table the writer put first depends on
                        ' usingSecondaryTablesFlag at save time.
                        arrayData.ignition.raw(i, index) = bReader.ReadUInt16
                    Next
                Next

                For i = 0 To .rpmPoints
                    For index = 0 To .loadPoints
                        arrayData.ignitionSwapped(i, index) = bReader.ReadUInt16
                    Next
                Next
            End With

            ' A wrong marker does not stop the read; it only counts. The reads that follow carry
            ' on from the same, possibly misaligned, position.
            comma = bReader.ReadByte()  'will be a "Q" if V_3. something else if older versions
            If comma <> 81 Then failCounter += 1  'mark as failure

            With engineData
                ' Each Read call must match the declared type of the field the writer saved,
                ' because BinaryWriter.Write picks its overload, and so its byte count, from that
                ' type. A UInt16 field takes 2 bytes and a Byte field takes 1.
                .numberOfTachPulsesType = bReader.ReadByte 'read tachPulsesType  1=one pulse per rev, =2 for two pulses (4-stroke)
                .numberOfCylindersType = bReader.ReadByte 'read  , 0-7 = 1 to 8 cylinders
                .engineType = bReader.ReadByte 'read engine type (0=1-stroke, =1 for 4-stroke)
                .ignitionAngleMax = bReader.ReadInt16

                .ignitionAngleMin = bReader.ReadInt16

                For i = 0 To 7
                    .cylinderTooth(i) = bReader.ReadByte
                Next
                For i = 0 To 7
                    .cylinderOffsetAngle(i) = bReader.ReadByte
                Next

                .triggerWheelType = bReader.ReadByte 'read triggerWheelType
                .triggerSensorType = bReader.ReadByte 'read triggerSensorType
                .syncPulsesType = bReader.ReadByte 'read "syncPulsesType" .. number of sync pulses per rev. (eg 1 or 2)
                .syncSensorType = bReader.ReadByte 'read syncSensorType

                .triggerPolarityType = bReader.ReadByte 'read polarity
                .triggerPeakType = bReader.ReadByte 'read peakType
                .syncPolarityType = bReader.ReadByte 'read polarity
                .syncPeakType = bReader.ReadByte 'read peakType

                .syncTooth = bReader.ReadByte
                .missingToothSensitivityType = bReader.ReadByte
                .pulse2SyncMinFlag = bReader.ReadByte
                .ignitionType = bReader.ReadByte
                .triggerReferenceAngle = bReader.ReadInt16

                .primaryRevLimitRpm = bReader.ReadUInt16
                .primaryRevLimitEnable = bReader.ReadByte

                .primaryRevLimitDeadband = bReader.ReadUInt16

                .twoStepRevLimitEnable = bReader.ReadByte

                .twoStepRevLimitArmChannel = bReader.ReadByte

                .twoStepRevLimitInvertFlag = bReader.ReadByte

                .twoStepRevLimitRpm = bReader.ReadUInt16

                .twoStepRevLimitDeadband = bReader.ReadUInt16
                .ignitionEnable = bReader.ReadByte
                .ignitionCompAirEnable = bReader.ReadByte
                .ignitionCompWaterEnable = bReader.ReadByte
            End With

            comma = bReader.ReadByte()  'will be a "R" if V_3. something else if older versions
            If comma <> 82 Then failCounter += 1  'mark as failure

            'not used.  Suports old file format
            With engineData
                .systemTempType = bReader.ReadByte
                .systemPressureType = bReader.ReadByte
                .lambdaDisplayType = bReader.ReadByte
                .lambdaStochRatio = bReader.ReadUInt16
                .tpsSensorType = bReader.ReadByte
                .tpsSensorMaxVolts = bReader.ReadUInt16
                .tpsSensorMinVolts = bReader.ReadUInt16

                .airTempSensorChannel = bReader.ReadByte
                .airTempSensorType = bReader.ReadByte
                .tempSensorResistance(0, 0) = bReader.ReadUInt16
                .tempSensorResistance(0, 1) = bReader.ReadUInt16
                .tempSensorResistance(0, 2) = bReader.ReadUInt16

                .waterTempSensorChannel = bReader.ReadByte
                .waterTempSensorType = bReader.ReadByte
                .tempSensorResistance(1, 0) = bReader.ReadUInt16
                .tempSensorResistance(1, 1) = bReader.ReadUInt16
                .tempSensorResistance(1, 2) = bReader.ReadUInt16

                .oilTempSensorChannel = bReader.ReadByte
                .oilTempSensorType = bReader.ReadByte
                .tempSensorResistance(2, 0) = bReader.ReadUInt16
                .tempSensorResistance(2, 1) = bReader.ReadUInt16
                .tempSensorResistance(2, 2) = bReader.ReadUInt16

                .oilPressureSensorChannel = bReader.ReadByte
                .oilPressureSensorType = bReader.ReadByte
                .fuelPressureSensorChannel = bReader.ReadByte
                .fuelPressureSensorType = bReader.ReadByte
                .lambdaEnable = bReader.ReadByte
                .lambdaSensorType = bReader.ReadByte
                .lambdaSensorChannel = bReader.ReadByte
                .lambda1Cal_0V = bReader.ReadInt16
                .lambda1Cal_5V = bReader.ReadInt16
                .mapSensorType = bReader.ReadByte
                .mapSensorUpperCal = bReader.ReadInt16
                .mapSensorLowerCal = bReader.ReadInt16
            End With

            comma = bReader.ReadByte()  'will be a "S" if V_3. something else if older versions
            If comma <> 83 Then failCounter += 1  'mark as failure

            With engineData
                .startingIgnitionAngle = bReader.ReadInt16
                .startingIgnitionRpm = bReader.ReadUInt16
                .ignitionCompStartingEnable = bReader.ReadByte
                .digitalInputDirection = bReader.ReadByte

                .digitalOutputType(0) = bReader.ReadByte
                .digitalOutputValues(0) = bReader.ReadInt16
                .digitalOutputValues(1) = bReader.ReadInt16

                .digitalInputType(0) = bReader.ReadByte
                .digitalInputType(1) = bReader.ReadByte
                .digitalInputFixedAdvance(0) = bReader.ReadInt16
                .digitalInputFixedAdvance(1) = bReader.ReadInt16
                .fuelPumpPrimeTime = bReader.ReadUInt16
            End With

            comma = bReader.ReadByte()  'will be a "T" if V_3. something else if older versions
            If comma <> 84 Then failCounter += 1  'mark as failure

            'this is new with version 2
            For i = 0 To 2
                With engineData.user(i)
                    .enable = bReader.ReadByte 'read user(i).enable
                    .type = bReader.ReadByte
                    .channel = bReader.ReadByte
                    ' channelArray is read with typeArray's bound, so it must be at least as long.
                    ' The two arrays are interleaved one pair at a time, as the writer saves them.
                    For index = 0 To UBound(.typeArray)
                        .typeArray(index) = bReader.ReadInt16
                        .channelArray(index) = bReader.ReadInt16
                    Next
                End With
            Next

            comma = bReader.ReadByte()  'will be a "U" if V_2. something else if older versions
            If comma <> 85 Then failCounter += 1  'mark as failure

            For i = 0 To 1
                With engineData.comp(i)
                    For index = 0 To UBound(.loadArray)
                        .loadArray(index) = bReader.ReadInt16
                    Next

                    For index = 0 To UBound(.tempArray)
                        .tempArray(index) = bReader.ReadInt16
                    Next

                    For j = 0 To UBound(.array, 1)
                        For k = 0 To UBound(.array, 2)
                            .array(j, k) = bReader.ReadInt16
                        Next
                    Next
                End With 'engineData.comp(i)
            Next

            comma = bReader.ReadByte() 'will be a "V" if V_2. something else if older versions
            If comma <> 86 Then failCounter += 1 'mark as failure


            'this is new with version 3
            With engineData
                .smartCoilEnable = bReader.ReadByte
                Debug.Print("readData: smartCoilEnable " & CStr(.smartCoilEnable))

                ' The same three starting values were read after the "S" marker, in the order
                ' angle, rpm, enable. This later copy is in reverse order and overwrites them, so
                ' these values win.
                .ignitionCompStartingEnable = bReader.ReadByte
                .startingIgnitionRpm = bReader.ReadUInt16
                .startingIgnitionAngle = bReader.ReadInt16

                .cylinderCompIgnitionType = bReader.ReadByte
                .cylinderCompIgnitionEnable = bReader.ReadByte
                For i = 0 To 7
                    .cylinderCompIgnitionInputArray(i) = bReader.ReadInt16
                Next
                For i = 0 To 7
                    For index = 0 To 7
                        .cylinderCompIgnitionValueArray(i, index) = bReader.ReadInt16
                    Next
                Next
                .dataAcqStartCondition = bReader.ReadByte
                .canBusRate = bReader.ReadByte
                .pulse2syncChannel = bReader.ReadByte
                .pulse2SyncDelta = bReader.ReadUInt16
                .pulse2SyncPercent = bReader.ReadUInt16
                .pulse2SyncRpm = bReader.ReadUInt16
                .run2SyncEnable = bReader.ReadByte
                .cylinderOrder(0) = bReader.ReadByte
                .cylinderOrder(1) = bReader.ReadByte
                .cylinderOrder(2) = bReader.ReadByte
                .cylinderOrder(3) = bReader.ReadByte
                .startingIgnitionCycles = bReader.ReadUInt16
                .startingIgnitionFireOnToothEdgeFlag = bReader.ReadByte
                For i = 0 To 4
                    .chargeTimeVoltArray(i) = bReader.ReadUInt16
                    .chargeTimeRpmArray(i) = bReader.ReadUInt16
                    For index = 0 To 4
                        ' Each charge time value is a single byte in the file.
                        .chargeTimeValueArray(i, index) = bReader.ReadByte
                    Next
                Next
                .tachDutyFlag = bReader.ReadByte
            End With

            comma = bReader.ReadByte() 'will be a "W" if data is version 3 or newer
            If comma <> 87 Then failCounter += 1

            'read info String
            For index = 0 To 127
                ' This is a fixed 128-byte block with no length prefix.
                arrayData.infoStringArray(index) = bReader.ReadByte
            Next

            With engineData
                .fastInterruptType = bReader.ReadByte
                .fastInterruptDelayTimeIndex = bReader.ReadByte
                .fastInterruptCutTimeIndex = bReader.ReadByte
                .fastInterruptResetTimeIndex = bReader.ReadByte
                .relayType = bReader.ReadByte
                .fanOnTemp = bReader.ReadInt16
                .fanOffTemp = bReader.ReadInt16
            End With

            comma = bReader.ReadByte() 'will be a "X" if data is version 6.2 or newer
            If comma <> 88 Then failCounter += 1

            With engineData
                .rpmOnValue = bReader.ReadInt16
                .rpmOffValue = bReader.ReadInt16
            End With

            'skip the reserved padding bytes up to the tab byte location
            For index = 0 To 251
                comma = bReader.ReadByte()
            Next

            Dim tab As Byte
            Dim newLine As Byte
            tab = bReader.ReadByte
            newLine = bReader.ReadByte()
            ' This is checked separately from the markers. Reaching the end of the read without an
            ' exception does not by itself mean the layout matched.
            If tab = 85 And newLine = 170 Then
                returnValue = True
            Else
                returnValue = False
            End If

            'if anything has not been read successively, the returnValue will be false
            If failCounter > 0 Then
                returnValue = False
            End If

            ' decodeExtraArray runs only after every marker and the trailer matched.
            If returnValue Then
                decodeExtraArray()
            End If

        Catch ex As Exception 'reading file error here
            message = "An error has occured while reading your file." & vbCrLf & "Please resave the file and try to load it again."
            myMsgBox(message, myMsgBoxType.Critical, False)

            returnValue = False
        End Try

        Return returnValue

    End Function

    ''' <summary>
    ''' This writes the header, the body that ReadData_V_6 reads, the trailer, and a text tail. The
    ''' file name shown on success is only the name part, without the folder.
    ''' </summary>
    Public Sub SaveDataToFile(ByVal FileName As String, Optional ByVal appendFlag As Boolean = False, Optional ByVal noMessageFlag As Boolean = False)
        Dim PathDest As New FileInfo(FileName)

        Dim myString As String
        Dim myCounter As UShort
        Dim tempByte As Byte
        myCounter = 0
        tempByte = 0

        myString = ""
        Dim versionLength As Short = 0

        Try

            Using writer As BinaryWriter = New BinaryWriter(PathDest.Open(If(appendFlag, FileMode.OpenOrCreate, FileMode.Create), FileAccess.Write, FileShare.None))

                If appendFlag = True Then
                    ' With appendFlag the whole record, header included, starts at the old end of
                    ' the file instead of position 0.
                    writer.Seek(0, SeekOrigin.End) 'seek the end of the file
                End If

                'Chr(26) = EOF marker for WinHEX, and other programs.

                myString = "Performance Electronics File (V" & CStr(6) & "." & CStr(0) & ") v" & versionString & "                           "

                ' The trailing spaces keep the title at least 50 characters long, and anything
                ' longer is cut off at 50. With the writer's default UTF-8 encoding, those 50
                ' characters are 50 bytes only when they are ASCII.
                writer.Write(CType(myString, Char()), 0, 50) 'always starts at position 0.  always writes 50 characters
                ' Chr returns a Char, and byte 26 encodes to one byte, so the version bytes begin
                ' at offset 51.
                writer.Write((Chr(26)))                     'end of file marker... 51st character in file

                writer.Write(CType(6, Byte))      'write major version number.
                writer.Write(CType(0, Byte))      'write minor version number.

                writer.Write(CType(170, Byte))             'write 170 just for a check on the bin value

                'write the following values in order so that they can be read back in the same order

                With engineData
                    writer.Write(.loadType)               'write loadType

                    For index = 0 To UBound(arrayData.loadArray)
                        writer.Write(arrayData.loadArray(index))           'save load array
                    Next

                    For index = 0 To UBound(arrayData.rpmArray)
                        writer.Write(arrayData.rpmArray(index))            'save RPM array.  Unsigned Ints
                    Next

                    ' The order of the two table blocks follows the flag, but the reader always
                    ' loads the first block into ignition.raw.
                    If usingSecondaryTablesFlag Then 'true if we are using the secondary(b or demo tables)
                        For i = 0 To UBound(arrayData.ignitionSwapped, 1)
                            For index = 0 To UBound(arrayData.ignitionSwapped, 2)
                                writer.Write(arrayData.ignitionSwapped(i, index))  'save ignition array
                            Next
                        Next
                        For i = 0 To UBound(arrayData.ignition.raw, 1)
                            For index = 0 To UBound(arrayData.ignition.raw, 2)
                                writer.Write(arrayData.ignition.raw(i, index))     'save ignition2 array
                            Next
                        Next
                    Else
                        For i = 0 To UBound(arrayData.ignition.raw, 1)
                            For index = 0 To UBound(arrayData.ignition.raw, 2)
                                writer.Write(arrayData.ignition.raw(i, index))     'save ignition2 array
                            Next
                        Next
                        For i = 0 To UBound(arrayData.ignitionSwapped, 1)
                            For index = 0 To UBound(arrayData.ignitionSwapped, 2)
                                writer.Write(arrayData.ignitionSwapped(i, index))  'save ignition array
                            Next
                        Next
                    End If

                    'write Q = 81 ... end of Version=1
                    tempByte = 81                                      'write end of verstion 1/beginning of version 2  ...write "Q"
                    ' The marker bytes 81 through 88 go between the groups, and the reader checks
                    ' each one to confirm it is still aligned.
                    writer.Write(tempByte)

                    writer.Write(.numberOfTachPulsesType)             'read number of sync pulses
                    writer.Write(.numberOfCylindersType)               'read number of cylinders. 1 - 8
                    writer.Write(.engineType)              'read engine type
                    writer.Write(.ignitionAngleMax)        'save as "low, high" pair ...eg: 900 would be 132, 3
                    writer.Write(.ignitionAngleMin)    'save as "low, high" pair ...eg: 900 would be 132, 3

                    For index = 0 To 7
                        writer.Write(.cylinderTooth(index))      'read cylinder position for each cylinder fired... 0 to 359 in units of crankshaft revolution degrees
                    Next
                    For index = 0 To 7
                        writer.Write(.cylinderOffsetAngle(index)) 'read cylinderOffset... measured in crank angle degrees...degrees ahead of spark that fuel injector for cylinder is fired
                    Next
                    writer.Write(.triggerWheelType)              'read triggerWheelType
                    writer.Write(.triggerSensorType)              'read triggerSensorType
                    writer.Write(.syncPulsesType)          'read "syncPulsesType" .. number of sync pulses per rev. (eg 1 or 2)
                    writer.Write(.syncSensorType)              'read syncSensorType

                    writer.Write(.triggerPolarityType)                'read polarity
                    writer.Write(.triggerPeakType)              'read peakType
                    writer.Write(.syncPolarityType)                  'read polarity
                    writer.Write(.syncPeakType)              'read peakType

                    writer.Write(.syncTooth)                 'read syncTooth. 0=TCC
                    writer.Write(.missingToothSensitivityType)          'read missingToothSensitivityType.
                    writer.Write(.pulse2SyncMinFlag)                 'read pulse2SyncMinFlag.
                    writer.Write(.ignitionType)  'write ignition type
                    writer.Write(.triggerReferenceAngle)

                    writer.Write(.primaryRevLimitRpm)                  '0 to 65535 RPM
                    writer.Write(.primaryRevLimitEnable) '1 bit 0 - 1,   if rpm > primaryRevLimitRpm, then turn off output (ie gnd pic pin  )

                    writer.Write((.primaryRevLimitDeadband))   '4-bits,   0 to 15  ... 0-30 RPM CHANGE in 2 RPM steps (ie deadband of zero would have both LIMIT ON and LIMIT OFF set at 7000 RPM, deadband of 30 (Value=15), would have LIMIT ON at 7015, and LIMIT OFF at 6985 RPM if LIMIT RPM was set to 7000 RPM. 

                    writer.Write(.twoStepRevLimitEnable)  '1-bit, 0 - 1 ... two Step Rev Limiter

                    writer.Write(.twoStepRevLimitArmChannel) '4-bits,   0 to 7 ... channel for arming rev limiter for start

                    writer.Write(.twoStepRevLimitInvertFlag)                 'flag *SHOULD* change the direction of ON....i.e. when flag is set, 2-step is turned on by applying 12v, opposite from when flag is not set.

                    writer.Write(.twoStepRevLimitRpm)                  '0 to 65535 RPM

                    writer.Write(.twoStepRevLimitDeadband)   '4-bits,   0 to 15  ... 0-30 RPM CHANGE in 2 RPM steps (ie deadband of zero would have both LIMIT ON and LIMIT OFF set at 7000 RPM, deadband of 30 (Value=15), would have LIMIT ON at 7015, and LIMIT OFF at 6985 RPM if LIMIT RPM was set to 7000 RPM. 
                    writer.Write(.ignitionEnable)   'on/off

                    writer.Write(.ignitionCompAirEnable)   'on/off
                    writer.Write(.ignitionCompWaterEnable)   'on/off

                    'write R = 82...end of Version=2
                    tempByte = 82                                      'write end of verstion 2/beginning of version 3  ...write "R"
                    writer.Write(tempByte)

                    'these are not used, but the saved values are just for compatibility...
                    writer.Write(.systemTempType)
                    writer.Write(.systemPressureType)
                    writer.Write(.lambdaDisplayType)
                    writer.Write(.lambdaStochRatio)
                    writer.Write(.tpsSensorType)
                    writer.Write(.tpsSensorMaxVolts)
                    writer.Write(.tpsSensorMinVolts)
                    writer.Write(.airTempSensorChannel)
                    writer.Write(.airTempSensorType)
                    writer.Write(.tempSensorResistance(0, 0))
                    writer.Write(.tempSensorResistance(0, 1))
                    writer.Write(.tempSensorResistance(0, 2))
                    writer.Write(.waterTempSensorChannel)
                    writer.Write(.waterTempSensorType)
                    writer.Write(.tempSensorResistance(1, 0))
                    writer.Write(.tempSensorResistance(1, 1))
                    writer.Write(.tempSensorResistance(1, 2))
                    writer.Write(.oilTempSensorChannel)
                    writer.Write(.oilTempSensorType)
                    writer.Write(.tempSensorResistance(2, 0))
                    writer.Write(.tempSensorResistance(2, 1))
                    writer.Write(.tempSensorResistance(2, 2))
                    writer.Write(.oilPressureSensorChannel)
                    writer.Write(.oilPressureSensorType)
                    writer.Write(.fuelPressureSensorChannel)
                    writer.Write(.fuelPressureSensorType)
                    writer.Write(.lambdaEnable)
                    writer.Write(.lambdaSensorType)
                    writer.Write(.lambdaSensorChannel)
                    writer.Write(.lambda1Cal_0V)
                    writer.Write(.lambda1Cal_5V)
                    writer.Write(.mapSensorType)
                    writer.Write(.mapSensorUpperCal)
                    writer.Write(.mapSensorLowerCal)

                    'Version=3 write S = 83
                    tempByte = 83
                    writer.Write(tempByte)

                    writer.Write(.startingIgnitionAngle)             'starting/cranking ignition advance,   32 +/- 999
                    writer.Write(.startingIgnitionRpm)               'upper RPM limit for starting/cranking ignition advance, 0 - 65535
                    writer.Write(.ignitionCompStartingEnable) '0/1   binary on/Off

                    writer.Write(.digitalInputDirection)
                    writer.Write(.digitalOutputType(0))
                    writer.Write(.digitalOutputValues(0))
                    writer.Write(.digitalOutputValues(1))
                    writer.Write(.digitalInputType(0))
                    writer.Write(.digitalInputType(1))
                    writer.Write(.digitalInputFixedAdvance(0))
                    writer.Write(.digitalInputFixedAdvance(1))
                    writer.Write(.fuelPumpPrimeTime)

                    'Version 4 write T = 84
                    tempByte = 84
                    writer.Write(tempByte)

                    'Version 5 - user sensors
                    writer.Write(.user(0).enable) 'enable sensor 'write byte

                    writer.Write(.user(0).type) 'sensor to use for correction. 0=use directly connected map sensor, 1-3, use extra maps 'WRITE BYTE
                    writer.Write(.user(0).channel) 'read byte
                    For index = 0 To UBound(.user(0).typeArray)
                        writer.Write(.user(0).typeArray(index))    'read integer
                        writer.Write(.user(0).channelArray(index)) 'read integer
                    Next

                    '--- user(1)
                    writer.Write(.user(1).enable) 'enable sensor 'write byte
                    writer.Write(.user(1).type) 'sensor to use for correction. 0=use directly connected map sensor, 1-3, use extra maps 'WRITE BYTE
                    writer.Write(.user(1).channel) 'read byte
                    For index = 0 To UBound(.user(1).typeArray)
                        writer.Write(.user(1).typeArray(index))    'read integer
                        writer.Write(.user(1).channelArray(index)) 'read integer
                    Next

                    '--- user(2)
                    writer.Write(.user(2).enable) 'enable sensor 'write byte
                    writer.Write(.user(2).type) 'sensor to use for correction. 0=use directly connected map sensor, 1-3, use extra maps 'WRITE BYTE
                    writer.Write(.user(2).channel) 'read byte
                    For index = 0 To UBound(.user(2).typeArray)
                        writer.Write(.user(2).typeArray(index))    'read integer
                        writer.Write(.user(2).channelArray(index)) 'read integer
                    Next

                    'Version 6
                    tempByte = 85                                      'write end of version 3/beginning of version 4  ...write "U"
                    writer.Write(tempByte)

                    For i = 0 To 1
                        With .comp(i)
                            For j = 0 To UBound(.loadArray)
                                writer.Write(.loadArray(j))
                            Next
                            For j = 0 To UBound(.tempArray)
                                writer.Write(.tempArray(j))
                            Next
                            For j = 0 To UBound(.array, 1)
                                For k = 0 To UBound(.array, 2)
                                    writer.Write(.array(j, k))
                                Next
                            Next
                        End With 'engineData.comp(i)
                    Next

                    'Version 6 finished (actually version 5.3, somethings were missed in react to react..)
                    'version 6 - changed so that data acq charge time was defined for each cycle for all cylider comb
                    tempByte = 86                                      'write end of verstion 5/beginning of version 6  ...write "V"
                    writer.Write(tempByte)

                    writer.Write(.smartCoilEnable)
                    ' These repeat the starting values from the "S" block in reverse order. The
                    ' reader keeps this copy.
                    writer.Write(.ignitionCompStartingEnable)             'starting/cranking ignition advance
                    writer.Write(.startingIgnitionRpm)               'upper RPM limit for starting/cranking ignition advance, 0 - 65535
                    writer.Write(.startingIgnitionAngle)             'starting/cranking ignition advance,   32 +/- 999

                    writer.Write(.cylinderCompIgnitionType)
                    writer.Write(.cylinderCompIgnitionEnable)
                    For i = 0 To 7
                        writer.Write(.cylinderCompIgnitionInputArray(i))
                    Next
                    For i = 0 To 7
                        For j = 0 To 7
                            writer.Write(.cylinderCompIgnitionValueArray(i, j))
                        Next
                    Next
                    writer.Write(.dataAcqStartCondition)
                    writer.Write(.canBusRate)
                    writer.Write(.pulse2syncChannel)
                    writer.Write(.pulse2SyncDelta)
                    writer.Write(.pulse2SyncPercent)
                    writer.Write(.pulse2SyncRpm)
                    writer.Write(.run2SyncEnable)
                    writer.Write(.cylinderOrder(0))
                    writer.Write(.cylinderOrder(1))
                    writer.Write(.cylinderOrder(2))
                    writer.Write(.cylinderOrder(3))
                    writer.Write(.startingIgnitionCycles)
                    writer.Write(.startingIgnitionFireOnToothEdgeFlag)
                    For i = 0 To 4
                        writer.Write(.chargeTimeVoltArray(i))
                        writer.Write(.chargeTimeRpmArray(i))
                        For j = 0 To 4
                            ' Each element is written using its declared type, and the reader
                            ' takes one byte per element.
                            writer.Write(.chargeTimeValueArray(i, j))
                        Next
                    Next
                    writer.Write(.tachDutyFlag)

                    'Version 6.1...finished 1/14/09, added 1/28/09
                    tempByte = 87                                      'write end of version 6/beginning of version 6.1  ...write "W"
                    writer.Write(tempByte)

                    'NOTE///   this string was written to the file on 1/19/2007 as a workaround since it was not saved to the eeprom,
                    '          but to the file it was saved to EEPROM on 01/28/09 ... So maybe we need to include the following check:
                    '          if we are reading from a file, the check to see if data is being overwritten by the EEPROM data...this would effect any
                    '          data written to the file between 1/19/09 and 1/28/09
                    For index = 0 To 127
                        ' These are fixed 128 bytes, matching the reader's loop.
                        writer.Write(arrayData.infoStringArray(index))
                    Next

                    writer.Write(.fastInterruptType)
                    writer.Write(.fastInterruptDelayTimeIndex)
                    writer.Write(.fastInterruptCutTimeIndex)
                    writer.Write(.fastInterruptResetTimeIndex)
                    writer.Write(.relayType)
                    writer.Write(.fanOnTemp)
                    writer.Write(.fanOffTemp)

                    tempByte = 88                                      'write end of version 6.1/beginning of version 6.2  ...write "X"
                    writer.Write(tempByte)

                    writer.Write(.rpmOnValue)
                    writer.Write(.rpmOffValue)

                    'make room for future writes to the file
                    'If additional variables are needed, subtract from this loop
                    tempByte = 0
                    ' There are 252 zero bytes of spare room, which the reader skips by the same
                    ' count before checking the trailer.
                    For index = 0 To 251
                        writer.Write(tempByte)
                    Next

                End With
                ' This is the two-byte trailer the reader checks after skipping the padding.
                ' Nothing after it is read back by ReadData_V_6.
                writer.Write(CType(85, Byte))  '"U" in ascii 'tab or end of current data fields in file...read pads from here on with various numbers, not used by this version of the program
                writer.Write(CType(170, Byte))   'line feed... new line. read pads from here on with various numbers, not used by this version of the program

                tempByte = 32  'set to 32 to write spaces
                ' 0 To 100 writes 101 spaces.
                For index = 0 To 100
                    writer.Write(tempByte)
                Next
                ' The order is LF then CR, and it is repeated.
                writer.Write(CType(10, Byte))   'line feed
                writer.Write(CType(13, Byte))  'carrage return
                writer.Write(CType(10, Byte))
                writer.Write(CType(13, Byte))  'carrage return

                'now write the date last modified and version number used to save file
                'and the last serial number used..if there was one...

                myString = "Contoso Ignition File (V" & CStr(6) & "." & CStr(0) & ") v" & versionString
                ' BinaryWriter.Write(String) writes a length prefix before the characters, so this
                ' text block is not plain text.
                writer.Write((myString))
                writer.Write(CType(10, Byte))   'line feed
                writer.Write(CType(13, Byte))  'carrage return

                writer.Write(("Serial Number: "))
                ' An empty value is saved as "Never Connected", and "--" is saved as "Offline".
                If myMacAddressNoDashes = "" Then
                    writer.Write(pad("Never Connected", 20))
                Else
                    If myMacAddressNoDashes = "--" Then
                        writer.Write(pad("Offline", 20))
                    Else
                        writer.Write(pad(myMacAddressNoDashes, 20))
                    End If
                End If
                writer.Write(CType(10, Byte))   'line feed
                writer.Write(CType(13, Byte))  'carrage return

                ' DateString is the current system date, written with a length prefix like the
                ' strings above.
                writer.Write(("Date: " & DateString))

            End Using
            If noMessageFlag = False Then
                myMsgBox("Data saved to: " & ControlChars.NewLine & Path.GetFileName(FileName), myMsgBoxType.Ok, False)
            End If

        Catch ex As Exception
            ' Errors are always shown here; noMessageFlag suppresses only the success message.
            MsgBox(Err.Description, 0 + 0, msgBoxTitle)
        End Try
    End Sub
    Private Sub openExtra()
        'setup window based on current settings
        frmExtra.SetupWindow()
        frmExtra.Visible = True
        frmExtra.BringToFront()
    End Sub
    Private Sub menuExtra_Click(sender As Object, e As EventArgs) Handles menuExtra.Click
        openExtra()
    End Sub

    Private Sub menuWireDiagram_Click(sender As Object, e As EventArgs) Handles menuWireDiagram.Click
        OpenBrowserWireDiagram()
    End Sub
    Private Sub menuTest_Click(sender As Object, e As EventArgs) Handles menuTest.Click
        frmPassword2.ShowDialog(Me)
    End Sub


    Private Sub ResetEepromMenu_Click(sender As Object, e As EventArgs) Handles ResetEepromMenu.Click
        frmReset.ShowDialog(Me)


        ' A form shown with ShowDialog is hidden, not disposed, when closed, so it is disposed
        ' here.
        frmReset.Dispose()

    End Sub

    Private Sub menuSecondaryTables_Click(sender As Object, e As EventArgs) Handles menuSecondaryTables.Click
        OpenSecondaryTables()
    End Sub

    ''' <summary>
    ''' topicIdString is passed as a TopicId to myHelp.HelpNamespace. If the help file is missing, a
    ''' message naming that path is shown instead.
    ''' </summary>
    Public Sub displayHelp(ByVal topicIdString As String)
        If helpFileExists Then
            Help.ShowHelp(Me, myHelp.HelpNamespace, HelpNavigator.TopicId, topicIdString)
        Else
            Dim message As String
            message = "Help File Not Found!" & ControlChars.NewLine & myHelp.HelpNamespace
            myMsgBox(message, myMsgBoxType.Critical, False)
        End If

        ' For a super user the window title is replaced by the topic id.
        If superUserFlag Then 'set in enter-password form... display the current helpID in the title
            Me.Text = "HelpID = " & topicIdString
        End If

    End Sub
End Class
