' Refreshes the main form's status bar and toolbars from the ECU's latest real-time and engine
' data, and holds the form's save, export, import, marker and factor-entry handlers.
' UpdateStatusBar reads status bits and error counters from shared state (realTimeData,
' engineData, ecuOnline, dataChangedFlag) and keeps previous values so that colors and button text
' are repainted only when a state changes. Delay and Delay1 wait by counting timer ticks while
' still pumping window messages. SetupMarkers and SetupAddMultSmooth load the toolbars for the
' selected grid, and each factor text box's Tag records which factor slot its LostFocus handler
' writes back to. The CSV menu handlers pick a file, remember its folder in directoryForCsv and
' pass a numeric table code to the export or import routine.
Imports System.IO
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Status bits are read in a fixed order. Hardware faults may set ecuOnline to False first, and
    ''' the later label logic then runs on that new state, so reordering the blocks changes what is
    ''' shown in the same call.
    ''' </summary>
    Public Sub UpdateStatusBar()
        '----------------------------------------------------------------------------------------------------
        ' Throttle the status bar update based on flag
        If (overrideCheckStatusFlag = True) Then Exit Sub
        '----------------------------------------------------------------------------------------------------
        ' Note - The check for FRAM failure - can never display in check status because the ECU goes to boot loader mode
        ' If FRAM is bad
        If ((((realTimeData.systemStatus1 And 2) = 0) Or (realTimeData.systemStatus2 And 2)) And ecuOnline) Then
            StatusBarLabel3.Visible = True
            StatusBarLabel3.Text = "Hardware Failure:"
            ' Display the error - hopefully don't need the error flag 
            If ((realTimeData.systemStatus1 And 2) = 0) Then
                ' A clear co-processor bit only writes a debug trace, so the ECU stays online and
                ' the later block shows "Hardware Failure: Co-Processor".
                Debug.Print("------------- Hardware Fail: " + hex1(realTimeData.systemStatus1))
            Else
                myMsgBox("Hardware Failure: F-Ram", myMsgBoxType.Critical, False) 'must use this due to FRAM error
                ' Going offline here means the later failure block's online test fails in this
                ' same call. Label 3 then ends up hidden even though it was made visible above.
                ecuOnline = False
            End If
        End If
        ' If firmware is bad
        If (realTimeData.systemStatus2 And 4 And Not superUserFlag) Then
            myMsgBox("Hardware Failure: Firmware", myMsgBoxType.Critical, False)
            ecuOnline = False
        End If
        ' Bit 3 of systemStatus2 forces offline whatever the user level.
        If (realTimeData.systemStatus2 And 8) Then
            myMsgBox("Firmware Failure: Stack Overflow", myMsgBoxType.Critical, False)
            ecuOnline = False
        End If
        '-------------------------------------------------------------------------------------
        If (ecuOnline <> ecuOnlineOld) Then             ' Only if state changes
            ecuOnlineOld = ecuOnline

            If (ecuOnline = True) Then
                SetMainBackGroundColor(ONLINE_COLOR)
            Else
                ' Set the background color of all windows to gray to show it's offline
                SetMainBackGroundColor(OFFLINE_COLOR)
                ' Image index 8 of myImageList marks the offline state on the tool strip label.
                ToolStripLabel1.Image = myImageList.Images.Item(8)
            End If
        End If
        ' Update the status bar 1
        If (ecuOnline) Then
            StatusBarLabel1.Text = "    Online     "
            StatusBarLabel1.BackColor = System.Drawing.Color.Lime
            StatusBarLabel1.ForeColor = System.Drawing.Color.Black
        Else
            ' When offline, the label text is chosen in priority order: bootload mode first, then
            ' program mode (incorrectVersionModeFlag), then plain offline.
            If (bootLoadModeFlag = True) Then
                StatusBarLabel1.Text = "    Bootload  Mode "
                StatusBarLabel1.BackColor = System.Drawing.Color.Yellow
                StatusBarLabel1.ForeColor = System.Drawing.Color.Black
            Else
                If (incorrectVersionModeFlag = True) Then
                    StatusBarLabel1.Text = "    Program Mode   "
                    StatusBarLabel1.BackColor = System.Drawing.Color.Cyan
                    StatusBarLabel1.ForeColor = System.Drawing.Color.Black
                Else
                    StatusBarLabel1.Text = "    Offline    "
                    StatusBarLabel1.BackColor = System.Drawing.Color.Red
                    StatusBarLabel1.ForeColor = System.Drawing.Color.Black
                End If
            End If
        End If

        'Update the status bar 2
        If (Path.GetFileName(currentSaveFilename) = "") Then        ' If no file saved
            StatusBarLabel2.Visible = False
        Else
            StatusBarLabel2.Visible = True
            StatusBarLabel2.Text = "File: " & Path.GetFileName(currentSaveFilename)
        End If

        ' Either an active crank status or a non-zero crank error count shows the red label.
        ' Otherwise it is hidden and reset to blank text on a lime background.
        If (realTimeData.p2CrankStatus > 0 Or realTimeData.crankErrorCount > 0) Then
            StatusBarLabel4.Visible = True
            StatusBarLabel4.Text = "    Crank Error    "
            StatusBarLabel4.BackColor = Color.Red
            StatusBarLabel4.ForeColor = Color.Black
        Else
            StatusBarLabel4.Visible = False
            StatusBarLabel4.Text = "               "
            StatusBarLabel4.BackColor = Color.Lime
            StatusBarLabel4.ForeColor = Color.Black
        End If

        Dim pass As Boolean = False

        If (realTimeData.totalCrankErrors < 2) Then
            StatusBarLabel6.Visible = False
        Else
            StatusBarLabel6.Visible = True
            ' The displayed total is one less than the stored count, and the label appears only
            ' from 2 upward. For example, totalCrankErrors = 3 shows "Total Crank Errors 2", and a
            ' stored 1 never shows.
            StatusBarLabel6.Text = "Total Crank Errors " & (realTimeData.totalCrankErrors - 1).ToString("F0")
        End If

        ' Update status bar indicator
        Dim statusBarCount = 0
        Dim errorCount As Int64

        ' statusBarCount counts warning sources. Bit 0 of p2SystemStatus being clear while online
        ' is the only source that adds to it.
        If (ecuOnline = True) Then
            If ((realTimeData.p2SystemStatus And &H1) = 0) Then
                statusBarCount = statusBarCount + 1
            End If
        End If
        errorCount = 0
        ' The five counter arrays are summed into one 64-bit total. Only whether the total is
        ' non-zero matters: a single count in any array triggers the "Check System Status"
        ' warning.
        For i = 0 To UBound(engineData.digitalOutputOverCurrentCounter)
            errorCount = errorCount + engineData.digitalOutputOverCurrentCounter(i)
        Next
        For i = 0 To UBound(engineData.sensorOutOfRangeCounters)
            errorCount = errorCount + engineData.sensorOutOfRangeCounters(i)
        Next
        For i = 0 To UBound(engineData.injectorOverCurrentCounter)
            errorCount = errorCount + engineData.injectorOverCurrentCounter(i)
        Next
        For i = 0 To UBound(engineData.coilOverCurrentCounter)
            errorCount = errorCount + engineData.coilOverCurrentCounter(i)
        Next
        For i = 0 To UBound(engineData.coilInjectorClippedCounter)
            errorCount = errorCount + engineData.coilInjectorClippedCounter(i)
        Next

        ' This adds a CAN bus check (bit 5 of systemStatus2) to the hardware test above, again
        ' only while online. The checks run in sequence, so the last matching one sets the text:
        ' CAN bus wins over F-Ram, and F-Ram wins over co-processor.
        If ((((realTimeData.systemStatus1 And 2) = 0) Or (realTimeData.systemStatus2 And 2) Or (realTimeData.systemStatus2 And &H20)) And ecuOnline) Then
            StatusBarLabel3.Visible = True

            If (realTimeData.systemStatus1 And 2) = 0 Then
                StatusBarLabel3.Text = "Hardware Failure: Co-Processor"

            End If
            If (realTimeData.systemStatus2 And 2) <> 0 Then
                StatusBarLabel3.Text = "Hardware Failure: F-Ram"

            End If
            ' CAN Bus failure
            If (realTimeData.systemStatus2 And &H20) Then
                StatusBarLabel3.Text = "CAN Bus Failure:"

            End If
        Else
            ' Latched sensor high/low status, injector or coil status, the system status bit or
            ' any counted error all lead to the flashing warning, but only while online.
            If ((statusBarCount > 0) Or (realTimeData.sensorHighStatusLatched > 0) Or (realTimeData.sensorLowStatusLatched > 0) Or (realTimeData.p2InjectorStatus > 0) Or (realTimeData.p2CoilStatus > 0) Or (errorCount > 0)) Then
                If (ecuOnline) Then
                    StatusBarLabel3.Visible = True
                    StatusBarLabel3.Text = "Check System Status"

                    ' Tag works as a refresh counter from 0 to 10. On the call where it equals 10
                    ' it resets and the color swaps between red and yellow, so the label changes
                    ' color once every 11 refreshes.
                    If (StatusBarLabel3.Tag = 10) Then
                        StatusBarLabel3.Tag = 0

                        If StatusBarLabel3.BackColor = Color.Red Then
                            StatusBarLabel3.BackColor = Color.Yellow

                        Else
                            StatusBarLabel3.BackColor = Color.Red
                        End If
                    Else
                        StatusBarLabel3.Tag = StatusBarLabel3.Tag + 1
                    End If
                Else
                    StatusBarLabel3.Visible = False
                End If
            Else
                StatusBarLabel3.Visible = False
            End If
        End If

        ' Save old data for compare
        realTimeData.p2ConfigStatus1Old = realTimeData.p2ConfigStatus1
        realTimeData.p2ConfigStatus2Old = realTimeData.p2ConfigStatus2
        realTimeData.p2ConfigStatus3Old = realTimeData.p2ConfigStatus3

        ' dataChangedFlagOld holds the last painted state, so the Save button is restyled only
        ' when the unsaved-data flag flips. Yellow with asterisks marks data not yet saved to the
        ' ECU.
        If (dataChangedFlag <> dataChangedFlagOld) Then
            If (dataChangedFlag = True) Then
                ToolStripButton1.Text = "Save" & vbNewLine & "Settings To The" & vbNewLine & "**ECU**"

                ToolStripButton1.BackColor = Color.Yellow
                ToolStripButton1.ForeColor = Color.Black
            Else
                ToolStripButton1.Text = "Save" & vbNewLine & "Settings To The" & vbNewLine & "ECU"
                ToolStripButton1.BackColor = Color.Black
                ToolStripButton1.ForeColor = Color.Yellow
            End If
            dataChangedFlagOld = dataChangedFlag

        End If

        '-------------------------------------------------------------------------------------
        ' Enable the display of the last data if available 
        pass = False
        ' Display Last is enabled only while online with dataAcqEvent equal to 2.
        If (ecuOnline) Then
            Select Case realTimeData.dataAcqEvent
                Case 2
                    pass = True
            End Select
        End If
        If (pass = True) Then
            menuDisplayLast.Enabled = True
        Else
            menuDisplayLast.Enabled = False
        End If
        '-------------------------------------------------------------------------
        ' Update the tool strip
        If (ecuOnline) Then
            ' dataAcqEvent equal to 3 is shown as logging. Any other value while online shows "Not
            ' Logging Data", and the label is hidden when offline.
            If (realTimeData.dataAcqEvent = 3) Then
                StatusBarLabel5.Text = "Logging Data"
                StatusBarLabel5.BackColor = Color.LimeGreen
            Else
                StatusBarLabel5.BackColor = SystemColors.Control
                StatusBarLabel5.Text = "Not Logging Data"
            End If
            StatusBarLabel5.Visible = True
        Else
            StatusBarLabel5.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Clicking the failure/warning label opens the status view.
    ''' </summary>
    Private Sub StatusBarLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StatusBarLabel3.Click
        OpenStatus()
    End Sub
    Private Sub UpdateFirmware_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateFirmware.Click
        ' A port of zero means no ECU address is known yet, so the firmware loader is not opened.
        If (myIpPort = 0) Then
            myMsgBox("Please Find the ECU", myMsgBoxType.Critical, False)
            Exit Sub
        End If
        ' No need to load unless clicked
        frmLoad.Owner = Me
        ' The loader runs modally, owned by this form. Disposing it afterwards means the next
        ' reference to frmLoad builds a fresh default instance instead of reusing a closed one.
        frmLoad.ShowDialog(Me)
        frmLoad.Dispose()
    End Sub

    ''' <summary>
    ''' Busy-waits roughly delayTimeIn10ms × 10 ms by counting Timer3 ticks. Application.DoEvents
    ''' keeps the UI and other event handlers running during the wait, which is also what lets
    ''' Timer3_Tick advance the counter. Forms timer ticks can arrive later than the set interval,
    ''' so the real wait may be longer; for example, Delay1(50) waits at least about 0.5 s.
    ''' </summary>
    Public Sub Delay1(ByVal delayTimeIn10ms As Integer)
        ' This is a delay by looking at the timer 3 which is counting 10 ms intervals
        Dim tempBool As Boolean
        Timer3.Interval = 10
        tempBool = False
        ' Timer3Count is shared form state. Any other Delay1 call run by an event during this wait
        ' resets it and disables Timer3 when it finishes, which changes this wait's length.
        Timer3Count = 0
        Timer3.Enabled = True
        Do While (Timer3Count < delayTimeIn10ms)
            Application.DoEvents()
        Loop
        Timer3.Enabled = False
    End Sub
    ''' <summary>
    ''' Runs on the UI thread and is the only thing that advances the counter Delay1 waits on.
    ''' </summary>
    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        Timer3Count = Timer3Count + 1
    End Sub
    ''' <summary>
    ''' Same tick-counting wait as Delay1, but on Timer2 with 100 ms ticks. Delay(5) waits about
    ''' half a second, and a count of zero or less returns at once.
    ''' </summary>
    Public Sub Delay(ByVal delayTimeInTenthsOfSeconds As Integer)
        Dim tempBool As Boolean
        Timer2.Interval = 100
        tempBool = False
        Timer2Count = 0
        Timer2.Enabled = True
        Do While (Timer2Count < delayTimeInTenthsOfSeconds)
            Application.DoEvents()
        Loop
        Timer2.Enabled = False
    End Sub

    ''' <summary>
    ''' Advances the counter Delay waits on. It runs only because Delay pumps messages with
    ''' DoEvents.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Timer2Count = Timer2Count + 1
    End Sub

    ''' <summary>
    ''' frmEthernet.SaveEcuData returns a status code. Values below 4096 count as success, 100000 is
    ''' treated as a timeout, and any other value is shown as an error number. Only a super user
    ''' sees the number on success.
    ''' </summary>
    Private Sub SaveToEcu()
        Dim tempInt As Long

        If (ecuOnline) Then
            ' So save is assumed to be in sync with the screen data - must load before save and after a save
            tempInt = frmEthernet.SaveEcuData()
            If (tempInt < 4096) Then
                If (superUserFlag = True) Then
                    myMsgBox("Save Success: " & tempInt, myMsgBoxType.Ok, False)
                Else
                    myMsgBox("Save Success", myMsgBoxType.Ok, False)
                End If
            Else
                If (tempInt = 100000) Then
                    myMsgBox("Save Error: Timeout - Please Save Again", myMsgBoxType.Critical, False)
                Else
                    myMsgBox("Save Error: " & tempInt, myMsgBoxType.Critical, False)
                End If
            End If

        Else
            myMsgBox("ECU NOT Online!", myMsgBoxType.Critical, False)
        End If
    End Sub
    ''' <summary>
    ''' The Save button and the tool strip save button share this handler, and the menu item below
    ''' calls the same routine.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click, ToolStripButton1.Click
        SaveToEcu()
    End Sub
    Private Sub MenuSaveEcuData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSaveEcuData.Click
        SaveToEcu()
    End Sub
    Private Sub MenuStopEngine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuStopEngine.Click
        ' The stop command is sent only while the ECU is online; offline clicks do nothing.
        If (ecuOnline) Then
            frmEthernet.StopEngine()
        End If
    End Sub
    Private Sub MenuReboot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmEthernet.SendReboot()
    End Sub
    ''' <summary>
    ''' The windows are hidden rather than closed, so each keeps its loaded data and can be shown
    ''' again without rebuilding.
    ''' </summary>
    Public Sub CloseAllWindows()

        ' Make all windows invisible
        frmData.Visible = False
        frmIgnitionGrid.Visible = False
        frmRealTimePlot.Visible = False
        frmSetup.Visible = False
        frmTriggerDiagnostics.Visible = False
        frmCylinderIgnition.Visible = False
        frmTriggerDiagnostics.Visible = False
        frmAnalog1.Visible = False
        frmTables.Visible = False
        frmDigitalInput.Visible = False
        frmOutput.Visible = False
        frmOutputDiagnostics.Visible = False
        frmDigitalNames.Visible = False
        frm3DFuelPlot.Visible = False
        frm3DIgnitionPlot.Visible = False
        frm3DLambdaCorrection.Visible = False
        frm3DLambdaDesired.Visible = False
        frmIgnitionFactors.Visible = False
        frmStatus.Visible = False
        frmStatus1.Visible = False
        frmInputDiagnostics.Visible = False
        frmStart.Visible = False
        frmSensor.Visible = False
        frmDataUser.Visible = False
        frmSetupUserData.Visible = False
        frmSystemColors.Visible = False
        frmDataAcqSetup.Visible = False

        ' Every entry in both form arrays is hidden, whatever their size. The display array is
        ' handled by fixed index and covers only its first three entries.
        For i = 0 To UBound(frmCompArray)
            frmCompArray(i).Visible = False
        Next i
        For i = 0 To UBound(frmUserArray)
            frmUserArray(i).Visible = False
        Next
        frmNotes.Visible = False
        frmSensor.Visible = False
        frmExtra.Visible = False
        frm3dGraph.Visible = False
        frmDisplayArray(0).Visible = False
        frmDisplayArray(1).Visible = False
        frmDisplayArray(2).Visible = False
        frmChargeTime.Visible = False
        frmDigitalInputModify.Visible = False
        frmRelay.Visible = False
        frmCanBus.Visible = False
        frmSystem.Visible = False
        frmEthernetSetup.Visible = False
        frmPinout.Visible = False
        frmLight.Visible = False

        ' The slider window has its data reset only when it was showing, before it is hidden.
        If (frmSlider.Visible = True) Then
            frmSlider.resetData()
            frmSlider.Visible = False
        End If

    End Sub
    Private Sub MarkerButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MarkerButton1.Click, MarkerButton2.Click, MarkerButton3.Click, MarkerButton4.Click
        Dim myColor As System.Drawing.Color
        ' The marker color comes from whichever of the four marker buttons raised the click, so
        ' each button's BackColor, set by SetupMarkers, is the value passed on.
        myColor = CType(sender, ToolStripButton).BackColor

        ' Only the window with focus code 2 accepts a marker. Other windows ignore the click.
        Select Case windowWithFocus
            Case 2
                frmIgnitionGrid.updateMarker(myColor)
            Case Else
                ' Do nothing
        End Select

    End Sub
    ''' <summary>
    ''' Index 0 hides the marker tool strip. Indexes 1 to 3 load four marker colors from the
    ''' matching color array and sync the gradient check box; any other index shows the strip but
    ''' leaves its buttons unchanged.
    ''' </summary>
    Public Sub SetupMarkers(ByVal index As Integer)

        ' Depending on the index, choose the array
        If (index = 0) Then
            ToolStrip1.Visible = False
        Else
            ToolStrip1.Visible = True
        End If

        ' Add the buttons as required
        Select Case index
            Case 1
                MarkerButton1.BackColor = FuelArrayMarkerColor(0)
                MarkerButton2.BackColor = FuelArrayMarkerColor(1)
                MarkerButton3.BackColor = FuelArrayMarkerColor(2)
                MarkerButton4.BackColor = FuelArrayMarkerColor(3)

                ' The flag is held True only while Checked is set from the stored gradient
                ' setting, so anything that reads it during that assignment sees a change made by
                ' code, not by the user.
                toolStripGradientCheckedChangeFlag = True
                toolStripGradientEnable.Checked = fuelGradient.gradientEnable
                toolStripGradientCheckedChangeFlag = False

            Case 2
                MarkerButton1.BackColor = IgnitionArrayMarkerColor(0)
                MarkerButton2.BackColor = IgnitionArrayMarkerColor(1)
                MarkerButton3.BackColor = IgnitionArrayMarkerColor(2)
                MarkerButton4.BackColor = IgnitionArrayMarkerColor(3)
                toolStripGradientCheckedChangeFlag = True
                toolStripGradientEnable.Checked = ignitionGradient.gradientEnable
                toolStripGradientCheckedChangeFlag = False

            Case 3
                MarkerButton1.BackColor = DesiredLambdaArrayMarkerColor(0)
                MarkerButton2.BackColor = DesiredLambdaArrayMarkerColor(1)
                MarkerButton3.BackColor = DesiredLambdaArrayMarkerColor(2)
                MarkerButton4.BackColor = DesiredLambdaArrayMarkerColor(3)
                toolStripGradientCheckedChangeFlag = True
                toolStripGradientEnable.Checked = desiredLambdaGradient.gradientEnable
                toolStripGradientCheckedChangeFlag = False

            Case Else
                ' Other indexes can't show grid
        End Select
    End Sub

    ''' <summary>
    ''' Maps the grid index to a factor slot and stores the slot in both text boxes' Tag, which the
    ''' LostFocus handlers use as the array index when writing back. The mapping is 1→0, 19→1, 2→2,
    ''' 9→3, 15→5 and anything else→6. Index 0 hides the strip but still falls into the last case
    ''' and loads slot 6.
    ''' </summary>
    Public Sub SetupAddMultSmooth(ByVal index As Integer)

        ' Depending on the index, choose the array
        If (index = 0) Then
            ToolStrip2.Visible = False
        Else
            ToolStrip2.Visible = True
        End If

        ' Add the buttons as required
        Select Case index
            Case 1

                If (engineData.lambdaSensorChannel > 0) Then
                    ToolStripAfrText.Visible = False
                    ToolStripAfrLabel.Visible = False
                Else
                    ToolStripAfrText.Visible = False
                    ToolStripAfrLabel.Visible = False
                End If
                ToolStripAfrText.Text = afrMultFactor(0).ToString("F2")
                ToolStripAddSubText.Text = AddSubFactor(0).ToString("F2")
                ToolStripMultDivideText.Text = MultDivideFactor(0).ToString("F2")
                ToolStripAddSubText.Tag = 0
                ToolStripMultDivideText.Tag = 0

            Case 19
                ToolStripAddSubText.Text = AddSubFactor(1).ToString("F2")
                ToolStripMultDivideText.Text = MultDivideFactor(1).ToString("F2")
                ToolStripAddSubText.Tag = 1
                ToolStripMultDivideText.Tag = 1
                ToolStripAfrText.Visible = False

            Case 2
                ToolStripAddSubText.Text = AddSubFactor(2).ToString("F2")
                ToolStripMultDivideText.Text = MultDivideFactor(2).ToString("F2")
                ToolStripAddSubText.Tag = 2
                ToolStripMultDivideText.Tag = 2
                ToolStripAfrText.Visible = False
                ToolStripAfrText.Visible = False
                ToolStripAfrLabel.Visible = False

            Case 9
                ToolStripAddSubText.Text = AddSubFactor(3).ToString("F2")
                ToolStripMultDivideText.Text = MultDivideFactor(3).ToString("F2")
                ToolStripAddSubText.Tag = 3
                ToolStripMultDivideText.Tag = 3
                ToolStripAfrText.Visible = False

            Case 15
                ToolStripAddSubText.Text = AddSubFactor(5).ToString("F2")
                ToolStripMultDivideText.Text = MultDivideFactor(5).ToString("F2")
                ToolStripAddSubText.Tag = 5
                ToolStripMultDivideText.Tag = 5
                ToolStripAfrText.Visible = False

            Case Else

                ToolStripAddSubText.Text = AddSubFactor(6).ToString("F2")
                ToolStripMultDivideText.Text = MultDivideFactor(6).ToString("F2")
                ToolStripAddSubText.Tag = 6
                ToolStripMultDivideText.Tag = 6
                ToolStripAfrText.Visible = False

                ' Other indexes can't show grid
        End Select
    End Sub
    Private Sub ToolStripAfrText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripAfrText.LostFocus
        Dim sen As MyToolStripTextBox = CType(sender, MyToolStripTextBox)
        Dim n As Single

        Try
            ' CSng throws on text it cannot parse, and the Catch falls back to a default based on
            ' the display type: 1.0 when lambdaDisplayType is 0, otherwise 14.7.
            n = CSng(sen.Text)
        Catch
            If (engineData.lambdaDisplayType = 0) Then
                n = 1.0!
            Else
                n = 14.7!
            End If
        End Try

        afrMultFactor(0) = n
        ToolStripAfrText.Text = n.ToString("F2")
    End Sub
    Private Sub ToolStripAddSubText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripAddSubText.LostFocus
        Dim sen As MyToolStripTextBox = CType(sender, MyToolStripTextBox)
        Dim n As Single

        Try
            n = CSng(sen.Text)
        Catch
            ' Unparsable text becomes 0, which leaves values unchanged when added.
            n = 0.0!
        End Try

        ToolStripAddSubText.Text = n.ToString("F2")
        ' The value is stored from the formatted text, so the stored factor matches what is shown.
        ' For example, typing 1.234 displays and stores 1.23.
        AddSubFactor(CInt(sen.Tag)) = CSng(ToolStripAddSubText.Text)

        ' All grids are the same
        If (frmIgnitionGrid.Visible = True) Then
            ' The visible ignition grid rebuilds its menu strip so that it picks up the new
            ' factor.
            frmIgnitionGrid.setupGridMenuStrip()
        End If

    End Sub
    Private Sub ToolStripMultDivideText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMultDivideText.LostFocus
        Dim sen As MyToolStripTextBox = CType(sender, MyToolStripTextBox)
        Dim n As Single

        Try
            n = CSng(sen.Text)
        Catch
            ' Unparsable text falls back to 1, which leaves values unchanged when multiplied.
            n = 1.0!
        End Try

        ToolStripMultDivideText.Text = n.ToString("F2")
        ' The value is rounded to two decimals through the displayed text before it is stored in
        ' the slot named by the text box's Tag.
        MultDivideFactor(CInt(sen.Tag)) = CSng(ToolStripMultDivideText.Text)

        ' All grids are the same
        If (frmIgnitionGrid.Visible = True) Then
            frmIgnitionGrid.setupGridMenuStrip()
        End If

    End Sub
    Private Sub ExportDataToCsvFile(ByVal fileName As String, ByVal fileType As Byte)
        Dim i1 As Integer
        Dim j1 As Integer
        Dim arraySizeY As Integer
        Dim loadString As String = ""
        Dim lambdaString As String

        ' Load labels are rebuilt first, so the label column written below matches the current
        ' load type.
        SetupLoadLabels()

        loadString = csvLoadTypeString()

        ' Choose lambda or AFR to display
        If (engineData.lambdaDisplayType = 1) Then

            ' The stoichiometric ratio is stored times 100. For example, 1470 gives "Units AFR,
            ' 14.70".
            lambdaString = "Units AFR, " & (engineData.lambdaStochRatio / 100.0).ToString("F2")
        Else
            lambdaString = "Units Lambda"
        End If

        Using outputFile As New StreamWriter(fileName)

            ' Ignition Table
            If (fileType = 0) Or (fileType = 2) Then
                outputFile.WriteLine("Ignition Table (deg)")
                outputFile.WriteLine(loadString)
                ' The header row has two empty leading cells and then one RPM per column, so it
                ' reads ", , rpm0, rpm1, …". Each data row below has an empty first cell, then the
                ' load label, then one value per RPM column to one decimal place.
                outputFile.Write(", ")
                For i1 = 0 To UBound(arrayData.ignition.cal)
                    outputFile.Write(", ")
                    outputFile.Write(arrayData.rpmArray(i1))
                Next i1
                outputFile.WriteLine("")

                arraySizeY = UBound(arrayData.ignition.cal, 2)

                ' The first dimension of cal indexes RPM (columns) and the second indexes load
                ' (rows), so the file is written one load row at a time.
                For j1 = 0 To UBound(arrayData.ignition.cal, 2)
                    outputFile.Write(", ")
                    outputFile.Write(arrayData.loadLabels(j1))

                    For i1 = 0 To UBound(arrayData.ignition.cal)
                        outputFile.Write(", ")
                        outputFile.Write(arrayData.ignition.cal(i1, j1).ToString("F1"))
                    Next i1
                    outputFile.WriteLine("")
                Next j1
            End If

            outputFile.Close()
        End Using
    End Sub
    ''' <summary>
    ''' MAP units follow systemPressureType: 0 gives Psi, any other value gives Kpa. An unknown
    ''' load type gives a blank line.
    ''' </summary>
    Private Function csvLoadTypeString() As String
        Dim loadString As String = ""
        Select Case engineData.loadType
            Case LOAD_TYPE_TPS
                loadString = LOAD_TYPE_TPS_STRING
            Case LOAD_TYPE_MAP

                ' systemPressureType selects the MAP units.
                If (engineData.systemPressureType = 0) Then
                    loadString = LOAD_TYPE_MAP_PSI_STRING
                Else
                    loadString = LOAD_TYPE_MAP_KPA_STRING
                End If
            Case LOAD_TYPE_MAF
                loadString = LOAD_TYPE_MAF_STRING
            Case Else
                ' unknown
        End Select
        Return loadString
    End Function
    Private Sub ExportFuelMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mySaveFileDialog As New SaveFileDialog
        Dim fileName As String

        ' Chosing the directory for CSV files is not remembered
        mySaveFileDialog.InitialDirectory = directoryForCsv
        mySaveFileDialog.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"
        mySaveFileDialog.AddExtension = True

        ' Apply button not supported - vista only control
        If (mySaveFileDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK) Then
            fileName = mySaveFileDialog.FileName
            ' Resave the file to the directory for CSV - if canceled then this isn't executed and the original holds 
            directoryForCsv = Path.GetDirectoryName(fileName)
            ' Passes table code 1 to the export routine.
            ExportDataToCsvFile(fileName, 1)
        End If
    End Sub
    Private Sub ExportIgnitionMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportIgnitionMenu.Click
        Dim mySaveFileDialog As New SaveFileDialog
        Dim fileName As String

        ' Chosing the directory for CSV files is not remembered
        mySaveFileDialog.InitialDirectory = directoryForCsv
        mySaveFileDialog.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"
        mySaveFileDialog.AddExtension = True

        ' Apply button not supported - vista only control
        If (mySaveFileDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK) Then
            fileName = mySaveFileDialog.FileName
            ' Resave the file to the directory for CSV - if canceled then this isn't executed and the original holds 
            directoryForCsv = Path.GetDirectoryName(fileName)
            ' Passes table code 2, which writes the ignition table.
            ExportDataToCsvFile(fileName, 2)
        End If
    End Sub
    Private Sub ExportDesiredLambdaMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mySaveFileDialog As New SaveFileDialog
        Dim fileName As String

        ' Chosing the directory for CSV files is not remembered
        mySaveFileDialog.InitialDirectory = directoryForCsv
        mySaveFileDialog.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"
        mySaveFileDialog.AddExtension = True

        ' Apply button not supported - vista only control
        If (mySaveFileDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK) Then
            fileName = mySaveFileDialog.FileName
            ' Resave the file to the directory for CSV - if canceled then this isn't executed and the original holds 
            directoryForCsv = Path.GetDirectoryName(fileName)
            ' Passes table code 3 to the export routine.
            ExportDataToCsvFile(fileName, 3)
        End If
    End Sub
    Private Sub ImportFuelMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myOpenFileDialog As New OpenFileDialog
        Dim fileName As String

        ' Chosing the directory for CSV files is not remembered
        myOpenFileDialog.InitialDirectory = directoryForCsv
        myOpenFileDialog.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"

        If (myOpenFileDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK) Then
            fileName = myOpenFileDialog.FileName
            ' Resave the file to the directory for CSV - if canceled then this isn't executed and the original holds 
            directoryForCsv = Path.GetDirectoryName(fileName)
            ' Passes table code 1 to the import routine.
            ImportDataFromCsvFile(fileName, 1)
        End If
    End Sub
    Private Sub ImportIgnitionMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportIgnitionMenu.Click
        Dim myOpenFileDialog As New OpenFileDialog
        Dim fileName As String

        ' Chosing the directory for CSV files is not remembered
        myOpenFileDialog.InitialDirectory = directoryForCsv
        myOpenFileDialog.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"

        If (myOpenFileDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK) Then
            fileName = myOpenFileDialog.FileName
            ' Resave the file to the directory for CSV - if canceled then this isn't executed and the original holds 
            directoryForCsv = Path.GetDirectoryName(fileName)
            ' Passes table code 2 to the import routine.
            ImportDataFromCsvFile(fileName, 2)
        End If
    End Sub
    Private Sub ImportDesiredLambdaMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myOpenFileDialog As New OpenFileDialog
        Dim fileName As String

        ' Chosing the directory for CSV files is not remembered
        myOpenFileDialog.InitialDirectory = directoryForCsv
        myOpenFileDialog.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"

        If (myOpenFileDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK) Then
            fileName = myOpenFileDialog.FileName
            ' Resave the file to the directory for CSV - if canceled then this isn't executed and the original holds 
            directoryForCsv = Path.GetDirectoryName(fileName)
            ' Passes table code 3 to the import routine.
            ImportDataFromCsvFile(fileName, 3)
        End If
    End Sub
End Class
