' Holds the sensor-calibration and setup helpers that read and write the shared engineData,
' realTimeData and temperatureArray state and several module-level directory fields. Preset
' pickers copy fixed calibration points into engineData. ComputeTemperatureArray expects the three
' thermistor points written by pickThermistorResistance. It fits the Steinhart–Hart coefficients
' with computeDeterminate and computeInverse, then fills a 256-entry ADC-to-temperature table.
' computeNumberOfCoilsAndInjectors derives the output count from the engine settings and pushes
' the setup to the ECU when it has to clear tooth assignments. The remaining helpers set up
' directories, check files, sanitize text and build an ignition status message.
Imports System.IO
Partial Module frmGlobal
#Region "Declarations"

#Region "directories and file names etc"
#End Region

#Region "State"

#End Region

#Region "real time data and engine data"
#End Region
#End Region

#Region "code"


    ''' <summary>
    ''' Picks the lower/upper MAP calibration pair for a sensor type, passes both through kpa2psi,
    ''' and stores the results in engineData. Both parameters are untyped, so the comparisons below
    ''' are late-bound.
    ''' </summary>
    Public Sub pickMapCalValues(ByVal sensorType, ByVal channelIndex)

        Dim lowerKpa As Short
        Dim upperKpa As Short

        ' Both locals start at 0, so the NONE and USER_DEFINED branches leave them at 0.
        Select Case sensorType
            Case MAP_SENSOR_TYPE_NONE
                upperKpa = 0
                lowerKpa = 0
            Case MAP_SENSOR_TYPE_USER_DEFINED
                'nothing to do
            Case MAP_SENSOR_TYPE_1_ATM
                lowerKpa = 1977
                upperKpa = 9531
            Case MAP_SENSOR_TYPE_2_ATM
                lowerKpa = 2800
                upperKpa = 18800
            Case MAP_SENSOR_TYPE_3_ATM
                lowerKpa = 3255
                upperKpa = 28412
            Case MAP_SENSOR_TYPE_KAWASAKI_1
                lowerKpa = 1189
                upperKpa = 11409
            Case MAP_SENSOR_TYPE_YAMAHA_1
                lowerKpa = -98
                upperKpa = 12937
            Case MAP_SENSOR_TYPE_YAHAHA_2
                lowerKpa = 1247
                upperKpa = 11129
            Case Else
                ' After the message, execution continues with both values still 0, and those zeros
                ' go on to be converted and stored.
                MsgBox("unknown Map Type")
        End Select
        ' The results of kpa2psi are stored back into the Short locals, so they are converted to
        ' Short on assignment.
        lowerKpa = kpa2psi(lowerKpa)
        upperKpa = kpa2psi(upperKpa)
        ' USER_DEFINED keeps whatever calibration the user already entered. Only channel 0 is
        ' written; any other channelIndex changes nothing.
        If sensorType <> MAP_SENSOR_TYPE_USER_DEFINED Then
            With engineData
                If channelIndex = 0 Then
                    .mapSensorLowerCal = lowerKpa
                    .mapSensorUpperCal = upperKpa
                Else
                End If
            End With
        End If

    End Sub
    ''' <summary>
    ''' Writes a preset three-point resistance set for one temperature channel into
    ''' engineData.tempSensorResistance. The points are stored in descending order, and
    ''' ComputeTemperatureArray pairs them with 0, 20 and 80 °C.
    ''' </summary>
    Public Sub pickThermistorResistance(ByVal sensorType As Byte, channelIndex As Byte)
        With engineData
            Select Case sensorType
                ' Type 0 leaves the channel's existing, possibly user-entered, points untouched.
                Case 0
                    'nonthing to do
                Case 1
                    .tempSensorResistance(channelIndex, 0) = 9256
                    .tempSensorResistance(channelIndex, 1) = 3457
                    .tempSensorResistance(channelIndex, 2) = 329
                Case 2
                    .tempSensorResistance(channelIndex, 0) = 9516
                    .tempSensorResistance(channelIndex, 1) = 3555
                    .tempSensorResistance(channelIndex, 2) = 338
                Case 3
                    .tempSensorResistance(channelIndex, 0) = 9750
                    .tempSensorResistance(channelIndex, 1) = 3747
                    .tempSensorResistance(channelIndex, 2) = 377
                Case 4
                    .tempSensorResistance(channelIndex, 0) = 6310
                    .tempSensorResistance(channelIndex, 1) = 2469
                    .tempSensorResistance(channelIndex, 2) = 254
                Case 5
                    .tempSensorResistance(channelIndex, 0) = 6200
                    .tempSensorResistance(channelIndex, 1) = 2500
                    .tempSensorResistance(channelIndex, 2) = 270
                ' Types 6, 7 and 8 store identical points.
                Case 6
                    .tempSensorResistance(channelIndex, 0) = 5896
                    .tempSensorResistance(channelIndex, 1) = 2500
                    .tempSensorResistance(channelIndex, 2) = 323
                Case 7
                    .tempSensorResistance(channelIndex, 0) = 5896
                    .tempSensorResistance(channelIndex, 1) = 2500
                    .tempSensorResistance(channelIndex, 2) = 323
                Case 8
                    .tempSensorResistance(channelIndex, 0) = 5896
                    .tempSensorResistance(channelIndex, 1) = 2500
                    .tempSensorResistance(channelIndex, 2) = 323
                Case 9
                    .tempSensorResistance(channelIndex, 0) = 6552
                    .tempSensorResistance(channelIndex, 1) = 2587
                    .tempSensorResistance(channelIndex, 2) = 281
                ' An unknown type only shows a message; the channel keeps its previous points, and
                ' the debug print below still runs.
                Case Else
                    MsgBox("error: pickThermistorArray")
            End Select
            Debug.Print("pickThermistor " & .tempSensorResistance(channelIndex, 0))
        End With
    End Sub
    ''' <summary>
    ''' Decodes a stored resistance. Up to 15000 the value is used as is; above that each unit
    ''' counts as 2. For example, 16000 decodes as 15000 + 1000 * 2 = 17000. The largest UShort,
    ''' 65535, decodes to 116070.
    ''' </summary>
    Public Function EcuUnitsToTempResistance(data As UShort) As Single
        If data <= 15000 Then EcuUnitsToTempResistance = data Else EcuUnitsToTempResistance = CSng(15000 + (data - 15000) * 2)
    End Function
    ''' <summary>
    ''' Inverse of EcuUnitsToTempResistance. For example, 17000 encodes as 15000 + 2000 / 2 = 16000.
    ''' CUShort rounds and throws OverflowException for results outside 0 to 65535, so resistances
    ''' above about 116070 cannot be encoded.
    ''' </summary>
    Public Function TempResistanceToEcuUnits(value As Single) As UShort
        If value <= 15000 Then TempResistanceToEcuUnits = CUShort(value) Else TempResistanceToEcuUnits = CUShort(15000 + (value - 15000) / 2)
    End Function
    ''' <summary>
    ''' Fits 1/T = a + b*ln(R) + c*ln(R)^3 (Steinhart–Hart) through the channel's three calibration
    ''' points. It then rebuilds the shared temperatureArray, which is indexed by 8-bit ADC reading
    ''' and holds tenths of a degree. It returns False and shows a critical message if any step
    ''' throws.
    ''' </summary>
    Public Function ComputeTemperatureArray(ByVal sensorType As Byte, channelIndex As Byte) As Boolean

        Dim F(&HFF) As Single 'ADC value
        Dim T(2) As Single 'Tempurature
        Dim Rt(2) As Single
        Dim S As Single
        Dim A(2, 2) As Single 'matrix of temp resistances (measured)
        Dim X(2, 2) As Single
        Dim Rx(2) As Single

        Dim ExcV As Single
        Dim R1 As Single
        Dim vdf As Single

        'convert celcius to kelvin
        S = 273.15!

        ComputeTemperatureArray = True
        Try
            'ENTER MEASURED TEMP RVALUE INTHE ORDER COLD < ROOM TEMP < HOT
            Rt(0) = EcuUnitsToTempResistance(engineData.tempSensorResistance(channelIndex, 0))
            Rt(1) = EcuUnitsToTempResistance(engineData.tempSensorResistance(channelIndex, 1))
            Rt(2) = EcuUnitsToTempResistance(engineData.tempSensorResistance(channelIndex, 2))

            'following rule can be use to transform temo to kelvin, t_k = t_c + S
            'set up temp matrix points
            T(0) = 1! / (0! + S)
            ' Each T entry is 1/Kelvin, the left-hand side of the fitted equation.
            T(1) = 1! / (20! + S)
            T(2) = 1! / (80! + S)
            'set up 3x3 matrix
            'first column is all 1.0
            A(0, 0) = 1!
            A(1, 0) = 1!
            A(2, 0) = 1!
            'second column is resistances LOG function
            A(0, 1) = CSng(Math.Log(Rt(0)))
            A(1, 1) = CSng(Math.Log(Rt(1)))
            A(2, 1) = CSng(Math.Log(Rt(2)))
            'third column is LOG of resistance raised to power 3
            A(0, 2) = CSng(Math.Log(Rt(0)) ^ 3)
            A(1, 2) = CSng(Math.Log(Rt(1)) ^ 3)
            A(2, 2) = CSng(Math.Log(Rt(2)) ^ 3)

            '     x= inv(a)
            computeInverse(A, X)

            'calculate constants from temp equation: for 3 Temps
            ' T = 1/(a+b*log(R)+c*(log(R)^3))
            Rx(0) = T(0) * X(0, 0) + T(1) * X(0, 1) + T(2) * X(0, 2)
            Rx(1) = T(0) * X(1, 0) + T(1) * X(1, 1) + T(2) * X(1, 2)
            Rx(2) = T(0) * X(2, 0) + T(1) * X(2, 1) + T(2) * X(2, 2)

            ExcV = 5.0
            ' The pull-up resistor value is chosen from the room-temperature point: 20000 when
            ' Rt(1) is at least 15000, otherwise 2100.
            If Rt(1) >= 15000 Then R1 = 20000 Else R1 = 2100
            ' Only ADC codes 1 to 254 are computed. Code 0 gives 0 V, which makes ln(0) undefined,
            ' and code 255 makes the divider denominator zero. Both ends are filled from their
            ' neighbours afterwards.
            For i = 1 To 254
                F(i) = i * ExcV / 255

                ' this is v in terms of r
                '      V =  R2/R1+R2 * Vcc
                If ExcV - F(i) Then vdf = F(i) * R1 / (ExcV - F(i)) Else vdf = 0

                ' this statement calculates the temperature with respect to V
                temperatureArray(i) = 1 / (Rx(0) + Rx(1) * Math.Log(vdf) + Rx(2) * Math.Log(vdf) ^ 3) - S
                'temperature in tenths of deg F
                Dim tempF As Single = CSng(((temperatureArray(i) * 9) / 5 + 32.2) * 10)

                ' The line above converts the fitted Celsius value to (C * 9 / 5 + 32.2) * 10, so
                ' 20 °C becomes 682. The clamp keeps the value inside the Short range before
                ' CShort.
                If tempF > 32760 Then tempF = 32760
                If tempF < -32760 Then tempF = -32760
                temperatureArray(i) = CShort(tempF)
            Next i
            ' The end entries copy their neighbours, so the table stays defined across all 256 ADC
            ' codes.
            temperatureArray(0) = temperatureArray(1)
            temperatureArray(255) = temperatureArray(254)
        Catch
            ' Any exception from the fit or the table loop lands here. temperatureArray may
            ' already be partly rewritten at that point.
            ComputeTemperatureArray = False
            frmMain.myMsgBox("An error occured while calibrating your temperature sensor (thermistor). Please check you values and try again!", myMsgBoxType.Critical, False)
        End Try

    End Function


    ''' <summary>
    ''' Cofactor expansion of a 3x3 determinant along the first column. Arrays that are not 0..2 by
    ''' 0..2 skip the assignment, so the function returns 0.
    ''' </summary>
    Public Function computeDeterminate(x(,) As Single) As Single
        If UBound(x, 1) = 2 And UBound(x, 2) = 2 Then
            computeDeterminate = x(0, 0) * (x(2, 2) * x(1, 1) - x(2, 1) * x(1, 2)) - x(1, 0) * (x(2, 2) * x(0, 1) - x(2, 1) * x(0, 2)) + x(2, 0) * (x(1, 2) * x(0, 1) - x(1, 1) * x(0, 2))
        End If
    End Function
    ''' <summary>
    ''' Writes inverse(x) into y as the adjugate divided by the determinant, using the same
    ''' cofactors as computeDeterminate. y must already be sized 0..2 by 0..2 by the caller.
    ''' </summary>
    Public Sub computeInverse(x(,) As Single, ByRef y(,) As Single)
        Dim det As Single
        det = computeDeterminate(x)
        ' A zero determinant, including the 0 returned for a wrongly sized array, leaves y
        ' unchanged.
        If det Then
            y(0, 0) = (x(2, 2) * x(1, 1) - x(2, 1) * x(1, 2)) / det
            y(0, 1) = -(x(2, 2) * x(0, 1) - x(2, 1) * x(0, 2)) / det
            y(0, 2) = (x(1, 2) * x(0, 1) - x(1, 1) * x(0, 2)) / det

            y(1, 0) = -(x(2, 2) * x(1, 0) - x(2, 0) * x(1, 2)) / det
            y(1, 1) = (x(2, 2) * x(0, 0) - x(2, 0) * x(0, 2)) / det
            y(1, 2) = -(x(1, 2) * x(0, 0) - x(1, 0) * x(0, 2)) / det

            y(2, 0) = (x(2, 1) * x(1, 0) - x(2, 0) * x(1, 1)) / det
            y(2, 1) = -(x(2, 1) * x(0, 0) - x(2, 0) * x(0, 1)) / det
            y(2, 2) = (x(1, 1) * x(0, 0) - x(1, 0) * x(0, 1)) / det
        End If
    End Sub
    ''' <summary>
    ''' FileInfo.Exists is False for a directory or a missing path. The FileInfo constructor throws
    ''' on an empty or malformed path rather than returning False.
    ''' </summary>
    Public Function FileExists(FileFullPath As String) As Boolean
        ' Create an instance of FileInfo class
        Dim fInfo As New IO.FileInfo(FileFullPath)

        ' Call the Exists variable to check for the file
        FileExists = fInfo.Exists

    End Function

    ''' <summary>
    ''' Copies the string one character at a time, using 1-based Mid. Letters, digits, punctuation,
    ''' symbols and whitespace are kept; any other character, such as a control code, becomes a
    ''' space.
    ''' </summary>
    Public Function ConvertToDisplayableString(inStr As String) As String
        ConvertToDisplayableString = ""
        Dim ch As Char = ""
        For i As Integer = 0 To Len(inStr) - 1
            ch = CChar(Mid(inStr, i + 1, 1))
            If Char.IsLetterOrDigit(ch) Or
                Char.IsPunctuation(ch) Or
                Char.IsSymbol(ch) Or
                Char.IsWhiteSpace(ch) _
                Then
                ConvertToDisplayableString &= ch
            Else
                ConvertToDisplayableString &= " "
            End If
        Next
        ' Pads short results with spaces to exactly 64 characters. Longer input is not truncated.
        ' For example, "AB" followed by Chr(1) becomes "AB " plus 61 spaces.
        If Len(ConvertToDisplayableString) < 64 Then ConvertToDisplayableString &= Space(64 - Len(ConvertToDisplayableString))
    End Function
    ''' <summary>
    ''' Derives the reference frame and the number of coils or injectors from the sync sensor,
    ''' ignition type, engine type and cylinder count. It then zeroes any cylinderTooth entries
    ''' beyond that count and, if it zeroed any, resends the setup.
    ''' </summary>
    Public Sub computeNumberOfCoilsAndInjectors()
        Dim numberOfCoilsOrInjectors As Byte
        Dim frame As Byte = 0
        Dim errorFlag As Boolean
        Dim i As Integer

        ' Frame 1 sets the revolution reference and frame 2 the cycle reference. A distributor
        ' forces the cycle frame whatever the sync sensor is.
        If engineData.syncSensorType = 0 Then frame = 1 Else frame = 2

        If engineData.ignitionType = IGNITION_SYSTEM_TYPE_DISTRIBUTOR Then frame = 2

        Select Case frame
            Case 0
                engineData.referenceFrame = REFERENCE_FRAME_ERROR
            Case 1
                engineData.referenceFrame = REFERENCE_FRAME_REVOLUTION
            Case 2
                engineData.referenceFrame = REFERENCE_FRAME_CYCLE
            Case Else
                engineData.referenceFrame = REFERENCE_FRAME_ERROR
        End Select
        numberOfCoilsOrInjectors = 0
        ' For engineType 0 on the revolution frame, even cylinder counts get half as many outputs
        ' and 3 or 5 cylinders get 0. Any cylinder type not listed below leaves the count at 0.
        If engineData.engineType = 0 Then
            If frame = 1 Then
                If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Then numberOfCoilsOrInjectors = 1
                If engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then numberOfCoilsOrInjectors = 1
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Then numberOfCoilsOrInjectors = 0
                If engineData.numberOfCylindersType = CYLINDER_TYPE_4 Then numberOfCoilsOrInjectors = 2
                If engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then numberOfCoilsOrInjectors = 0
                If engineData.numberOfCylindersType = CYLINDER_TYPE_6 Then numberOfCoilsOrInjectors = 3
                If engineData.numberOfCylindersType = CYLINDER_TYPE_8 Then numberOfCoilsOrInjectors = 4
            End If
            If frame = 2 Then
                If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Then
                    numberOfCoilsOrInjectors = 1
                    ' A single cylinder with wasted spark on the cycle frame uses 2 outputs.
                    If engineData.ignitionType = IGNITION_SYSTEM_TYPE_WASTED_SPARK Then numberOfCoilsOrInjectors = 2
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then numberOfCoilsOrInjectors = 2
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Then numberOfCoilsOrInjectors = 3
                If engineData.numberOfCylindersType = CYLINDER_TYPE_4 Then numberOfCoilsOrInjectors = 4
                If engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then numberOfCoilsOrInjectors = 5
                If engineData.numberOfCylindersType = CYLINDER_TYPE_6 Then numberOfCoilsOrInjectors = 6
                If engineData.numberOfCylindersType = CYLINDER_TYPE_8 Then numberOfCoilsOrInjectors = 8
            End If
        Else
            ' For other engine types the count equals the cylinder count in either frame.
            If frame = 1 Then
                If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Then numberOfCoilsOrInjectors = 1
                If engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then numberOfCoilsOrInjectors = 2
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Then numberOfCoilsOrInjectors = 3
                If engineData.numberOfCylindersType = CYLINDER_TYPE_4 Then numberOfCoilsOrInjectors = 4
                If engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then numberOfCoilsOrInjectors = 5
                If engineData.numberOfCylindersType = CYLINDER_TYPE_6 Then numberOfCoilsOrInjectors = 6
                If engineData.numberOfCylindersType = CYLINDER_TYPE_8 Then numberOfCoilsOrInjectors = 8
            End If
            If frame = 2 Then
                If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Then numberOfCoilsOrInjectors = 1
                If engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then numberOfCoilsOrInjectors = 2
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Then numberOfCoilsOrInjectors = 3
                If engineData.numberOfCylindersType = CYLINDER_TYPE_4 Then numberOfCoilsOrInjectors = 4
                If engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then numberOfCoilsOrInjectors = 5
                If engineData.numberOfCylindersType = CYLINDER_TYPE_6 Then numberOfCoilsOrInjectors = 6
                If engineData.numberOfCylindersType = CYLINDER_TYPE_8 Then numberOfCoilsOrInjectors = 8
            End If
        End If
        With engineData
            ' Only logs an unexpected frame; no state is changed here.
            Select Case .referenceFrame
                Case REFERENCE_FRAME_CYCLE
                Case REFERENCE_FRAME_REVOLUTION
                Case Else
                    Debug.Print("Error Frame")
            End Select
        End With
        ' Publishes the count in the module-level numberOfCoilsAndInjectors, which the loop below
        ' also reads as its start index.
        numberOfCoilsAndInjectors = numberOfCoilsOrInjectors
        errorFlag = False
        ' Clears every tooth entry at or above the count, up to index 7. A count of 4 clears
        ' indices 4 to 7, and a count of 0 clears all eight.
        For i = numberOfCoilsAndInjectors To 7
            If engineData.cylinderTooth(i) Then
                engineData.cylinderTooth(i) = 0
                errorFlag = True
            End If
        Next i
        ' The setup block is written and a visible setup form is reloaded only when a tooth entry
        ' was actually cleared.
        If errorFlag Then
            frmEthernet.WriteSetupBlock()
            If frmSetup.Visible Then
                frmSetup.loadData()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Resets every file directory to the executable's folder. It then places the ini, tune and
    ''' data-log folders under fixed subfolders of AppData and Documents, creating them if they are
    ''' missing, and resets the data-acquisition file naming defaults.
    ''' </summary>
    Public Sub resetDirectories()

        ' startUpDirectory is set first because every fallback below reuses it.
        startUpDirectory = My.Application.Info.DirectoryPath
        directoryForCsv = startUpDirectory
        directoryForPeb = startUpDirectory
        directoryForPed = startUpDirectory
        directoryForPeDiag = startUpDirectory
        directoryForPeDisp = startUpDirectory
        ' An empty AppData path falls back to the startup folder. Directory.CreateDirectory is not
        ' guarded here, so a failure to create the folder propagates to the caller.
        iniDirectory = (Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData))
        If iniDirectory <> "" Then
            iniDirectory &= "\" & "Northwind Engine Tools" & "\"
            If My.Computer.FileSystem.DirectoryExists(iniDirectory) = True Then
            Else
                Directory.CreateDirectory(iniDirectory)
            End If
        Else
            iniDirectory = startUpDirectory
        End If

        tuneDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

        If tuneDirectory <> "" Then
            ' tmpstr keeps the Documents path, because tuneDirectory is overwritten before
            ' dataDirectory is built from the same base.
            Dim tmpstr As String = tuneDirectory
            tuneDirectory = tmpstr & "\" & "Northwind Engine Tools" & "\" & "Tune Files" & "\"
            dataDirectory = tmpstr & "\" & "Northwind Engine Tools" & "\" & "Data Logs" & "\"
            If My.Computer.FileSystem.DirectoryExists(tuneDirectory) = True Then
            Else
                Directory.CreateDirectory(tuneDirectory)
            End If
            If My.Computer.FileSystem.DirectoryExists(dataDirectory) = True Then
            Else
                Directory.CreateDirectory(dataDirectory)
            End If
        Else
            tuneDirectory = startUpDirectory
            dataDirectory = startUpDirectory
        End If
        ' Data-acquisition file names go back to the "file" base with all four name-part flags
        ' turned on.
        dataAcqfileBase = "file"
        dataAcqFileRunNumFlag = True
        dataAcqFileDateFlag = True
        dataAcqFileTimeFlag = True
        dataAcqFileSizeFlag = True

    End Sub

    ''' <summary>
    ''' Builds a multi-line ignition status message from realTimeData. Coil over-current wins
    ''' outright. With no ignition cut, soft rev limits are listed, or else a single clip or OK
    ''' message is shown. Otherwise each set ignitionDisable bit adds its own line.
    ''' </summary>
    Public Function computeIgnitionStatusString() As String

        computeIgnitionStatusString = ""

        If realTimeData.p2CoilStatus > 0 Then
            computeIgnitionStatusString = "Coil OverCurrent"
        Else
            If realTimeData.ignitionDisable = 0 And realTimeData.p2CoilStatus = 0 Then
                If (realTimeData.primarySoftRevLimitFlag > 0) Or (realTimeData.secondarySoftRevLimitFlag > 0) Then
                    computeIgnitionStatusString = "Ignition Advance 0 because:"
                    If realTimeData.primarySoftRevLimitFlag > 0 Then computeIgnitionStatusString = computeIgnitionStatusString & vbCrLf & "Primary Soft Rev Limit"
                    If realTimeData.secondarySoftRevLimitFlag > 0 Then computeIgnitionStatusString = computeIgnitionStatusString & vbCrLf & "Secondary Soft Rev Limit"
                Else
                    computeIgnitionStatusString = "Ignition Status: OK"
                    ' Later checks overwrite earlier ones, so "Less Than Min" (&H80) wins over
                    ' "Greater Than Max" (&H40), which wins over the charge-time clip.
                    If (realTimeData.p2SystemStatus And &H20) = &H20 Then computeIgnitionStatusString = "Ignition Charge Time: Clipped"
                    If (realTimeData.systemStatus1 And &H40) Then computeIgnitionStatusString = "Ignition Angle Clipped: Greater Than Max"
                    If (realTimeData.systemStatus1 And &H80) Then computeIgnitionStatusString = "Ignition Angle Clipped: Less Than Min"
                End If
            Else
                ' Each set bit adds a line in the order below. For example, ignitionDisable = &H3
                ' gives the header followed by "Primary Rev Limit" and "Secondary Rev Limit".
                computeIgnitionStatusString = "Ignition Cut because:"
                If realTimeData.p2CoilStatus > 0 Then computeIgnitionStatusString = computeIgnitionStatusString & vbCrLf & "OverCurrent"
                If (realTimeData.ignitionDisable And &H1) Then computeIgnitionStatusString = computeIgnitionStatusString & vbCrLf & "Primary Rev Limit"
                If (realTimeData.ignitionDisable And &H2) Then computeIgnitionStatusString = computeIgnitionStatusString & vbCrLf & "Secondary Rev Limit"
                If (realTimeData.ignitionDisable And &H4) Then computeIgnitionStatusString = computeIgnitionStatusString & vbCrLf & "Switch"
                If (realTimeData.ignitionDisable And &H20) Then computeIgnitionStatusString = computeIgnitionStatusString & vbCrLf & "Launch Control"
                If (realTimeData.ignitionDisable And &H10) Then computeIgnitionStatusString = computeIgnitionStatusString & vbCrLf & "Ignition Disabled"
                If (realTimeData.ignitionDisable And &H40) Then computeIgnitionStatusString = computeIgnitionStatusString & vbCrLf & "Stop Engine"
                If (realTimeData.ignitionDisable And REV_LIMIT_BOOST_BIT) Then computeIgnitionStatusString = computeIgnitionStatusString & vbCrLf & "Boost Rev Limit"
                If (realTimeData.ignitionDisable And ANALOG_CUT_1_BIT) Then computeIgnitionStatusString = computeIgnitionStatusString & vbCrLf & "Cut #1"
                If (realTimeData.ignitionDisable And ANALOG_CUT_2_BIT) Then computeIgnitionStatusString = computeIgnitionStatusString & vbCrLf & "Cut #2"
                If (realTimeData.ignitionDisable And ANALOG_CUT_3_BIT) Then computeIgnitionStatusString = computeIgnitionStatusString & vbCrLf & "Cut #3"
                If (realTimeData.ignitionDisable And ANALOG_CUT_4_BIT) Then computeIgnitionStatusString = computeIgnitionStatusString & vbCrLf & "Cut #4"
                If (realTimeData.ignitionDisable And MODEL_CUT_BIT) Then computeIgnitionStatusString = computeIgnitionStatusString & vbCrLf & "Model Specific Cut"
                If (realTimeData.ignitionDisable And SPEED_LIMIT_BIT) Then computeIgnitionStatusString = computeIgnitionStatusString & vbCrLf & "Speed Limit"
                If (realTimeData.ignitionDisable And TPS_CAL_BIT) Then computeIgnitionStatusString = computeIgnitionStatusString & vbCrLf & "Waiting in TPS Auto Cal"
            End If
        End If
    End Function
#End Region

End Module
