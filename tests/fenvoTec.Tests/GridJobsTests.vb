''' <summary>
''' The Tuning menu jobs around the ignition table, run through the program's own handlers against
''' the ECU stand-in. Table changes are read back from the unit with Engine > Quick Find ECU. The
''' cells used (rpm columns 18-21, 5850-6825 rpm) lie above the stand-in engine's rpm range, so
''' the live red block and the tracer never paint them.
''' </summary>
<Collection("Program")>
Public Class GridJobsTests
    Public Sub New()
        ' Program.Start runs before every test, because xUnit builds a new instance for each.
        Program.Start()
    End Sub

    ''' <summary>Tuning > Ignition Table, then the user clicks into the table (its first cell).</summary>
    Private Shared Function OpenGrid() As frmGrid
        Ui(Sub()
               main.MenuIgnition.PerformClick()
               ' The click brings the table to the front, over the Engine Data window the menu opened.
               main.frmIgnitionGrid.Activate()
               ' The click lands on cell (0,0) of the grid.
               ClickCell(main.frmIgnitionGrid, 0, 0)
           End Sub)
        ' OpenGrid fails here if windowWithFocus is not 2 after the click, before any later step
        ' acts on the table.
        Assert.Equal(2, Ui(Function() windowWithFocus))
        Return main.frmIgnitionGrid
    End Function

    ''' <summary>A plain left click into the cell.</summary>
    Private Shared Sub ClickCell(g As frmGrid, col As Integer, row As Integer)
        ' The rectangle is in grid client coordinates, and +2 pixels keeps the point inside the
        ' cell. A cell that is not displayed gives an empty rectangle, so the click would land
        ' near the grid's corner instead.
        Dim cell As Rectangle = g.Grid.GetCellDisplayRectangle(col, row, False)
        ' OnMouseDown is protected, so it is called through CallProtected. This runs the grid's
        ' own mouse handling, as a real click would.
        CallProtected(g.Grid, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, cell.X + 2, cell.Y + 2, 0))
    End Sub

    ''' <summary>Selects the cells of columns col1..col2 and rows row1..row2, the current cell first.</summary>
    Private Shared Sub SelectCells(g As frmGrid, col1 As Integer, row1 As Integer, col2 As Integer, row2 As Integer)
        ' Setting CurrentCell can also select that cell, so the selection is cleared afterwards.
        ' The loops then select the block, with the current cell inside it.
        g.Grid.CurrentCell = g.Grid(col1, row1)
        g.Grid.ClearSelection()
        ' Both ranges are inclusive and run upward. If col1 is above col2 or row1 is above row2,
        ' nothing is selected.
        For col As Integer = col1 To col2
            For row As Integer = row1 To row2
                g.Grid(col, row).Selected = True
            Next
        Next
    End Sub

    ''' <summary>A key pressed in the grid (or in its cell editor), as the form's key handling passes it on.</summary>
    Private Shared Sub PressKey(g As frmGrid, key As Keys)
        ' ProcessDialogKey is where the grid handles Enter and Escape, so the key reaches the same
        ' code a typed key would.
        CallProtected(g.Grid, "ProcessDialogKey", key)
    End Sub

    ''' <summary>The user types text into the current cell and ends with the key.</summary>
    Private Shared Sub TypeIntoCell(g As frmGrid, text As String, key As Keys)
        ' BeginEdit must succeed here, because EditingControl is set only while a cell is being
        ' edited.
        g.Grid.BeginEdit(True)
        g.Grid.EditingControl.Text = text
        PressKey(g, key)
    End Sub

    Private Shared Function Cell(g As frmGrid, col As Integer, row As Integer) As String
        ' Cell values are read as the grid shows them, with one decimal, such as "25.0".
        Return Ui(Function() CStr(g.Grid(col, row).Value))
    End Function

    Private Shared Function Raw(col As Integer, row As Integer) As Integer
        ' Raw returns the value the program holds in ECU units, not degrees.
        Return Ui(Function() CInt(arrayData.ignition.raw(col, row)))
    End Function

    ''' <summary>Runs the test body, then puts the whole table back on the unit as it was.</summary>
    Private Shared Sub KeepingTheTable(body As Action)
        ' The snapshot is a clone, so the body's edits cannot change it.
        Dim saved(,) As UShort = Ui(Function() CType(arrayData.ignition.raw.Clone(), UShort(,)))
        Try
            body()
        Finally
            ' The dialog handler and the queued answers are cleared, so neither carries into the
            ' next test.
            OnDialog = Nothing
            Answers.Clear()
            Ui(Sub()
                   arrayData.ignition.raw = saved
                   ' The whole table is written back to the unit, and LoadData redraws the grid
                   ' from the restored array.
                   frmEthernet.WriteIgnitionArray(0, UBound(saved, 2), 0, UBound(saved, 1))
                   main.frmIgnitionGrid.LoadData()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub TypingAValueFillsTheSelectionAndEnterSendsItToTheUnit()
        KeepingTheTable(Sub()
                            Dim g As frmGrid = OpenGrid()
                            Ui(Sub()
                                   ' The selection is a 2x2 block, columns 18-19 and rows 20-21,
                                   ' with (18,20) as the current cell.
                                   SelectCells(g, 18, 20, 19, 21)
                                   TypeIntoCell(g, "25", Keys.Enter)
                               End Sub)
                            ' Enter commits the edit and must also leave edit mode.
                            Assert.False(Ui(Function() g.Grid.IsCurrentCellInEditMode))
                            Assert.Equal("25.0", Cell(g, 19, 21))
                            ' QuickFind reads the table back from the unit, so the asserts below
                            ' check what the unit holds.
                            QuickFind()
                            For Each c In {18, 19}
                                For Each r In {20, 21}
                                    ' The asserts in this class pair 25 degrees with 90 units, 100
                                    ' with 240, 24.5 with 89, 20 with 80 and 28.5 with 97. All of
                                    ' these fit units = 2 × degrees + 40.
                                    Assert.Equal(90, Raw(c, r))
                                    Assert.Equal("25.0", Cell(g, c, r))
                                Next
                            Next
                        End Sub)
    End Sub

    ''' <summary>
    ''' A click on the current cell after the window cleared its selection starts the edit with
    ''' nothing selected: the value goes to that cell only, not to the region edited before.
    ''' </summary>
    <Fact>
    Public Sub AnEditBegunOnTheCurrentCellWithNothingSelectedChangesThatCellOnly()
        KeepingTheTable(Sub()
                            Dim g As frmGrid = OpenGrid()
                            ' The block's first cell is recorded, to show later that the aborted
                            ' edit never reached it.
                            Dim before As Integer = Raw(18, 20)
                            Ui(Sub()
                                   SelectCells(g, 18, 20, 19, 21)
                                   ' Escape cancels the first edit, so the "5" is never stored.
                                   TypeIntoCell(g, "5", Keys.Escape)
                                   ' The current cell moves outside the old block, and the
                                   ' selection is emptied, so the next edit starts with nothing
                                   ' selected.
                                   g.Grid.CurrentCell = g.Grid(20, 22)
                                   g.Grid.ClearSelection()
                                   TypeIntoCell(g, "25", Keys.Enter)
                               End Sub)
                            Assert.Equal("25.0", Cell(g, 20, 22))
                            QuickFind()
                            Assert.Equal(90, Raw(20, 22))
                            ' The old block's cell is unchanged, which shows that the second edit
                            ' did not reuse the earlier selection.
                            Assert.Equal(before, Raw(18, 20))
                        End Sub)
    End Sub

    ''' <summary>
    ''' After a block is filled, a click on its current cell edits that cell alone: the click
    ''' narrows the selection before Mono begins the edit.
    ''' </summary>
    <Fact>
    Public Sub AClickOnTheCurrentCellOfABlockEditsThatCellOnly()
        KeepingTheTable(Sub()
                            Dim g As frmGrid = OpenGrid()
                            Ui(Sub()
                                   SelectCells(g, 18, 20, 19, 21)
                                   TypeIntoCell(g, "25", Keys.Enter)
                                   ' The click both narrows the selection and starts the edit,
                                   ' because EditingControl is used right after it with no
                                   ' BeginEdit.
                                   ClickCell(g, 18, 20)
                                   g.Grid.EditingControl.Text = "30"
                                   PressKey(g, Keys.Enter)
                               End Sub)
                            QuickFind()
                            Assert.Equal("30.0", Cell(g, 18, 20))
                            ' (19,21) keeps the block's 90 units, so the "30" went only to
                            ' (18,20).
                            Assert.Equal(90, Raw(19, 21))
                        End Sub)
    End Sub

    ''' <summary>
    ''' A menu shortcut's key messages (Alt+A's press and its release) begin no edit in the
    ''' table; a plain key press does.
    ''' </summary>
    <Fact>
    Public Sub OnlyAPlainKeyPressBeginsAnEdit()
        ' This test changes no cell, because the edit it starts is cancelled, so it does not use
        ' KeepingTheTable.
        Dim g As frmGrid = OpenGrid()
        Dim editing As New List(Of Boolean)
        Ui(Sub()
               SelectCells(g, 20, 22, 20, 22)
               ' These are the standard Windows message numbers: &H104 is WM_SYSKEYDOWN, the press
               ' of an Alt combination, &H101 is WM_KEYUP and &H100 is WM_KEYDOWN.
               For Each key As Message In {Message.Create(g.Grid.Handle, &H104, New IntPtr(Keys.A), IntPtr.Zero),
                                           Message.Create(g.Grid.Handle, &H101, New IntPtr(Keys.A), IntPtr.Zero),
                                           Message.Create(g.Grid.Handle, &H100, New IntPtr(Keys.D5), IntPtr.Zero)}
                   ' Raw messages are fed straight to WndProc, and edit mode is recorded after
                   ' each one.
                   CallProtected(g.Grid, "WndProc", key)
                   editing.Add(g.Grid.IsCurrentCellInEditMode)
               Next
               ' Escape ends the edit that the "5" began, so nothing is stored.
               PressKey(g, Keys.Escape)
           End Sub)
        Assert.Equal({False, False, True}, editing.ToArray())
    End Sub

    <Fact>
    Public Sub EscapeLeavesTheCellUntouched()
        KeepingTheTable(Sub()
                            Dim g As frmGrid = OpenGrid()
                            Dim before As String = Cell(g, 20, 22)
                            Ui(Sub()
                                   SelectCells(g, 20, 22, 20, 22)
                                   TypeIntoCell(g, "5", Keys.Escape)
                               End Sub)
                            Assert.Equal(before, Cell(g, 20, 22))
                            ' The edit's white background gives way to the table's colour, and the keys go to the table again.
                            Assert.Equal(Ui(Function() g.getGridColor(20, 22)), Ui(Function() g.Grid(20, 22).Style.BackColor))
                            ' The grid must have the keyboard focus again after the cancelled
                            ' edit.
                            Assert.True(Ui(Function() g.Grid.Focused))
                            QuickFind()
                            ' The cell is still unchanged after the read-back, so nothing was sent
                            ' to the unit.
                            Assert.Equal(before, Cell(g, 20, 22))
                        End Sub)
    End Sub

    <Fact>
    Public Sub AValueAboveTheTableLimitIsClampedTo100Degrees()
        KeepingTheTable(Sub()
                            Dim g As frmGrid = OpenGrid()
                            Ui(Sub()
                                   SelectCells(g, 21, 23, 21, 23)
                                   TypeIntoCell(g, "150", Keys.Enter)
                               End Sub)
                            ' A typed 150 is stored as 100.0 degrees, which the unit holds as 240
                            ' units.
                            Assert.Equal("100.0", Cell(g, 21, 23))
                            QuickFind()
                            Assert.Equal(240, Raw(21, 23))
                        End Sub)
    End Sub

    <Fact>
    Public Sub ToolbarAddAndDivideChangeTheSelection()
        KeepingTheTable(Sub()
                            Dim g As frmGrid = OpenGrid()
                            ' cal holds the cell in degrees, and the expected values below are
                            ' computed from it.
                            Dim start As Single = Ui(Function() arrayData.ignition.cal(18, 20))
                            Ui(Sub()
                                   Assert.True(main.ToolStrip2.Visible)
                                   ' The factor boxes are as wide as drawn, so a user can type into them.
                                   For Each box As ToolStripTextBox In {main.ToolStripAddSubText, main.ToolStripMultDivideText, main.ToolStripAfrText}
                                       ' Each hosted TextBox must be as wide as its
                                       ' ToolStripTextBox.
                                       Assert.Equal(box.Width, box.TextBox.Width)
                                   Next
                                   SelectCells(g, 18, 20, 19, 20)
                                   ' Add uses the value in its box, then Divide uses the value in
                                   ' its box. A cell at 20 degrees becomes (20 + 3) / 2 = 11.5.
                                   TypeInto(main.ToolStripAddSubText.TextBox, "3")
                                   main.ToolStripAddButton.PerformClick()
                                   TypeInto(main.ToolStripMultDivideText.TextBox, "2")
                                   main.ToolStripDivideButton.PerformClick()
                               End Sub)
                            QuickFind()
                            Assert.Equal(((start + 3) / 2).ToString("F1"), Cell(g, 19, 20))
                            ' The expected unit value comes from IgnitionAngleToEcuUnits, so the
                            ' assert follows the program's own conversion.
                            Assert.Equal(IgnitionAngleToEcuUnits((start + 3) / 2), Raw(18, 20))
                        End Sub)
    End Sub

    ''' <summary>Dividing by 0 in the toolbar box leaves the selected cells, and what the unit has, as they were.</summary>
    <Fact>
    Public Sub ToolbarDivideByZeroLeavesTheSelectionUnchanged()
        KeepingTheTable(Sub()
                            Dim g As frmGrid = OpenGrid()
                            ' The raw values of both selected cells are saved to compare after the
                            ' division by 0.
                            Dim start As Integer() = {Raw(18, 20), Raw(19, 20)}
                            Ui(Sub()
                                   SelectCells(g, 18, 20, 19, 20)
                                   TypeInto(main.ToolStripMultDivideText.TextBox, "0")
                                   main.ToolStripDivideButton.PerformClick()
                               End Sub)
                            QuickFind()
                            Assert.Equal(start, {Raw(18, 20), Raw(19, 20)})
                        End Sub)
    End Sub

    <Fact>
    Public Sub InterpolateAndWeightedAverageSmoothTheSelection()
        KeepingTheTable(Sub()
                            Dim g As frmGrid = OpenGrid()
                            Ui(Sub()
                                   ' Row 20 from 10 to 40 degrees; a 3x3 block of 20 with 28.5 in the middle.
                                   SelectCells(g, 18, 20, 18, 20) : TypeIntoCell(g, "10", Keys.Enter)
                                   SelectCells(g, 21, 20, 21, 20) : TypeIntoCell(g, "40", Keys.Enter)
                                   SelectCells(g, 18, 21, 20, 23) : TypeIntoCell(g, "20", Keys.Enter)
                                   SelectCells(g, 19, 22, 19, 22) : TypeIntoCell(g, "28.5", Keys.Enter)
                                   SelectCells(g, 18, 20, 21, 20)
                                   ' Interpolation across four cells from 10 to 40 steps by (40 -
                                   ' 10) / 3 = 10 degrees.
                                   g.menuInterpolate.PerformClick()
                                   SelectCells(g, 18, 21, 20, 23)
                                   ' Only the middle cell of the 3x3 block is checked after the
                                   ' weighted average.
                                   g.menuWeightedAverage.PerformClick()
                               End Sub)
                            QuickFind()
                            Assert.Equal({"10.0", "20.0", "30.0", "40.0"}, {Cell(g, 18, 20), Cell(g, 19, 20), Cell(g, 20, 20), Cell(g, 21, 20)})
                            ' (8 x 80 + 9 x 97) / 17 = 89 units, 24.5 degrees
                            Assert.Equal(89, Raw(19, 22))
                            Assert.Equal("24.5", Cell(g, 19, 22))
                        End Sub)
    End Sub

    <Fact>
    Public Sub CopyPasteAndUndo()
        KeepingTheTable(Sub()
                            Dim g As frmGrid = OpenGrid()
                            ' The paste target's text is kept to check the undo against.
                            Dim target As String = Cell(g, 21, 23)
                            Ui(Sub()
                                   SelectCells(g, 18, 22, 18, 22) : TypeIntoCell(g, "12.5", Keys.Enter)
                                   ' The source cell is selected again after its fill, before
                                   ' Copy.
                                   SelectCells(g, 18, 22, 18, 22)
                                   g.menuItemCopy.PerformClick()
                                   SelectCells(g, 21, 23, 21, 23)
                                   g.menuItemPaste.PerformClick()
                               End Sub)
                            Assert.Equal("12.5", Cell(g, 21, 23))
                            QuickFind()
                            Assert.Equal("12.5", Cell(g, 21, 23))
                            ' Undo reverts only the last change, the paste. The earlier 12.5 fill
                            ' at (18,22) stays.
                            Ui(Sub() g.menuUndo.PerformClick())
                            Assert.Equal(target, Cell(g, 21, 23))
                            Assert.Equal("12.5", Cell(g, 18, 22))
                            ' The undo also reaches the unit, which the second read-back shows.
                            QuickFind()
                            Assert.Equal(target, Cell(g, 21, 23))
                        End Sub)
    End Sub

    <Fact>
    Public Sub EnableIgnitionIsWrittenToTheUnit()
        Dim g As frmGrid = OpenGrid()
        ' The first check box in the table's menu strip is taken, and its text is asserted to make
        ' sure it is the right one.
        Dim box As MyToolStripCheckBox = Ui(Function() g.MenuStrip1.Items.OfType(Of MyToolStripCheckBox).First())
        Assert.Equal("Enable Ignition", Ui(Function() box.Text))
        Assert.True(Ui(Function() box.Checked))
        Try
            Ui(Sub() box.Checked = False)
            ' After the read-back the unit reports 0, and the box follows the unit's value.
            QuickFind()
            Assert.Equal(0, Ui(Function() engineData.ignitionEnable))
            Assert.False(Ui(Function() box.Checked))
        Finally
            ' Ignition is enabled again in Finally even if an assert failed. The assert after the
            ' Try checks that the unit received it.
            Ui(Sub() box.Checked = True)
            QuickFind()
        End Try
        Assert.Equal(1, Ui(Function() engineData.ignitionEnable))
    End Sub

    <Fact>
    Public Sub MarkerColoursAreKeptOnTheUnitAndShownAgainAfterFindEcu()
        Dim g As frmGrid = OpenGrid()
        ' The cell's old colour is used later to find the toolbar button that restores it.
        Dim before As Color = Ui(Function() arrayData.ignition.backgroundColor(24, 25))
        Dim marker As Color = Ui(Function() main.MarkerButton2.BackColor)
        Try
            Ui(Sub()
                   ' The block covers columns 23-24 and rows 24-25.
                   SelectCells(g, 23, 24, 24, 25)
                   main.MarkerButton2.PerformClick()
               End Sub)
            QuickFind()
            ' The marker colour survives the read-back, so it is stored on the unit.
            Assert.Equal(marker, Ui(Function() arrayData.ignition.backgroundColor(24, 25)))
            Assert.Equal(marker, Ui(Function() g.Grid(24, 25).Style.BackColor))
        Finally
            Ui(Sub()
                   g.Activate()
                   SelectCells(g, 23, 24, 24, 25)
                   ' First throws if no toolbar button has the old colour.
                   main.ToolStrip1.Items.OfType(Of ToolStripButton).First(Function(b) b.BackColor = before).PerformClick()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub SetupGradientColoursTheTableAndEnableGradientTurnsItOff()
        Dim g As frmGrid = OpenGrid()
        Dim marker As Color = Ui(Function() arrayData.ignition.backgroundColor(18, 23))
        ' The handler answers only the gradient dialog, with OK. Other dialogs are left to the
        ' program.
        OnDialog = Sub(f)
                       If TypeOf f Is frmGradient Then f.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                   End Sub
        Try
            Ui(Sub() main.toolStripGradientButton.PerformClick())
            Assert.True(Ui(Function() main.toolStripGradientEnable.Checked))
            ' Default range 0 (blue) to 35 (red); the default table holds 35 degrees at 5850 rpm.
            Assert.Equal(Color.FromArgb(255, 30, 0), Ui(Function() g.Grid(18, 23).Style.BackColor))
            ' Turning the gradient off brings back the marker colour kept for the cell.
            Ui(Sub() main.toolStripGradientEnable.Checked = False)
            Assert.Equal(marker, Ui(Function() g.Grid(18, 23).Style.BackColor))
        Finally
            OnDialog = Nothing
            ' The gradient is unchecked again in Finally in case an assert failed first.
            Ui(Sub() main.toolStripGradientEnable.Checked = False)
        End Try
    End Sub

    <Fact>
    Public Sub TracerMarksTheVisitedCellsInTheColourChosen()
        Dim g As frmGrid = OpenGrid()
        Dim original As Color = Ui(Function() IgnitionTracerColor)
        Dim chosen As Color
        ' enable is shared with the dialog handler. Finally sets it to False, so the same setup
        ' call then turns the tracer off and skips the colour dialog.
        Dim enable As Boolean = True
        OnDialog = Sub(f)
                       If TypeOf f Is frmGradient Then
                           f.Controls.OfType(Of CheckBox).First(Function(c) c.Text = "Enable Tracer").Checked = enable
                           f.Controls.OfType(Of RadioButton).First(Function(c) c.Text = "Solid color tracer").Checked = True
                           ' The colour dialog opens from the colour button after this answer returns.
                           f.BeginInvoke(Sub()
                                             ' The button with empty text is the one that opens
                                             ' the colour dialog.
                                             If enable Then f.Controls.OfType(Of Button).First(Function(b) b.Text = "").PerformClick()
                                             f.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                                         End Sub)
                       Else
                           ' The colour dialog: the user clicks a colour swatch, then OK.
                           Dim swatch As Control = All(Of Control)(f).First(Function(c) c.GetType.Name = "SmallColorControl" AndAlso SwatchColor(c).ToArgb <> original.ToArgb)
                           ' The colour is captured before the click, for comparison with
                           ' IgnitionTracerColor afterwards.
                           chosen = SwatchColor(swatch)
                           CallProtected(swatch, "OnClick", EventArgs.Empty)
                           All(Of Button)(f).First(Function(b) b.Text = "OK").PerformClick()
                       End If
                   End Sub
        Dim setup = Sub() ClickTracerButton(g, "Setup Tracer")
        Try
            Ui(setup)
            Assert.Equal(chosen.ToArgb, Ui(Function() IgnitionTracerColor.ToArgb))
            ' Tracer cells are painted only as live data visits them, so WaitFor allows time for
            ' that.
            Assert.True(WaitFor(Function() AllCells(g).Any(Function(c) c.Style.BackColor = IgnitionTracerColor)))
            Ui(Sub() ClickTracerButton(g, "Clear Tracer"))
            ' Clear Tracer must remove the colour from every cell.
            Assert.False(Ui(Function() AllCells(g).Any(Function(c) c.Style.BackColor = IgnitionTracerColor)))
        Finally
            enable = False
            Ui(setup)
            OnDialog = Nothing
            ' The original tracer colour is restored after the tracer has been turned off.
            Ui(Sub() IgnitionTracerColor = original)
        End Try
    End Sub

    ''' <summary>A click on one of the tracer buttons of the table's menu strip.</summary>
    Private Shared Sub ClickTracerButton(g As frmGrid, text As String)
        ' MyToolStripButton hosts a Button through Control, and that hosted button is the one
        ' clicked.
        CType(g.MenuStrip1.Items.OfType(Of MyToolStripButton).First(Function(b) b.Text = text).Control, Button).PerformClick()
    End Sub

    Private Shared Function SwatchColor(c As Control) As Color
        ' The swatch colour is read by reflection, from the public or non-public InternalColor
        ' property.
        Return CType(c.GetType.GetProperty("InternalColor", Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(c), Color)
    End Function

    <Fact>
    Public Sub TuningSliderTrimsLiveResetsAndAppliesToRedBlockAndFullTable()
        Dim s As frmSlider = Ui(Function() Forms.frmSlider)
        KeepingTheTable(Sub()
                            Ui(Sub() main.menuTuningSlider.PerformClick())
                            Dim bar As TrackBar = Ui(Function() s.Controls.OfType(Of TrackBar).First())
                            Dim click = Sub(text As String) All(Of Button)(s).First(Function(b) b.Text = text).PerformClick()
                            ' A bar value of 25 sets sliderIgnitionComp to 25, and the label shows
                            ' 2.5 degrees. The bar therefore counts tenths of a degree.
                            Ui(Sub() bar.Value = 25)
                            Assert.Equal(25, Ui(Function() CInt(sliderIgnitionComp)))
                            Assert.True(Ui(Function() s.Controls.OfType(Of Label).Any(Function(l) l.Text.StartsWith("Ignition Compensation: 2.5"))))
                            Ui(Sub() click("Reset"))
                            Assert.Equal(0, Ui(Function() CInt(sliderIgnitionComp)))
                            ' The red block is the live lookup cell pair; read it in the same step as the click.
                            Dim block() As Integer = Ui(Function()
                                                            ' The lookup pair and its raw value are read in the
                                                            ' same step as the apply, so the live lookup cannot
                                                            ' move between the read and the click.
                                                            Dim b() As Integer = {realTimeData.lookupRpm1, realTimeData.lookupLoad1, arrayData.ignition.raw(realTimeData.lookupRpm1, realTimeData.lookupLoad1)}
                                                            bar.Value = 10
                                                            click("Red Block")
                                                            Return b
                                                        End Function)
                            ' Cell (20,22) lies outside the red block, so it receives only the
                            ' full-table change.
                            Dim other As Integer = Raw(20, 22)
                            Ui(Sub()
                                   bar.Value = 20
                                   click("Full Table")
                               End Sub)
                            ' After Full Table is applied, the bar returns to 0.
                            Assert.Equal(0, Ui(Function() bar.Value))
                            QuickFind()
                            ' Bar 10 is 1 degree, or 2 units on the block, and bar 20 adds 4 units
                            ' to every cell. The block therefore gains 2 + 4.
                            Assert.Equal(block(2) + 2 + 4, Raw(block(0), block(1)))
                            Assert.Equal(other + 4, Raw(20, 22))
                        End Sub)
        Ui(Sub() s.Close())
        ' Closing the slider also resets the compensation to 0.
        Assert.Equal(0, Ui(Function() CInt(sliderIgnitionComp)))
    End Sub

    <Fact>
    Public Sub EcuNotesAreKeptOnTheUnitAndShownOnTheStatusBar()
        Dim n As frmNotes = Ui(Function() Forms.frmNotes)
        ' The save helper types into the first text box and presses Save.
        Dim save = Sub(text As String)
                       n.Controls.OfType(Of TextBox).First().Text = text
                       n.Controls.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                   End Sub
        ' RTrim drops trailing spaces, so the restore saves only the note text.
        Dim before As String = Ui(Function() RTrim(arrayData.infoString))
        Try
            Ui(Sub() main.menuEcuNotes.PerformClick())
            Ui(Sub() save("Plugs gapped 0.8 mm"))
            Assert.Equal("ECU Notes: Plugs gapped 0.8 mm", Ui(Function() main.ecuNotesLabel.Text))
            Ui(Sub()
                   n.Close()
                   ' Emptying the PC copy means the status bar after the read-back can only show
                   ' text that came from the unit.
                   arrayData.infoString = ""
               End Sub)
            QuickFind()
            Assert.Equal("ECU Notes: Plugs gapped 0.8 mm", Ui(Function() main.ecuNotesLabel.Text))
            ' Clicking the notes label opens the notes window, filled with the unit's text.
            Ui(Sub() main.ecuNotesLabel.PerformClick())
            Assert.True(Ui(Function() n.Visible))
            Assert.Equal("Plugs gapped 0.8 mm", Ui(Function() n.Controls.OfType(Of TextBox).First().Text))
        Finally
            Ui(Sub()
                   ' The original notes are saved back in Finally.
                   save(before)
                   n.Close()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub SaveSettingsToEcuFromTheMenuAndBothButtons()
        Messages.Clear()
        Ui(Sub()
               ' The menu and both buttons each must show "Save Success" and leave dataChangedFlag
               ' cleared.
               main.MenuSaveEcuData.PerformClick()
               main.SaveButton.PerformClick()
               main.ToolStripButton1.PerformClick()
           End Sub)
        Assert.Equal({"Save Success", "Save Success", "Save Success"}, Messages.ToArray())
        Assert.False(Ui(Function() dataChangedFlag))
    End Sub

    <Fact>
    Public Sub APasswordIsAskedForAtTheNextFindEcuAndAWrongOneReducesTheProgram()
        ' The handler reads typed when the dialog opens, so changing it between steps sets the
        ' next answer.
        Dim typed As String = ""
        OnDialog = Sub(f)
                       If TypeOf f Is frmPassword2 Then
                           ' Every text box in the password dialog gets the same text.
                           For Each box As TextBox In f.Controls.OfType(Of TextBox)
                               box.Text = typed
                           Next
                           ' OK may show a message box, answered after this answer returns.
                           f.BeginInvoke(Sub() f.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick())
                       End If
                   End Sub
        Try
            typed = "tuner1"
            Messages.Clear()
            Ui(Sub() main.MenuPassword.PerformClick())
            Assert.Equal("Password sent to the ECU." & vbCrLf & "Use Save Settings to ECU to keep it.", Messages.Single())
            typed = "tuner2"
            QuickFind()
            Assert.Contains("Incorrect Password! " & vbNewLine & "You have reduced access to the ECU", Messages)
            Assert.False(Ui(Function() passwordValidFlag))
            ' Or combines the three flags, so the assert passes only if all three controls are
            ' disabled.
            Assert.False(Ui(Function() main.MenuTuning.Enabled Or main.SaveButton.Enabled Or main.IgnitionButton.Enabled))
            ' Find ECU must stay enabled, so the user can retry with another password.
            Assert.True(Ui(Function() main.MenuFindEcu.Enabled))
            typed = "tuner1"
            ' With the right password, the next find gives back full access.
            QuickFind()
            Assert.True(Ui(Function() passwordValidFlag And main.MenuTuning.Enabled))
        Finally
            typed = ""
            ' Finally sends a new password from typed as set here, then finds the ECU again. The
            ' asserts after the Try check that no warning was shown and access is valid.
            Ui(Sub() main.MenuPassword.PerformClick())
            OnDialog = Nothing
            Messages.Clear()
            QuickFind()
        End Try
        Assert.DoesNotContain("Incorrect Password! " & vbNewLine & "You have reduced access to the ECU", Messages)
        Assert.True(Ui(Function() passwordValidFlag))
    End Sub

    <Fact>
    Public Sub MessageBoxAnswersWithTheButtonPressed()
        ' The queued "No" answers this YesNoCancel box. The box returns the matching enum value
        ' and records its prompt in Messages.
        Answers.Enqueue("No")
        Assert.Equal(myMsgBoxAnswer.No, Ui(Function() main.myMsgBox("Keep the changes?", myMsgBoxType.YesNoCancel)))
        Assert.Equal("Keep the changes?", Messages.Last())
    End Sub

    <Fact>
    Public Sub ResizingTheMainWindowKeepsTheBigSaveButtonAtTheRightEdge()
        Dim width As Integer = Ui(Function() main.Width)
        Try
            ' After the window shrinks by 150 pixels, ToolStrip3 must end exactly at the client
            ' area's right edge.
            Ui(Sub() main.Width = width - 150)
            Assert.Equal(Ui(Function() main.ClientSize.Width), Ui(Function() main.ToolStrip3.Right))
        Finally
            Ui(Sub() main.Width = width)
        End Try
        ' The same check runs again after the original width is restored.
        Assert.Equal(Ui(Function() main.ClientSize.Width), Ui(Function() main.ToolStrip3.Right))
    End Sub

    Private Shared Function AllCells(g As frmGrid) As List(Of DataGridViewCell)
        ' The list holds every cell of every row in one flat sequence, for the colour searches in
        ' the tracer test.
        Return g.Grid.Rows.Cast(Of DataGridViewRow).SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell)).ToList()
    End Function

End Class
