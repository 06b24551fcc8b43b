''' <summary>
''' Builds a setup window at run time for eight analog inputs and four frequency inputs, fills it
''' from the shared frmGlobal.engineData, and sends edits to the ECU through frmEthernet.
''' SetupWindow is the entry point: its first call builds every control through SetupFrame, clears
''' setupFlag, and then loads values through UpdateValues; later calls only reload values. Analog
''' inputs #5 and #7 (indices 4 and 6) switch between a plain analog layout and a thermistor layout,
''' following engineData.userTempEnable, and setupEnable redraws them. Handlers either check
''' setupFlag or compare against engineData before writing, so filling the controls from code sends
''' nothing. Closing can hide the form instead of disposing it, so the built controls are reused.
''' </summary>
Public Class frmSetupUserData
    ''' <summary>
    ''' Index into frmGlobal.saveWindow, where this form's open flag, position, size and window
    ''' state are kept between showings.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True from construction until SetupFrame has created every control. The lost-focus, checkbox
    ''' and sensor-combo handlers do nothing while it is set, so events raised while controls are
    ''' built and filled are never written to the ECU.
    ''' </summary>
    Private setupFlag As Boolean

    ''' <summary>
    ''' One group box per analog input, where index ii is input #(ii+1). Every per-input array below
    ''' uses the same index, and each editable control's Tag holds it so one shared handler can find
    ''' its row.
    ''' </summary>
    Private analogFrame(0 To 7) As MyFrameBox
    Private analogNameLabel(0 To 7) As Label
    Private analogNameText(0 To 7) As MyStringBox
    Private analogCalScaleLabel(0 To 7) As Label
    Private analogCalScaleText(0 To 7) As MyTextBox
    Private analogCalOffsetLabel(0 To 7) As Label
    Private analogCalOffsetText(0 To 7) As MyTextBox
    ''' <summary>
    ''' The *1 labels hold fixed captions. The *2 labels at x=110 beside them receive live readings
    ''' from UpdateAnalogValues.
    ''' </summary>
    Private analogVoltLabel1(0 To 7) As Label
    Private analogVoltLabel2(0 To 7) As Label
    Private analogCalLabel1(0 To 7) As Label
    Private analogCalLabel2(0 To 7) As Label
    Private analogFilterLabel(0 To 7) As Label
    Private analogFilterCombo(0 To 7) As MyComboBox
    Private analogCalButton(0 To 7) As Button

    ''' <summary>
    ''' Four frequency input boxes placed in one row under the analog grid. SetupFrequency creates
    ''' entries 0 to 3 of each array below.
    ''' </summary>
    Private frequencyFrame(0 To 3) As MyFrameBox
    Private frequencyNameLabel(0 To 3) As Label
    Private frequencyNameText(0 To 3) As MyStringBox
    Private frequencyCalScaleLabel(0 To 3) As Label
    Private frequencyCalScaleText(0 To 3) As MyTextBox
    ''' <summary>
    ''' Enable checkbox placed at the top of each frequency box, with the input index in its Tag.
    ''' </summary>
    Private frequencyEnable(0 To 3) As CheckBox
    Private frequencyFilterLabel(0 To 3) As Label
    Private frequencyFilterCombo(0 To 3) As MyComboBox
    Private frequencyHzLabel1(0 To 7) As Label
    Private frequencyHzLabel2(0 To 7) As Label
    Private frequencyCalLabel1(0 To 7) As Label
    Private frequencyCalLabel2(0 To 7) As Label

    Private userTempframe As MyFrameBox
    ''' <summary>
    ''' Checkbox above the grid that switches inputs #5 and #7 to thermistor mode. setupEnable keeps
    ''' it matched to engineData.userTempEnable, where 0 means off and any other value means on.
    ''' </summary>
    Private userTempCheck As CheckBox
    ''' <summary>
    ''' The user1 controls live inside analogFrame(4) and the user2 controls inside analogFrame(6).
    ''' Each set is a sensor-type combo, three reference-point labels and a Calibrate button, shown
    ''' only in thermistor mode.
    ''' </summary>
    Private user1label(0 To 2) As Label
    Private user1Combo As MyComboBox
    Private user1Button As Button
    Private user2label(0 To 2) As Label
    Private user2Combo As MyComboBox
    Private user2Button As Button

    Public Sub New()
        Me.InitializeComponent()

        Me.Text = "Setup User Data"
        ' The Activated handler uses the same constant directly, so both refer to the same
        ' saveWindow entry.
        Me.windowNumber = frmDataAcquisitionSetupWindowNumber
        ' Stays True until SetupWindow has built the controls, which keeps every guarded handler
        ' silent until then.
        Me.setupFlag = True

    End Sub

    Private Sub frmActivated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Publishes this window as the focused one. Deactivate resets the value to 0.
        frmGlobal.windowWithFocus = frmDataAcquisitionSetupWindowNumber
    End Sub

    Private Sub frmDeactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user clears the saved open flag. When the form closes for another
        ' reason, such as the application exiting, the flag is left True.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(Me.windowNumber).open = False
        End If
        ' The window state is saved on every close, so SetupWindow can bring the form back
        ' minimized or maximized as it was.
        frmGlobal.saveWindow(Me.windowNumber).windowState = Me.WindowState
        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' this instance and its controls survive. setupFlag is already False by then, so the next
        ' SetupWindow call skips rebuilding and only reloads values.
        If frmGlobal.overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Shows the window with its saved placement and builds the controls on the first call only.
    ''' Callers may call it again at any time, and each later call just reloads the controls from
    ''' engineData.
    ''' </summary>
    Public Sub SetupWindow()
        'save that the window has been opened
        'It is important to do this first
        frmGlobal.saveWindow(Me.windowNumber).open = True

        'setup the form to look like it was before when opened
        If Me.WindowState = FormWindowState.Normal Then
            ' The saved top and left are applied only while the form is in Normal state. The saved
            ' window state is applied afterwards.
            Me.Top = frmGlobal.saveWindow(Me.windowNumber).top
            Me.Left = frmGlobal.saveWindow(Me.windowNumber).left
        End If
        Me.WindowState = frmGlobal.saveWindow(Me.windowNumber).windowState

        'size must be done AFTER restoring form from minimized
        Me.ClientSize = New Point(850, 590)

        'Setup the frame controls visible in Setup Mode
        If Me.setupFlag = True Then
            ' Layout is suspended while more than a hundred controls are created and placed.
            ' setupFlag is cleared before UpdateValues, so handlers raised during the fill run
            ' live. They write nothing because each one compares with engineData first, and
            ' setupEnable sets the checkbox to the stored value.
            Me.SuspendLayout()
            Me.SetupFrame()
            Me.setupFlag = False
            Me.UpdateValues()
            Me.ResumeLayout()
        Else
            ' Later showings reuse the existing controls and only reload their contents from
            ' engineData.
            Me.UpdateValues()
        End If

        'show the form
        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Bounds are stored only in Normal state, so a minimized or maximized window never overwrites
    ''' the last normal position and size. It is called from ResizeEnd, which WinForms raises when
    ''' the user finishes moving or resizing the form.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(Me.windowNumber).top = Me.Top
            frmGlobal.saveWindow(Me.windowNumber).left = Me.Left
            frmGlobal.saveWindow(Me.windowNumber).width = Me.Width
            frmGlobal.saveWindow(Me.windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        Me.SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The order matters. SetupAnalog creates analogFrame and userTempCheck. SetupFrequency then
    ''' needs analogFrame(0).Top, SetupUser1 and SetupUser2 use frames 4 and 6 as parents, and
    ''' setupEnable needs the user combos, labels and buttons to exist already.
    ''' </summary>
    Private Sub SetupFrame()
        Me.SetupAnalog()
        Me.SetupFrequency()
        Me.SetupUser1()
        Me.SetupUser2()
        Me.setupEnable()

        'add help links
        With frmMain.myHelp
            ' Attaches the same help topic to every analog and frequency box through
            ' frmMain.myHelp.
            For ii = 0 To UBound(analogFrame)
                .SetHelpString(analogFrame(ii), CStr(HELP_ID_SetupUserData))
            Next
            For ii = 0 To UBound(frequencyFrame)
                .SetHelpString(frequencyFrame(ii), CStr(HELP_ID_SetupUserData))
            Next
        End With

    End Sub

    ''' <summary>
    ''' UpdateAnalog sets visibility for all eight inputs, including the calibrated-value labels of
    ''' inputs #5 and #7. setupEnable must run after it to reapply the thermistor-mode overrides for
    ''' those two inputs.
    ''' </summary>
    Private Sub UpdateValues()
        Me.UpdateAnalog()
        Me.setupEnable()
    End Sub

    Private Sub SetupAnalog()
        Dim ii As Integer
        Dim kk As Integer
        ' Each box is 200 by 175 with 10-pixel gaps. With four columns the right edge is 10 +
        ' 3*210 + 200 = 840, which is inside the 850-wide client area that SetupWindow sets.
        Dim frameHeight As Integer = 175
        Dim frameWidth As Integer = 200
        Dim hOffset As Integer = 10
        Dim vOffset As Integer = 10
        Dim separation As Integer
        Dim jj As Integer

        '----------------------------------------------------------------------------------------------------------------
        'controls for analog inputs
        'set up frame controls positions for analog input #1
        'note, frame arrays are setup with 2 Inputs per Frame set 2 ii for each jj value

        For ii = 0 To 7
            analogFrame(ii) = New MyFrameBox
            Me.Controls.Add(analogFrame(ii))
            analogFrame(ii).Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
            analogFrame(ii).Width = frameWidth
            analogFrame(ii).Height = frameHeight
            ' The title ends with a space. setupEnable later swaps the titles of inputs #5 and #7
            ' between this form and a "- Thermistor" form.
            analogFrame(ii).Text = "Analog Input #" & CStr(ii + 1) & " "
        Next

        'Now Set Location of Analog Panels
        jj = 0
        ii = 0
        ' Two inputs share each column. ii runs 0, 2, 4, 6 while column jj runs 0 to 3. The even
        ' input sits on top at y = 10 + 25 = 35, and the odd one sits below at y = 175 + 10 + 10 +
        ' 25 = 220. For ii=4, jj=2 gives x = 10 + 210*2 = 430, so inputs #5 and #6 fill the third
        ' column.
        Do While ii <= 7
            analogFrame(ii).Location = New Point(hOffset + (hOffset + frameWidth) * jj, vOffset + 25)
            analogFrame(ii + 1).Location = New Point(hOffset + (hOffset + frameWidth) * jj, frameHeight + vOffset + vOffset + 25)
            jj = jj + 1
            ii = ii + 2
        Loop

        'Setup Enable
        userTempCheck = New CheckBox
        ' The checkbox sits at (10,10) above the grid, and the extra 25 pixels in the frame y
        ' positions leave room for it. Its handler is attached here but ignores changes while
        ' setupFlag is True.
        Me.Controls.Add(userTempCheck)
        userTempCheck.Text = "Enable Thermistor Inputs on Analog Input #5 and Analog Input #7 "
        userTempCheck.AutoSize() = True
        userTempCheck.Location = New Point(10, 10)
        AddHandler userTempCheck.CheckedChanged, AddressOf Me.userTempCheckChanged


        For ii = 0 To 7             'loops all 8 Inputs
            ' Rows inside each box start at kk=20 and step by 25: name 20, scale 45, offset 70,
            ' filter 95, voltage 120, calibrated value 145. Labels add
            ' frmGlobal.LabelToTextBoxOffset so they line up with the text boxes at x=110.
            kk = 20
            separation = 25
            '-----Setup Name -----------------------------
            analogNameLabel(ii) = New Label
            analogFrame(ii).Controls.Add(analogNameLabel(ii))
            analogNameLabel(ii).Text = "Name"
            analogNameLabel(ii).Location = New Point(10, kk + frmGlobal.LabelToTextBoxOffset)
            analogNameLabel(ii).AutoSize() = True

            '-----Setup Calibrate Button ------------------
            analogCalButton(ii) = New Button
            analogFrame(ii).Controls.Add(analogCalButton(ii))
            analogCalButton(ii).Text = "Calibrate"
            ' The Tag carries the input index, which analogCalButton_Click reads back as a Byte.
            analogCalButton(ii).Tag = ii
            analogCalButton(ii).Width = 100
            ' The button's y is 20 + 25*1.5 = 57.5, converted to a whole pixel. That puts it
            ' across the scale and offset rows, which UpdateAnalog keeps hidden.
            analogCalButton(ii).Location = New Point(50, kk + separation * 1.5)
            AddHandler analogCalButton(ii).Click, AddressOf analogCalButton_Click

            '-----Setup Cal Scale -------------------------
            analogCalScaleLabel(ii) = New Label
            analogFrame(ii).Controls.Add(analogCalScaleLabel(ii))
            analogCalScaleLabel(ii).Text = "Scale (Units/V)"
            analogCalScaleLabel(ii).Location = New Point(10, kk + separation + frmGlobal.LabelToTextBoxOffset)
            analogCalScaleLabel(ii).AutoSize() = True

            '-----Setup Cal Offset -------------------------
            analogCalOffsetLabel(ii) = New Label
            analogFrame(ii).Controls.Add(analogCalOffsetLabel(ii))
            analogCalOffsetLabel(ii).Text = "Offset (V)"
            analogCalOffsetLabel(ii).Location = New Point(10, kk + separation * 2 + frmGlobal.LabelToTextBoxOffset)
            analogCalOffsetLabel(ii).AutoSize() = True

            '-----Setup Filter Label -------------------------
            analogFilterLabel(ii) = New Label
            analogFrame(ii).Controls.Add(analogFilterLabel(ii))
            analogFilterLabel(ii).Text = "Filter"
            analogFilterLabel(ii).Location = New Point(10, kk + separation * 3 + frmGlobal.LabelToTextBoxOffset)
            analogFilterLabel(ii).AutoSize() = True

            '-----Setup Voltage Label -------------------------
            analogVoltLabel1(ii) = New Label
            analogFrame(ii).Controls.Add(analogVoltLabel1(ii))
            analogVoltLabel1(ii).Text = "Voltage (V):"
            analogVoltLabel1(ii).Location = New Point(10, kk + separation * 4 + frmGlobal.LabelToTextBoxOffset)
            analogVoltLabel1(ii).AutoSize() = True

            '-----Setup Voltage Value Label -------------------------
            analogVoltLabel2(ii) = New Label
            analogFrame(ii).Controls.Add(analogVoltLabel2(ii))
            analogVoltLabel2(ii).Text = ""
            analogVoltLabel2(ii).Location = New Point(110, kk + separation * 4 + frmGlobal.LabelToTextBoxOffset)
            analogVoltLabel2(ii).AutoSize() = True

            '-----Setup Calibrated Label -------------------------
            analogCalLabel1(ii) = New Label
            analogFrame(ii).Controls.Add(analogCalLabel1(ii))
            analogCalLabel1(ii).Text = "Calibrated Value:"
            analogCalLabel1(ii).Location = New Point(10, kk + separation * 5 + frmGlobal.LabelToTextBoxOffset)
            analogCalLabel1(ii).AutoSize() = True

            '-----Setup Calibrated Value Label -------------------------
            analogCalLabel2(ii) = New Label
            analogFrame(ii).Controls.Add(analogCalLabel2(ii))
            analogCalLabel2(ii).Text = ""
            analogCalLabel2(ii).Location = New Point(110, kk + separation * 5 + frmGlobal.LabelToTextBoxOffset)
            analogCalLabel2(ii).AutoSize() = True

            '----------- Setup Text Control for name-------------------
            analogNameText(ii) = New MyStringBox
            analogFrame(ii).Controls.Add(analogNameText(ii))
            analogNameText(ii).Location = New Point(110, kk)
            analogNameText(ii).Width = 80
            analogNameText(ii).TextAlign = HorizontalAlignment.Center
            ' The Tag lets analogNameTextLostFocus find which input was edited.
            analogNameText(ii).Tag = ii
            AddHandler analogNameText(ii).LostFocus, AddressOf Me.analogNameTextLostFocus

            '----------- Setup Text Control for Cal Scale -------------------
            analogCalScaleText(ii) = New MyTextBox
            analogFrame(ii).Controls.Add(analogCalScaleText(ii))
            analogCalScaleText(ii).Location = New Point(110, kk + separation)
            analogCalScaleText(ii).Width = 80
            analogCalScaleText(ii).TextAlign = HorizontalAlignment.Center
            analogCalScaleText(ii).Tag = ii
            ' The limits and display format are passed to MyTextBox. The lost-focus handler reads
            ' the entered number back through myValue.
            analogCalScaleText(ii).myMaxValue = 1000.0
            analogCalScaleText(ii).myMinValue = -1000.0
            analogCalScaleText(ii).myFormat = "F3"

            '----------- Setup Text Control for Offset -------------------
            analogCalOffsetText(ii) = New MyTextBox
            analogFrame(ii).Controls.Add(analogCalOffsetText(ii))
            analogCalOffsetText(ii).Location = New Point(110, kk + separation * 2)
            analogCalOffsetText(ii).Width = 80
            analogCalOffsetText(ii).TextAlign = HorizontalAlignment.Center
            analogCalOffsetText(ii).Tag = ii
            analogCalOffsetText(ii).myMaxValue = 1000.0
            analogCalOffsetText(ii).myMinValue = -1000.0
            analogCalOffsetText(ii).myFormat = "F3"

            'Setup Analog Filter Combo--------------------------------------------------------------
            analogFilterCombo(ii) = New MyComboBox
            analogFrame(ii).Controls.Add(analogFilterCombo(ii))
            analogFilterCombo(ii).Location = New Point(110, kk + separation * 3)
            analogFilterCombo(ii).Tag = ii
            analogFilterCombo(ii).Width = 80
            analogFilterCombo(ii).MyFormatFlag = TextFormatFlags.HorizontalCenter
            ' Each filter combo lists frmGlobal.filterTypeArray in order, so the selected index is
            ' the filter code stored in engineData.analogChannelFilter.
            analogFilterCombo(ii).Items.Clear()
            For jj = 0 To UBound(frmGlobal.filterTypeArray)
                analogFilterCombo(ii).Items.Add(frmGlobal.filterTypeArray(jj))
            Next jj

            '------------------------------------------------------------------------------------------------------------
            'define handles for adding or loosing focus with individual controls in each window
            'set it up this way so I can copy a lot of data from other forms
            AddHandler analogCalScaleText(ii).LostFocus, AddressOf Me.analogCalScaleTextLostFocus
            AddHandler analogCalOffsetText(ii).LostFocus, AddressOf Me.analogCalOffsetTextLostFocus
            ' The filter combo handler has no setupFlag check. When UpdateAnalog selects the
            ' stored index, the handler's comparison with engineData finds no change, so nothing
            ' is sent.
            AddHandler analogFilterCombo(ii).SelectedIndexChanged, AddressOf Me.analogFilterComboSelectedIndexChanged
        Next


    End Sub

    ''' <summary>
    ''' Refreshes the live readings from frmGlobal.realTimeData, showing userAnalog.cal in the
    ''' voltage column and userValue in the calibrated column, both with two decimals. The loop uses
    ''' the bounds of engineData.analogChannelName, so that array must match the eight-element
    ''' control arrays. The labels exist only after the first SetupWindow call.
    ''' </summary>
    Public Sub UpdateAnalogValues()
        Dim arrayIndex As Integer
        For arrayIndex = 0 To UBound(frmGlobal.engineData.analogChannelName)
            analogVoltLabel2(arrayIndex).Text = frmGlobal.realTimeData.userAnalog(arrayIndex).cal.ToString("F2")
            Select Case arrayIndex
                ' Indexes 4 and 6 are inputs #5 and #7, the ones that can be thermistors. Their
                ' calibrated-value label is written only while thermistor inputs are disabled.
                Case 4, 6
                    If frmGlobal.engineData.userTempEnable = 0 Then
                        analogCalLabel2(arrayIndex).Text = frmGlobal.realTimeData.userAnalog(arrayIndex).userValue.ToString("F2")
                    End If
                Case Else
                    analogCalLabel2(arrayIndex).Text = frmGlobal.realTimeData.userAnalog(arrayIndex).userValue.ToString("F2")
            End Select

        Next
    End Sub

    ''' <summary>
    ''' Copies the stored channel settings into the controls. It first decodes each name, scale and
    ''' offset from its byte array into engineData's own fields, which are the values the lost-focus
    ''' handlers later compare against. It then selects the stored filter index, which must be a
    ''' valid index into filterTypeArray.
    ''' </summary>
    Private Sub UpdateAnalog()
        Dim arrayIndex As Integer
        Dim visibility As Boolean

        '--------------------------------------------------------
        'For all 8 Analog Channels
        For arrayIndex = 0 To UBound(frmGlobal.engineData.analogChannelName)

            '------- Set Visibility for Current Selection
            visibility = True

            '----- Convert data from Byte Arrays
            frmGlobal.engineData.analogChannelName(arrayIndex).nameString = frmGlobal.ByteArrayToString(frmGlobal.engineData.analogChannelName(arrayIndex).nameArray)
            ' Scale and offset are decoded into calValue here and shown with three decimals a few
            ' lines below.
            frmGlobal.engineData.analogChannelScale(arrayIndex).calValue = frmGlobal.ByteArrayToSingle(frmGlobal.engineData.analogChannelScale(arrayIndex).calArray)
            frmGlobal.engineData.analogChannelOffset(arrayIndex).calValue = frmGlobal.ByteArrayToSingle(frmGlobal.engineData.analogChannelOffset(arrayIndex).calArray)

            'fill in the calibration values
            analogNameText(arrayIndex).Text = Trim(frmGlobal.engineData.analogChannelName(arrayIndex).nameString)
            analogCalScaleText(arrayIndex).Text = Format(frmGlobal.engineData.analogChannelScale(arrayIndex).calValue, "F3")
            analogCalOffsetText(arrayIndex).Text = Format(frmGlobal.engineData.analogChannelOffset(arrayIndex).calValue, "F3")

            '----------- Set Visibility Based on Flag booleans
            analogNameLabel(arrayIndex).Visible = visibility
            analogNameText(arrayIndex).Visible = visibility
            ' The scale and offset boxes are hidden for every input. They are still filled above,
            ' and their lost-focus handlers stay attached.
            analogCalOffsetLabel(arrayIndex).Visible = False
            analogCalOffsetText(arrayIndex).Visible = False
            analogCalScaleLabel(arrayIndex).Visible = False
            analogCalScaleText(arrayIndex).Visible = False
            analogVoltLabel1(arrayIndex).Visible = visibility
            analogVoltLabel2(arrayIndex).Visible = visibility
            analogCalLabel1(arrayIndex).Visible = visibility
            analogCalLabel2(arrayIndex).Visible = visibility

            '----------- Set Filter Level
            analogFilterCombo(arrayIndex).SelectedIndex = frmGlobal.engineData.analogChannelFilter(arrayIndex)

        Next arrayIndex

    End Sub

    ''' <summary>
    ''' Builds the four frequency boxes in one row with the same 200 by 175 size and spacing as the
    ''' analog boxes, each with fixed-position labels, a name box, a scale box and a filter combo.
    ''' </summary>
    Private Sub SetupFrequency()
        Dim ii As Integer
        Dim frameHeight As Integer = 175
        Dim frameWidth As Integer = 200
        Dim hOffset As Integer = 10
        Dim vOffset As Integer = 10
        Dim jj As Integer

            'set up frame controls positions for frequency input
            For ii = 0 To 3
                frequencyFrame(ii) = New MyFrameBox
                Me.Controls.Add(frequencyFrame(ii))
                frequencyFrame(ii).Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
                ' y = 10 + 2*(10+175) + analogFrame(0).Top - 10 = 10 + 370 + 35 - 10 = 405. That
                ' is just under the second analog row, which ends at 220 + 175 = 395, and the
                ' boxes end at 580, inside the 590-high client area.
                frequencyFrame(ii).Location = New Point(hOffset + (hOffset + frameWidth) * ii, vOffset + 2 * (vOffset + frameHeight) + analogFrame(0).Top - 10)
                frequencyFrame(ii).Width = frameWidth
                frequencyFrame(ii).Height = frameHeight
                frequencyFrame(ii).Text = "Digital Input # " & CStr(ii + 1) & " - Frequency "
            Next

            ' Rows use fixed y values: enable 15, name 40, scale 65, filter 90, frequency 115,
            ' calibrated value 140.
            For ii = 0 To 3        'loops all 4 Channels

                '-----Setup Enable -----------------------------
                frequencyEnable(ii) = New CheckBox
                frequencyFrame(ii).Controls.Add(frequencyEnable(ii))
                frequencyEnable(ii).Location = New Point(10, 15)
                frequencyEnable(ii).Text = "Enable"
                frequencyEnable(ii).Tag = ii

                '-----Setup Name -----------------------------
                frequencyNameLabel(ii) = New Label
                frequencyFrame(ii).Controls.Add(frequencyNameLabel(ii))
                frequencyNameLabel(ii).Text = "Name"
                frequencyNameLabel(ii).Location = New Point(10, 40)
                frequencyNameLabel(ii).AutoSize() = True

                '-----Setup Cal Scale -------------------------
                frequencyCalScaleLabel(ii) = New Label
                frequencyFrame(ii).Controls.Add(frequencyCalScaleLabel(ii))
                frequencyCalScaleLabel(ii).Text = "Scale (Units/Hz)"
                frequencyCalScaleLabel(ii).Location = New Point(10, 65)
                frequencyCalScaleLabel(ii).AutoSize() = True


                '-----Setup Frequency Label -------------------------
                frequencyHzLabel1(ii) = New Label
                frequencyFrame(ii).Controls.Add(frequencyHzLabel1(ii))
                frequencyHzLabel1(ii).Text = "Frequency (Hz):"
                frequencyHzLabel1(ii).Location = New Point(10, 115)
                frequencyHzLabel1(ii).AutoSize() = True

                '-----Setup Frequency Value Label -------------------------
                frequencyHzLabel2(ii) = New Label
                frequencyFrame(ii).Controls.Add(frequencyHzLabel2(ii))
                frequencyHzLabel2(ii).Text = ""
                frequencyHzLabel2(ii).Location = New Point(110, 115)
                frequencyHzLabel2(ii).AutoSize() = True

                '-----Setup Calibrated Label -------------------------
                frequencyCalLabel1(ii) = New Label
                frequencyFrame(ii).Controls.Add(frequencyCalLabel1(ii))
                frequencyCalLabel1(ii).Text = "Calibrated Value:"
                frequencyCalLabel1(ii).Location = New Point(10, 140)
                frequencyCalLabel1(ii).AutoSize() = True

                '-----Setup Calibrated Value Label -------------------------
                frequencyCalLabel2(ii) = New Label
                frequencyFrame(ii).Controls.Add(frequencyCalLabel2(ii))
                frequencyCalLabel2(ii).Text = ""
                frequencyCalLabel2(ii).Location = New Point(110, 140)
                frequencyCalLabel2(ii).AutoSize() = True

                '----------- Setup Text Control for name-------------------
                frequencyNameText(ii) = New MyStringBox
                frequencyFrame(ii).Controls.Add(frequencyNameText(ii))
                frequencyNameText(ii).Location = New Point(110, 40)
                frequencyNameText(ii).Width = 80
                frequencyNameText(ii).TextAlign = HorizontalAlignment.Center
                frequencyNameText(ii).Tag = ii

                '----------- Setup Text Control for Cal Scale -------------------
                frequencyCalScaleText(ii) = New MyTextBox
                frequencyFrame(ii).Controls.Add(frequencyCalScaleText(ii))
                frequencyCalScaleText(ii).Location = New Point(110, 65)
                frequencyCalScaleText(ii).Width = 80
                frequencyCalScaleText(ii).TextAlign = HorizontalAlignment.Center
                frequencyCalScaleText(ii).Tag = ii
                frequencyCalScaleText(ii).myMinValue = -1000.0
                frequencyCalScaleText(ii).myMaxValue = 1000.0
                frequencyCalScaleText(ii).myFormat = "F3"

                '-----Setup Frequency Filter Label -------------------------
                frequencyFilterLabel(ii) = New Label
                frequencyFrame(ii).Controls.Add(frequencyFilterLabel(ii))
                frequencyFilterLabel(ii).Text = "Filter"
                frequencyFilterLabel(ii).Location = New Point(10, 90 + frmGlobal.LabelToTextBoxOffset)
                frequencyFilterLabel(ii).AutoSize() = True

                'Setup Frequency Filter Combo--------------------------------------------------------------
                frequencyFilterCombo(ii) = New MyComboBox
                frequencyFrame(ii).Controls.Add(frequencyFilterCombo(ii))
                frequencyFilterCombo(ii).Location = New Point(110, 90)
                frequencyFilterCombo(ii).Tag = ii
                frequencyFilterCombo(ii).Width = 80
                frequencyFilterCombo(ii).MyFormatFlag = TextFormatFlags.HorizontalCenter
                frequencyFilterCombo(ii).Items.Clear()
                For jj = 0 To UBound(frmGlobal.filterTypeArray)
                    frequencyFilterCombo(ii).Items.Add(frmGlobal.filterTypeArray(jj))
                Next jj

            Next

    End Sub

    ''' <summary>
    ''' Ignored during setup. Otherwise it turns the check into 1 or 0, sends the setup block only
    ''' when that differs from the stored userTempEnable, and then relays inputs #5 and #7.
    ''' setupEnable sets Checked to the value just stored, which does not change it, so
    ''' CheckedChanged is not raised again.
    ''' </summary>
    Private Sub userTempCheckChanged(sender As Object, e As EventArgs)
        Dim value As Byte
        If Me.setupFlag = False Then
            If userTempCheck.Checked = True Then
                value = 1
            Else
                value = 0
            End If
            If value <> frmGlobal.engineData.userTempEnable Then
                frmGlobal.engineData.userTempEnable = value
                frmEthernet.WriteSetupBlock()
            End If
            Me.setupEnable()
        End If
    End Sub
    ''' <summary>
    ''' Applies engineData.userTempEnable to inputs #5 and #7, where enable is True when thermistors
    ''' are off, and sets userTempCheck to match. For example, userTempEnable=1 gives enable=False:
    ''' the frames are retitled as thermistors, the sensor combos and buttons appear, the filter row
    ''' moves to y=145, and the voltage, calibrated-value and Calibrate controls are hidden.
    ''' </summary>
    Private Sub setupEnable()
        Dim ii As Integer
        Dim jj As Integer
        Dim enable As Boolean

        'if user enable false, then set all values to enable, else they are all false
        If frmGlobal.engineData.userTempEnable = 0 Then
            enable = True
            Me.userTempCheck.Checked = False
        Else
            enable = False
            Me.userTempCheck.Checked = True
        End If

        'analogs
        For ii = 4 To 6 Step 2
            ' Step 2 visits only indices 4 and 6. Scale and offset stay hidden in both modes.
            analogCalOffsetLabel(ii).Visible = False
            analogCalOffsetText(ii).Visible = False
            analogCalScaleLabel(ii).Visible = False
            analogCalScaleText(ii).Visible = False
            analogCalButton(ii).Visible = enable
            analogVoltLabel1(ii).Visible = enable
            analogVoltLabel2(ii).Visible = enable
        Next

        'temperature
        For jj = 0 To 2
            ' The loop body shows or hides the sensor controls. UpdateUser1 and UpdateUser2 then
            ' reset label visibility by sensor type, so in thermistor mode the three labels appear
            ' only for a nonzero type.
            user1Combo.Visible = Not (enable)
            user2Combo.Visible = Not (enable)
            user1label(jj).Visible = Not (enable)
            user2label(jj).Visible = Not (enable)
            user1Button.Visible = Not (enable)
            user2Button.Visible = Not (enable)
            ' In thermistor mode the labels are refreshed first. The filter row then moves down to
            ' y=145, below the reference-point labels at 70, 95 and 120, taking the place of the
            ' hidden calibrated-value row.
            If Not (enable) Then
                'update values
                Me.UpdateUser1()
                Me.UpdateUser2()

                'set the text
                analogFrame(4).Text = "Analog Input #5 - Thermistor "
                analogFrame(6).Text = "Analog Input #7 - Thermistor "

                'need to shift positions
                analogFilterLabel(4).Location = New Point(10, 145 + frmGlobal.LabelToTextBoxOffset)
                analogFilterLabel(6).Location = New Point(10, 145 + frmGlobal.LabelToTextBoxOffset)
                analogFilterCombo(4).Location = New Point(110, 145)
                analogFilterCombo(6).Location = New Point(110, 145)

                'make the analog stuff invisible
                analogCalLabel1(4).Visible = False
                analogCalLabel2(4).Visible = False
                analogCalLabel1(6).Visible = False
                analogCalLabel2(6).Visible = False
                analogCalButton(4).Visible = False
                analogCalButton(6).Visible = False


            Else
                'set the text
                analogFrame(4).Text = "Analog Input #5 "
                analogFrame(6).Text = "Analog Input #7 "

                'need to shift positions
                analogFilterLabel(4).Location = New Point(10, 95 + frmGlobal.LabelToTextBoxOffset)
                ' Back in analog mode, the filter returns to its normal row at 95, between offset
                ' (70) and voltage (120).
                analogFilterLabel(6).Location = New Point(10, 95 + frmGlobal.LabelToTextBoxOffset)
                analogFilterCombo(4).Location = New Point(110, 95)
                analogFilterCombo(6).Location = New Point(110, 95)

                'make the analog stuff visible
                analogCalLabel1(4).Visible = True
                analogCalLabel2(4).Visible = True
                analogCalLabel1(6).Visible = True
                analogCalLabel2(6).Visible = True
                analogCalButton(4).Visible = True
                analogCalButton(6).Visible = True

            End If

        Next

    End Sub


    Private Sub analogFilterComboSelectedIndexChanged(sender As Object, e As EventArgs)
        Dim arrayIndex As Integer
        Dim temp As MyComboBox
        Dim filterValue As Byte

        '---------------------------------------------------
        'Find array Index
        temp = CType(sender, MyComboBox)
        ' The Tag holds the input index set in SetupAnalog.
        arrayIndex = CInt(temp.Tag)

        filterValue = CByte(analogFilterCombo(arrayIndex).SelectedIndex)

        ' The whole setup block is sent only when the filter differs from engineData. This also
        ' keeps selections made from code by UpdateAnalog from causing a write.
        If frmGlobal.engineData.analogChannelFilter(arrayIndex) <> filterValue Then

            '---------------------------------------------------
            'Write to ECU
            frmGlobal.engineData.analogChannelFilter(arrayIndex) = filterValue
            Call frmEthernet.WriteSetupBlock()
        End If
    End Sub
    ''' <summary>
    ''' Outside setup, it compares the box's myValue with the decoded calValue. On a change it
    ''' stores the Single and its byte form, then sends the user data block.
    ''' </summary>
    Private Sub analogCalScaleTextLostFocus(sender As Object, e As EventArgs)
        Dim arrayIndex As Integer
        Dim temp As MyTextBox

        If Me.setupFlag = False Then
            '---------------------------------------------------
            'Find array Index
            temp = CType(sender, MyTextBox)
            arrayIndex = CInt(temp.Tag)

            '---------------------------------------------------
            'update values if changed
            If frmGlobal.engineData.analogChannelScale(arrayIndex).calValue <> analogCalScaleText(arrayIndex).myValue Then

                'Write to ECU
                frmGlobal.engineData.analogChannelScale(arrayIndex).calValue = analogCalScaleText(arrayIndex).myValue
                ' The byte array is updated as well because UpdateAnalog rebuilds calValue from
                ' calArray on every refresh.
                frmGlobal.engineData.analogChannelScale(arrayIndex).calArray = frmGlobal.SingleToByteArray(frmGlobal.engineData.analogChannelScale(arrayIndex).calValue)
                Call frmEthernet.WriteUserData()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Works the same way as the scale handler, but on the offset fields of
    ''' engineData.analogChannelOffset.
    ''' </summary>
    Private Sub analogCalOffsetTextLostFocus(sender As Object, e As EventArgs)
        Dim arrayIndex As Integer
        Dim temp As MyTextBox

        If Me.setupFlag = False Then
            '---------------------------------------------------
            'Find array Index
            temp = CType(sender, MyTextBox)
            arrayIndex = CInt(temp.Tag)

            '---------------------------------------------------
            'update values if changed
            If frmGlobal.engineData.analogChannelOffset(arrayIndex).calValue <> analogCalOffsetText(arrayIndex).myValue Then

                'Write to ECU
                frmGlobal.engineData.analogChannelOffset(arrayIndex).calValue = analogCalOffsetText(arrayIndex).myValue
                frmGlobal.engineData.analogChannelOffset(arrayIndex).calArray = frmGlobal.SingleToByteArray(frmGlobal.engineData.analogChannelOffset(arrayIndex).calValue)
                Call frmEthernet.WriteUserData()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Commits an edited analog name. The name is trimmed and fitted to 8 characters, then either
    ''' rejected and the stored name restored, or stored as string and bytes and sent, with visible
    ''' display windows told to rebuild their name lists.
    ''' </summary>
    Private Sub analogNameTextLostFocus(sender As Object, e As EventArgs)
        '---------------------------------------------------------------------
        'This function should only have to be called from the different 
        'data setup windows.  Not from other windows.

        Dim arrayIndex As Integer
        Dim temp As MyStringBox
        Dim nameString As String

        If Me.setupFlag = False Then

            '---------------------------------------------------
            'Find array Index
            temp = CType(sender, MyStringBox)
            arrayIndex = CInt(temp.Tag)

            '---------------------------------------------------
            'verify input data is ok
            nameString = analogNameText(arrayIndex).Text
            nameString = Trim(nameString)
            ' Names are fixed at 8 characters. "Boost" is padded to 8 by frmGlobal.pad, and
            ' "OilPressure" is cut to "OilPress". The stored nameString is compared in this same
            ' fitted form, so changing only surrounding spaces sends nothing.
            If Len(nameString) < 8 Then
                nameString = frmGlobal.pad(nameString, 8)
            Else
                nameString = Strings.Left(nameString, 8)
            End If
            ' If nothing is left after trimming, the stored name is put back and nothing is sent.
            If Trim(nameString) = "" Then
                frmMain.myMsgBox("Please Enter at least 1 character!", myMsgBoxType.Ok, False)
                analogNameText(arrayIndex).Text = frmGlobal.engineData.analogChannelName(arrayIndex).nameString
            Else
                '---------------------------------------------------
                'update values if changed
                If frmGlobal.engineData.analogChannelName(arrayIndex).nameString <> nameString Then
                    '---------------------------------------------------
                    'write to ECU
                    frmGlobal.engineData.analogChannelName(arrayIndex).nameString = nameString
                    ' The byte form is stored beside the string because UpdateAnalog rebuilds
                    ' nameString from nameArray.
                    frmGlobal.engineData.analogChannelName(arrayIndex).nameArray = frmGlobal.StringToByteArray(nameString)
                    Call frmEthernet.WriteUserData()

                    'update all forms that use this name
                    For ii = 0 To UBound(frmMain.frmDisplayArray)
                        ' Only visible display windows rebuild their name lists here. Hidden ones
                        ' are skipped.
                        If frmMain.frmDisplayArray(ii).Visible = True Then
                            frmMain.frmDisplayArray(ii).createDisplayNameArray()
                        End If
                    Next ii
                End If
                'put the name back in the Text Box with the original trimmed
                analogNameText(arrayIndex).Text = Trim(nameString)

            End If
            ' Runs after every accepted or rejected edit made outside setup.
            frmGlobal.updateAllFormsWithUserNames()
        End If
    End Sub


    ''' <summary>
    ''' Builds the user 2 sensor controls inside analogFrame(6) and leaves their visibility to
    ''' setupEnable.
    ''' </summary>
    Private Sub SetupUser2()
        Dim frameHeight As Integer
        Dim lineHeight As Integer
        Dim jj As Integer


        ' SelectedIndex is set from the stored user2TempSensorType before the handler is attached,
        ' so this first selection raises nothing. The stored type must be a valid index into
        ' tempSensorArray.
        user2Combo = New MyComboBox
        analogFrame(6).Controls.Add(user2Combo)
        user2Combo.Location = New Point(10, 20)
        user2Combo.Width = analogFrame(6).Width - 20
        user2Combo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        user2Combo.Items.Clear()
        For jj = 0 To UBound(frmGlobal.tempSensorArray)
            user2Combo.Items.Add(frmGlobal.tempSensorArray(jj).ToString())
        Next
        user2Combo.SelectedIndex = frmGlobal.engineData.user2TempSensorType
        AddHandler user2Combo.SelectedIndexChanged, AddressOf Me.User2ComboSelectedIndexChanged


        For jj = 0 To 2
            user2label(jj) = New Label
            analogFrame(6).Controls.Add(user2label(jj))
            user2label(jj).AutoSize() = True
        Next

        user2Button = New Button
        analogFrame(6).Controls.Add(user2Button)
        With user2Button
            .Width = 60
            .Text = "Calibrate"
            AddHandler .Click, AddressOf Me.user2ButtonClick
        End With

        ' Final layout: the combo is at y=45, the labels at 20 + 25*(jj+2) = 70, 95 and 120, and
        ' the button is right-aligned at x = 200 - 60 - 5 = 135, two pixels above the middle
        ' label.
        frameHeight = 20
        lineHeight = 25

        user2Combo.Location = New Point(10, frameHeight + lineHeight)
        user2Combo.Width = CInt(analogFrame(4).Width - 20)
        For jj = 0 To 2
            user2label(jj).Location = New Point(10, frameHeight + lineHeight * (jj + 2) + frmGlobal.LabelToTextBoxOffset)
        Next
        user2Button.Location = New Point(analogFrame(6).Width - user2Button.Width - 5, user2label(1).Top - 2)

    End Sub


    ''' <summary>
    ''' Builds the same set of controls as SetupUser2, but for user 1 inside analogFrame(4), using
    ''' the same layout values.
    ''' </summary>
    Private Sub SetupUser1()

        Dim frameHeight As Integer
        Dim lineHeight As Integer
        Dim jj As Integer

        user1Combo = New MyComboBox
        analogFrame(4).Controls.Add(user1Combo)
        user1Combo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        user1Combo.Items.Clear()
        For jj = 0 To UBound(frmGlobal.tempSensorArray)
            user1Combo.Items.Add(frmGlobal.tempSensorArray(jj).ToString())
        Next
        user1Combo.SelectedIndex = frmGlobal.engineData.user1TempSensorType
        AddHandler user1Combo.SelectedIndexChanged, AddressOf Me.User1ComboSelectedIndexChanged

        For jj = 0 To 2
            user1label(jj) = New Label
            analogFrame(4).Controls.Add(user1label(jj))
            user1label(jj).AutoSize() = True
        Next

        user1Button = New Button
        analogFrame(4).Controls.Add(user1Button)
        With user1Button
            .Width = 60
            .Text = "Calibrate"
            AddHandler .Click, AddressOf Me.user1ButtonClick
        End With

        frameHeight = 20
        lineHeight = 25
        user1Combo.Location = New Point(10, frameHeight + lineHeight)
        user1Combo.Width = CInt(analogFrame(4).Width - 20)
        For jj = 0 To 2
            user1label(jj).Location = New Point(10, frameHeight + lineHeight * (jj + 2) + frmGlobal.LabelToTextBoxOffset)
        Next
        user1Button.Location = New Point(analogFrame(4).Width - user1Button.Width - 5, user1label(1).Top - 2)

    End Sub

    ''' <summary>
    ''' Outside setup, a new sensor type for user 1, which uses table row 2, goes through these
    ''' steps in order. The type is stored, frmGlobal picks the thermistor resistances for that
    ''' type, the temperature table is recomputed and sent, and then the setup block holding the
    ''' type is sent. UpdateUser1 runs even when nothing changed.
    ''' </summary>
    Private Sub User1ComboSelectedIndexChanged(sender As Object, e As EventArgs)

        If Me.setupFlag = False Then
            If frmGlobal.engineData.user1TempSensorType <> user1Combo.SelectedIndex Then

                ' Setting SelectedIndex to the stored type in UpdateUser1 matches this comparison,
                ' so that refresh sends nothing.
                frmGlobal.engineData.user1TempSensorType = CByte(user1Combo.SelectedIndex)
                frmGlobal.pickThermistorResistance(frmGlobal.engineData.user1TempSensorType, 2)
                frmGlobal.ComputeTemperatureArray(frmGlobal.engineData.user1TempSensorType, 2)
                frmEthernet.WriteTemperatureArray(2)

                frmEthernet.WriteSetupBlock()
            End If
            Me.UpdateUser1()
        End If
    End Sub

    ''' <summary>
    ''' Follows the same sequence as the user 1 handler, for user 2 and table row 3.
    ''' </summary>
    Private Sub User2ComboSelectedIndexChanged(sender As Object, e As EventArgs)
        If Me.setupFlag = False Then
            If frmGlobal.engineData.user2TempSensorType <> user2Combo.SelectedIndex Then

                frmGlobal.engineData.user2TempSensorType = CByte(user2Combo.SelectedIndex)
                frmGlobal.pickThermistorResistance(frmGlobal.engineData.user2TempSensorType, 3)
                frmGlobal.ComputeTemperatureArray(frmGlobal.engineData.user2TempSensorType, 3)
                frmEthernet.WriteTemperatureArray(3)
                Call frmEthernet.WriteSetupBlock()
            End If
            Me.UpdateUser2()
        End If

    End Sub

    ''' <summary>
    ''' Lost-focus handler for a user 1 resistance entry whose Tag is 0 to 2, one per reference
    ''' point. The new resistance is stored and sent before the table is recomputed. If
    ''' ComputeTemperatureArray returns False, the old value is restored, sent again, and the labels
    ''' are redrawn.
    ''' </summary>
    Private Sub User1TextLostFocus(sender As Object, e As EventArgs)
        If Me.setupFlag = False Then
            Dim temp As MyTextBox
            Dim index As Integer
            Dim newvalue As UInt16
            Dim oldvalue As UInt16
            Dim goodFlag As Boolean

            temp = CType(sender, MyTextBox)
            index = CInt(temp.Tag)

            Select Case index

                Case 0 To 2
                    ' Convert.ToUInt16 rounds the Single to the nearest whole number and throws an
                    ' OverflowException outside 0 to 65535.
                    newvalue = System.Convert.ToUInt16(temp.SingleValue)

                    oldvalue = frmGlobal.engineData.tempSensorResistance(2, index)
                    '------------Update All Numbers to ECU --------------------------
                    If newvalue <> frmGlobal.engineData.tempSensorResistance(2, index) Then
                        frmGlobal.engineData.tempSensorResistance(2, index) = newvalue
                        Call frmEthernet.WriteSetupBlock()
                        ' The table is computed from row 2 with the changed point. On success only
                        ' the table is sent, because the setup block has already gone out.
                        goodFlag = frmGlobal.ComputeTemperatureArray(frmGlobal.engineData.user1TempSensorType, 2)
                        If goodFlag = True Then
                            Call frmEthernet.WriteTemperatureArray(2)
                        Else
                            'restore to old Value
                            frmGlobal.engineData.tempSensorResistance(2, index) = oldvalue
                            Call frmEthernet.WriteSetupBlock()
                            Call Me.UpdateUser1()
                        End If
                    End If
                Case Else
                    MsgBox("Not Defined")
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Handles a user 2 resistance entry the same way as the user 1 handler, using row 3 of
    ''' tempSensorResistance and user2TempSensorType.
    ''' </summary>
    Private Sub User2TextLostFocus(sender As Object, e As EventArgs)
        If Me.setupFlag = False Then
            Dim temp As MyTextBox
            Dim index As Integer
            Dim newvalue As UInt16
            Dim oldvalue As UInt16
            Dim goodFlag As Boolean

            temp = CType(sender, MyTextBox)
            index = CInt(temp.Tag)

            Select Case index

                Case 0 To 2
                    newvalue = System.Convert.ToUInt16(temp.SingleValue)
                    oldvalue = frmGlobal.engineData.tempSensorResistance(3, index)
                    '------------Update All Numbers to ECU --------------------------
                    If newvalue <> frmGlobal.engineData.tempSensorResistance(3, index) Then
                        frmGlobal.engineData.tempSensorResistance(3, index) = newvalue
                        Call frmEthernet.WriteSetupBlock()
                        goodFlag = frmGlobal.ComputeTemperatureArray(frmGlobal.engineData.user2TempSensorType, 3)
                        If goodFlag = True Then
                            Call frmEthernet.WriteTemperatureArray(3)
                        Else
                            'restore to old Value
                            frmGlobal.engineData.tempSensorResistance(3, index) = oldvalue
                            Call frmEthernet.WriteSetupBlock()
                            Call Me.UpdateUser2()
                        End If
                    End If
                Case Else
                    MsgBox("Not Defined")
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Redraws the user 1 controls from engineData and shows the combo. Each label gives a
    ''' reference temperature with the resistance from tempSensorResistance(2, k), converted by
    ''' EcuUnitsToTempResistance.
    ''' </summary>
    Private Sub UpdateUser1()
        Dim jj As Integer
        Dim flag As Boolean

        'set the Combo box
        user1Combo.Visible = True
        ' Type 0 hides the three labels, and any other type shows them.
        If frmGlobal.engineData.user1TempSensorType = 0 Then
            flag = False
        Else
            flag = True
        End If

        For jj = 0 To 2
            user1label(jj).Visible = flag
        Next
        ' systemTempType 0 selects Fahrenheit. 32, 68 and 176 °F are the same temperatures as 0,
        ' 20 and 80 °C, so both branches describe the same three points.
        If frmGlobal.engineData.systemTempType = 0 Then
            'user is setup for English Units
            user1label(0).Text = " 32 (" & frmGlobal.myDegChar & "F) ~ " & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(2, 0)) & " Ohms"
            user1label(1).Text = " 68 (" & frmGlobal.myDegChar & "F) ~ " & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(2, 1)) & " Ohms"
            user1label(2).Text = "176 (" & frmGlobal.myDegChar & "F) ~ " & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(2, 2)) & " Ohms"

        Else
            'user is setup for Metric Units
            user1label(0).Text = " 0 (" & frmGlobal.myDegChar & "C) ~ " & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(2, 0)) & " Ohms"
            user1label(1).Text = "20 (" & frmGlobal.myDegChar & "C) ~ " & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(2, 1)) & " Ohms"
            user1label(2).Text = "80 (" & frmGlobal.myDegChar & "C) ~ " & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(2, 2)) & " Ohms"

        End If

        'set Label Texts and all
        user1Combo.SelectedIndex = frmGlobal.engineData.user1TempSensorType
        ' Enabled is the reverse of the visibility set above. Labels shown for a nonzero type are
        ' greyed out, and hidden ones for type 0 stay enabled.
        If frmGlobal.engineData.user1TempSensorType = 0 Then
            flag = True
        Else
            flag = False
        End If
        For jj = 0 To 2
            user1label(jj).Enabled = flag
        Next

    End Sub


    ''' <summary>
    ''' Redraws the user 2 labels and combo from row 3 in the same way as UpdateUser1, but leaves
    ''' the combo's visibility to setupEnable.
    ''' </summary>
    Private Sub UpdateUser2()
        Dim jj As Integer
        Dim flag As Boolean

        If frmGlobal.engineData.user2TempSensorType = 0 Then
            flag = False
        Else
            flag = True
        End If

        For jj = 0 To 2
            user2label(jj).Visible = flag
        Next
        If frmGlobal.engineData.systemTempType = 0 Then
            'user is setup for English Units
            user2label(0).Text = " 32 (" & frmGlobal.myDegChar & "F) ~ " & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(3, 0)) & " Ohms"
            user2label(1).Text = " 68 (" & frmGlobal.myDegChar & "F) ~" & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(3, 1)) & " Ohms"
            user2label(2).Text = "176 (" & frmGlobal.myDegChar & "F) ~" & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(3, 2)) & " Ohms"
        Else
            'user is setup for Metric Units
            user2label(0).Text = " 0 (" & frmGlobal.myDegChar & "C) ~" & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(3, 0)) & " Ohms"
            user2label(1).Text = "20 (" & frmGlobal.myDegChar & "C) ~" & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(3, 1)) & " Ohms"
            user2label(2).Text = "80 (" & frmGlobal.myDegChar & "C) ~" & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(3, 2)) & " Ohms"
        End If

        'set Label Texts and all
        user2Combo.SelectedIndex = frmGlobal.engineData.user2TempSensorType
        If frmGlobal.engineData.user2TempSensorType = 0 Then
            flag = True
        Else
            flag = False
        End If
        For jj = 0 To 2
            user2label(jj).Enabled = flag
        Next

    End Sub

    ''' <summary>
    ''' Tells frmSensor1 through the shared thermistorCalIndex to work on table row 2, the row for
    ''' user 1. It shows that form modally, then redraws the labels from whatever resistances are in
    ''' engineData afterwards.
    ''' </summary>
    Private Sub user1ButtonClick(sender As Object, e As EventArgs)
        frmGlobal.thermistorCalIndex = 2
        frmSensor1.ShowDialog(Me)
        Me.UpdateUser1()

    End Sub

    ''' <summary>
    ''' Does the same for user 2, selecting table row 3 before frmSensor1 is shown.
    ''' </summary>
    Private Sub user2ButtonClick(sender As Object, e As EventArgs)
        frmGlobal.thermistorCalIndex = 3

        frmSensor1.ShowDialog(Me)
        Me.UpdateUser2()

    End Sub

    ''' <summary>
    ''' Opens a calibration dialog for one analog input, passing the input number from the button's
    ''' Tag and the input's current name. After the dialog closes, every form's user names are
    ''' refreshed.
    ''' </summary>
    Private Sub analogCalButton_Click(sender As Object, e As EventArgs)
        Dim inputNumber As Byte
        Dim inputName As String
        Dim form As frmSetupUserData1

        ' The Tag is the index 0 to 7 that SetupAnalog stored, so it also indexes
        ' analogChannelName.
        inputNumber = CByte(DirectCast(sender, System.Windows.Forms.Button).Tag)
        inputName = frmGlobal.engineData.analogChannelName(inputNumber).nameString

        form = New frmSetupUserData1(inputNumber, inputName)
        form.ShowDialog(Me)
        frmGlobal.updateAllFormsWithUserNames()
        ' A form shown with ShowDialog is only hidden when it closes, so it is disposed here after
        ' use.
        form.Dispose()

    End Sub
End Class
