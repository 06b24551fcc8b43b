''' <summary>
''' Shows one framed group of controls per digital switch input and keeps them in step with the
''' switch settings held in frmGlobal.engineData. The constructor builds every control through
''' SetupFrame and leaves setupFlag set. SetupWindow then places the form, fills the controls
''' through UpdateForm and only afterwards clears setupFlag, so the change handlers stay silent
''' while values are being loaded. After that, each handler copies its control's value into
''' engineData, and only when the value differs it sends the digital arrays to the controller
''' through frmEthernet.WriteDigitalArrays. updateShiftCut and setupInfoLabel decide which controls
''' each frame shows for its input type.
''' </summary>
Public Class frmDigitalInput
    ''' <summary>
    ''' Index of this form's slot in frmGlobal.saveWindow, and the value written to
    ''' frmGlobal.windowWithFocus while the form is active.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' While True, every change handler returns at once, so loading values into the controls does
    ''' not write back to engineData or the controller.
    ''' </summary>
    Dim setupFlag As Boolean
    Dim Frame(1) As MyFrameBox
    Dim Combo(1) As MyComboBox
    Dim durationCombo(1) As MyComboBox
    Dim directionCheck(1) As CheckBox
    Dim delayCombo(1) As MyComboBox
    Dim resetCombo(1) As MyComboBox
    Dim fixedAdvanceText(1) As MyTextBox
    Dim fixedAdvanceLabel(1) As Label
    Dim infoLabel(1) As Label
    Dim swapButton(1) As Button

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        setupFlag = True
        ' Runs while setupFlag is already True, and setupFlag is cleared only at the end of
        ' SetupWindow, so the handlers wired here cannot fire before SetupWindow has run.
        SetupFrame()
        windowNumber = 13
        Me.Text = "Switches"
        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
    End Sub
    Private Sub frmActivated(sender As Object, e As EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 13
    End Sub
    Private Sub frmDeactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub
    Private Sub frmFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The open flag is cleared only when the user closes the window; other close reasons leave
        ' it set, while the window state is saved in every case.
        If e.CloseReason = CloseReason.UserClosing Then frmGlobal.saveWindow(windowNumber).open = False
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' the same instance with its controls and handlers can be shown again by SetupWindow.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    Public Sub SetupWindow()
        setupFlag = True
        frmGlobal.saveWindow(windowNumber).open = True
        ' Saved position and the fixed 430 by 190 client size are applied only in the normal
        ' state; a minimized or maximized form keeps its current bounds until the state is
        ' restored below.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New Point(430, 190)
        End If
        'This next line will cause a WindowStateChanged event to fire in 2 cases
        '    State was minimized and is changing to something else (either normal or maximized)
        '    State was normal or maximized, and is changing to minimized
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState 'Must be in this order, otherwise width and height will be wrong size
        Me.Visible = True
        ' Runs while setupFlag is still True, so filling the combos and check boxes does not send
        ' anything to the controller.
        UpdateForm()
        setupFlag = False
    End Sub
    Public Sub SaveFormPosition()
        'Save form position
        If Me.WindowState = FormWindowState.Normal Then
            ' Bounds are stored only in the normal state, so a minimized or maximized form never
            ' overwrites the saved restore position and size.
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    Private Sub frm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        ' Saves the bounds at the end of each user move or resize, not on every intermediate size
        ' step.
        Me.Refresh()
    End Sub
    Private Sub SetupFrame()
        Dim r As Integer
        Dim cut As Single
        Dim s As String
        Dim leftChannels As Integer
        Dim rightChannels As Integer
        Dim margin As Single
        Dim x As Single
        Dim y As Single
        Dim width As Single
        Dim height As Single
        Dim gapX As Single
        Dim gapY As Single

        margin = 10
        x = 10
        y = 10
        width = 200
        height = 155
        ' Horizontal step between frames is one frame width plus one margin, so 210 here; the
        ' vertical step is 165.
        gapX = width + margin
        gapY = height + margin

        ' Builds the same control set for each input up to the upper bound of
        ' engineData.digitalInputType, and the control arrays are indexed with that same r.
        For r = 0 To UBound(frmGlobal.engineData.digitalInputType)
            Frame(r) = New MyFrameBox
            ' The first four frames sit in one row; with the values above, frame 1 lands at x = 10
            ' + 210 = 220.
            If r < 4 Then
                Frame(r).Location = New Point(x + gapX * r, y)
            Else
                ' Later frames go to a second row shifted right by half a step, for example frame
                ' 4 at x = 10 + 0 + 220 / 2 = 120 and y = 10 + 165 = 175.
                Frame(r).Location = New Point(x + gapX * (r - 4) + (gapX + margin) / 2, y + gapY)
            End If
            Frame(r).Size = New Point(width, height)
            Frame(r).Text = "Switch #" & (r + 1).ToString
            Me.Controls.Add(Frame(r))

            Combo(r) = New MyComboBox
            Combo(r).Location = New Point(margin, 2 * y)
            Combo(r).Width = width - 2 * margin
            Combo(r).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            ' The Tag carries the input index, which every handler reads back to find its own
            ' channel.
            Combo(r).Tag = r
            Combo(r).MyFormatFlag = TextFormatFlags.HorizontalCenter

            directionCheck(r) = New CheckBox
            Frame(r).Controls.Add(directionCheck(r))
            directionCheck(r).Text = "Invert"
            directionCheck(r).AutoSize = True
            directionCheck(r).Tag = r

            Frame(r).Controls.Add(Combo(r))
            ' Placed after the combo is added so that Combo(r).Bottom is known; the delay combo
            ' and the labels below are all positioned from this check box.
            directionCheck(r).Location = New Point(10, Combo(r).Bottom + 5)

            durationCombo(r) = New MyComboBox
            Frame(r).Controls.Add(durationCombo(r))
            durationCombo(r).Location = New Point(margin, directionCheck(r).Bottom + 10)
            durationCombo(r).Width = width - 2 * margin
            durationCombo(r).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            durationCombo(r).Tag = r
            durationCombo(r).Items.Clear()
            For leftChannels = 0 To 15
                ' Cut time entries run from 12.5 ms at index 0 to 200.0 ms at index 15, so the
                ' list index rather than the millisecond value is what gets stored.
                cut = 12.5 * (leftChannels + 1)
                s = "Cut Time " & Format(cut, "F1") & " ms"
                durationCombo(r).Items.Add(s)
            Next
            durationCombo(r).MyFormatFlag = TextFormatFlags.HorizontalCenter

            delayCombo(r) = New MyComboBox
            Frame(r).Controls.Add(delayCombo(r))
            ' The delay combo shares the check box row and takes the width left over to its right.
            delayCombo(r).Location = New Point(directionCheck(r).Right, directionCheck(r).Top)
            delayCombo(r).Width = width - 2 * margin - directionCheck(r).Width
            delayCombo(r).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            delayCombo(r).Tag = r
            delayCombo(r).Items.Clear()
            For rightChannels = 0 To 16
                ' Delay entries start at 0.0 ms, giving 17 entries from index 0 up to 200.0 ms at
                ' index 16.
                cut = 12.5 * (rightChannels)
                s = "Delay " & Format(cut, "F1") & " ms"
                delayCombo(r).Items.Add(s)
            Next
            delayCombo(r).MyFormatFlag = TextFormatFlags.HorizontalCenter

            resetCombo(r) = New MyComboBox
            Frame(r).Controls.Add(resetCombo(r))
            resetCombo(r).Location = New Point(margin, durationCombo(r).Bottom + 5)
            resetCombo(r).Width = width - 2 * margin
            resetCombo(r).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            resetCombo(r).Tag = r
            resetCombo(r).Items.Clear()
            For rightChannels = 0 To 15
                ' Reset times use the same scale as the cut times, 12.5 ms at index 0 up to 200.0
                ' ms at index 15.
                cut = 12.5 * (rightChannels + 1)
                s = "Reset Time " & Format(cut, "F1") & " ms"
                resetCombo(r).Items.Add(s)
            Next
            resetCombo(r).MyFormatFlag = TextFormatFlags.HorizontalCenter

            fixedAdvanceLabel(r) = New Label
            Frame(r).Controls.Add(fixedAdvanceLabel(r))
            fixedAdvanceLabel(r).AutoSize = True
            fixedAdvanceLabel(r).Text = "Ignition Angle" & vbCrLf & "(DBTDC)"
            fixedAdvanceLabel(r).Location = New Point(30, directionCheck(r).Bottom + 20)

            fixedAdvanceText(r) = New MyTextBox
            Frame(r).Controls.Add(fixedAdvanceText(r))
            With fixedAdvanceText(r)
                ' The stored value is in controller units and is converted to an angle for
                ' display, with the allowed range taken from the engine's ignition angle limits.
                .myValue = frmGlobal.EcuUnitsToAngle(frmGlobal.engineData.digitalInputFixedAdvance(r))
                .Text = .myValue.ToString(.myFormat)
                .myMinValue = frmGlobal.EcuUnitsToAngle(frmGlobal.engineData.ignitionAngleMin)
                .myMaxValue = frmGlobal.EcuUnitsToAngle(frmGlobal.engineData.ignitionAngleMax)
                .TextAlign = HorizontalAlignment.Center
                .myFormat = "F1"
                .Width = 50
                .Tag = r
                .Location = New Point(Frame(r).Width - 80, directionCheck(r).Bottom + 20)
                ' The fixed angle is written back only when the box loses focus, not on every
                ' keystroke.
                AddHandler .LostFocus, AddressOf fixedAdvanceTextLostFocus
            End With

            infoLabel(r) = New Label
            Frame(r).Controls.Add(infoLabel(r))
            With infoLabel(r)
                .AutoSize = True
                .Text = ""
                .Location = New Point(10, directionCheck(r).Bottom + 5)
            End With

            swapButton(r) = New Button
            Frame(r).Controls.Add(swapButton(r))
            With swapButton(r)
                .Text = "Swap Now!"
                .Location = New Point(10, infoLabel(r).Bottom + 25)
            End With
        Next

        ' Handlers are attached only after every frame exists; the fixed advance text box handler
        ' is attached above during construction.
        For r = 0 To UBound(frmGlobal.engineData.digitalInputType)
            AddHandler Combo(r).SelectedIndexChanged, AddressOf SelectedIndexChanged
            AddHandler durationCombo(r).SelectedIndexChanged, AddressOf durationComboSelectedIndexChanged
            AddHandler directionCheck(r).CheckedChanged, AddressOf directionCheckChanged
            AddHandler delayCombo(r).SelectedIndexChanged, AddressOf delayComboSelectedIndexChanged
            AddHandler resetCombo(r).SelectedIndexChanged, AddressOf resetComboSelectedIndexChanged
        Next
    End Sub
    Private Sub setupInfoLabel()
        Dim num As Integer
        Dim s As String

        For num = 0 To UBound(frmGlobal.engineData.digitalInputType)
            s = ""
            ' Only the secondary table type gets an explanation; every other type clears the
            ' label.
            If frmGlobal.engineData.digitalInputType(num) = frmGlobal.DIGITAL_INPUT_TYPE_SECONDARY_TABLE Then
                s = "This input switches the primary" & vbCrLf & "ignition table to the secondary table."
            End If
            infoLabel(num).Text = s
        Next
    End Sub
    Public Sub UpdateForm()
        Dim num As Integer
        Dim i As Integer
        Dim mask As Byte

        ' Fills each frame from engineData. Type codes double as positions in the type combo, so a
        ' type outside that list would not be selectable here.
        For num = 0 To UBound(frmGlobal.engineData.digitalInputType)
            ' Type 200 is fixed by the port and offers only one entry. An unknown value above it is
            ' reported and reset to OFF in engineData only, so the switch offers the normal list;
            ' nothing is written to the controller here.
            If frmGlobal.engineData.digitalInputType(num) > 200 Then
                MsgBox("Unknown digital Input " & frmGlobal.engineData.digitalInputType(num))
                frmGlobal.engineData.digitalInputType(num) = frmGlobal.DIGITAL_INPUT_TYPE_OFF
            End If
            ' Reserved inputs get a disabled frame whose combo holds a single entry, and their
            ' timing combos and angle box are not loaded.
            If frmGlobal.engineData.digitalInputType(num) >= 200 Then 'This range is reserved for unassignable ports
                Frame(num).Enabled = False
                Combo(num).Items.Clear()
                Combo(num).Items.Add("Not Available")
                Combo(num).SelectedIndex = 0
            Else
                Frame(num).Enabled = True
                Combo(num).Items.Clear()
                For i = 0 To UBound(frmGlobal.digitalInputTypeArray)
                    Combo(num).Items.Add(frmGlobal.digitalInputTypeArray(i).ToString)
                Next
                ' Selecting the stored type makes the combo index equal to the type code; the
                ' timing combos below show the one cut, delay and reset index shared by every
                ' input.
                Combo(num).SelectedIndex = frmGlobal.engineData.digitalInputType(num)
                durationCombo(num).SelectedIndex = frmGlobal.engineData.fastInterruptCutTimeIndex
                delayCombo(num).SelectedIndex = frmGlobal.engineData.fastInterruptDelayTimeIndex
                resetCombo(num).SelectedIndex = frmGlobal.engineData.fastInterruptResetTimeIndex

                With fixedAdvanceText(num)
                    .myValue = frmGlobal.EcuUnitsToAngle(frmGlobal.engineData.digitalInputFixedAdvance(num))
                    .Text = .myValue.ToString(.myFormat)
                End With
            End If

            Frame(num).Text = "Switch #" & (num + 1).ToString
        Next

        ' Visibility depends on the types just loaded, so it runs after the combos are filled.
        updateShiftCut()

        For num = 0 To UBound(frmGlobal.engineData.digitalInputType)
            ' Input number n maps to bit n of digitalInputDirection, so input 1 uses mask 2, and a
            ' set bit means the input is inverted.
            mask = 2 ^ num
            If frmGlobal.engineData.digitalInputDirection And mask Then
                directionCheck(num).Checked = True
            Else
                directionCheck(num).Checked = False
            End If
        Next
        setupInfoLabel()
    End Sub
    Private Sub updateShiftCut()
        Dim num As Integer

        ' Each frame shows only the controls for its own type; timing combos, angle box and swap
        ' button are hidden for every other type.
        For num = 0 To UBound(frmGlobal.engineData.digitalInputType)
            If frmGlobal.engineData.digitalInputType(num) = frmGlobal.DIGITAL_INPUT_TYPE_SHIFT_CUT Then
                durationCombo(num).Visible = True
                delayCombo(num).Visible = True
                resetCombo(num).Visible = True
            Else
                durationCombo(num).Visible = False
                delayCombo(num).Visible = False
                resetCombo(num).Visible = False
            End If
            If frmGlobal.engineData.digitalInputType(num) = frmGlobal.DIGITAL_INPUT_TYPE_FIXED_ADVANCE Then
                fixedAdvanceLabel(num).Visible = True
                fixedAdvanceText(num).Visible = True
            Else
                fixedAdvanceLabel(num).Visible = False
                fixedAdvanceText(num).Visible = False
            End If

            If frmGlobal.engineData.digitalInputType(num) = frmGlobal.DIGITAL_INPUT_TYPE_SECONDARY_TABLE Then
                swapButton(num).Visible = True
                ' The swap button can be used only while the controller is not online.
                If frmGlobal.ecuOnline = False Then
                    swapButton(num).Enabled = True
                Else
                    swapButton(num).Enabled = False
                End If
            Else
                swapButton(num).Visible = False
            End If
        Next
    End Sub
    Private Sub SelectedIndexChanged(sender As Object, e As EventArgs)
        ' During loading the combo change is ignored, so engineData stays as it was loaded.
        If setupFlag Then Exit Sub
        Dim MCombo As MyComboBox
        Dim ok As Boolean
        Dim index As Integer

        MCombo = sender
        ' The combo's Tag gives the channel, and its selected index is the chosen type code.
        index = MCombo.Tag
        'Do not allow user to change digital channels that are reserved!
        If frmGlobal.engineData.digitalInputType(index) >= 200 Then
            Exit Sub
        End If
        ' Shift cut, fixed advance and secondary table may each be held by only one input; if
        ' another input already holds the chosen type, the combo is set back to OFF.
        If MCombo.SelectedIndex = frmGlobal.DIGITAL_INPUT_TYPE_SHIFT_CUT Then
            ok = checkShiftCut(MCombo.SelectedIndex, index)
            If ok = False Then
                ' Setting the index here raises this same handler again; the inner call stores OFF
                ' if it differs, and when control returns here engineData already equals OFF, so
                ' nothing is sent twice.
                MCombo.SelectedIndex = frmGlobal.DIGITAL_INPUT_TYPE_OFF
            End If
        End If
        If MCombo.SelectedIndex = frmGlobal.DIGITAL_INPUT_TYPE_FIXED_ADVANCE Then   'only one fixed advance allowed
            ok = checkFixedAdvance(MCombo.SelectedIndex, index)
            If ok = False Then
                MCombo.SelectedIndex = frmGlobal.DIGITAL_INPUT_TYPE_OFF
            End If
        End If

        If MCombo.SelectedIndex = frmGlobal.DIGITAL_INPUT_TYPE_SECONDARY_TABLE Then  'only one secondary table allowed
            ok = checkSecondaryTables(MCombo.SelectedIndex, index)
            If ok = False Then
                MCombo.SelectedIndex = frmGlobal.DIGITAL_INPUT_TYPE_OFF
            End If
        End If

        'Only change decision channel if it is different than before
        If frmGlobal.engineData.digitalInputType(index) <> MCombo.SelectedIndex Then
            ' The new type is stored, sent to the controller, and the frame's controls are shown
            ' or hidden to match.
            frmGlobal.engineData.digitalInputType(index) = MCombo.SelectedIndex
            frmEthernet.WriteDigitalArrays()
            updateShiftCut()
            If frmSetup.Visible Then
            End If
        End If
        ' Runs on every accepted change, even when the type stayed the same.
        setupInfoLabel()

    End Sub
    ''' <summary>
    ''' Returns False when any other channel already holds the shift cut type; the chosen channel
    ''' itself is skipped, so choosing it again for the same input passes. The first parameter is
    ''' not read.
    ''' </summary>
    Private Function checkShiftCut(digitalInputType As Integer, digitalInputChannel As Integer) As Boolean
        Dim num As Integer

        checkShiftCut = True
        For num = 0 To UBound(frmGlobal.engineData.digitalInputType)
            If frmGlobal.engineData.digitalInputType(num) = frmGlobal.DIGITAL_INPUT_TYPE_SHIFT_CUT Then
                If num <> digitalInputChannel Then
                    MsgBox("Only one Shift Cut allowed!")
                    ' Does not stop at the first conflict, so the message appears once for each
                    ' other channel holding the type.
                    checkShiftCut = False
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' Same rule as checkShiftCut for the fixed advance type, showing one message per conflicting
    ''' channel.
    ''' </summary>
    Private Function checkFixedAdvance(digitalInputType As Integer, digitalInputChannel As Integer) As Boolean
        Dim num As Integer

        checkFixedAdvance = True
        For num = 0 To UBound(frmGlobal.engineData.digitalInputType)
            If frmGlobal.engineData.digitalInputType(num) = frmGlobal.DIGITAL_INPUT_TYPE_FIXED_ADVANCE Then
                If num <> digitalInputChannel Then
                    MsgBox("Only one Fixed Advanced allowed!")
                    checkFixedAdvance = False
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' Same rule as checkShiftCut for the secondary table type.
    ''' </summary>
    Private Function checkSecondaryTables(digitalInputType As Integer, digitalInputChannel As Integer) As Boolean
        Dim num As Integer

        checkSecondaryTables = True
        For num = 0 To UBound(frmGlobal.engineData.digitalInputType)
            If frmGlobal.engineData.digitalInputType(num) = frmGlobal.DIGITAL_INPUT_TYPE_SECONDARY_TABLE Then
                If num <> digitalInputChannel Then
                    MsgBox("Only one Secondary Table allowed!")
                    checkSecondaryTables = False
                End If
            End If
        Next
    End Function
    Private Sub durationComboSelectedIndexChanged(sender As Object, e As EventArgs)
        ' The Tag is read before the setupFlag test, so the sender must be one of the combos
        ' created in SetupFrame.
        Dim index As Integer = DirectCast(sender, MyComboBox).Tag

        If setupFlag Then Exit Sub
        ' Cut time is a single engine value, so a change in any frame's combo sets the one index
        ' every frame displays.
        If frmGlobal.engineData.fastInterruptCutTimeIndex <> durationCombo(index).SelectedIndex Then
            frmGlobal.engineData.fastInterruptCutTimeIndex = durationCombo(index).SelectedIndex
            frmEthernet.WriteDigitalArrays()
        End If
    End Sub
    Private Sub resetComboSelectedIndexChanged(sender As Object, e As EventArgs)
        Dim index As Integer = DirectCast(sender, MyComboBox).Tag

        If setupFlag Then Exit Sub
        ' The reset time index is stored once for the engine, like the cut time.
        If frmGlobal.engineData.fastInterruptResetTimeIndex <> resetCombo(index).SelectedIndex Then
            frmGlobal.engineData.fastInterruptResetTimeIndex = resetCombo(index).SelectedIndex
            frmEthernet.WriteDigitalArrays()
        End If
    End Sub
    Private Sub delayComboSelectedIndexChanged(sender As Object, e As EventArgs)
        Dim index As Integer = DirectCast(sender, MyComboBox).Tag

        If setupFlag Then Exit Sub
        ' The delay index is stored once for the engine; index 0 stands for 0.0 ms.
        If frmGlobal.engineData.fastInterruptDelayTimeIndex <> delayCombo(index).SelectedIndex Then
            frmGlobal.engineData.fastInterruptDelayTimeIndex = delayCombo(index).SelectedIndex
            frmEthernet.WriteDigitalArrays()
        End If
    End Sub
    Private Sub directionCheckChanged(sender As Object, e As EventArgs)
        Dim i As Integer
        Dim mask As Byte
        Dim dirCheck As Byte

        If setupFlag Then Exit Sub
        ' The byte is rebuilt from every check box instead of changing only the sender's bit, so
        ' one call reflects all boxes; with inputs 0 and 1 both checked it becomes 1 + 2 = 3.
        dirCheck = 0
        For i = 0 To UBound(directionCheck)
            mask = 2 ^ i
            If directionCheck(i).Checked = True Then
                dirCheck += mask
            End If
        Next
        ' Nothing is sent when the rebuilt byte equals the stored one.
        If frmGlobal.engineData.digitalInputDirection <> dirCheck Then
            frmGlobal.engineData.digitalInputDirection = dirCheck
            frmEthernet.WriteDigitalArrays()
        End If
    End Sub
    Private Sub fixedAdvanceTextLostFocus(sender As Object, e As EventArgs)
        Dim index As Integer = DirectCast(sender, MyTextBox).Tag
        Dim s As Short

        ' Converts the displayed angle back to controller units as a Short before comparing with
        ' the stored value.
        s = frmGlobal.AngleToEcuUnits(fixedAdvanceText(index).myValue)

        If setupFlag Then Exit Sub
        ' Only a changed value is stored and sent, so leaving the box without editing does not
        ' write to the controller.
        If frmGlobal.engineData.digitalInputFixedAdvance(index) <> s Then
            frmGlobal.engineData.digitalInputFixedAdvance(index) = s
            frmEthernet.WriteDigitalArrays()
        End If

    End Sub
End Class
