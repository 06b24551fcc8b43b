''' <summary>
''' Shows and edits a charge-time table kept in engineData: a 5×5 grid of values, a 5-entry
''' battery-voltage axis down the side, an RPM axis across the top, and a read-only panel of live
''' readings. setupFrame builds every control in the constructor, loadData copies the arrays into
''' the grids, and moveForm lays out the frames once SetupWindow or the Load handler has cleared
''' setupFlag. Cell edits, autofill and the smoothing menus all write through adjustCompArray or
''' adjustCompXYArray, which convert to ECU units, store the value and redraw the cell; the caller
''' then calls frmEthernet.WriteChargeTime. The selected-region bounds and gridWithFocus are form
''' state shared by all three grids: the focus and begin-edit handlers set them, and the end-edit
''' and smoothing code reads them.
''' </summary>
Public Class frmChargeTime
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Index into saveWindow for this form's stored position, size, state and open flag; set once
    ''' in the constructor from frmChargeTimeWindowNumber.
    ''' </summary>
    Private windowNumber As Integer


    Private setupFlag As Boolean = True  ''used to prevent repetative running of setup code

    ''values to remember the max and min of the most recent selected region
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    'constants for afFlag
    Const VOLT_FLAG As Integer = 0
    Const RPM_FLAG As Integer = 1

    ''' <summary>
    ''' Values for gridWithFocus. The three GotFocus handlers and frmDeactivate set it, and Smooth,
    ''' SmoothR and SmoothC pick which grid to interpolate by it.
    ''' </summary>
    Const NO_GRID = 0
    Const MAIN_GRID = 1
    Const VOLT_GRID = 2
    Const RPM_GRID = 3
    Private gridWithFocus As Byte

    ''' <summary>
    ''' Declared with upper bound 3, but setupFrame creates and uses only slots 0 (volts), 1 (RPM)
    ''' and 2 (charge-time table).
    ''' </summary>
    Private dwellFrame(3) As MyFrameBox
    Private WithEvents dwellGrid As MyOtherDataGridView
    Private WithEvents dwellVoltGrid As MyOtherDataGridView
    Private WithEvents dwellRpmGrid As MyOtherDataGridView
    Private myColor As Color
    Private axisBackColor As Color

    '******************************* autofill stuf *************************************
    Private afFrame As MyFrameBox
    Private afButton(2) As Button
    Private afLabel(2) As Label
    Private afText(2) As MyTextBox

    ''' <summary>
    ''' Row indices into the live-data grid. DATA_ROW_RPM is also used as the only row index of
    ''' dwellRpmGrid, which works because both are 0.
    ''' </summary>
    Private Const DATA_ROW_RPM As Integer = 0
    Private Const DATA_ROW_VOLT As Integer = 1
    Private Const DATA_ROW_CHARGE_TIME As Integer = 2
    Private dataGrid As statusGrid


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Text = "Charge Time"
        windowNumber = frmChargeTimeWindowNumber

        ' Raised before the controls are built, so any Resize raised while setupFrame adds
        ' controls skips moveForm on a half-built form.
        setupFlag = True
        setupFrame()  'setup frame and components on form

        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
    End Sub

    Private Sub frmActivated(sender As Object, e As EventArgs) Handles Me.Activated

        ' Records this form as the active window in shared state; frmDeactivate resets it to 0.
        windowWithFocus = windowNumber
    End Sub

    Private Sub frmDeactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        windowWithFocus = 0  'no window

        'unselect all cells, otherwise you can get confused about which grid has focus
        dwellRpmGrid.ClearSelection()
        dwellVoltGrid.ClearSelection()
        dwellGrid.ClearSelection()

        ' With no grid marked, a smoothing command issued after the form loses activation shows
        ' "No grid" rather than acting on a stale selection.
        gridWithFocus = NO_GRID
    End Sub

    Private Sub frmFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The open flag is cleared only when the user closes the form, so a close for another
        ' reason leaves the window marked open for the next restore.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' the same instance and its controls stay alive for a later SetupWindow call.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True

        ' The saved top/left and the fixed 660×250 client size are applied only while the window
        ' is Normal; a minimized or maximized form takes the saved state on the next line.
        If Me.WindowState = FormWindowState.Normal Then
            'ajust size of frame
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Point(660, 250)
        End If

        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        ' Must be cleared before moveForm, which does nothing while setupFlag is True, and before
        ' later Resize events can lay out the frames.
        setupFlag = False
        loadData()
        moveForm()

        'unselect all cells, otherwise you can get confused about which grid has focus
        dwellRpmGrid.ClearSelection()
        dwellVoltGrid.ClearSelection()
        dwellGrid.ClearSelection()

        gridWithFocus = NO_GRID
    End Sub

    Public Sub SaveFormPosition()
        'save screen position
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height

        End If
    End Sub

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The flag is set around setupForm and always left False afterwards, so Resize events that
        ' follow Load lay the form out.
        setupFlag = True
        setupForm()    'initial form setup
        setupFlag = False
    End Sub

    Private Sub moveForm()
        If setupFlag = False Then
            ' Layout chain: live-data grid at the left, volts frame to its right, charge-time
            ' frame beside the volts frame at the same top, RPM frame under the charge-time frame,
            ' and the autofill frame under the volts frame. Each frame's position or size depends
            ' on one placed earlier, so the order of these assignments matters.
            dataGrid.Location = New Point(10, 30)

            dwellFrame(0).Location = New Point(dataGrid.Right + 10, 15)
            ' Frame widths come from the grid widths set in setupFrame plus 20 pixels, giving the
            ' 10-pixel grid inset (Location 10,20) a margin on both sides.
            dwellFrame(0).Width = dwellVoltGrid.Width + 20
            dwellFrame(0).Height = 150

            dwellFrame(1).Location = New Point(dwellFrame(0).Right + 10, dwellFrame(0).Bottom + 10)
            dwellFrame(1).Width = dwellRpmGrid.Width + 20
            dwellFrame(1).Height = 60

            dwellFrame(2).Location = New Point(dwellFrame(0).Right + 10, dwellFrame(0).Top)
            dwellFrame(2).Width = dwellFrame(1).Width
            dwellFrame(2).Height = dwellFrame(0).Height

            afFrame.Location = New Point(10, dwellFrame(0).Bottom)
            afFrame.Height = dwellFrame(1).Height + 10
            afFrame.Width = dwellFrame(0).Right - 10
        End If
    End Sub

    Private Sub setupForm()
        'configure form for current values
        loadData()
    End Sub

    Private Sub loadData()
        ' Copies the engineData arrays into all three grids as formatted strings. It reads every
        ' cell of each grid, so each array must hold at least as many entries as its grid has
        ' cells.
        Dim x As Integer
        Dim y As Integer

        'set grid values for 2nd table
        For x = 0 To dwellRpmGrid.ColumnCount - 1
            ' The RPM axis lies across the single row of dwellRpmGrid; column x shows
            ' chargeTimeRpmArray(x).
            dwellRpmGrid(x, DATA_ROW_RPM).Value = engineData.chargeTimeRpmArray(x).ToString("F0")
        Next

        'set grid values for 1nd table
        For y = 0 To dwellVoltGrid.RowCount - 1
            ' The voltage axis lies down the single column; row y shows the converted value of
            ' chargeTimeVoltArray(y) with one decimal.
            dwellVoltGrid(0, y).Value = EcuUnitsToBatteryVolts(engineData.chargeTimeVoltArray(y)).ToString("F1")
        Next

        'set grid values for cell table
        For x = 0 To dwellGrid.ColumnCount - 1
            For y = 0 To dwellGrid.RowCount - 1
                ' The grid is indexed (column, row) but chargeTimeValueArray is indexed (row,
                ' column), so cell (x, y) reads element (y, x); the adjust and end-edit code keeps
                ' the same swap.
                dwellGrid(x, y).Value = EcuUnitsToDwellTime(engineData.chargeTimeValueArray(y, x)).ToString("F2")
            Next
        Next

    End Sub

    Private Sub frm_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If setupFlag = False Then
            moveForm()
        End If
    End Sub

    Private Sub frm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        ' Saves the bounds only when a drag-resize or move ends, not on every Resize event.
        SaveFormPosition()
    End Sub

    Private Sub setupFrame()
        ' The declared meanings are swapped in use: dH holds a height and dV a column width
        ' throughout this method.
        Dim dH As Integer  ''Height
        Dim dV As Integer  ''Width
        Dim x As Integer
        Dim y As Integer
        '================================== setup grid for cell data =====================================
        myColor = Color.Aquamarine
        axisBackColor = Color.SkyBlue   'shade of blue

        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        'setup group boxes for each section
        For x = 0 To 2
            dwellFrame(x) = New MyFrameBox
            Me.Controls.Add(dwellFrame(x))
        Next
        dwellFrame(0).Text = "Volts"
        dwellFrame(1).Text = "RPM"
        dwellFrame(2).Text = "Charge Time (ms)"

        'volt grid
        dwellVoltGrid = New MyOtherDataGridView
        dwellFrame(0).Controls.Add(dwellVoltGrid)    ''add grid to frame control
        With dwellVoltGrid
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            ' Voltage axis: 5 rows by 1 column. The height is five row heights plus 8 pixels for
            ' borders, so no scroll bar is needed.
            .RowCount = 5
            .ColumnCount = 1
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None

            'size grid
            dH = .Rows(0).Height  ''cell height
            dV = 105
            .Size = New Point(dV + 5, dH * 5 + 8)

            'color empty cells
            For x = 0 To .ColumnCount - 1
                .Columns(x).Width = dV
                For y = 0 To .RowCount - 1
                    .Item(x, y).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(x, y).Style.Format = "F0"
                    .Item(x, y).Style.BackColor = axisBackColor   ''some shade of blue
                Next
            Next

            .Location = New Point(10, 20)
        End With

        'rpm grid
        dwellRpmGrid = New MyOtherDataGridView
        dwellFrame(1).Controls.Add(dwellRpmGrid)    ''add grid to frame control
        With dwellRpmGrid
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            ' RPM axis: 1 row by 5 columns of 50 pixels; the width is 5 × 50 + 5.
            .RowCount = 1
            .ColumnCount = 5
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None

            'size grid
            dH = .Rows(0).Height  ''cell height
            dV = 50
            .Size = New Point(dV * 5 + 5, dH + 8)

            'color empty cells
            For x = 0 To .ColumnCount - 1
                .Columns(x).Width = dV
                For y = 0 To .RowCount - 1
                    .Item(x, y).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(x, y).Style.Format = "F0"
                    .Item(x, y).Style.BackColor = axisBackColor   ''some shade of blue
                Next
            Next

            .Location = New Point(10, 20)
        End With

        'charge time grid
        dwellGrid = New MyOtherDataGridView
        dwellFrame(2).Controls.Add(dwellGrid)    ''add grid to frame control
        With dwellGrid
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            ' Charge-time table: 5 × 5 cells of 50 pixels. Its size matches the axis grids, so row
            ' y lines up with voltage row y and column x with RPM column x.
            .RowCount = 5
            .ColumnCount = 5
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True

            'size grid
            dH = .Rows(0).Height  ''cell height
            dV = 50
            .Size = New Point(dV * 5 + 8, dH * 5 + 8)

            'color empty cells
            For x = 0 To .ColumnCount - 1
                .Columns(x).Width = dV
                For y = 0 To .RowCount - 1
                    .Item(x, y).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(x, y).Style.Format = "F0"
                    .Item(x, y).Style.BackColor = myColor
                Next
            Next

            .Location = New Point(10, 20)
        End With

        'auto fill
        afFrame = New MyFrameBox
        Me.Controls.Add(afFrame)
        afFrame.Text = "Auto Fill"

        ' Builds two sets of controls in a loop; index 0 is the Max box with the Volt button,
        ' index 1 the Min box with the RPM button.
        For y = 0 To 1
            afButton(y) = New Button
            afFrame.Controls.Add(afButton(y))
            afButton(y).AutoSize = True
            afButton(y).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            ' The Tag carries the button index; afbuttonClick reads it back to decide which axis
            ' to fill (0 = volt, 1 = RPM).
            afButton(y).Tag = y
            AddHandler afButton(y).Click, AddressOf afbuttonClick

            afText(y) = New MyTextBox
            afFrame.Controls.Add(afText(y))
            afText(y).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            afText(y).TextAlign = HorizontalAlignment.Center
            ' Entry limits for the autofill boxes, applied by MyTextBox.
            afText(y).myMaxValue = 30000
            afText(y).myMinValue = -30000

            afLabel(y) = New Label
            afFrame.Controls.Add(afLabel(y))
            afLabel(y).AutoSize = True
            afLabel(y).Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Next

        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"
        afButton(0).Text = "Volt"
        afButton(1).Text = "RPM"

        afButton(0).Width = 60
        afButton(1).Width = 60
        afButton(0).Height = 16
        afButton(1).Height = 16

        afText(0).Width = 100
        afText(1).Width = 100
        ' Defaults suit the voltage axis: Max 16.0 and Min 8.0 fill the axis 16, 14, 12, 10, 8.
        afText(0).Text = "16.0"
        afText(1).Text = "8.0"

        afLabel(0).Location = New Point(10, 16)
        afLabel(1).Location = New Point(10, 44)
        ' Both text boxes sit to the right of the Max label, so they stay in one column whatever
        ' the label widths are.
        afText(0).Location = New Point(afLabel(0).Right + 5, 16 - LabelToTextBoxOffset)
        afText(1).Location = New Point(afLabel(0).Right + 5, 44 - LabelToTextBoxOffset)
        afButton(0).Location = New Point(afText(0).Right + 20, 20)
        afButton(1).Location = New Point(afButton(0).Right + 20, afButton(0).Top)

        'live data grid
        dataGrid = New statusGrid
        Me.Controls.Add(dataGrid)
        ' Read-only live-data panel: 3 rows of labels and values, disabled so it takes no focus or
        ' edits.
        With dataGrid
            .RowCount = 3
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False

            'size grid
            dH = 0
            ' Height = 3 × 24 + 4 = 76; width = (135 + 1) + (75 + 1) = 212, one extra pixel per
            ' column for the grid lines.
            For y = 0 To .RowCount - 1
                .Rows(y).Height = 24
                dH = dH + .Rows(y).Height
            Next
            dH = dH + 4

            .Columns(0).Width = 135
            .Columns(1).Width = 75
            dV = 0
            For x = 0 To .ColumnCount - 1
                dV = dV + .Columns(x).Width + 1
            Next

            .ClearSelection()
            .Size = New Point(dV, dH)

            For x = 0 To .ColumnCount - 1
                For y = 0 To .RowCount - 1
                    .Item(x, y).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(x, y).Style.Format = "F0"
                    .Item(x, y).Style.BackColor = Color.Blue
                    .Item(x, y).Style.ForeColor = Color.White
                    .Item(x, y).Style.Font = New Font("Arial", fontSize10, FontStyle.Regular)
                    ' Selection colors copy the normal colors, so a selected cell in this panel
                    ' looks the same as an unselected one.
                    .Item(x, y).Style.SelectionBackColor = .Item(x, y).Style.BackColor
                    .Item(x, y).Style.SelectionForeColor = .Item(x, y).Style.ForeColor
                Next
            Next
        End With

        ' Labels are written once here; updateDataGridValues refreshes only column 1.
        updateDataGridText()
        updateDataGridValues()
    End Sub


#Region "setup autofill stuf"
    ''' <summary>
    ''' Fills a whole axis with five evenly spaced values taken from the Max and Min boxes, then
    ''' reloads the grids and sends the table with frmEthernet.WriteChargeTime.
    ''' </summary>
    Private Sub afbuttonClick(sender As Object, e As EventArgs)
        Dim afFlag As Integer
        Dim Min As Single
        Dim Max As Single
        Dim myRange As Single
        Dim numDivisions As Integer
        Dim num As Single
        Dim x As Integer

        'get auto fill flag set in button tag property
        afFlag = CInt(CType(sender, Button).Tag)

        Min = afText(1).SingleValue
        Max = afText(0).SingleValue
        ' Requires Min strictly below Max; equal or reversed values only show a message and leave
        ' the arrays untouched.
        If Min < Max Then
            If afFlag = 0 Then
                numDivisions = 4
                ' The voltage axis is filled from Max downward. With Max 16.0 and Min 8.0, myRange
                ' = -8 and the step is -2, giving 16, 14, 12, 10, 8 for x = 0..4.
                myRange = Min - Max  ''min and max switched because load axis is decreasing
                For x = 0 To numDivisions
                    num = Max + myRange / numDivisions * x
                    ' doNotCheckFlag is True because the order check compares against neighbours
                    ' that are about to be overwritten in this same loop and could reject a valid
                    ' new axis.
                    adjustCompXYArray(num, x, False, True)
                Next
            Else
                numDivisions = 4
                myRange = Max - Min
                For x = 0 To numDivisions
                    ' The RPM axis is filled from Min upward. With Min 1000 and Max 5000 the step
                    ' is 1000, giving 1000, 2000, 3000, 4000, 5000.
                    num = Min + myRange / numDivisions * x
                    adjustCompXYArray(num, x, True, True)
                Next
            End If
            ' loadData repaints every grid from the arrays, including the charge-time table, which
            ' autofill does not change.
            loadData()
            frmEthernet.WriteChargeTime()

        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok, False)
        End If

    End Sub


    ''' <summary>
    ''' Writes one axis value into engineData and its grid cell. flag False means the voltage axis,
    ''' converted with BatteryVoltsToEcuUnits; True means the RPM axis, stored as an unsigned 16-bit
    ''' number. The callers pass VOLT_FLAG (0) or RPM_FLAG (1), which convert to False and True.
    ''' </summary>
    Private Sub adjustCompXYArray(value As Single, index As Integer, flag As Boolean, Optional doNotCheckFlag As Boolean = False)
        Dim x As Byte
        Dim eValue As UInt16
        Dim ok As Boolean = False

        ''flag true means update row array,flag=false update column array

        If flag = 0 Then
            ''is voltage value within array limits?
            eValue = BatteryVoltsToEcuUnits(value)
        Else
            ''is rpm value within array limits?
            eValue = CUShort(value)
        End If

        'check to make sure the new value is in the correct order in the array
        With engineData
            ' A Boolean compared with VOLT_FLAG (0) is equal only when flag is False, so this
            ' branch is the voltage axis.
            If flag = VOLT_FLAG Then
                ''get array size  
                x = UBound(.chargeTimeVoltArray)
                ' The voltage axis must be strictly decreasing. The first entry must be greater
                ' than the second, the last entry smaller than the one before it, and a middle
                ' entry between its neighbours; for example, index 2 accepts values below entry 1
                ' and above entry 3.
                If index = 0 Then
                    If eValue > .chargeTimeVoltArray(1) Then
                        ok = True
                    End If
                ElseIf index = x Then
                    If eValue < .chargeTimeVoltArray(x - 1) Then
                        ok = True
                    End If
                Else
                    If eValue < .chargeTimeVoltArray(index - 1) And eValue > .chargeTimeVoltArray(index + 1) Then
                        ok = True
                    End If
                End If

                ' Bulk writers (autofill and SmoothVolt) pass True to skip the order check,
                ' because they rewrite the neighbours in the same pass.
                If doNotCheckFlag = True Then
                    ok = True
                End If

                If ok = True Then
                    .chargeTimeVoltArray(index) = eValue
                    ' In both branches the cell is rewritten from the array, so a rejected edit
                    ' puts the stored value back, and an accepted one shows the value after
                    ' conversion to ECU units and back.
                    dwellVoltGrid(0, index).Value = EcuUnitsToBatteryVolts(.chargeTimeVoltArray(index)).ToString("F1")
                Else
                    ''value not in the corrrect order
                    frmMain.myMsgBox("load axis must be decreasing", myMsgBoxType.Ok, False)
                    dwellVoltGrid(0, index).Value = EcuUnitsToBatteryVolts(.chargeTimeVoltArray(index)).ToString("F1")
                End If
            Else
                ''get array size  
                x = UBound(.chargeTimeRpmArray)
                ' The RPM axis is the mirror case: strictly increasing, so each entry must be
                ' greater than its left neighbour and smaller than its right one.
                If index = 0 Then
                    If eValue < .chargeTimeRpmArray(1) Then
                        ok = True
                    End If
                ElseIf index = x Then
                    If eValue > .chargeTimeRpmArray(x - 1) Then
                        ok = True
                    End If
                Else
                    If eValue > .chargeTimeRpmArray(index - 1) And eValue < .chargeTimeRpmArray(index + 1) Then
                        ok = True
                    End If
                End If

                If doNotCheckFlag = True Then
                    ok = True
                End If

                If ok = True Then
                    .chargeTimeRpmArray(index) = eValue
                    ' The cell is redrawn from the stored unsigned value, so any fractional part
                    ' of an entered RPM is lost by the CUShort conversion above.
                    dwellRpmGrid(index, DATA_ROW_RPM).Value = .chargeTimeRpmArray(index).ToString("F0")
                Else
                    ''value not in the corrrect order
                    frmMain.myMsgBox("Temp axis must be increasing", myMsgBoxType.Ok, False)
                    dwellRpmGrid(index, DATA_ROW_RPM).Value = .chargeTimeRpmArray(index).ToString("F0")
                End If
            End If
        End With
    End Sub
#End Region



    ''' <summary>
    ''' Marks the cell being edited in white and records the bounding box of the current selection
    ''' before the edit starts; Grid_CellEndEdit then fills that whole box with the entered value.
    ''' </summary>
    Private Sub Grid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dwellGrid.CellBeginEdit
        Debug.Print(CStr(e.ColumnIndex) + " " + CStr(e.RowIndex))
        dwellGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegion()   ''find the max and min of the most recent selected region
    End Sub

    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dwellGrid.CellEndEdit
        Dim newValue As Single
        Dim x As Integer
        Dim y As Integer
        Dim value As Single

        ' Puts back the table's normal color that CellBeginEdit replaced with white.
        dwellGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = myColor

        ' Nothing is written when the edit ended with Esc, so the grid keeps its old value and the
        ' ECU gets no new data.
        If dwellGrid.myEscKeyPressedFlag = False Then
            Try   ''if error occures use existing values to populate the table
                ' The cell value is converted to Single implicitly. Text that cannot convert
                ' throws, and the catch puts back the stored value for this cell instead.
                newValue = dwellGrid(e.ColumnIndex, e.RowIndex).Value
            Catch
                newValue = EcuUnitsToDwellTime(frmGlobal.engineData.chargeTimeValueArray(e.RowIndex, e.ColumnIndex))
            End Try

            ''use most recent seltected region as a guide to autofill selected cells 
            For x = selectedRowMin To selectedRowMax
                For y = selectedColMin To selectedColMax
                    value = adjustCompArray(newValue, y, x)
                Next
            Next
            frmEthernet.WriteChargeTime()
        End If
    End Sub

    Private Sub FindMaxMinSelectedRegion()
        Dim count As Integer
        Dim x As Integer
        Dim y As Integer
        Dim i As Integer

        ' Computes the bounding rectangle of every selected cell in the table. The selection need
        ' not be a rectangle; cells inside the box that were not selected are included too. If
        ' nothing is selected, the previous bounds stay as they were.
        count = dwellGrid.GetCellCount(DataGridViewElementStates.Selected)
        If count <> 0 Then
            'find the max and min of the selected region for autofill feature
            selectedRowMax = dwellGrid.SelectedCells.Item(0).RowIndex
            selectedRowMin = dwellGrid.SelectedCells.Item(0).RowIndex

            selectedColMax = dwellGrid.SelectedCells.Item(0).ColumnIndex
            selectedColMin = dwellGrid.SelectedCells.Item(0).ColumnIndex

            If count >= 2 Then
                For i = 1 To count - 1
                    x = dwellGrid.SelectedCells.Item(i).RowIndex
                    y = dwellGrid.SelectedCells.Item(i).ColumnIndex
                    If selectedRowMax < x Then
                        selectedRowMax = x
                    End If
                    If selectedRowMin > x Then
                        selectedRowMin = x
                    End If
                    If selectedColMax < y Then
                        selectedColMax = y
                    End If
                    If selectedColMin > y Then
                        selectedColMin = y
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts a charge time to ECU units, stores it in the table and shows the value converted
    ''' back with two decimals, so the grid displays what was actually stored. The stored value goes
    ''' through CByte, which throws OverflowException when the converted value is above 255. The
    ''' returned value is not used by the callers in this form.
    ''' </summary>
    Private Function adjustCompArray(value As Single, col As Integer, row As Integer) As Int16
        Dim eValue As UInt16
        eValue = DwellTimeToEcuUnits(value)

        engineData.chargeTimeValueArray(row, col) = CByte(eValue)
        dwellGrid(col, row).Value = EcuUnitsToDwellTime(CByte(eValue)).ToString("F2")

        Return CShort(eValue)
    End Function


    '********************************* Volt Grid routines ********************************
    Private Sub xGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dwellVoltGrid.CellBeginEdit
        dwellVoltGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegionX()   ''find the max and min of the most recent selected region
    End Sub

    Private Sub xGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dwellVoltGrid.CellEndEdit
        Dim newValue As Single
        Dim x As Integer

        ' Only column 0 exists in the voltage grid, so the color is put back on the edited row
        ' there.
        dwellVoltGrid(0, e.RowIndex).Style.BackColor = axisBackColor

        If dwellVoltGrid.myEscKeyPressedFlag = False Then
            Try   ''if error occures use existing values to populate the table
                newValue = dwellVoltGrid(0, e.RowIndex).Value
            Catch
                newValue = EcuUnitsToBatteryVolts(engineData.chargeTimeVoltArray(e.RowIndex))
            End Try

            ''use most recent selected region as a guide to autofill selected cells 
            For x = selectedRowMin To selectedRowMax
                adjustCompXYArray(newValue, x, VOLT_FLAG)
            Next

            frmEthernet.WriteChargeTime()
        End If
    End Sub

    ''' <summary>
    ''' Updates only the row bounds from the voltage grid. The column bounds keep whatever the table
    ''' or RPM grid last set, so this is safe only with code that reads just the row bounds.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionX()
        Dim size As Integer
        Dim x As Integer
        Dim i As Integer

        size = dwellVoltGrid.GetCellCount(DataGridViewElementStates.Selected)
        If size <> 0 Then
            selectedRowMax = dwellVoltGrid.SelectedCells.Item(0).RowIndex
            selectedRowMin = dwellVoltGrid.SelectedCells.Item(0).RowIndex    ''find y max and min

            If size >= 2 Then
                For i = 1 To size - 1
                    x = dwellVoltGrid.SelectedCells.Item(i).RowIndex
                    If selectedRowMax < x Then
                        selectedRowMax = x
                    End If
                    If selectedRowMin > x Then
                        selectedRowMin = x
                    End If
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' Updates only the column bounds from the RPM grid; the row bounds are left as they were.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionY()
        Dim size As Integer
        Dim x As Integer
        Dim i As Integer

        size = dwellRpmGrid.GetCellCount(DataGridViewElementStates.Selected)
        If size <> 0 Then
            selectedColMax = dwellRpmGrid.SelectedCells.Item(0).ColumnIndex
            selectedColMin = dwellRpmGrid.SelectedCells.Item(0).ColumnIndex  ''find x max and min

            If size >= 2 Then
                For i = 1 To size - 1
                    x = dwellRpmGrid.SelectedCells.Item(i).ColumnIndex
                    If selectedColMax < x Then
                        selectedColMax = x
                    End If
                    If selectedColMin > x Then
                        selectedColMin = x
                    End If
                Next
            End If

        End If
    End Sub

#Region "events for dwell x,y,z grids"

    '********************************** RPM grid routines ********************************
    Private Sub yGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dwellRpmGrid.CellBeginEdit
        dwellRpmGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegionY()   ''find y the max and min of the most recent selected region
    End Sub

    Private Sub yGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dwellRpmGrid.CellEndEdit
        Dim newValue As Single
        Dim x As Integer

        ' The RPM grid has a single row, so row 0 is the edited cell's row.
        dwellRpmGrid(e.ColumnIndex, 0).Style.BackColor = axisBackColor

        If dwellRpmGrid.myEscKeyPressedFlag = False Then
            Try   ''if error occures use existing values to populate the table
                newValue = dwellRpmGrid(e.ColumnIndex, DATA_ROW_RPM).Value
            Catch
                ' Fallback when the typed text does not convert: the stored RPM, used unconverted
                ' because RPM is stored as a plain number.
                newValue = engineData.chargeTimeRpmArray(e.ColumnIndex)
            End Try

            ''use most recent selon region as a guide to autofill selected cells 
            For x = selectedColMin To selectedColMax
                ' Same pattern as the voltage grid: each selected column gets the same value with
                ' the order check on.
                adjustCompXYArray(newValue, x, RPM_FLAG, False)
            Next

            frmEthernet.WriteChargeTime()
        End If
    End Sub

    '************************************ events for dwell x, y, & z grid *****************************
    Private Sub dwellGrid_GotFocus(sender As Object, e As EventArgs) Handles dwellGrid.GotFocus
        ' Clearing the other two grids' selections means only one grid ever has selected cells.
        ' gridWithFocus tells the smoothing commands which one that is.
        dwellRpmGrid.ClearSelection()
        dwellVoltGrid.ClearSelection()
        gridWithFocus = MAIN_GRID
    End Sub


    Private Sub dwellRpmGrid_GotFocus(sender As Object, e As EventArgs) Handles dwellRpmGrid.GotFocus
        dwellGrid.ClearSelection()
        dwellVoltGrid.ClearSelection()
        gridWithFocus = RPM_GRID
    End Sub

    Private Sub dwellVoltGrid_GotFocus(sender As Object, e As EventArgs) Handles dwellVoltGrid.GotFocus
        dwellRpmGrid.ClearSelection()
        dwellGrid.ClearSelection()
        gridWithFocus = VOLT_GRID
    End Sub

#End Region

#Region "smooth functions"
    ''' <summary>
    ''' The three interpolate menu items map to the full, rows-only and columns-only smoothing
    ''' routines.
    ''' </summary>
    Private Sub menuInterpRC_Click(sender As Object, e As EventArgs) Handles menuInterpRC.Click
        Smooth()
    End Sub

    Private Sub menuInterpR_Click(sender As Object, e As EventArgs) Handles menuInterpR.Click
        SmoothR()
    End Sub

    Private Sub menuInterpC_Click(sender As Object, e As EventArgs) Handles menuInterpC.Click
        SmoothC()
    End Sub

    ''' <summary>
    ''' Linear interpolation over the selection's bounding box in the focused grid. On the axis
    ''' grids it interpolates between the first and last selected entries; all three smoothing
    ''' commands behave the same there.
    ''' </summary>
    Public Sub Smooth()
        ''interpolate the empty cells between the selected cells
        ''need to find all the selected cells that occur on a row/column with 2 or more selected cells
        ''repeat until nothing happens

        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")
            Case MAIN_GRID
                FindMaxMinSelectedRegion()   ''updates global variables selectedXXX
                ' A single-row selection is interpolated along the row. A single cell also takes
                ' this path, where span 0 makes SmoothRow do nothing, though the table is still
                ' sent.
                If selectedRowMax = selectedRowMin Then
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
                Else
                    If selectedColMax = selectedColMin Then
                        ''case where the selected region is one column
                        SmoothCol(selectedColMax, selectedRowMin, selectedRowMax)  'interpolate column values
                    Else
                        ' For a rectangle, the top and bottom rows are interpolated first. Each
                        ' column is then interpolated between those fresh corner values, so
                        ' corners and edges together set the whole rectangle. The columns must run
                        ' after the rows, because they read the edge cells the rows just wrote.
                        SmoothRow(selectedRowMin, selectedColMin, selectedColMax)  'interpolate row values
                        SmoothRow(selectedRowMax, selectedColMin, selectedColMax)  'interpolate row values
                        ' When the two rows are adjacent there is no interior row, and the row
                        ' passes have already set every cell.
                        If selectedRowMin + 1 < selectedRowMax Then  ''different rowMin and rowMax
                            'loop on column
                            For x As Integer = selectedColMin To selectedColMax
                                SmoothCol(x, selectedRowMin, selectedRowMax) 'interpolate column values
                            Next
                        End If
                    End If
                End If

                frmEthernet.WriteChargeTime()

            Case VOLT_GRID
                FindMaxMinSelectedRegionX()
                SmoothVolt(selectedRowMin, selectedRowMax)
                frmEthernet.WriteChargeTime()
            Case RPM_GRID
                FindMaxMinSelectedRegionY()
                SmoothRpm(selectedColMin, selectedColMax)
                frmEthernet.WriteChargeTime()
            Case Else
                MsgBox("Unknown ")
        End Select

    End Sub

    Public Sub SmoothR()   ''force interpolation to only touch rows
        Dim x As Integer

        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")
            Case MAIN_GRID
                FindMaxMinSelectedRegion()   ''updates global variables selectedXXX
                ' Interpolates every row of the box on its own, between that row's leftmost and
                ' rightmost cells; columns are not blended.
                For x = selectedRowMin To selectedRowMax
                    SmoothRow(x, selectedColMin, selectedColMax)
                Next
                frmEthernet.WriteChargeTime()
            Case VOLT_GRID
                FindMaxMinSelectedRegionX()
                SmoothVolt(selectedRowMin, selectedRowMax)
                frmEthernet.WriteChargeTime()
            Case RPM_GRID
                FindMaxMinSelectedRegionY()
                SmoothRpm(selectedColMin, selectedColMax)
                frmEthernet.WriteChargeTime()
            Case Else
                MsgBox("Unknown ")
        End Select

    End Sub

    Public Sub SmoothC()   ''force interpolation to only touch the columns
        Dim y As Integer

        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")
            Case MAIN_GRID
                FindMaxMinSelectedRegion()   ''updates global variables selectedXXX

                'loop on column
                For y = selectedColMin To selectedColMax
                    SmoothCol(y, selectedRowMin, selectedRowMax)
                Next
                frmEthernet.WriteChargeTime()
            Case VOLT_GRID
                FindMaxMinSelectedRegionX()
                SmoothVolt(selectedRowMin, selectedRowMax)
                frmEthernet.WriteChargeTime()
            Case RPM_GRID
                FindMaxMinSelectedRegionY()
                SmoothRpm(selectedColMin, selectedColMax)
                frmEthernet.WriteChargeTime()
            Case Else
                MsgBox("Unknown ")
        End Select

    End Sub

    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim span As Integer
        Dim slope As Single
        Dim value As Single
        Dim value2 As Single
        Dim y As Integer

        ' Reads the two end cells of the column and writes evenly spaced values between them, ends
        ' included. With rows 0..4 holding 1.00 and 3.00, the slope is 0.5 and rows get 1.0, 1.5,
        ' 2.0, 2.5, 3.0. A zero span writes nothing.
        span = rowMax - rowMin
        If span <> 0 Then
            ' The end values are read from the grid cells as shown (strings with two decimals),
            ' not from the array, and they are converted to Single implicitly.
            value = dwellGrid(col, rowMax).Value
            value2 = dwellGrid(col, rowMin).Value
            slope = (value - value2) / span
            For y = rowMin To rowMax
                value = value2 + slope * (y - rowMin)
                adjustCompArray(value, col, y)
            Next
        End If

    End Sub

    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer)
        Dim span As Integer
        Dim slope As Single
        Dim value As Single
        Dim value2 As Single
        Dim x As Integer

        ' Same as SmoothCol along a row. Columns 1..3 holding 2.00 and 4.00 give a slope of 1.0
        ' and values 2.0, 3.0, 4.0.
        span = colMax - colMin
        If span <> 0 Then
            value = dwellGrid(colMax, row).Value
            value2 = dwellGrid(colMin, row).Value
            slope = (value - value2) / span
            For x = colMin To colMax
                value = value2 + slope * (x - colMin)
                adjustCompArray(value, x, row)
            Next
        End If

    End Sub

    Private Sub SmoothVolt(ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim span As Integer
        Dim slope As Single
        Dim value As Single
        Dim value2 As Single
        Dim y As Integer

        ' Interpolates voltage entries between the selected end rows. The order check is off
        ' because intermediate states pass through unordered neighbours. Ends 16.0 at row 0 and
        ' 8.0 at row 4 give 16, 14, 12, 10, 8.
        span = rowMax - rowMin
        If span <> 0 Then
            value = dwellVoltGrid(0, rowMax).Value
            value2 = dwellVoltGrid(0, rowMin).Value
            slope = (value - value2) / span
            For y = rowMin To rowMax
                value = value2 + slope * (y - rowMin)
                adjustCompXYArray(value, y, VOLT_FLAG, True)
            Next
        End If

    End Sub

    Private Sub SmoothRpm(ByVal colMin As Integer, ByVal colMax As Integer)
        Dim span As Integer
        Dim slope As Single
        Dim value As Single
        Dim value2 As Single
        Dim x As Integer

        ' Interpolates RPM entries between the selected end columns with the order check off. Ends
        ' 1000 and 5000 over columns 0..4 give steps of 1000.
        span = colMax - colMin
        If span <> 0 Then
            value = dwellRpmGrid(colMax, 0).Value
            value2 = dwellRpmGrid(colMin, 0).Value
            slope = (value - value2) / span
            For x = colMin To colMax
                value = value2 + slope * (x - colMin)
                adjustCompXYArray(value, x, RPM_FLAG, True)
            Next
        End If

    End Sub
#End Region

    Private Sub updateDataGridText()

        ' Writes the fixed row captions in column 0; called once, from setupFrame.
        dataGrid(0, DATA_ROW_RPM).Value = "RPM"

        dataGrid(0, DATA_ROW_VOLT).Value = "Battery Voltage (v)"

        dataGrid(0, DATA_ROW_CHARGE_TIME).Value = "Charge Time (ms)"

    End Sub

    ''' <summary>
    ''' Public so outside code can refresh the live readings. While ecuOnline is False every value
    ''' cell shows "--", so stale numbers are not left on screen.
    ''' </summary>
    Public Sub updateDataGridValues()
        ''update datagrid section of the form

        If ecuOnline = False Then
            For x As Integer = 0 To dataGrid.RowCount - 1
                dataGrid(1, x).Value = "--"
            Next
        Else
            dataGrid(1, DATA_ROW_RPM).Value = realTimeData.rpm.cal.ToString("F0")
            dataGrid(1, DATA_ROW_VOLT).Value = realTimeData.battery.cal.ToString("F1")
            ' The raw charge time is divided by 100 and shown with two decimals in the row
            ' labelled in ms.
            dataGrid(1, DATA_ROW_CHARGE_TIME).Value = (realTimeData.chargeTime / 100).ToString("F2")
        End If

    End Sub

End Class
