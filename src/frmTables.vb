''' <summary>
''' Lets the user edit the RPM and load breakpoint axes of the ignition tables in two one-row grids,
''' then resamples both ignition tables onto the new axes. On load the global axes are copied into
''' the rpmArrayNew and loadArrayNew working arrays, and SetupWindow snapshots them, together with
''' both ignition tables, into the Old arrays. Cell edits, auto-fill, add/multiply and smoothing all
''' pass through AdjustRpm or AdjustLoad, which clamp, check ordering, store and redisplay each
''' value and set needToChangeTablesFlag. Applying copies the new axes to frmGlobal.arrayData, sends
''' them through frmEthernet, and interpolates each ignition table from the snapshot before writing
''' it back.
''' </summary>
Public Class frmTables

    ''' <summary>
    ''' Index of this window's entry in frmGlobal.saveWindow, where its position, size, state and
    ''' open flag are kept; it is also the value reported as the window with focus.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' Stays True from construction until SetupWindow runs, so resize and focus handlers do nothing
    ''' while the controls are still being built.
    ''' </summary>
    Private setupFlag As Boolean = True

    ''' <summary>
    ''' Only elements 0 (the load axis grid) and 1 (the RPM axis grid) are created; each grid's Tag
    ''' holds that index, so handlers can tell which axis an event belongs to.
    ''' </summary>
    Dim Grid(2) As MyOtherDataGridView
    Dim GridLabel(2) As Label

    ''' <summary>
    ''' Column range of the current selection, filled by FindMaxMinSelectedRegion and read right
    ''' afterwards by the edit, modify and smooth routines; if nothing is selected the previous
    ''' range stays.
    ''' </summary>
    Dim selectedColMax, selectedColMin As Integer
    ''' <summary>
    ''' Set by GridFocus and used by the public ModifyGrid and Smooth entry points to pick the grid
    ''' they act on.
    ''' </summary>
    Dim gridWithFocus As Integer

    ''' <summary>
    ''' Frame 0 holds the RPM auto-fill controls and frame 1 the load auto-fill controls; frameText
    ''' 0 and 1 are RPM min and max, 2 and 3 are load min and max.
    ''' </summary>
    Dim frameBox(2) As MyFrameBox
    Dim frameLabel(4) As Label
    Dim frameText(4) As MyTextBox
    Dim RpmButton, LoadButton As Button

    Dim myButton(1) As Button

    ''' <summary>
    ''' Both hold the upper bound of their axis array, set in setupLoadMaxMin, and serve as the
    ''' number of steps an auto-fill divides the min to max span into.
    ''' </summary>
    Private rpmIndex, loadIndex As Integer
    ''' <summary>
    ''' The Old arrays are the snapshot taken when the window opens, while the New arrays are the
    ''' working copy that every edit changes; the load axis has 26 points and the RPM axis 25.
    ''' </summary>
    Dim loadArrayOld(25) As Single
    Dim rpmArrayOld(24) As Single
    Dim loadArrayNew(25) As Single
    Dim rpmArrayNew(24) As Single

    Dim fuelAngleOld(24, 25) As Single

    ''' <summary>
    ''' Table snapshots indexed as (rpm index, load index) with load ascending, matching the Old
    ''' axis arrays so that interp can look up values on the original grid.
    ''' </summary>
    Dim fuelArrayPrimaryOld(24, 25) As Single
    Dim ignitionArrayPrimaryOld(24, 25) As Single
    Dim desiredArrayPrimaryOld(24, 25) As Single

    Dim fuelArraySecondaryOld(24, 25) As Single
    Dim ignitionArraySecondaryOld(24, 25) As Single
    Dim desiredArraySecondaryOld(24, 25) As Single

    ''' <summary>
    ''' Table identifiers used both as the Tag of each fix-table button and as the selector passed
    ''' to reSample.
    ''' </summary>
    Const FIX_TABLE_INDEX_FUEL_PRIMARY = 0
    Const FIX_TABLE_INDEX_FUEL_SECONDARY = 1
    Const FIX_TABLE_INDEX_IGNITION_PRIMARY = 2
    Const FIX_TABLE_INDEX_IGNITION_SECONDARY = 3
    Const FIX_TABLE_INDEX_TARGET_LAMBDA_PRIMARY = 4
    Const FIX_TABLE_INDEX_TARGET_LAMBDA_SECONDARY = 5
    Const FIX_TABLE_INDEX_FUEL_ANGLE = 6
    Dim fixTableButton(5) As Button
    Dim fixTableFrame As MyFrameBox
    ''' <summary>
    ''' Set by any change to an axis and checked by the apply button, so tables are resampled only
    ''' when an axis was really edited.
    ''' </summary>
    Dim needToChangeTablesFlag As Boolean

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetupFrame()
        Me.Text = "Table Setup"
        Me.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        windowNumber = 15
    End Sub


    Private Sub frmActivated(sender As Object, e As System.EventArgs) Handles Me.Activated
        ' Publishes this window as the one with focus so the main form routes its add, multiply
        ' and smooth commands here.
        frmGlobal.windowWithFocus = 15
        frmMain.SetupAddMultSmooth(15)
    End Sub
    Private Sub frmDeactivate(sender As Object, e As System.EventArgs) Handles Me.Deactivate
        ' The position is saved while the window is still in its current state, before focus
        ' reporting is cleared.
        SaveFormPosition()
        frmGlobal.windowWithFocus = 0
        frmMain.SetupAddMultSmooth(0)
    End Sub


    Private Sub frmFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        'This form can actually be closed so must handle that case
        'So sub main and variables need to handle case the form has been destroyed
        '1. Setting where the form can "control" the main application when it has been closed but still exists
        If e.CloseReason = CloseReason.UserClosing Then
            'User has closed the form. Let's assume he doesn't want to see it so make sure polling stops
            'This will cascade to the disable toolstrip at the parent form
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        ' The window state is recorded for every close reason, including the non-user closes that
        ' are hidden rather than closed below.
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState

        'If frmGlobal.OverrideDisposeFlag is set, then the Exit was from either frmMain closing
        'Or from a Shutdown. In this case, frmMain has set the OverrideDispose = True
        'Make sure the window disappears quickly...
        ' Shown modally, the close must go through: Mono ends ShowDialog only on a real close, not
        ' when the dialog is merely hidden.
        If frmGlobal.overrideDisposeFlag = True And Not Me.Modal Then
            ' Cancelling keeps this form instance and its working arrays alive; it is only hidden,
            ' and setting Visible again shows it.
            e.Cancel = True
            'The window isn't disposed if we reach here so really there shouldn't be any need to be clean shutdown of threads
            'But just a backup, they should terminate when polling stops.
            Me.Visible = False
        End If

    End Sub

    Sub SetupWindow()

        ' Marks the window open before restoring geometry, so the saved entry reflects that the
        ' form is showing.
        frmGlobal.saveWindow(windowNumber).open = True
        'Test for normal window operations and set state - Positions and width as set in Windows for that state
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.Width = frmGlobal.saveWindow(windowNumber).width
            Me.Height = frmGlobal.saveWindow(windowNumber).height
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        ' Cleared before LoadData and MoveGridFrame, because MoveGridFrame lays out the grids only
        ' when this flag is False.
        setupFlag = False

        For index = 0 To 1

            LoadData(index)

        Next


        Dim visibleFlag As Boolean
        ' When loadType is 0 the load grid, its label and the load auto-fill frame are hidden, and
        ' MoveGridFrame then places only the RPM grid at the top.
        If frmGlobal.engineData.loadType = 0 Then
            visibleFlag = False
        Else
            visibleFlag = True
        End If
        Grid(0).Visible = visibleFlag
        GridLabel(0).Visible = visibleFlag
        frameBox(1).Visible = visibleFlag

        MoveGridFrame()

        Me.Visible = True

        ' The snapshot is taken last, after the Load handler has copied the global axes, so the
        ' Old arrays hold the axes and tables exactly as they were when the window opened.
        setupReSample()

    End Sub
    Sub SaveFormPosition()
        'Do a nothing test so that if required we may need to capture the state
        'if NOT in "NORMAL" we do nothing just save the state
        'if in normal state then save the top, left, width and visible flag
        If Me.WindowState = FormWindowState.Normal Then
            ' Only normal-state geometry is stored, so a maximized or minimized window does not
            ' overwrite the restore size.
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frmTables_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim count As Integer
        ' The copy is bounded by the global arrays, which therefore must not be longer than the 25
        ' RPM and 26 load entries held here.
        For count = 0 To UBound(frmGlobal.arrayData.rpmArray)
            rpmArrayNew(count) = frmGlobal.arrayData.rpmArray(count)
        Next

        For count = 0 To UBound(frmGlobal.arrayData.loadArray)
            loadArrayNew(count) = frmGlobal.arrayData.loadArray(count)
        Next

        SetupWindow()

        ' The window starts with no pending change, so closing with apply does nothing until an
        ' axis is edited.
        needToChangeTablesFlag = False
    End Sub

    Private Sub frmAnalog_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        ' Resize can fire while the form is still being built; the guard keeps layout from running
        ' before SetupWindow.
        If Not setupFlag Then

            MoveGridFrame()

        End If

    End Sub

    Private Sub frm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        ' Repaints after the drag ends so the grids and frames are redrawn in their new positions.
        Refresh()
    End Sub



    Private Sub SetupFrame()

        For index = 0 To 1
            Grid(index) = New MyOtherDataGridView
            Me.Controls.Add(Grid(index))
            Grid(index).Visible = True
            Grid(index).Tag = index
            Grid(index).RowCount = 1
            Grid(index).MyUnitFlag = 4


            GridLabel(index) = New Label
            If index = 0 Then
                ' The load grid gets one column per entry of the second dimension of the ignition
                ' table and the RPM grid one per entry of the first, so the grids always match the
                ' table's shape.
                Grid(index).ColumnCount = UBound(frmGlobal.arrayData.ignition.raw, 2) + 1
                GridLabel(index).Text = "Load Index"
                GridLabel(index).Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                ' MyTypeFlag is chosen from the load type and, for MAP, from systemPressureType;
                ' LoadData repeats the same selection in case the load type changed after
                ' construction.
                Select Case frmGlobal.engineData.loadType
                    Case frmGlobal.LOAD_TYPE_TPS
                        Grid(index).MyTypeFlag = 0
                    Case frmGlobal.LOAD_TYPE_MAP
                        If frmGlobal.engineData.systemPressureType = 0 Then
                            Grid(index).MyTypeFlag = 4
                        Else
                            Grid(index).MyTypeFlag = 5
                        End If
                    Case frmGlobal.LOAD_TYPE_MAF
                        Grid(index).MyTypeFlag = 7
                End Select

            Else
                Grid(index).ColumnCount = UBound(frmGlobal.arrayData.ignition.raw, 1) + 1
                GridLabel(index).Text = "RPM Index"
                GridLabel(index).Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                Grid(index).MyTypeFlag = 3
            End If
            Me.Controls.Add(GridLabel(index))
        Next

        For index = 0 To 1
            AddHandler Grid(index).GotFocus, AddressOf GridFocus
            AddHandler Grid(index).CellBeginEdit, AddressOf GridCellBeginEdit
            AddHandler Grid(index).CellEndEdit, AddressOf GridCellEndEdit
        Next


        For gridIndex = 0 To 1
            'Set the load values
            With Grid(gridIndex)
                For index = 0 To .ColumnCount - 1
                    .Columns(index).Name = "X"
                    .Columns(index).SortMode = DataGridViewColumnSortMode.NotSortable

                    .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    ' Two decimals are used for MAF load and one for the other load types,
                    ' matching the strings LoadData writes into the cells.
                    If frmGlobal.engineData.loadType = frmGlobal.LOAD_TYPE_MAF Then
                        .Columns(index).DefaultCellStyle.Format = "F2"
                        .Item(index, 0).Style.Format = "F2"
                    Else
                        .Columns(index).DefaultCellStyle.Format = "F1"
                        .Item(index, 0).Style.Format = "F1"
                    End If


                    .Item(index, 0).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(index, 0).Style.BackColor = Color.Aquamarine
                Next


                ' Clicking a column header selects the whole column, and FindMaxMinSelectedRegion
                ' turns the selected cells into the column range that edits apply to.
                .SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            End With
        Next

        frameBox(0) = New MyFrameBox
        frameBox(0).Text = "Auto Fill RPM Array "
        frameBox(0).Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        Me.Controls.Add(frameBox(0))
        For index = 0 To 1
            frameLabel(index) = New Label
            frameText(index) = New MyTextBox
        Next

        frameLabel(0).Text = "Min RPM"
        frameLabel(0).Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        frameLabel(1).Text = "Max RPM"
        frameLabel(1).Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)


        For index = 0 To 1
            With frameText(index)
                .myFormat = "F0"
                ' RPM auto-fill limits are 0 to 25000 shown with no decimals; the load text boxes
                ' get their limits and format from setupLoadMaxMin instead.
                .myMinValue = 0
                .myMaxValue = 25000
                .Text = .myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
                .Width = 60
            End With
            frameBox(0).Controls.Add(frameText(index))
            frameBox(0).Controls.Add(frameLabel(index))
        Next


        'Set up the button
        RpmButton = New Button
        RpmButton.Text = "Go"
        RpmButton.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        frameBox(0).Controls.Add(RpmButton)
        AddHandler RpmButton.Click, AddressOf RpmButtonClick


        For index = 0 To UBound(myButton)
            myButton(index) = New System.Windows.Forms.Button
            Me.Controls.Add(myButton(index))
            With myButton(index)
                .Tag = index
                .Width = 150
                .TextAlign = ContentAlignment.MiddleCenter

                AddHandler .Click, AddressOf myButtonClick
            End With
        Next

        myButton(0).Text = "Apply the changes"
        myButton(1).Text = "Do NOT apply the changes"


        frameBox(1) = New MyFrameBox
        frameBox(1).Text = "Auto Fill Load Array "
        frameBox(1).Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        Me.Controls.Add(frameBox(1))
        For index = 2 To 3
            frameLabel(index) = New Label
            frameText(index) = New MyTextBox
        Next

        frameLabel(2).Text = "Min Load"
        frameLabel(2).Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        frameLabel(3).Text = "Max Load"
        frameLabel(3).Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        LoadButton = New Button
        LoadButton.Text = "Go"
        LoadButton.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        frameBox(1).Controls.Add(LoadButton)
        AddHandler LoadButton.Click, AddressOf LoadButtonClick
        ' Called before the load text boxes are added to their frame; it sets their format and
        ' range for the current load type and fills all four min and max boxes from the working
        ' axes.
        setupLoadMaxMin()

        For index = 2 To 3
            frameBox(1).Controls.Add(frameText(index))
            frameBox(1).Controls.Add(frameLabel(index))
        Next



        fixTableFrame = New MyFrameBox
        Me.Controls.Add(fixTableFrame)

        With fixTableFrame
            .Text = "Adjust existing tables based on new RPM/Load values. (linear interpolation)"
        End With

        ' Six buttons are made, one per table constant from 0 to 5; FIX_TABLE_INDEX_FUEL_ANGLE has
        ' no button.
        For index = FIX_TABLE_INDEX_FUEL_PRIMARY To UBound(fixTableButton)
            fixTableButton(index) = New System.Windows.Forms.Button
            fixTableFrame.Controls.Add(fixTableButton(index))
            With fixTableButton(index)
                .Width = 180
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .Tag = index
                AddHandler .Click, AddressOf fixTableButtonClick
            End With
        Next
        fixTableButton(FIX_TABLE_INDEX_FUEL_PRIMARY).Text = "Primary Fuel"
        fixTableButton(FIX_TABLE_INDEX_FUEL_SECONDARY).Text = "Secondary Fuel"
        fixTableButton(FIX_TABLE_INDEX_IGNITION_PRIMARY).Text = "Primary Ignition"
        fixTableButton(FIX_TABLE_INDEX_IGNITION_SECONDARY).Text = "Secondary Ignition"
        fixTableButton(FIX_TABLE_INDEX_TARGET_LAMBDA_PRIMARY).Text = "Primary Target Lambda/AFR"
        fixTableButton(FIX_TABLE_INDEX_TARGET_LAMBDA_SECONDARY).Text = "Secondary Target Lambda/ARF"

        ' The frame stays hidden, and within it the fuel and target lambda buttons are hidden too,
        ' leaving only the ignition buttons if the frame were shown.
        fixTableFrame.Visible = False
        fixTableButton(FIX_TABLE_INDEX_FUEL_PRIMARY).Visible = False
        fixTableButton(FIX_TABLE_INDEX_FUEL_SECONDARY).Visible = False
        fixTableButton(FIX_TABLE_INDEX_TARGET_LAMBDA_PRIMARY).Visible = False
        fixTableButton(FIX_TABLE_INDEX_TARGET_LAMBDA_SECONDARY).Visible = False

        Me.moveForm()
    End Sub


    Private Sub moveForm()
        frameBox(0).Size = New Point(160, 150)
        frameBox(1).Size = New Point(160, 150)

        ' Both auto-fill frames sit 10 pixels below the RPM grid, side by side, each 160 by 150.
        frameBox(0).Location = New Point(10, Grid(1).Bottom + 10)
        frameBox(1).Location = New Point(frameBox(0).Right + 10, Grid(1).Bottom + 10)

        fixTableFrame.Location = New Point(frameBox(1).Right + 10, frameBox(1).Top)

        ' Sized to hold three 180-pixel buttons across (3 x 180 + 40 = 580 wide) and two rows of
        ' buttons high.
        fixTableFrame.Size = New Point(fixTableButton(FIX_TABLE_INDEX_FUEL_PRIMARY).Width * 3 + 40, 50 + fixTableButton(FIX_TABLE_INDEX_FUEL_PRIMARY).Height * 2)
        fixTableButton(FIX_TABLE_INDEX_FUEL_PRIMARY).Location = New Point(10, 20)
        fixTableButton(FIX_TABLE_INDEX_FUEL_SECONDARY).Location = New Point(10, fixTableButton(FIX_TABLE_INDEX_FUEL_PRIMARY).Bottom + 10)
        fixTableButton(FIX_TABLE_INDEX_IGNITION_PRIMARY).Location = New Point(fixTableButton(FIX_TABLE_INDEX_FUEL_PRIMARY).Right + 10, fixTableButton(FIX_TABLE_INDEX_FUEL_PRIMARY).Top)
        fixTableButton(FIX_TABLE_INDEX_IGNITION_SECONDARY).Location = New Point(fixTableButton(FIX_TABLE_INDEX_FUEL_PRIMARY).Right + 10, fixTableButton(FIX_TABLE_INDEX_IGNITION_PRIMARY).Bottom + 10)
        fixTableButton(FIX_TABLE_INDEX_TARGET_LAMBDA_PRIMARY).Location = New Point(fixTableButton(FIX_TABLE_INDEX_IGNITION_PRIMARY).Right + 10, fixTableButton(FIX_TABLE_INDEX_IGNITION_PRIMARY).Top)
        fixTableButton(FIX_TABLE_INDEX_TARGET_LAMBDA_SECONDARY).Location = New Point(fixTableButton(FIX_TABLE_INDEX_IGNITION_PRIMARY).Right + 10, fixTableButton(FIX_TABLE_INDEX_TARGET_LAMBDA_PRIMARY).Bottom + 10)


        ' The load frame reuses the same coordinates as the RPM frame, since each set of controls
        ' is positioned inside its own frame.
        frameLabel(0).Location = New Point(10, 20 + frmGlobal.LabelToTextBoxOffset)
        frameLabel(1).Location = New Point(10, 60 + frmGlobal.LabelToTextBoxOffset)
        frameText(0).Location = New Point(90, 20)
        frameText(1).Location = New Point(90, 60)

        frameLabel(2).Location = New Point(10, 20 + frmGlobal.LabelToTextBoxOffset)
        frameLabel(3).Location = New Point(10, 60 + frmGlobal.LabelToTextBoxOffset)
        frameText(2).Location = New Point(90, 20)
        frameText(3).Location = New Point(90, 60)
        LoadButton.Width = 60
        RpmButton.Width = 60
        LoadButton.Location = New Point(50, 100)
        RpmButton.Location = New Point(50, 100)

        ' The apply and discard buttons sit to the right of the load frame, stacked 20 pixels
        ' apart.
        myButton(0).Location = New Point(frameBox(1).Right + 10, frameBox(1).Top + 30)
        myButton(1).Location = New Point(myButton(0).Left, myButton(0).Bottom + 20)

    End Sub


    Private Sub myButtonClick(sender As System.Object, e As System.EventArgs)
        Select Case CInt(CType(sender, Button).Tag)
            Case 0
                ' The flag is cleared before resampling, and the resample runs only if some axis
                ' was changed; either button closes the window afterwards.
                If needToChangeTablesFlag Then
                    needToChangeTablesFlag = False
                    reSampleAll()
                End If
            Case 1
                needToChangeTablesFlag = False
            Case Else
                'Do nothing
        End Select
        Me.Close()
    End Sub
    Private Sub RpmButtonClick(sender As System.Object, e As System.EventArgs)
        Dim index As Integer
        Dim max, min, increment, value As Single
        ' Auto-fill spreads rpmIndex equal steps from min to max; for example min 500 and max
        ' 12500 over 24 steps give 500, 1000, up to 12500.
        index = rpmIndex
        min = frameText(0).myValue
        max = frameText(1).myValue
        If max > min Then
            increment = (max - min) / index
            For loop_index = 0 To index
                value = min + increment * (loop_index)
                ' Ordering checks are overridden because each column is compared with neighbours
                ' that may still hold old values while the row is rewritten from left to right.
                AdjustRpm(value, loop_index, 1, True)
            Next
            needToChangeTablesFlag = True
        Else
            frmMain.myMsgBox("Max must be greater than min!", myMsgBoxType.Ok, False)
        End If


    End Sub
    Private Sub LoadButtonClick(sender As System.Object, e As System.EventArgs)
        Dim index As Integer
        Dim max, min, increment, value As Single
        index = loadIndex
        min = frameText(2).myValue
        max = frameText(3).myValue


        If max > min Then
            ' Load values are spaced evenly in display units over loadIndex steps, then converted
            ' to ECU units inside AdjustLoad; for example 0 to 100 percent over 25 steps gives 4
            ' percent per step.
            increment = (max - min) / index
            For loop_index = 0 To index
                value = min + increment * (loop_index)
                AdjustLoad(value, loop_index, 0, True)
            Next
            needToChangeTablesFlag = True
        Else
            frmMain.myMsgBox("Max must be greater than min!", myMsgBoxType.Ok, False)
        End If

    End Sub

    Private Sub GridFocus(sender As System.Object, e As System.EventArgs)
        ' Clears the selection in the other grid so that only one axis has selected columns, and
        ' remembers which grid the add, multiply and smooth commands should use.
        If Not setupFlag Then
            Dim gridArray As MyOtherDataGridView
            gridArray = CType(sender, MyOtherDataGridView)
            Dim tagIndex As Integer
            tagIndex = CInt(gridArray.Tag)
            Dim index As Integer
            For index = 0 To 1
                If index <> tagIndex Then
                    Grid(index).ClearSelection()
                End If
            Next

            gridWithFocus = tagIndex
        End If
    End Sub

    Private Sub MoveGridFrame()
        Dim framewidth, textOffset, cellWidth, textLeft, textTop As Single
        framewidth = 160
        textOffset = 71
        Dim index As Integer
        ' The label position computed here is replaced inside the grid loop below whenever the
        ' grids are laid out.
        textLeft = (Me.ClientSize.Width - framewidth * 4) / 2
        If textLeft < 10 Then textLeft = 10
        textTop = 10

        'Do not want to reposition main grid if the setup flag (window being "refreshed") is set
        If Not setupFlag Then

            ' With loadType 0 only the RPM grid is shown and it takes the top slot at y = 40;
            ' otherwise the load grid is at y = 40 and the RPM grid 101 pixels lower at y = 141.
            If frmGlobal.engineData.loadType = 0 Then
                Grid(1).Location = New System.Drawing.Point(10, 40 + (textOffset + 30) * 0)
                Grid(1).Width = Me.ClientSize.Width - 40
                Grid(1).Height = Grid(0).ColumnHeadersHeight * 3
            Else
                Grid(0).Location = New System.Drawing.Point(10, 40 + (textOffset + 30) * 0)
                Grid(0).Width = Me.ClientSize.Width - 40
                Grid(0).Height = Grid(0).ColumnHeadersHeight * 3
                Grid(1).Location = New System.Drawing.Point(10, 40 + (textOffset + 30) * 1)
                Grid(1).Width = Me.ClientSize.Width - 40
                Grid(1).Height = Grid(0).ColumnHeadersHeight * 3
            End If
            For gridIndex = 0 To 1
                textLeft = Me.ClientSize.Width / 2 - GridLabel(gridIndex).Width / 2
                textTop = Grid(gridIndex).Top - GridLabel(gridIndex).Height
                GridLabel(gridIndex).Location = New Point(textLeft, textTop)

                ' The row header is given the same width as a column, hence ColumnCount + 1; for
                ' example a 1360-wide grid with 25 columns gives (1360 - 25) \ 26 = 51, and
                ' narrower grids never go below 42.
                cellWidth = (Grid(gridIndex).Width - 25) \ (Grid(gridIndex).ColumnCount + 1)
                If cellWidth < 42 Then cellWidth = 42
                Grid(gridIndex).RowHeadersWidth = cellWidth
                With Grid(gridIndex)
                    For index = 0 To .ColumnCount - 1
                        .Columns(index).Width = cellWidth
                    Next
                End With


            Next
        End If
        ' The frames and buttons are placed relative to the RPM grid's bottom, so they are moved
        ' after the grids every time.
        moveForm()
    End Sub

    Public Sub LoadData(index As Integer)
        'Need to ensure that we reposition the array if the load type has been changed... 

        If index = 0 Then
            'Check that the grid has the right type... otherwise we get an error on refresh
            Select Case frmGlobal.engineData.loadType
                Case frmGlobal.LOAD_TYPE_TPS
                    Grid(0).MyTypeFlag = 0
                Case frmGlobal.LOAD_TYPE_MAP
                    If frmGlobal.engineData.systemPressureType = 0 Then
                        Grid(0).MyTypeFlag = 4
                    Else
                        Grid(0).MyTypeFlag = 5
                    End If
                Case frmGlobal.LOAD_TYPE_MAF
                    Grid(0).MyTypeFlag = 7
            End Select
            Grid(0).Refresh()

            ' Re-reads the auto-fill min and max boxes and the step counts so they match the
            ' working axes and the current load type.
            setupLoadMaxMin()
        End If


        With Grid(index)
            For index2 = 0 To .ColumnCount - 1
                If index = 0 Then
                    Select Case frmGlobal.engineData.loadType
                        Case frmGlobal.LOAD_TYPE_TPS
                            ' Load values are stored in ECU units and converted to percent,
                            ' pressure or grams per rev for display; RPM values are stored and
                            ' shown directly.
                            .Item(index2, 0).Value = frmGlobal.EcuUnitsToPercent(loadArrayNew(index2)).ToString("F1")
                        Case frmGlobal.LOAD_TYPE_MAP
                            .Item(index2, 0).Value = frmGlobal.EcuUnitsToPressure(loadArrayNew(index2)).ToString("F1")
                        Case frmGlobal.LOAD_TYPE_MAF
                            .Item(index2, 0).Value = frmGlobal.EcuUnitsToGramsPerRev(loadArrayNew(index2)).ToString("F2")
                    End Select
                Else
                    .Item(index2, 0).Value = rpmArrayNew(index2).ToString("F0")
                End If
            Next
        End With

    End Sub
#Region "Grid editing"

    Private Sub GridCellBeginEdit(sender As System.Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        'Save the cells that are selected
        Dim gridArray As MyOtherDataGridView = CType(sender, MyOtherDataGridView)
        Dim index As Integer = CInt(gridArray.Tag)

        ' The selected column range is captured before editing starts, because the edited value is
        ' later applied to every column in that range.
        FindMaxMinSelectedRegion(index)
    End Sub
    Private Sub GridCellEndEdit(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim default_value As Single
        Dim gridArray As MyOtherDataGridView = CType(sender, MyOtherDataGridView)
        Dim index As Integer = CInt(gridArray.Tag)
        ' An edit ended with Escape leaves the working arrays untouched.
        If Not Grid(index).myEscKeyPressedFlag Then
            Select Case index
                Case 0
                    Select Case frmGlobal.engineData.loadType
                        Case frmGlobal.LOAD_TYPE_MAP
                            ' The current stored value, in display units, becomes the fallback
                            ' when the cell text cannot be converted to a number, so an empty or
                            ' non-numeric entry restores the old value.
                            default_value = frmGlobal.EcuUnitsToPressure(loadArrayNew(e.ColumnIndex))
                        Case frmGlobal.LOAD_TYPE_MAF
                            default_value = frmGlobal.EcuUnitsToGramsPerRev(loadArrayNew(e.ColumnIndex))
                        Case Else
                            default_value = frmGlobal.EcuUnitsToPercent(loadArrayNew(e.ColumnIndex))
                    End Select
                Case 1
                    default_value = rpmArrayNew(e.ColumnIndex)
            End Select

            Dim value As Single
            Dim col As Integer

            With Grid(index)
                Try
                    value = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                Catch
                    value = default_value

                End Try

                ' Min and max is the maximum region that is modified by this function...
                Select Case index
                    Case 0
                        ' Each column in the captured range is checked against its neighbours as
                        ' they stand at that moment, and because the check is strict, a column
                        ' next to one just set to the same value is rejected.
                        For col = selectedColMin To selectedColMax
                            Call AdjustLoad(value, col, index)
                        Next
                        needToChangeTablesFlag = True
                    Case 1
                        For col = selectedColMin To selectedColMax
                            Call AdjustRpm(value, col, index)
                        Next
                        needToChangeTablesFlag = True
                End Select
            End With
        End If
    End Sub
    Private Sub updateLables()

        ' Other windows that show the axes are refreshed only when visible, so hidden windows pick
        ' up the new values when they next load.
        If frmMain.frmIgnitionGrid.Visible Then
            frmMain.frmIgnitionGrid.updateLoadRpmLables()
            frmMain.frmIgnitionGrid.LoadData()
        End If


        If frmGlobal.frm3DIgnitionPlot.Visible Then
            frmGlobal.frm3DIgnitionPlot.DrawSurface()              'Just in case rpm or load index has changed....
            frmGlobal.frm3DIgnitionPlot.Refresh()
        End If


    End Sub

    Private Sub FindMaxMinSelectedRegion(ByVal index As Integer)
        Dim selectedCount, used_index As Integer
        ' Only the column index matters because each grid has a single row; for example selected
        ' columns 3, 7 and 5 give a range of 3 to 7.
        selectedCount = Grid(index).GetCellCount(DataGridViewElementStates.Selected)
        If selectedCount <> 0 Then

            selectedColMax = Grid(index).SelectedCells(0).ColumnIndex
            selectedColMin = Grid(index).SelectedCells(0).ColumnIndex

            If selectedCount >= 2 Then
                For loop_index = 1 To selectedCount - 1
                    used_index = Grid(index).SelectedCells(loop_index).ColumnIndex
                    If selectedColMax < used_index Then
                        selectedColMax = used_index
                    End If
                    If selectedColMin > used_index Then
                        selectedColMin = used_index
                    End If
                Next
            End If

        End If
    End Sub


    Public Sub ModifyLocalGrid(ByVal index As Integer, ByVal add As Single, ByVal mult As Single)
        Dim value As Single
        Dim col As Integer

        FindMaxMinSelectedRegion(index)

        For col = selectedColMin To selectedColMax
            ' Each selected cell becomes cell times mult plus add, for example 2000 with mult 1.1
            ' and add 0 gives 2200, and is then validated and stored through the Adjust routines.
            value = CSng(Grid(index)(col, 0).Value * mult + add)
            ' Min and max is the maximum region that is modified by this function...
            Select Case index
                Case 0
                    Call AdjustLoad(value, col, index)
                Case 1
                    Call AdjustRpm(value, col, index)
                Case Else
                    MsgBox("Unknown Gird")
            End Select
        Next
        needToChangeTablesFlag = True
    End Sub
    Public Sub ModifyGrid(ByVal add As Single, ByVal mult As Single)

        ModifyLocalGrid(gridWithFocus, add, mult)

    End Sub


#End Region


    Private Sub menuSmooth_Click(sender As System.Object, e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub
    Public Sub Smooth()
        SmoothLocalGrid(gridWithFocus)

    End Sub

    Private Sub SmoothLocalGrid(ByVal index As Integer)
        Dim count As Integer
        Dim increment, value, minValue As Single

        FindMaxMinSelectedRegion(index)

        ' The selected range is replaced by a straight line between its end values; for example
        ' columns 2 to 6 holding 1000 and 3000 become 1000, 1500, 2000, 2500, 3000.
        count = selectedColMax - selectedColMin
        ' A single selected column gives a count of zero, so nothing is changed and no division by
        ' zero happens.
        If count <> 0 Then
            value = CSng(Grid(index)(selectedColMax, 0).Value)
            minValue = CSng(Grid(index)(selectedColMin, 0).Value)
            increment = (value - minValue) / count
            For col = selectedColMin To selectedColMax
                value = minValue + increment * (col - selectedColMin)
                Select Case index
                    Case 0
                        Call AdjustLoad(value, col, index, True)
                    Case 1
                        Call AdjustRpm(value, col, index, True)
                    Case Else
                        MsgBox("Unknown Grid SmoothLocalGrid (Tables)")
                End Select
            Next
            needToChangeTablesFlag = True
        End If
    End Sub

    Private Sub AdjustRpm(ByVal value As Single, ByVal col As Integer, ByVal index As Integer, Optional ByVal overRideCheckFlag As Boolean = False)
        Dim validFlag As Boolean = False
        Dim newValue As Single = value

        ' The value is clamped to 0..30000 before the ordering check.
        If newValue > 30000 Then newValue = 30000
        If newValue < 0 Then newValue = 0

        ' The axis must stay strictly increasing: the first point need only be below its right
        ' neighbour, the last above its left neighbour, and any other point strictly between both.
        If col = 0 Then
            If newValue < rpmArrayNew(col + 1) Then validFlag = True
        ElseIf col = UBound(rpmArrayNew) Then
            If newValue > rpmArrayNew(col - 1) Then validFlag = True
        Else
            If newValue < rpmArrayNew(col + 1) And newValue > rpmArrayNew(col - 1) Then validFlag = True
        End If

        If validFlag Or overRideCheckFlag Then
            rpmArrayNew(col) = newValue
        Else
            frmMain.myMsgBox("Values must be increasing", myMsgBoxType.Ok, False)
        End If
        ' The cell is always rewritten from the stored array, so a rejected entry shows the
        ' previous value again.
        Grid(index)(col, 0).Value = rpmArrayNew(col).ToString("F0")
    End Sub

    Private Sub AdjustLoad(ByVal value As Single, ByVal col As Integer, ByVal index As Integer, Optional ByVal overRideCheckFlag As Boolean = False)
        Dim validFlag As Boolean = False
        Dim newValue As Single = value
        Dim ecuValue As Single

        ' Each load type has its own display range, 0..400 for MAP and 0..100 for TPS and MAF, and
        ' the ordering check is done after conversion to ECU units.
        Select Case frmGlobal.engineData.loadType
            Case frmGlobal.LOAD_TYPE_MAP
                If newValue > 400 Then newValue = 400
                If newValue < 0 Then newValue = 0
                ecuValue = frmGlobal.PressureToEcuUnits(newValue)
            Case frmGlobal.LOAD_TYPE_TPS
                If newValue > 100 Then newValue = 100
                If newValue < 0 Then newValue = 0
                ecuValue = frmGlobal.PercentToEcuUnits(newValue)
            Case frmGlobal.LOAD_TYPE_MAF
                If newValue > 100 Then newValue = 100
                If newValue < 0 Then newValue = 0
                ecuValue = frmGlobal.GramsPerRevToEcuUnits(newValue)
            Case Else
                MsgBox("Unknown loadType")
        End Select

        If col = 0 Then
            If ecuValue < loadArrayNew(col + 1) Then validFlag = True
        ElseIf col = UBound(loadArrayNew) Then
            If ecuValue > loadArrayNew(col - 1) Then validFlag = True
        Else
            If ecuValue < loadArrayNew(col + 1) And ecuValue > loadArrayNew(col - 1) Then validFlag = True
        End If

        ' A rejected value stores the old one again, so the cell shows the stored value as well.
        If Not (validFlag Or overRideCheckFlag) Then
            frmMain.myMsgBox("Values must be increasing", myMsgBoxType.Ok, False)
            ecuValue = loadArrayNew(col)
        End If
        Select Case frmGlobal.engineData.loadType
            Case frmGlobal.LOAD_TYPE_MAP
                loadArrayNew(col) = ecuValue
                Grid(index)(col, 0).Value = Format(frmGlobal.EcuUnitsToPressure(loadArrayNew(col)), "F1")
            Case frmGlobal.LOAD_TYPE_TPS
                loadArrayNew(col) = ecuValue
                Grid(index)(col, 0).Value = Format(frmGlobal.EcuUnitsToPercent(loadArrayNew(col)), "F1")
            Case frmGlobal.LOAD_TYPE_MAF
                loadArrayNew(col) = ecuValue
                Grid(index)(col, 0).Value = Format(frmGlobal.EcuUnitsToGramsPerRev(loadArrayNew(col)), "F2")
        End Select
    End Sub

    Private Sub setupLoadMaxMin()
        Dim index As Integer
        ' The RPM boxes take the first and last working RPM points, so a repeated auto-fill starts
        ' from the current axis ends.
        frameText(0).myValue = rpmArrayNew(0)
        frameText(1).myValue = rpmArrayNew(24)
        For index = 0 To 1
            With frameText(index)
                .Text = .myValue.ToString(.myFormat)
            End With
        Next
        ' These bounds are the step counts used by the auto-fill buttons, 25 for load and 24 for
        ' RPM with the array sizes declared here.
        loadIndex = UBound(loadArrayNew)
        rpmIndex = UBound(rpmArrayNew)


        Select Case frmGlobal.engineData.loadType
            Case frmGlobal.LOAD_TYPE_TPS
                frameText(3).myValue = frmGlobal.EcuUnitsToPercent(loadArrayNew(loadIndex))
                frameText(2).myValue = frmGlobal.EcuUnitsToPercent(loadArrayNew(0))
            Case frmGlobal.LOAD_TYPE_MAP
                frameText(3).myValue = frmGlobal.EcuUnitsToPressure(loadArrayNew(loadIndex))
                frameText(2).myValue = frmGlobal.EcuUnitsToPressure(loadArrayNew(0))
            Case frmGlobal.LOAD_TYPE_MAF
                frameText(3).myValue = frmGlobal.EcuUnitsToGramsPerRev(loadArrayNew(loadIndex))
                frameText(2).myValue = frmGlobal.EcuUnitsToGramsPerRev(loadArrayNew(0))
        End Select

        For index = 2 To 3
            With frameText(index)
                Select Case frmGlobal.engineData.loadType
                    Case frmGlobal.LOAD_TYPE_TPS
                        .myFormat = "F1"
                        .myMaxValue = 100
                    Case frmGlobal.LOAD_TYPE_MAP
                        .myFormat = "F1"
                        .myMaxValue = 400
                    Case frmGlobal.LOAD_TYPE_MAF
                        .myFormat = "F2"
                        .myMaxValue = 100

                End Select

                .myMinValue = 0
                .Text = .myValue.ToString(.myFormat)
                .Width = 60
                .TextAlign = HorizontalAlignment.Center
            End With
        Next

    End Sub

    Private Sub setupReSample()
        Dim row As Integer

        For index = 0 To UBound(loadArrayNew)
            loadArrayOld(index) = loadArrayNew(index)
        Next

        For index = 0 To UBound(rpmArrayNew)
            rpmArrayOld(index) = rpmArrayNew(index)
        Next

        ' The stored tables hold the load axis in reverse column order, so with upper bound row,
        ' load index 0 is read from column row; the snapshot turns it back into ascending load
        ' order.
        row = UBound(frmGlobal.arrayData.ignition.raw, 2)
        For index = 0 To UBound(frmGlobal.arrayData.ignition.raw, 1)
            For index2 = 0 To row
                ignitionArrayPrimaryOld(index, index2) = frmGlobal.arrayData.ignition.raw(index, row - index2)
                ignitionArraySecondaryOld(index, index2) = frmGlobal.arrayData.ignitionSwapped(index, row - index2)
            Next
        Next
    End Sub


    Private Sub reSampleAll()

        frmMain.Cursor = Cursors.WaitCursor

        ' The new axes are copied into the global arrays and sent before the tables are resampled.
        For index = 0 To UBound(frmGlobal.arrayData.rpmArray)
            frmGlobal.arrayData.rpmArray(index) = rpmArrayNew(index)
        Next

        For index = 0 To UBound(frmGlobal.arrayData.loadArray)
            frmGlobal.arrayData.loadArray(index) = loadArrayNew(index)
        Next

        frmEthernet.WriteTableArrays()

        Dim successFlag As Boolean
        successFlag = True
        ' Primary and then secondary ignition are resampled; after the first failure the loop no
        ' longer calls reSample, so the later table keeps its old data.
        For index = FIX_TABLE_INDEX_IGNITION_PRIMARY To FIX_TABLE_INDEX_IGNITION_SECONDARY
            If successFlag Then
                successFlag = reSample(index)

                Debug.Print(index & " " & successFlag)
            End If
        Next
        If Not successFlag Then
            frmMain.myMsgBox("An error occured in the resample process. Check your data!", myMsgBoxType.Critical, False)
        End If
        updateLables()

        frmMain.Cursor = Cursors.Default

    End Sub
    Private Function reSample(ByVal index As Integer) As Boolean
        Dim row, index1, index2 As Integer
        Dim value As Single

        row = UBound(frmGlobal.arrayData.ignition.raw, 2)
        ' For every new RPM and load point the value is interpolated from the snapshot taken on
        ' the old axes, so the result never depends on tables already resampled.
        For index2 = 0 To UBound(rpmArrayOld)
            For index1 = 0 To UBound(loadArrayOld)
                Select Case index
                    Case FIX_TABLE_INDEX_IGNITION_PRIMARY
                        value = interp(rpmArrayOld, loadArrayOld, ignitionArrayPrimaryOld, _
                                        rpmArrayNew(index2), loadArrayNew(index1))
                        ' The load column is reversed again on write, matching the layout read in
                        ' setupReSample; CByte rounds to a whole number and raises an overflow
                        ' error outside 0..255.
                        frmGlobal.arrayData.ignition.raw(index2, row - index1) = CByte(value)
                    Case FIX_TABLE_INDEX_IGNITION_SECONDARY
                        value = interp(rpmArrayOld, loadArrayOld, ignitionArraySecondaryOld, _
                                        rpmArrayNew(index2), loadArrayNew(index1))
                        frmGlobal.arrayData.ignitionSwapped(index2, row - index1) = _
                                CByte(value)
                    Case Else

                End Select
            Next


        Next

        Dim title As String = ""
        Dim successFlag As Boolean = False
        Select Case index
            Case FIX_TABLE_INDEX_IGNITION_PRIMARY
                title = "Primary Ignition"
                ' After the whole table is filled it is sent as one block, and the send result
                ' becomes the function's result.
                successFlag = frmEthernet.WriteIgnitionArray(0, UBound(frmGlobal.arrayData.ignition.raw, 2), 0, UBound(frmGlobal.arrayData.ignition.raw, 1))
            Case FIX_TABLE_INDEX_IGNITION_SECONDARY
                title = "Secondary Ignition"

                successFlag = frmEthernet.WritePrimarySecondaryArrays(False, 1)

            Case Else
                MsgBox("Fix this")

        End Select

        reSample = successFlag


    End Function

    Private Function interp(rpmArray As Single(), loadArray As Single(), _
                            xArray As Single(,), newRpm As Single, newLoad As Single) As Single
        Dim debugFlag As Boolean
        interp = 0
        Dim xt1, xt2, index1, index2 As Integer
        Dim x1, x2, y1, y2 As Single
        Dim v1, v2, newV1, newV2 As Single
        index1 = 0
        index2 = 0
        debugFlag = False
        ' Finds the last RPM point not above newRpm, so the axis must be increasing; below the
        ' first point both indexes stay 0 and the value at the first point is used.
        For loop_x1 = 0 To UBound(rpmArray)
            If newRpm >= rpmArray(loop_x1) Then
                index1 = loop_x1
                index2 = loop_x1 + 1
            End If
        Next

        ' Above the last point the upper index would pass the end, so both indexes use the last
        ' point and the edge value is held.
        If index2 > UBound(rpmArray) Then
            index2 = index1
        End If


        xt1 = 0
        xt2 = 0
        For loop_xt1 = 0 To UBound(loadArray)
            If newLoad >= loadArray(loop_xt1) Then
                xt1 = loop_xt1
                xt2 = loop_xt1 + 1
            End If
        Next

        If xt2 > UBound(loadArray) Then
            xt2 = xt1
        End If

        If debugFlag Then
            Debug.Print("")
            Debug.Print(newRpm & " " & newLoad)
            Debug.Print(rpmArray(index1) & " " & rpmArray(index2))
            Debug.Print(loadArray(xt1) & " " & loadArray(xt2))

        End If

        ' First interpolates along RPM at the upper load point xt2; for example v1 = 20 and v2 =
        ' 30 at 2000 and 2500 RPM give 24 at 2200 RPM.
        v1 = xArray(index1, xt2)
        v2 = xArray(index2, xt2)
        x1 = rpmArray(index1)
        x2 = rpmArray(index2)

        If x2 = x1 Then
            newV1 = v1
        Else
            newV1 = v1 + (v2 - v1) / (x2 - x1) * (newRpm - x1)
        End If

        If debugFlag Then
            Debug.Print("V1 " & v1 & " " & v2 & " " & x1 & "  " & x2 & " " & newV1)
        End If

        ' Then the same RPM interpolation at the lower load point xt1.
        v1 = xArray(index1, xt1)
        v2 = xArray(index2, xt1)
        x1 = rpmArray(index1)
        x2 = rpmArray(index2)

        If x2 = x1 Then
            newV2 = v1
        Else
            newV2 = v1 + (v2 - v1) / (x2 - x1) * (newRpm - x1)
        End If
        If debugFlag Then
            Debug.Print("V2 " & v1 & " " & v2 & " " & x1 & "  " & x2 & " " & newV2)

        End If


        y1 = loadArray(xt1)
        y2 = loadArray(xt2)

        ' Finally interpolates along load between the two results: at newLoad = y2 the result is
        ' newV1 and at newLoad = y1 it is newV2; equal load points skip the division.
        If y2 = y1 Then
            interp = newV1
        Else
            interp = newV1 + (newV2 - newV1) / (y1 - y2) * (newLoad - y2)
        End If

        If debugFlag Then
            Debug.Print(y1 & " " & y2)
            Debug.Print(newV1 & " " & newV2 & " " & interp)

        End If

    End Function

    Private Sub fixTableButtonClick(sender As System.Object, e As System.EventArgs)
        Dim index As Integer
        index = CInt(CType(sender, Button).Tag)

        ' Resamples and sends only the table given by the button's Tag, again from the snapshot;
        ' unlike reSampleAll it does not copy the new axes into frmGlobal.arrayData or send them.
        reSample(index)

    End Sub

End Class
