''' <summary>
''' Edits one user compensation table, chosen by typeFlag, that pairs a 17-column input-axis row
''' (channelGrid) with a 17-column output row (typeGrid), both held in engineData.user(myIndex). The
''' constructor builds every control through SetupFrame. SetupWindow must run afterwards to restore
''' the saved window, clear setupFlag, apply colours and enables, and load both grids from
''' engineData. Edits from the combos, grids, name box, enable box, Auto Fill button and Smooth menu
''' all follow one path: clamp and convert the value into ECU units, store it in engineData, call
''' frmEthernet.WriteUserArrays(myIndex), then refresh through loadData or frmMain.draw2Dgraph.
''' Multi-cell edits and smoothing share the selectedColMin/selectedColMax range, which is recorded
''' when an edit or a smooth starts.
''' </summary>
Public Class frmUser
    ''' <summary>
    ''' Inclusive column range that the next grid edit or smooth applies to; it is set by the
    ''' FindMaxMin routines or by setButtonClick, and it keeps its old value when nothing is
    ''' selected.
    ''' </summary>
    Dim selectedColMax As Integer
    Dim selectedColMin As Integer
    ''' <summary>
    ''' Holds which grid last got focus (NO_GRID, CHANNEL_GRID or TYPE_GRID); Smooth picks its
    ''' target from this, and it starts at 0, which is NO_GRID.
    ''' </summary>
    Dim gridWithFocus As Byte
    Const NO_GRID As Integer = 0
    Const CHANNEL_GRID As Integer = 1
    Const TYPE_GRID As Integer = 2
    ''' <summary>
    ''' Index into engineData.user and the 0-based user number; the title adds one, so index 2 shows
    ''' as U3.
    ''' </summary>
    Private myIndex As Integer
    ''' <summary>
    ''' Slot in saveWindow that holds this form's position and state: 60 plus myIndex.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' Stays True while the constructor and SetupFrame build and fill the controls, so the change
    ''' handlers ignore events raised during that setup; SetupWindow clears it before loading data.
    ''' </summary>
    Private setupFlag As Boolean = True
    Dim enableCheckBox As CheckBox
    ''' <summary>
    ''' frame(0) holds the input axis grid and the channel combo; frame(1) holds the output grid and
    ''' the type combo.
    ''' </summary>
    Dim frame(2) As MyFrameBox
    Dim typeCombo As MyComboBox
    Dim channelCombo As MyComboBox
    ''' <summary>
    ''' Declared WithEvents so the CellBeginEdit and CellEndEdit handlers below attach through
    ''' Handles clauses; the focus events are added with AddHandler in SetupFrame.
    ''' </summary>
    Private WithEvents typeGrid As MyOtherDataGridView
    Private WithEvents channelGrid As MyOtherDataGridView
    Dim setFrame As MyFrameBox
    Dim setButton As Button
    ''' <summary>
    ''' Index 0 is the Min row and index 1 the Max row of the Auto Fill frame.
    ''' </summary>
    Dim setLabel(1) As Label
    Dim setText(1) As MyTextBox
    Dim nameLabel As Label
    Dim nameText As MyStringBox
    ''' <summary>
    ''' Back colours applied by setupEnables: axisBackColor goes to channelGrid cells and myColor to
    ''' typeGrid cells.
    ''' </summary>
    Dim axisBackColor As Color
    Dim myColor As Color

    Public Sub New(ByVal typeFlag As Byte)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myIndex = typeFlag

        ' Maps user index 0 to 7 onto window numbers 60 to 67; any other typeFlag leaves
        ' windowNumber at 0.
        Select Case myIndex
            Case 0
                windowNumber = 60
            Case 1
                windowNumber = 61
            Case 2
                windowNumber = 62
            Case 3
                windowNumber = 63
            Case 4
                windowNumber = 64
            Case 5
                windowNumber = 65
            Case 6
                windowNumber = 66
            Case 7
                windowNumber = 67
        End Select
        ' Only builds and lays out the controls; nothing is read from engineData until SetupWindow
        ' calls loadData.
        Call SetupFrame()
    End Sub

    Private Sub frmActivated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' While this form is active it publishes the same 60-plus-index number as the focused
        ' window; frmDeactivate resets it to 0.
        Select Case myIndex
            Case 0
                windowWithFocus = 60
            Case 1
                windowWithFocus = 61
            Case 2
                windowWithFocus = 62
            Case 3
                windowWithFocus = 63
            Case 4
                windowWithFocus = 64
            Case 5
                windowWithFocus = 65
            Case 6
                windowWithFocus = 66
            Case 7
                windowWithFocus = 67
        End Select
        Me.Text = "U" & (myIndex + 1) & " - Modify Ignition"
        ' On each activation, any stored type other than ignition cut percent is coerced to modify
        ' ignition, so later decoding and clamping work with one of the two types handled below.
        If engineData.user(myIndex).type <> USER_TYPE_CUT_IGNITION_PERCENT Then engineData.user(myIndex).type = USER_TYPE_MODIFY_IGNITION
        Call frmMain.draw2Dgraph()
    End Sub

    Private Sub frmDeactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user marks the window as not open; a close started by the
        ' application keeps open True for the next run.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        ' Saves current state for the next run of this Main Form
        saveWindow(windowNumber).windowState = CInt(Me.WindowState)

        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' the same instance and its controls are reused.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        ' A fixed client size of 890 by 360 is applied, and only in Normal state; the saved width
        ' and height are not read here.
        Dim tempPoint As New Point(890, 360)
        saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = CType(tempPoint, Size)
        End If
        ' Position and size are set before the saved state is restored, so a maximised window
        ' still has its normal bounds in place.
        Me.WindowState = CInt(saveWindow(windowNumber).windowState)
        ' Cleared before setupEnables and loadData. The CheckedChanged and type combo handlers
        ' that those calls trigger compare against engineData and skip the write when the value is
        ' unchanged.
        setupFlag = False
        Call setupEnables()
        Call loadData()
        Me.Visible = True
        ' Selections are cleared after the form is shown, so no cell starts highlighted.
        channelGrid.ClearSelection()
        typeGrid.ClearSelection()

        ' Lays out again now that the saved window size has been applied.
        Call MoveGridFrame()
    End Sub

    Public Sub loadData()
        Dim k, n As Integer
        Dim channelFormat, typeFormat As String

        'Channel Combo
        channelCombo.Items.Clear()
        ' The combo list is rebuilt on each load because pickUnits depends on the current pressure
        ' setting; each item's position doubles as the channel code stored in engineData.
        For n = 0 To UBound(userInputChannelArray)
            channelCombo.Items.Add(userInputChannelArray(n).ToString & pickUnits(n))
        Next n
        channelCombo.SelectedIndex = engineData.user(myIndex).channel

        'Name
        nameText.Text = ByteArrayToString(engineData.user(myIndex).nameArray)
        nameText.Text = Trim(engineData.user(myIndex).nameString)


        'Channel Grid
        channelFormat = engineData.user(myIndex).channelFormat
        typeFormat = engineData.user(myIndex).typeFormat
        ' Both grids have 17 columns and one row, so one column index k fills both. Each stored
        ' Short becomes display text through the decoders, which depend on the current channel and
        ' type.
        For k = 0 To channelGrid.ColumnCount - 1
            For n = 0 To channelGrid.RowCount - 1
                channelGrid(k, n).Value = decodeEcuDataChannel(engineData.user(myIndex).channelArray(k))
                typeGrid(k, n).Value = decodeEcuDataType(engineData.user(myIndex).typeArray(k))
            Next n
        Next k


        'Checking The right box
        Dim userType As Byte = engineData.user(myIndex).type
        ' The frame title follows the stored type; for any other type the previous title is kept.
        If userType = USER_TYPE_MODIFY_IGNITION Then
            frame(1).Text = "Compensation - Ignition (deg) (Positive Degrees Advance Timing)  "
        ElseIf userType = USER_TYPE_CUT_IGNITION_PERCENT Then
            frame(1).Text = "Compensation - Ignition Cut (%)"
        End If


        ' The Auto Fill boxes show the first and last axis cells, so they start out as the current
        ' axis range.
        setText(0).Text = channelGrid(0, 0).Value
        setText(1).Text = channelGrid(channelGrid.ColumnCount - 1, 0).Value
    End Sub

    Public Sub SaveFormPosition()
        ' Records bounds only in Normal state, so minimised or maximised sizes never overwrite the
        ' restore position.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frmUser_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Skipped until SetupWindow has run; SetupFrame already lays out once during construction.
        If Not setupFlag Then Call MoveGridFrame()
    End Sub

    Private Sub frmUser_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        Debug.Print(Me.ClientSize.ToString)
        SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Lays out the form from top to bottom: the enable box and name, the compensation-type frame,
    ''' the input-parameter frame below it, then the Auto Fill frame.
    ''' </summary>
    Private Sub MoveGridFrame()

        enableCheckBox.Location = New Point(10, 10)
        nameLabel.Location = New Point(enableCheckBox.Right + 20, 15)
        ' Centres the text box vertically on the label: with a 20-pixel box and a 14-pixel label
        ' the offset is 3, so the box sits 3 pixels above the label's top.
        Dim offset As Single = (nameText.Height - nameLabel.Height) / 2
        nameText.Location = New Point(nameLabel.Right + 10, CInt(nameLabel.Top - offset))

        Dim frameWidth As Integer
        ' Both frames fill the client width less a 10-pixel margin on each side; with the
        ' 890-pixel client width from SetupWindow that gives 870.
        frame(0).Width = Me.ClientSize.Width - 20
        frame(1).Width = Me.ClientSize.Width - 20

        channelGrid.Location = New Point(10, 25)
        ' The grid keeps 11 pixels on each side inside its frame, so an 870-pixel frame gives an
        ' 848-pixel grid.
        channelGrid.Width = frame(0).Width - 2 * 11
        channelGrid.Height = channelGrid.Rows(0).Height    'NOTE: must be run after width is set

        Dim columnWidth As Single
        ' Width is split evenly: 848 / 17 is about 49.9, which becomes 50 when assigned to the
        ' Integer column width, so the columns need not add up exactly to the grid width.
        columnWidth = channelGrid.Width / channelGrid.ColumnCount
        For k As Integer = 0 To channelGrid.ColumnCount - 1
            channelGrid.Columns(k).Width = columnWidth
            For n As Integer = 0 To channelGrid.RowCount - 1
                channelGrid(k, n).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            Next n
        Next k

        Dim location As Point
        frameWidth = frame(0).Width
        ' Centres the combo in the frame: 870 / 2 − 250 / 2 = 310.
        location.X = frameWidth / 2 - channelCombo.Width / 2
        location.Y = channelGrid.Bottom + 10
        channelCombo.Location = location
        ' Frame height follows its contents, so the frame grows if the grid row or the combo gets
        ' taller.
        frame(0).Height = channelCombo.Bottom + 10

        typeGrid.Location = New Point(10, 25)
        typeGrid.Width = frame(0).Width - 2 * 11
        typeGrid.Height = typeGrid.Rows(0).Height    'NOTE: must be run after width is set


        columnWidth = typeGrid.Width / typeGrid.ColumnCount
        For j As Integer = 0 To typeGrid.ColumnCount - 1
            typeGrid.Columns(j).Width = columnWidth
            For m As Integer = 0 To typeGrid.RowCount - 1
                typeGrid(j, m).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            Next m
        Next j

        frameWidth = frame(0).Width
        location.X = frameWidth / 2 - typeCombo.Width / 2
        location.Y = typeGrid.Bottom + 10
        typeCombo.Location = location
        frame(1).Height = typeCombo.Bottom + 10

        ' frame(1) is placed first, under the enable box, and frame(0) goes below it, so the
        ' compensation row sits above the input axis; both heights must already be set at this
        ' point.
        frame(1).Location = New Point(10, enableCheckBox.Bottom + 10)
        frame(0).Location = New Point(frame(1).Left, frame(1).Bottom + 10)

        '' <<<<<<<<<<<<<SET FRAME>>>>>>>>>>>>>>>>>>>>>
        setFrame.Location = New Point(10, frame(0).Bottom + 10)

        ' LabelToTextBoxOffset moves each label down so its text lines up with the text box beside
        ' it; the Max row starts 10 pixels below the Min label.
        setLabel(0).Location = New Point(10, 20 + LabelToTextBoxOffset)
        Dim lastLabelTopPosition As Single = setLabel(0).Bottom + 10
        setLabel(1).Location = New Point(10, lastLabelTopPosition + LabelToTextBoxOffset)

        ' Both text boxes share one x position, taken from the Min label's right edge.
        Dim lastLabelRightPosition As Single = setLabel(0).Right + 10
        setText(0).Location = New Point(lastLabelRightPosition, 20)
        setText(1).Location = New Point(lastLabelRightPosition, lastLabelTopPosition)

        setText(0).Width = setButton.Width
        setText(1).Width = setButton.Width
        ' The Auto Fill frame is as wide as the AutoSize button plus 75 pixels; the button is then
        ' centred below the Max box.
        setFrame.Width = setButton.Width + 75
        setButton.Location = New Point(setFrame.Width / 2 - setButton.Width / 2, setText(1).Bottom + 10)
        setFrame.Height = (setButton.Bottom + 10)

    End Sub

    ''' <summary>
    ''' Creates every control once and wires its handlers. It runs from the constructor while
    ''' setupFlag is still True, so SelectedIndexChanged and CheckedChanged events raised here are
    ''' ignored.
    ''' </summary>
    Public Sub SetupFrame()

        'Name
        nameLabel = New Label
        Me.Controls.Add(nameLabel)
        With nameLabel
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .AutoSize = True
            .Text = "Name (8 character max)"
        End With

        nameText = New MyStringBox
        Me.Controls.Add(nameText)
        With nameText
            .TextAlign = HorizontalAlignment.Center
            .Text = ""
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Width = 75
        End With
        ' The name is committed on LostFocus rather than on each keystroke, so one write covers
        ' the whole edit.
        AddHandler nameText.LostFocus, AddressOf nameTextLostFocus

        'Enable checkbox
        enableCheckBox = New CheckBox
        Me.Controls.Add(enableCheckBox)
        enableCheckBox.Text = "Enable"
        AddHandler enableCheckBox.CheckedChanged, AddressOf enableCheckBoxCheckChanged

        For i As Integer = 0 To 1
            frame(i) = New MyFrameBox
            Me.Controls.Add(frame(i))
        Next i

        frame(0).Text = "Input Parameter "
        frame(1).Text = "Compensation Type "

        channelCombo = New MyComboBox
        With channelCombo
            .Width = 250
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            ' loadData clears and refills this list each time data is loaded.
            For n = 0 To UBound(userInputChannelArray)
                channelCombo.Items.Add(userInputChannelArray(n).ToString & pickUnits(n))
            Next n
        End With
        frame(0).Controls.Add(channelCombo)

        typeCombo = New MyComboBox
        With typeCombo
            .Width = 250
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            For n = 0 To UBound(userInputTypeArray)
                typeCombo.Items.Add(userInputTypeArray(n).ToString)
            Next n
        End With
        frame(1).Controls.Add(typeCombo)

        channelGrid = New MyOtherDataGridView
        frame(0).Controls.Add(channelGrid)
        With channelGrid
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .RowCount = 1
            ' 17 columns and one row: each column is one breakpoint of the table stored in
            ' channelArray and typeArray.
            .ColumnCount = 17
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .ClearSelection()
        End With

        typeGrid = New MyOtherDataGridView
        frame(1).Controls.Add(typeGrid)
        With typeGrid
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .RowCount = 1
            .ColumnCount = 17
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .ClearSelection()
        End With
        ' Each focus handler clears the other grid's selection and sets gridWithFocus, so Smooth
        ' and multi-cell edits act on one grid at a time.
        AddHandler typeGrid.GotFocus, AddressOf typeGridGotFocus
        AddHandler channelGrid.GotFocus, AddressOf channelGridGotFocus

        'Channel/Type Combo's
        AddHandler channelCombo.SelectedIndexChanged, AddressOf channelComboSelectedIndexChanged
        AddHandler typeCombo.SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged

        '' <<<<<<<<<<<<<SET FRAME>>>>>>>>>>>>>>>>>>>>>
        setFrame = New MyFrameBox
        Me.Controls.Add(setFrame)
        With setFrame
            .Text = "Auto Fill "
        End With

        setButton = New Button
        With setButton
            setFrame.Controls.Add(setButton)
            .AutoSize = True
            .Text = "Input Parameter"
        End With

        For n As Integer = 0 To 1
            setText(n) = New MyTextBox
            setFrame.Controls.Add(setText(n))
            With setText(n)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .Width = 50
                .TextAlign = HorizontalAlignment.Center
                .myMaxValue = 30000
                .myMinValue = -30000
            End With

            setLabel(n) = New Label
            setFrame.Controls.Add(setLabel(n))
            With setLabel(n)
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            End With
        Next n
        setLabel(0).Text = "Min"
        setLabel(1).Text = "Max"
        AddHandler setButton.Click, AddressOf setButtonClick

        Call MoveGridFrame()
    End Sub

    ''' <summary>
    ''' Writes Min and Max into the first and last axis cells; SmoothChannel then interpolates every
    ''' column between them from those grid values, so the boxes must hold numbers.
    ''' </summary>
    Private Sub setButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim min = Convert.ToSingle(setText(0).SingleValue)
        Dim max = Convert.ToSingle(setText(1).SingleValue)
        ' Equal or reversed limits are refused because the axis must increase. With min 0 and max
        ' 32 across 17 columns each step is 2, so column 5 gets 10 before it is converted to ECU
        ' units.
        If min < max Then
            selectedColMin = 0
            selectedColMax = channelGrid.ColumnCount - 1
            channelGrid(selectedColMin, 0).Value = setText(0).Text
            channelGrid(selectedColMax, 0).Value = setText(1).Text

            ' SmoothChannel passes overRideCheck, so the increasing-order check is skipped while
            ' the neighbours still hold old values; loadData then shows the converted values.
            SmoothChannel(selectedColMin, selectedColMax)
            Call loadData()
            frmEthernet.WriteUserArrays(myIndex)
        Else
            Call frmMain.myMsgBox("min must be less than max!", myMsgBoxType.Ok, False)
        End If
    End Sub

    ''' <summary>
    ''' Applies the enable flag, selects the stored type in the type combo and recolours both grids:
    ''' the disable colour when disabled, the colours from setupColors when enabled.
    ''' </summary>
    Public Sub setupEnables()

        'Enable check box
        If engineData.user(myIndex).enable > 0 Then
            enableCheckBox.Checked = True
            nameText.Enabled = True
        Else
            enableCheckBox.Checked = False
            nameText.Enabled = False
        End If

        'Checking the right box
        typeCombo.SelectedIndex = engineData.user(myIndex).type 'index of the combo box, the value inside is based on defined constants


        If engineData.user(myIndex).enable > 0 Then
            Call setupColors()
            channelGrid.ClearSelection()
            typeGrid.ClearSelection()
        Else
            myColor = DISABLE_COLOR
            axisBackColor = DISABLE_COLOR
        End If
        For n = 0 To channelGrid.ColumnCount - 1
            For m = 0 To channelGrid.RowCount - 1
                channelGrid(n, m).Style.BackColor = axisBackColor
                typeGrid(n, m).Style.BackColor = myColor
            Next m
        Next n
    End Sub

    Private Sub enableCheckBoxCheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim newEnable As Byte
        If setupFlag = False Then
            If enableCheckBox.Checked Then
                newEnable = 1
            Else
                newEnable = 0
            End If
            ' Converts the check state to 0 or 1 and stops when it equals the stored flag, which
            ' is the case when setupEnables sets Checked from engineData; only a real change is
            ' stored and sent.
            If engineData.user(myIndex).enable = newEnable Then Exit Sub

            engineData.user(myIndex).enable = newEnable
            Call setupEnables()
            frmEthernet.WriteUserArrays(myIndex)
            ' frmSetup is refreshed only when it is visible; frmMain rebuilds its menus after
            ' every change.
            If frmSetup.Visible Then Call frmSetup.setupIgnitionEnables()
            Call frmMain.setupMenus()
        End If
    End Sub

    Private Sub channelGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        typeGrid.ClearSelection()
        gridWithFocus = CHANNEL_GRID
    End Sub

    Private Sub typeGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        channelGrid.ClearSelection()
        gridWithFocus = TYPE_GRID
    End Sub

    Private Sub typeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag = False Then
            ' On a real type change, setupTypeDefaults replaces the old output values before they
            ' are sent.
            If engineData.user(myIndex).type <> typeCombo.SelectedIndex Then
                engineData.user(myIndex).type = typeCombo.SelectedIndex
                Call setupTypeDefaults()
                Call setupEnables()
                frmEthernet.WriteUserArrays(myIndex)
                If frmSetup.Visible Then Call frmSetup.setupIgnitionEnables()
                Call frmMain.setupMenus()
            End If
        End If
        ' Selections are cleared and the graph redrawn even when nothing changed, as happens when
        ' loadData or setupEnables set the index.
        typeGrid.ClearSelection()
        channelGrid.ClearSelection()
        Call frmMain.draw2Dgraph()
    End Sub

    Private Sub channelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag = False Then
            ' Changing the input channel rebuilds the whole axis with that channel's default ramp
            ' through setupChannelDefaults, before the write.
            If engineData.user(myIndex).channel <> channelCombo.SelectedIndex Then
                engineData.user(myIndex).channel = channelCombo.SelectedIndex
                Call setupChannelDefaults()
                frmEthernet.WriteUserArrays(myIndex)
                If frmSetup.Visible Then Call frmSetup.setupIgnitionEnables()
                Call frmMain.setupMenus()
            End If
        End If
        typeGrid.ClearSelection()
        channelGrid.ClearSelection()
        Call frmMain.draw2Dgraph()
    End Sub

    ''' <summary>
    ''' Fills every output entry with a neutral value for the new type: 0 degrees in ECU units for
    ''' ignition, 0 percent for cut; loadData then redisplays.
    ''' </summary>
    Private Sub setupTypeDefaults()
        Dim temp As Short

        Select Case engineData.user(myIndex).type
            Case USER_TYPE_MODIFY_IGNITION
                temp = AngleToEcuUnits(0)
            Case USER_TYPE_CUT_IGNITION_PERCENT
                temp = 0                             'Ignition Cut (%)
            Case Else
                Debug.Print("Defaults: Invalid Type")
                temp = 0
        End Select

        For n = 0 To UBound(engineData.user(myIndex).typeArray)
            engineData.user(myIndex).typeArray(n) = temp
        Next n

        Call loadData()
    End Sub

    ''' <summary>
    ''' Returns the unit suffix for a combo item; the argument is the item's position, compared
    ''' against the channel constants. MAP units follow systemPressureType: 0 gives psi, and any
    ''' other value gives kPa.
    ''' </summary>
    Private Function pickUnits(ByVal channel As Byte) As String
        pickUnits = ""
        Select Case channel
            Case USER_CHANNEL_TPS
                pickUnits = " (%)"
            Case USER_CHANNEL_MAP
                If engineData.systemPressureType = 0 Then
                    pickUnits = " (psi)"
                Else
                    pickUnits = " (kPa)"
                End If

            Case Else
                pickUnits = ""
        End Select
    End Function
    ''' <summary>
    ''' Replaces the axis with an evenly spaced ramp for the channel, so it starts out strictly
    ''' increasing; choosing no channel also disables this user entry.
    ''' </summary>
    Private Sub setupChannelDefaults()
        Dim temp As Short

        For n = 0 To UBound(engineData.user(myIndex).typeArray)
            Select Case engineData.user(myIndex).channel
                Case USER_CHANNEL_NONE
                    temp = n
                    engineData.user(myIndex).enable = 0
                Case USER_CHANNEL_TPS
                    ' TPS steps by 6 percent, so entry 16 is 96 percent; fuel and oil pressure
                    ' step by 5, reaching 80 at entry 16; MAP steps by 1.
                    temp = PercentToEcuUnits(n * 6)
                Case USER_CHANNEL_MAP
                    temp = PressureToEcuUnits(n)            'kPa
                Case USER_CHANNEL_RPM
                    temp = n
                Case USER_CHANNEL_FUEL_PRESSURE
                    temp = PressureToEcuUnits(n * 5)
                Case USER_CHANNEL_OIL_PRESSURE
                    temp = PressureToEcuUnits(n * 5)
                Case Else
                    Debug.Print("SetDefaults: Invalid Type")
                    temp = 0
            End Select
            engineData.user(myIndex).channelArray(n) = temp
        Next n
        ' setupEnables runs here because the NONE case may have changed the enable flag.
        setupEnables()
        Call loadData()
    End Sub

    ''' <summary>
    ''' Before an edit starts, the selected column range is recorded so CellEndEdit can apply the
    ''' typed value to every selected column.
    ''' </summary>
    Private Sub typeGrid_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles typeGrid.CellBeginEdit
        typeGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = System.Drawing.Color.White
        Call FindMaxMinSelectedRegionType()
    End Sub

    ''' <summary>
    ''' Restores the cell colour, then, unless Esc cancelled the edit, applies the typed value to
    ''' columns selectedColMin to selectedColMax. With columns 3 to 6 selected and 5 typed, all four
    ''' get 5 after clamping.
    ''' </summary>
    Private Sub typeGrid_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles typeGrid.CellEndEdit
        Dim tempF As Single
        If engineData.user(myIndex).enable > 0 Then
            typeGrid(e.ColumnIndex, 0).Style.BackColor = System.Drawing.Color.Aquamarine
        Else
            typeGrid(e.ColumnIndex, 0).Style.BackColor = DISABLE_COLOR
        End If

        If typeGrid.myEscKeyPressedFlag Then Exit Sub

        ' Text that cannot be converted to Single falls back to the stored value, so a bad entry
        ' rewrites the old value instead of raising an error.
        Try
            tempF = typeGrid(e.ColumnIndex, 0).Value
        Catch
            tempF = decodeEcuDataType(engineData.user(myIndex).typeArray(e.ColumnIndex))
        End Try

        For n = selectedColMin To selectedColMax
            Call adjustTypeArray(tempF, n)
            ' Each cell is rewritten from the stored array, so it shows the clamped, converted
            ' value rather than the raw text.
            typeGrid(n, 0).Value = decodeEcuDataType(engineData.user(myIndex).typeArray(n))
        Next
        frmEthernet.WriteUserArrays(myIndex)
    End Sub

    ''' <summary>
    ''' Turns a stored output value into display text: degrees with one decimal for ignition, whole
    ''' numbers otherwise.
    ''' </summary>
    Private Function decodeEcuDataType(ByVal data As Short) As String
        decodeEcuDataType = ""
        Select Case engineData.user(myIndex).type
            Case USER_TYPE_MODIFY_IGNITION
                decodeEcuDataType = EcuUnitsToAngle(data).ToString("F1")
            Case USER_TYPE_CUT_IGNITION_PERCENT
                decodeEcuDataType = data.ToString("F0")    'Percent to Ignition Cut
            Case Else
                Debug.Print("Invalid Type")
                decodeEcuDataType = data.ToString("F0")
        End Select
    End Function
    ''' <summary>
    ''' Clamps to ±20 degrees for ignition or 0 to 100 percent for cut before converting, so typing
    ''' 25 degrees stores AngleToEcuUnits(20). Unknown types leave the array untouched but still
    ''' redraw the graph.
    ''' </summary>
    Private Sub adjustTypeArray(ByVal value As Single, ByVal index As Integer)
        Dim shouldAdjustArray = True
        Dim tempByte As Byte    'channel type
        Dim tempS As Short


        tempByte = engineData.user(myIndex).type

        Select Case tempByte
            Case USER_TYPE_MODIFY_IGNITION
                If value < -20 Then value = -20
                If value > 20 Then value = 20
                tempS = AngleToEcuUnits(value)

            Case USER_TYPE_CUT_IGNITION_PERCENT
                If value > 100 Then value = 100
                If value < 0 Then value = 0
                ' CShort rounds half to even, so 12.5 percent is stored as 12.
                tempS = CShort(value)

            Case Else
                Debug.Print("AdjustUserType: Undefined Case ")
                shouldAdjustArray = False
        End Select
        If shouldAdjustArray Then engineData.user(myIndex).typeArray(index) = tempS
        Call frmMain.draw2Dgraph()
    End Sub

    ''' <summary>
    ''' Scans the selected cells for the lowest and highest column index; columns 7, 2 and 9 give
    ''' the range 2 to 9. With no selection the previous range is kept, and with one cell both ends
    ''' are that column.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionType()
        Dim count As Integer
        Dim workingIndex As Integer

        count = typeGrid.GetCellCount(DataGridViewElementStates.Selected)
        If count = 0 Then Exit Sub

        selectedColMax = typeGrid.SelectedCells(0).ColumnIndex
        selectedColMin = typeGrid.SelectedCells(0).ColumnIndex
        If count < 2 Then Exit Sub


        For n As Integer = 1 To count - 1
            workingIndex = typeGrid.SelectedCells(n).ColumnIndex
            If selectedColMax < workingIndex Then selectedColMax = workingIndex
            If selectedColMin > workingIndex Then selectedColMin = workingIndex
        Next
    End Sub

    ''' <summary>
    ''' Same scan as FindMaxMinSelectedRegionType, applied to the axis grid.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionChannel()
        Dim count As Integer
        Dim workingIndex As Integer

        count = channelGrid.GetCellCount(DataGridViewElementStates.Selected)
        If count = 0 Then Exit Sub

        selectedColMax = channelGrid.SelectedCells(0).ColumnIndex
        selectedColMin = channelGrid.SelectedCells(0).ColumnIndex
        If count < 2 Then Exit Sub


        For n As Integer = 1 To count - 1
            workingIndex = channelGrid.SelectedCells(n).ColumnIndex
            If selectedColMax < workingIndex Then selectedColMax = workingIndex
            If selectedColMin > workingIndex Then selectedColMin = workingIndex
        Next

    End Sub

    Private Sub channelGrid_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles channelGrid.CellBeginEdit
        channelGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = System.Drawing.Color.White
        Call FindMaxMinSelectedRegionChannel()
    End Sub

    Private Sub channelGrid_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles channelGrid.CellEndEdit
        Dim tempF As Single

        If engineData.user(myIndex).enable > 0 Then
            channelGrid(e.ColumnIndex, 0).Style.BackColor = System.Drawing.Color.Aquamarine
        Else
            channelGrid(e.ColumnIndex, 0).Style.BackColor = DISABLE_COLOR
        End If

        If channelGrid.myEscKeyPressedFlag Then Exit Sub

        Try
            tempF = channelGrid(e.ColumnIndex, 0).Value
        Catch
            tempF = decodeEcuDataChannel(engineData.user(myIndex).channelArray(e.ColumnIndex))
        End Try

        ' Every selected column is offered the same value, but adjustChannelArray accepts it only
        ' where it stays strictly between its neighbours, so later columns in the range fail the
        ' check against the column just written.
        For n = selectedColMin To selectedColMax
            Call adjustChannelArray(tempF, n)
            channelGrid(n, 0).Value = decodeEcuDataChannel(engineData.user(myIndex).channelArray(n))
        Next

        frmEthernet.WriteUserArrays(myIndex)
    End Sub

    ''' <summary>
    ''' Turns a stored axis value into display text: percent or pressure with one decimal, raw
    ''' counts for no channel and for RPM.
    ''' </summary>
    Private Function decodeEcuDataChannel(ByVal data As Short) As String
        decodeEcuDataChannel = ""
        Select Case engineData.user(myIndex).channel
            Case USER_CHANNEL_NONE
                decodeEcuDataChannel = data.ToString("F0")
            Case USER_CHANNEL_TPS
                decodeEcuDataChannel = EcuUnitsToPercent(data).ToString("F1")
            Case USER_CHANNEL_MAP
                decodeEcuDataChannel = EcuUnitsToPressure(data).ToString("F1")   'kPa
            Case USER_CHANNEL_RPM
                decodeEcuDataChannel = data.ToString("F0")
            Case USER_CHANNEL_OIL_PRESSURE
                decodeEcuDataChannel = EcuUnitsToPressure(data).ToString("F1")
            Case USER_CHANNEL_FUEL_PRESSURE
                decodeEcuDataChannel = EcuUnitsToPressure(data).ToString("F1")

            Case Else
                Debug.Print("Invalid Channel")
                decodeEcuDataChannel = data.ToString("F0")
        End Select
    End Function


    '   Adjust the array to fit your values as maximums and minimums
    Private Sub adjustChannelArray(ByVal value As Single, ByVal index As Integer, Optional ByVal overRideCheck As Boolean = False)
        ' Clamps the value to the channel's range (0 to 100 percent, 0 to 3000 for pressure, 0 to
        ' 30000 RPM) and converts it to ECU units; no channel stores 0.
        Dim shouldAdjustArray = True
        Dim tempByte As Byte    'channel type
        Dim tempS As Short


        tempByte = engineData.user(myIndex).channel

        Select Case tempByte
            Case USER_CHANNEL_NONE
                tempS = 0
            Case USER_CHANNEL_TPS
                If value > 100 Then value = 100
                If value < 0 Then value = 0
                tempS = PercentToEcuUnits(value)
            Case USER_CHANNEL_MAP
                If value < 0 Then value = 0
                If value > 3000 Then value = 3000
                tempS = PressureToEcuUnits(value)
            Case USER_CHANNEL_RPM
                If value < 0 Then value = 0
                If value > 30000 Then value = 30000
                tempS = CShort(value)
            Case USER_CHANNEL_FUEL_PRESSURE
                If value < 0 Then value = 0
                If value > 3000 Then value = 3000
                tempS = PressureToEcuUnits(value)
            Case USER_CHANNEL_OIL_PRESSURE
                If value < 0 Then value = 0
                If value > 3000 Then value = 3000
                tempS = PressureToEcuUnits(value)
            Case Else
                Debug.Print("AdjustUserType: Undefined Case ")
                shouldAdjustArray = False
                tempS = 0
        End Select

        ' Order check: the new value must be strictly above the left neighbour and strictly below
        ' the right one, and the first and last entries check only their single neighbour. With
        ' neighbours 10 and 30, 20 is stored and 40 is refused with a message.
        shouldAdjustArray = False
        With engineData.user(myIndex)
            Dim i As Byte = UBound(.channelArray)
            If index = 0 Then   'First entry on the list
                If tempS < .channelArray(1) Then shouldAdjustArray = True

            ElseIf index = i Then   'Last entry on the list
                If tempS > .channelArray(i - 1) Then shouldAdjustArray = True

            Else                    'Any entry except the first and the last
                If tempS > .channelArray(index - 1) And tempS < .channelArray(index + 1) Then shouldAdjustArray = True
            End If

            ' overRideCheck lets SmoothChannel write a whole range whose neighbours are about to
            ' change.
            If shouldAdjustArray Or overRideCheck Then
                .channelArray(index) = tempS
            Else
                Call frmMain.myMsgBox("Type axis must be increasing", myMsgBoxType.Ok, False)
            End If

        End With


        Call frmMain.draw2Dgraph()

    End Sub

    Private Sub menuSmooth_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuSmooth.Click
        Call Smooth()
    End Sub

    ''' <summary>
    ''' Smooths whichever grid last had focus across its selected columns, then sends and redisplays
    ''' the result; if no grid has had focus yet, it only shows a message.
    ''' </summary>
    Public Sub Smooth()
        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")
            Case TYPE_GRID
                Call FindMaxMinSelectedRegionType()
                Call SmoothType(selectedColMin, selectedColMax)
                frmEthernet.WriteUserArrays(myIndex)
                Call loadData()
            Case CHANNEL_GRID
                Call FindMaxMinSelectedRegionChannel()
                Call SmoothChannel(selectedColMin, selectedColMax)
                frmEthernet.WriteUserArrays(myIndex)
                Call loadData()
            Case Else
                MsgBox("Unknown ")
        End Select
    End Sub

    ''' <summary>
    ''' Interpolates linearly between the end cells of the range: ends 0 and 32 over columns 0 to 16
    ''' give a step of 2, so column 5 becomes 10. A one-column range is left alone.
    ''' </summary>
    Private Sub SmoothType(ByVal colMin As Integer, ByVal colMax As Integer)
        Dim delta As Integer = colMax - colMin    'Used to see if the user is unselecting all of the cells
        If delta = 0 Then Exit Sub                'using delta instead of 0 gives you a chance to see the grid

        Dim max As Single
        Dim min As Single
        Dim increment As Single
        Dim tempS As Single
        ' Endpoints come from the displayed cell text, so they are in display units and go back
        ' through the clamp and conversion in adjustTypeArray.
        max = typeGrid(colMax, 0).Value
        min = typeGrid(colMin, 0).Value
        increment = (max - min) / (delta)
        For n As Integer = colMin To colMax
            tempS = min + increment * (n - colMin)
            adjustTypeArray(tempS, n)
        Next n
    End Sub

    ''' <summary>
    ''' Same interpolation for the axis; overRideCheck is set because middle columns are written
    ''' before their right neighbour is updated.
    ''' </summary>
    Private Sub SmoothChannel(ByVal colMin As Integer, ByVal colMax As Integer)
        Dim delta As Integer = colMax - colMin    'Used to see if the user is unselecting all of the cells
        If delta = 0 Then Exit Sub                'using delta instead of 0 gives you a chance to see the grid

        Dim max As Single
        Dim min As Single
        Dim increment As Single
        Dim tempS As Single
        max = channelGrid(colMax, 0).Value
        min = channelGrid(colMin, 0).Value
        increment = (max - min) / (delta)
        For n As Integer = colMin To colMax
            tempS = min + increment * (n - colMin)
            adjustChannelArray(tempS, n, True)
        Next n
    End Sub

    ''' <summary>
    ''' Commits the name when the box loses focus: it is trimmed, then padded to 8 characters with
    ''' pad, or cut to the first 8, so "Turbocharger" becomes "Turbocha".
    ''' </summary>
    Private Sub nameTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag = False Then
            Dim myText As MyStringBox = CType(sender, MyStringBox)
            Dim oldName As String = myText.Text
            oldName = Trim(oldName)
            Debug.Print("myIndex " & myIndex & " |" & oldName & "|")
            If Len(oldName) < 8 Then
                oldName = pad(oldName, 8)
            Else
                oldName = Strings.Left(oldName, 8)
            End If


            ' The stored string is first refreshed from the byte array, so the comparison is
            ' against the bytes rather than an older string.
            engineData.user(myIndex).nameString = ByteArrayToString(engineData.user(myIndex).nameArray)
            If engineData.user(myIndex).nameString <> oldName Then

                engineData.user(myIndex).nameString = oldName
                engineData.user(myIndex).nameArray = StringToByteArray(oldName)

                frmEthernet.WriteUserArrays(myIndex)
                Call loadData()
                ' Other forms show user names as well, so they are refreshed after a rename.
                Call updateAllFormsWithUserNames()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both handled types use the first ignition marker colour, and any other type gets aquamarine;
    ''' axis cells are sky blue whenever the entry is enabled.
    ''' </summary>
    Private Sub setupColors()
        Dim tempByte As Byte
        tempByte = engineData.user(myIndex).type
        If tempByte = USER_TYPE_MODIFY_IGNITION Then
            myColor = IgnitionArrayMarkerColor(0)
        ElseIf tempByte = USER_TYPE_CUT_IGNITION_PERCENT Then
            myColor = IgnitionArrayMarkerColor(0)
        Else
            myColor = Color.Aquamarine
        End If

        axisBackColor = Color.SkyBlue
    End Sub
End Class
