' Persists the main form's user settings to a fixed-layout binary config file and restores them.
' It also reopens the windows that were open when the program last closed, and routes menu clicks
' and ECU searches to the matching forms. ReadConfigFile fills shared globals such as saveWindow,
' colors, directories and plot settings, which SetupAllWindows then uses to pick the forms to open
' through the Open helpers. On close, FormClosing asks whether to save changed ECU data and may
' cancel; once the form is disposed, the main window's bounds are stored and WriteConfigFile saves
' every setting. Reader and writer must handle the same fields in the same order, because the file
' holds only a version header and a trailing marker byte, with no field names.
Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports System.Media


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each menu handler forwards to the same Open routine that SetupAllWindows calls when
    ''' restoring windows, so a form opens the same way from the menu as at startup.
    ''' </summary>
    Private Sub MenuTriggerDiagnostics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTriggerDiagnostics.Click
        OpenTriggerDiagnostics()
    End Sub
    Private Sub MenuCylinderComp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCylinderComp.Click
        OpenCylinder()
    End Sub

    Private Sub MenuDigitalInputs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDigitalInputs.Click
        OpenDigitalInput()
    End Sub

    Private Sub menuOnOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuOnOff.Click
        openDigitalOutput()
    End Sub

    Private Sub MenuIgnitionFactor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuIgnitionFactor.Click
        OpenIgnitionFactors()
    End Sub

    Private Sub MenuSystemColors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSystemColors.Click
        OpenSystemColors()
    End Sub

    Private Sub MenuStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuStatus.Click
        OpenStatus()
    End Sub
    ''' <summary>
    ''' Slot 0 of saveWindow is the main form; it is marked open and its state is stored before
    ''' WriteConfigFile runs, so the saved file holds the final state.
    ''' </summary>
    Private Sub frmMain_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        saveWindow(0).open = True
        saveWindow(0).windowState = CByte(Me.WindowState)
        ' Bounds are copied only in the Normal state, so a maximized or minimized main form keeps
        ' the last normal size and position in slot 0.
        If Me.WindowState = FormWindowState.Normal Then 'normal window position
            saveWindow(0).width = Width
            saveWindow(0).height = Height
            saveWindow(0).top = Top
            saveWindow(0).left = Left
        End If
        ' Settings are written before the data acquisition call below, so they are already on disk
        ' whatever that call does.
        WriteConfigFile()
        ' When acquisition was started manually, DataAcqStartStop is called once more on the way
        ' out.
        If manualStartFlag = True Then
            frmEthernet.DataAcqStartStop()
        End If
    End Sub
    ''' <summary>
    ''' Prompts only when ECU data has changed and the password was accepted; there is no Cancel
    ''' choice, so the caller always carries on.
    ''' </summary>
    Public Sub CheckDataChanged()
        Dim answer As myMsgBoxAnswer
        If dataChangedFlag And passwordValidFlag Then
            answer = myMsgBox("ECU Data has Changed! Save it?", myMsgBoxType.YesNo, False)
            If answer = myMsgBoxAnswer.Yes Then
                frmEthernet.SaveEcuData()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same prompt with a Cancel choice: returns False only when Cancel is picked, while Yes (after
    ''' saving), No, or no pending change all return True.
    ''' </summary>
    Public Function CheckDataChangedNew() As Boolean
        Dim answer As myMsgBoxAnswer
        Dim retValue As Boolean
        retValue = True
        If dataChangedFlag And passwordValidFlag Then
            answer = myMsgBox("ECU Data has Changed! Save it?", myMsgBoxType.YesNoCancel, False)
            If answer = myMsgBoxAnswer.Yes Then
                frmEthernet.SaveEcuData()
            End If
            If answer = myMsgBoxAnswer.Cancel Then
                retValue = False
            End If
        End If
        Return retValue
    End Function
    ''' <summary>
    ''' A False from CheckDataChangedNew keeps the program running; otherwise the dependent forms
    ''' are torn down before CloseAllWindows.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If CheckDataChangedNew() Then
            ' overrideDisposeFlag is cleared before any form below is disposed or closed.
            overrideDisposeFlag = False
            If frmOutputDiagnostics.Visible = True Then
                frmOutputDiagnostics.ResetDisables()
            End If
            ' The two ignition forms are disposed outright rather than closed.
            frmIgnitionGrid.Dispose()
            frmIgnitionFactors.Dispose()
            If frmRealTimePlot.Visible Then
                ' Real-time plot data is saved only while that form is visible.
                frmRealTimePlot.saveData()
            End If
            If frmPlot.Visible Then
                frmPlot.Close()
            End If
            CloseAllWindows()
            e.Cancel = False
        Else
            ' On cancel, SetupAllWindows runs again, reopening every window whose saved open flag
            ' is set, and e.Cancel keeps the form alive.
            SetupAllWindows()
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Both ECU search menu items are disabled when Ethernet cannot be used.
    ''' </summary>
    Private Sub setupNoEthernet()
        MenuFindEcu.Enabled = False
        menuFindEcuQuick.Enabled = False
    End Sub
    ''' <summary>
    ''' When ethernetOkFlag is False the result is never assigned, so the function returns False and
    ''' ecuOnline is cleared.
    ''' </summary>
    Public Function FindEcu(Optional ByVal displayFoundFlag As Boolean = True) As Boolean
        Dim answer As myMsgBoxAnswer
        Dim retValue As Boolean
        If ethernetOkFlag = True Then
            ' The user picks the link type whenever no port is stored (0) or the ECU is offline:
            ' Direct sets port 2, Networked sets port 1, and any other answer resets the port to 0
            ' and returns False. A search started from the prompt always displays its result,
            ' ignoring displayFoundFlag.
            If myIpPort = 0 Or ecuOnline = False Then
                answer = myMsgBox("Search for ECU?", myMsgBoxType.FindEcu, False)
                If answer = myMsgBoxAnswer.Direct Then
                    myIpPort = 2
                    retValue = frmEthernet.FindTheEcu(True)
                ElseIf answer = myMsgBoxAnswer.Networked Then
                    myIpPort = 1
                    retValue = frmEthernet.FindTheEcu(True)
                Else
                    myIpPort = 0
                    retValue = False
                End If
            Else
                ' With a port stored and the ECU online, the search reruns on that port and honors
                ' displayFoundFlag.
                retValue = frmEthernet.FindTheEcu(displayFoundFlag)
            End If
            FindEcu = retValue
            ' Runs after each search attempt on the Ethernet path, including a declined prompt.
            ConfigMonitorBasedOnHardware()
        Else
            ecuOnline = False
        End If
        ' The current save file name is cleared on every call, including the path where Ethernet
        ' is unavailable.
        currentSaveFilename = ""
        ' verifyIpConnection runs only if ecuOnline is set once the search has finished.
        If ecuOnline Then
            frmEthernet.verifyIpConnection()
        End If
    End Function
    ''' <summary>
    ''' Unlike FindEcu, this prompts only when no port is stored (0), not when the ECU is offline,
    ''' and it neither clears currentSaveFilename nor calls verifyIpConnection.
    ''' </summary>
    Public Function FindEcuQuick(Optional ByVal displayFoundFlag As Boolean = True) As Boolean
        Dim answer As myMsgBoxAnswer
        If ethernetOkFlag = True Then
            If myIpPort = 0 Then
                answer = myMsgBox("Search for ECU?", myMsgBoxType.FindEcu, False)
                If answer = myMsgBoxAnswer.Direct Then
                    myIpPort = 2
                    FindEcuQuick = frmEthernet.FindTheEcu(True)
                ElseIf answer = myMsgBoxAnswer.Networked Then
                    myIpPort = 1
                    FindEcuQuick = frmEthernet.FindTheEcu(True)
                Else
                    myIpPort = 0
                    FindEcuQuick = False
                End If
            Else
                FindEcuQuick = frmEthernet.FindTheEcu(displayFoundFlag)
            End If
            ConfigMonitorBasedOnHardware()
        Else
            ecuOnline = False
            FindEcuQuick = False
        End If
    End Function
    ''' <summary>
    ''' An interval of 100 ms makes Timer1 tick ten times a second.
    ''' </summary>
    Private Sub SetupTimer()
        Timer1.Interval = 100
        Timer1.Enabled = True
        If Not Timer1.Enabled Then
            Debug.Print("----- No Realtime Data -----")
        End If
    End Sub
    ''' <summary>
    ''' Every setting is written in a fixed order with no field names, so ReadConfigFile must read
    ''' the same fields in the same order and with matching sizes. Any added field needs a matching
    ''' read at the same point, plus a new version triple in both methods.
    ''' </summary>
    Private Sub WriteConfigFile()
        Dim cfgFilePath As String = iniDirectory & "\" & CFG_FILE_NAME
        Dim cfgFile As New FileInfo(cfgFilePath)
        ' FileInfo.OpenWrite opens an existing file at its start without truncating it, so bytes
        ' left from a longer earlier file remain after the new end marker; the reader stops at
        ' that marker.
        Dim str As BinaryWriter = New BinaryWriter(cfgFile.OpenWrite)
        Dim tempInt As Integer
        Dim tempByte As Byte
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Try
            ' The 3, 5, 8 version triple must equal the one ReadConfigFile checks, or the reader
            ' skips everything after the header.
            tempInt = 3
            str.Write(tempInt) 'write out major version number
            tempInt = 5
            str.Write(tempInt) 'write out sub version number
            tempInt = 8
            str.Write(tempInt) 'write out revision version number
            ' The monitor count is stored so the reader can skip the saved settings when the
            ' number of displays has changed.
            str.Write(SystemInformation.MonitorCount) ' write number of monitors connected to this pc
            ' There are 97 slots, 0 to 96, with slot 0 for the main form; ReadConfigFile and
            ' SetupAllWindows use the same range.
            For i = 0 To 96 'form positions
                str.Write(saveWindow(i).windowState)
                str.Write(saveWindow(i).top) 'top position of form - used to reopen form in same position
                str.Write(saveWindow(i).left) 'left position of form - used to reopen form in same position
                str.Write(saveWindow(i).height) 'height of form - used to reopen form in same position
                str.Write(saveWindow(i).width) 'width of form - used to reopen form in same position
                str.Write(saveWindow(i).open) 'open flag - used to reopen form in same position
            Next i
            str.Write(ethernetTimeOutValue)
            str.Write(startUpDirectory) 'startup directory
            ' An empty firmware file name becomes a single space, and because the global itself is
            ' changed, the in-memory value is also " " after a save.
            If firmwareUpdateFileName = "" Then
                firmwareUpdateFileName = " "
            End If
            str.Write(firmwareUpdateFileName)
            ' Array lengths are not stored, so the reader relies on AddSubFactor, MultDivideFactor
            ' and the later arrays having the same bounds when it runs.
            For i = 0 To UBound(AddSubFactor) 'units conversion
                str.Write(AddSubFactor(i))
            Next i
            For i = 0 To UBound(MultDivideFactor)
                str.Write(MultDivideFactor(i)) 'units conversion
            Next i
            str.Write(zoomAxisIgnition) ' zoom factor - make sure it is at the zero degree rotation angle
            str.Write(zoomFrameIgnition)
            str.Write(xRotationAngleIgnition)
            str.Write(yRotationAngleIgnition)
            str.Write(zRotationAngleIgnition)
            str.Write(zoomAxisGraph) ' zoom factor - make sure it is at the zero degree rotation angle
            str.Write(zoomFrameGraph)
            str.Write(xRotationAngleGraph)
            str.Write(yRotationAngleGraph)
            str.Write(zRotationAngleGraph)
            For i = 0 To 3
                str.Write(realTimePlotChannel(i))
                str.Write(realTimePlotMax(i))
                str.Write(realTimePlotMin(i))
            Next i
            str.Write(frmIgnitionFactorsIndex)
            str.Write(IgnitionArrayMarkerColor(0).ToArgb)
            str.Write(IgnitionArrayMarkerColor(1).ToArgb)
            str.Write(IgnitionArrayMarkerColor(2).ToArgb)
            str.Write(IgnitionArrayMarkerColor(3).ToArgb)
            str.Write(IgnitionFormsBackGroundColor.ToArgb)
            str.Write(IgnitionTracerColor.ToArgb)
            str.Write(IgnitionTracerEnable)
            str.Write(ignitionGradient.tracerEnable)
            str.Write(ignitionGradient.tracerType)
            str.Write(ignitionGradient.gradientEnable)
            str.Write(ignitionGradient.gradientType)
            str.Write(ignitionGradient.minValue)
            str.Write(ignitionGradient.maxValue)
            str.Write(ignitionGradient.minLambdaValue)
            str.Write(ignitionGradient.maxLambdaValue)
            str.Write(ignitionGradient.numAverages)
            str.Write(showMarkerFlagIgnition) ' for FrmIgnitionFactors - show marker status
            ' The outer loop runs over the second dimension and the inner loop over the first, so
            ' for each display k its font, size and digital flag come before its names, matching
            ' the read order.
            For k = 0 To UBound(myDisplayNames, 2)
                str.Write(myDisplayFont(k))
                str.Write(myDisplaySize(k))
                str.Write(myDisplayIncludeDigital(k))
                For j = 0 To UBound(myDisplayNames, 1)
                    str.Write(myDisplayNames(j, k))
                Next
            Next k
            str.Write(zeroRpmSampleRate)
            str.Write(validRpmSampleRate)
            str.Write(displaySplashScreenFlag)
            str.Write(displayOfflineScreenFlag)
            str.Write(directoryForCsv)
            str.Write(directoryForPeb)
            str.Write(directoryForPed)
            str.Write(directoryForPeDiag)
            str.Write(directoryForPeDisp)
            str.Write(dataDirectory)
            ' Each line takes four values in the order color, rescale, limits and show.
            For i = 0 To UBound(lineColor)
                str.Write(lineColor(i).ToArgb)
                str.Write(lineRescaleFlag(i))
                str.Write(lineShowLimitsFlag(i))
                str.Write(lineShowFlag(i))
            Next i
            str.Write(showGridLinesFlag)
            str.Write(cursorColor(0).ToArgb)
            str.Write(cursorColor(1).ToArgb)
            str.Write(dataAcqfileBase)
            str.Write(dataAcqFileRunNumFlag)
            str.Write(dataAcqFileDateFlag)
            str.Write(dataAcqFileTimeFlag)
            str.Write(dataAcqFileSizeFlag)
            str.Write(plotFontSize)
            str.Write(showFloatingCursorFlag)
            ' &H55 is the end marker, and ReadConfigFile treats any other final byte as a bad
            ' layout.
            tempByte = &H55
            str.Write(tempByte)
        Finally
            ' The writer is disposed even when a write throws, which also closes the underlying
            ' file stream.
            If Not str Is Nothing Then
                CType(str, IDisposable).Dispose()
            End If
        End Try
        Debug.Print("writeConfigFile: showFloatingC" & showFloatingCursorFlag)
    End Sub
    ''' <summary>
    ''' Restores the settings saved by WriteConfigFile into the shared globals. A missing file, a
    ''' file too short to read, or any other exception lands in the outer Catch, which loads
    ''' defaults and sets configFileErrorFlag. A version or monitor-count mismatch instead skips the
    ''' rest of the file without an error, leaving the globals at their current values.
    ''' </summary>
    Public Sub ReadConfigFile()
        Dim tempByte As Byte
        Dim majorVersion As Integer
        Dim subVersion As Integer
        Dim revisionVersion As Integer
        Dim j As Integer
        Dim k As Integer
        Dim i As Integer
        Dim numMons As Integer
        Dim str As BinaryReader

        Try
            Dim cfgFilePath As String = iniDirectory & "\" & CFG_FILE_NAME
            Dim cfgFile As New FileInfo(cfgFilePath)
            ' OpenRead throws when the file does not exist, and that exception goes straight to
            ' the outer Catch.
            str = New BinaryReader(cfgFile.OpenRead)

            Try

                majorVersion = str.ReadInt32() 'read in major version number
                subVersion = str.ReadInt32() 'read in sub version number
                revisionVersion = str.ReadInt32() 'read in revision version number
                ' Only the exact triple 3, 5, 8 is accepted; a file stamped 3, 5, 7 reads nothing
                ' more, yet configFileErrorFlag still ends False.
                If majorVersion = 3 And subVersion = 5 And revisionVersion = 8 Then
                    numMons = str.ReadInt32()
                    ' A different monitor count, say 1 now against 2 saved, skips every field
                    ' after it, not just the window positions.
                    If numMons = SystemInformation.MonitorCount Then 'verify same number of monitors
                        For i = 0 To 96 'form positions
                            With saveWindow(i) 'form positions
                                .windowState = str.ReadInt32()
                                .top = str.ReadInt32() 'top position of form - used to reopen form in same position
                                .left = str.ReadInt32() 'left position of form - used to reopen form in same position
                                .height = str.ReadInt32() 'height of form - used to reopen form in same position
                                .width = str.ReadInt32() 'width of form - used to reopen form in same position
                                .open = str.ReadBoolean() 'open flag - used to reopen form in same position
                            End With
                        Next i
                        ' Any state other than Normal, Minimized or Maximized, such as a stored 7,
                        ' is forced to Normal.
                        For i = 0 To 96
                            With saveWindow(i)
                                If Not (.windowState = FormWindowState.Maximized) And Not (.windowState = FormWindowState.Minimized) And .windowState <> FormWindowState.Normal Then
                                    .windowState = FormWindowState.Normal
                                End If
                            End With
                        Next i
                        ethernetTimeOutValue = str.ReadInt32()
                        ' The timeout is clamped to 500 through 10000, so a stored 200 becomes 500
                        ' and 25000 becomes 10000.
                        If ethernetTimeOutValue < 500 Then
                            ethernetTimeOutValue = 500
                        End If
                        If ethernetTimeOutValue > 10000 Then
                            ethernetTimeOutValue = 10000
                        End If
                        startUpDirectory = str.ReadString() 'startup directory
                        firmwareUpdateFileName = str.ReadString()
                        For i = 0 To UBound(AddSubFactor) 'units conversion
                            AddSubFactor(i) = str.ReadSingle()
                        Next i
                        For i = 0 To UBound(MultDivideFactor)
                            MultDivideFactor(i) = str.ReadSingle() 'units conversion
                        Next i
                        zoomAxisIgnition = str.ReadSingle() ' zoom factor - make sure it is at the zero degree rotation angle
                        zoomFrameIgnition = str.ReadSingle()
                        xRotationAngleIgnition = str.ReadSingle()
                        yRotationAngleIgnition = str.ReadSingle()
                        zRotationAngleIgnition = str.ReadSingle()

                        zoomAxisGraph = str.ReadSingle() ' zoom factor - make sure it is at the zero degree rotation angle
                        zoomFrameGraph = str.ReadSingle()
                        xRotationAngleGraph = str.ReadSingle()
                        yRotationAngleGraph = str.ReadSingle()
                        zRotationAngleGraph = str.ReadSingle()
                        For k = 0 To 3 'real time plot
                            ' The channel is read as a two-byte Int16, so the writer must emit
                            ' exactly two bytes for it to keep the later fields aligned.
                            realTimePlotChannel(k) = str.ReadInt16()
                            realTimePlotMax(k) = str.ReadSingle()
                            realTimePlotMin(k) = str.ReadSingle()
                        Next k
                        frmIgnitionFactorsIndex = str.ReadInt16() 'graph on ignition factors forms
                        ' An index outside 0 to 3, such as -1 or 4, falls back to graph 0.
                        If (frmIgnitionFactorsIndex < 0) Or (frmIgnitionFactorsIndex > 3) Then
                            frmIgnitionFactorsIndex = 0
                        End If
                        ' Colors are stored as 32-bit ARGB integers and rebuilt with
                        ' Color.FromArgb.
                        IgnitionArrayMarkerColor(0) = Color.FromArgb(str.ReadInt32)
                        IgnitionArrayMarkerColor(1) = Color.FromArgb(str.ReadInt32)
                        IgnitionArrayMarkerColor(2) = Color.FromArgb(str.ReadInt32)
                        IgnitionArrayMarkerColor(3) = Color.FromArgb(str.ReadInt32)
                        IgnitionFormsBackGroundColor = Color.FromArgb(str.ReadInt32)
                        IgnitionTracerColor = Color.FromArgb(str.ReadInt32)
                        IgnitionTracerEnable = str.ReadBoolean
                        ignitionGradient.tracerEnable = str.ReadBoolean
                        ignitionGradient.tracerType = str.ReadByte()
                        ignitionGradient.gradientEnable = str.ReadBoolean
                        ignitionGradient.gradientType = str.ReadByte()
                        ignitionGradient.minValue = str.ReadSingle()
                        ignitionGradient.maxValue = str.ReadSingle()
                        ignitionGradient.minLambdaValue = str.ReadSingle()
                        ignitionGradient.maxLambdaValue = str.ReadSingle()
                        ' numAverages is read as a four-byte Single and converted by CInt, which
                        ' rounds to the nearest integer and sends a .5 to the even neighbor, so
                        ' 2.5 becomes 2.
                        ignitionGradient.numAverages = CInt(str.ReadSingle())
                        showMarkerFlagIgnition = str.ReadBoolean() ' for FrmIgnitionFactors - show marker status
                        For k = 0 To UBound(myDisplayNames, 2)
                            myDisplayFont(k) = str.ReadByte()
                            myDisplaySize(k) = str.ReadByte()
                            myDisplayIncludeDigital(k) = str.ReadBoolean()
                            For j = 0 To UBound(myDisplayNames, 1)
                                myDisplayNames(j, k) = str.ReadByte()
                                ' Name codes above 26 are replaced with 0, so a stored 40 becomes
                                ' 0 while 26 is kept.
                                If myDisplayNames(j, k) > 26 Then
                                    myDisplayNames(j, k) = 0
                                End If
                            Next j
                        Next k
                        zeroRpmSampleRate = str.ReadByte() '0 rpm sample rate
                        validRpmSampleRate = str.ReadByte()
                        displaySplashScreenFlag = str.ReadBoolean()
                        displayOfflineScreenFlag = str.ReadBoolean()
                        directoryForCsv = str.ReadString()
                        directoryForPeb = str.ReadString()
                        directoryForPed = str.ReadString() 'directory for ecu datafiles
                        directoryForPeDiag = str.ReadString()
                        directoryForPeDisp = str.ReadString()
                        dataDirectory = str.ReadString()
                        For i = 0 To UBound(lineColor)
                            lineColor(i) = Color.FromArgb(str.ReadInt32)
                            lineRescaleFlag(i) = str.ReadBoolean()
                            lineShowLimitsFlag(i) = str.ReadBoolean()
                            lineShowFlag(i) = str.ReadBoolean()
                        Next i
                        showGridLinesFlag = str.ReadBoolean()
                        cursorColor(0) = Color.FromArgb(str.ReadInt32)
                        cursorColor(1) = Color.FromArgb(str.ReadInt32)
                        dataAcqfileBase = str.ReadString()
                        dataAcqFileRunNumFlag = str.ReadBoolean()
                        dataAcqFileDateFlag = str.ReadBoolean()
                        dataAcqFileTimeFlag = str.ReadBoolean()
                        dataAcqFileSizeFlag = str.ReadBoolean()
                        plotFontSize = str.ReadByte()
                        showFloatingCursorFlag = str.ReadBoolean()
                        ' A last byte other than the &H55 marker resets directories, window
                        ' positions, colors, plots, displays and the values listed here to
                        ' defaults, overwriting what was just read.
                        tempByte = str.ReadByte()
                        If Not (tempByte = &H55) Then
                            resetDirectories()
                            ResetWindowPositions()
                            ResetSystemColors()
                            resetPlotColors()
                            ResetRealTimePlot()
                            resetTheDisplays()
                            ethernetTimeOutValue = 1000
                            FuelTracerEnable = False
                            IgnitionTracerEnable = False
                            DesiredLambdaTracerEnable = False
                            zeroRpmSampleRate = 1
                            validRpmSampleRate = 1
                            plotFontSize = 0
                            showFloatingCursorFlag = True
                            showGridLinesFlag = False
                        End If
                    End If
                End If
            Finally
                ' Disposing the reader closes the file even when a read throws, before control
                ' reaches the outer Catch.
                If Not str Is Nothing Then
                    CType(str, IDisposable).Dispose()
                End If
            End Try
            ' This is reached whenever no exception occurred, including the version and
            ' monitor-count skips.
            configFileErrorFlag = False
        Catch

            ' This defaults path also calls resetConfig, but unlike the marker path it leaves plot
            ' colors and plotFontSize as they were.
            Debug.Print("----------  cfg File Error  -----------")
            configFileErrorFlag = True
            resetDirectories()
            ResetWindowPositions()
            ResetSystemColors()
            ResetRealTimePlot()
            resetConfig()
            resetTheDisplays()
            ethernetTimeOutValue = 1000
            FuelTracerEnable = False
            IgnitionTracerEnable = False
            DesiredLambdaTracerEnable = False
            zeroRpmSampleRate = 1
            validRpmSampleRate = 1
            showFloatingCursorFlag = True
            showGridLinesFlag = False
        End Try
        Debug.Print("readConfigFile: flaotingC " & showFloatingCursorFlag)
        ' A zero width in the main form's slot means no usable position was loaded, so every
        ' window position is reset.
        If saveWindow(0).width = 0 Then
            ResetWindowPositions()
        End If
    End Sub

    ''' <summary>
    ''' Reopens forms from the saved open flags. decodeExtraArray and SetupEcuNotes always run, but
    ''' forms are reopened only when passwordValidFlag is set; the units update at the end runs
    ''' either way.
    ''' </summary>
    Public Sub SetupAllWindows()
        Dim windowNum As Integer
        frmEthernet.decodeExtraArray()
        SetupEcuNotes()
        If passwordValidFlag Then
            ' Slot 0, the main form, is skipped. Slots are fixed indices into saveWindow: 15, 31,
            ' 50 and 51 open nothing, and any other unmapped slot whose open flag is set shows a
            ' "not defined" message.
            For windowNum = 1 To 96 ' don't open main
                If saveWindow(windowNum).open = True Then
                    Select Case windowNum
                        Case 2
                            OpenIgnitionGrid()
                        Case 3
                            OpenDataGrid()
                        Case 4
                            OpenSetup()
                        Case 6
                            Open3dIgnitionPlot()
                        Case 5
                            Open3dFuelPlot()
                        Case 7
                            OpenOutputDiagnostics()
                        Case 8
                            OpenTriggerDiagnostics()
                        Case 9
                            OpenComp()
                        Case 78
                            openCanBus()
                        Case 11
                            OpenCylinder()
                        Case 52
                            OpenAnalog1()
                        Case 13
                            OpenDigitalInput()
                        Case 14
                            openDigitalOutput()
                        Case 15
                            '   do nothing
                        Case 17
                            OpenIgnitionFactors()
                        Case 18
                            OpenStatus()
                        Case 70
                            OpenStatus1()
                        Case 20
                            OpenSystemColors()
                        Case 21
                            OpenDataAcquisition()
                        Case 22
                            OpenInputDiagnostics()
                        Case 26
                            OpenRealTimePlot()
                        Case 29
                            Open3dLambdaCorrectionPlot()
                        Case 28
                            Open3dLambdaDesiredPlot()
                        Case 31
                        Case 51
                            '   do nothing - do not open this window
                        Case 32
                            OpenSensor()
                        Case 33
                            OpenDataUser()
                        Case 34
                            OpenDataAcquisitionSetup()
                        Case 45
                            OpenNotes()
                        Case 46
                            OpenCompA(0)
                        Case 47
                            OpenCompA(1)
                        Case 54
                            OpenSecondaryTables()
                        Case 55
                            openExtra()
                        Case 56
                            Open2dGraph()
                        Case 57
                            Open3dGraph()
                        Case 58
                            OpenEthernetSetup()
                        Case 60
                            ' Slots 60 to 67 map to user windows 0 to 7, that is slot minus 60.
                            openUser(0)
                        Case 61
                            openUser(1)
                        Case 62
                            openUser(2)
                        Case 63
                            openUser(3)
                        Case 64
                            openUser(4)
                        Case 65
                            openUser(5)
                        Case 66
                            openUser(6)
                        Case 67
                            openUser(7)
                        Case 12
                            OpenLight()
                        Case 69
                            openDigitalNames()
                        Case 72
                            ' Slots 72 to 74 map to display array indices 0 to 2.
                            openDisplay(0)
                        Case 73
                            openDisplay(1)
                        Case 74
                            openDisplay(2)
                        Case 75
                            openSlider()
                        Case 76
                            openStart()
                        Case 82
                            openChargeTime()
                        Case 87
                            OpenDigitalInputModify()
                        Case 49
                            openRelayControl()
                        Case 96
                            openPinOut()
                        Case 50
                            'unused form 50
                        Case Else
                            MsgBox("Window " & CStr(windowNum) & " not defined!")
                    End Select
                End If
            Next windowNum
        End If
        updateAllFormsWithUnits()
    End Sub
    ''' <summary>
    ''' Each open helper calls SetupWindow on its form and then BringToFront, so the form ends up in
    ''' front of the other windows.
    ''' </summary>
    Public Sub openSlider()
        frmSlider.SetupWindow()
        frmSlider.BringToFront()
    End Sub
    ''' <summary>
    ''' index selects an entry of frmDisplayArray, and SetupAllWindows passes 0 to 2.
    ''' </summary>
    Public Sub openDisplay(ByVal index As Integer)
        frmDisplayArray(index).SetupWindow()
        frmDisplayArray(index).BringToFront()
    End Sub

    Public Sub OpenSystemColors()
        frmSystemColors.SetupWindow()
        frmSystemColors.BringToFront()
    End Sub

    Private Sub openChargeTime()
        frmChargeTime.SetupWindow()
        frmChargeTime.BringToFront()
    End Sub
    Public Sub OpenCylinder()
        frmCylinderIgnition.SetupWindow()
        frmCylinderIgnition.BringToFront()
    End Sub
    Public Sub OpenLight()
        frmLight.SetupWindow()
        frmLight.BringToFront()
    End Sub
    Public Sub OpenAnalog1()
        frmAnalog1.SetupWindow()
        frmAnalog1.BringToFront()
    End Sub
    Public Sub OpenComp()
        MsgBox("openComp")
    End Sub
    Public Sub OpenTriggerDiagnostics()
        frmTriggerDiagnostics.SetupWindow()
        frmTriggerDiagnostics.BringToFront()
    End Sub
    Public Sub Open2dGraph()
        MsgBox("open2dGraph")
    End Sub
    Public Sub draw2Dgraph()
    End Sub
    Public Sub OpenIgnitionGrid()
        frmIgnitionGrid.SetupWindow()
        frmIgnitionGrid.BringToFront()
    End Sub

    Public Sub OpenDataGrid()
        frmData.SetupWindow()
        frmData.BringToFront()
    End Sub

    Public Sub OpenDataUser()
        frmDataUser.SetupWindow()
        frmDataUser.BringToFront()
    End Sub

    Public Sub OpenSetup()
        frmSetup.SetupWindow()
        frmSetup.BringToFront()
    End Sub

    Public Sub OpenSensor()
        frmSensor.SetupWindow()
        frmSensor.BringToFront()
    End Sub

    Public Sub OpenTables()
        ' ShowDialog makes the tables form modal with this form as its owner, so the call blocks
        ' until that form closes, unlike the other open helpers.
        frmTables.ShowDialog(Me)
    End Sub


    Public Sub OpenSecondaryTables()
    End Sub

    Public Sub OpenIgnitionFactors()
        frmIgnitionFactors.SetupWindow()
        frmIgnitionFactors.BringToFront()
    End Sub

    ''' <summary>
    ''' Setting Owner to this form keeps the 3D plot above the main form and minimizes it along with
    ''' it, while TopMost False stops it staying above other applications.
    ''' </summary>
    Public Sub Open3dIgnitionPlot()
        frm3DIgnitionPlot.SetupWindow()
        frm3DIgnitionPlot.BringToFront()
        frm3DIgnitionPlot.Owner = Me
        frm3DIgnitionPlot.TopMost = False
    End Sub
    ''' <summary>
    ''' Same owner and TopMost setup as Open3dIgnitionPlot.
    ''' </summary>
    Public Sub Open3dGraph()
        frm3dGraph.SetupWindow()
        frm3dGraph.BringToFront()
        frm3dGraph.Owner = Me
        frm3dGraph.TopMost = False
    End Sub
    ''' <summary>
    ''' Same owner and TopMost setup as Open3dIgnitionPlot.
    ''' </summary>
    Public Sub Open3dFuelPlot()
        frm3DFuelPlot.SetupWindow()
        frm3DFuelPlot.BringToFront()
        frm3DFuelPlot.Owner = Me
        frm3DFuelPlot.TopMost = False
    End Sub

End Class
