Public Class frmOutputDiagnostics

    '=============================================================================================================================================
    '
    ' This is the form that manually activates outputs directly through the ethernet communications.
    '
    '=============================================================================================================================================

    Private windowNumber As Integer                                                 ' which window # is this
    ''' <summary>
    ''' Only repeatCheckBoxCheckChanged, fixedCheckBoxCheckChanged and fixedTextLostFocus test this
    ''' flag. digitalOutputCheckedChanged runs whether it is set or not.
    ''' </summary>
    Private setupFlag As Boolean                                                    ' this should be set during setup to lockout events from occuring while we set something accidentally
    ''' <summary>
    ''' In setEnable, flag1 and BackColor1 drive the Fire button, while flag2, BackColor2 and text
    ''' drive the Disable/Enable button. isAvalible gates both.
    ''' </summary>
    Private Structure myButtonStruct                                                ' use to pass to the setEnable() routine to tell how to update the buttons.
        Dim isAvalible As Boolean                                                   ' this control is to be turned off all togather.
        Dim flag1 As Boolean                                                        ' generic flag 1 usage depends on button.
        Dim BackColor1 As System.Drawing.Color                                      ' back color for button #1 depends on button
        Dim flag2 As Boolean                                                        ' generic flag 2 usage depends on button
        Dim BackColor2 As System.Drawing.Color                                      ' back color for button #2 depends on button.
        Dim text As String                                                          ' text to display on the button if there is more than 1 state.
    End Structure

    ''' <summary>
    ''' Four coils, index 0 to 3; button x fires coil x+1 with mask 2^x.
    ''' </summary>
    Public coilButton(3) As System.Windows.Forms.Button                             ' These control the coil firings
    Public disableCoilButton(3) As System.Windows.Forms.Button
    Public myLabel As System.Windows.Forms.Label

    ''' <summary>
    ''' One relay output. The arrays are sized 0, and loops bounded by engineData arrays rely on
    ''' that.
    ''' </summary>
    Public digitalOutputbutton(0) As System.Windows.Forms.Button                    ' And the digital output firings
    Public digitalOutputCheck(0) As System.Windows.Forms.CheckBox                   ' This is a check box to indicate if the output is to be kept on all the time.

    ''' <summary>
    ''' Frame 0 (Injectors) gets no controls and is hidden in SetupWindow. Frame 1 holds the coils
    ''' and frame 2 the relay outputs.
    ''' </summary>
    Public myFrame(2) As MyFrameBox
    Public myButtonColor As Color                                                   ' default button color (control color)

    ''' <summary>
    ''' eventChannel is 1-based, and eventBitMask is the mask that was sent.
    ''' </summary>
    Public eventType As Byte                                                           ' used for window to screen communications (this is the type of event that was fired)
    Public eventChannel As Byte                                                        ' (this is the channel that corresponds to the index)
    Public eventBitMask As Byte                                                        ' (this is the bit mask from the type/channel that was fired.
    Public Const EVENT_TYPE_NONE As Integer = 0                                     ' types of events that can be fired (None)
    Public Const EVENT_TYPE_FIRE_COIL As Integer = 1                                ' fire coil type
    Public Const EVENT_TYPE_OPEN_INJECTOR As Integer = 2                            ' fire injector type
    Public Const EVENT_TYPE_FIRE_DIGITAL As Integer = 3                             ' fire digital output type


    ''' <summary>
    ''' Enable follows the check box. Running is set by the first output click after enabling and
    ''' cleared by clicking the same button again.
    ''' </summary>
    Public repeatModeRunningFlag As Boolean                                         ' Port from ECM28
    Public repeatModeEnableFlag As Boolean                                          ' Port from ECM28
    Public repeatCheckBox As System.Windows.Forms.CheckBox                          ' Port from ECM28
    Public repeatTask As Byte                                                       ' Port from ECM28    ' which task are we doing?
    Public repeatChannel As Byte                                                       ' Port from ECM28    ' which channel are we on?
    Public repeatLabel As Label                                                     ' Port from ECM28
    ''' <summary>
    ''' These hold the last clicked button per output type. -1 means the last click was of another
    ''' type or repeat was reset.
    ''' </summary>
    Public doSaveIndex As Integer
    Public coilSaveIndex As Integer
    Public injectorSaveIndex As Integer
    Public fixedCheckBox As CheckBox                                                ' This is for a fixed advance angle to be applied.
    Public fixedText As MyTextBox                                                   ' Demand edit for the fixed angle.
    Public onTimeCombo As MyComboBox
    Public onTimeLabel As System.Windows.Forms.Label
    '=====================================================================================================
    '=====================================================================================================
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        Me.Text = "Output Diagnostics"
        windowNumber = frmOutputDiagnosticsWindowNumber                                    ' the window number for this window
        myButtonColor = System.Drawing.SystemColors.Control                         ' the default button color
        DoubleBuffered = True                                                       ' prevent screen flicker

        ' Timer2 is the 1000 ms repeat delay. It is one-shot: its own tick turns it off.
        Timer2.Enabled = False
        Timer2.Interval = 1000

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        '*************************************************************************************************
        frmGlobal.windowWithFocus = frmOutputDiagnosticsWindowNumber
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        '*************************************************************************************************
        ' Don't make these windows the last one with focus.
        '-------------------------------------------------------------------------------------------------
        frmGlobal.windowWithFocus = 0

        ' Repeat mode runs only while this window is active; leaving it unchecks the box and stops
        ' the repeat.
        repeatCheckBox.Checked = False
        resetRepeatMode()
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '**********************************************************************************************
        If e.CloseReason = CloseReason.UserClosing Then
            ' Only a user close clears Open; other close reasons leave it set.
            frmGlobal.saveWindow(windowNumber).Open = False                         ' flag that it isn't open anymore
        End If

        frmGlobal.saveWindow(windowNumber).windowState = CInt(Me.WindowState)       ' save the current window state.

        ' With the override set, the close is cancelled and the form only hidden, so SetupWindow
        ' shows the same instance again.
        If frmGlobal.overrideDisposeFlag Then                                       ' override in effect?
            e.Cancel = True                                                         ' don't allow it to close ever!
            Me.Visible = False                                                      ' and can't see it!
        End If
        ' This runs even when the close was cancelled, so hiding the window also clears the
        ' disables and stops both timers. Mono also raises this event, when the main window
        ' closes, for a window never shown, whose controls Load has not built yet.
        If repeatCheckBox IsNot Nothing Then ResetDisables()
        ' fireDigital sets the wait cursor and only turnAllOff resets it. ResetDisables stops
        ' Timer1, so turnAllOff will not run, and the cursor is reset here instead.
        frmMain.Cursor = Cursors.Default
    End Sub

    '==========================================================================================================
    Public Sub ResetDisables()
        '==========================================================================================================
        Dim changes As Boolean
        Dim x As Integer
        Dim thisCheck As System.Windows.Forms.CheckBox

        changes = False

        If frmGlobal.diagnosticDisableCoil <> 0 Then                                '/* any disables of coils? */
            frmGlobal.diagnosticDisableCoil = 0                                     ' /* disable coil resets here. */
            changes = True
        End If
        If frmGlobal.diagnosticDisableInjector <> 0 Then                            ' /* any disables of injector? */
            frmGlobal.diagnosticDisableInjector = 0                                 ' /* disable injector resets here. */
            changes = True
        End If
        If frmGlobal.diagnosticFixedAdvanceEnable <> 0 Then                         ' was this enabled?
            frmGlobal.diagnosticFixedAdvanceEnable = 0                              ' disable it now.
            ' With setupFlag False this raises fixedCheckBoxCheckChanged, which sends its own
            ' write with the fixed angle off.
            fixedCheckBox.Checked = False
            changes = True
        End If
        setupFlag = False
        For x = 0 To UBound(digitalOutputCheck, 1)                                  ' this needs to be reset and flag any changes
            thisCheck = digitalOutputCheck(x)
            If thisCheck.Checked Then
                ' Unchecking raises digitalOutputCheckedChanged, which calls fireDigital and
                ' starts Timer1 with a 1 ms interval. The Timer1.Enabled = False further down
                ' stops that timer.
                thisCheck.Checked = False
                digitalOutputbutton(x).BackColor = myButtonColor
                changes = True
            End If
        Next
        ' after all that's been said and done, if there have been changes then send out the digital output control byte.

        ' this is the digital output to fire this output with overcurrent override. (/* send this out on a regular basis. */ old code.)
        frmGlobal.diagnosticFireDigitalOverride = 0

        ' Clearing diagnosticFireDigitalOverride above does not count as a change. When nothing
        ' else changed, it goes out only with the next write.
        If changes Then                                                             ' actually change anything?
            frmEthernet.WriteDiagnosticOutputs()                                    ' then send them.
        End If
        Timer1.Enabled = False
        Timer2.Enabled = False
        resetRepeatMode()

    End Sub
    '=========================================================================================================
    Public Sub SetupWindow()
        '=========================================================================================================
        ' This routine is similar to the main form open.
        '---------------------------------------------------------------------------------------------------------

        frmGlobal.saveWindow(windowNumber).Open = True

        ' The saved position is applied only in the normal state. The saved width and height are
        ' not used; the client area is always 500 by 390.
        If Me.WindowState = FormWindowState.Normal Then                             ' is the window in a normal state
            Me.Top = frmGlobal.saveWindow(windowNumber).top                         ' restore the window's position as was last saved
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New Point(500, 390)                                     ' and size
        End If

        Me.WindowState = CType(frmGlobal.saveWindow(windowNumber).windowState, FormWindowState)      ' set the last window state

        ' The first showing raises Load, which builds every control in SetupButtons. ResetDisables
        ' and myFrame(0) below use those controls, so this line must come before them.
        Me.Visible = True                                                           ' let it be seen.
        ResetDisables()
        myFrame(0).Visible = False
    End Sub

    Public Sub SaveFormPosition()
        ' Minimized or maximized bounds are skipped so they do not replace the normal-state
        ' position.
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frmOutputDiagnostics_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '********************************************************************************************************
        ' build all the dynamic controls of this window while in setup mode
        '---------------------------------------------------------------------------------------------------------


        setupFlag = True                                                            ' flag that this is setup mode
        ' setupFlag is True around SetupButtons, so handlers that test it ignore check states set
        ' while building.
        SetupButtons()
        setupFlag = False                                                           ' no longer setup mode.

    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        '********************************************************************************************************
        ' on a resize or change in window state make sure we save the size/position of this window before saving all windows to the registry
        '---------------------------------------------------------------------------------------------------------

        SaveFormPosition()                                                          ' save the position and size of this form if necessary.
        Me.Refresh()

    End Sub
    '=================================================================================================================
    Public Sub updateButtonLabels()
        '==================================================================================================================
        Dim x As Integer
        Dim dummy As String
        Dim but As Button
        '-----------------------------------------------------------------
        x = 0
        ' Only relay output 0 gets a label here.
        but = digitalOutputbutton(x)

        Select Case frmGlobal.engineData.relayType


            Case RELAY_TYPE_NONE
                dummy = "(Not Used)"
            Case RELAY_TYPE_FUEL_PUMP
                dummy = "(Fuel Pump)"
            Case RELAY_TYPE_INFO_LIGHT
                dummy = "(Info Light)"
            Case RELAY_TYPE_FAN
                dummy = "(Fan)"
            Case Else
                dummy = "(unknown)"
        End Select
        but.Text = "Turn On/Off" & vbCrLf & dummy
        but.TextAlign = ContentAlignment.MiddleCenter

    End Sub
    Private Sub SetupButtons()
        '
        ' used to setup the buttons for the first time
        '
        Dim myButtonHeight As Integer                                               ' button height
        Dim x As Integer
        '------------------------------------------------------------------------------------------------------
        myButtonHeight = 45

        '*************************************************************************************************
        ' create the repeat button with the timer controls to turn it on/off
        '-------------------------------------------------------------------------------------------------

        repeatCheckBox = New CheckBox
        With repeatCheckBox
            Me.Controls.Add(repeatCheckBox)
            .Location = New Point(10, 10)                                           ' put it in the top left corner
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .AutoSize = True                                                        ' Make sure its autosized!
            .Checked = False                                                        '
            ' This stays disabled until setEnable finds rpm.cal at 10 or less.
            .Enabled = False
        End With

        ' AddHandler is used here to add a dynamicly generated event
        ' Right click "Insert snippet....Handling, add event handler."
        ' It actually puts in generic (empty)code to handle the event.
        ' You can then put what you want the event handler to do in that code.
        AddHandler repeatCheckBox.CheckedChanged, AddressOf repeatCheckBoxCheckChanged

        repeatLabel = New Label()
        Me.Controls.Add(repeatLabel)
        With repeatLabel
            .AutoSize = True
            .Text = "Repeat Mode"                                                       ' default is disabled
            .Font = New Font("Arial", frmGlobal.fontSize12, FontStyle.Bold)
            .BackColor = System.Drawing.Color.Lime
            .Location = New Point(CInt(Me.ClientSize.Width / 2 - .Width / 2), Me.ClientSize.Height - .Height)
            .Visible = False
        End With

        '*****************************************************************************************************
        ' Finally define three group boxes to capture logical parts of the data for different values.
        '---------------------------------------------------------------------------------------------------------
        For x = 0 To UBound(myFrame, 1)
            myFrame(x) = New MyFrameBox()
            Me.Controls.Add(myFrame(x))
        Next
        myFrame(1).Location = New Point(10, repeatCheckBox.Bottom + 10)
        myFrame(1).Size = New Point(230, 255)                                                                           ' Size it to be as big as it will fit!
        myFrame(2).Location = New Point(myFrame(1).Left + myFrame(1).Width + 10, myFrame(1).Top)
        myFrame(2).Size = New Point(230, 130)
        '------------------------------------------------------------
        onTimeLabel = New Label()
        myFrame(2).Controls.Add(onTimeLabel)
        With onTimeLabel
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Text = "On Time (seconds)"
            .Location = New Point(10, 20)
        End With
        onTimeCombo = New MyComboBox()                                                                                  ' timeCombo

        '------------------------------------------------------------------------------------------------------------------------
        myFrame(2).Controls.Add(onTimeCombo)
        With onTimeCombo
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Width = myFrame(2).Width - 20
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            ' Items are 1 to 10 in order. fireDigital reads SelectedIndex, not the item, so index
            ' i must stay i+1 seconds.
            For x = 0 To 9                                                          ' 1 second to 10 seconds.
                .Items.Add(x + 1)
            Next
            .Location = New Point(10, onTimeLabel.Bottom + 2)
        End With
        ' Index 0 is 1 second.
        onTimeCombo.SelectedIndex = 0                                               ' the default is 1.0 sec

        myFrame(0).Text = "Injectors"                                               ' putting the text into the frame.
        myFrame(1).Text = "Coils"
        myFrame(2).Text = "Relay Outputs"

        '---------------------------------------------------------------------------------------------------------
        '******************************************************************************************
        ' Finally add a legend for the red button and what it means!
        '------------------------------------------------------------------------------------------
        myLabel = New Label()
        Me.Controls.Add(myLabel)
        With myLabel
            .Location = New Point(myFrame(1).Left + 10, myFrame(1).Bottom + 8)
            .AutoSize = True
            .Text = "Yellow button means that the output is locked out due to overcurrent" + vbCrLf +
                "Reduce the amount of current in the circuit." + vbCrLf +
                "Clear the error in:" + vbCrLf +
                "Diagnostics" + vbCrLf +
                "- System Status"
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        End With
        '*******************************************************************************************************
        ' the repeat check box gets its final size and text
        '-------------------------------------------------------------------------------------------------------
        repeatCheckBox.AutoSize = False
        repeatCheckBox.Width = 200
        repeatCheckBox.Text = "Repeat Mode (once a second)"
        '------------------------------------------------------------------------------------------------------------------------------------------

        fixedCheckBox = New CheckBox
        myFrame(1).Controls.Add(fixedCheckBox)
        With fixedCheckBox
            .AutoSize = True
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Text = "Enable fixed ignition" & vbCrLf & "angle (DBTDC)"
            .Checked = False
            .Location = New Point(10, 15)
        End With

        AddHandler fixedCheckBox.CheckedChanged, AddressOf fixedCheckBoxCheckChanged

        fixedText = New MyTextBox
        myFrame(1).Controls.Add(fixedText)
        With fixedText
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Width = 75
            .Location = New Point(fixedCheckBox.Right + 10, fixedCheckBox.Top + 5)
            .Text = "0.0"
            .myFormat = "F1"
            .myMaxValue = 100.0
            .myMinValue = -20.0
            .TextAlign = HorizontalAlignment.Center
        End With

        ' AddHandler is used here to add a dynamicly generated event
        ' Right click "Insert snippet....Handling, add event handler."
        ' It actually puts in generic (empty)code to handle the event.

        ' You can then put what you want the event handler to do in that code.
        AddHandler fixedText.LostFocus, AddressOf fixedTextLostFocus
        '-------------------------------------------------------------------------------------------------------------------------------------
        ' Coil firing.
        For x = 0 To UBound(coilButton, 1)
            coilButton(x) = New Button()
            With coilButton(x)
                .Text = "Fire #" + CStr(x + 1)
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .TextAlign = ContentAlignment.MiddleCenter
                ' Rows step 45 px for 40 px buttons: tops are 60, 105, 150 and 195, so the last
                ' ends at 235, inside the 255 px frame.
                .Location = New Point(10, 60 + myButtonHeight * x)
                .Width = 100
                .Height = 40
                .Tag = x
                .BackColor = myButtonColor
            End With
            myFrame(1).Controls.Add(coilButton(x))
            ' AddHandler is used here to add a dynamicly generated event
            ' Right click "Insert snippet....Handling, add event handler."
            ' It actually puts in generic (empty)code to handle the event.

            ' You can then put what you want the event handler to do in that code.
            AddHandler coilButton(x).Click, AddressOf coilButtonClick


        Next x
        '
        ' Disable Coil
        '
        For x = 0 To UBound(disableCoilButton, 1)
            disableCoilButton(x) = New Button()
            With disableCoilButton(x)
                .Text = "Disable #" + CStr(x + 1)
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .TextAlign = ContentAlignment.MiddleCenter
                ' Each Disable button shares the row of its Fire button.
                .Location = New Point(120, coilButton(x).Top)
                .Width = 100
                .Height = 40
                .Tag = x
                .BackColor = myButtonColor
            End With
            myFrame(1).Controls.Add(disableCoilButton(x))
            ' AddHandler is used here to add a dynamicly generated event
            ' Right click "Insert snippet....Handling, add event handler."
            ' It actually puts in generic (empty)code to handle the event.

            ' You can then put what you want the event handler to do in that code.
            AddHandler disableCoilButton(x).Click, AddressOf disableCoilButtonClick

        Next x


        '-------------------------------------------------------------------------------------------------------
        ' Now for the digital outputs (if any)
        '--------------------------------------------------------------------------------------------------------
        For x = 0 To UBound(frmGlobal.engineData.digitalOutputType, 1)
            ' digitalOutputbutton has one slot, so the upper bound of digitalOutputType must be 0
            ' here; a higher bound raises IndexOutOfRangeException.
            digitalOutputbutton(x) = New Button
            With digitalOutputbutton(x)
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .Location = New Point(10, onTimeCombo.Bottom + 10 + myButtonHeight * x)
                .Width = 100
                .Height = 40
                .Tag = x
                .BackColor = myButtonColor
            End With
            myFrame(2).Controls.Add(digitalOutputbutton(x))
            ' AddHandler is used here to add a dynamicly generated event
            ' Right click "Insert snippet....Handling, add event handler."
            ' It actually puts in generic (empty)code to handle the event.

            ' You can then put what you want the event handler to do in that code.
            AddHandler digitalOutputbutton(x).Click, AddressOf digitalOutputButtonClick
        Next x
        '
        ' Set up the labels  for the digital outputs
        '
        ' Makes a button to present what to do for a relay board output.
        updateButtonLabels()

        '----------------------------------------------------------------------------------------------------------------
        ' Now the corresponding check boxes (if any)
        '
        For x = 0 To UBound(digitalOutputCheck, 1)
            digitalOutputCheck(x) = New CheckBox
            myFrame(2).Controls.Add(digitalOutputCheck(x))
            With digitalOutputCheck(x)
                .Tag = x
                .AutoSize = True
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .Text = "Turn on" + vbCrLf + "continuously"
                ' All check boxes sit right of button 0, with the same row offset as the buttons.
                .Location = New Point(digitalOutputbutton(0).Right + 10, onTimeCombo.Bottom + 10 + myButtonHeight * x)
                ' AddHandler is used here to add a dynamicly generated event
                ' Right click "Insert snippet....Handling, add event handler."
                ' It actually puts in generic (empty)code to handle the event.

                ' You can then put what you want the event handler to do in that code.
                AddHandler digitalOutputCheck(x).CheckedChanged, AddressOf digitalOutputCheckedChanged
            End With
        Next x

        ' This needs every button created above. It also enables the repeat box when rpm.cal is 10
        ' or less.
        setEnable()
        ' This runs while setupFlag is True, so unchecking the repeat box here is ignored by its
        ' handler.
        resetRepeatMode()
    End Sub
    '*************************************************************************
    Private Sub fireCoil(ByVal index As Integer)
        '**************************************************************************
        '
        '
        ' Make sure to save the repeat type and channel (for a timer service function
        ' to kick off the repeat.
        '--------------------------------------------------------------------------

        repeatTask = EVENT_TYPE_FIRE_COIL                                           ' /* what task are we doing? */
        repeatChannel = CByte(index)                                                                        ' /* what channel are we on? */

        Timer2.Enabled = False                                                      ' disable the 1 second timer.

        coilButton(index).BackColor = System.Drawing.Color.Lime
        ' The other fire fields are cleared so each write asks for a single output.
        frmGlobal.diagnosticFireCoil = 0                                            ' this is the desired set of coils to be fired in a power of 2 (single coil value).
        frmGlobal.diagnosticFireInjector = 0                                        ' this is the desired single injector to be fired.
        frmGlobal.diagnosticFireDigital = 0
        ' One bit per coil: index 0 to 3 gives 1, 2, 4 and 8.
        frmGlobal.diagnosticFireCoil = CByte(2 ^ index)                               ' set to turn on (fire) coil index+1 load.

        frmEthernet.WriteDiagnosticOutputs()                                        ' change all the outputs but put a 5 second override on the coil on time
        ' Also add the digital outputs to this because we can't let the computer control them down below or we get coil interference!!!
        ' Otherwise we get interference from too many things firing at once (computer to ecu glitch?)

        Timer1.Interval = 500                                                       ' this is ultimately set by the loop.

        ' Timer1 runs turnAllOff 500 ms after this write.
        Timer1.Enabled = True
        ' turnAllOff reads this to choose its overcurrent check. eventChannel is 1-based for the
        ' message, and eventBitMask is the mask tested against p2CoilStatus.
        eventType = CByte(EVENT_TYPE_FIRE_COIL)                                         ' flag this type of event
        eventChannel = CByte(index + 1)                                                         ' the channel number
        eventBitMask = frmGlobal.diagnosticFireCoil                                                   ' update the bit mask that was set above.
    End Sub
    '*************************************************************************
    Private Sub coilButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        '
        ' logic is almost exactly the same as injector button click below
        Dim index As String
        index = CStr(CType(sender, Button).Tag)
        ' The first click with repeat enabled starts repeat mode. Clicking the same button again
        ' while it runs stops repeat after this one last firing. Clicking a different button keeps
        ' repeat running and moves it to that button through repeatTask and repeatChannel.
        If repeatModeRunningFlag = False And repeatModeEnableFlag = True Then
            repeatModeRunningFlag = True
        Else
            If coilSaveIndex = CDbl(index) Then
                repeatModeRunningFlag = False
            End If
        End If
        fireCoil(CInt(index))
        ' Only the type just clicked keeps an index. The other two are set to -1, so a click of
        ' another type never matches and never stops repeat.
        coilSaveIndex = CInt(index)
        doSaveIndex = -1
        injectorSaveIndex = -1
    End Sub

    '*************************************************************************
    Private Sub fireInjector(ByVal index As Integer)
        ' set to turn on (fire) injector index+1 load.
        ' /* Use the same logic as above */
        '
        ' Make sure to save the repeat type and channel (for a timer service function
        ' to kick off the repeat.
        '--------------------------------------------------------------------------

        repeatTask = EVENT_TYPE_OPEN_INJECTOR                                           ' /* what task are we doing? */
        repeatChannel = CByte(index)                                                    ' /* what channel are we on? */

        Timer2.Enabled = False                                                      ' disable the 1 second timer.

        frmGlobal.diagnosticFireCoil = 0                                            ' this is the desired set of coils to be fired in a power of 2 (single coil value).
        frmGlobal.diagnosticFireInjector = 0                                        ' this is the desired single injector to be fired.
        frmGlobal.diagnosticFireDigital = 0

        ' This is recomputed before the write so the always-on override matches the check box.
        computeAlwaysOnOutputs()                                                    ' compute the digital outputs.
        ' Also add the digital outputs to this because we can't let the computer control them down below or we get coil interference!!!
        ' Otherwise we get interference from too many things firing at once (computer to ecu glitch?)
        frmGlobal.diagnosticFireInjector = CByte(2 ^ index)
        frmEthernet.WriteDiagnosticOutputs()                                        ' change all the outputs but put a 5 second override on the injector on time

        Timer1.Interval = 500                                                       ' this is ultimately set by the loop.

        Timer1.Enabled = True                                                       ' We time out after 1:3 seconds or about 4 revs at 800rpm

        eventType = CByte(EVENT_TYPE_OPEN_INJECTOR)                                         ' flag this type of event
        eventChannel = CByte(index + 1)                                              ' the channel number
        eventBitMask = frmGlobal.diagnosticFireInjector                                                   ' update the bit mask that was set above.
    End Sub
    '*************************************************************************
    Private Sub injectorButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        '
        ' logic is totally independent of digitalOutputButtonClick below
        ' this one is used for injectors and coils (different index on the screen)
        ' This should be made into one routine with different targets for storage
        '
        ' ***************************************************************
        '
        Dim index As String                                                      ' temp label storage.
        '------------------------
        index = CStr(CType(sender, Button).Tag)           ' get the index for the button.
        If repeatModeRunningFlag = False And repeatModeEnableFlag = True Then   ' we are going to flag the first event
            repeatModeRunningFlag = True
        Else
            ' this is the last button  to be fired so shut it off.
            If injectorSaveIndex = CDbl(index) Then
                repeatModeRunningFlag = False
            End If
        End If

        ' Repeat mode code
        fireInjector(CInt(index))                                           ' //     DIAG_FireOutput (BUTTON_index);

        injectorSaveIndex = CInt(index)                                      '/* used for repeat mode button pressing only. */
        coilSaveIndex = -1
        doSaveIndex = -1
    End Sub

    '*************************************************************************
    Private Sub fireDigital(ByVal index As Integer, Optional ByVal overrideFlag As Boolean = False)
        '*************************************************************************
        ' set to turn on (fire) digital output index+1 load.
        ' /* Use the same logic as above */
        '
        ' Make sure to save the repeat type and channel (for a timer service function
        ' to kick off the repeat.
        '--------------------------------------------------------------------------
        Dim saveColor As System.Drawing.Color
        Dim flag As Byte

        repeatTask = EVENT_TYPE_FIRE_DIGITAL                                    ' /* what task are we doing? */
        repeatChannel = CByte(index)                                                    ' /* what channel are we on? */

        flag = &H9                                                                  ' OFF Flag is 1001 off everything and digital output enabled for onboard digital outputs..

        ' Local Digital Outputs
        frmGlobal.diagnosticFireCoil = 0
        frmGlobal.diagnosticFireInjector = 0
        ' Coil and injector requests are cleared so this write asks only for the digital output.
        frmGlobal.diagnosticFireDigital = 1

        computeAlwaysOnOutputs()                                                    ' compute the digital outputs.

        saveColor = digitalOutputbutton(index).BackColor
        digitalOutputbutton(index).BackColor = System.Drawing.Color.Lime            ' indicate that this digital driver is on.
        frmMain.Cursor = Cursors.WaitCursor

        ' this is the digital output to fire this output with overcurrent override. (/* low word stores the digital output to fire. */old code)

        If overrideFlag Then
            ' The check box path uses 10 units and the 1 ms Timer1 below, so turnAllOff follows at
            ' once. The continuous state goes out through diagnosticFireDigitalOverride, set by
            ' computeAlwaysOnOutputs above.
            frmGlobal.diagnosticDigitalOutputOnTime = CUShort(10)                       ' a minimum override of 10 ticks of .1 sec (1 second or 100 ticks of 10msec)
        Else
            ' Combo index i (i+1 seconds) gives 100 + 100*i units. Timer1 uses 10 ms per unit, so
            ' index 0 is 1000 ms and index 9 is 10000 ms.
            frmGlobal.diagnosticDigitalOutputOnTime = CUShort(100 + onTimeCombo.SelectedIndex * 100)     ' forced hold timer timeout shift 8 for high byte.
        End If

        ' now tell the world the changes for this and 1 second later force an unforce and a reset of the buttons

        ' /* low byte stores the digital output to fire. */ old digital out turn on code.
        frmEthernet.WriteDiagnosticOutputs()                                        ' this is the digital output firing routine to set/reset the alwaysDigital bits.

        ' Also add the digital outputs to this because we can't let the computer control them down below or we get coil interference!!!
        ' Otherwise we get interference from too many things firing at once (computer to ecu glitch?)
        If overrideFlag Then
            Timer1.Interval = 1                                                     ' now they will be turned off!!!
        Else
            ' Units times 10 give milliseconds; see the worked values above.
            Timer1.Interval = frmGlobal.diagnosticDigitalOutputOnTime * 10                      ' this is ultimately set by the loop.
        End If
        Timer1.Enabled = True

        ' From a button click with repeat running, this starts the 1000 ms Timer2 alongside
        ' Timer1, so the delay counts from the firing rather than from turnAllOff. From
        ' Timer2_Tick, the end of that tick turns Timer2 off again.
        updateRepeatTask()                                                          ' MASTER 4.2
    End Sub
    '*************************************************************************
    Private Sub computeAlwaysOnOutputs()
        ' This is the digital output to fire this output with overcurrent override. (/* low word stores the digital output to fire. */ old code for diagnosticfiring firing digitaloutput = &H1

        Dim saveColor As System.Drawing.Color

        ' This is cleared on every call so an unchecked box drops the override. It is 1 only while
        ' digitalOutputCheck(0) is checked.
        frmGlobal.diagnosticFireDigitalOverride = CByte(0)                                         ' if no digitaloutputanybody can set 1 bit and wipe out our efforts!!!
        ' also add digital outputs to this because we can't let the computer control them down below or we get coil interference!!!
        ' this is the driver master enabler
        If digitalOutputCheck(0).Checked = True Then
            frmGlobal.diagnosticFireDigitalOverride = CByte(1)                                     ' that causes the digital outputs that are checked always on.
            saveColor = digitalOutputbutton(0).BackColor                        ' this digital output is on.
            digitalOutputbutton(0).BackColor = System.Drawing.Color.Lime          ' always on indicator
            ' The button stays disabled until setEnable runs again and sets Enabled from
            ' isAvalible.
            digitalOutputbutton(0).Enabled = False                              ' disabled so couldn't be turned off.
        End If
    End Sub

    '**********************************************************************************************************************
    Private Sub digitalOutputButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        '**********************************************************************************************************
        ' logic is totally independent of injectorButtonClick above
        ' this one is used for digital outputs

        Dim index As String                                                      ' temp label storage.
        '------------------------
        index = CStr(CType(sender, Button).Tag)           ' get the index for the button.

        ' Repeat Mode Code
        If repeatModeRunningFlag = False And repeatModeEnableFlag = True Then
            repeatModeRunningFlag = True
        Else
            ' this is the last button (65536) to be fired so shut it off.
            If doSaveIndex = CDbl(index) Then
                repeatModeRunningFlag = False
            End If
        End If
        ' End of repeat mode control

        eventType = CByte(EVENT_TYPE_FIRE_DIGITAL)                                         ' flag this type of event
        fireDigital(CInt(index), False)

        doSaveIndex = CInt(index)
        injectorSaveIndex = -1
        coilSaveIndex = -1

    End Sub
    '*************************************************************************
    Private Sub digitalOutputCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        '*************************************************************************************************
        ' Checks to see if there is a check on a digital output to force it always on.
        '-------------------------------------------------------------------------------------------------
        Dim index As String                                                      ' temp label storage.
        '------------------------
        index = CStr(CType(sender, CheckBox).Tag)           ' get the index for the button.

        ' need to change the color or sometihng here!) but enabling this firing
        eventType = CByte(EVENT_TYPE_FIRE_DIGITAL)                                         ' flag this type of event
        ' keeps it always on until either another firing occurs or we uncheck the check box.
        fireDigital(CInt(index), True)                                              ' overridden to give a short on time.
    End Sub
    '*************************************************************************
    Public Sub turnAllOff()
        '*************************************************************************************************
        ' Used to turn off the outputs after a countdown.
        ' Also to make sure that their button color is correctly set.
        '-------------------------------------------------------------------------------------------------

        Dim savetext As String
        Dim x As Integer
        frmMain.Cursor = Cursors.Default


        Timer1.Enabled = False

        For x = 0 To UBound(digitalOutputbutton, 1)                                 ' reset their colors.
            ' A checked output keeps its lime colour because it stays on through the override.
            If digitalOutputCheck(x).Checked = False Then                         ' not asked to be on all the time?
                digitalOutputbutton(x).BackColor = myButtonColor
            End If
        Next

        For x = 0 To UBound(coilButton, 1)
            coilButton(x).BackColor = myButtonColor                             ' reset back to default button color.
        Next x
        '
        ' update the real time data to nail the disables.
        ' next make sure to update all the button states
        ' if there is a disable get the background color to look for it and make them close.
        '
        ' get the status of the coils and injectors
        frmEthernet.ReadRealTimeData()

        ' This runs after ReadRealTimeData, so lockout colours come from the status read just now.
        setEnable()

        ' after waiting a little time check if there is an error condition
        ' if not just confirm it.
        savetext = ""

        Select Case eventType
            Case EVENT_TYPE_NONE                    'EVENT_TYPE_NONE

            Case EVENT_TYPE_FIRE_COIL                    'EVENT_TYPE_FIRE_COIL
                ' The test uses the mask saved by fireCoil; a set bit means that coil is locked
                ' out.
                If (frmGlobal.realTimeData.p2CoilStatus And eventBitMask) <> 0 Then
                    savetext = "Coil " & CStr(eventChannel) & " Over Current" & vbCrLf
                    savetext += "Please fix it!" & vbCrLf
                    savetext += "Clear it in Diagnostics/System Status."
                End If
            Case EVENT_TYPE_OPEN_INJECTOR                    'EVENT_TYPE_OPEN_INJECTOR

            Case EVENT_TYPE_FIRE_DIGITAL                    'EVENT_TYPE_FIRE_DIGITAL
                ' A zero digitalOutputEnableFlag is the digital lockout, the same test that
                ' setEnable colours yellow.
                If frmGlobal.realTimeData.digitalOutputEnableFlag = 0 Then
                    savetext = "Digital Output Over Current" & vbCrLf
                    savetext += "Please fix it!" & vbCrLf
                    savetext += "Clear it in Diagnostics/System Status."
                End If
            ' Any eventType other than the four constants shows "Unknown".
            Case Else
                savetext = "Unknown"
        End Select

        If savetext <> "" Then
            frmMain.myMsgBox(savetext, myMsgBoxType.Critical, False)
        End If

        ' When repeat mode is enabled and running, this arms the next repeat 1000 ms after this
        ' turn-off. For a coil that gives 500 ms on plus 1000 ms wait, about 1.5 s per cycle.
        updateRepeatTask()                                                          ' MASTER 4.2

    End Sub
    '**************************************************************************************************
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        '*************************************************************************************************
        turnAllOff()                                                                ' 1 second after firing     ##4.9betaE
    End Sub

    Private Sub updateRepeatTask()                                                  ' MASTER 4.2
        '************************************************************************
        If repeatModeEnableFlag And repeatModeRunningFlag Then
            Timer2.Enabled = True
        Else
            Timer2.Enabled = False
        End If
    End Sub
    Private Sub resetRepeatMode()
        '********************************************************************************************************
        Timer2.Enabled = False
        repeatTask = 0
        repeatModeEnableFlag = False
        repeatModeRunningFlag = False
        ' If the box was checked, this raises repeatCheckBoxCheckChanged, which calls
        ' resetRepeatMode once more. The box is already unchecked then, so it stops there.
        repeatCheckBox.Checked = False
        doSaveIndex = -1
        injectorSaveIndex = -1
        coilSaveIndex = -1
    End Sub

    Private Sub repeatCheckBoxCheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        '********************************************************************************************************
        ' Checks to see if the repeat mode check box was changed.
        ' Repeat mode code
        '-----------------------------------------------------------
        If setupFlag = False Then
            ' Checking only enables repeat. It starts with the next output click, which sets
            ' repeatModeRunningFlag.
            repeatModeEnableFlag = repeatCheckBox.Checked
            If repeatModeEnableFlag = False Then
                resetRepeatMode()
            End If
        End If
    End Sub

    '*****************************************************************************
    Public Sub setEnable()
        '******************************************************************
        ' local variables for disabling coils bitwise.
        '-------------------------------------------------------------------
        Dim myNumberOfCoils As Integer                                              ' number of coils just to be sure (could also use the button array
        Dim myButton(3) As myButtonStruct                                           ' array of controls that are flagged on or off
        Dim myDigitalButton(0) As myButtonStruct                                    ' new variable type to be created.
        Dim myValue As Byte                                                         ' mosc Value.
        Dim x As Integer                                                            ' temporary counter
        Dim saveFlag As Boolean                                                     ' used to see if enable was actually changed.
        '
        ' setup for actual code to operate
        '---------------------------------------
        Me.SuspendLayout()                                                          ' don't allow screen output until done.
        '**************************************************************************************************************
        ' globally enable all the buttons (set the enable buttons)
        '--------------------------------------------------------------------------------------------------------------
        ' This controls the enabled state of the output checkbox (always on) and calibrate buttons.
        ' if the engine is running, disable buttons.
        '-------------------------------------------------------------------------------------------------------------
        Dim disableButtons As Boolean
        ' rpm.cal above 10 counts as running. At 11 the Fire buttons and repeat are locked out and
        ' only Disable/Enable works. At 10 or below it is the reverse, and all disables are
        ' cleared at the end.
        If frmGlobal.realTimeData.rpm.cal > 10 Then
            disableButtons = True
            ' Stopping Timer2 and unchecking the box ends repeat mode while the engine turns.
            Timer2.Enabled = False                                                  ' disable the 1 second timer.
            repeatCheckBox.Checked = False
            repeatCheckBox.Enabled = False
        Else
            disableButtons = False
            repeatCheckBox.Enabled = True
        End If
        '-------------------------------------------------------------------------------------------------------------
        ' This is to enable all the digital outputs and set the flags, backcolors, and text of the pushbuttons.
        '-------------------------------------------------------------------------------------------------------------
        For x = 0 To UBound(myDigitalButton)
            With myDigitalButton(x)
                .flag1 = False
                .isAvalible = True
            End With
        Next

        '-----------------------------------------------------------------------------------------------------------------------------------------------
        ' Below is the code to disable the coils.
        '-----------------------------------------------------------------------------------------------------------------------------------------------
        ' now get the actual count of the control coils (after changing screens would make the count different).
        '-------------------------------------------------------------------------------------------------------------
        myNumberOfCoils = 3                                                         ' MASTER 4.2

        '***********************************************************************************************
        ' For every possible enable/disable coil routine, enable the control, set the flags, backcolor, and font of the buttons
        ' in the button object list myButtons.
        ' This code is a long set of if and select statements to do this for each button.
        '------------------------------------------------------------------------------------------------------
        ' For every possible coil selection routine, ...
        '-----------------------------------------------------------
        For x = 0 To myNumberOfCoils
            ' disable the buttons if the engine is running.
            myButton(x).isAvalible = True
            myValue = CByte(2 ^ x)                                                            ' this takes the little 1 shift it over to make the bit mask for a particular coil.  ie 1 shifted 2 times is 100 or 4.
            ' Bit x of p2CoilStatus belongs to coil x+1; for example, x = 2 tests mask 4, coil 3.
            If (frmGlobal.realTimeData.p2CoilStatus And myValue) <> 0 Then                      ' the coil was disabled.
                myButton(x).BackColor1 = System.Drawing.Color.Yellow                ' use this color to show that it's disabled. (overcurrent condition was not cleared.)
                myButton(x).flag1 = False
                myButton(x).flag2 = False
                myButton(x).text = "Disable #" & CStr(x + 1)

            Else
                myButton(x).BackColor1 = myButtonColor
                ' The two enables are opposites: Fire works only while stopped, Disable/Enable
                ' only while running. A coil whose status bit is set gets both buttons off and
                ' shows yellow.
                myButton(x).flag1 = Not disableButtons
                myButton(x).flag2 = disableButtons
                myValue = CByte(2 ^ x)                                                        ' this takes the little 1 shift it over to make the bit mask for a particular coil.  ie 1 shifted 2 times is 100 or 4.
                If (frmGlobal.diagnosticDisableCoil And myValue) <> 0 Then                         ' the coil was disabled.
                    myButton(x).text = "Enable #" & CStr(x + 1)
                    myButton(x).BackColor2 = System.Drawing.Color.Red
                Else
                    myButton(x).text = "Disable #" & CStr(x + 1)
                    myButton(x).BackColor2 = myButtonColor
                End If
            End If
        Next
        '****************************************************************************************************
        ' Now show the actual results of the data
        '------------------------------------------------------------------------------------
        Dim aButton As System.Windows.Forms.Button
        For x = 0 To UBound(coilButton, 1)
            aButton = coilButton(x)                                             ' simplify the names to work with
            With aButton
                .Enabled = myButton(x).flag1 And myButton(x).isAvalible         ' enable/disable the buttons.
                .BackColor = myButton(x).BackColor1                             ' for the text description.
                .Visible = myButton(x).isAvalible
            End With
            '----------------------------------------------------------------------------------
            aButton = disableCoilButton(x)
            With aButton
                .Enabled = myButton(x).flag2 And myButton(x).isAvalible         ' enable/disable the buttons.
                .BackColor = myButton(x).BackColor2                             ' for the text description.
                .Text = myButton(x).text
                .Visible = myButton(x).isAvalible
            End With
        Next x
        '===================================================================================================================
        ' this code does all the digital outputs but no disabling code on this one though.
        '-------------------------------------------------------------------------------------------------------------------
        ' this flips the color of the digital output driver if it overcurrents.
        '
        If frmGlobal.realTimeData.digitalOutputEnableFlag = 0 Then
            digitalOutputbutton(0).BackColor = System.Drawing.Color.Yellow

            ' turn on the disable digital output output bit
            myDigitalButton(0).flag1 = False                                        ' disabled this output.
            myDigitalButton(0).flag2 = False
            If digitalOutputCheck(0).Checked Then
                ' Unchecking raises digitalOutputCheckedChanged, which runs fireDigital and
                ' enables Timer1. The test below is therefore always true when the box was
                ' checked.
                digitalOutputCheck(0).Checked = False
            End If

            If Timer1.Enabled = True Then
                Timer1.Enabled = False                                              ' countdown of the coil lockout needed for repeat mode                  ##4.9betaE
                ' turnAllOff calls setEnable again, but Timer1 and the check box are already off
                ' by then, so that inner call does not call turnAllOff a second time.
                Call turnAllOff()                                                   ' ##4.12
            End If
        End If
        ' Now fill in the rest of the digital output enabling codes.

        For x = 0 To UBound(digitalOutputbutton, 1)                                 ' now go through the pushbuttons and set the enable flags on them.
            ' isAvalible is True for every entry, so this re-enables the button that
            ' computeAlwaysOnOutputs disabled while the box was checked.
            digitalOutputbutton(x).Enabled = myDigitalButton(x).isAvalible                  ' enable/disable the buttons and set other variables
            digitalOutputCheck(x).Enabled = myDigitalButton(x).isAvalible
        Next x
        '
        '-------------------------------------------------------------------------------------------------------------------------------------------------
        ' now if the engine is not running reset all the coil and injector disables.
        '-------------------------------------------------------------------------------------------------------------------------------------------------
        If disableButtons = False Then
            saveFlag = False

            If frmGlobal.diagnosticDisableCoil <> 0 Then                                ' /* any disables of coils? */
                frmGlobal.diagnosticDisableCoil = 0                                     ' /* disable coil resets here. */
                saveFlag = True
            End If
            If frmGlobal.diagnosticDisableInjector <> 0 Then                            ' /* any disables of injector? */
                frmGlobal.diagnosticDisableInjector = 0                                 ' /* disable injector resets here. */
                saveFlag = True
            End If
            '
        End If
        If saveFlag Then                                                            ' any change in data flag it for the enabled buttons to change.
            frmEthernet.WriteDiagnosticOutputs()                                    ' update the disables boolean word.
        End If
        Me.ResumeLayout()                                                           ' screen output allowed again.
    End Sub

    Private Sub disableCoilButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        '
        ' used to disable the coil or injector. (togle)
        ' only let it send a command when not in calibrate mode.
        Dim index As String
        index = CStr(CType(sender, Button).Tag)
        Dim myCoil As Byte
        myCoil = CByte(2 ^ CDbl(index))
        ' XOR toggles this coil's bit. Tag 2 gives mask 4, so 0 becomes 4, and a second click
        ' returns it to 0. The button text and colour follow on the next setEnable.
        frmGlobal.diagnosticDisableCoil = CByte(frmGlobal.diagnosticDisableCoil Xor myCoil)
        frmGlobal.diagnosticFireCoil = CByte(0)                                     ' disable any coil firings.
        frmGlobal.diagnosticFireDigital = 0                                         ' make sure all the pulse types are disabled.
        frmEthernet.WriteDiagnosticOutputs()                                        ' get back with new changes.
    End Sub

    Public Sub updateForm()                                                         '##4.9rdr
        '******************************************************************
        ' this updates the text of the relay type if it can and any name changes
        '---------------------------------------------------------------------
        Dim x As Integer
        ' As in SetupButtons, the upper bound of digitalOutputType must be 0, because
        ' digitalOutputbutton has one slot.
        For x = 0 To UBound(frmGlobal.engineData.digitalOutputType)
            ' This replaces the text set by updateButtonLabels with "Fire #" and the configured
            ' output name.
            digitalOutputbutton(x).Text = "Fire #" + CStr(x + 1) + vbCrLf + "(" + Trim(frmGlobal.engineData.digitalOutputName(x).nameString) + ")"
        Next
    End Sub
    '*****************************************************************************
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        '*************************************************************************************************
        ' //  /* byte 1 is which task are we doing? */
        ' //  /* byte 2 is what channel are we on? */
        ' /* every fixed increment of time, we fire what ever we were told before. */
        '-------------------------------------------------------------------------------------------------
        Select Case repeatTask
            ' repeatTask 0, set by resetRepeatMode, matches no case and fires nothing.
            Case EVENT_TYPE_OPEN_INJECTOR                       ' for repeat task of opening injector
                ' /* if repeat mode is enabled, fire the last button pushed. */
                fireInjector(repeatChannel)
            Case EVENT_TYPE_FIRE_COIL                  ' for repeat task of firing coil
                fireCoil(repeatChannel)
            Case EVENT_TYPE_FIRE_DIGITAL                  ' for repeat task of firing digital output
                fireDigital(repeatChannel)
        End Select

        ' This runs after the fire call returns, so it also cancels the Timer2 start made inside
        ' fireDigital. The next repeat is armed only when turnAllOff calls updateRepeatTask.
        Timer2.Enabled = False
    End Sub

    Private Sub fixedCheckBoxCheckChanged(ByVal sender As Object, ByVal e As EventArgs)                                    ' ### added fixedangle control
        '*********************************************************************************************************************************************
        ' used to enable the phase angle fix routine
        '-----------------------------------------------------------------------------------------------------------------------------------------------
        If setupFlag = False Then                                                   ' not in setup mode
            If fixedCheckBox.Checked Then
                frmGlobal.diagnosticFixedAdvanceEnable = CByte(1)                               ' enable the fixed angle control
            Else
                frmGlobal.diagnosticFixedAdvanceEnable = CByte(0)                                           ' disable the fixed angle.
            End If
            ' These are cleared the same way as in fixedTextLostFocus, and the write sends the new
            ' enable state at once.
            frmGlobal.diagnosticFireCoil = CByte(0)                                             ' disable any coil firings.
            frmGlobal.diagnosticFireInjector = 0                                        ' disable any injector firings.
            frmGlobal.diagnosticFireDigital = 0
            frmEthernet.WriteDiagnosticOutputs()                                        ' enable it right now.
        End If
    End Sub
    Private Sub fixedTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        '*********************************************************************************************************************************************
        ' used to save the fixed phase angle advance. (change)
        '-----------------------------------------------------------------------------------------------------------------------------------------------
        Dim val As Short
        '--------------------------------------------------------------------
        If setupFlag = False Then
            Dim x As MyTextBox
            x = CType(sender, MyTextBox)                                                ' make the call type to the correct type.
            ' This is a round trip through ECU units, so the box then shows the rounded angle that
            ' is actually stored.
            val = frmGlobal.AngleToEcuUnits(CSng(x.SingleValue))                                 ' convert the value to ECU units
            fixedText.Text = Format(frmGlobal.EcuUnitsToAngle(val), "F1")                           ' tell what it is really getting rounded to.
            ' The comparison is in ECU units, so retyping a value that rounds to the stored one
            ' sends nothing.
            If val <> frmGlobal.diagnosticFixedAdvance Then                             ' stored does not equal commanded value
                frmGlobal.diagnosticFixedAdvance = val                                  ' store this value
                ' Fire fields are cleared so the last coil, injector or digital request is not
                ' part of this write.
                frmGlobal.diagnosticFireCoil = CByte(0)                                         ' disable coil fires now!
                frmGlobal.diagnosticFireInjector = 0                                    ' disable injector fires now!
                frmGlobal.diagnosticFireDigital = 0
                frmEthernet.WriteDiagnosticOutputs()                                    ' now make this change take affect ##4.9.9.17
            End If
        End If
    End Sub

End Class
