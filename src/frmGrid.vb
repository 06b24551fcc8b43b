''' <summary>
''' Shows one rpm-by-load calibration table in a data grid. The cells can be edited singly, by
''' rectangular block, by paste, by add/multiply, by interpolation or by weighted average, and a
''' live red block marks the cells the unit is reading. The constructor picks the table (`typeFlag`
''' 1, 2 or 3), and `SetupWindow` must run next to size the grid, load values and set
''' `gridSetupFlag`; until then, layout and enable handlers return early. Every block edit follows
''' the same path: `FindMaxMinSelectedRegion` fills the shared `selected*` bounds, `undoSave`
''' snapshots the raw array, `AdjustArray` quantizes each cell, `WriteIgnitionArray` sends the box,
''' and `Update3Dplots` redraws. Cell colours come from `getGridColor`, which ranks tracer marks
''' first, then the value or lambda gradient, then the stored background. Any step that recolours
''' cells sets `forceCursorUpdateFlag` so that `updateCursor` repaints the red block afterwards.
''' </summary>
Public Class frmGrid
    'DEPENDANCIES
    '  class MyDataGridView
    Private gridSetupFlag As Boolean
    ''' <summary>
    ''' The three values `arrayIndex` can take. The constructor maps `typeFlag` 1, 2 and 3 straight
    ''' onto them, and every `Select Case` in the form branches on them.
    ''' </summary>
    Const FUEL_ARRAY_INDEX As Integer = 1I
    Const IGNITION_ARRAY_INDEX As Integer = 2I
    Const DESIRED_LAMBDA_INDEX As Integer = 3I
    ''' <summary>
    ''' Chooses the table this window edits. It stays 0 when the constructor gets an unknown
    ''' `typeFlag`, and then every table-specific branch falls to its `Case Else` debug message.
    ''' </summary>
    Private arrayIndex As Integer
    ''' <summary>
    ''' Slot in `saveWindow` for this window's position and state, and the value stored in
    ''' `windowWithFocus` while it is active: 1 for fuel, 2 for ignition, 19 for desired lambda.
    ''' </summary>
    Private WindowNumber As Integer
    ''' <summary>
    ''' Created with the form but placed into `Controls` only by the constructor. `SetupWindow`
    ''' later sizes it from `arrayData`, with columns as rpm indices and rows as load indices.
    ''' </summary>
    Public WithEvents Grid As New MyDataGridView
    ''' <summary>
    ''' Tool strip items built in code rather than by the designer. The constructor clears
    ''' `MenuStrip1` and adds these three in their place.
    ''' </summary>
    Private WithEvents EnableCheck As MyToolStripCheckBox
    Private WithEvents tracerSetupButton As MyToolStripButton
    Private WithEvents tracerClearButton As MyToolStripButton

    ''' <summary>
    ''' Runs whenever this window becomes active. It sets the shared focus number to match
    ''' `WindowNumber`, tells the main form which table's markers and add/multiply/smooth controls
    ''' apply, refreshes the enable checkbox and paints the red block. It also rewrites the menu
    ''' captions so they show the main toolbar's current amounts.
    ''' </summary>
    Private Sub frmGrid_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' `windowWithFocus` gets the same numbers as `WindowNumber` (1, 2, 19), which is what
        ' `Grid_MouseDown` compares against. `SetupMarkers` is given the table number 1 to 3
        ' instead.
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                windowWithFocus = 1
                frmMain.SetupMarkers(1I)
            Case IGNITION_ARRAY_INDEX
                windowWithFocus = 2
                frmMain.SetupMarkers(2I)
            Case DESIRED_LAMBDA_INDEX
                windowWithFocus = 19
                frmMain.SetupMarkers(3I)
            Case Else
                Debug.Print("Error 13")
        End Select
        frmMain.SetupAddMultSmooth(arrayIndex)
        editCellFlag = False
        UpdateEnable()
        ' Except when `arrayIndex` is 1, the red block is moved to the unit's current lookup cells
        ' before painting. For index 1, `cursorCurrent` keeps whatever it held before.
        If arrayIndex <> 1I Then
            cursorCurrent.loadIndexLow = realTimeData.lookupLoad1
            cursorCurrent.loadIndexHigh = realTimeData.lookupLoad2
            cursorCurrent.rpmIndexLow = realTimeData.lookupRpm1
            cursorCurrent.rpmIndexHigh = realTimeData.lookupRpm2
        End If
        ' `False` paints the four cells in `cursorCurrent` red. `HighlightGrid` with `True` is the
        ' call that restores their normal colours.
        HighlightGrid(cursorCurrent, False)
        setupGridMenuStrip()
        ' Makes the next `updateCursor` redraw the block even if the lookup indices have not
        ' changed since the last call.
        forceCursorUpdateFlag = True
    End Sub

    ''' <summary>
    ''' Mono raises no Activated when the user clicks into a table window, so a click in the grid
    ''' activates the window when it is not the one with focus yet.
    ''' </summary>
    Private Sub Grid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Grid.MouseDown
        If windowWithFocus <> WindowNumber Then frmGrid_Activated(sender, e)
    End Sub

    ''' <summary>
    ''' Builds each block-operation caption from a fixed-width label plus the amount typed in the
    ''' main toolbar. `SetupWindow` gives these items the monospaced Courier New font, so the
    ''' padding lines the amounts up in one column. Example: `ToolStripAddSubText` holding " 0.5 "
    ''' becomes "Add Selected" padded to 30 characters followed by "0.5".
    ''' </summary>
    Public Sub setupGridMenuStrip()
        MenuItemAdd.Text = "Add Selected                  " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemSubtract.Text = "Subtract Selected             " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemDivide.Text = "Divide Selected               " & Trim(frmMain.ToolStripMultDivideText.Text)
        MenuItemMultiply.Text = "Multiply  Selected            " & Trim(frmMain.ToolStripMultDivideText.Text)
        MenuItemSmartAdd.Text = "Add Red Block                 " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemSmartSubtract.Text = "Subtract Red Block            " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemSmartDivide.Text = "Divide Red Block              " & Trim(frmMain.ToolStripMultDivideText.Text)
        MenuItemSmartMultiply.Text = "Multiply Red Block            " & Trim(frmMain.ToolStripMultDivideText.Text)
        menuAfrMultiply.Text = "Lambda/AFR Red Block Adjust   " & Trim(frmMain.ToolStripAfrText.Text)
        menuAfrMultiply1.Text = "Lambda/AFR Selected Adjust    " & Trim(frmMain.ToolStripAfrText.Text)
        menuAfrMultiply2.Text = "Lambda/AFR Target Red Block Adjust"
        menuAfrMultiply3.Text = "Lambda/AFR Target Selected Adjust"
    End Sub

    ''' <summary>
    ''' Undoes what `frmGrid_Activated` set up. It drops the selection, reports no window focused,
    ''' resets the main form's markers and controls, and stores this window's working gradient back
    ''' into the table's own variable, which `SetupWindow` reads the next time the window is built.
    ''' </summary>
    Private Sub frmGrid_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Grid.ClearSelection()
        windowWithFocus = 0
        frmMain.SetupMarkers(0)
        frmMain.SetupAddMultSmooth(0)
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                fuelGradient = gridGradient
            Case IGNITION_ARRAY_INDEX
                ignitionGradient = gridGradient
            Case DESIRED_LAMBDA_INDEX
                desiredLambdaGradient = gridGradient
        End Select
    End Sub

    ''' <summary>
    ''' Only a close started by the user marks the window as not open, so other close reasons leave
    ''' the saved open flag as it was. The window state is recorded on every close.
    ''' </summary>
    Private Sub frmGrid_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then saveWindow(WindowNumber).open = False
        saveWindow(WindowNumber).windowState = Me.WindowState
        ' While `overrideDisposeFlag` is set, the close is cancelled and the form is only hidden,
        ' so this instance and its grid survive to be shown again.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Applies `value * mult + add` to every cell in the bounding box of the selection, or of the
    ''' red block when `smartAddFlag` is set. For example, a cell of 10.0 with `add` 0 and `mult`
    ''' 1.1 gives 11.0, and with `add` 2 and `mult` 1 gives 12.0, each before `AdjustArray` rounds
    ''' it to a value the unit can hold. The box includes unselected cells lying between selected
    ''' ones.
    ''' </summary>
    Public Sub ModifyGrid(ByVal add As Single, ByVal mult As Single)
        Dim row As Integer
        Dim col As Integer
        Dim newValue As Single
        Dim myBool As Boolean
        ' With nothing selected and no red-block request there is no region, so the table and the
        ' undo buffer are left untouched.
        If FindMaxMinSelectedRegion() = False Then Exit Sub
        ' The snapshot is taken before any cell changes, so one `undo` reverts the whole block
        ' operation.
        Call undoSave()
        For row = selectedRowMin To selectedRowMax
            For col = selectedColMin To selectedColMax
                ' The cell may hold the formatted string written by `AdjustArray` or `LoadData`,
                ' or a number from a paste. Late-bound conversion turns either into a Single
                ' before the arithmetic.
                newValue = Grid.Item(col, row).Value * mult + add
                Call AdjustArray(newValue, col, row)
            Next col
        Next row
        ' One write covers the whole box after all cells are updated, instead of one write per
        ' cell.
        Select Case arrayIndex
            Case IGNITION_ARRAY_INDEX
                myBool = WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case Else
                Debug.Print("Error 12")
        End Select
        Call Update3Dplots()
    End Sub

    ''' <summary>
    ''' Routes a new value to the table being edited. For ignition, the value is quantized first, so
    ''' the grid shows the angle the unit will actually use rather than the value typed or computed.
    ''' The cell is then recoloured because gradient colours depend on the new value.
    ''' </summary>
    Sub AdjustArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer)
        Dim myValue As Single
        myValue = value
        Select Case arrayIndex
            Case IGNITION_ARRAY_INDEX
                myValue = AdjustIgnitionArray(myValue, col, row)
                Grid.Item(col, row).Value = myValue.ToString(arrayData.ignition.format)
                Grid.Item(col, row).Style.BackColor = getGridColor(col, row)
            Case Else
                Debug.Print("Error 11")
        End Select
    End Sub

    ''' <summary>
    ''' Replaces a column segment with a straight line between its two end cells. For example, with
    ''' row 2 at 10 and row 6 at 20, `range` is 4 and `slope` is 2.5, giving 10, 12.5, 15, 17.5 and
    ''' 20 before quantization. Both end values are read before the loop writes anything, and the
    ''' ends themselves are written back too.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim row As Integer
        Dim newValue As Single
        Dim oldValue As Single
        Dim range As Integer = rowMax - rowMin
        Dim slope As Single
        ' A single-cell segment has no slope to compute, and returning here also keeps the
        ' division below from dividing by zero.
        If range = 0 Then Exit Sub
        oldValue = Grid.Item(col, rowMax).Value
        newValue = Grid.Item(col, rowMin).Value
        slope = (oldValue - newValue) / range
        For row = rowMin To rowMax
            ' `oldValue` is reused here. It held the far end value for the slope, and from this
            ' point it carries each interpolated value.
            oldValue = newValue + slope * (row - rowMin)
            Call AdjustArray(oldValue, col, row)
        Next
    End Sub

    ''' <summary>
    ''' Same straight-line fill as `SmoothCol`, along one row from `colMin` to `colMax`. For
    ''' example, columns 0 to 2 holding 4, ?, 8 give 4, 6, 8 before quantization.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer)
        Dim col As Integer
        Dim newValue As Single
        Dim oldValue As Single
        Dim range As Integer = colMax - colMin
        Dim slope As Single
        If range = 0 Then Exit Sub
        oldValue = Grid.Item(colMax, row).Value
        newValue = Grid.Item(colMin, row).Value
        slope = (oldValue - newValue) / range
        For col = colMin To colMax
            oldValue = newValue + slope * (col - colMin)
            Call AdjustArray(oldValue, col, row)
        Next
    End Sub

    ''' <summary>
    ''' Converts the angle to the unit's one-byte encoding and back, then stores both forms at the
    ''' same cell, so `raw` and `cal` always describe the same value. The returned angle is the
    ''' decoded one, not the input, which is why callers display this result.
    ''' </summary>
    Private Function AdjustIgnitionArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Single
        Dim myEcuData As Byte
        Dim myCalData As Single
        myEcuData = IgnitionAngleToEcuUnits(value)
        myCalData = EcuUnitsToIgnitionAngle(myEcuData)
        arrayData.ignition.raw(col, row) = myEcuData
        arrayData.ignition.cal(col, row) = myCalData
        Return myCalData
    End Function

    ''' <summary>
    ''' Redraws only the 3D plot belonging to this table, and only while that plot window is
    ''' visible.
    ''' </summary>
    Sub Update3Dplots()
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                If frm3DFuelPlot.Visible Then
                    frm3DFuelPlot.DrawSurface()
                    frm3DFuelPlot.Refresh()
                End If
            Case IGNITION_ARRAY_INDEX
                If frm3DIgnitionPlot.Visible Then
                    frm3DIgnitionPlot.DrawSurface()
                    frm3DIgnitionPlot.Refresh()
                End If
            Case DESIRED_LAMBDA_INDEX
                If frm3DLambdaDesired.Visible Then
                    frm3DLambdaDesired.DrawSurface()
                    frm3DLambdaDesired.Refresh()
                End If
            Case Else
                Debug.Print("Error 15")
        End Select
    End Sub

    ''' <summary>
    ''' `typeFlag` chooses the table and its window slot. The lambda/AFR menu items are made visible
    ''' only for type 1. Any other `typeFlag` leaves `arrayIndex` and `WindowNumber` at 0.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Byte)
        ' This call is required by the designer.
        Call SetStyle(ControlStyles.AllPaintingInWmPaint And _
        ControlStyles.UserPaint And _
        ControlStyles.DoubleBuffer, True)
        ' Applies the style flags set just above before the designer builds the controls.
        Me.UpdateStyles()
        Call InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        gridSetupFlag = False ' Do not start gridDetup until form is up and running
        ' These tool strip items are created here because the designer's menu strip items are
        ' cleared at the end of the constructor and replaced by these three.
        EnableCheck = New MyToolStripCheckBox
        tracerClearButton = New MyToolStripButton
        tracerClearButton.Text = "Clear Tracer"
        tracerSetupButton = New MyToolStripButton
        tracerSetupButton.Text = "Setup Tracer"

        Select Case typeFlag

            Case 1
                arrayIndex = 1I ' HARD CODED CONSTANT FUEL_ARRY_INDEX[1]
                WindowNumber = 1
                EnableCheck.Text = "Enable Fuel"
                menuAfrMultiply.Visible = True
                menuAfrMultiply1.Visible = True
                menuAfrMultiply2.Visible = True
                menuAfrMultiply3.Visible = True
            Case 2
                arrayIndex = 2I ' HARD CODED CONSTANT IGNITION_ARRY_INDEX[2]
                WindowNumber = 2
                EnableCheck.Text = "Enable Ignition"
                menuAfrMultiply.Visible = False
                menuAfrMultiply1.Visible = False
                menuAfrMultiply2.Visible = False
                menuAfrMultiply3.Visible = False
            Case 3
                arrayIndex = 3I ' HARD CODED CONSTANT DESIRED_LAMBDA_ARRAY_INDEX[3]
                WindowNumber = 19
                EnableCheck.Text = "Enable Closed Loop Lambda Control"
                menuAfrMultiply.Visible = False
                menuAfrMultiply1.Visible = False
                menuAfrMultiply2.Visible = False
                menuAfrMultiply3.Visible = False
            Case Else
                Debug.Print("----- Unknown Grid -----")
        End Select

        ' The grid is added at run time, so its position and size come only from `GridMove`, which
        ' does nothing until `SetupWindow` sets `gridSetupFlag`.
        Me.Controls.Add(Grid)
        ' Copies without header text, so the clipboard holds only tab-separated cell values. That
        ' is the layout `pasteFromClipboardToDataGridView` splits on.
        Grid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        MenuStrip1.Items.Clear()
        MenuStrip1.Items.Add(EnableCheck)
        MenuStrip1.Items.Add(tracerSetupButton)
        MenuStrip1.Items.Add(tracerClearButton)
    End Sub

    ''' <summary>
    ''' Second stage of construction, to be run after `New`. It restores the saved window bounds and
    ''' state, sets fonts and shortcut keys, sizes the grid from `arrayData`, and loads the table's
    ''' gradient. It then fills and colours the cells, and only then allows layout and enable
    ''' handling by setting `gridSetupFlag`.
    ''' </summary>
    Public Sub SetupWindow()
        ' While this flag is `False`, `GridMove`, `enableGradient` and the enable checkbox handler
        ' return at once. That matters at the `UpdateEnable` call below: setting `Checked` there
        ' would otherwise raise `CheckedChanged` and write the setup block to the unit.
        gridSetupFlag = False ' Do not start gridDetup until form is up and running
        Me.Visible = False
        saveWindow(WindowNumber).open = True
        ' Saved bounds are applied only in the normal state, because bounds set while maximized or
        ' minimized would not be the restore bounds. The saved state is applied afterwards.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(WindowNumber).top
            Me.Left = saveWindow(WindowNumber).left
            Me.Width = saveWindow(WindowNumber).width
            Me.Height = saveWindow(WindowNumber).height
        End If
        Me.WindowState = CType(saveWindow(WindowNumber).windowState, FormWindowState)
        '-----------------------------------------------------------------------------
        PictureBox1.Height = 77
        PictureBox1.Width = 77
        ' Courier New is used for the menu items because `setupGridMenuStrip` aligns amounts with
        ' space padding, which only lines up in a fixed-width font.
        Label1.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        MenuItemAdd.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        MenuItemSubtract.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        MenuItemMultiply.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        MenuItemDivide.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        menuInterpolate.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        menuInterpolateC.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        menuInterpolateR.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        MenuItemSmartAdd.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        MenuItemSmartSubtract.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        MenuItemSmartMultiply.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        MenuItemSmartDivide.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        menuItemCopy.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        menuItemPaste.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        menuUndo.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        menuWeightedAverage.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        menuWeightedAverageC.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        menuWeightedAverageR.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        menuAfrMultiply.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        menuAfrMultiply1.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        menuAfrMultiply2.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        menuAfrMultiply3.Font = New Font("Courier New", fontSize8, FontStyle.Regular)

        ' Control combined with a numeric keypad operator acts on the selection. Alt with the same
        ' key acts on the red block, through the Smart handlers that set `smartAddFlag`.
        MenuItemAdd.ShortcutKeys = Keys.Control Or Keys.Add
        MenuItemSubtract.ShortcutKeys = Keys.Control Or Keys.Subtract
        MenuItemMultiply.ShortcutKeys = Keys.Control Or Keys.Multiply
        MenuItemDivide.ShortcutKeys = Keys.Control Or Keys.Divide
        MenuItemSmartAdd.ShortcutKeys = Keys.Alt Or Keys.Add
        MenuItemSmartSubtract.ShortcutKeys = Keys.Alt Or Keys.Subtract
        MenuItemSmartMultiply.ShortcutKeys = Keys.Alt Or Keys.Multiply
        MenuItemSmartDivide.ShortcutKeys = Keys.Alt Or Keys.Divide
        menuInterpolate.ShortcutKeys = Keys.Control Or Keys.H
        menuUndo.ShortcutKeys = Keys.Control Or Keys.Z
        menuWeightedAverage.ShortcutKeys = Keys.Control Or Keys.W
        ' These nine items are never shown. Their shortcuts below are the main-keyboard
        ' equivalents of the keypad ones, and the Handles clauses on the add, subtract, multiply,
        ' divide and Smart handlers list them alongside the visible items. Item 9's handler
        ' reboots the unit.
        ToolStripMenuItem1.Visible = False
        ToolStripMenuItem2.Visible = False
        ToolStripMenuItem3.Visible = False
        ToolStripMenuItem4.Visible = False
        ToolStripMenuItem5.Visible = False
        ToolStripMenuItem6.Visible = False
        ToolStripMenuItem7.Visible = False
        ToolStripMenuItem8.Visible = False
        ToolStripMenuItem9.Visible = False

        ToolStripMenuItem1.ShortcutKeys = Keys.Control Or Keys.Oemplus
        ToolStripMenuItem2.ShortcutKeys = Keys.Control Or Keys.OemMinus
        ToolStripMenuItem3.ShortcutKeys = Keys.Control Or Keys.D8
        ToolStripMenuItem4.ShortcutKeys = Keys.Control Or Keys.OemQuestion
        ToolStripMenuItem5.ShortcutKeys = Keys.Alt Or Keys.Oemplus
        ToolStripMenuItem6.ShortcutKeys = Keys.Alt Or Keys.OemMinus
        ToolStripMenuItem7.ShortcutKeys = Keys.Alt Or Keys.D8
        ToolStripMenuItem8.ShortcutKeys = Keys.Alt Or Keys.OemQuestion
        ToolStripMenuItem9.ShortcutKeys = Keys.Control Or Keys.R

        menuItemCopy.ShortcutKeys = Keys.Control Or Keys.C
        menuItemPaste.ShortcutKeys = Keys.Control Or Keys.V

        SetupLoadLabels()

        Grid.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        With Grid
            ' `rpmPoints` and `loadPoints` are the highest indices of their axes, so the counts
            ' are one larger. For example, an `rpmPoints` of 15 gives 16 columns, labelled
            ' `rpmLabels(0)` to `rpmLabels(15)`.
            .ColumnCount = arrayData.rpmPoints + 1I
            .RowCount = arrayData.loadPoints + 1I
            For col As Integer = 0I To .ColumnCount - 1I
                .Columns(col).Name = arrayData.rpmLabels(col)
                .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns(col).DefaultCellStyle.Format = "F2"
            Next col

            .SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect ' Allow row and column select by click on column and row header
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End With
        ' The table's saved gradient becomes the working `gridGradient`, and the gradient stops
        ' are computed here. This has to happen before `LoadData`, whose colouring goes through
        ' `pickColor` and its stops.
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                gridGradient = fuelGradient
                gridGradient.tracerColor = FuelTracerColor
                Call initGridColor()
            Case IGNITION_ARRAY_INDEX
                gridGradient = ignitionGradient
                gridGradient.tracerColor = IgnitionTracerColor
                Call initGridColor()
            Case DESIRED_LAMBDA_INDEX
                gridGradient = desiredLambdaGradient
                gridGradient.tracerColor = DesiredLambdaTracerColor
                Call initGridColor()
        End Select

        ' Row visibility is set before the values are loaded. `LoadData` fills every row either
        ' way, including hidden ones.
        setupGrid()
        LoadData()

        PictureBox1.Visible = True
        UpdateEnable()
        ' The flag is raised before `GridMove` because `GridMove` returns early while it is
        ' `False`, which would leave the grid unpositioned.
        gridSetupFlag = True ' Now we can start gridDetup until form is up and running
        GridMove()
        Grid.Visible = True
        Me.Visible = True
    End Sub

    ''' <summary>
    ''' With no load type configured, every row except the last is hidden. For example, a 17-row
    ''' grid then shows only row 16. With any load type, all rows are shown.
    ''' </summary>
    Sub setupGrid() 'Setup the appearance parameters ONCE at startup
        Dim myBool As Boolean
        If engineData.loadType = LOAD_TYPE_NONE Then
            myBool = False
        Else
            myBool = True
        End If
        Grid.Rows(Grid.RowCount - 1I).Visible = True ' Always show RPM row
        For i As Integer = 0I To Grid.RowCount - 2I
            Grid.Rows(i).Visible = myBool
        Next i
    End Sub

    ''' <summary>
    ''' Rebuilds the whole display from the stored table. It sets the title and background for the
    ''' table, recomputes each ignition calibrated value from its raw byte, writes the text, and
    ''' then recolours every cell. Because raw is the source, this is what makes the grid reflect
    ''' changes made directly to `raw`, as `undo` and the weighted averages do.
    ''' </summary>
    Sub LoadData()
        Dim col, row As Integer
        With Grid

            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    Me.BackColor = FuelFormsBackGroundColor
                    If usingSecondaryTablesFlag Then
                        Me.Text = "Secondary - Fuel Table - Injector Open Time (ms)"
                    Else
                        Me.Text = "Primary - Fuel Table - Injector Open Time (ms)"
                    End If
                Case IGNITION_ARRAY_INDEX
                    Me.BackColor = IgnitionFormsBackGroundColor
                    If usingSecondaryTablesFlag Then
                        Me.Text = "Ignition Table #2 - Degrees Before Top Dead Center"
                    Else
                        Me.Text = "Ignition Table #1 - Degrees Before Top Dead Center"
                    End If
                Case DESIRED_LAMBDA_INDEX
                    Me.BackColor = FuelFormsBackGroundColor
                    If usingSecondaryTablesFlag Then
                        If engineData.lambdaDisplayType = 0 Then
                            Me.Text = "Secondary - Closed Loop Target Lambda Table"
                        Else
                            Me.Text = "Secondary - Closed Loop Target AFR Table"
                        End If
                    Else
                        If engineData.lambdaDisplayType = 0 Then
                            Me.Text = "Primary - Closed Loop Target Lambda Table"
                        Else
                            Me.Text = "Primary - Closed Loop Target AFR Table"
                        End If
                    End If
                Case Else
                    Debug.Print("Error 16")
            End Select

            ' Values are filled in a separate pass before any colouring, because the magnitude
            ' gradient reads cell values and needs the table's minimum and maximum first.
            For col = 0I To .ColumnCount - 1I
                For row = 0I To .RowCount - 1I
                    Select Case arrayIndex
                        Case IGNITION_ARRAY_INDEX
                            ' `cal` is recomputed here from `raw`, so after this loop the two
                            ' arrays agree for every cell.
                            arrayData.ignition.cal(col, row) = EcuUnitsToIgnitionAngle(arrayData.ignition.raw(col, row))
                            Grid.Item(col, row).Value = arrayData.ignition.cal(col, row).ToString(arrayData.ignition.format)
                        Case Else
                            Debug.Print("Error 17")
                    End Select
                    Grid.Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    Grid.Item(col, row).Style.Format = "F2"
                Next row
            Next col

            ' The grid minimum and maximum are refreshed only for the magnitude gradient. They
            ' feed `setupGradient` when the gradient dialog is opened.
            If gridGradient.gradientType = GRADIENT_TYPE_MAGNITUDE Then
                Call pickMaxMinGradient()
            End If

            ' This pass sets every cell's colour, which also wipes the red block painted by
            ' `HighlightGrid`.
            For col = 0I To .ColumnCount - 1I
                For row = 0I To .RowCount - 1I
                    Grid.Item(col, row).Style.BackColor = getGridColor(col, row)
                Next
            Next col
        End With
        ' Because the red block was just overwritten, the next `updateCursor` repaints it even if
        ' the lookup cells have not moved.
        forceCursorUpdateFlag = True
    End Sub

    ''' <summary>
    ''' Mirrors the unit's enable setting into the checkbox: 0 unchecks it and any other value
    ''' checks it. After setup, a change of state here raises `CheckedChanged`, which writes the
    ''' same value back through `WriteSetupBlock` for the ignition table.
    ''' </summary>
    Public Sub UpdateEnable()
        Select Case arrayIndex
            Case IGNITION_ARRAY_INDEX
                If engineData.ignitionEnable = 0 Then
                    EnableCheck.Checked = False
                Else
                    EnableCheck.Checked = True
                End If
            Case DESIRED_LAMBDA_INDEX
                If engineData.lambdaEnable = 0 Then
                    EnableCheck.Checked = False
                Else
                    EnableCheck.Checked = True
                End If
            Case Else
                Debug.Print("Error 18")
        End Select
    End Sub

    Private Sub frmGrid_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Call GridMove()
    End Sub

    ''' <summary>
    ''' The rotated load label is hidden while the user drags the border and shown again when the
    ''' drag ends.
    ''' </summary>
    Private Sub frmGrid_ResizeBegin(sender As System.Object, e As System.EventArgs) Handles Me.ResizeBegin
        PictureBox1.Visible = False
    End Sub

    Private Sub frmGrid_ResizeEnd(sender As System.Object, e As System.EventArgs) Handles Me.ResizeEnd
        PictureBox1.Visible = True
        ' The position is saved once per completed drag rather than on every intermediate
        ' `Resize`.
        SaveFormPosition()
    End Sub

    ''' <summary>
    ''' Lays out the menu strip, the rotated load label on the left and the grid filling the rest,
    ''' then spreads the grid width evenly over the columns and the row header.
    ''' </summary>
    Private Sub GridMove()
        If gridSetupFlag = False Then Exit Sub
        MenuStrip1.AutoSize = True
        MenuStrip1.Location = New Point(10, 0I)

        PictureBox1.Location = New Point(0I, 20I)

        ' Without columns there is nothing to size. This is the state before `SetupWindow` sets
        ' `ColumnCount`.
        If Grid.ColumnCount = 0 Then Exit Sub ' Grid not setup so we are done

        ' The 20-pixel left margin leaves room for the rotated load label. The grid starts just
        ' under the menu strip.
        Grid.Location = New Point(20I, MenuStrip1.Bottom + 2I)
        Grid.Width = Me.ClientRectangle.Width - 22I
        Grid.Height = Me.ClientRectangle.Height - 35I

        ' `Me.Width` includes the window border, so the "RPM" label is centred on the outer window
        ' width, not on the client area.
        Label1.Location = New Point(CInt(Me.Width / 2.0), 2I)
        Label1.Text = "RPM"
        Label1.TextAlign = ContentAlignment.TopCenter

        ' Centres the rotated label vertically against the grid.
        PictureBox1.Location = New Point(3I, CInt(Grid.Top + (Grid.Height / 2.0) - (PictureBox1.Height / 2.0)))

        Dim col As Integer
        ' The width, less 25 pixels, is split over the data columns plus the row header, hence the
        ' + 1, using integer division. For example, a grid width of 1000 with 16 columns gives 975
        ' \ 17 = 57 pixels. A grid width of 500 gives 27, which is then raised to 42.
        Dim myWidth As Integer = (Grid.Width - 25I) \ (Grid.ColumnCount + 1I)
        If myWidth < 42 Then myWidth = 42 ' Prevent too much shrinkage
        ' 42 is more than needed but if Grid exceeds display width there will be misplacement of labels
        Grid.RowHeadersWidth = myWidth
        For col = 0I To Grid.ColumnCount - 1I
            Grid.Columns(col).Width = myWidth
        Next col
    End Sub

    ''' <summary>
    ''' Draws the load axis caption turned a quarter turn so it reads from bottom to top. The
    ''' caption comes from the load type, and a `systemPressureType` of 0 selects psi while anything
    ''' else selects kPa. The text is measured first and the box is sized with width and height
    ''' swapped, because the rotation turns the text's length into the box's height.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles PictureBox1.Paint
        Dim label1Text As String
        Dim mySize As SizeF
        Select Case engineData.loadType
            Case LOAD_TYPE_TPS
                label1Text = "TPS (%)"
            Case LOAD_TYPE_MAP
                If engineData.systemPressureType = 0 Then
                    label1Text = "MAP (psi)"
                Else
                    label1Text = "MAP (kPa)"
                End If
            Case LOAD_TYPE_MAF
                label1Text = "MAF Load (g/rev)"
            Case Else
                label1Text = ""
        End Select
        mySize = e.Graphics.MeasureString(label1Text, Label1.Font)
        PictureBox1.Width = CInt(mySize.Height)
        PictureBox1.Height = CInt(mySize.Width)
        ' The origin is moved down by the text length before rotating by −90 degrees, so text
        ' drawn from (0, 0) runs upward from the box's bottom edge instead of leaving the box.
        e.Graphics.TranslateTransform(0I, CSng(mySize.Width))
        e.Graphics.RotateTransform(-90I)
        e.Graphics.DrawString(label1Text, Label1.Font, New SolidBrush(Me.ForeColor), 0I, 0I)
    End Sub

    ''' <summary>
    ''' Paints or unpaints the four cells of a cursor block. `False` paints them red. `True`
    ''' restores their normal colours via `getGridColor` and, with the real-time tracer on, first
    ''' marks them as visited. When the low and high indices are equal, the same cell is simply
    ''' painted more than once.
    ''' </summary>
    Private Sub HighlightGrid(ByVal cursor As cursorDataType, ByVal backGroundFlag As Boolean)
        Dim myColor As Color
        Me.SuspendLayout()
        If backGroundFlag Then
            ' Cells are marked as visited when the red block leaves them, so the restored colour
            ' is already the tracer colour. Every block the unit has passed through stays marked
            ' until `clearTracer`.
            If gridGradient.tracerEnable And gridGradient.tracerType = TRACER_TYPE_REAL_TIME Then
                tracerArray(cursor.rpmIndexLow, cursor.loadIndexLow) = True
                tracerArray(cursor.rpmIndexHigh, cursor.loadIndexLow) = True
                tracerArray(cursor.rpmIndexLow, cursor.loadIndexHigh) = True
                tracerArray(cursor.rpmIndexHigh, cursor.loadIndexHigh) = True
            End If
            myColor = getGridColor(cursor.rpmIndexLow, cursor.loadIndexLow)
            Grid.Item(cursor.rpmIndexLow, cursor.loadIndexLow).Style.BackColor = myColor

            myColor = getGridColor(cursor.rpmIndexHigh, cursor.loadIndexLow)
            Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexLow).Style.BackColor = myColor

            myColor = getGridColor(cursor.rpmIndexLow, cursor.loadIndexHigh)
            Grid.Item(cursor.rpmIndexLow, cursor.loadIndexHigh).Style.BackColor = myColor

            myColor = getGridColor(cursor.rpmIndexHigh, cursor.loadIndexHigh)
            Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexHigh).Style.BackColor = myColor
        Else
            Grid.Item(cursor.rpmIndexLow, cursor.loadIndexLow).Style.BackColor = Color.Red
            Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexLow).Style.BackColor = Color.Red
            Grid.Item(cursor.rpmIndexLow, cursor.loadIndexHigh).Style.BackColor = Color.Red
            Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexHigh).Style.BackColor = Color.Red
        End If
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Decides a cell's colour in this order. A visited tracer cell gets the tracer colour.
    ''' Otherwise, with the gradient or tracer on, the magnitude gradient colours by cell value,
    ''' while AFR and drive-to-tune tracers colour by the cell's entry in `lambdaArray`. In every
    ''' remaining case the ignition table's stored per-cell background is used, or Aquamarine for
    ''' the other tables. The tracer branch also sets the cell's tooltip.
    ''' </summary>
    Public Function getGridColor(ByVal rpmIndex As Integer, ByVal loadIndex As Integer) As Color
        Dim myColor As Color
        If tracerArray(rpmIndex, loadIndex) Then
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    myColor = gridGradient.tracerColor
                Case IGNITION_ARRAY_INDEX
                    myColor = gridGradient.tracerColor
                Case DESIRED_LAMBDA_INDEX
                    myColor = gridGradient.tracerColor
                Case Else
                    myColor = Color.Aquamarine
            End Select

        Else
            If gridGradient.gradientEnable Or gridGradient.tracerEnable Then
                ' The magnitude gradient needs both its type and its enable flag. When only the
                ' tracer is on, this branch is skipped even if the type is magnitude.
                If gridGradient.gradientType = GRADIENT_TYPE_MAGNITUDE And gridGradient.gradientEnable Then
                    myColor = pickColor(Grid.Item(rpmIndex, loadIndex).Value)
                    Grid.Item(rpmIndex, loadIndex).ToolTipText = ""
                ElseIf (gridGradient.tracerType = TRACER_TYPE_AFR Or gridGradient.tracerType = TRACER_TYPE_DRIVE_2_TUNE) And gridGradient.tracerEnable Then
                    ' Passing `True` makes `pickColor` return white for a negative value, and
                    ' `clearGradient` resets every entry to −1, so cells with no lambda data show
                    ' white.
                    myColor = pickColor(lambdaArray(rpmIndex, loadIndex), True)
                    If lambdaArray(rpmIndex, loadIndex) > 0 Then
                        If lambdaArrayCounts(rpmIndex, loadIndex) > 0 Then
                            ' Example tooltip: a `lambdaArray` value of 0.95 with 12 counts and a
                            ' factor of 1.03 reads "0.95 (12) [1.03]". Without counts, only "0.95"
                            ' is shown, and the lock state from `factorArray` is appended in both
                            ' cases.
                            Grid.Item(rpmIndex, loadIndex).ToolTipText = lambdaArray(rpmIndex, loadIndex).ToString("F2") & " (" & lambdaArrayCounts(rpmIndex, loadIndex) & ") [" & lambdaArrayFactor(rpmIndex, loadIndex).ToString("F2") & "]"
                        Else
                            Grid.Item(rpmIndex, loadIndex).ToolTipText = lambdaArray(rpmIndex, loadIndex).ToString("F2")
                        End If
                        If factorArray(rpmIndex, loadIndex) = FACTOR_ARRAY_LOCKED Then Grid.Item(rpmIndex, loadIndex).ToolTipText &= " Locked"
                        If factorArray(rpmIndex, loadIndex) = FACTOR_ARRAY_AVERAGE_TOO_LOW Then Grid.Item(rpmIndex, loadIndex).ToolTipText &= " Avg Too Low"
                    Else
                        Grid.Item(rpmIndex, loadIndex).ToolTipText = ""
                    End If
                Else
                    Select Case arrayIndex
                        Case IGNITION_ARRAY_INDEX
                            myColor = arrayData.ignition.backgroundColor(rpmIndex, loadIndex)
                        Case Else
                            myColor = Color.Aquamarine
                    End Select
                End If
            Else
                Select Case arrayIndex
                    Case IGNITION_ARRAY_INDEX
                        myColor = arrayData.ignition.backgroundColor(rpmIndex, loadIndex)
                    Case Else
                        myColor = Color.Aquamarine
                End Select
            End If
        End If
        Return myColor
    End Function

    ''' <summary>
    ''' Maps a value onto the five colour stops built by `initGridColor`. Values beyond the end
    ''' stops take the end colour, and values between two stops blend linearly between their
    ''' colours. Stops 0 to 4 may run upward or downward (maximum below minimum), and each direction
    ''' has its own branch. Each component is rounded with `CInt`.
    ''' </summary>
    Private Function pickColor(ByVal x As Single, Optional ByVal overRideFlag As Boolean = False) As System.Drawing.Color
        Dim factor As Single
        Dim myGradientData As myGradientColorStruct

        ' Only callers that pass `overRideFlag` get white for negative values. Those are lambda
        ' readings, where −1 means no data.
        If overRideFlag And x < 0 Then ' Missing lambda table value condition
            Return Color.White
        End If
        If gridGradientColor(0).value < gridGradientColor(4).value Then
            If x <= gridGradientColor(0).value Then ' Past the low end stop
                myGradientData.red = gridGradientColor(0).red
                myGradientData.green = gridGradientColor(0).green
                myGradientData.blue = gridGradientColor(0).blue
            ElseIf x > gridGradientColor(4).value Then ' Past the high end stop
                myGradientData.red = gridGradientColor(4).red
                myGradientData.green = gridGradientColor(4).green
                myGradientData.blue = gridGradientColor(4).blue
            Else ' Must be somewhere in the middle
                ' Intervals are open at the lower stop and closed at the upper, so exactly one `i`
                ' matches when the stops strictly ascend. For example, with stops 0, 10, 20, 30,
                ' 40 and `x` = 25, `i` is 3 and `factor` is 0.5, so red = `CInt`(0 + 0.5 × 255) =
                ' 128, green = 255, blue = 0.
                For i As Integer = 1 To 4
                    If x <= gridGradientColor(i).value And x > gridGradientColor(i - 1).value Then
                        factor = (x - gridGradientColor(i - 1).value) / (gridGradientColor(i).value - gridGradientColor(i - 1I).value)
                        myGradientData.red = CInt(gridGradientColor(i - 1).red + factor * (gridGradientColor(i).red - gridGradientColor(i - 1).red))
                        myGradientData.green = CInt(gridGradientColor(i - 1).green + factor * (gridGradientColor(i).green - gridGradientColor(i - 1).green))
                        myGradientData.blue = CInt(gridGradientColor(i - 1).blue + factor * (gridGradientColor(i).blue - gridGradientColor(i - 1).blue))
                    End If
                Next
            End If
        Else
            ' Descending stops: a value above stop 0 or at or below stop 4 takes that end colour.
            ' Equal end stops also land in this branch, so every value gets one of the two end
            ' colours.
            If x > gridGradientColor(0).value Then ' Past the low end stop
                myGradientData.red = gridGradientColor(0).red
                myGradientData.green = gridGradientColor(0).green
                myGradientData.blue = gridGradientColor(0).blue
            ElseIf x <= gridGradientColor(4).value Then ' Past the high end stop
                myGradientData.red = gridGradientColor(4).red
                myGradientData.green = gridGradientColor(4).green
                myGradientData.blue = gridGradientColor(4).blue
            Else ' Must be somewhere in the middle
                For i As Integer = 1 To 4
                    If x > gridGradientColor(i).value And x <= gridGradientColor(i - 1).value Then
                        ' Both differences are negative here, so `factor` still runs from 0 at
                        ' stop `i − 1` to 1 at stop `i`.
                        factor = (x - gridGradientColor(i - 1).value) / (gridGradientColor(i).value - gridGradientColor(i - 1).value)
                        myGradientData.red = CInt(gridGradientColor(i - 1).red + factor * (gridGradientColor(i).red - gridGradientColor(i - 1).red))
                        myGradientData.green = CInt(gridGradientColor(i - 1).green + factor * (gridGradientColor(i).green - gridGradientColor(i - 1).green))
                        myGradientData.blue = CInt(gridGradientColor(i - 1).blue + factor * (gridGradientColor(i).blue - gridGradientColor(i - 1).blue))
                    End If
                Next
            End If
        End If
        Return Color.FromArgb(myGradientData.red, myGradientData.green, myGradientData.blue)
    End Function

    ''' <summary>
    ''' Moves the red block when the unit's lookup cells change, or on request through
    ''' `forceCursorUpdateFlag`. The old block is restored to its normal colours before the new one
    ''' is stored and painted, so only one block is red at a time. The blue cross position is
    ''' recomputed on every call.
    ''' </summary>
    Public Sub updateCursor()
        Dim myChangeFlag As Boolean
        Dim loadIndex1, loadIndex2, rpmIndex1, rpmIndex2 As Byte
        ' For the fuel table the Byte locals keep their default of 0, so the comparison below is
        ' made against cell (0, 0).
        If arrayIndex <> FUEL_ARRAY_INDEX Then
            loadIndex1 = realTimeData.lookupLoad1
            loadIndex2 = realTimeData.lookupLoad2
            rpmIndex1 = realTimeData.lookupRpm1
            rpmIndex2 = realTimeData.lookupRpm2
        End If

        If cursorCurrent.loadIndexHigh = loadIndex2 And cursorCurrent.loadIndexLow = loadIndex1 And cursorCurrent.rpmIndexHigh = rpmIndex2 And cursorCurrent.rpmIndexLow = rpmIndex1 Then
            myChangeFlag = False
        Else
            myChangeFlag = True
        End If
        ' The force flag is consumed here, so one request produces exactly one repaint.
        If forceCursorUpdateFlag Then
            forceCursorUpdateFlag = False
            myChangeFlag = True
        End If
        If myChangeFlag Then
            Call HighlightGrid(cursorCurrent, True)
            cursorCurrent.loadIndexLow = loadIndex1
            cursorCurrent.loadIndexHigh = loadIndex2
            cursorCurrent.rpmIndexLow = rpmIndex1
            cursorCurrent.rpmIndexHigh = rpmIndex2
            Call HighlightGrid(cursorCurrent, False)
        End If
        updateCursorDot()
    End Sub

    ''' <summary>
    ''' The four cells currently painted red, as (rpm column, load row) pairs. `HighlightGrid` reads
    ''' it to unpaint the block before it is moved.
    ''' </summary>
    Dim cursorCurrent As cursorDataType
    ''' <summary>
    ''' Pixel position of the blue cross drawn in `Grid_Paint`. `updateCursorDot` sets it to −10 to
    ''' put the cross outside the visible grid.
    ''' </summary>
    Dim cursorDotX As Single
    Dim cursorDotY As Single
    Dim PenB2 As New Pen(Color.Blue, 2.0)
    ''' <summary>
    ''' Set by `updateCursorDot` once the staged border points have been built. `Grid_Paint` draws
    ''' the borders only after that.
    ''' </summary>
    Dim drawStagedBordersFlag As Boolean
    Dim stagedBorderX(1), stagedBorderY(1) As Single
    Dim stagedBorderDrawRpmLine, stagedBorderDrawLoadLine As Boolean
    Dim PenBlack2 As New Pen(Color.Black, 2.0)
    ''' <summary>
    ''' Raised by every action that recolours cells and cleared by `updateCursor` after it repaints
    ''' the red block.
    ''' </summary>
    Dim forceCursorUpdateFlag As Boolean
    ''' <summary>
    ''' Visited-cell marks indexed (rpm column, load row), the same order as `Grid.Item(col, row)`,
    ''' for indices 0 to 26 on each axis.
    ''' </summary>
    Dim tracerArray(26, 26) As Boolean

    ''' <summary>
    ''' Bounds are recorded only in the normal state, so a maximized or minimized window does not
    ''' overwrite the saved restore size.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState <> FormWindowState.Normal Then Exit Sub
        saveWindow(WindowNumber).top = Me.Top
        saveWindow(WindowNumber).left = Me.Left
        saveWindow(WindowNumber).width = Me.Width
        saveWindow(WindowNumber).height = Me.Height
    End Sub

    ''' <summary>
    ''' `menuAfrMultiply1` adjusts only cells still OK and locks each one it changes, so a second
    ''' click skips them until `clearLock`. `setupTracer` marks cells with too few samples.
    ''' </summary>
    Dim factorArray(26, 26) As Byte ' 0 = unlocked, 1 = locked, 2 = average count < minimum

    Const FACTOR_ARRAY_OK As Integer = 0
    Const FACTOR_ARRAY_LOCKED As Integer = 1
    Const FACTOR_ARRAY_AVERAGE_TOO_LOW As Integer = 2

    ''' <summary>
    ''' Display rectangle of the cell being examined while the staged border points are collected.
    ''' </summary>
    Dim testRectCol, testRectRow As Rectangle
    ''' <summary>
    ''' Vertex lists for the two staged border polylines, each with room for 51 points. After
    ''' `updateCursorDot`, each count holds the index of the last vertex, which is the number of
    ''' segments `Grid_Paint` draws.
    ''' </summary>
    Dim stagedPointRpmCount As Integer
    Dim stagedPointRpmX(50), stagedPointRpmY(50) As Integer
    Dim stagedPointLoadCount As Integer
    Dim stagedPointLoadY(50), stagedPointLoadX(50) As Integer
    ''' <summary>
    ''' Smallest and largest cell values, filled by `pickMaxMinGradient` and handed to the gradient
    ''' dialog.
    ''' </summary>
    Dim gridMaxValue, gridMinValue As Single

    ''' <summary>
    ''' The edited cell turns white while it is being edited. The selection box is recorded now
    ''' because `Grid_CellEndEdit` applies the typed value to every cell of that box.
    ''' </summary>
    Private Sub Grid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles Grid.CellBeginEdit
        Grid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        Call FindMaxMinSelectedRegion()
    End Sub

    Private editLeaveCellFlag, editCellFlag As Boolean

    ''' <summary>
    ''' Commits a typed value. Unless Escape was pressed, the value is parsed, quantized, written
    ''' into every cell of the box recorded at begin-edit, and sent to the unit in one write. For
    ''' example, selecting a 3-by-2 block and typing 15 sets all six cells to the quantized value of
    ''' 15. After Escape, only the colours are restored.
    ''' </summary>
    Private Sub Grid_CellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellEndEdit
        Dim col, row As Integer
        Dim myValue As Single
        Dim newValue As Single
        Dim myBool As Boolean

        If Grid.myEscKeyPressedFlag = False Then ' EscapeKey NOT pressed
            Call undoSave()
            Select Case arrayIndex
                Case IGNITION_ARRAY_INDEX
                    Try
                        ' Text that `CSng` cannot convert falls back to the stored calibrated
                        ' value of the edited cell, so a bad entry rewrites the box with that
                        ' cell's current value instead of failing.
                        newValue = CSng(Grid.Item(e.ColumnIndex, e.RowIndex).Value)
                    Catch ex As Exception
                        newValue = arrayData.ignition.cal(e.ColumnIndex, e.RowIndex)
                    End Try
                    For row = selectedRowMin To selectedRowMax
                        For col = selectedColMin To selectedColMax
                            myValue = AdjustIgnitionArray(newValue, col, row)
                            Grid.Item(col, row).Value = myValue.ToString(arrayData.ignition.format)
                            Grid.Item(col, row).Style.BackColor = getGridColor(col, row)
                        Next col
                    Next row
                    myBool = WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case Else
                    Debug.Print("Error 20")
            End Select
        Else ' Un'doing the EscapeKey so reset the color back to how it was before the change
            For row = selectedRowMin To selectedRowMax
                For col = selectedColMin To selectedColMax
                    Grid.Item(col, row).Style.BackColor = getGridColor(col, row)
                Next col
            Next row
        End If
        ' The edited cell was turned white in `Grid_CellBeginEdit`. It is recoloured in every
        ' path, including tables whose branch above did nothing.
        Grid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = getGridColor(e.ColumnIndex, e.RowIndex)
        Call Update3Dplots()

        ' Recolouring may have covered the red block, so the next `updateCursor` repaints it.
        forceCursorUpdateFlag = True
    End Sub


    ''' <summary>
    ''' Bounding box of the current operation, in grid indices (column = rpm, row = load). It is
    ''' written only by `FindMaxMinSelectedRegion` and read by every block edit, paste and smoothing
    ''' routine, so each of them must call that function first.
    ''' </summary>
    Dim selectedRowMax, selectedRowMin, selectedColMax, selectedColMin As Integer

    ''' <summary>
    ''' Fills the shared bounds with the smallest rectangle that holds every selected cell, and
    ''' returns `False` when nothing is selected. For example, selected cells at (2, 3), (5, 1) and
    ''' (4, 4) give columns 2 to 5 and rows 1 to 4, a 16-cell box.
    ''' </summary>
    Private Function FindMaxMinSelectedRegion() As Boolean
        Dim rowIndex, colIndex, i As Integer
        Dim cellCount As Integer
        'Find the region of selected cells - brute force
        If smartAddFlag Then
            selectedRowMin = realTimeData.lookupLoad1
            selectedRowMax = realTimeData.lookupLoad2
            selectedColMin = realTimeData.lookupRpm1
            selectedColMax = realTimeData.lookupRpm2
            smartAddFlag = False
            Return True
        End If
        cellCount = Grid.GetCellCount(DataGridViewElementStates.Selected)
        If cellCount = 0 Then
            Return False
        Else
            selectedRowMax = Grid.SelectedCells(0I).RowIndex
            selectedRowMin = Grid.SelectedCells(0I).RowIndex
            selectedColMax = Grid.SelectedCells(0I).ColumnIndex
            selectedColMin = Grid.SelectedCells(0I).ColumnIndex
            FindMaxMinSelectedRegion = True
        End If
        ' With one selected cell, the box is that cell.
        If cellCount < 2 Then Return True
        For i = 1 To cellCount - 1
            rowIndex = Grid.SelectedCells(i).RowIndex
            colIndex = Grid.SelectedCells(i).ColumnIndex
            If selectedRowMax < rowIndex Then selectedRowMax = rowIndex
            If selectedRowMin > rowIndex Then selectedRowMin = rowIndex
            If selectedColMax < colIndex Then selectedColMax = colIndex
            If selectedColMin > colIndex Then selectedColMin = colIndex
        Next i
        Return True
    End Function

    ''' <summary>
    ''' Sets the stored background colour of every cell in the selection box on the ignition table
    ''' and shows it. The change is then sent with `frmEthernet.WriteExtraArray`. Other tables only
    ''' print a debug message.
    ''' </summary>
    Sub updateMarker(ByVal myColor As Color)
        Dim row, col As Integer
        Dim myBool As Boolean
        If FindMaxMinSelectedRegion() = False Then Exit Sub
        Select Case arrayIndex
            Case IGNITION_ARRAY_INDEX
                For row = selectedRowMin To selectedRowMax
                    For col = selectedColMin To selectedColMax
                        arrayData.ignition.backgroundColor(col, row) = myColor
                        Grid.Item(col, row).Style.BackColor = arrayData.ignition.backgroundColor(col, row)
                    Next col
                Next row
                myBool = frmEthernet.WriteExtraArray(169, 337)
            Case Else
                Debug.Print("Error 21")
        End Select
    End Sub

    Private Sub DisableCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub MenuItemAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemAdd.Click, ToolStripMenuItem1.Click
        Call frmMain.AddMultiply(1) ' ADD
    End Sub

    Private Sub MenuItemSubtract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSubtract.Click, ToolStripMenuItem2.Click
        Call frmMain.AddMultiply(2) ' Subtract
    End Sub
    Private Sub MenuItemMultiply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemMultiply.Click, ToolStripMenuItem3.Click
        Call frmMain.AddMultiply(3) ' Multiply
    End Sub

    Private Sub MenuItemDivide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemDivide.Click, ToolStripMenuItem4.Click
        Call frmMain.AddMultiply(4) ' Divide
    End Sub

    ''' <summary>
    ''' The flag is set before the call so that the operation reaches `FindMaxMinSelectedRegion`
    ''' with the red block as its region. The cursor is forced afterwards because the block's cells
    ''' have just been recoloured.
    ''' </summary>
    Private Sub MenuItemSmartAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSmartAdd.Click, ToolStripMenuItem5.Click
        smartAddFlag = True
        Call frmMain.AddMultiply(1) ' Add
        forceCursorUpdateFlag = True
    End Sub

    Private Sub MenuItemSmartSubtract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSmartSubtract.Click, ToolStripMenuItem6.Click
        smartAddFlag = True
        Call frmMain.AddMultiply(2) ' Subtract
        forceCursorUpdateFlag = True
    End Sub

    Private Sub MenuItemSmartMultiply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSmartMultiply.Click, ToolStripMenuItem7.Click
        smartAddFlag = True
        Call frmMain.AddMultiply(3) ' Multiply
        forceCursorUpdateFlag = True
    End Sub

    Private Sub MenuItemSmartDivide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSmartDivide.Click, ToolStripMenuItem8.Click
        smartAddFlag = True
        Call frmMain.AddMultiply(4) ' Divide
        forceCursorUpdateFlag = True
    End Sub

    ''' <summary>
    ''' Places the blue cross at the live rpm and load inside the red block, and builds the staged
    ''' border polylines. The base point comes from the display rectangle of the cell diagonally
    ''' past the block's low corner, backed off by 1.5 or 0.5 cells; the four branches cover the
    ''' last column and the last row, which have no cell beyond them. The live position then adds a
    ''' fraction of a cell along each axis.
    ''' </summary>
    Private Sub updateCursorDot()
        Dim cursor As New cursorDataType
        Dim testRect As Rectangle
        Dim stepX, stepY, xPos, yPos, myAngle, myLoad, addX, addY As Single
        Dim rpmLow, rpmHigh, loadLow, loadHigh As Single
        Dim rpmIndex1 As Integer
        Dim rpmIndex2 As Integer
        Dim loadIndex1 As Integer
        Dim loadIndex2 As Integer
        Dim drawLineFlag As Boolean
        cursor.loadIndexLow = realTimeData.lookupLoad1
        cursor.loadIndexHigh = realTimeData.lookupLoad2
        cursor.rpmIndexLow = realTimeData.lookupRpm1
        cursor.rpmIndexHigh = realTimeData.lookupRpm2

        ' Column 2 and row 2 are taken as the standard cell size. `GridMove` gives every column
        ' the same width.
        stepX = Grid.Columns(2).Width
        stepY = Grid.Rows(2).Height
        xPos = Grid.RowHeadersWidth + stepX * (cursor.rpmIndexLow + 1I)
        yPos = Grid.ColumnHeadersHeight + stepY * (cursor.loadIndexLow + 1I)
        If (cursor.rpmIndexLow + 1) < Grid.ColumnCount And (cursor.loadIndexLow + 1) < Grid.RowCount Then
            testRect = Grid.GetCellDisplayRectangle(cursor.rpmIndexLow + 1I, cursor.loadIndexLow + 1I, True)
            xPos = testRect.Left + testRect.Width - 1.5 * stepX
            yPos = testRect.Top + testRect.Height - 0.5 * stepY
        ElseIf (cursor.rpmIndexLow + 1) >= Grid.ColumnCount And (cursor.loadIndexLow + 1) < Grid.RowCount Then
            testRect = Grid.GetCellDisplayRectangle(cursor.rpmIndexLow, cursor.loadIndexLow + 1I, True)
            xPos = testRect.Left + testRect.Width - 0.5 * stepX
            yPos = testRect.Top + testRect.Height - 0.5 * stepY
        ElseIf (cursor.rpmIndexLow + 1) < Grid.ColumnCount And (cursor.loadIndexLow + 1) >= Grid.RowCount Then
            testRect = Grid.GetCellDisplayRectangle(cursor.rpmIndexLow + 1I, cursor.loadIndexLow, True)
            xPos = testRect.Left + testRect.Width - 1.5 * stepX
            yPos = testRect.Top + testRect.Height + 0.5 * stepY
        Else
            testRect = Grid.GetCellDisplayRectangle(cursor.rpmIndexLow, cursor.loadIndexLow, True)
            xPos = testRect.Left + testRect.Width - 0.5 * stepX
            yPos = testRect.Top + testRect.Height + 0.5 * stepY
        End If

        myAngle = realTimeData.rpm.cal
        rpmLow = arrayData.rpmArray(cursor.rpmIndexLow)
        rpmHigh = arrayData.rpmArray(cursor.rpmIndexHigh)
        ' Fraction of the way from the low to the high rpm breakpoint, in pixels. For example,
        ' with breakpoints 2000 and 2500, an rpm of 2200 and 50-pixel columns, `addX` is 0.4 × 50
        ' = 20.
        If rpmLow = rpmHigh Then
            addX = 0
        Else
            addX = stepX * ((myAngle - rpmLow) / (rpmHigh - rpmLow))
            ' A cell scrolled out of view has an empty display rectangle with X = 0. The cross is
            ' then pushed to x = 5 instead of being offset from a meaningless base point.
            If testRect.X = 0 Then addX = -xPos + 5
        End If
        xPos += addX

        ' Live load is put into the same units as `loadArray`: TPS times 10, or MAP converted to
        ' unit counts. For other load types `myLoad` stays 0.
        If engineData.loadType = LOAD_TYPE_TPS Then
            myLoad = realTimeData.tps.cal * 10
        ElseIf engineData.loadType = LOAD_TYPE_MAP Then
            myLoad = PressureToEcuUnits(realTimeData.map.cal)
        End If

        ' Grid rows run opposite to `loadArray`, so row `r` holds the load at index `UBound − r`.
        loadLow = arrayData.loadArray(UBound(arrayData.loadArray) - cursor.loadIndexLow)
        loadHigh = arrayData.loadArray(UBound(arrayData.loadArray) - cursor.loadIndexHigh)
        If loadHigh = loadLow Then
            addY = -stepY
        Else
            ' For example, with a load of 80 at the low row, 60 at the high row, a live load of 70
            ' and 20-pixel rows, `addY` is −(70 − 60) / (80 − 60) × 20 = −10 pixels.
            addY = -(myLoad - loadHigh) / (loadLow - loadHigh) * stepY
        End If
        yPos += addY

        ' A rectangle starting within 2 pixels of the grid edge means the cell is hidden or
        ' scrolled away. The coordinate is then set to −10, which puts the 5-pixel arms of the
        ' cross outside the grid.
        If testRect.X < 2 Then
            cursorDotX = -10
        Else
            cursorDotX = xPos
        End If
        If testRect.Y < 2 Then
            cursorDotY = -10
        Else
            cursorDotY = yPos
        End If

        ' ------------------------------------------------------------------------------
        ' Draw staged enable
        If engineData.stagedEnable > 0 Then
            drawStagedBordersFlag = True
            stagedBorderDrawRpmLine = False
            stagedBorderDrawLoadLine = False
            ' A region reaching the last column has no column beyond it, so the vertical line is
            ' skipped. The naming is crossed here: the rpm index test enables the flag called
            ' `stagedBorderDrawLoadLine`.
            If engineData.stagedRpmIndex < UBound(arrayData.rpmArray) Then
                stagedBorderDrawLoadLine = True
                rpmIndex2 = engineData.stagedRpmIndex + 1I
            Else
                rpmIndex2 = engineData.stagedRpmIndex
            End If
            If engineData.stagedLoadIndex < UBound(arrayData.loadArray) Then
                stagedBorderDrawRpmLine = True
                loadIndex2 = engineData.stagedLoadIndex
            Else
                ' With no horizontal line needed, row −1 makes `GetCellDisplayRectangle` address
                ' the column header cells, and the vertical loop below then runs down to row 0.
                loadIndex2 = -1
            End If

            stagedPointRpmCount = 0
            drawLineFlag = False
            ' Add rpm line for staged entries along bottom
            For rpmIndex1 = 0 To engineData.stagedRpmIndex
                testRectCol = Grid.GetCellDisplayRectangle(rpmIndex1, loadIndex2, True)
                If testRectCol.Height <> 0 Then ' Visible?
                    ' The first visible cell adds two vertices, its bottom-left and bottom-right
                    ' corners; each later cell adds only its bottom-right. For example, three
                    ' visible cells give four vertices, and the count ends at 3.
                    If drawLineFlag = False Then
                        drawLineFlag = True
                        'start the line
                        stagedPointRpmX(stagedPointRpmCount) = testRectCol.X
                        stagedPointRpmY(stagedPointRpmCount) = testRectCol.Y + testRectCol.Height
                        stagedPointRpmCount += 1
                        stagedPointRpmX(stagedPointRpmCount) = testRectCol.X + testRectCol.Width
                    Else
                        stagedPointRpmX(stagedPointRpmCount) = testRectCol.X + testRectCol.Width
                    End If
                    stagedPointRpmY(stagedPointRpmCount) = testRectCol.Y + testRectCol.Height
                    stagedPointRpmCount += 1
                End If
            Next
            ' Turns the count into the index of the last vertex, which is the number of segments
            ' `Grid_Paint` draws. With no visible cells it becomes −1 and nothing is drawn.
            stagedPointRpmCount -= 1
            stagedPointLoadCount = 0
            ' Add load line for staged entries along top
            drawLineFlag = False
            ' Walks upward from the last row, adding the top-left corner of each visible cell in
            ' column `rpmIndex2`. The first visible cell also adds its bottom-left corner, so the
            ' line covers that cell's full height.
            For loadIndex1 = UBound(arrayData.loadArray) To loadIndex2 + 1 Step -1
                testRectCol = Grid.GetCellDisplayRectangle(rpmIndex2, loadIndex1, True)
                If testRectCol.Height <> 0 Then ' Visible
                    If drawLineFlag = False Then
                        drawLineFlag = True
                        'start the line
                        stagedPointLoadY(stagedPointLoadCount) = testRectCol.Y
                        stagedPointLoadX(stagedPointLoadCount) = testRectCol.X
                        stagedPointLoadCount += 1
                        stagedPointLoadY(stagedPointLoadCount) = testRectCol.Y + testRectCol.Height
                    Else
                        stagedPointLoadY(stagedPointLoadCount) = testRectCol.Y
                    End If
                    stagedPointLoadX(stagedPointLoadCount) = testRectCol.X
                    stagedPointLoadCount += 1
                End If
            Next loadIndex1
        End If
        stagedPointLoadCount -= 1
        ' Repaints the form and the grid, so `Grid_Paint` draws the new cross and borders.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Shows the tooltip built by `getGridColor` just off the cell's bottom-right corner. The cell
    ''' rectangle is converted from grid coordinates to form coordinates by adding the grid's
    ''' offset. Header cells (index −1) and cells with empty text show nothing.
    ''' </summary>
    Private Sub Grid_CellMouseEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellMouseEnter
        Dim row, col As Integer
        Dim rect As Rectangle
        Dim point0 As Point
        row = e.RowIndex
        col = e.ColumnIndex
        If row > -1 And col > -1 Then
            rect = Grid.GetCellDisplayRectangle(col, row, False)
            point0.X = rect.Right + Grid.Left + 5
            point0.Y = rect.Bottom + Grid.Top - 5
            If point0.X > 0 And point0.Y > 0 Then
                If Grid.Item(col, row).ToolTipText <> "" Then ToolTip1.Show(Grid.Item(col, row).ToolTipText, Me, point0.X, point0.Y)
            End If
        End If
    End Sub

    Private Sub Grid_CellMouseLeave(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellMouseLeave
        ToolTip1.Hide(Me)
    End Sub

    ''' <summary>
    ''' Draws the blue cross only while `ecuOnline` is set, as two 10-pixel diagonals centred on
    ''' `cursorDotX` and `cursorDotY`. With staging enabled, it also draws the polylines that
    ''' `updateCursorDot` prepared, one segment between each pair of consecutive vertices.
    ''' </summary>
    Private Sub Grid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Grid.Paint
        Dim myCount As Integer
        If ecuOnline Then
            e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY - 5, cursorDotX + 5, cursorDotY + 5)
            e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY + 5, cursorDotX + 5, cursorDotY - 5)
        End If
        If engineData.stagedEnable > 0 Then
            If drawStagedBordersFlag Then
                If stagedBorderDrawRpmLine Then
                    For myCount = 0 To stagedPointRpmCount - 1
                        e.Graphics.DrawLine(PenBlack2, stagedPointRpmX(myCount), stagedPointRpmY(myCount), stagedPointRpmX(myCount + 1), stagedPointRpmY(myCount + 1))
                    Next
                End If
                If stagedBorderDrawLoadLine Then
                    For myCount = 0 To stagedPointLoadCount - 1
                        e.Graphics.DrawLine(PenBlack2, stagedPointLoadX(myCount), stagedPointLoadY(myCount), stagedPointLoadX(myCount + 1), stagedPointLoadY(myCount + 1))
                    Next
                End If
            End If
        End If
    End Sub

    Private Sub Grid_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid.SelectionChanged
    End Sub

    ''' <summary>
    ''' Rebuilds the rpm labels from the breakpoints with `rpmFormat`, renames the columns, and
    ''' refreshes the load labels and the window.
    ''' </summary>
    Public Sub updateLoadRpmLables()
        Dim i As Integer
        With arrayData
            For i = 0I To .rpmPoints
                .rpmLabels(i) = .rpmArray(i).ToString(.rpmFormat)
            Next i
            For i = 0I To Grid.ColumnCount - 1I
                Grid.Columns(i).Name = arrayData.rpmLabels(i)
            Next i
        End With
        Call SetupLoadLabels()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Copies the selection as tab-separated values without headers (see the constructor), the same
    ''' layout the paste routine reads. Clipboard failures are shown in a message box instead of
    ''' propagating.
    ''' </summary>
    Private Sub menuItemCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuItemCopy.Click
        Try
            If Grid.GetCellCount(DataGridViewElementStates.Selected) > 0 Then
                ' Add the selection to the clipboard.
                Clipboard.SetDataObject(Grid.GetClipboardContent())
            End If
        Catch ex As Exception
            frmMain.myMsgBox("Copy error!" & ControlChars.NewLine & ex.Message, myMsgBoxType.Ok, False)
        End Try
    End Sub

    Private Sub menuItemPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuItemPaste.Click
        Try
            pasteFromClipboardToDataGridView(Grid)
        Catch ex As Exception
            frmMain.myMsgBox("Paste errpr!" & ControlChars.NewLine & ex.Message, myMsgBoxType.Ok, False)
        End Try
    End Sub

    ''' <summary>
    ''' Pastes tab-separated text with its top-left value at the top-left of the current selection
    ''' box. Values past the last column or last row are dropped. Each pasted cell becomes selected,
    ''' so `ModifyGrid` finds exactly the pasted block. For example, 2 lines of 3 values pasted at
    ''' column 4, row 2 fill rows 2 and 3 in columns 4 to 6.
    ''' </summary>
    Public Sub pasteFromClipboardToDataGridView(dgv As MyDataGridView)
        Dim NEW_LINE() As Char = {ControlChars.Cr, ControlChars.Lf}
        Dim TAB() As Char = {ControlChars.Tab}
        Dim dataObjects As IDataObject = Clipboard.GetDataObject()
        Dim s As String = dataObjects.GetData(DataFormats.Text)
        ' Splitting on both CR and LF with empty entries removed keeps CRLF endings from producing
        ' blank rows. Blank lines inside the text are dropped as well.
        Dim lines() As String = s.Split(NEW_LINE, System.StringSplitOptions.RemoveEmptyEntries)
        Dim i As Integer
        Dim j As Integer
        Dim sCells() As String
        Dim startRow As Integer
        Dim startCol As Integer
        ' The start is read from the shared bounds. When nothing is selected, this call leaves
        ' whatever bounds the last operation set.
        FindMaxMinSelectedRegion()
        startRow = selectedRowMin
        startCol = selectedColMin
        dgv.ClearSelection()
        For i = 0 To lines.Length - 1
            sCells = lines(i).Split(TAB)
            For j = 0 To sCells.Length - 1
                If dgv.ColumnCount - 1I < startCol + j Then
                    Exit For
                End If
                If startRow + i < dgv.RowCount Then
                    ' CSng throws on non-numeric text. The exception reaches menuItemPaste_Click,
                    ' and cells pasted before it show their new values but reach neither the
                    ' table nor the unit.
                    dgv.Rows(startRow + i).Cells(startCol + j).Value = CSng(sCells(j))
                    dgv.Rows(startRow + i).Cells(startCol + j).Selected = True
                End If
            Next
        Next
        ' Multiply by 1 and add 0 leaves the values as pasted. The call recomputes the box of the
        ' newly selected pasted cells, saves the table for undo before the pasted values reach it,
        ' puts them into the table, writes that block to the unit, and redraws the plots.
        Me.ModifyGrid(0.0F, 1.0F)
    End Sub

    ''' <summary>
    ''' Saves the whole raw ignition array into a ring buffer of snapshots and marks the slot as
    ''' valid. The counter wraps to 0 after the last slot, so the oldest snapshot is overwritten
    ''' once the buffer is full. Only `raw` is saved, because `LoadData` rebuilds `cal` from it.
    ''' Other tables take no snapshot.
    ''' </summary>
    Private Sub undoSave()
        Dim col As Integer
        Dim row As Integer
        Select Case arrayIndex
            Case IGNITION_ARRAY_INDEX
                undoIgnitionArrayFlag(undoIgnitionArrayCounter) = True
                For col = 0I To UBound(arrayData.ignition.raw, 1I)
                    For row = 0I To UBound(arrayData.ignition.raw, 2I)
                        undoIgnitionArray(col, row, undoIgnitionArrayCounter) = arrayData.ignition.raw(col, row)
                    Next row
                Next col
                undoIgnitionArrayCounter += 1I
                If undoIgnitionArrayCounter > UBound(undoIgnitionArrayFlag) Then
                    undoIgnitionArrayCounter = 0I
                End If
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Steps the ring counter back one slot, wrapping from 0 to the last slot. If that slot holds a
    ''' snapshot, it restores the whole raw table, clears the slot so each snapshot is used once,
    ''' and writes the full table to the unit. It then reloads the display, which recomputes `cal`,
    ''' and redraws. The counter moves back even when the slot is empty.
    ''' </summary>
    Private Sub undo()
        Dim col As Integer
        Dim row As Integer
        Dim myBool As Boolean
        Select Case arrayIndex
            Case IGNITION_ARRAY_INDEX
                If undoIgnitionArrayCounter = 0I Then
                    undoIgnitionArrayCounter = CByte(UBound(undoIgnitionArrayFlag))
                Else
                    undoIgnitionArrayCounter -= 1I
                End If
                If undoIgnitionArrayFlag(undoIgnitionArrayCounter) Then
                    undoIgnitionArrayFlag(undoIgnitionArrayCounter) = False
                    For col = 0I To UBound(arrayData.ignition.raw, 1I)
                        For row = 0I To UBound(arrayData.ignition.raw, 2I)
                            arrayData.ignition.raw(col, row) = undoIgnitionArray(col, row, undoIgnitionArrayCounter)
                        Next row
                    Next col
                    myBool = WriteIgnitionArray(0I, UBound(arrayData.ignition.raw, 2I), 0I, UBound(arrayData.ignition.raw, 1I))
                    LoadData()
                    Call Update3Dplots()
                    forceCursorUpdateFlag = True
                End If
            Case Else
        End Select
    End Sub
    Private Sub menuUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUndo.Click
        Call undo()
    End Sub

    ''' <summary>
    ''' Requests a red-block repaint at the next `updateCursor`, without moving the block.
    ''' </summary>
    Sub refreshCursor()
        forceCursorUpdateFlag = True
    End Sub

    ''' <summary>
    ''' Scans every cell, including hidden rows, for the smallest and largest values. For example,
    ''' cells holding 5, 12 and −3 give a minimum of −3 and a maximum of 12.
    ''' </summary>
    Private Sub pickMaxMinGradient()
        Dim maxVal, minVal As Single
        Dim myValue As Single
        Dim row, col As Integer
        maxVal = Grid.Item(0I, 0I).Value
        minVal = maxVal
        For row = 0I To Grid.RowCount - 1I
            For col = 0I To Grid.ColumnCount - 1I
                myValue = CSng(Grid.Item(col, row).Value)
                If minVal > myValue Then minVal = myValue
                If maxVal < myValue Then maxVal = myValue
            Next
        Next row
        gridMaxValue = maxVal
        gridMinValue = minVal
    End Sub

    ''' <summary>
    ''' Turns the magnitude gradient on or off and reapplies it. Before `SetupWindow` completes,
    ''' this does nothing.
    ''' </summary>
    Public Sub enableGradient(ByVal openDialogFlag As Boolean, ByVal myEnableFlag As Boolean)
        If gridSetupFlag = False Then Exit Sub
        gridGradient.gradientEnable = myEnableFlag
        gridGradient.gradientType = CByte(GRADIENT_TYPE_MAGNITUDE)
        Call setupGradient(openDialogFlag)
    End Sub

    ''' <summary>
    ''' With the gradient or tracer on, it hands the working gradient, the grid's range and the
    ''' colour stops to the gradient dialog. If `openDialogFlag` is set, it shows the dialog and
    ''' copies back the five range and type fields. Either way it then rebuilds the stops and
    ''' recolours. With both off, it only reloads, which returns cells to their plain colours.
    ''' </summary>
    Private Sub setupGradient(ByVal openDialogFlag As Boolean) ' Also menu item to setup gradient
        If gridGradient.gradientEnable Or gridGradient.tracerEnable Then
            Call pickMaxMinGradient()

            myFrmGradient.myGradient = gridGradient
            myFrmGradient.myGradient.gridMax = gridMaxValue
            myFrmGradient.myGradient.gridMin = gridMinValue
            myFrmGradient.myGradientColor = gridGradientColor

            If openDialogFlag = True Then
                myFrmGradient.ShowDialog(Me)
                gridGradient.maxValue = myFrmGradient.myGradient.maxValue
                gridGradient.minValue = myFrmGradient.myGradient.minValue
                gridGradient.gradientType = myFrmGradient.myGradient.gradientType
                gridGradient.maxLambdaValue = myFrmGradient.myGradient.maxLambdaValue
                gridGradient.minLambdaValue = myFrmGradient.myGradient.minLambdaValue
            End If
            Call initGridColor()
            LoadData()
        Else
            LoadData()
        End If
    End Sub
    Private Sub menuSetupGradient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call setupGradient(False)
    End Sub
    ''' <summary>
    ''' Sends the checkbox state to the unit as the ignition enable byte (1 or 0) and refreshes the
    ''' setup window's ignition enables if that window is open. Changes made before setup finishes
    ''' are ignored, which is how `UpdateEnable` in `SetupWindow` sets the box without writing to
    ''' the unit.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableCheck.CheckedChanged
        Dim myEnable As Byte
        If gridSetupFlag = False Then Exit Sub
        If EnableCheck.Checked = True Then
            myEnable = 1I
        Else
            myEnable = 0I
        End If
        Select Case arrayIndex
            Case IGNITION_ARRAY_INDEX
                engineData.ignitionEnable = myEnable
                WriteSetupBlock()
                If frmSetup.Visible = True Then
                    frmSetup.setupIgnitionEnables()
                End If
            Case Else
                Debug.Print("Error 22")
        End Select
    End Sub

    ''' <summary>
    ''' Runs the unit table's `smoothFilter` over the selection box and needs at least 3 rows and 3
    ''' columns. The counts are index differences, so a count of 2 means 3 cells; for example,
    ''' columns 4 to 6 give 2.
    ''' </summary>
    Public Sub weightedAverage()
        Dim colCount, rowCount As Integer
        Dim myBool As Boolean
        If FindMaxMinSelectedRegion() = False Then Exit Sub
        colCount = selectedColMax - selectedColMin
        rowCount = selectedRowMax - selectedRowMin

        ' Comparing the Boolean `And` result with 0 is true when the result is `False`, that is,
        ' when either axis has fewer than 3 cells.
        If (rowCount >= 2 And colCount >= 2) = 0 Then
            frmMain.myMsgBox("At least 3 rows and 3 columns must be selected!", myMsgBoxType.Ok, False)
            Exit Sub
        End If
        Call undoSave()
        With arrayData
            Select Case arrayIndex
                Case IGNITION_ARRAY_INDEX
                    ' The filter works on the raw bytes and returns the whole array. `LoadData`
                    ' then derives the new calibrated values and the display from it.
                    .ignition.raw = smoothFilter(.ignition.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
            End Select
        End With
        LoadData()
        Select Case arrayIndex
            Case IGNITION_ARRAY_INDEX
                myBool = WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case Else
                Debug.Print("Error 14")
        End Select
        Call Update3Dplots()
    End Sub

    ''' <summary>
    ''' Same sequence as `weightedAverage`, with `smoothFilterR`, and only the column count is
    ''' checked (at least 3 columns).
    ''' </summary>
    Public Sub weightedAverageR()
        Dim colCount, rowCount As Integer
        Dim myBool As Boolean
        If FindMaxMinSelectedRegion() = False Then Exit Sub
        colCount = selectedColMax - selectedColMin
        rowCount = selectedRowMax - selectedRowMin

        If colCount < 2 Then
            frmMain.myMsgBox("At least 3 columns must be selected!", myMsgBoxType.Ok, False)
            Exit Sub
        End If
        Call undoSave()
        With arrayData
            Select Case arrayIndex
                Case IGNITION_ARRAY_INDEX
                    .ignition.raw = smoothFilterR(.ignition.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
            End Select
        End With
        LoadData()
        Select Case arrayIndex
            Case IGNITION_ARRAY_INDEX
                myBool = WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case Else
                Debug.Print("Error 14")
        End Select
        Call Update3Dplots()
    End Sub

    ''' <summary>
    ''' Same sequence as `weightedAverage`, with `smoothFilterC`, and only the row count is checked
    ''' (at least 3 rows).
    ''' </summary>
    Public Sub weightedAverageC()
        Dim colCount, rowCount As Integer
        Dim myBool As Boolean
        If FindMaxMinSelectedRegion() = False Then Exit Sub
        colCount = selectedColMax - selectedColMin
        rowCount = selectedRowMax - selectedRowMin

        If rowCount < 2 Then
            frmMain.myMsgBox("At least 3 rows must be selected!", myMsgBoxType.Ok, False)
            Exit Sub
        End If
        Call undoSave()
        With arrayData
            Select Case arrayIndex
                Case IGNITION_ARRAY_INDEX
                    .ignition.raw = smoothFilterC(.ignition.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
            End Select
        End With
        LoadData()
        Select Case arrayIndex
            Case IGNITION_ARRAY_INDEX
                myBool = WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case Else
                Debug.Print("Error 14")
        End Select
        Call Update3Dplots()
    End Sub

    Private Sub menuWeightedAverage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuWeightedAverage.Click
        weightedAverage()
    End Sub

    Private Sub menuWeightedAverageR_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuWeightedAverageR.Click
        weightedAverageR()
    End Sub

    Private Sub menuWeightedAverageC_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuWeightedAverageC.Click
        weightedAverageC()
    End Sub

    Private Sub menuInterpolateR_Click(sender As System.Object, e As System.EventArgs) Handles menuInterpolateR.Click
        smoothR()
    End Sub

    Private Sub menuInterpolateC_Click(sender As System.Object, e As System.EventArgs) Handles menuInterpolateC.Click
        smoothC()
    End Sub

    Private Sub menuInterpolate_Click(sender As System.Object, e As System.EventArgs) Handles menuInterpolate.Click
        smooth()
    End Sub

    ''' <summary>
    ''' Interpolates the selection box. A single row or a single column becomes a straight line
    ''' between its end cells. For an area, the top and bottom rows are lined first, and each column
    ''' is then lined between them, which fills the box from its four corners. For example, corners
    ''' 10, 20, 30, 40 on a 3-by-3 box give rows 10, 15, 20 / 20, 25, 30 / 30, 35, 40 before
    ''' quantization.
    ''' </summary>
    Public Sub smooth()
        Dim col As Integer
        Dim myBool As Boolean
        If FindMaxMinSelectedRegion() = False Then Exit Sub
        Call undoSave()
        ' A single selected cell also takes this branch, and `SmoothRow` returns at once because
        ' its range is 0.
        If selectedRowMax = selectedRowMin Then ' 1 row selected
            SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
        ElseIf selectedColMax = selectedColMin Then ' 1 col selected
            SmoothCol(selectedColMax, selectedRowMin, selectedRowMax)
        Else ' Area selected
            SmoothRow(selectedRowMin, selectedColMin, selectedColMax)
            SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
            ' With only two rows there is nothing between the top and bottom rows, so the column
            ' pass is skipped.
            If selectedRowMin + 1 < selectedRowMax Then
                For col = selectedColMin To selectedColMax
                    SmoothCol(col, selectedRowMin, selectedRowMax)
                Next
            End If
        End If
        Select Case arrayIndex
            Case IGNITION_ARRAY_INDEX
                myBool = WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case Else
                Debug.Print("Error 14")
        End Select
        Call Update3Dplots()
    End Sub

    ''' <summary>
    ''' Lines each row of the box independently between its own first and last cells, leaving values
    ''' outside the box alone.
    ''' </summary>
    Public Sub smoothR()
        Dim row As Integer
        Dim myBool As Boolean
        If FindMaxMinSelectedRegion() = False Then Exit Sub
        Call undoSave()
        For row = selectedRowMin To selectedRowMax
            SmoothRow(row, selectedColMin, selectedColMax)
        Next
        Select Case arrayIndex
            Case IGNITION_ARRAY_INDEX
                myBool = WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case Else
                Debug.Print("Error 14")
        End Select
        Call Update3Dplots()
    End Sub

    ''' <summary>
    ''' Lines each column of the box independently between its own top and bottom cells.
    ''' </summary>
    Public Sub smoothC()
        Dim col As Integer
        Dim myBool As Boolean
        If FindMaxMinSelectedRegion() = False Then Exit Sub
        Call undoSave()
        For col = selectedColMin To selectedColMax
            SmoothCol(col, selectedRowMin, selectedRowMax)
        Next
        Select Case arrayIndex
            Case IGNITION_ARRAY_INDEX
                myBool = WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case Else
                Debug.Print("Error 14")
        End Select
        Call Update3Dplots()
    End Sub
    Private Sub menuRefreshGradient_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        LoadData()
    End Sub

    ''' <summary>
    ''' Places five stops at equal steps between the gradient's range, or between the lambda range
    ''' when the value gradient is off. It colours them from stop 0 to stop 4 as blue, cyan, green,
    ''' yellow and red. For example, a range of 10 to 30 gives stops 10, 15, 20, 25 and 30. A
    ''' maximum below the minimum gives descending stops, which `pickColor` handles in its second
    ''' branch.
    ''' </summary>
    Private Sub initGridColor()
        Dim diff As Single
        Dim index As Integer

        If gridGradient.gradientEnable Then
            diff = (gridGradient.maxValue - gridGradient.minValue) / 4.0!
            gridGradientColor(4).value = gridGradient.maxValue
            gridGradientColor(3).value = gridGradient.minValue + diff * 3.0!
            gridGradientColor(2).value = gridGradient.minValue + diff * 2.0!
            gridGradientColor(1).value = gridGradient.minValue + diff
            gridGradientColor(0).value = gridGradient.minValue
        Else ' Gradient is selected by lambdaMax and lambdaMin
            diff = (gridGradient.maxLambdaValue - gridGradient.minLambdaValue) / 4.0!
            gridGradientColor(4).value = gridGradient.maxLambdaValue
            gridGradientColor(3).value = gridGradient.minLambdaValue + diff * 3.0!
            gridGradientColor(2).value = gridGradient.minLambdaValue + diff * 2.0!
            gridGradientColor(1).value = gridGradient.minLambdaValue + diff * 1.0!
            gridGradientColor(0).value = gridGradient.minLambdaValue
        End If

        With gridGradientColor(4)
            .red = 255
            .green = 30
            .blue = 0
        End With
        With gridGradientColor(3)
            .red = 255
            .green = 255
            .blue = 0
        End With
        With gridGradientColor(2)
            .red = 0
            .green = 255
            .blue = 0
        End With
        With gridGradientColor(1)
            .red = 0
            .green = 255
            .blue = 255
        End With
        With gridGradientColor(0)
            .red = 0
            .green = 60
            .blue = 255
        End With

        For index = 0I To 4I
            gridGradientColor(index).rgb = Color.FromArgb(gridGradientColor(index).red, gridGradientColor(index).green, gridGradientColor(index).blue)
        Next
    End Sub

    ''' <summary>
    ''' Two separate instances of the same dialog form, one opened by `setupGradient` and one by
    ''' `setupTracer`, built with different constructor arguments.
    ''' </summary>
    Public myFrmGradient As New frmGradient(0I)
    Public myFrmTracer As New frmGradient(1I)
    ''' <summary>
    ''' The five colour stops shared by `initGridColor`, which fills them, and `pickColor`, which
    ''' reads them.
    ''' </summary>
    Dim gridGradientColor(4) As myGradientColorStruct
    ''' <summary>
    ''' The working gradient and tracer settings of this window. `SetupWindow` loads it from the
    ''' table's own variable, and `frmGrid_Deactivate` and `setupTracer` save parts of it back.
    ''' </summary>
    Dim gridGradient As myGradientStruct

    ''' <summary>
    ''' Discards the collected lambda data: values back to −1, which shows as white, and counts and
    ''' totals to 0. It then recolours the grid.
    ''' </summary>
    Public Sub clearGradient()
        Dim row, col As Integer
        For col = 0I To UBound(lambdaArray, 1I)
            For row = 0 To UBound(lambdaArray, 2I)
                lambdaArray(col, row) = -1
                lambdaArrayCounts(col, row) = 0I
                lambdaArrayTotal(col, row) = 0
            Next
        Next
        LoadData()
    End Sub
    Private Sub menuClearGradient_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        clearGradient()
    End Sub

    ''' <summary>
    ''' Multiplies the red block by the live lambda divided by `afrMultFactor(0)`; a zero divisor or
    ''' a negative result gives 1. For example, 1.10 over 1.00 multiplies the block by 1.1. The
    ''' multiplier is passed by writing it into the main toolbar's multiply field for one multiply
    ''' and then restoring the text the user had there.
    ''' </summary>
    Private Sub menuAfrMultiply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAfrMultiply.Click
        Dim AfrMult, desiredLambda, myMult As Single
        Dim myCurrentMultMode As String
        AfrMult = afrMultFactor(0I)
        desiredLambda = realTimeData.lambda.cal
        If AfrMult = 0 Then ' Prevent divide by zero
            myMult = 1I
        Else
            myMult = desiredLambda / AfrMult
        End If
        If myMult < 0 Then myMult = 1 ' No data for red block so can't mult
        myCurrentMultMode = frmMain.ToolStripMultDivideText.Text
        frmMain.ToolStripMultDivideText.Text = CStr(myMult)
        smartAddFlag = True
        Call frmMain.AddMultiply(3) ' Multiply
        forceCursorUpdateFlag = True
        frmMain.ToolStripMultDivideText.Text = myCurrentMultMode
    End Sub

    ''' <summary>
    ''' Scales each unlocked cell in the box that has lambda data by that cell's lambda divided by
    ''' `afrMultFactor(0)`, then locks it. For example, a cell of 8.0 with lambda 1.05 and a divisor
    ''' of 1.00 becomes 8.4 before quantization. Cells without data (0 or −1) are skipped.
    ''' </summary>
    Private Sub menuAfrMultiply1_Click(sender As System.Object, e As System.EventArgs) Handles menuAfrMultiply1.Click
        ' Cell multiplied lambda/AFR factor for each selected cell
        Dim newLambda, currentLambda As Single
        Dim row, col As Integer
        If FindMaxMinSelectedRegion() = False Then Exit Sub
        Call undoSave()
        For row = selectedRowMin To selectedRowMax
            For col = selectedColMin To selectedColMax
                If lambdaArray(col, row) > 0 Then
                    currentLambda = lambdaArray(col, row) / afrMultFactor(0I)
                    newLambda = Grid.Item(col, row).Value * currentLambda
                    If factorArray(col, row) = FACTOR_ARRAY_OK Then
                        Call AdjustArray(newLambda, col, row)
                        factorArray(col, row) = FACTOR_ARRAY_LOCKED
                        Call getGridColor(col, row)
                    End If
                End If
            Next col
        Next row

        Call Update3Dplots()
    End Sub

    ''' <summary>
    ''' Removes every visited mark and recolours only those cells. The red block is repainted last,
    ''' because one of the recoloured cells may belong to it.
    ''' </summary>
    Private Sub clearTracer()
        Dim myColor As Color
        Dim rpmIndex, loadIndex As Integer
        For rpmIndex = 0I To UBound(tracerArray, 1)
            For loadIndex = 0I To UBound(tracerArray, 2I)
                If tracerArray(rpmIndex, loadIndex) = True Then
                    tracerArray(rpmIndex, loadIndex) = False
                    myColor = getGridColor(rpmIndex, loadIndex)
                    Grid.Item(rpmIndex, loadIndex).Style.BackColor = myColor
                End If
            Next loadIndex
        Next rpmIndex
        HighlightGrid(cursorCurrent, False)
    End Sub

    ''' <summary>
    ''' Resets all tracking: the visited marks, the collected lambda data and the per-cell locks.
    ''' </summary>
    Private Sub tracerClearButton_Click(sender As System.Object, e As System.EventArgs) Handles tracerClearButton.Click
        Call clearTracer()
        Call clearGradient()
        Call clearLock()
    End Sub

    Private Sub tracerSetupButton_Click(sender As System.Object, e As System.EventArgs) Handles tracerSetupButton.Click
        Call setupTracer()
    End Sub

    Private Sub clearLock()
        Dim rpmIndex, loadIndex As Integer
        For rpmIndex = 0I To UBound(factorArray, 1)
            For loadIndex = 0I To UBound(factorArray, 2)
                factorArray(rpmIndex, loadIndex) = 0
            Next loadIndex
        Next rpmIndex
    End Sub

    ''' <summary>
    ''' Clears the locks, lets the tracer dialog edit a copy of the working gradient, and takes the
    ''' result back whole. The chosen tracer colour is stored for this table, and the stops are
    ''' rebuilt. For drive-to-tune, every cell with fewer samples than `numAverages` is flagged; for
    ''' example, 3 samples against a minimum of 5 shows "Avg Too Low".
    ''' </summary>
    Private Sub setupTracer()
        Dim rpmIndex, loadIndex As Integer
        ' Clear the factor array
        Call clearLock()
        myFrmTracer.myGradient = gridGradient
        myFrmTracer.myGradientColor = gridGradientColor
        myFrmTracer.ShowDialog(Me)
        gridGradient = myFrmTracer.myGradient
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                FuelTracerColor = gridGradient.tracerColor
            Case IGNITION_ARRAY_INDEX
                IgnitionTracerColor = gridGradient.tracerColor
            Case DESIRED_LAMBDA_INDEX
                DesiredLambdaTracerColor = gridGradient.tracerColor
        End Select

        Call initGridColor()
        If gridGradient.tracerEnable And gridGradient.tracerType = TRACER_TYPE_DRIVE_2_TUNE Then
            For loadIndex = 0I To UBound(lambdaArrayCounts, 2)
                For rpmIndex = 0I To UBound(lambdaArrayCounts, 1)
                    If lambdaArrayCounts(rpmIndex, loadIndex) < gridGradient.numAverages Then
                        factorArray(rpmIndex, loadIndex) = FACTOR_ARRAY_AVERAGE_TOO_LOW
                    End If
                Next
            Next
        End If

        LoadData()
        ' After turning the tracer off, leftover marks and lambda data are cleared so no tracer
        ' colours remain.
        If gridGradient.tracerEnable = False Then
            Call clearTracer()
            Call clearGradient()
        End If
    End Sub

    ''' <summary>
    ''' Hidden item reached only through its Ctrl+R shortcut. It asks the main form to reboot the
    ''' unit.
    ''' </summary>
    Private Sub ToolStripMenuItem9_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem9.Click
        frmMain.reBootEcu()
    End Sub
End Class
