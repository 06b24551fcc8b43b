''' <summary>
''' Setup window for the engine, ignition, rev-limit, TDC and ignition-enable settings held in
''' engineData. The constructor creates the controls built in code, and InitTabs lays out every tab
''' once. SetupWindow then raises setupFlag, restores the saved position, calls loadData to copy
''' engineData into the controls, and lowers setupFlag again. While setupFlag is False, each change
''' handler converts its control's value, compares it with engineData, stores it and calls
''' WriteSetupBlock. Many handlers then re-run enablePeakAndPolarity, EnableCylinders or
''' setupEngineTab so that dependent controls update, and several also refresh other open windows
''' that show the same settings.
''' </summary>
Public Class frmSetup

    ''' <summary>
    ''' Indices into ignitionEnableCheckBox. Index 0 sits in ignitionEnableBox on the ignition tab,
    ''' and indices 1 to 7 sit in ignitionEnableFrame. The three user slots must stay consecutive,
    ''' because the code addresses them as IGNITION_ENABLE_USER_1 + index for index 0 to 2.
    ''' </summary>
    Const IGNITION_ENABLE As Integer = 0
    Const IGNITION_ENABLE_AIR As Integer = 1
    Const IGNITION_ENABLE_WATER As Integer = 2
    Const IGNITION_ENABLE_STARTING As Integer = 3
    Const IGNITION_ENABLE_CYLINDER As Integer = 4
    Const IGNITION_ENABLE_USER_1 As Integer = 5
    Const IGNITION_ENABLE_USER_2 As Integer = 6
    Const IGNITION_ENABLE_USER_3 As Integer = 7

    ''' <summary>
    ''' Slot in saveWindow that holds this form's position and state. The same number is written to
    ''' windowWithFocus when the form is activated.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' While True, every guarded change handler returns without touching engineData, so the
    ''' SelectedIndex and Checked assignments made while loading do not write back. It starts True
    ''' in the constructor and is lowered only at the end of SetupWindow.
    ''' </summary>
    Dim setupFlag As Boolean
    ''' <summary>
    ''' VB array bounds are inclusive. That gives four TDC row titles, plus eight label, tooth and
    ''' angle triples, one column per possible cylinder.
    ''' </summary>
    Dim cylinderTitle(3) As Label
    Dim cylinderLabel(7) As Label
    Dim cylinderToothText(7) As MyTextBox
    Dim cylinderAngleText(7) As MyTextBox
    Dim cylinderOrderButton As Button
    Dim ignitionEnableFrame As MyFrameBox
    Dim ignitionEnableCheckBox(7) As CheckBox
    ''' <summary>
    ''' Pulse-to-sync controls created in code. p2sLabel has five entries, and entry 4 is left with
    ''' empty text. p2sTextBox 0, 1 and 2 hold the voltage delta, switch percent and switch RPM,
    ''' matching the Tag each box carries.
    ''' </summary>
    Dim p2sChannel As MyComboBox
    Dim p2sTextBox(2) As MyTextBox
    Dim p2sLabel(4) As Label
    Dim p2sCheckBox As CheckBox
    ''' <summary>
    ''' Index 0 is the primary rev limit and index 1 the two-step limit. The Tag on each child
    ''' control carries this index to the shared handlers.
    ''' </summary>
    Dim revLimitFrame(1) As MyFrameBox
    Dim revLimitEnable(1) As CheckBox
    Dim revLimitRpmLabel(1) As Label
    Dim revLimitRpmText(1) As MyTextBox
    Dim revLimitDbRpmLabel(1) As Label
    Dim revLimitDbRpmText(1) As MyTextBox
    Dim twoStepLabel As Label
    Dim twoStepSwitchCombo As MyComboBox
    Dim twoStepInvertCheck As CheckBox

    ''' <summary>
    ''' setupFlag is set right after InitializeComponent, so events raised by the layout and item
    ''' filling below cannot reach engineData.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        setupFlag = True
        windowNumber = 4
        Me.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        Dim index As Integer

        'add to sync frame
        p2sChannel = New MyComboBox
        ' These controls live inside SyncFrame, so the coordinates InitEngineTab gives them are
        ' relative to that 200-pixel-wide frame.
        SyncFrame.Controls.Add(p2sChannel)

        For index = 0 To UBound(p2sLabel)
            p2sLabel(index) = New Label
            SyncFrame.Controls.Add(p2sLabel(index))
        Next

        For index = 0 To UBound(p2sTextBox)
            p2sTextBox(index) = New MyTextBox
            SyncFrame.Controls.Add(p2sTextBox(index))
        Next

        p2sCheckBox = New CheckBox
        SyncFrame.Controls.Add(p2sCheckBox)


        ' Runs only after the pulse-to-sync controls exist, because InitEngineTab positions them
        ' and attaches their handlers and would otherwise meet Nothing.
        InitTabs()

    End Sub

    ''' <summary>
    ''' windowWithFocus takes this form's number on activation and goes back to 0 on deactivation,
    ''' so it reflects whether this window holds focus.
    ''' </summary>
    Private Sub frmSetup_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 4
    End Sub

    Private Sub frmSetup_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Only a close by the user clears the open flag, so a close for any other reason leaves it
    ''' set.
    ''' </summary>
    Private Sub frmSetup_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        ' The window state is stored on every close, whatever the reason.
        saveWindow(windowNumber).windowState = Me.WindowState

        ' When overrideDisposeFlag is True, the close is cancelled and the form is only hidden.
        ' The same instance and its code-built controls then survive for the next SetupWindow
        ' call.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' Shows the form filled from engineData. setupFlag is raised before loadData so its
    ''' assignments do not fire writes, and it is lowered only after loading and just before the
    ''' form becomes visible. The saved position and a fixed 770 by 241 client size are applied only
    ''' in the Normal state, and then the saved window state is restored.
    ''' </summary>
    Public Sub SetupWindow()

        setupFlag = True

        saveWindow(windowNumber).open = True

        If Me.WindowState = FormWindowState.Normal Then

            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Point(770, 241)

        End If

        Me.WindowState = saveWindow(windowNumber).windowState

        loadData()

        setupFlag = False
        Me.Visible = True

    End Sub

    ''' <summary>
    ''' Stores the bounds only in the Normal state, so a minimized or maximized form never
    ''' overwrites the last restored position and size. It is called at the end of every user resize
    ''' or move.
    ''' </summary>
    Public Sub SaveFormPosition()

        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    ''' <summary>
    ''' Keeps the tab control filling the whole client area after every size change.
    ''' </summary>
    Private Sub frmSetup_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        'tabs
        SetupTabControl.Top = 0
        SetupTabControl.Left = 0
        SetupTabControl.Width = Me.ClientRectangle.Width
        SetupTabControl.Height = Me.ClientRectangle.Height

    End Sub

    Private Sub frmSetup_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()
    End Sub

    ''' <summary>
    ''' Tabs are a fixed 100 by 20 pixels and owner-drawn, so their captions appear only through
    ''' SetupTabControl_DrawItem. The order of the init calls matters. initEnableTab places
    ''' ignitionEnableCheckBox(0) inside ignitionEnableBox, which InitIgnitionTab has already sized
    ''' and placed. initEnableTab also sets the captions of the crank and cam frames on the engine
    ''' tab.
    ''' </summary>
    Public Sub InitTabs()

        SetupTabControl.Appearance = TabAppearance.Normal
        SetupTabControl.DrawMode = TabDrawMode.OwnerDrawFixed
        SetupTabControl.SizeMode = TabSizeMode.Fixed
        SetupTabControl.ItemSize = New Size(100, 20)

        EngineTab.BackColor = System.Drawing.SystemColors.MenuBar
        IgnitionTab.BackColor = System.Drawing.SystemColors.MenuBar
        RevLimitTab.BackColor = System.Drawing.SystemColors.MenuBar
        tdcTab.BackColor = System.Drawing.SystemColors.MenuBar
        EnableTab.BackColor = System.Drawing.SystemColors.MenuBar

        'initialize the tabs
        InitEngineTab()
        InitIgnitionTab()
        InitRevLimitTab()
        initTdcTab()
        initEnableTab()

    End Sub

    ''' <summary>
    ''' One-time layout of the engine tab. Each combo is filled from its global array in array
    ''' order, so that SelectedIndex always equals the stored engineData type code. The method
    ''' builds the crank frame (TriggerFrame), the cam frame (SyncFrame) and the pulse-to-sync rows,
    ''' while their visibility is decided later by enablePeakAndPolarity.
    ''' </summary>
    Private Sub InitEngineTab()

        Const labelOffset As Integer = 10
        Const sectionOffset As Integer = 10

        Dim index As Integer

        'Number of Cylinders

        CrankFrame.Visible = False

        CylinderFrame.Location = New Point(5, 5)
        CylinderFrame.Width = 120
        CylinderFrame.Height = 55

        CylinderCombo.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        CylinderCombo.Items.Clear()
        CylinderCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        CylinderCombo.Location = New Point(10, 20)
        CylinderCombo.Width = 100

        'add data to array
        For index = 0 To UBound(numberOfCylindersArray)
            ' Item order must follow numberOfCylindersArray, because setupEngineTab selects by
            ' engineData.numberOfCylindersType and the change handler stores SelectedIndex back as
            ' that type.
            CylinderCombo.Items.Add(numberOfCylindersArray(index).ToString)
        Next

        'load control
        LoadControlFrame.Location = New Point(5, 70)
        LoadControlFrame.Width = 120
        LoadControlFrame.Height = 55

        LoadControlCombo.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        LoadControlCombo.Items.Clear()
        LoadControlCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        LoadControlCombo.Location = New Point(10, 25)
        LoadControlCombo.Width = 100

        'add data to array
        For index = 0 To UBound(loadControlArray)
            LoadControlCombo.Items.Add(loadControlArray(index).ToString)
        Next

        'Tach Signal

        tachFrame.Location = New Point(5, 135)
        tachFrame.Width = 120
        tachFrame.Height = 70

        tachCombo.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        tachCombo.Location = New Point(10, 20)
        tachCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        tachCombo.Width = 100

        'clear out data
        tachCombo.Items.Clear()

        'add data
        For index = 0 To UBound(numberOfTachPulsesArray)
            tachCombo.Items.Add(numberOfTachPulsesArray(index))
        Next

        'Tach duty cylce 
        tachDutyCheckBox.Location = New Point(tachCombo.Left, tachCombo.Bottom + 8)

        'Trigger Type
        TriggerFrame.Location = New Point(135, 5)
        ' Frames sit in columns with 10-pixel gaps. The 120-wide left column at x=5 ends at 125,
        ' so the trigger frame starts at 135. That frame is 200 wide, so the cam frame starts at
        ' 345 and the engine-type frame at 555.
        TriggerFrame.Width = 200
        TriggerFrame.Height = 200

        TriggerTypeCombo.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        TriggerTypeCombo.Items.Clear()
        TriggerTypeCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        TriggerTypeCombo.Location = New Point(10, 55)
        TriggerTypeCombo.Width = 180

        'add data
        For index = 0 To UBound(triggerWheelTypeArray)
            TriggerTypeCombo.Items.Add(triggerWheelTypeArray(index).ToString)
        Next

        TriggerSensorCombo.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        TriggerSensorCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        TriggerSensorCombo.Location = New Point(10, 20)
        TriggerSensorCombo.Width = 180

        'clear out old data in comboboxes
        TriggerSensorCombo.Items.Clear()

        'add data
        For index = 0 To UBound(triggerSensorTypeArray)
            TriggerSensorCombo.Items.Add(triggerSensorTypeArray(index).ToString)
        Next


        ' The label is moved down by LabelToTextBoxOffset from the combo at y=90 so that its text
        ' lines up with the combo text. Throughout this form the same offset is added to labels or
        ' subtracted from boxes.
        triggerLabel.Text = "Pulse Filter"
        triggerLabel.Location = New Point(labelOffset, 90 + LabelToTextBoxOffset)
        triggerLabel.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        With TriggerFilterCombo

            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Location = New Point(80, 90)
            .Width = 110
            .Items.Clear()

            'add data
            For index = 0 To UBound(triggerFilterTypeArray)
                .Items.Add(triggerFilterTypeArray(index))
            Next

        End With

        TriggerPolarityCheck.Location = New Point(10, 125)
        TriggerPeakCheck.Location = New Point(10, 145)
        TriggerPolarityCheck.Text = "Positive Going Zero Crossing"
        TriggerPeakCheck.Text = "Peak Track Low"
        TriggerPeakCheck.Visible = False

        sensitivityLabel.Text = "Gap Sensitivity"
        sensitivityLabel.Location = New Point(labelOffset, 165)

        sensitivityCombo.Location = New Point(90, sensitivityLabel.Top - LabelToTextBoxOffset)
        sensitivityCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        sensitivityCombo.Width = 100

        TriggerPolarityCheck.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        TriggerPeakCheck.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        sensitivityCombo.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        sensitivityLabel.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        TriggerPeakCheck.Visible = False


        'sync type
        syncToothText.Location = New Point(100, 84)
        ' The sync tooth box and label take y=84. p2sLabel(3) and p2sTextBox(2) later reuse this
        ' spot, and enablePeakAndPolarity shows either the sync-tooth pair or the switch-RPM pair,
        ' not both.
        syncToothLabel.Location = New Point(labelOffset, 84 + LabelToTextBoxOffset)

        SyncPolarityCheck.Location = New Point(labelOffset, syncToothLabel.Bottom + 7)
        SyncPeakCheck.Location = New Point(labelOffset, SyncPolarityCheck.Bottom + 7)
        ' run2SyncCheckBox and random2SyncCheckBox share one position below SyncPeakCheck. Whether
        ' each one shows is left to enablePeakAndPolarity and enableRandom2Sync.
        run2SyncCheckBox.Location = New Point(labelOffset, SyncPeakCheck.Bottom + 7)
        run2SyncCheckBox.Text = "Run-2-Sync"

        random2SyncCheckBox.Location = New Point(labelOffset, SyncPeakCheck.Bottom + 7)
        random2SyncCheckBox.Text = "Random-2-Sync"

        syncToothLabel.Text = "Sync Tooth"
        SyncPolarityCheck.Text = "Positive Going Zero Crossing"
        SyncPeakCheck.Text = "Peak Track Low"

        'Missing Tooth Sensitivity 
        SyncPeakCheck.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        SyncPolarityCheck.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        ' sensitivityCombo is filled here; the earlier block only gives it its position, width and
        ' font.
        With sensitivityCombo
            .Items.Clear()
            For index = 0 To UBound(missingToothSensitivityArray)
                .Items.Add(missingToothSensitivityArray(index))
            Next
        End With


        SyncFrame.Location = New Point(345, 5)
        SyncFrame.Width = 200
        SyncFrame.Height = 200

        SyncPulseCombo.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        SyncPulseCombo.Items.Clear()
        SyncPulseCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        SyncPulseCombo.Location = New Point(10, 55)
        SyncPulseCombo.Width = 180

        'clear old data
        SyncPulseCombo.Items.Clear()

        'add data
        For index = 0 To UBound(syncPulsesArray)
            SyncPulseCombo.Items.Add(syncPulsesArray(index).ToString)
        Next


        SyncSensorCombo.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        SyncSensorCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        SyncSensorCombo.Location = New Point(10, 20)
        SyncSensorCombo.Width = 180

        'clear out old data in comboboxes
        SyncSensorCombo.Items.Clear()

        'add data
        For index = 0 To UBound(syncSensorTypeArray)
            SyncSensorCombo.Items.Add(syncSensorTypeArray(index).ToString)
        Next


        ' The sync tooth takes whole numbers from 0 to 120. syncToothText_LostFocus narrows the
        ' value with CByte, and this range keeps it inside a Byte.
        With syncToothText
            .myMinValue = 0
            .myMaxValue = 120
            .myFormat = "F0"
            .Width = 50
            .TextAlign = HorizontalAlignment.Center
        End With

        'Engine Type
        TypeFrame.Location = New Point(555, 5)
        TypeFrame.Width = 200
        TypeFrame.Height = 85

        TypeCombo.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        TypeCombo.Items.Clear()
        TypeCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        TypeCombo.Location = New Point(10, 20)
        TypeCombo.Width = 180

        For index = 0 To UBound(engineTypeArray)
            TypeCombo.Items.Add(engineTypeArray(index).ToString)
        Next

        'pulse 2 sync

        For index = 0 To UBound(p2sLabel)
            With p2sLabel(index)
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            End With
        Next

        ' Channel sits under SyncSensorCombo. Switch RPM (p2sLabel(3)) takes the sync tooth spot,
        ' and Valid Voltage Delta and Switch Percent stack beneath it, each starting sectionOffset
        ' (10) below the bottom of the previous label. The labels are AutoSize, so each Bottom
        ' depends on the font height.
        p2sLabel(0).Location = New Point(labelOffset, SyncSensorCombo.Bottom + sectionOffset)
        p2sLabel(3).Location = New Point(syncToothLabel.Location)
        p2sLabel(1).Location = New Point(labelOffset, p2sLabel(3).Bottom + sectionOffset)
        p2sLabel(2).Location = New Point(labelOffset, p2sLabel(1).Bottom + sectionOffset)

        p2sLabel(0).Text = "Channel"
        p2sLabel(1).Text = "Valid Voltage Delta"
        p2sLabel(2).Text = "Switch Percent"
        p2sLabel(3).Text = "Switch RPM"
        p2sLabel(4).Text = ""

        p2sCheckBox.Location = New Point(labelOffset, p2sLabel(2).Bottom + sectionOffset)
        p2sCheckBox.Text = "Switch on Minimum Value"

        With p2sChannel
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Width = 100
            ' Right-aligns the combo inside the 200-wide SyncFrame: x = 200 - 100 - 10 = 90.
            .Location = New Point(SyncFrame.Width - .Width - 10, p2sLabel(0).Top - LabelToTextBoxOffset)

            .Items.Clear()

            For index = 0 To UBound(pulse2SyncChannelArray)
                .Items.Add(pulse2SyncChannelArray(index))
            Next
            ' The handler is attached only after the items are filled. Later index changes made by
            ' setupEngineTab still reach it, and setupFlag keeps them from writing during a load.
            AddHandler .SelectedIndexChanged, AddressOf p2sChannelSelectedIndexChanged
        End With

        With p2sCheckBox
            .AutoSize = True
            AddHandler .CheckedChanged, AddressOf p2sCheckBoxCheckChanged
        End With


        For index = 0 To UBound(p2sTextBox)
            With p2sTextBox(index)
                .TextAlign = HorizontalAlignment.Center
                .Width = 75
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                ' Tag carries the array index, so the single p2sTextBoxLostFocus handler can tell
                ' which setting the box holds.
                .Tag = index
                AddHandler .LostFocus, AddressOf p2sTextBoxLostFocus
            End With

        Next

        ' Each box is right-aligned at x = 200 - 75 - 10 = 115 and raised by LabelToTextBoxOffset.
        ' Boxes 0, 1 and 2 line up with labels 1, 2 and 3, so box 2 (Switch RPM) follows label 3
        ' into the sync tooth spot.
        p2sTextBox(0).Location = New Point(SyncFrame.Width - p2sTextBox(0).Width - labelOffset, p2sLabel(1).Top - LabelToTextBoxOffset)
        p2sTextBox(1).Location = New Point(SyncFrame.Width - p2sTextBox(1).Width - labelOffset, p2sLabel(2).Top - LabelToTextBoxOffset)
        p2sTextBox(2).Location = New Point(SyncFrame.Width - p2sTextBox(2).Width - labelOffset, p2sLabel(3).Top - LabelToTextBoxOffset)

    End Sub

    ''' <summary>
    ''' Lays out the ignition tab. The ignition type combo follows ignitionTypeArray order, so
    ''' SelectedIndex equals engineData.ignitionType. Sizes are set before the locations at the end
    ''' because each frame's location chains off the Right or Bottom of an earlier one.
    ''' </summary>
    Private Sub InitIgnitionTab()

        ignitionEnableBox.Text = "Ignition "
        ignitionEnableBox.Width = 140
        ignitionEnableBox.Height = 50

        IgnitionTypeFrame.Width = 140
        IgnitionTypeFrame.Height = 120

        IgnitionTypeCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        IgnitionTypeCombo.Location = New Point(10, 30)

        smartCoilCheck.Location = New Point(10, 65)
        smartCoilCheck.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        smartCoilCheck.Text = "Enable external" & vbCrLf & "coil drivers." & vbCrLf & "(Fire on rising edge)"

        IgnitionTypeCombo.Width = 120
        IgnitionTypeCombo.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        IgnitionTypeCombo.Items.Clear()

        For index As Integer = 0 To UBound(ignitionTypeArray)
            IgnitionTypeCombo.Items.Add(ignitionTypeArray(index).ToString)
        Next

        'borders
        IgnRangeFrame.Size = New Point(140, 90)
        ChargeTimeFrame.Width = 140
        ChargeTimeFrame.Height = 90

        'locations
        ignitionEnableBox.Location = New Point(10, 10)
        IgnitionTypeFrame.Location = New Point(10, ignitionEnableBox.Bottom + 10)
        ' Frames chain left to right. ignitionEnableBox at (10,10) is 50 high, which puts
        ' IgnitionTypeFrame at y=70. IgnRangeFrame starts at 10 + 140 + 10 = 160, and
        ' ChargeTimeFrame at 160 + 140 + 10 = 310.
        IgnRangeFrame.Location = New Point(IgnitionTypeFrame.Right + 10, 10)
        ChargeTimeFrame.Location = New Point(IgnRangeFrame.Right + 10, ignitionEnableBox.Top)

    End Sub

    ''' <summary>
    ''' Builds both rev-limit frames in code, each with an RPM box, a drop-RPM box and an enable
    ''' box. Every control is tagged with its frame index, so three shared handlers can tell primary
    ''' (0) from two-step (1). The two-step frame also gets the arm-switch combo and the invert box.
    ''' Ranges and values come later from setupRevLimit.
    ''' </summary>
    Public Sub InitRevLimitTab()

        Dim index As Integer

        For index = 0 To UBound(revLimitFrame)
            revLimitFrame(index) = New MyFrameBox
            RevLimitTab.Controls.Add(revLimitFrame(index))

        Next

        For index = 0 To UBound(revLimitRpmLabel)

            revLimitRpmLabel(index) = New Label
            revLimitFrame(index).Controls.Add(revLimitRpmLabel(index))
            With revLimitRpmLabel(index)
                .AutoSize = True
            End With

            revLimitRpmText(index) = New MyTextBox
            revLimitFrame(index).Controls.Add(revLimitRpmText(index))
            With revLimitRpmText(index)
                .Tag = index
                AddHandler .LostFocus, AddressOf revlimitRpmTextLostFocus
            End With

            revLimitDbRpmLabel(index) = New Label
            revLimitFrame(index).Controls.Add(revLimitDbRpmLabel(index))
            With revLimitDbRpmLabel(index)
                .AutoSize = True
            End With

            revLimitDbRpmText(index) = New MyTextBox
            revLimitFrame(index).Controls.Add(revLimitDbRpmText(index))
            With revLimitDbRpmText(index)
                .Tag = index
                AddHandler .LostFocus, AddressOf revlimitdbTextLostFocus
            End With

            revLimitEnable(index) = New CheckBox
            revLimitFrame(index).Controls.Add(revLimitEnable(index))
            With revLimitEnable(index)
                .Tag = index
                AddHandler .CheckedChanged, AddressOf revLimitEnableCheckedChanged
            End With

        Next

        'primary rev limit
        revLimitFrame(0).Text = "Primary Rev Limit  "
        revLimitFrame(0).Location = New Point(5, 5)
        revLimitFrame(0).Width = 200
        revLimitFrame(0).Height = 185
        revLimitRpmLabel(0).Text = "RPM"
        revLimitEnable(0).Text = "Enable"
        revLimitDbRpmLabel(0).Text = "Drop RPM"

        'secondary rev limit
        revLimitFrame(1).Location = New Point(revLimitFrame(0).Right + 10, 5)
        revLimitFrame(1).Width = 200
        revLimitFrame(1).Height = 185
        revLimitFrame(1).Text = "Two Step Rev Limit"
        revLimitRpmLabel(1).Text = "RPM"
        revLimitEnable(1).Text = "Enable"
        revLimitDbRpmLabel(1).Text = "Drop RPM"

        'twoStepLabel
        twoStepLabel = New Label

        revLimitFrame(1).Controls.Add(twoStepLabel)

        With twoStepLabel
            .Text = "Arm Switch"
            .AutoSize = True
        End With

        'switch combo
        twoStepSwitchCombo = New MyComboBox
        revLimitFrame(1).Controls.Add(twoStepSwitchCombo)

        With twoStepSwitchCombo
            .Items.Clear()
            .Items.Add("Switch #1")
            .Items.Add("Switch #2")
            ' The selection is set before AddHandler in this same block, so the selection change
            ' event is not handled here.
            .SelectedIndex = 0
            .Width = 90
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            AddHandler .SelectedIndexChanged, AddressOf twoStepSwitchCombo_selectedIndexChanged
        End With

        'invert check
        twoStepInvertCheck = New CheckBox
        revLimitFrame(1).Controls.Add(twoStepInvertCheck)

        With twoStepInvertCheck
            .Text = "Invert"
            .AutoSize = True
            AddHandler .CheckedChanged, AddressOf twoStepInvertCheck_CheckChanged
        End With


        ' Both frames use the same vertical layout: the enable box at y=15, then the RPM and
        ' drop-RPM rows 10 pixels apart. Boxes placed at x=100 here are moved to x=75 by
        ' setupRevLimit.
        For index = 0 To 1

            revLimitEnable(index).Location = New Point(10, 15)

            revLimitRpmLabel(index).Location = New Point(10, revLimitEnable(index).Bottom + 10)

            revLimitRpmText(index).Location = New Point(100, revLimitRpmLabel(index).Top - LabelToTextBoxOffset)

            revLimitDbRpmLabel(index).Location = New Point(10, revLimitRpmLabel(index).Bottom + 10)

            revLimitDbRpmText(index).Location = New Point(100, revLimitDbRpmLabel(index).Top - LabelToTextBoxOffset)

        Next

        ' The arm-switch row follows the two-step drop-RPM row. The combo starts 10 pixels to the
        ' right of the AutoSize label, so its x depends on the label's text width.
        twoStepLabel.Location = New Point(10, revLimitDbRpmLabel(1).Bottom + 10)
        twoStepSwitchCombo.Location = New Point(twoStepLabel.Right + 10, twoStepLabel.Top - LabelToTextBoxOffset)
        twoStepInvertCheck.Location = New Point(10, twoStepLabel.Bottom + 10)

    End Sub

    ''' <summary>
    ''' Builds the TDC grid. It has eight columns, one per cylinder, each with a heading label over
    ''' a tooth box and an angle box. Four row titles sit on the left and the pairing button sits at
    ''' the bottom. Every control is tagged with its column so that two shared LostFocus handlers
    ''' can find the engineData entry.
    ''' </summary>
    Private Sub initTdcTab()

        Const xOffset As Integer = 200
        Dim index As Integer

        tdcFrame.Location = New Point(5, 5)

        'create the labels
        For index = 0 To UBound(cylinderTitle)
            cylinderTitle(index) = New Label
            tdcFrame.Controls.Add(cylinderTitle(index))
            cylinderTitle(index).AutoSize = True
        Next

        For index = 0 To UBound(cylinderLabel)
            cylinderLabel(index) = New Label
            tdcFrame.Controls.Add(cylinderLabel(index))
            cylinderLabel(index).AutoSize = True

            'create textbox
            cylinderToothText(index) = New MyTextBox
            tdcFrame.Controls.Add(cylinderToothText(index))
            cylinderToothText(index).Tag = index
            AddHandler cylinderToothText(index).LostFocus, AddressOf cylinderToothTextLostFocus

            cylinderAngleText(index) = New MyTextBox
            tdcFrame.Controls.Add(cylinderAngleText(index))
            cylinderAngleText(index).Tag = index
            AddHandler cylinderAngleText(index).LostFocus, AddressOf cylinderAngleTextLostFocus
        Next

        'cylinder order button
        cylinderOrderButton = New Button
        tdcFrame.Controls.Add(cylinderOrderButton)
        AddHandler cylinderOrderButton.Click, AddressOf cylinderOrderButtonClick
        cylinderOrderButton.Width = 200

        'locations'sizes
        For index = 0 To UBound(cylinderLabel)
            ' Blank lines give each AutoSize label a multi-line height before EnableCylinders
            ' writes the real headings. This lets the boxes below be placed at the right depth
            ' now.
            cylinderLabel(index).Text = " " & vbCrLf & " " & vbCrLf
            cylinderLabel(index).Location = New Point(xOffset + index * 70, 10)
            cylinderLabel(index).AutoSize = True
            cylinderLabel(index).TextAlign = ContentAlignment.MiddleCenter
            cylinderToothText(index).Location = New Point((xOffset + index * 70), cylinderLabel(index).Bottom + 20)
            cylinderToothText(index).Width = 50
            cylinderAngleText(index).Location = New Point((xOffset + index * 70), cylinderToothText(index).Bottom + 20)
            cylinderAngleText(index).Width = 50
        Next

        'cylinder titles
        cylinderTitle(0).Location = New Point(10, cylinderToothText(0).Top + LabelToTextBoxOffset)
        cylinderTitle(1).Location = New Point(10, cylinderAngleText(0).Top + LabelToTextBoxOffset)
        cylinderTitle(2).Location = New Point(10, cylinderAngleText(0).Bottom + 20 + LabelToTextBoxOffset)
        cylinderTitle(3).Location = New Point(10, cylinderTitle(2).Bottom + 10)

        ' The frame fits the last column. Column 7 starts at x = 200 + 7 * 70 = 690, and its
        ' 50-wide angle box ends at 740, so the frame is 750 wide. The button below is then pinned
        ' to the frame's bottom-right corner with a 10-pixel margin, so it must be placed after
        ' this sizing.
        tdcFrame.Width = cylinderAngleText(7).Right + 10
        tdcFrame.Height = cylinderTitle(3).Bottom + 10

        'cylinder order button
        cylinderOrderButton.Location = New Point(tdcFrame.Right - cylinderOrderButton.Width - 10, tdcFrame.Bottom - cylinderOrderButton.Height - 10)

    End Sub


    ''' <summary>
    ''' Creates the eight ignition enable boxes. They all share Ignition_CheckedChanged and carry
    ''' their index in Tag. Box 0 goes into ignitionEnableBox on the ignition tab. The rest go into
    ''' a new frame added to the page at index 2 of SetupTabControl.
    ''' </summary>
    Private Sub initEnableTab()

        Dim index As Integer

        'ignition Enables 
        ignitionEnableFrame = New MyFrameBox
        SetupTabControl.TabPages(2).Controls.Add(ignitionEnableFrame)

        'add checkboxes to frame
        For index = 0 To UBound(ignitionEnableCheckBox)
            ignitionEnableCheckBox(index) = New CheckBox
            If index = 0 Then
                ignitionEnableBox.Controls.Add(ignitionEnableCheckBox(index))
            Else
                ignitionEnableFrame.Controls.Add(ignitionEnableCheckBox(index))
            End If

            ignitionEnableCheckBox(index).Tag = index
            ignitionEnableCheckBox(index).AutoSize = True
            ignitionEnableCheckBox(index).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            AddHandler ignitionEnableCheckBox(index).CheckedChanged, AddressOf Ignition_CheckedChanged
        Next

        ignitionEnableCheckBox(0).Text = "Enable"
        ignitionEnableCheckBox(1).Text = "Air Temperature "
        ignitionEnableCheckBox(2).Text = "Coolant Temperature "
        ignitionEnableCheckBox(3).Text = "Starting "
        ignitionEnableCheckBox(4).Text = "Cylinder "
        ignitionEnableCheckBox(5).Text = "User #1 "
        ignitionEnableCheckBox(6).Text = "User #2 "
        ignitionEnableCheckBox(7).Text = "User #3 "

        'set location
        Dim frameWidth As Integer
        Dim ctr As Integer

        frameWidth = 140
        ignitionEnableFrame.Location = New Point(5, 5)
        ignitionEnableFrame.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        ignitionEnableFrame.Text = "Ignition Compensations (Check to Enable)  "
        ignitionEnableFrame.Width = frameWidth * 2
        ignitionEnableFrame.Height = 200

        ignitionEnableCheckBox(0).Location = New Point(10, 20)

        ' Compensation boxes 1 to 4 stack in the left column at y = 25, 45, 65 and 85. ctr
        ' advances only for boxes that have text, which closes gaps. User boxes 5 to 7 go in a
        ' second column 140 pixels to the right, at y = 25, 45 and 65.
        ctr = 1
        For index = 1 To UBound(ignitionEnableCheckBox)
            If index < 5 Then
                If ignitionEnableCheckBox(index).Text <> "" Then
                    ignitionEnableCheckBox(index).Location = New Point(10, 25 + ((ctr - 1) * 20))
                    ctr += 1
                End If
            Else
                ignitionEnableCheckBox(index).Location = New Point(10 + frameWidth, 25 + ((index - 5) * 20))
            End If
        Next

        'also modify engine tab. Done here!

        TriggerFrame.Text = "Crank Input"
        SyncFrame.Text = "Cam Input"

    End Sub

    Private Sub setupEnableTab()

    End Sub

    ''' <summary>
    ''' computeNumberOfCoilsAndInjectors refreshes the count first, then only the first
    ''' numberOfCoilsAndInjectors TDC columns stay enabled. With a count of 4, columns 0 to 3 are
    ''' editable and columns 4 to 7 are greyed. Headings then follow engineData.referenceFrame: a
    ''' per-revolution frame names the columns as paired cylinders, a per-cycle frame as single
    ''' cylinders, and any other value blanks them. Callers use this after any change that can alter
    ''' the cylinder count or the ignition type.
    ''' </summary>
    Private Sub EnableCylinders()

        Dim index As Integer

        computeNumberOfCoilsAndInjectors()

        'turn off false cylinders
        For index = 0 To 7
            If index < numberOfCoilsAndInjectors Then
                cylinderLabel(index).Enabled = True
                cylinderAngleText(index).Enabled = True
                cylinderToothText(index).Enabled = True
            Else
                cylinderLabel(index).Enabled = False
                cylinderAngleText(index).Enabled = False
                cylinderToothText(index).Enabled = False
            End If
        Next

        'set words on screen
        cylinderTitle(0).Text = "Tooth Before TDC"
        cylinderTitle(1).Text = "Angle from Tooth to Sensor at TDC"
        cylinderTitle(2).Text = "Tooth before TDC = 0 - means cylinder NOT USED"
        cylinderTitle(3).ForeColor = Color.Red
        cylinderTitle(3).Text = "Save changes and reboot the ecu with TDC changes!"

        cylinderOrderButton.Text = "Define Cylinder Pairing"

        'which setup?
        Select Case engineData.referenceFrame

            Case REFERENCE_FRAME_REVOLUTION

                For index = 0 To UBound(cylinderLabel)
                    cylinderLabel(index).Text = "Paired" & vbCrLf & "Cylinder" & vbCrLf & "#" & (index + 1).ToString
                Next

                cylinderTitle(0).Text = "Trigger Tooth Before TDC" & vbCrLf & " (Compression and Exhaust)"

            Case REFERENCE_FRAME_CYCLE

                For index = 0 To UBound(cylinderLabel)
                    cylinderLabel(index).Text = " " & vbCrLf & "Cylinder" & vbCrLf & "#" & (index + 1).ToString
                Next

                cylinderTitle(0).Text = "Trigger Tooth Before TDC" & vbCrLf & "(Compression Only)"

            Case Else
                For index = 0 To UBound(cylinderLabel)
                    cylinderLabel(index).Text = ""
                Next
                cylinderTitle(0).Text = ""

        End Select

        'other window 
        If frmCylinderIgnition.Visible = True Then
            ' Keeps the per-cylinder ignition window in step when it is open.
            frmCylinderIgnition.setupEnables()
        End If

        'update cylinder order button
        If (engineData.referenceFrame = REFERENCE_FRAME_CYCLE) And (engineData.ignitionType = IGNITION_SYSTEM_TYPE_WASTED_SPARK) Then
            ' The pairing button is shown only for a per-cycle reference frame combined with
            ' wasted-spark ignition; every other combination hides it.
            cylinderOrderButton.Visible = True
        Else
            cylinderOrderButton.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Copies engineData into every tab. With setupFlag True, as SetupWindow arranges, the handlers
    ''' fired by these assignments leave engineData alone. enablePeakAndPolarity runs after
    ''' setupEngineTab because it hides and relabels controls according to the values just loaded.
    ''' </summary>
    Public Sub loadData()

        setupEngineTab()
        setupRevLimit()
        setupIgnitionEnables()
        setupChargeMethod()
        enablePeakAndPolarity()
        ' enableRandom2Sync can clear engineData.random2SyncEnable and call WriteSetupBlock when
        ' random-to-sync is not available, even during a load. Because enablePeakAndPolarity also
        ' calls it, it runs twice here, and the second call finds the flag already 0.
        enableRandom2Sync()
        setupEnableTab()
        EnableCylinders()

        Dim index As Integer


        ' The index is the raw ignitionType code, relying on the item order set in
        ' InitIgnitionTab.
        IgnitionTypeCombo.SelectedIndex = engineData.ignitionType

        'cylinder tooth and angle offset
        For index = 0 To UBound(cylinderLabel)
            ' Ranges are reapplied on every load. Teeth take 0 to 120 and angles 0 to 180, both as
            ' whole numbers, and both stay within the Byte that the LostFocus handlers store.
            With cylinderToothText(index)
                .myFormat = "F0"
                .myMaxValue = 120.0!
                .myMinValue = 0.0!
                .Text = engineData.cylinderTooth(index).ToString("F0")
                .TextAlign = HorizontalAlignment.Center
            End With

            With cylinderAngleText(index)
                .myFormat = "F0"
                .myMaxValue = 180.0!
                .myMinValue = 0.0!
                .Text = engineData.cylinderOffsetAngle(index).ToString("F0")
                .TextAlign = HorizontalAlignment.Center
            End With

        Next

    End Sub

    ''' <summary>
    ''' Loads both rev-limit frames from engineData. All four RPM boxes take whole numbers from 0 to
    ''' 30000 and are moved to x=75. The enable and invert flags show as checked for any value above
    ''' 0. The arm channel is used directly as the combo index, so only 0 and 1 match the two switch
    ''' entries.
    ''' </summary>
    Public Sub setupRevLimit()

        'constants
        Const xOffset As Integer = 75

        With revLimitRpmText(0)
            .myMinValue = 0
            .myMaxValue = 30000
            .myFormat = "F0"
            .myValue = engineData.primaryRevLimitRpm
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(xOffset, revLimitRpmLabel(0).Top - LabelToTextBoxOffset)
            .Width = 50
            .TextAlign = HorizontalAlignment.Center
        End With

        With revLimitDbRpmText(0)
            .myMinValue = 0
            .myMaxValue = 30000
            .myFormat = "F0"
            .myValue = engineData.primaryRevLimitDeadband
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(xOffset, revLimitDbRpmLabel(0).Top - LabelToTextBoxOffset)
            .Width = 50
            .TextAlign = HorizontalAlignment.Center
        End With

        With revLimitRpmText(1)
            .myMinValue = 0
            .myMaxValue = 30000
            .myFormat = "F0"
            .myValue = engineData.twoStepRevLimitRpm
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(xOffset, revLimitRpmLabel(1).Top - LabelToTextBoxOffset)
            .Width = 50
            .TextAlign = HorizontalAlignment.Center
        End With

        With revLimitDbRpmText(1)
            .myMinValue = 0
            .myMaxValue = 30000
            .myFormat = "F0"
            .myValue = engineData.twoStepRevLimitDeadband
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(xOffset, revLimitDbRpmLabel(1).Top - LabelToTextBoxOffset)
            .Width = 50
            .TextAlign = HorizontalAlignment.Center

        End With

        'check
        If engineData.primaryRevLimitEnable > 0 Then
            revLimitEnable(0).Checked = True
        Else
            revLimitEnable(0).Checked = False
        End If

        If engineData.twoStepRevLimitEnable > 0 Then
            revLimitEnable(1).Checked = True
        Else
            revLimitEnable(1).Checked = False
        End If

        If engineData.twoStepRevLimitInvertFlag > 0 Then
            twoStepInvertCheck.Checked = True
        Else
            twoStepInvertCheck.Checked = False
        End If

        twoStepSwitchCombo.SelectedIndex = engineData.twoStepRevLimitArmChannel

    End Sub

    ''' <summary>
    ''' Loads the charge time and ignition range boxes. Each charge time box shows EcuUnitsToTime of
    ''' one chargeTimeArray entry, from 0.5 to 10.0 with two decimals, and its Tag is that entry's
    ''' index for chargeTimeText_LostFocus. The five label-and-box rows are laid out and then
    ''' hidden, and ChargeTimeButton is centered in ChargeTimeFrame with integer rounding.
    ''' </summary>
    Private Sub setupChargeMethod()

        Const chargeTimeOffset As Single = 10
        Const revLimitOffset As Single = 70
        Const cylinderOffset As Single = 0
        Const xOffset As Single = 50
        Const yOffset As Single = 30

        With chargeTimeText1
            .myMinValue = 0.5
            .myMaxValue = 10.0
            .myFormat = "F2"
            .myValue = EcuUnitsToTime(engineData.chargeTimeArray(0))
            .Text = .myValue.ToString(.myFormat)
            ' Rows run 30 pixels apart. Box i sits at x = 10 + 70 = 80 and y = 30 + 30 * i, so
            ' rows 0 to 4 land at 30, 60, 90, 120 and 150.
            .Location = New Point(chargeTimeOffset + revLimitOffset, yOffset + cylinderOffset + (0 * yOffset))
            .Width = xOffset
            .TextAlign = HorizontalAlignment.Center
            .Tag = 0
        End With

        With chargeTimeText2
            .myMinValue = 0.5
            .myMaxValue = 10.0
            .myFormat = "F2"
            .myValue = EcuUnitsToTime(engineData.chargeTimeArray(1))
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(chargeTimeOffset + revLimitOffset, yOffset + cylinderOffset + (1 * yOffset))
            .Width = xOffset
            .TextAlign = HorizontalAlignment.Center
            .Tag = 1
        End With

        With chargeTimeText3
            .myMinValue = 0.5
            .myMaxValue = 10.0
            .myFormat = "F2"
            .myValue = EcuUnitsToTime(engineData.chargeTimeArray(2))
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(chargeTimeOffset + revLimitOffset, yOffset + cylinderOffset + (2 * yOffset))
            .Width = xOffset
            .TextAlign = HorizontalAlignment.Center
            .Tag = 2
        End With

        With chargeTimeText4
            .myMinValue = 0.5
            .myMaxValue = 10.0
            .myFormat = "F2"
            .myValue = EcuUnitsToTime(engineData.chargeTimeArray(3))
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(chargeTimeOffset + revLimitOffset, yOffset + cylinderOffset + (3 * yOffset))
            .Width = xOffset
            .TextAlign = HorizontalAlignment.Center
            .Tag = 3
        End With

        With chargeTimeText5
            .myMinValue = 0.5
            .myMaxValue = 10.0
            .myFormat = "F2"
            .myValue = EcuUnitsToTime(engineData.chargeTimeArray(4))
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(chargeTimeOffset + revLimitOffset, yOffset + cylinderOffset + (4 * yOffset))
            .Width = xOffset
            .TextAlign = HorizontalAlignment.Center
            .Tag = 4
        End With

        'text format and locations

        chargeTimeLabel1.Text = " 8.0 Volts"
        chargeTimeLabel2.Text = "10.0 Volts"
        chargeTimeLabel3.Text = "12.0 Volts"
        chargeTimeLabel4.Text = "14.0 Volts"
        chargeTimeLabel5.Text = "16.0 Volts"

        chargeTimeLabel1.Location = New Point(chargeTimeOffset, yOffset + cylinderOffset + (0 * yOffset) + LabelToTextBoxOffset)
        chargeTimeLabel2.Location = New Point(chargeTimeOffset, yOffset + cylinderOffset + (1 * yOffset) + LabelToTextBoxOffset)
        chargeTimeLabel3.Location = New Point(chargeTimeOffset, yOffset + cylinderOffset + (2 * yOffset) + LabelToTextBoxOffset)
        chargeTimeLabel4.Location = New Point(chargeTimeOffset, yOffset + cylinderOffset + (3 * yOffset) + LabelToTextBoxOffset)
        chargeTimeLabel5.Location = New Point(chargeTimeOffset, yOffset + cylinderOffset + (4 * yOffset) + LabelToTextBoxOffset)

        chargeTimeLabel1.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        chargeTimeLabel2.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        chargeTimeLabel3.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        chargeTimeLabel4.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        chargeTimeLabel5.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        'set to invisible it must go :-)
        chargeTimeLabel1.Visible = False
        chargeTimeLabel2.Visible = False
        chargeTimeLabel3.Visible = False
        chargeTimeLabel4.Visible = False
        chargeTimeLabel5.Visible = False

        chargeTimeText1.Visible = False
        chargeTimeText2.Visible = False
        chargeTimeText3.Visible = False
        chargeTimeText4.Visible = False
        chargeTimeText5.Visible = False

        'charge time button
        ChargeTimeButton.Location = New Point(CInt((ChargeTimeFrame.Width - ChargeTimeButton.Width) / 2), CInt((ChargeTimeFrame.Height - ChargeTimeButton.Height) / 2))

        'Ignition range 
        IgnRangeMax.Location = New Point(chargeTimeOffset, yOffset + cylinderOffset + (0 * yOffset) + LabelToTextBoxOffset)
        IgnRangeMin.Location = New Point(chargeTimeOffset, yOffset + cylinderOffset + (1 * yOffset) + LabelToTextBoxOffset)

        ' The trailing -yOffset puts the max box on row 0 (y=30) and the min box on row 1 (y=60),
        ' beside the labels placed just above.
        IgnRangeTextMax.Location = New Point(chargeTimeOffset + revLimitOffset, yOffset + cylinderOffset + (1 * yOffset) - yOffset)
        IgnRangeTextMin.Location = New Point(chargeTimeOffset + revLimitOffset, yOffset + cylinderOffset + (2 * yOffset) - yOffset)

        ' Allowed ranges differ: the minimum angle takes -40 to 100 and the maximum -20 to 100,
        ' both whole numbers after EcuUnitsToAngle. Negative values are why the handlers store
        ' them as Short.
        With IgnRangeTextMin
            .myMinValue = -40
            .myMaxValue = 100
            .myFormat = "F0"
            .myValue = EcuUnitsToAngle(engineData.ignitionAngleMin)
            .Text = .myValue.ToString(.myFormat)
            .Width = xOffset
            .TextAlign = HorizontalAlignment.Center
        End With

        With IgnRangeTextMax
            .myMinValue = -20
            .myMaxValue = 100
            .myFormat = "F0"
            .myValue = EcuUnitsToAngle(engineData.ignitionAngleMax)
            .Text = .myValue.ToString(.myFormat)
            .Width = xOffset
            .TextAlign = HorizontalAlignment.Center
        End With

    End Sub

    ''' <summary>
    ''' Loads the engine tab from engineData. Combo indices are the stored type codes, and every
    ''' on/off flag shows as checked for any value above 0. Several handlers re-run this with
    ''' setupFlag False after a write, so that the boxes redisplay values converted back from ECU
    ''' units. The handlers it may trigger compare with engineData before writing.
    ''' </summary>
    Private Sub setupEngineTab()

        ' Each SelectedIndex assignment depends on the combo's items having been filled in the
        ' same order by InitEngineTab.
        CylinderCombo.SelectedIndex = engineData.numberOfCylindersType
        LoadControlCombo.SelectedIndex = engineData.loadType
        tachCombo.SelectedIndex = engineData.numberOfTachPulsesType

        If engineData.tachDutyFlag > 0 Then
            tachDutyCheckBox.Checked = True
        Else
            tachDutyCheckBox.Checked = False
        End If

        If engineData.triggerPolarityType > 0 Then
            TriggerPolarityCheck.Checked = True
        Else
            TriggerPolarityCheck.Checked = False
        End If

        If engineData.triggerPeakType > 0 Then
            TriggerPeakCheck.Checked = True
        Else
            TriggerPeakCheck.Checked = False
        End If

        TriggerFilterCombo.SelectedIndex = engineData.triggerFilterType
        TriggerTypeCombo.SelectedIndex = engineData.triggerWheelType
        TriggerSensorCombo.SelectedIndex = engineData.triggerSensorType


        'checkBox
        If engineData.run2SyncEnable > 0 Then
            run2SyncCheckBox.Checked = True
        Else
            run2SyncCheckBox.Checked = False
        End If

        If engineData.random2SyncEnable > 0 Then
            random2SyncCheckBox.Checked = True
        Else
            random2SyncCheckBox.Checked = False
        End If

        If engineData.syncPolarityType > 0 Then
            SyncPolarityCheck.Checked = True
        Else
            SyncPolarityCheck.Checked = False
        End If

        If engineData.syncPeakType > 0 Then
            SyncPeakCheck.Checked = True
        Else
            SyncPeakCheck.Checked = False
        End If

        SyncPulseCombo.SelectedIndex = engineData.syncPulsesType
        sensitivityCombo.SelectedIndex = engineData.missingToothSensitivityType
        SyncSensorCombo.SelectedIndex = engineData.syncSensorType
        ' myValue is set first, and Text is formatted from it with the box's own format, F0 from
        ' InitEngineTab.
        syncToothText.myValue = engineData.syncTooth
        syncToothText.Text = syncToothText.myValue.ToString(syncToothText.myFormat)
        TypeCombo.SelectedIndex = engineData.engineType

        'pulse to sync
        p2sChannel.SelectedIndex = engineData.pulse2syncChannel

        ' The voltage delta goes through EcuUnitsToVolts and shows with two decimals from 0.1 to
        ' 5. The percent takes 0 to 50 and the switch RPM 0 to 10000.
        With p2sTextBox(0)
            .myMinValue = 0.1
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(CShort(engineData.pulse2SyncDelta))
            .Text = Format(.myValue, .myFormat)
        End With

        With p2sTextBox(1)
            .myMinValue = 0
            .myMaxValue = 50
            .myFormat = "F2"
            .myValue = EcuUnitsToPercent(CShort(engineData.pulse2SyncPercent))
            .Text = Format(.myValue, .myFormat)
        End With

        With p2sTextBox(2)
            .myMinValue = 0
            .myMaxValue = 10000
            .myFormat = "F0"
            .myValue = engineData.pulse2SyncRpm
            .Text = Format(.myValue, .myFormat)
        End With

        ' Any non-zero stored flag shows as checked.
        If engineData.pulse2SyncMinFlag > 0 Then
            p2sCheckBox.Checked = True
        Else
            p2sCheckBox.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Sets what the crank and cam frames show, from engineData. Later blocks override earlier
    ''' ones. The pulse-to-sync block decides syncToothText and syncToothLabel last. The final lines
    ''' show TriggerPeakCheck only for trigger sensor type 0 and force SyncPeakCheck hidden.
    ''' </summary>
    Private Sub enablePeakAndPolarity()


        'syncSensorType
        'enable diable sync tooth 
        'syncpolarity
        'sync peak


        If (engineData.syncSensorType = 0) Or (engineData.syncSensorType = 3) Then

            'turn off
            SyncPulseCombo.Visible = False
            ' Cam sensor types 0 and 3 hide the sync pulse combo and the sync tooth pair, and
            ' other types show them. The pulse-to-sync block further down may hide the tooth pair
            ' again.
            syncToothText.Visible = False
            syncToothLabel.Visible = False

        Else

            'turn on
            SyncPulseCombo.Visible = True
            syncToothText.Visible = True
            syncToothLabel.Visible = True

        End If

        'trigger
        If (engineData.triggerSensorType = 0) Then

            ' Trigger sensor type 0 gets zero-crossing wording with the peak box, and every other
            ' type is labelled as rising edge with the peak box hidden.
            TriggerPeakCheck.Visible = True
            TriggerPolarityCheck.Text = "Positive Going Zero Crossing"

        Else

            TriggerPeakCheck.Visible = False
            TriggerPolarityCheck.Text = "Rising Edge"

        End If

        'sync 
        If (engineData.syncSensorType = 1) Then

            ' Cam type 1 shows peak and polarity with zero-crossing wording, and type 2 shows
            ' polarity only, as rising edge. Any other type hides both boxes.
            SyncPeakCheck.Visible = True
            SyncPolarityCheck.Visible = True
            SyncPolarityCheck.Text = "Positive Going Zero Crossing"

        ElseIf (engineData.syncSensorType = 2) Then

            SyncPeakCheck.Visible = False
            SyncPolarityCheck.Visible = True
            SyncPolarityCheck.Text = "Rising Edge"

        Else

            SyncPeakCheck.Visible = False
            SyncPolarityCheck.Visible = False

        End If


        'pulse 2 sync
        Dim pulse2syncFlag As Boolean

        ' Cam type 4 is pulse-to-sync. The tooth pair gives way to the switch RPM row and the
        ' min-value box, and pulse2syncFlag then shows the channel, delta and percent rows.
        If (engineData.syncSensorType = 4) Then
            SyncPulseCombo.Visible = False
            syncToothText.Visible = False
            syncToothLabel.Visible = False
            p2sTextBox(2).Visible = True
            p2sLabel(3).Visible = True
            p2sCheckBox.Visible = True
            pulse2syncFlag = True
        Else
            'syncToothLabel - syncToothText - these are really on the frame
            pulse2syncFlag = False
            ' With run- or random-to-sync enabled, the switch RPM row replaces the sync tooth
            ' pair, without the min-value box.
            If (engineData.run2SyncEnable > 0) Or (engineData.random2SyncEnable > 0) Then
                syncToothText.Visible = False
                syncToothLabel.Visible = False
                p2sTextBox(2).Visible = True
                p2sLabel(3).Visible = True
                p2sCheckBox.Visible = False
            Else
                ' Without those modes, cam type 0 hides everything here and other types show the
                ' tooth pair. In both cases the switch RPM row and the min-value box end hidden.
                If engineData.syncSensorType = 0 Then
                    syncToothText.Visible = False
                    syncToothLabel.Visible = False
                    p2sTextBox(2).Visible = False
                    p2sLabel(3).Visible = False
                    p2sCheckBox.Visible = False
                Else
                    syncToothText.Visible = True
                    syncToothLabel.Visible = True
                End If
                p2sTextBox(2).Visible = False
                p2sLabel(3).Visible = False
                p2sCheckBox.Visible = False
            End If
        End If

        ' Switch RPM (label 3, box 2) was decided above. These loops set every other pulse-to-sync
        ' row from pulse2syncFlag alone, so those rows appear only for cam type 4.
        p2sChannel.Visible = pulse2syncFlag

        Dim index As Integer

        For index = 0 To UBound(p2sLabel)
            If index <> 3 Then
                p2sLabel(index).Visible = pulse2syncFlag
            End If
        Next

        For index = 0 To UBound(p2sTextBox)
            If index <> 2 Then
                p2sTextBox(index).Visible = pulse2syncFlag
            End If
        Next

        'missing tooth enable
        If (engineData.triggerWheelType = CRANK_WHEEL_TYPE_12_1) Or (engineData.triggerWheelType = CRANK_WHEEL_TYPE_36_1) Or (engineData.triggerWheelType = CRANK_WHEEL_TYPE_24_2) _
                Or (engineData.triggerWheelType = CRANK_WHEEL_TYPE_HONDA_K) Then

            ' Gap sensitivity is offered only for the four missing-tooth wheel types listed.
            sensitivityCombo.Visible = True
            sensitivityLabel.Visible = True

        Else
            sensitivityCombo.Visible = False
            sensitivityLabel.Visible = False

        End If

        'run2sync
        If checkForRun2Sync() = True Then
            ' When run-to-sync is not available, the box is hidden and, if the stored flag is set,
            ' unchecked. Outside a load, unchecking raises run2SyncCheckBox_CheckedChanged, which
            ' stores 0, writes and re-enters this method once; during a load only the box changes.
            run2SyncCheckBox.Visible = True
        Else
            run2SyncCheckBox.Visible = False
            'best to turn it off - if there is no run-2 sync!
            If engineData.run2SyncEnable > 0 Then
                run2SyncCheckBox.Checked = False
            End If
        End If

        ' Random-to-sync availability is checked last, after the run-to-sync state has settled.
        enableRandom2Sync()

        TriggerPeakCheck.Visible = False
        TriggerPeakCheck.Visible = (engineData.triggerSensorType = 0)
        SyncPeakCheck.Visible = False

    End Sub

    ''' <summary>
    ''' Shows random2SyncCheckBox only when checkForRandom2Sync returns True. Otherwise, a set
    ''' random2SyncEnable is cleared in both the box and engineData and written with WriteSetupBlock
    ''' regardless of setupFlag, so a load can change stored settings.
    ''' </summary>
    Private Sub enableRandom2Sync()

        Dim flag As Boolean
        flag = checkForRandom2Sync()

        If flag Then
            random2SyncCheckBox.Visible = True
        Else
            If engineData.random2SyncEnable > 0 Then
                random2SyncCheckBox.Checked = False
                engineData.random2SyncEnable = 0
                WriteSetupBlock()
            End If
            random2SyncCheckBox.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Paints each tab caption centered in its bounds, bold when e.State equals Selected and
    ''' regular otherwise. The font and the StringFormat are both disposed after each draw, because
    ''' a new one is created on every call.
    ''' </summary>
    Private Sub SetupTabControl_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles SetupTabControl.DrawItem

        Dim gfx As Drawing.Graphics
        Dim tabPageArea As Drawing.Rectangle
        Dim text As String
        Dim tabCntrl As System.Windows.Forms.TabControl
        Dim myFont As Drawing.Font
        Dim strFormat As New System.Drawing.StringFormat

        'Set up graphic area
        tabCntrl = CType(sender, System.Windows.Forms.TabControl)
        gfx = e.Graphics

        strFormat.Alignment = StringAlignment.Center
        strFormat.LineAlignment = StringAlignment.Center

        'Set up tab text
        text = tabCntrl.TabPages(e.Index).Text

        'Set up tab back gound area
        tabPageArea = New Drawing.Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, e.Bounds.Height)

        'Set up the font on the selected text
        If e.State = DrawItemState.Selected Then
            myFont = New System.Drawing.Font(tabCntrl.Font, FontStyle.Bold)
            gfx.DrawString(text, myFont, Brushes.Black, tabPageArea, strFormat)
        Else
            myFont = New System.Drawing.Font(tabCntrl.Font, FontStyle.Regular)
            gfx.DrawString(text, myFont, Brushes.Black, tabPageArea, strFormat)
        End If
        myFont.Dispose()
        strFormat.Dispose()

    End Sub

    ''' <summary>
    ''' Outside a load, it writes the setup block and then refreshes every visible user form and the
    ''' start window.
    ''' </summary>
    Private Sub Fuel_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then

            With engineData

                'save values to flash
                WriteSetupBlock()

                Dim index As Integer

                'other pages

                For index = 0 To UBound(frmMain.frmUserArray)
                    If frmMain.frmUserArray(index).Visible Then
                        frmMain.frmUserArray(index).setupEnables()
                    End If
                Next

                If frmStart.Visible Then
                    frmStart.loadData()
                End If

            End With

        End If

    End Sub

    ''' <summary>
    ''' Turns a box state into the stored flag: True gives 1 and False gives 0.
    ''' </summary>
    Private Function CheckDisable(ByVal flag As Boolean) As Byte
        If flag Then
            Return 1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Loads the eight enable boxes from engineData under setupFlag, so no box writes to the unit.
    ''' A user box is enabled only for a user slot that modifies ignition and has a channel.
    ''' </summary>
    Public Sub setupIgnitionEnables()
        ' Saves the caller's setupFlag and restores it at the end, so this works both inside a
        ' load and when called on its own.
        Dim tempFlag As Boolean = setupFlag
        Dim index As Integer
        setupFlag = True
        With engineData
            ignitionEnableCheckBox(IGNITION_ENABLE).Checked = EnableCheck(.ignitionEnable)
            ignitionEnableCheckBox(IGNITION_ENABLE_AIR).Checked = EnableCheck(.ignitionCompAirEnable)
            ignitionEnableCheckBox(IGNITION_ENABLE_WATER).Checked = EnableCheck(.ignitionCompWaterEnable)
            ignitionEnableCheckBox(IGNITION_ENABLE_STARTING).Checked = EnableCheck(.ignitionCompStartingEnable)
            ignitionEnableCheckBox(IGNITION_ENABLE_CYLINDER).Checked = EnableCheck(.cylinderCompIgnitionEnable)
            For index = 0 To 2
                ignitionEnableCheckBox(IGNITION_ENABLE_USER_1 + index).Checked = (.user(index).enable > 0)
                ignitionEnableCheckBox(IGNITION_ENABLE_USER_1 + index).Enabled = (.user(index).type = USER_TYPE_MODIFY_IGNITION) And (.user(index).channel <> USER_CHANNEL_NONE)
            Next
        End With
        setupFlag = tempFlag
    End Sub

    ''' <summary>
    ''' Only exactly 1 reads as enabled, so 0, 2 or 255 all give False. Much of the other load code
    ''' in this form treats any value above 0 as set.
    ''' </summary>
    Private Function EnableCheck(ByVal value As Byte) As Boolean

        If value = 1 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Stores the switch-on-minimum flag only when it differs from engineData, then reloads the
    ''' engine tab so the display follows the stored value.
    ''' </summary>
    Private Sub p2sCheckBoxCheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim value As Byte

        If setupFlag = False Then
            value = CByte(p2sCheckBox.Checked)
            If value <> engineData.pulse2SyncMinFlag Then
                engineData.pulse2SyncMinFlag = value
                WriteSetupBlock()
                setupEngineTab()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any enable box change rebuilds all the ignition flags from the boxes, not only the one that
    ''' was clicked. WriteSetupBlock runs on every call outside a load, and then each open window
    ''' that shows these enables is refreshed.
    ''' </summary>
    Private Sub Ignition_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim value As Byte

        If setupFlag = False Then

            With engineData

                .ignitionEnable = CheckDisable(ignitionEnableCheckBox(IGNITION_ENABLE).Checked)
                .ignitionCompAirEnable = CheckDisable(ignitionEnableCheckBox(IGNITION_ENABLE_AIR).Checked)
                .ignitionCompWaterEnable = CheckDisable(ignitionEnableCheckBox(IGNITION_ENABLE_WATER).Checked)
                .ignitionCompStartingEnable = CheckDisable(ignitionEnableCheckBox(IGNITION_ENABLE_STARTING).Checked)
                value = CheckDisable(ignitionEnableCheckBox(IGNITION_ENABLE_CYLINDER).Checked)
                ' WriteCylinderComp runs only when the cylinder flag really changes, and before
                ' the general WriteSetupBlock below.
                If value <> .cylinderCompIgnitionEnable Then
                    .cylinderCompIgnitionEnable = value
                    WriteCylinderComp()

                End If

                Dim index As Integer
                'for user comps
                For index = 0 To 2
                    ' A user slot's enable follows its box only when the slot type is
                    ' USER_TYPE_MODIFY_IGNITION. Boxes for other slots never change engineData.
                    If .user(index).type = USER_TYPE_MODIFY_IGNITION Then
                        .user(index).enable = CheckDisable(ignitionEnableCheckBox(IGNITION_ENABLE_USER_1 + index).Checked)
                    End If
                Next

                WriteSetupBlock()

                If frmMain.frmCompArray(0).Visible = True Then
                    frmMain.frmCompArray(0).setupEnables()
                End If

                If frmMain.frmCompArray(1).Visible = True Then
                    frmMain.frmCompArray(1).setupEnables()
                End If

                If frmMain.frmIgnitionGrid.Visible = True Then
                    frmMain.frmIgnitionGrid.UpdateEnable()
                End If

                If frmCylinderIgnition.Visible = True Then
                    frmCylinderIgnition.setupEnables()
                End If

                If frmStart.Visible = True Then
                    frmStart.loadData()

                End If
            End With

        End If

    End Sub

    ''' <summary>
    ''' Shared by the five charge time boxes. Tag, 0 to 4 as set in setupChargeMethod, selects the
    ''' chargeTimeArray entry. The time in the box goes through TimeToEcuUnits and is written only
    ''' when the stored value differs.
    ''' </summary>
    Private Sub chargeTimeText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chargeTimeText1.LostFocus, chargeTimeText2.LostFocus, chargeTimeText3.LostFocus, chargeTimeText4.LostFocus, chargeTimeText5.LostFocus

        If setupFlag = False Then

            Dim textBox As MyTextBox
            Dim ecuValue As UInt16
            Dim index As Integer

            textBox = CType(sender, MyTextBox)
            index = CInt(textBox.Tag)
            ecuValue = TimeToEcuUnits(CSng(textBox.SingleValue))

            If engineData.chargeTimeArray(index) <> ecuValue Then
                engineData.chargeTimeArray(index) = ecuValue
                WriteSetupBlock()
            End If

        End If

    End Sub

    ''' <summary>
    ''' CByte rounds the box value to the nearest whole number, and the box range of 0 to 120 keeps
    ''' it inside a Byte. The value is written only when it changes.
    ''' </summary>
    Private Sub syncToothText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles syncToothText.LostFocus

        Dim value As Byte

        value = CByte(syncToothText.SingleValue)
        If value <> engineData.syncTooth Then
            engineData.syncTooth = value
            WriteSetupBlock()
        End If

    End Sub

    ''' <summary>
    ''' A new cylinder count changes how many TDC columns are live, so EnableCylinders and
    ''' setupSmartCoils follow the write.
    ''' </summary>
    Private Sub CylinderCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CylinderCombo.SelectedIndexChanged

        If setupFlag = False Then

            If engineData.numberOfCylindersType <> CylinderCombo.SelectedIndex Then

                engineData.numberOfCylindersType = CByte(CylinderCombo.SelectedIndex)
                WriteSetupBlock()
                EnableCylinders()

                setupSmartCoils()

            End If
        End If

    End Sub

    Private Sub FuelAngleCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then
        End If

    End Sub

    ''' <summary>
    ''' After the write, the TDC grid and pairing button, the smart coil setup and random-to-sync
    ''' availability are all refreshed.
    ''' </summary>
    Private Sub IgnitionTypeCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IgnitionTypeCombo.SelectedIndexChanged

        If setupFlag = False Then
            If engineData.ignitionType <> IgnitionTypeCombo.SelectedIndex Then
                engineData.ignitionType = CByte(IgnitionTypeCombo.SelectedIndex)
                WriteSetupBlock()
                EnableCylinders()

                setupSmartCoils()
                enableRandom2Sync()


            End If
        End If

    End Sub

    ''' <summary>
    ''' A new load type replaces table data. createLoadControlDefaults builds the defaults, and
    ''' WriteTableArrays is called before WriteSetupBlock. Open table and compensation windows are
    ''' reloaded afterwards so that they show the new data.
    ''' </summary>
    Private Sub LoadControlCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LoadControlCombo.SelectedIndexChanged

        If setupFlag = False Then

            If engineData.loadType <> LoadControlCombo.SelectedIndex Then

                engineData.loadType = CByte(LoadControlCombo.SelectedIndex)

                'create default load type 
                createLoadControlDefaults()

                'send data down
                WriteTableArrays()
                WriteSetupBlock()

                If frmTables.Visible Then
                    frmTables.LoadData(0)
                End If

                For index As Integer = 0 To frmMain.frmCompArray.Length - 1
                    If frmMain.frmCompArray(index).Visible Then
                        frmMain.frmCompArray(index).updateFrame()
                        frmMain.frmCompArray(index).UpdateText()
                    End If
                Next

            End If
        End If

    End Sub

    Private Sub TriggerFilterCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TriggerFilterCombo.SelectedIndexChanged

        If setupFlag = False Then
            If engineData.triggerFilterType <> TriggerFilterCombo.SelectedIndex Then
                engineData.triggerFilterType = CByte(TriggerFilterCombo.SelectedIndex)
                WriteSetupBlock()
            End If
        End If

    End Sub

    Private Sub SyncPulseCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SyncPulseCombo.SelectedIndexChanged

        If setupFlag = False Then

            If engineData.syncPulsesType <> SyncPulseCombo.SelectedIndex Then

                engineData.syncPulsesType = CByte(SyncPulseCombo.SelectedIndex)
                WriteSetupBlock()

            End If

        End If

    End Sub

    ''' <summary>
    ''' For cam type 0 it hides the sync pulse combo and the sync tooth pair, and for other types it
    ''' shows them, then writes.
    ''' </summary>
    Private Sub SyncSensorCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SyncSensorCombo.SelectedIndexChanged

        If setupFlag = False Then

            If engineData.syncSensorType <> SyncSensorCombo.SelectedIndex Then
                engineData.syncSensorType = CByte(SyncSensorCombo.SelectedIndex)

                'disable
                If engineData.syncSensorType = 0 Then
                    SyncPulseCombo.Visible = False
                    syncToothText.Visible = False
                    syncToothLabel.Visible = False
                Else
                    SyncPulseCombo.Visible = True
                    syncToothText.Visible = True
                    syncToothLabel.Visible = True
                End If

                WriteSetupBlock()
            End If

            ' These two run on every event outside a load, even when the stored type already
            ' matched. enablePeakAndPolarity re-evaluates every cam-frame control, overriding the
            ' visibility set just above.
            enablePeakAndPolarity()
            EnableCylinders()

        End If

    End Sub

    Private Sub TriggerSensorCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TriggerSensorCombo.SelectedIndexChanged

        If setupFlag = False Then

            If engineData.triggerSensorType <> TriggerSensorCombo.SelectedIndex Then
                engineData.triggerSensorType = CByte(TriggerSensorCombo.SelectedIndex)
                WriteSetupBlock()
            End If

            ' Runs even when the type did not change, so the polarity wording and the peak box
            ' always follow engineData.triggerSensorType.
            enablePeakAndPolarity()

        End If

    End Sub

    ''' <summary>
    ''' The wheel type decides whether gap sensitivity shows, so enablePeakAndPolarity follows the
    ''' write along with the TDC grid refresh.
    ''' </summary>
    Private Sub TriggerTypeCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TriggerTypeCombo.SelectedIndexChanged

        If setupFlag = False Then
            If engineData.triggerWheelType <> TriggerTypeCombo.SelectedIndex Then
                engineData.triggerWheelType = CByte(TriggerTypeCombo.SelectedIndex)
                WriteSetupBlock()

                EnableCylinders()
                enablePeakAndPolarity()

                'pop up a warning that says manual startup of ECU...

                If ecuOnline Then
                    ' Shown only when ecuOnline is True. It is shown only for an actual change of
                    ' the stored wheel type.
                    frmMain.myMsgBox("Please save your data and cycle the power on the ECU for this change!", myMsgBoxType.Ok, False)
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Stores the external coil driver flag as 1 or 0 and calls setupSmartCoils before writing.
    ''' </summary>
    Private Sub smartCoilCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles smartCoilCheck.CheckedChanged

        Dim value As Byte

        If setupFlag = False Then

            If smartCoilCheck.Checked Then
                value = 1
            Else
                value = 0
            End If

            If value <> engineData.smartCoilEnable Then
                engineData.smartCoilEnable = value
                setupSmartCoils()
                WriteSetupBlock()
            End If

            'give a warning to use external pull up resistors unless using IG-001 or IG-003
            If (daughterBoardID = DAUGHTER_BOARD_ID_IG_001) Or (daughterBoardID = DAUGHTER_BOARD_ID_IG_003) Then
            Else

                ' The pull-up warning shows on every event outside a load while the stored flag is
                ' 1 and the board ID is neither IG_001 nor IG_003, including events that did not
                ' change the value.
                If engineData.smartCoilEnable = 1 Then
                    Dim msg As String
                    msg = "Warning: To use external coil drivers on this box you MUST use external pullup resistors!"
                    frmMain.myMsgBox(msg, myMsgBoxType.Ok, False)
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Tag 0 selects the primary RPM and Tag 1 the two-step RPM.
    ''' </summary>
    Private Sub revlimitRpmTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim index As Integer = CInt((CType(sender, MyTextBox)).Tag)
        Dim value As Single

        If setupFlag = False Then

            value = CSng(revLimitRpmText(index).SingleValue)

            Select Case index

                Case 0
                    If value <> engineData.primaryRevLimitRpm Then
                        ' CType rounds to the nearest integer, so 6500.6 becomes 6501. The box
                        ' range set in setupRevLimit, 0 to 30000, fits a UInt16.
                        engineData.primaryRevLimitRpm = CType(value, UInt16)
                        WriteSetupBlock()
                    End If

                Case 1
                    If value <> engineData.twoStepRevLimitRpm Then
                        engineData.twoStepRevLimitRpm = CType(value, UInt16)
                        WriteSetupBlock()
                    End If

                Case Else
                    MsgBox("unknown")
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Same pattern as revlimitRpmTextLostFocus, applied to each limit's drop RPM (deadband), again
    ''' rounded into a UInt16.
    ''' </summary>
    Private Sub revlimitdbTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim index As Integer = CInt((CType(sender, MyTextBox)).Tag)
        Dim value As Single

        If setupFlag = False Then

            value = CSng(revLimitDbRpmText(index).SingleValue)

            Select Case index
                Case 0
                    If value <> engineData.primaryRevLimitDeadband Then
                        engineData.primaryRevLimitDeadband = CType(value, UInt16)
                        WriteSetupBlock()
                    End If

                Case 1
                    If value <> engineData.twoStepRevLimitDeadband Then
                        engineData.twoStepRevLimitDeadband = CType(value, UInt16)
                        WriteSetupBlock()
                    End If

                Case Else
                    MsgBox("unknown")
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Tag 0 is the primary limit, and any other tag is treated as two-step. The flag is stored as
    ''' 1 or 0, and WriteSetupBlock runs on every event outside a load, even if the value did not
    ''' change.
    ''' </summary>
    Private Sub revLimitEnableCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Const PRIMARY_REV_LIMIT As Integer = 0

        Dim index As Integer = CInt((CType(sender, CheckBox)).Tag)

        If setupFlag = False Then
            With engineData

                If index = PRIMARY_REV_LIMIT Then
                    If revLimitEnable(0).Checked Then
                        .primaryRevLimitEnable = 1
                    Else
                        .primaryRevLimitEnable = 0
                    End If
                Else
                    If revLimitEnable(1).Checked Then
                        .twoStepRevLimitEnable = 1
                    Else
                        .twoStepRevLimitEnable = 0
                    End If

                End If
                WriteSetupBlock()
            End With
        End If

    End Sub

    ''' <summary>
    ''' Stores 1 or 0 and writes only when it differs from syncPeakType.
    ''' </summary>
    Private Sub SyncPeakCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SyncPeakCheck.CheckedChanged

        Dim value As Byte

        If setupFlag = False Then

            If SyncPeakCheck.Checked Then
                value = 1
            Else
                value = 0
            End If

            If engineData.syncPeakType <> value Then
                engineData.syncPeakType = value
                WriteSetupBlock()
            End If

        End If


    End Sub

    ''' <summary>
    ''' Stores 1 or 0 and writes only when it differs from syncPolarityType.
    ''' </summary>
    Private Sub SyncPolarityCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SyncPolarityCheck.CheckedChanged

        Dim value As Byte

        If setupFlag = False Then

            If SyncPolarityCheck.Checked Then
                value = 1
            Else
                value = 0
            End If

            If engineData.syncPolarityType <> value Then
                engineData.syncPolarityType = value
                WriteSetupBlock()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Run-to-sync decides whether the sync tooth pair or the switch RPM row shows, so
    ''' enablePeakAndPolarity follows the write.
    ''' </summary>
    Private Sub run2SyncCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles run2SyncCheckBox.CheckedChanged

        Dim value As Byte

        If setupFlag = False Then

            If run2SyncCheckBox.Checked Then
                value = 1
            Else
                value = 0
            End If

            If engineData.run2SyncEnable <> value Then
                engineData.run2SyncEnable = value
                WriteSetupBlock()

                'fix polarity and peak
                enablePeakAndPolarity()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Random-to-sync affects the same rows as run-to-sync, so enablePeakAndPolarity follows the
    ''' write.
    ''' </summary>
    Private Sub random2SyncCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles random2SyncCheckBox.CheckedChanged

        Dim value As Byte

        If setupFlag = False Then

            If random2SyncCheckBox.Checked Then
                value = 1
            Else
                value = 0
            End If

            If engineData.random2SyncEnable <> value Then
                engineData.random2SyncEnable = value
                WriteSetupBlock()

                'fix polarity and peak
                enablePeakAndPolarity()

            End If
        End If


    End Sub

    ''' <summary>
    ''' Stores 1 or 0 and writes only when it differs from triggerPeakType.
    ''' </summary>
    Private Sub TriggerPeakCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TriggerPeakCheck.CheckedChanged

        Dim value As Byte

        If setupFlag = False Then

            If TriggerPeakCheck.Checked Then
                value = 1
            Else
                value = 0
            End If

            If engineData.triggerPeakType <> value Then
                engineData.triggerPeakType = value
                WriteSetupBlock()
            End If

        End If


    End Sub

    ''' <summary>
    ''' Stores 1 or 0 and writes only when it differs from triggerPolarityType.
    ''' </summary>
    Private Sub TriggerPolarityCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TriggerPolarityCheck.CheckedChanged

        Dim value As Byte

        If setupFlag = False Then

            If TriggerPolarityCheck.Checked Then
                value = 1
            Else
                value = 0
            End If

            If engineData.triggerPolarityType <> value Then
                engineData.triggerPolarityType = value
                WriteSetupBlock()
            End If

        End If

    End Sub

    ''' <summary>
    ''' The combo index is stored as the tach pulses type, and the write happens only on change.
    ''' </summary>
    Private Sub tachCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tachCombo.SelectedIndexChanged

        If setupFlag = False Then
            If engineData.numberOfTachPulsesType <> tachCombo.SelectedIndex Then
                engineData.numberOfTachPulsesType = CByte(tachCombo.SelectedIndex)
                WriteSetupBlock()
            End If

        End If


    End Sub

    ''' <summary>
    ''' After writing, it reloads the engine tab and the TDC grid.
    ''' </summary>
    Private Sub TypeCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TypeCombo.SelectedIndexChanged

        If setupFlag = False Then
            If engineData.engineType <> TypeCombo.SelectedIndex Then
                engineData.engineType = CByte(TypeCombo.SelectedIndex)
                WriteSetupBlock()
                setupEngineTab()
                EnableCylinders()

            End If
        End If


    End Sub

    ''' <summary>
    ''' AngleToEcuUnits returns a signed Short because the limits can be negative, down to -20 for
    ''' the maximum.
    ''' </summary>
    Private Sub IgnRangeTextMax_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles IgnRangeTextMax.LostFocus

        Dim value As Short

        If setupFlag = False Then

            value = AngleToEcuUnits(CSng(IgnRangeTextMax.SingleValue))
            If engineData.ignitionAngleMax <> value Then
                engineData.ignitionAngleMax = value
                WriteSetupBlock()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Same as the maximum angle handler, but the box allows down to -40.
    ''' </summary>
    Private Sub IgnRangeTextMin_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles IgnRangeTextMin.LostFocus

        Dim value As Short

        If setupFlag = False Then
            value = AngleToEcuUnits(CSng(IgnRangeTextMin.SingleValue))
            If engineData.ignitionAngleMin <> value Then
                engineData.ignitionAngleMin = value
                WriteSetupBlock()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens the pairing dialog modally, owned by this form.
    ''' </summary>
    Private Sub cylinderOrderButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmCylinderPairing.ShowDialog(Me)
    End Sub


    ''' <summary>
    ''' Tag gives the cylinder column. A tooth of 0 marks the cylinder as unused, as the TDC row
    ''' title states.
    ''' </summary>
    Private Sub cylinderToothTextLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim toothText As MyTextBox
        Dim cylinder As Integer
        Dim value As UInt16

        toothText = CType(sender, MyTextBox)
        cylinder = CInt(toothText.Tag)
        ' CType rounds the box value to a whole number, and CByte then narrows it. The 0 to 120
        ' range from loadData keeps it inside a Byte.
        value = CType(toothText.SingleValue, UInt16)

        If engineData.cylinderTooth(cylinder) <> value Then
            engineData.cylinderTooth(cylinder) = CByte(value)
            WriteSetupBlock()
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as the tooth handler. The angle range of 0 to 180 set in loadData also fits the
    ''' Byte it is stored in.
    ''' </summary>
    Private Sub cylinderAngleTextLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim angleText As MyTextBox
        Dim cylinder As Integer
        Dim value As UInt16

        angleText = CType(sender, MyTextBox)
        cylinder = CInt(angleText.Tag)
        value = CType(angleText.SingleValue, UInt16)

        If engineData.cylinderOffsetAngle(cylinder) <> value Then

            engineData.cylinderOffsetAngle(cylinder) = CByte(value)
            WriteSetupBlock()

        End If

    End Sub

    ''' <summary>
    ''' The combo index is stored as the missing tooth sensitivity type, and the write happens only
    ''' on change.
    ''' </summary>
    Private Sub sensitivityCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sensitivityCombo.SelectedIndexChanged

        If setupFlag = False Then

            If sensitivityCombo.SelectedIndex <> engineData.missingToothSensitivityType Then
                engineData.missingToothSensitivityType = CByte(sensitivityCombo.SelectedIndex)
                WriteSetupBlock()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Tag 0 is the voltage delta, 1 the switch percent and 2 the switch RPM. After any change,
    ''' setupEngineTab reloads the boxes, so each shows its stored value converted back. For
    ''' example, an RPM entered as 1500.4 is stored and redisplayed as 1500.
    ''' </summary>
    Private Sub p2sTextBoxLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim textBox As MyTextBox
        Dim value As UInt16
        Dim index As Integer

        If setupFlag = False Then
            textBox = CType(sender, MyTextBox)
            index = CInt(textBox.Tag)

            Select Case index
                Case 0
                    ' The delta passes through VoltsToEcuUnits with 5 as its second argument. The
                    ' percent goes through PercentToEcuUnits, and the RPM is stored directly.
                    value = VoltsToEcuUnits(textBox.myValue, 5)
                    If value <> engineData.pulse2SyncDelta Then
                        engineData.pulse2SyncDelta = value
                        WriteSetupBlock()
                        setupEngineTab()
                    End If

                Case 1
                    value = CType(PercentToEcuUnits(textBox.myValue), UInt16)
                    If value <> engineData.pulse2SyncPercent Then
                        engineData.pulse2SyncPercent = value
                        WriteSetupBlock()
                        setupEngineTab()
                    End If

                Case 2
                    value = CType(textBox.myValue, UInt16)
                    If value <> engineData.pulse2SyncRpm Then
                        engineData.pulse2SyncRpm = value
                        WriteSetupBlock()
                        setupEngineTab()
                    End If

            End Select
        End If

    End Sub


    ''' <summary>
    ''' The channel index is stored as a Byte only when it differs.
    ''' </summary>
    Private Sub p2sChannelSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If setupFlag = False Then

            Dim combo As MyComboBox
            Dim value As Integer

            combo = CType(sender, MyComboBox)
            value = combo.SelectedIndex

            If engineData.pulse2SyncChannel <> value Then
                engineData.pulse2SyncChannel = CByte(value)
                WriteSetupBlock()

            End If

        End If

    End Sub

    ''' <summary>
    ''' The charge times are edited in a separate window, which is loaded through its own
    ''' SetupWindow and then brought in front.
    ''' </summary>
    Private Sub ChargeTimeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChargeTimeButton.Click
        frmChargeTime.SetupWindow()
        frmChargeTime.BringToFront()
    End Sub

    ''' <summary>
    ''' Stores 1 or 0 and writes only when it differs from tachDutyFlag.
    ''' </summary>
    Private Sub tachDutyCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tachDutyCheckBox.CheckedChanged

        Dim value As Byte

        If setupFlag = False Then


            If tachDutyCheckBox.Checked Then
                value = 1
            Else
                value = 0
            End If

            If engineData.tachDutyFlag <> value Then
                engineData.tachDutyFlag = value
                WriteSetupBlock()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Stores the invert flag only when it differs, then reloads the engine tab.
    ''' </summary>
    Private Sub twoStepInvertCheck_CheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim value As Byte

        If setupFlag = False Then
            value = CByte(twoStepInvertCheck.Checked)
            If value <> engineData.twoStepRevLimitInvertFlag Then
                engineData.twoStepRevLimitInvertFlag = value
                WriteSetupBlock()
                setupEngineTab()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The combo index, 0 or 1, becomes the arm channel. After the write, the engine tab is
    ''' reloaded.
    ''' </summary>
    Private Sub twoStepSwitchCombo_selectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If setupFlag = False Then

            If twoStepSwitchCombo.SelectedIndex <> engineData.twoStepRevLimitArmChannel Then
                engineData.twoStepRevLimitArmChannel = CByte(twoStepSwitchCombo.SelectedIndex)
                WriteSetupBlock()
                setupEngineTab()

            End If

        End If

    End Sub

End Class
