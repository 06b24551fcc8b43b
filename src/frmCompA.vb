''' <summary>
''' Edits a 4 by 8 ignition compensation table in degrees for one of two compensation sets, chosen
''' by the constructor argument (0 for air temperature, 1 for coolant temperature). Rows are load
''' breakpoints and columns are temperature breakpoints. SetupWindow builds every control once
''' through SetupFrame and then clears setupFlag. Until then, UpdateText, updateDataGridValues,
''' setupEnables and the checkbox handler do nothing. UpdateText copies engineData.comp(myIndex)
''' into the grids, converting ECU units to display units. Cell edits, smoothing and auto fill go
''' back through adjustCompArray or adjustCompXYArray, which convert to ECU units, store the value
''' and redisplay it, and each operation then sends the table once with frmEthernet.WriteCompA.
''' updateDataGridValues shows live status and calls compALookup, which marks the four cells around
''' the live temperature and load in red and places the blue cross that Grid_Paint draws.
''' </summary>
Public Class frmCompA

    ''' <summary>
    ''' Slot in saveWindow that holds this window's position, state and open flag. It is set only
    ''' for typeFlag 0 or 1; any other value leaves it at 0.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True from construction until SetupFrame has created the grids. Methods that touch the grids
    ''' test it and return early while it is True.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' The constructor's typeFlag. It selects the engineData.comp entry, the enable flag and the
    ''' sensor channel this form works on.
    ''' </summary>
    Private myIndex As Integer

    ''' <summary>
    ''' Three frames, indexes 0 to 2: frame 0 holds the table, frame 1 the load axis and frame 2 the
    ''' temperature axis.
    ''' </summary>
    Private frame(2) As MyFrameBox
    ''' <summary>
    ''' The compensation table. The DataGridView indexer is (column, row), but
    ''' engineData.comp(...).array is indexed (row, column).
    ''' </summary>
    Private WithEvents grid As MyOtherDataGridView
    Private WithEvents loadGrid As MyOtherDataGridView
    Private WithEvents tempGrid As MyOtherDataGridView
    Private compEnable As CheckBox

    ''' <summary>
    ''' Bounding rectangle of the current selection, shared by all three grids. The main-grid finder
    ''' sets all four fields, the load finder sets only the row fields and the temperature finder
    ''' sets only the column fields. Fields a finder does not set keep whatever the last finder
    ''' left.
    ''' </summary>
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer
    ''' <summary>
    ''' Which grid last received focus, one of the *_GRID constants. It is reset to NO_GRID on
    ''' activation, and the Smooth commands read it to decide what to act on.
    ''' </summary>
    Private gridWithFocus As Byte

    Private Const NO_GRID = 0
    Private Const MAIN_GRID = 1
    Private Const LOAD_GRID = 2
    Private Const TEMP_GRID = 3

    ''' <summary>
    ''' Row indexes into dataGrid. Column 0 holds the labels and column 1 holds the live values.
    ''' </summary>
    Private Const DATA_ROW_STATE = 0
    Private Const DATA_ROW_FACTOR = 1
    Private Const DATA_ROW_TEMP = 2
    Private Const DATA_ROW_LOAD = 3

    ''' <summary>
    ''' Read-only status panel of 4 rows by 2 columns, showing enable state, the live factor, the
    ''' temperature and the load.
    ''' </summary>
    Private dataGrid As statusGrid

    Private tempFormat As String
    Private loadFormat As String
    Private gridFormat As String

    ''' <summary>
    ''' Passed to adjustCompXYArray to choose the axis: True for the temperature axis, False for the
    ''' load axis.
    ''' </summary>
    Private Const TEMP_FLAG As Boolean = True
    Private Const LOAD_FLAG As Boolean = False

    Private axisBackColor As Color
    Private myColor As Color
    Private afFrame As MyFrameBox
    ''' <summary>
    ''' Auto fill controls. Index 0 is the Max box and the Load button; index 1 is the Min box and
    ''' the Temperature button. Each button's Tag carries its index.
    ''' </summary>
    Private afButton(2) As Button
    Private afLabel(2) As Label
    Private afText(2) As MyTextBox

    ''' <summary>
    ''' Column indexes (X, temperature) and row indexes (Y, load) of the table cells that bracket
    ''' the live reading, filled in by compALookup.
    ''' </summary>
    Private lookupX1 As Byte
    Private lookupX2 As Byte
    Private lookupY1 As Byte
    Private lookupY2 As Byte
    ''' <summary>
    ''' Live load and temperature converted to ECU units by compALookup, so they can be compared
    ''' with the stored axis breakpoints.
    ''' </summary>
    Private loadValue As Single
    Private tempValue As Single
    Private xValue As Single
    Private yValue As Single
    ''' <summary>
    ''' Centre of the cursor cross in grid client coordinates. A value of -10 places the whole cross
    ''' outside the visible area.
    ''' </summary>
    Private cursorDotX As Single
    Private cursorDotY As Single
    Private PenB2 As New Pen(Color.Blue, 2)
    ''' <summary>
    ''' Whether this compensation is enabled in engineData, refreshed by updateDataGridValues.
    ''' HighlightGrid and Grid_Paint do nothing while it is False.
    ''' </summary>
    Private myEnable As Boolean

    ''' <summary>
    ''' Records the compensation set, the saveWindow slot and the caption only. No controls exist
    ''' yet, so setupFlag stays True until SetupWindow runs SetupFrame.
    ''' </summary>
    Public Sub New(typeFlag As Byte)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        myIndex = typeFlag
        Select Case typeFlag
            Case 0
                windowNumber = 46
                Me.Text = "Air Temp Compensation - Ignition"
            Case 1
                windowNumber = 47
                Me.Text = "Coolant Temp Compensation - Ignition"
            Case Else
                Me.Text = "Unknow Comp Grid"
        End Select
        setupFlag = True

    End Sub
    ''' <summary>
    ''' Both known sets use the same marker colour and background; any other index falls back to
    ''' fixed colours. It runs before SetupFrame and resetColor so that myColor is set before any
    ''' cell is painted.
    ''' </summary>
    Public Sub setupColors()

        Select Case myIndex

            Case 0
                myColor = IgnitionArrayMarkerColor(0)
                Me.BackColor = IgnitionFormsBackGroundColor
            Case 1
                myColor = IgnitionArrayMarkerColor(0)
                Me.BackColor = IgnitionFormsBackGroundColor
            Case Else
                myColor = Color.Aquamarine
                Me.BackColor = SystemColors.Control
        End Select

        axisBackColor = Color.SkyBlue


    End Sub
    ''' <summary>
    ''' Publishes this window as focused through the shared windowWithFocus, using the same numbers
    ''' as windowNumber. It also clears gridWithFocus, so a smoothing command after re-activation
    ''' needs a grid to take focus first.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        Select Case myIndex
            Case 0
                windowWithFocus = 46
            Case 1
                windowWithFocus = 47
            Case Else
                MsgBox("unknown Case")
        End Select

        gridWithFocus = NO_GRID


    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate

        windowWithFocus = 0

    End Sub

    ''' <summary>
    ''' Only a user close clears the open flag; other close reasons leave it as it was. The window
    ''' state is always stored.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState

        ' With overrideDisposeFlag set, the close is cancelled and the form only hidden. The
        ' instance and its grids survive, so the next SetupWindow call takes the non-rebuilding
        ' branch.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Shows the window with its saved placement and a fixed 810 by 220 client size. The first call
    ''' builds the controls inside SuspendLayout/ResumeLayout; later calls only refresh the
    ''' captions, which depend on unit settings, and the values.
    ''' </summary>
    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True

        ' Saved position and size are applied only while the form is Normal, before the saved
        ' window state is restored over it.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New System.Drawing.Point(810, 220)
        End If

        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        setupColors()

        If setupFlag Then
            Me.SuspendLayout()

            SetupFrame()

            ' setupFlag must be cleared before UpdateText, because UpdateText and everything it
            ' calls return immediately while the flag is True.
            setupFlag = False
            UpdateText()
            Me.ResumeLayout()

        Else
            updateFrame()
            UpdateText()
        End If

        Me.Visible = True
        Debug.Print("frmCompA: setupWindow")

    End Sub
    ''' <summary>
    ''' Repaints every cell after a colour scheme change and needs SetupFrame to have run, since it
    ''' reads the grids directly. It ignores compEnable: only enableGrid applies DISABLE_COLOR, and
    ''' cells highlighted red by HighlightGrid are overwritten here too.
    ''' </summary>
    Public Sub resetColor()

        setupColors()

        Dim col As Integer
        Dim row As Integer

        For col = 0 To grid.ColumnCount - 1
            For row = 0 To grid.RowCount - 1
                grid(col, row).Style.BackColor = myColor
            Next
        Next

        'loadArray
        For col = 0 To loadGrid.ColumnCount - 1
            For row = 0 To loadGrid.RowCount - 1
                loadGrid(col, row).Style.BackColor = axisBackColor
            Next
        Next

        For col = 0 To tempGrid.ColumnCount - 1
            For row = 0 To tempGrid.RowCount - 1
                tempGrid(col, row).Style.BackColor = axisBackColor
            Next
        Next


    End Sub

    ''' <summary>
    ''' Bounds are stored only in the Normal state, so minimised or maximised bounds never replace
    ''' the restorable placement.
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
    ''' ResizeEnd fires after both a move and a resize, so the saved top and left stay current as
    ''' well as the size.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd

        SaveFormPosition()
        Me.Refresh()

    End Sub
    ''' <summary>
    ''' Creates and lays out all controls in code: the three grids in their frames, the enable
    ''' checkbox, the status grid and the auto fill box. It ends by setting the captions through
    ''' updateFrame. It must run only once per instance, because each call adds new controls and
    ''' handlers.
    ''' </summary>
    Private Sub SetupFrame()
        Dim col As Integer
        Dim row As Integer
        Dim rowHeight As Single
        Dim colWidth As Single
        Dim width As Single
        Dim height As Single

        Me.Font = New System.Drawing.Font("Arial", fontSize8,
                                          CType((FontStyle.Regular), System.Drawing.FontStyle))

        frame(0) = New MyFrameBox
        Me.Controls.Add(frame(0))

        frame(1) = New MyFrameBox
        Me.Controls.Add(frame(1))

        frame(2) = New MyFrameBox
        Me.Controls.Add(frame(2))


        grid = New MyOtherDataGridView
        frame(0).Controls.Add(grid)
        grid.RowCount = 4
        grid.ColumnCount = 8

        grid.RowHeadersVisible = False
        grid.ColumnHeadersVisible = False
        grid.Visible = True

        ' Example of the size: 8 columns of 50 pixels plus 8 pixels of border gives 408 pixels by
        ' four default row heights plus 8.
        rowHeight = grid.Rows(0).Height
        colWidth = 50
        grid.Size = New System.Drawing.Point(colWidth * 8 + 8, rowHeight * 4 + 8)

        For col = 0 To grid.ColumnCount - 1
            grid.Columns(col).Width = colWidth
            For row = 0 To grid.RowCount - 1
                grid(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                grid(col, row).Style.Format = "F0"
                grid(col, row).Style.BackColor = myColor

            Next
        Next


        'create the load Array grid
        Me.loadGrid = New MyOtherDataGridView
        frame(1).Controls.Add(loadGrid)

        ' One row per load breakpoint, beside the table's four rows. No scroll bars are needed
        ' because the size fits all rows.
        loadGrid.RowCount = 4
        loadGrid.ColumnCount = 1

        loadGrid.RowHeadersVisible = False
        loadGrid.ColumnHeadersVisible = False
        loadGrid.Visible = True
        loadGrid.ScrollBars = ScrollBars.None

        rowHeight = loadGrid.Rows(0).Height
        colWidth = 105
        loadGrid.Size = New System.Drawing.Point(colWidth + 5, rowHeight * 4 + 8)

        For col = 0 To loadGrid.ColumnCount - 1
            loadGrid.Columns(col).Width = colWidth
            For row = 0 To loadGrid.RowCount - 1
                loadGrid(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                loadGrid(col, row).Style.Format = "F0"
                loadGrid(col, row).Style.BackColor = myColor

            Next
        Next

        'create the temp Array grid
        Me.tempGrid = New MyOtherDataGridView
        frame(2).Controls.Add(tempGrid)

        ' One row of eight temperature breakpoints. It uses the same 50-pixel columns as the table
        ' and sits at the same offset in a frame with the same left edge, so each breakpoint lines
        ' up under its table column.
        tempGrid.RowCount = 1
        tempGrid.ColumnCount = 8

        tempGrid.RowHeadersVisible = False
        tempGrid.ColumnHeadersVisible = False
        tempGrid.Visible = True
        tempGrid.ScrollBars = ScrollBars.None

        rowHeight = loadGrid.Rows(0).Height
        colWidth = 50
        tempGrid.Size = New System.Drawing.Point(colWidth * 8 + 8, rowHeight + 8)

        For col = 0 To tempGrid.ColumnCount - 1
            tempGrid.Columns(col).Width = colWidth
            For row = 0 To tempGrid.RowCount - 1
                tempGrid(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                tempGrid(col, row).Style.Format = "F0"
                tempGrid(col, row).Style.BackColor = myColor

            Next
        Next

        compEnable = New CheckBox
        Me.Controls.Add(compEnable)
        compEnable.Text = "Enable"
        ' These controls are created at run time, so their events are wired with AddHandler. The
        ' table and axis edit events are wired through the WithEvents fields instead.
        AddHandler compEnable.CheckedChanged, AddressOf compEnableCheckChanged

        ' Each GotFocus handler records the active grid and clears the selection in the other two,
        ' so only one grid shows a selection that the Smooth commands can act on.
        AddHandler grid.GotFocus, AddressOf gridGotFocus
        AddHandler loadGrid.GotFocus, AddressOf loadGridGotFocus
        AddHandler tempGrid.GotFocus, AddressOf tempGridGotFocus

        ' Removes the default current-cell selection each new grid starts with.
        loadGrid.ClearSelection()
        tempGrid.ClearSelection()
        grid.ClearSelection()

        ' The grid is disabled so it only displays values, and its selection colours equal its
        ' normal colours so a selection is never visible.
        dataGrid = New statusGrid
        Me.Controls.Add(dataGrid)
        With dataGrid
            .RowCount = 4
            .ColumnCount = 2

            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False

            ' Example: four rows of 24 pixels plus 4 gives a height of 100; two columns of 100
            ' plus 1 each give a width of 202.
            height = 0
            For row = 0 To .RowCount - 1
                .Rows(row).Height = 24
                height = height + .Rows(row).Height
            Next
            height = height + 4
            .Columns(0).Width = 100
            .Columns(1).Width = 100

            width = 0
            For col = 0 To .ColumnCount - 1
                width = width + (.Columns(col).Width + 1)
            Next

            .ClearSelection()
            .Size = New System.Drawing.Point(width, height)
            For col = 0 To .ColumnCount - 1
                For row = 0 To .RowCount - 1
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(col, row).Style.Format = "F0"
                    .Item(col, row).Style.BackColor = Color.Blue
                    .Item(col, row).Style.ForeColor = Color.White
                    .Item(col, row).Style.Font = New System.Drawing.Font("Arial", fontSize10,
                                       CType((FontStyle.Regular), System.Drawing.FontStyle))
                    .Item(col, row).Style.SelectionBackColor = .Item(col, row).Style.BackColor
                    .Item(col, row).Style.SelectionForeColor = .Item(col, row).Style.ForeColor
                Next
            Next

        End With

        afFrame = New MyFrameBox
        Me.Controls.Add(afFrame)
        afFrame.Text = "Auto Fill"

        ' 0 To 2 - 1 runs for indexes 0 and 1 only.
        For ii As Integer = 0 To 2 - 1

            afButton(ii) = New Button
            afFrame.Controls.Add(afButton(ii))
            afButton(ii).AutoSize = True
            afButton(ii).Font = New System.Drawing.Font("Arial", fontSize8,
                                          CType((FontStyle.Regular), System.Drawing.FontStyle))
            afButton(ii).Tag = ii

            AddHandler afButton(ii).Click, AddressOf afbuttonClick

            afText(ii) = New MyTextBox
            afFrame.Controls.Add(afText(ii))
            afText(ii).Font = New System.Drawing.Font("Arial", fontSize8,
                                                    CType((FontStyle.Regular), System.Drawing.FontStyle))
            afText(ii).TextAlign = HorizontalAlignment.Center
            afText(ii).myMaxValue = 30000
            afText(ii).myMinValue = -30000

            afLabel(ii) = New Label
            afFrame.Controls.Add(afLabel(ii))
            afLabel(ii).AutoSize = True
            afLabel(ii).Font = New System.Drawing.Font("Arial", fontSize8,
                                                     CType((FontStyle.Regular), System.Drawing.FontStyle))

        Next

        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"
        afButton(0).Text = "Load"
        afButton(1).Text = "Temperature"

        afButton(0).Width = 40
        afButton(1).Width = 40

        afText(0).Width = 65
        afText(1).Width = 65
        afText(0).Text = "100.0"
        afText(1).Text = "0.0"

        afLabel(0).Location = New Point(10, 15)
        afLabel(1).Location = New Point(10, 40)
        afText(0).Location = New Point(60, 15 - LabelToTextBoxOffset)
        afText(1).Location = New Point(60, 40 - LabelToTextBoxOffset)

        ' Both buttons sit on the Max line: Load to the right of the Max box and Temperature to
        ' the right of Load.
        afButton(0).Location = New Point(afText(0).Right + 20, 20)
        afButton(1).Location = New Point(afButton(0).Right + 20, afButton(0).Top)


        compEnable.Location = New Point(10, 10)
        dataGrid.Location = New Point(10, compEnable.Bottom + 5)

        loadGrid.Location = New Point(10, 20)
        tempGrid.Location = New Point(10, 20)
        grid.Location = New Point(10, 20)

        ' The load frame starts 10 pixels right of the status grid and is 130 wide. The table
        ' frame starts 160 pixels right of the status grid, which leaves a 20-pixel gap after the
        ' load frame.
        frame(1).Location = New Point(dataGrid.Right + 10, 10)
        frame(0).Location = New Point(160 + dataGrid.Right, 10)
        frame(0).Size = New Point(grid.Width + 25, grid.Bottom + 10)
        frame(1).Size = New Point(130, frame(0).Height)

        ' The temperature frame has the same left edge and width as the table frame, so its
        ' columns align with the table.
        frame(2).Location = New Point(frame(0).Left, frame(0).Bottom + 10)
        frame(2).Size = New Point(frame(0).Width, tempGrid.Bottom + 10)

        ' The auto fill box goes under the status grid and spans from its left edge to the right
        ' edge of the load frame.
        afFrame.Location = New Point(10, dataGrid.Bottom + 10)
        afFrame.Size = New Point(frame(1).Right - dataGrid.Left, afText(1).Bottom + 10)

        updateFrame()

    End Sub
    ''' <summary>
    ''' Sets the frame captions and display formats from the load type and unit settings. If
    ''' loadType matches none of the three cases, the load caption and loadFormat keep their
    ''' previous values.
    ''' </summary>
    Public Sub updateFrame()

        Debug.Print("frmCompA: updateFrame")
        frame(0).Text = "Compensation Factor - Degrees (Positive Degrees Advance Timing)  "

        gridFormat = "F1"

        Select Case engineData.loadType

            Case LOAD_TYPE_TPS
                frame(1).Text = "Load - TPS (" & "%) "
                loadFormat = "F1"
            Case LOAD_TYPE_MAP
                If engineData.systemPressureType = 0 Then
                    frame(1).Text = "Load - MAP (" & "psi) "
                    loadFormat = "F1"
                Else
                    frame(1).Text = "Load - MAP (" & "kPa) "
                    loadFormat = "F1"
                End If
            Case LOAD_TYPE_MAF
                frame(1).Text = "Load - MAF (" & "g/rev) "
                loadFormat = "F1"
        End Select

        tempFormat = "F1"
        If engineData.systemTempType = 0 Then
            frame(2).Text = "Temperature (" & myDegChar & "F) "
        Else
            frame(2).Text = "Temperature (" & myDegChar & "C) "
        End If


    End Sub
    ''' <summary>
    ''' Refreshes the whole form from engineData.comp(myIndex). Table cells are converted to
    ''' degrees, load breakpoints with the converter for the current load type and temperature
    ''' breakpoints to temperature, all as strings formatted with the F1 formats. It then refreshes
    ''' the checkbox, the grid enables and the status panel.
    ''' </summary>
    Public Sub UpdateText()

        If Not setupFlag Then
            Debug.Print("frmCompA: updateText")

            For col = 0 To grid.ColumnCount - 1
                For row = 0 To grid.RowCount - 1

                    ' The stored array is (row, column) while the grid indexer is (column, row),
                    ' so the arguments are swapped here.
                    grid(col, row).Value = EcuUnitsToAngle(engineData.comp(myIndex).array(row, col)).ToString(gridFormat)
                Next
            Next

            For row = 0 To loadGrid.RowCount - 1

                Select Case engineData.loadType

                    Case LOAD_TYPE_TPS
                        loadGrid(0, row).Value = EcuUnitsToPercent(engineData.comp(myIndex).loadArray(row)).ToString(loadFormat)
                    Case LOAD_TYPE_MAP
                        loadGrid(0, row).Value = EcuUnitsToPressure(engineData.comp(myIndex).loadArray(row)).ToString(loadFormat)
                    Case LOAD_TYPE_MAF
                        loadGrid(0, row).Value = EcuUnitsToGramsPerRev(engineData.comp(myIndex).loadArray(row)).ToString(loadFormat)
                End Select

            Next
            For col = 0 To tempGrid.ColumnCount - 1
                tempGrid(col, 0).Value = EcuUnitsToTemperature(engineData.comp(myIndex).tempArray(col)).ToString(tempFormat)
            Next
            setupEnables()
            updateDataGridValues()
            updateDataGridText()
        End If
    End Sub
    ''' <summary>
    ''' Fixed captions for the status grid's label column.
    ''' </summary>
    Private Sub updateDataGridText()

        dataGrid(0, DATA_ROW_STATE).Value = "State"
        dataGrid(0, DATA_ROW_FACTOR).Value = "Factor"
        dataGrid(0, DATA_ROW_TEMP).Value = "Temperature"
        dataGrid(0, DATA_ROW_LOAD).Value = "Load"

    End Sub
    ''' <summary>
    ''' Updates the status column from live data, then runs the lookup that moves the highlight and
    ''' the cursor cross. Offline takes precedence over enabled and disabled.
    ''' </summary>
    Public Sub updateDataGridValues()

        If Not setupFlag Then
            myEnable = False
            Select Case myIndex
                Case 0
                    If engineData.ignitionCompAirEnable > 0 Then myEnable = True
                Case 1
                    If engineData.ignitionCompWaterEnable > 0 Then myEnable = True
            End Select

            Dim loadStr As String = ""
            Select Case engineData.loadType

                Case LOAD_TYPE_MAP
                    ' The live reading uses its own format and unit. For MAF or any other load
                    ' type loadStr stays empty, so the Load row shows nothing.
                    loadStr = Format(realTimeData.map.cal, realTimeData.map.format) & realTimeData.map.unit
                Case LOAD_TYPE_TPS
                    loadStr = Format(realTimeData.tps.cal, realTimeData.tps.format) & realTimeData.tps.unit

            End Select

            ' Every value row is set to "--" first, and then the state row is overwritten with the
            ' status word.
            If Not ecuOnline Then
                For row = 0 To dataGrid.RowCount - 1
                    dataGrid(1, row).Value = "--"
                Next
                dataGrid(1, 0).Value = "Offline"

            ElseIf myEnable Then
                dataGrid(1, 0).Value = "Enabled"
                dataGrid(1, DATA_ROW_LOAD).Value = loadStr
                Select Case myIndex
                    Case 0
                        ' The live factor arrives in tenths of a degree. For example, 25 is shown
                        ' as 2.5 followed by the degree character.
                        dataGrid(1, DATA_ROW_FACTOR).Value = (compFactors.airTempIgnitionComp / 10).ToString("F1") & myDegChar
                        dataGrid(1, DATA_ROW_TEMP).Value = realTimeData.air.cal.ToString(realTimeData.air.format) & realTimeData.air.unit

                    Case 1
                        dataGrid(1, DATA_ROW_FACTOR).Value = (compFactors.waterTempIgnitionComp / 10).ToString("F1") & myDegChar
                        dataGrid(1, DATA_ROW_TEMP).Value = realTimeData.water.cal.ToString(realTimeData.water.format) & realTimeData.water.unit
                End Select

            Else
                For row = 0 To dataGrid.RowCount - 1
                    dataGrid(1, row).Value = "--"
                Next
                dataGrid(1, 0).Value = "Disabled"

            End If

            ' The lookup always recomputes the bracketing indexes, but HighlightGrid returns early
            ' while offline or disabled, so nothing is painted in those states.
            compALookup()

        End If
    End Sub
    ''' <summary>
    ''' Ties the checkbox to the sensor configuration. A sensor channel of 0 forces the enable flag
    ''' in engineData to 0 and greys out the checkbox. No WriteCompA is sent from here.
    ''' </summary>
    Public Sub setupEnables()

        If Not setupFlag Then

            Select Case myIndex

                Case 0
                    If engineData.airTempSensorChannel = 0 Then
                        engineData.ignitionCompAirEnable = 0
                        compEnable.Enabled = False
                    Else
                        compEnable.Enabled = True
                    End If
                    If engineData.ignitionCompAirEnable = 0 Then
                        ' Setting Checked raises CheckedChanged. engineData already holds the
                        ' matching value, so compEnableCheckChanged finds no change and sends
                        ' nothing.
                        compEnable.Checked = False
                    Else
                        compEnable.Checked = True
                    End If

                Case 1
                    If engineData.waterTempSensorChannel = 0 Then
                        engineData.ignitionCompWaterEnable = 0
                        compEnable.Enabled = False
                    Else
                        compEnable.Enabled = True
                    End If
                    If engineData.ignitionCompWaterEnable = 0 Then
                        compEnable.Checked = False
                    Else
                        compEnable.Checked = True
                    End If
            End Select

            enableGrid()


        End If


    End Sub
    ''' <summary>
    ''' Maps the checkbox to 0 or 1. It stores and sends the value only when it differs from
    ''' engineData, and then refreshes the setup form's ignition enables if that form is visible.
    ''' enableGrid always runs afterwards so colours and edit access follow the checkbox.
    ''' </summary>
    Private Sub compEnableCheckChanged(ByVal sender As Object, e As EventArgs)

        If Not setupFlag Then
            Dim ee As Byte
            If compEnable.Checked Then
                ee = 1
            Else
                ee = 0
            End If

            Select Case myIndex

                Case 0
                    If engineData.ignitionCompAirEnable <> ee Then
                        engineData.ignitionCompAirEnable = ee
                        frmEthernet.WriteCompA(myIndex)
                    End If
                    If frmSetup.Visible Then frmSetup.setupIgnitionEnables()

                Case 1
                    If engineData.ignitionCompWaterEnable <> ee Then
                        engineData.ignitionCompWaterEnable = ee
                        frmEthernet.WriteCompA(myIndex)
                    End If
                    If frmSetup.Visible Then frmSetup.setupIgnitionEnables()

                Case Else
                    MsgBox("bad enable")
            End Select

            enableGrid()
        End If

    End Sub

    ''' <summary>
    ''' Table focus: clearing the axis selections keeps later selection scans limited to this grid.
    ''' </summary>
    Private Sub gridGotFocus(ByVal sender As Object, ByVal e As EventArgs)

        loadGrid.ClearSelection()
        tempGrid.ClearSelection()
        gridWithFocus = MAIN_GRID

    End Sub

    Private Sub loadGridGotFocus(ByVal sender As Object, ByVal e As EventArgs)

        grid.ClearSelection()
        tempGrid.ClearSelection()
        gridWithFocus = LOAD_GRID

    End Sub

    Private Sub tempGridGotFocus(ByVal sender As Object, ByVal e As EventArgs)

        loadGrid.ClearSelection()
        grid.ClearSelection()
        gridWithFocus = TEMP_GRID

    End Sub
    ''' <summary>
    ''' Captures the selection rectangle when editing starts, so that CellEndEdit can apply the
    ''' typed value to it.
    ''' </summary>
    Private Sub Grid_CellBeginEdit(ByVal sender As Object,
                                            ByVal e As DataGridViewCellCancelEventArgs) Handles grid.CellBeginEdit

        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegion()

    End Sub
    ''' <summary>
    ''' Applies the typed value to every cell in the selection's bounding rectangle, including
    ''' unselected cells inside it. For example, cells (row 0, column 0) and (row 2, column 3) cover
    ''' rows 0 to 2 and columns 0 to 3, which is 12 cells. An edit ended with Esc changes nothing.
    ''' </summary>
    Private Sub Grid_CellEndEdit(ByVal sender As Object,
                                          ByVal e As DataGridViewCellEventArgs) Handles grid.CellEndEdit

        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = myColor

        If Not (grid.myEscKeyPressedFlag) Then

            Dim value As Single
            Dim retValue As Single
            Dim row As Integer
            Dim col As Integer

            ' The cell value is converted to Single implicitly. Text that cannot be converted
            ' falls back to the edited cell's stored value, and that value is then written over
            ' the whole region.
            Try
                value = grid(e.ColumnIndex, e.RowIndex).Value
            Catch
                value = EcuUnitsToAngle(engineData.comp(myIndex).array(e.RowIndex, e.ColumnIndex))
            End Try

            For row = selectedRowMin To selectedRowMax
                For col = selectedColMin To selectedColMax

                    retValue = adjustCompArray(value, col, row)

                Next
            Next
            ' The table is sent once, after all cells in the region have been updated.
            frmEthernet.WriteCompA(myIndex)

        End If

    End Sub
    ''' <summary>
    ''' Clamps the value to ±20 degrees, converts it to ECU units, stores it at array(row, col) and
    ''' rewrites the cell from the stored units. The grid therefore shows what was actually kept: 25
    ''' is shown as 20.0 and -31.5 as -20.0. It returns the stored units. It sends nothing; callers
    ''' call WriteCompA.
    ''' </summary>
    Private Function adjustCompArray(value As Single, col As Integer, row As Integer) As Short

        Dim limit As Single = 20
        Dim temp As Short

        If value > limit Then value = limit
        If value < -limit Then value = -limit

        temp = AngleToEcuUnits(value)


        engineData.comp(myIndex).array(row, col) = temp

        grid(col, row).Value = EcuUnitsToAngle(temp).ToString(gridFormat)

        Return temp

    End Function
    ''' <summary>
    ''' Computes the bounding rectangle of all selected table cells. The first selected cell seeds
    ''' the minimums and maximums, and the rest widen them. With no selection it returns at once and
    ''' the previous bounds remain.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion()
        Dim ii As Integer
        Dim row As Integer
        Dim col As Integer

        Dim size As Integer = grid.GetCellCount(DataGridViewElementStates.Selected)

        If size = 0 Then
            Return
        End If

        selectedRowMax = grid.SelectedCells(0).RowIndex
        selectedRowMin = grid.SelectedCells(0).RowIndex
        selectedColMax = grid.SelectedCells(0).ColumnIndex
        selectedColMin = grid.SelectedCells(0).ColumnIndex

        If size >= 2 Then

            For ii = 1 To size - 1

                row = grid.SelectedCells(ii).RowIndex
                col = grid.SelectedCells(ii).ColumnIndex

                If selectedRowMax < row Then selectedRowMax = row
                If selectedRowMin > row Then selectedRowMin = row

                If selectedColMax < col Then selectedColMax = col
                If selectedColMin > col Then selectedColMin = col

            Next

        End If

    End Sub
    ''' <summary>
    ''' Load axis variant: only the row bounds are updated and the column bounds are left unchanged.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionX()

        Dim ii As Integer
        Dim row As Integer

        Dim size As Integer = loadGrid.GetCellCount(DataGridViewElementStates.Selected)

        If size = 0 Then
            Return
        End If

        selectedRowMax = loadGrid.SelectedCells(0).RowIndex
        selectedRowMin = loadGrid.SelectedCells(0).RowIndex

        If size >= 2 Then
            For ii = 1 To size - 1

                row = loadGrid.SelectedCells(ii).RowIndex
                If selectedRowMax < row Then selectedRowMax = row
                If selectedRowMin > row Then selectedRowMin = row
            Next
        End If

    End Sub
    ''' <summary>
    ''' Temperature axis variant: only the column bounds are updated and the row bounds are left
    ''' unchanged.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionY()

        Dim ii As Integer
        Dim col As Integer

        Dim size As Integer = tempGrid.GetCellCount(DataGridViewElementStates.Selected)

        If size = 0 Then
            Return
        End If

        selectedColMax = tempGrid.SelectedCells(0).ColumnIndex
        selectedColMin = tempGrid.SelectedCells(0).ColumnIndex

        If size >= 2 Then
            For ii = 1 To size - 1

                col = tempGrid.SelectedCells(ii).ColumnIndex
                If selectedColMax < col Then selectedColMax = col
                If selectedColMin > col Then selectedColMin = col
            Next
        End If

    End Sub
    ''' <summary>
    ''' Linear smoothing over the focused grid's selection. A single row or a single column is
    ''' interpolated between its end cells. For a rectangle, the top and bottom rows are smoothed
    ''' first, then each column between the new top and bottom values, so the corners define the
    ''' whole surface. For example, top corners 0 and 6 over columns 0 to 3 give 0, 2, 4, 6. Axis
    ''' grids are interpolated between their end breakpoints.
    ''' </summary>
    Public Sub Smooth()

        Select Case gridWithFocus

            Case NO_GRID
                MsgBox("No grid")

            Case MAIN_GRID
                FindMaxMinSelectedRegion()

                If selectedRowMax = selectedRowMin Then
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
                ElseIf selectedColMax = selectedColMin Then
                    SmoothCol(selectedColMax, selectedRowMin, selectedRowMax)
                Else

                    SmoothRow(selectedRowMin, selectedColMin, selectedColMax)
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)

                    ' With exactly two rows, every cell is already an end of a smoothed row, so
                    ' the column pass is needed only when rows lie between.
                    If (selectedRowMin + 1) < selectedRowMax Then
                        For col As Integer = selectedColMin To selectedColMax
                            SmoothCol(col, selectedRowMin, selectedRowMax)
                        Next
                    End If


                End If

                frmEthernet.WriteCompA(myIndex)

            Case LOAD_GRID
                FindMaxMinSelectedRegionX()
                SmoothLoad(selectedRowMin, selectedRowMax)
                frmEthernet.WriteCompA(myIndex)

            Case TEMP_GRID
                FindMaxMinSelectedRegionY()
                SmoothTemp(selectedColMin, selectedColMax)
                frmEthernet.WriteCompA(myIndex)

            Case Else
                MsgBox("Unknown ")
        End Select


    End Sub
    ''' <summary>
    ''' Smooths each selected table row on its own, between that row's first and last selected
    ''' columns. The axis cases behave as in Smooth.
    ''' </summary>
    Public Sub SmoothR()

        Select Case gridWithFocus

            Case NO_GRID
                MsgBox("No grid")

            Case MAIN_GRID
                FindMaxMinSelectedRegion()
                For row As Integer = selectedRowMin To selectedRowMax
                    SmoothRow(row, selectedColMin, selectedColMax)
                Next

                frmEthernet.WriteCompA(myIndex)

            Case LOAD_GRID
                FindMaxMinSelectedRegionX()
                SmoothLoad(selectedRowMin, selectedRowMax)
                frmEthernet.WriteCompA(myIndex)

            Case TEMP_GRID
                FindMaxMinSelectedRegionY()
                SmoothTemp(selectedColMin, selectedColMax)
                frmEthernet.WriteCompA(myIndex)

            Case Else
                MsgBox("Unknown ")
        End Select


    End Sub
    ''' <summary>
    ''' Smooths each selected table column on its own, between its top and bottom selected rows. The
    ''' axis cases behave as in Smooth.
    ''' </summary>
    Public Sub SmoothC()

        Select Case gridWithFocus

            Case NO_GRID
                MsgBox("No grid")

            Case MAIN_GRID
                FindMaxMinSelectedRegion()

                For col As Integer = selectedColMin To selectedColMax
                    SmoothCol(col, selectedRowMin, selectedRowMax)
                Next

                frmEthernet.WriteCompA(myIndex)

            Case LOAD_GRID
                FindMaxMinSelectedRegionX()
                SmoothLoad(selectedRowMin, selectedRowMax)
                frmEthernet.WriteCompA(myIndex)

            Case TEMP_GRID
                FindMaxMinSelectedRegionY()
                SmoothTemp(selectedColMin, selectedColMax)
                frmEthernet.WriteCompA(myIndex)

            Case Else
                MsgBox("Unknown ")
        End Select


    End Sub
    ''' <summary>
    ''' Reads the end values from the displayed cells, which are already rounded, and writes evenly
    ''' spaced values through adjustCompArray, so results are clamped and quantised. Example: rows 0
    ''' to 3 with ends 2.0 and 8.0 give an increment of 2, so the rows become 2, 4, 6, 8. A single
    ''' row returns without changes.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, rowMin As Integer, rowMax As Integer)

        Dim numRows As Integer = rowMax - rowMin
        Dim row As Integer
        Dim value As Single

        If numRows = 0 Then
            Return
        End If

        Dim max As Single = grid(col, rowMax).Value
        Dim min As Single = grid(col, rowMin).Value
        Dim inc As Single = (max - min) / numRows

        For row = rowMin To rowMax

            value = min + inc * (row - rowMin)
            adjustCompArray(value, col, row)
        Next


    End Sub
    ''' <summary>
    ''' Same interpolation along a row, between the cells in colMin and colMax.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, colMin As Integer, colMax As Integer)

        Dim numCols As Integer = colMax - colMin
        Dim col As Integer
        Dim value As Single

        If numCols = 0 Then
            Return
        End If

        Dim max As Single = grid(colMax, row).Value
        Dim min As Single = grid(colMin, row).Value
        Dim inc As Single = (max - min) / numCols

        For col = colMin To colMax

            value = min + inc * (col - colMin)
            adjustCompArray(value, col, row)

        Next


    End Sub
    ''' <summary>
    ''' Interpolates the load breakpoints between the selected end rows. Each point goes through the
    ''' order check in adjustCompXYArray, against its already rewritten predecessor and its not yet
    ''' rewritten successor. A point that fails keeps its old value and raises a message.
    ''' </summary>
    Private Sub SmoothLoad(ByVal rowMin As Integer, rowMax As Integer)

        Dim numRows As Integer = rowMax - rowMin
        Dim row As Integer
        Dim value As Single

        If numRows = 0 Then
            Return
        End If

        Dim max As Single = loadGrid(0, rowMax).Value
        Dim min As Single = loadGrid(0, rowMin).Value
        Dim inc As Single = (max - min) / numRows

        For row = rowMin To rowMax

            value = min + inc * (row - rowMin)
            adjustCompXYArray(value, row, LOAD_FLAG)
        Next

    End Sub
    ''' <summary>
    ''' Interpolates the temperature breakpoints between the selected end columns, with the same
    ''' per-point order check as the load axis.
    ''' </summary>
    Private Sub SmoothTemp(ByVal colMin As Integer, colMax As Integer)

        Dim numCols As Integer = colMax - colMin
        Dim col As Integer
        Dim value As Single

        If numCols = 0 Then
            Return
        End If

        Dim max As Single = tempGrid(colMax, 0).Value
        Dim min As Single = tempGrid(colMin, 0).Value
        Dim inc As Single = (max - min) / numCols

        For col = colMin To colMax

            value = min + inc * (col - colMin)
            adjustCompXYArray(value, col, TEMP_FLAG)

        Next

    End Sub
    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub
    ''' <summary>
    ''' Captures the selected load rows at the start of the edit.
    ''' </summary>
    Private Sub xGrid_CellBeginEdit(ByVal sender As System.Object,
                                            ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles loadGrid.CellBeginEdit


        loadGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegionX()


    End Sub
    ''' <summary>
    ''' Writes the typed load value to every selected row through the order check. Because the check
    ''' is strict, a second row receiving the same value fails against its neighbour and is reverted
    ''' with a message.
    ''' </summary>
    Private Sub xGrid_CellEndEdit(ByVal sender As System.Object,
                                                    ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles loadGrid.CellEndEdit

        loadGrid(0, e.RowIndex).Style.BackColor = axisBackColor

        If Not (loadGrid.myEscKeyPressedFlag) Then

            Dim row As Integer
            Dim value As Single

            ' Non-numeric input falls back to the stored breakpoint in display units. If the load
            ' type matches none of the cases, value stays 0.
            Try
                value = loadGrid(0, e.RowIndex).Value
            Catch
                Select Case engineData.loadType
                    Case LOAD_TYPE_TPS
                        value = EcuUnitsToPercent(engineData.comp(myIndex).loadArray(e.RowIndex))
                    Case LOAD_TYPE_MAP
                        value = EcuUnitsToPressure(engineData.comp(myIndex).loadArray(e.RowIndex))
                    Case LOAD_TYPE_MAF
                        value = EcuUnitsToGramsPerRev(engineData.comp(myIndex).loadArray(e.RowIndex))
                End Select
            End Try

            For row = selectedRowMin To selectedRowMax
                adjustCompXYArray(value, row, LOAD_FLAG)
            Next
            frmEthernet.WriteCompA(myIndex)

        End If

    End Sub
    ''' <summary>
    ''' Captures the selected temperature columns at the start of the edit.
    ''' </summary>
    Private Sub yGrid_CellBeginEdit(ByVal sender As System.Object,
                                           ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles tempGrid.CellBeginEdit


        tempGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegionY()

    End Sub
    ''' <summary>
    ''' Same as the load edit, for the temperature axis. The typed value goes to each selected
    ''' column through the increasing-order check.
    ''' </summary>
    Private Sub yGrid_CellEndEdit(ByVal sender As System.Object,
                                         ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles tempGrid.CellEndEdit

        tempGrid(e.ColumnIndex, 0).Style.BackColor = axisBackColor

        If Not (tempGrid.myEscKeyPressedFlag) Then


            Dim col As Integer
            Dim value As Single

            Try
                value = tempGrid(e.ColumnIndex, 0).Value
            Catch
                value = EcuUnitsToTemperature(engineData.comp(myIndex).tempArray(e.ColumnIndex))
            End Try

            For col = selectedColMin To selectedColMax
                adjustCompXYArray(value, col, TEMP_FLAG)
            Next
            frmEthernet.WriteCompA(myIndex)

        End If

    End Sub
    ''' <summary>
    ''' Converts a breakpoint to ECU units for its axis and stores it only if it keeps the axis
    ''' strictly ordered. Temperatures must increase left to right; loads must decrease from row 0
    ''' downward. doNotCheckFlag skips the test. The cell is always rewritten from the stored value,
    ''' so a rejected entry visibly reverts. It sends nothing to the ECU itself.
    ''' </summary>
    Private Sub adjustCompXYArray(value As Single, index As Integer, flag As Boolean, Optional doNotCheckFlag As Boolean = False)

        Dim temp As Short


        If flag Then
            temp = TemperatureToEcuUnits(value)
        Else

            Select Case engineData.loadType

                Case LOAD_TYPE_TPS
                    temp = PercentToEcuUnits(value)
                Case LOAD_TYPE_MAP
                    temp = PressureToEcuUnits(value)
                Case LOAD_TYPE_MAF
                    temp = GramsPerRevToEcuUnits(value)
            End Select

        End If

        Dim tempFlag As Boolean = False
        With engineData.comp(myIndex)
            If flag Then
                ' The last index of the axis. Each end breakpoint is compared only with its single
                ' neighbour.
                Dim max As Byte = UBound(.tempArray)
                If index = 0 Then
                    If temp < .tempArray(1) Then tempFlag = True
                ElseIf index = max Then
                    If temp > .tempArray(max - 1) Then tempFlag = True
                Else
                    ' The neighbours are compared in ECU units. Example: with neighbours 40 and
                    ' 80, a new value of 60 is kept, while 40 or 90 is rejected.
                    If (temp > .tempArray(index - 1)) And (temp < .tempArray(index + 1)) Then tempFlag = True
                End If

                If doNotCheckFlag Then tempFlag = True
                If tempFlag Then
                    .tempArray(index) = temp
                    tempGrid(index, 0).Value = EcuUnitsToTemperature(engineData.comp(myIndex).tempArray(index)).ToString(tempFormat)
                Else
                    frmMain.myMsgBox("Temp axis must be increasing", myMsgBoxType.Ok, False)
                    tempGrid(index, 0).Value = EcuUnitsToTemperature(engineData.comp(myIndex).tempArray(index)).ToString(tempFormat)
                End If

            Else

                Dim max As Byte = UBound(.loadArray)
                If index = 0 Then
                    ' Load row 0 holds the largest load, so it must exceed row 1. The last row
                    ' must be below the one before it, and middle rows must lie strictly between
                    ' their neighbours.
                    If temp > .loadArray(1) Then tempFlag = True
                ElseIf index = max Then
                    If temp < .loadArray(max - 1) Then tempFlag = True
                Else
                    If (temp < .loadArray(index - 1)) And (temp > .loadArray(index + 1)) Then tempFlag = True
                End If

                If doNotCheckFlag Then tempFlag = True
                If tempFlag Then
                    .loadArray(index) = temp

                    Select Case engineData.loadType

                        Case LOAD_TYPE_TPS
                            loadGrid(0, index).Value = EcuUnitsToPercent(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)
                        Case LOAD_TYPE_MAP
                            loadGrid(0, index).Value = EcuUnitsToPressure(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)
                        Case LOAD_TYPE_MAF
                            loadGrid(0, index).Value = EcuUnitsToGramsPerRev(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)
                    End Select

                Else
                    frmMain.myMsgBox("load axis must be decreasing", myMsgBoxType.Ok, False)

                    Select Case engineData.loadType

                        Case LOAD_TYPE_TPS
                            loadGrid(0, index).Value = EcuUnitsToPercent(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)
                        Case LOAD_TYPE_MAP
                            loadGrid(0, index).Value = EcuUnitsToPressure(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)
                        Case LOAD_TYPE_MAF
                            loadGrid(0, index).Value = EcuUnitsToGramsPerRev(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)
                    End Select

                End If
            End If

        End With

    End Sub
    ''' <summary>
    ''' The checkbox drives both edit access and colour for all three grids. Repainting every cell
    ''' also removes the red lookup marks, which the next compALookup paints again.
    ''' </summary>
    Private Sub enableGrid()

        Dim color1 As Color
        Dim color2 As Color
        Dim flag As Boolean

        If compEnable.Checked Then
            color1 = myColor
            color2 = axisBackColor
            flag = True
        Else
            color1 = DISABLE_COLOR
            color2 = DISABLE_COLOR
            flag = False
        End If

        With grid
            .Enabled = flag
            For col = 0 To .ColumnCount - 1
                For row = 0 To .RowCount - 1
                    .Item(col, row).Style.BackColor = color1
                Next
            Next
        End With

        With loadGrid
            .Enabled = flag
            For col = 0 To .ColumnCount - 1
                For row = 0 To .RowCount - 1
                    .Item(col, row).Style.BackColor = color2
                Next
            Next
        End With

        With tempGrid
            .Enabled = flag
            For col = 0 To .ColumnCount - 1
                For row = 0 To .RowCount - 1
                    .Item(col, row).Style.BackColor = color2
                Next
            Next
        End With

    End Sub

    Private Sub menuSmoothR_Click(sender As Object, e As EventArgs) Handles menuSmoothR.Click
        SmoothR()
    End Sub

    Private Sub menuSmoothC_Click(sender As Object, e As EventArgs) Handles menuSmoothC.Click
        SmoothC()
    End Sub

    ''' <summary>
    ''' Auto fill for an axis from the Min and Max boxes; the button's Tag picks the axis. Load (Tag
    ''' 0) fills rows 0 to 3 from max down to min, so max 100 and min 0 give 100, 66.7, 33.3, 0.
    ''' Temperature fills columns 0 to 7 from min up, so min 0 and max 70 give 0, 10, 20 up to 70.
    ''' </summary>
    Private Sub afbuttonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim ii As Integer = sender.Tag
        Dim index As Integer
        Dim min As Single
        Dim max As Single
        Dim value As Single
        Dim inc As Single
        Dim num As Integer

        min = System.Convert.ToSingle(afText(1).SingleValue)
        max = System.Convert.ToSingle(afText(0).SingleValue)

        ' An empty or inverted range is refused with no changes made.
        If min >= max Then
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok, False)
            Return

        End If

        Select Case ii
            Case 0
                num = 3
                value = min
                inc = (value - max) / (num)

                For index = 0 To 3
                    value = max + inc * index
                    ' The order check is skipped because rows are written one at a time against
                    ' old neighbours, which could reject points of a valid new ramp.
                    adjustCompXYArray(value, index, LOAD_FLAG, True)
                Next
            Case Else
                num = 7
                value = min
                inc = (max - value) / (num)

                For index = 0 To 7
                    value = min + inc * index
                    adjustCompXYArray(value, index, TEMP_FLAG, True)
                Next
        End Select

        ' Refreshes every grid from engineData and then sends the table once.
        UpdateText()
        frmEthernet.WriteCompA(myIndex)

    End Sub
    ''' <summary>
    ''' Locates the live reading in the table. The previous four cells are restored to the
    ''' background colour first, then the bracketing indexes are found and painted red. The load
    ''' axis decreases, so Y1 is the last row whose breakpoint exceeds the load. The temperature
    ''' axis increases, so X1 is the last column below the temperature. In each case the second
    ''' index is the next one, capped at the last.
    ''' </summary>
    Private Sub compALookup()

        Dim maxLoad As Byte = 3
        Dim maxTemp As Byte = 7

        ' This must run while the old indexes are still set, so the previously marked cells are
        ' the ones restored.
        HighlightGrid(True)

        lookupX1 = 0
        lookupX2 = 0
        lookupY1 = 0
        lookupY2 = 0

        ' For any other index tempValue keeps its previous value; likewise loadValue for load
        ' types other than MAP and TPS.
        Select Case myIndex
            Case 0
                tempValue = TemperatureToEcuUnits(realTimeData.air.cal)
            Case 1
                tempValue = TemperatureToEcuUnits(realTimeData.water.cal)
        End Select

        Select Case engineData.loadType

            Case LOAD_TYPE_MAP
                loadValue = PressureToEcuUnits(realTimeData.map.cal)
            Case LOAD_TYPE_TPS
                loadValue = realTimeData.tps.cal * 10
        End Select

        ' Example: loads of 100, 75, 50, 25 units and a live value of 60 give rows 1 and 2. A
        ' value above every breakpoint gives 0 and 0; one below every breakpoint gives 3 and 4,
        ' capped to 3.
        For ii As Integer = 0 To maxLoad

            If loadValue < engineData.comp(myIndex).loadArray(ii) Then
                lookupY1 = ii
                lookupY2 = ii + 1
            End If

        Next
        If lookupY2 > maxLoad Then lookupY2 = maxLoad

        ' Example: temperatures 0, 10, up to 70 and a live value of 35 give columns 3 and 4. A
        ' value at or below the first breakpoint leaves both indexes at 0.
        For jj As Integer = 0 To maxTemp

            If tempValue > engineData.comp(myIndex).tempArray(jj) Then
                lookupX1 = jj
                lookupX2 = jj + 1
            End If

        Next
        If lookupX2 > maxTemp Then lookupX2 = maxTemp

        HighlightGrid(False)


    End Sub
    ''' <summary>
    ''' Paints the four bracketing cells: True paints them in the normal colour and False in red. It
    ''' also recomputes the cursor cross position. It does nothing while offline or disabled.
    ''' </summary>
    Private Sub HighlightGrid(backGroundFlag As Boolean)

        If Not ecuOnline Then Exit Sub
        If Not myEnable Then Exit Sub

        Me.SuspendLayout()

        ' This local shadows the field, so the field is reached as Me.myColor.
        Dim myColor As Color
        If backGroundFlag Then
            myColor = Me.myColor
        Else
            myColor = Color.Red
        End If

        grid(lookupX1, lookupY1).Style.BackColor = myColor
        grid(lookupX1, lookupY2).Style.BackColor = myColor
        grid(lookupX2, lookupY1).Style.BackColor = myColor
        grid(lookupX2, lookupY2).Style.BackColor = myColor

        updateCursorDot()

        Me.ResumeLayout()


    End Sub
    ''' <summary>
    ''' Places the cross by interpolating between cell centres. The base point is the centre of
    ''' column lookupX1 and row lookupY1 + 1, taken from the display rectangle of cell (lookupX1 +
    ''' 1, lookupY1 + 1). When that cell lies past the last column or row, the last one is used and
    ''' the offsets are adjusted so the base point is the same.
    ''' </summary>
    Private Sub updateCursorDot()

        Dim rect As System.Drawing.Rectangle
        Dim col1 As Byte
        Dim row1 As Byte
        Dim colWidth As Single
        Dim rowHeight As Single
        Dim x As Single
        Dim y As Single
        Dim xx As Single
        Dim x1 As Single
        Dim x2 As Single
        Dim x1x2 As Single
        Dim yy As Single
        Dim y1 As Single
        Dim y2 As Single
        Dim y1y2 As Single

        col1 = lookupX1 + 1
        row1 = lookupY1 + 1

        colWidth = grid.Columns(2).Width
        rowHeight = grid.Rows(2).Height

        x = grid.RowHeadersWidth + colWidth * col1
        y = grid.ColumnHeadersHeight + rowHeight * row1

        If (col1 < grid.ColumnCount) And (row1 < grid.RowCount) Then
            rect = grid.GetCellDisplayRectangle(col1, row1, True)
            ' The right edge minus 1.5 column widths is the centre of the column to the left,
            ' which is lookupX1. The bottom edge minus half a row is the centre of row lookupY1 +
            ' 1.
            x = rect.Left + rect.Width - 3 * colWidth / 2
            y = rect.Top + rect.Height - rowHeight / 2

        ElseIf (col1 >= grid.ColumnCount) And (row1 < grid.RowCount) Then
            rect = grid.GetCellDisplayRectangle(col1 - 1, row1, True)
            x = rect.Left + rect.Width - 1 * colWidth / 2
            y = rect.Top + rect.Height - rowHeight / 2

        ElseIf (col1 < grid.ColumnCount) And (row1 >= grid.RowCount) Then
            rect = grid.GetCellDisplayRectangle(col1, row1 - 1, True)
            x = rect.Left + rect.Width - 3 * colWidth / 2
            y = rect.Top + rect.Height + rowHeight / 2

        Else
            rect = grid.GetCellDisplayRectangle(col1 - 1, row1 - 1, True)
            x = rect.Left + rect.Width - 1 * colWidth / 2
            y = rect.Top + rect.Height + rowHeight / 2

        End If

        '-------------------------------------------------------------------
        'Column
        '-------------------------------------------------------------------
        xx = tempValue
        x1 = engineData.comp(myIndex).tempArray(lookupX1)
        x2 = engineData.comp(myIndex).tempArray(lookupX2)
        ' Example: breakpoints of 30 and 40 with a live value of 35 move the cross half a column
        ' right, between the two centres. Equal breakpoints, which occur when the index was capped
        ' at an end, add no offset.
        If x1 = x2 Then
            x1x2 = 0
        Else
            x1x2 = (xx - x1) / (x2 - x1) * colWidth

            ' GetCellDisplayRectangle returns an empty rectangle for a cell that is not displayed.
            ' This pins x to 5, and the rect.X check further on then moves the cross off-grid.
            If rect.X = 0 Then
                x1x2 = -x + 5
            End If

        End If

        x = x + x1x2

        '--------------------------------------------------------------------------
        'Rows Y
        '-------------------------------------------------------------------------
        yy = loadValue
        ' y2 is the larger upper-row load and y1 the lower-row load. An offset of 0 means the
        ' cross sits on row lookupY2's centre, and -rowHeight means row lookupY1's centre.
        ' Example: 75 above, 50 below and a live value of 60 give -0.4 of a row, which is 40% of
        ' the way up from the lower row.
        y2 = engineData.comp(myIndex).loadArray(lookupY1)
        y1 = engineData.comp(myIndex).loadArray(lookupY2)

        If y1 = y2 Then
            y1y2 = -rowHeight
        Else
            y1y2 = -(yy - y1) / (y2 - y1) * rowHeight
        End If

        y = y + y1y2

        ' When the rectangle starts within 2 pixels of the grid edge, or is empty, the cross is
        ' parked at -10 so Grid_Paint draws it outside the visible area.
        If rect.X() < 2 Then
            cursorDotX = -10
        Else
            cursorDotX = x
        End If
        If rect.Y() < 2 Then
            cursorDotY = -10
        Else
            cursorDotY = y
        End If

    End Sub

    ''' <summary>
    ''' Draws the cursor as a blue X, 10 pixels across, centred on the point computed by
    ''' updateCursorDot. It draws nothing while offline or disabled.
    ''' </summary>
    Private Sub Grid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles grid.Paint

        If Not ecuOnline Then Exit Sub
        If Not myEnable Then Exit Sub

        Dim dotSize As Single = 5

        e.Graphics.DrawLine(PenB2, cursorDotX - dotSize,
                            cursorDotY - dotSize, cursorDotX + dotSize,
                            cursorDotY + dotSize)
        e.Graphics.DrawLine(PenB2, cursorDotX - dotSize,
                            cursorDotY + dotSize, cursorDotX + dotSize,
                            cursorDotY - dotSize)

    End Sub

End Class
