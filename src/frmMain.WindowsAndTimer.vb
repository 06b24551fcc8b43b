' Manages the main window's child forms, its toolbar grid edits and the periodic timer that keeps
' them fed with live data from the ECU. SetupForms attaches most forms to this window as hidden
' MDI children, and the Open* methods later set one up and raise it. Timer1_Tick polls the ECU
' each tick and falls back to a hello check when a read fails. It then calls updateWindows, which
' refreshes visible windows on a five-tick rotation driven by Timer1Count. The shared ecuOnline
' flag gates polling and is cleared on reboot or lost contact; both find-ECU menus set it and
' rebuild all windows on success.
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    '-----------------GLOBAL VALUES STORED IN THIS FROM---------------------------------------------------------------------

    Public Sub Open3dLambdaDesiredPlot()
        ' Each Open* method below follows the same pattern: let the form prepare itself through
        ' SetupWindow, then raise it above its siblings. The 3D lambda plots are not MDI children,
        ' so they are also given this window as Owner, which keeps them above it and minimises
        ' them with it; TopMost is cleared so they do not float over other applications.
        frmGlobal.frm3DLambdaDesired.SetupWindow()
        frmGlobal.frm3DLambdaDesired.BringToFront()
        frmGlobal.frm3DLambdaDesired.Owner = Me
        frmGlobal.frm3DLambdaDesired.TopMost = False
    End Sub

    Public Sub Open3dLambdaCorrectionPlot()
        frmGlobal.frm3DLambdaCorrection.SetupWindow()
        frmGlobal.frm3DLambdaCorrection.BringToFront()
        frmGlobal.frm3DLambdaCorrection.Owner = Me
        frmGlobal.frm3DLambdaCorrection.TopMost = False
    End Sub

    Public Sub OpenOutputDiagnostics()
        ' Same prepare-then-raise pattern as above; this form is an MDI child attached in
        ' SetupForms.
        frmOutputDiagnostics.SetupWindow()
        frmOutputDiagnostics.BringToFront()
    End Sub

    Public Sub openDigitalNames()
        frmDigitalNames.SetupWindow()
        frmDigitalNames.BringToFront()
    End Sub

    Private Sub menuDigitalNames_Click(sender As Object, e As EventArgs) Handles menuDigitalNames.Click
        openDigitalNames()
    End Sub

    Public Sub OpenDigitalInputModify()
        frmDigitalInputModify.SetupWindow()
        frmDigitalInputModify.BringToFront()
    End Sub

    Public Sub OpenDigitalInput()
        frmDigitalInput.SetupWindow()
        frmDigitalInput.BringToFront()
    End Sub

    Public Sub openRelayControl()
        frmRelay.SetupWindow()
        frmRelay.BringToFront()
    End Sub
    Private Sub menuRelayOutputs_Click(sender As Object, e As EventArgs) Handles menuRelayOutputs.Click
        openRelayControl()
    End Sub

    Public Sub openDigitalOutput()            'Opens DigitalOutput Form
        frmOutput.SetupWindow()
        frmOutput.BringToFront()
    End Sub

    Public Sub OpenStatus()
        frmStatus.SetupWindow()
        frmStatus.BringToFront()
    End Sub

    Public Sub OpenStatus1()
        frmStatus1.SetupWindow()
        frmStatus1.BringToFront()
    End Sub

    Public Sub OpenDataAcquisition()
        frmDataAcqSetup.SetupWindow()
        frmDataAcqSetup.BringToFront()
    End Sub

    Public Sub OpenDataAcquisitionSetup()
        frmSetupUserData.SetupWindow()
        frmSetupUserData.BringToFront()
    End Sub

    Public Sub OpenInputDiagnostics()
        frmInputDiagnostics.SetupWindow()
        frmInputDiagnostics.BringToFront()
    End Sub

    Public Sub openStart()
        frmStart.SetupWindow()
        frmStart.BringToFront()
    End Sub

    'Subroutine to OpenRealtime datadisplay
    Public Sub OpenRealTimePlot()
        frmRealTimePlot.SetupWindow()
        frmRealTimePlot.BringToFront()
    End Sub

    Sub OpenEthernetSetup()   'Opens Ethernet Setup Form
        frmEthernetSetup.SetupWindow()
        frmEthernetSetup.BringToFront()
    End Sub

    Public Sub OpenBrowserHelpFile()
        Try
            ' Starting a document path lets the shell open it in whatever program is registered
            ' for that file type. The path is built from the startup directory, so the file must
            ' sit next to the executable.
            Process.Start(startUpDirectory & "\" & HELP_FILE_NAME_PDF)
        Catch ex As Exception
            ' Any failure, such as a missing file or no registered viewer, is reported with the
            ' exception text instead of being thrown to the caller.
            myMsgBox("Can't load Help File!" & vbNewLine & vbNewLine & ex.Message, myMsgBoxType.Ok, False)
        End Try
    End Sub

    Public Sub OpenBrowserWireDiagram()
        Try
            Process.Start(startUpDirectory & "\" & HELP_FILE_WIRE_DIAGRAM)
        Catch ex As Exception
            myMsgBox("Can't load Wiring Diagram!" & vbNewLine & vbNewLine & ex.Message, myMsgBoxType.Ok, False)
        End Try
    End Sub

    Private Sub ToolStripMultButton_Click(sender As Object, e As EventArgs) Handles ToolStripMultButton.Click
        ' The toolbar buttons share AddMultiply and pass an operation code: 1 add, 2 subtract, 3
        ' multiply, 4 divide.
        AddMultiply(3)
    End Sub

    Private Sub ToolStripDivideButton_Click(sender As Object, e As EventArgs) Handles ToolStripDivideButton.Click
        AddMultiply(4)
    End Sub

    Private Sub ToolStripSubButton_Click(sender As Object, e As EventArgs) Handles ToolStripSubButton.Click
        AddMultiply(2)
    End Sub

    Private Sub ToolStripMenuAdd_Click(sender As Object, e As EventArgs) Handles ToolStripAddButton.Click
        AddMultiply(1)
    End Sub

    ''' <summary>
    ''' Turns the operation code and the toolbar text into one (add, multiply) pair, and applies it
    ''' to the focused grid window. Add and subtract read the add/sub box and keep multiply at 1.
    ''' Multiply and divide read the mult/div box and keep add at 0. For example, divide with "4"
    ''' gives multiply 0.25 and add 0; subtract with "2.5" gives add -2.5 and multiply 1.
    ''' </summary>
    Public Sub AddMultiply(index As Integer)
        Dim add As Single
        Dim multiply As Single
        If index = 1 Or index = 2 Then
            multiply = 1
            Try
                ' CSng parses with the current culture; text that cannot be parsed makes the add
                ' 0, so the edit leaves values unchanged.
                add = CSng(ToolStripAddSubText.Text)
            Catch
                add = 0
            End Try
        End If

        If index = 3 Or index = 4 Then
            add = 0
            Try
                ' Unparseable text falls back to a factor of 1, again a no-op edit.
                multiply = CSng(ToolStripMultDivideText.Text)
            Catch
                multiply = 1
            End Try
        End If
        Select Case index
            Case 1 'add
            Case 2 'sub
                add = -add
            Case 3 'mult
            Case 4 'div
                Try
                    ' A divisor of 0 is replaced by a factor of 1, so dividing by zero leaves the
                    ' grid unchanged instead of producing infinity.
                    If multiply = 0 Then
                        multiply = 1
                    Else
                        multiply = 1.0 / multiply
                    End If
                Catch
                    multiply = 1
                End Try
            Case Else
                MsgBox("Unknown AddMultiplyIndex")
        End Select

        ' windowWithFocus picks the target: 2 is the ignition grid and 15 is the tables form. Any
        ' value not handled reports that nothing is selected.
        Select Case windowWithFocus
            Case 2
                frmIgnitionGrid.ModifyGrid(add, multiply)
            Case 9
            Case 15
                frmTables.ModifyGrid(add, multiply)
            Case Else
                myMsgBox("Nothing Selected!", myMsgBoxType.Critical, False)
        End Select
    End Sub

    Private Sub ToolStripSmoothButton_Click(sender As Object, e As EventArgs) Handles ToolStripSmoothButton.Click
        Smooth()
    End Sub

    Public Sub Smooth()
        ' Uses the same windowWithFocus codes as AddMultiply to decide which grid is smoothed.
        Select Case windowWithFocus
            Case 2
                frmIgnitionGrid.smooth()
            Case 9
            Case 15
                frmTables.Smooth()
            Case Else
                myMsgBox("Nothing Selected to Smooth!", myMsgBoxType.Critical, False)
        End Select
    End Sub

    ''' <summary>
    ''' Makes the forms children of this MDI window and hides them until an Open* method shows one.
    ''' The 3D plot forms and frm3dGraph are only hidden and stay top-level windows. The loops cover
    ''' every element of frmUserArray and frmCompArray, so those arrays must be fully filled before
    ''' this runs.
    ''' </summary>
    Public Sub SetupForms()
        Dim i As Integer
        frmIgnitionGrid.MdiParent = Me
        frmIgnitionGrid.Visible = False

        frmDataAcqSetup.MdiParent = Me
        frmDataAcqSetup.Visible = False

        frmData.MdiParent = Me
        ' The data and setup windows take their captions from shared labels at this point.
        frmData.Text = dataWindowLabel
        frmData.Visible = False

        frmSetup.MdiParent = Me
        frmSetup.Text = setupWindowLabel
        frmSetup.Visible = False

        frm3DFuelPlot.Visible = False
        frm3DIgnitionPlot.Visible = False

        frmOutputDiagnostics.MdiParent = Me
        frmOutputDiagnostics.Visible = False


        frmTriggerDiagnostics.MdiParent = Me
        frmTriggerDiagnostics.Visible = False

        frmCanBus.MdiParent = Me
        frmCanBus.Visible = False

        frmCylinderIgnition.MdiParent = Me
        frmCylinderIgnition.Visible = False


        For i = 0 To UBound(frmUserArray)
            frmUserArray(i).MdiParent = Me
            frmUserArray(i).Visible = False
        Next i

        frmAnalog1.MdiParent = Me
        frmAnalog1.Visible = False

        frmDigitalInput.MdiParent = Me
        frmDigitalInput.Visible = False


        frmOutput.MdiParent = Me
        frmOutput.Visible = False

        frmIgnitionFactors.MdiParent = Me
        frmIgnitionFactors.Visible = False

        frmStatus.MdiParent = Me
        frmStatus.Visible = False

        frmStatus1.MdiParent = Me
        frmStatus1.Visible = False

        frmDigitalInputModify.MdiParent = Me
        frmDigitalInputModify.Visible = False


        frmSystemColors.MdiParent = Me
        frmSystemColors.Visible = False

        frmSetupUserData.MdiParent = Me
        frmSetupUserData.Visible = False

        frmInputDiagnostics.MdiParent = Me
        frmInputDiagnostics.Visible = False


        frmStart.MdiParent = Me
        frmStart.Visible = False

        frmRealTimePlot.MdiParent = Me
        frmRealTimePlot.Visible = False

        frm3DLambdaCorrection.Visible = False
        frm3DLambdaDesired.Visible = False

        frmSensor.MdiParent = Me
        frmSensor.Visible = False

        frmDataUser.MdiParent = Me
        frmDataUser.Visible = False

        frmChargeTime.MdiParent = Me
        frmChargeTime.Visible = False


        For i = 0 To UBound(frmCompArray)
            frmCompArray(i).MdiParent = Me
            frmCompArray(i).Visible = False
        Next i


        frmConfig.MdiParent = Me
        frmConfig.Visible = False

        frmNotes.MdiParent = Me
        frmNotes.Visible = False

        frmExtra.MdiParent = Me
        frmExtra.Visible = False

        frm3dGraph.Visible = False

        frmEthernetSetup.MdiParent = Me
        frmEthernetSetup.Visible = False

        frmDigitalNames.MdiParent = Me
        frmDigitalNames.Visible = False

        frmDisplayArray(0).MdiParent = Me
        frmDisplayArray(0).Visible = False

        frmDisplayArray(1).MdiParent = Me
        frmDisplayArray(1).Visible = False

        frmDisplayArray(2).MdiParent = Me
        frmDisplayArray(2).Visible = False

        frmSlider.MdiParent = Me
        frmSlider.Visible = False


        frmCompare.MdiParent = Me
        frmCompare.Visible = False

        frmRelay.MdiParent = Me
        frmRelay.Visible = False

        frmPinout.MdiParent = Me
        frmPinout.Visible = False

        frmLight.MdiParent = Me
        frmLight.Visible = False

    End Sub


    Private Sub menuFindEcuQuick_Click(sender As Object, e As EventArgs) Handles menuFindEcuQuick.Click
        ' The quick search result becomes the global online flag, so a failed search also marks
        ' the ECU offline. All windows are rebuilt only after a successful connect.
        ecuOnline = FindEcuQuick(True)

        If (ecuOnline = True) Then
            SetupAllWindows()
        End If
    End Sub

    Private Sub ToolStripMenuFindEcu_Click(sender As Object, e As EventArgs) Handles MenuFindEcu.Click
        ' Same as the quick search, but uses the full FindEcu routine.
        ecuOnline = FindEcu(True)

        If (ecuOnline = True) Then
            SetupAllWindows()
        End If
    End Sub

    Private Sub updateAnimation()
        ' Steps the status-strip icon through image indexes 11 down to 0 and then wraps back to
        ' 11. The image list therefore needs at least twelve images; the icon moves only on ticks
        ' with a good read.
        ToolStripLabel1.Image = myImageList.Images(animationLoopCounter)
        If (animationLoopCounter = 0) Then
            animationLoopCounter = 11
        Else
            animationLoopCounter = animationLoopCounter - 1
        End If
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim myMsgResult As myMsgBoxAnswer

        ' The whole tick is skipped while waitingOnRealTimeDataFlag is set, so no new poll starts
        ' and the window rotation does not advance.
        If (waitingOnRealTimeDataFlag = True) Then
            Exit Sub
        End If

        ' Timer1Count cycles 0 to 4 and selects which group of windows updateWindows refreshes.
        ' Each group is therefore refreshed once every five ticks.
        Timer1Count = Timer1Count + 1             'increment counter
        If (Timer1Count = 5) Then      'overflow
            Timer1Count = 0
        End If

        ' Defaults to No so that a reconnect is attempted only when the user answers Yes to the
        ' connection-lost prompt in this tick.
        myMsgResult = myMsgBoxAnswer.No

        ' Polling happens only while the ECU is online and no code update is in progress;
        ' otherwise the tick just refreshes windows for offline mode.
        If (ecuOnline = True And ecuUpdateCodeFlag = False) Then  'ECU is online

            Dim result As Boolean

            result = ReadRealTimeData()

            If (frmTriggerDiagnostics.Visible) Then
                ' Gives the trigger diagnostics window a chance to react to the fresh data,
                ' whether or not the read succeeded.
                frmTriggerDiagnostics.checkForAutoStart()
            End If

            If (result = True) Then

                'It is essential that read event counters happens 
                'before any Class II network members update real time 
                'class II network slaves are driven by real time data 
                'while the event counters track overruns

                If Not frmTriggerDiagnostics.Visible Then       'its not open
                    result = ReadEventCounters()                'read the event counter
                Else
                    ' With trigger diagnostics open, event counters are read only when armedType
                    ' is 0.
                    If frmTriggerDiagnostics.armedType = 0 Then
                        result = ReadEventCounters()            'if open, must be an ignition gated sequential, so we can read event counters
                    End If
                End If

                updateAnimation()
                UpdateStatusBar()

                ' When bit value 4 of systemStatus1 is set, the ignition and swapped arrays are
                ' read again. The grid is reloaded only if it is showing.
                If (realTimeData.systemStatus1 And 4) = 4 Then
                    ReadIgnitionArray()
                    ReadSwappedArrays()
                    If (frmIgnitionGrid.Visible = True) Then frmIgnitionGrid.LoadData()
                End If

                'update display
                If (frmRealTimePlot.Visible = True) Then frmRealTimePlot.updateRealTimeData()

                ' If bit value 1 of systemStatus1 is clear, the ECU is treated as rebooted. It is
                ' marked offline so later ticks stop polling, and the status bar shows this before
                ' the alert appears.
                If (realTimeData.systemStatus1 And 1) = 0 Then 'Sim mode!
                    ecuOnline = False 'no longer logging!
                    UpdateStatusBar()
                    myMsgBox("ReBoot Detected", myMsgBoxType.Critical, False)
                End If

                updateWindows()

            Else 'Some kind of error with reading real time data (an error, timeout or CRC error)
                ' After a failed read, a hello exchange tells a dropped frame apart from a lost
                ' ECU. A decoded value of 1 means the ECU answered, so only the missed-frame
                ' counter grows. Any other value marks the ECU offline, plays a sound and asks
                ' whether to reconnect.
                SendHello()
                Dim goodPoll As Byte
                goodPoll = DecodeHello()

                'A good Hello was responed, the ECU is there...
                'Going from live data that doesn't check the CRC to hello that does, we will miss a frame here...
                If goodPoll = 1 Then
                    frameMissedCount += 1
                    UpdateStatusBar()
                Else
                    ecuOnline = False 'no longer logging!
                    UpdateStatusBar()
                    Media.SystemSounds.Asterisk.Play()
                    myMsgResult = myMsgBox("ECU Connection Lost!" & vbNewLine & " Try to Reconnect?", myMsgBoxType.YesNo, False)
                End If
            End If
        End If

        ' Offline windows still get their rotation refresh, including just after the ECU was
        ' marked offline in this tick.
        If (ecuOnline = False) Then
            updateWindows()       'update display for the offline mode now.
        End If


        If (myMsgResult = myMsgBoxAnswer.Yes) Then   'user wishes to try to reconnect
            ' A Yes answer tries only the quick search; a failure leaves ecuOnline False, and the
            ' user can then run the full search from the menu.
            ecuOnline = FindEcuQuick(True)

            If (ecuOnline = True) Then  'user can try a regular FindEcu if that fails
                SetupAllWindows()
            End If
        End If
    End Sub ' timer


    'This function does the updating for ALL windows count is simply the loop counter to select operations
    Public Sub updateWindows()
        ' Reads tracer data and moves the grid cursor on every call when the ignition grid and its
        ' tracer are both enabled. Other windows are refreshed in the five-way Timer1Count
        ' rotation below.
        Dim i As Integer
        Dim configError As Boolean
        Dim refreshTracer As Boolean = True

        If (frmIgnitionGrid.Visible = True) Then    'the grid is visible
            If (frmIgnitionGrid.myFrmTracer.Enabled = True) Then   'and enabled
                If (refreshTracer) Then
                    ReadTracerData() 'read the tracer
                End If
                frmIgnitionGrid.updateCursor() 'update the grid cursor
            End If

        End If

        ' Each case updates only the visible forms in its group, so hidden windows cost nothing.
        ' With Timer1Count cycling 0 to 4, every group runs once per five timer ticks.
        Select Case Timer1Count 'refresh windows here in a rotation
            Case 0
                If (frmDataUser.Visible = True) Then frmDataUser.UpdateDataGrid()
                If (frm3DLambdaCorrection.Visible = True) Then frm3DLambdaCorrection.reDrawSurface()
                If (frm3DLambdaDesired.Visible = True) Then frm3DLambdaDesired.reDrawSurface()
                If (frmIgnitionFactors.Visible = True) Then frmIgnitionFactors.UpdateGraph()
            Case 1
                If (frmStart.Visible = True) Then frmStart.updateDisplay()
                If (frmInputDiagnostics.Visible = True) Then frmInputDiagnostics.UpdateValues()
                If (frmExtra.Visible = True) Then frmExtra.updateData()      'Update Variables in Dialog - these update as long as form Visible
                If (frmDataAcqSetup.Visible = True) Then frmDataAcqSetup.updateForm()
            Case 2
                If (frmOutputDiagnostics.Visible = True) Then frmOutputDiagnostics.setEnable()
                If (frmSensor.Visible = True) Then frmSensor.UpdateTpsVoltage()
                If (frmSetupUserData.Visible = True) Then frmSetupUserData.UpdateAnalogValues()
                If (frm3dGraph.Visible = True) Then frm3dGraph.reDrawSurface()
            Case 3
                If (frmStatus.Visible = True) Then frmStatus.UpdateValues()        'Update Variables in Dialog - these update as long as form Visible
                If (frmStatus1.Visible = True) Then frmStatus1.UpdateValues()        'Update Variables in Dialog - these update as long as form Visible
                If (frmDigitalInputModify.Visible = True) Then frmDigitalInputModify.updateGrid()
                If (frmChargeTime.Visible = True) Then frmChargeTime.updateDataGridValues()            'Update charge time values

                ' Goes through every comparison form in the array and updates the visible ones.
                For i = 0 To UBound(frmCompArray)
                    If (frmCompArray(i).Visible = True) Then frmCompArray(i).updateDataGridValues()
                Next i
            Case 4
                If (frmData.Visible = True) Then frmData.UpdateDataGrid()
                ' The grid cursor is updated here on every fifth tick, whether or not the tracer
                ' is enabled.
                If (frmIgnitionGrid.Visible = True) Then frmIgnitionGrid.updateCursor() 'update the grid cursor

                If (frm3DIgnitionPlot.Visible = True) Then frm3DIgnitionPlot.reDrawSurface()

                If (frmDisplayArray(0).Visible = True) Then frmDisplayArray(0).updateValues()
                If (frmDisplayArray(1).Visible = True) Then frmDisplayArray(1).updateValues()
                If (frmDisplayArray(2).Visible = True) Then frmDisplayArray(2).updateValues()

                ' The configuration error check runs only on the tick where Timer1Count is 4.
                configError = checkForConfigErrors()
        End Select

    End Sub

    ''' <summary>
    ''' Gives all six status labels etched left and right borders, text-only display and blank
    ''' placeholder text. Label 3 starts with red background and black text. UpdateStatusBar then
    ''' fills in the actual values.
    ''' </summary>
    Private Sub SetupStatusBar()

        'format each label
        StatusBarLabel1.BorderSides = ToolStripStatusLabelBorderSides.Left Or ToolStripStatusLabelBorderSides.Right
        StatusBarLabel1.BorderStyle = Border3DStyle.Etched
        StatusBarLabel1.DisplayStyle = ToolStripItemDisplayStyle.Text


        StatusBarLabel1.Text = "      "

        StatusBarLabel2.BorderSides = ToolStripStatusLabelBorderSides.Left Or ToolStripStatusLabelBorderSides.Right
        StatusBarLabel2.BorderStyle = Border3DStyle.Etched
        StatusBarLabel2.DisplayStyle = ToolStripItemDisplayStyle.Text
        StatusBarLabel2.Text = "      "

        StatusBarLabel3.BorderSides = ToolStripStatusLabelBorderSides.Left Or ToolStripStatusLabelBorderSides.Right
        StatusBarLabel3.BorderStyle = Border3DStyle.Etched
        StatusBarLabel3.DisplayStyle = ToolStripItemDisplayStyle.Text
        StatusBarLabel3.Text = "      "
        StatusBarLabel3.BackColor = Color.Red
        StatusBarLabel3.ForeColor = Color.Black

        StatusBarLabel4.BorderSides = ToolStripStatusLabelBorderSides.Left Or ToolStripStatusLabelBorderSides.Right
        StatusBarLabel4.BorderStyle = Border3DStyle.Etched
        StatusBarLabel4.DisplayStyle = ToolStripItemDisplayStyle.Text
        StatusBarLabel4.Text = "      "

        StatusBarLabel5.BorderSides = ToolStripStatusLabelBorderSides.Left Or ToolStripStatusLabelBorderSides.Right
        StatusBarLabel5.BorderStyle = Border3DStyle.Etched
        StatusBarLabel5.DisplayStyle = ToolStripItemDisplayStyle.Text
        StatusBarLabel5.Text = "      "

        StatusBarLabel6.BorderSides = ToolStripStatusLabelBorderSides.Left Or ToolStripStatusLabelBorderSides.Right
        StatusBarLabel6.BorderStyle = Border3DStyle.Etched
        StatusBarLabel6.DisplayStyle = ToolStripItemDisplayStyle.Text
        StatusBarLabel6.Text = "      "

        UpdateStatusBar()
    End Sub

End Class
