Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices

''' <summary>
''' The Display menu and Data Log jobs, run through the program's own handlers against the ECU
''' stand-in. File dialogs are answered as a user would (a path typed into the file-name box, then
''' Open or Save), colour dialogs with the colour a user would pick.
''' </summary>
<Collection("Program")>
Public Class DisplayJobsTests
    ''' <summary>
    ''' Shared temporary folder for the layout file, the data log folder and the CSV exports;
    ''' CleanLog removes only its .peLog files, so each test that writes a CSV deletes that file
    ''' itself.
    ''' </summary>
    Private Shared ReadOnly Folder As String = TempFolder("display-jobs")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so Program.Start runs before every test. The
    ''' Collection attribute keeps these tests from running in parallel with other classes in the
    ''' same collection, since they all share the one running program.
    ''' </summary>
    Public Sub New()
        Program.Start()
    End Sub

    ''' <summary>
    ''' Ampersands are stripped because they mark mnemonic letters in WinForms button text, so
    ''' "&amp;OK" matches "OK". First throws when no button matches, which fails the calling test.
    ''' </summary>
    Private Shared Function ButtonOf(root As Control, text As String) As Button
        Return All(Of Button)(root).First(Function(b) b.Text.Replace("&", "") = text)
    End Function

    ''' <summary>Answers the next colour dialog with the colour a user picks.</summary>
    Private Shared Sub NextColorDialog(picked As Color)
        ' The handler sets OnDialog back to Nothing before doing anything else, so it answers
        ' exactly one dialog and a later dialog is not answered with the same colour by accident.
        OnDialog = Sub(f)
                       OnDialog = Nothing
                       ' The shown dialog form keeps its ColorDialog in a non-public instance
                       ' field named "owner"; reflection reads it so the colour can be set on the
                       ' dialog itself before OK is pressed.
                       Dim dialog As ColorDialog = CType(f.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), ColorDialog)
                       dialog.Color = picked
                       ButtonOf(f, "OK").PerformClick()
                   End Sub
    End Sub

    ''' <summary>Calls one of the program's private event handlers, as the event would.</summary>
    Private Shared Sub Raise(target As Object, handler As String, ParamArray args() As Object)
        ' Finds a non-public instance method by name and passes the arguments positionally. For
        ' ProcessCmdKey the Message goes in as a boxed copy, so any change the handler makes to it
        ' is not seen by the caller.
        target.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Sub

    ' ---------------------------------------------------------------- live data windows

    <Fact>
    Public Sub DataAndUserDataFollowTheUnit()
        Try
            ' Both live windows are opened in one call, and both are closed in the Finally block
            ' even when an assertion fails.
            Ui(Sub()
                   main.MenuData.PerformClick()
                   main.menuUserData.PerformClick()
               End Sub)
            ' rpm is captured inside the first wait so that the second wait can prove the cell
            ' changes again after matching, which shows the grid keeps refreshing rather than
            ' being filled once.
            Dim rpm As String = ""
            Assert.True(WaitFor(Function()
                                    ' Row 0, column 1 is the RPM value cell; it must equal the
                                    ' unit's current rpm formatted with no decimals, e.g. 3012.7
                                    ' shows as "3013".
                                    rpm = CStr(Forms.frmData.dataGrid(1, 0).Value)
                                    Return rpm = Format(realTimeData.rpm.cal, "0")
                                End Function))
            Assert.True(WaitFor(Function() CStr(Forms.frmData.dataGrid(1, 0).Value) <> rpm))
            ' Column 0 of the user grid holds the channel names, so row 0 must match the name of
            ' analog channel 0.
            Assert.Equal(Ui(Function() engineData.analogChannelName(0).nameString), Ui(Function() CStr(Forms.frmDataUser.dataGrid(0, 0).Value)))
            ' User values are shown with two decimals, so 1.5 must read "1.50".
            Assert.True(WaitFor(Function() CStr(Forms.frmDataUser.dataGrid(1, 0).Value) = realTimeData.userAnalog(0).userValue.ToString("F2")))
        Finally
            Ui(Sub()
                   Forms.frmData.Close()
                   Forms.frmDataUser.Close()
               End Sub)
        End Try
    End Sub

    ' ---------------------------------------------------------------- data displays

    <Fact>
    Public Sub DisplayLayoutIsSavedToAFileAndReadBack()
        ' Size and the 27 name bytes of display 1 are copied out first and written back in
        ' Finally, because the test changes them in the program's shared arrays.
        Dim layoutFile As String = Path.Combine(Folder, "layout.peDisp")
        Dim display As frmDisplay = Ui(Function() main.frmDisplayArray(1))
        Dim size As Byte = Ui(Function() myDisplaySize(1))
        Dim names(26) As Byte
        Ui(Sub()
               For i As Integer = 0 To 26
                   names(i) = myDisplayNames(i, 1)
               Next
           End Sub)
        Ui(Sub() main.menuDisplay1.PerformClick())
        ' In the context menu the first combo box is the display size and the third is the name of
        ' the first cell.
        Dim sizeCombo As ToolStripComboBox = Ui(Function() display.ContextMenuStrip1.Items.OfType(Of ToolStripComboBox).First())
        Dim firstName As ToolStripComboBox = Ui(Function() display.ContextMenuStrip1.Items.OfType(Of ToolStripComboBox).ElementAt(2))
        Try
            Ui(Sub()
                   ' Size index 9 is "2 X 4": 2 rows and 4 name/value pairs per row, so 8 columns,
                   ' as the assertion below expects. The default "2 X 3" gives 6 columns in the
                   ' same way.
                   sizeCombo.SelectedIndex = 9                 ' 2 X 4
                   firstName.SelectedIndex = 10                ' Battery
               End Sub)
            Dim grid As DataGridView = Ui(Function() All(Of DataGridView)(display).First())
            Assert.Equal({2, 8, "Battery"}, Ui(Function() New Object() {grid.RowCount, grid.ColumnCount, grid(0, 0).Value}))
            ' The file dialog answer must be queued before the click, because Save opens the
            ' dialog during the click.
            NextFileDialog(layoutFile)
            Ui(Sub() display.menuSave.PerformClick())
            ' The saved layout has a fixed length of 30 bytes, so any change to what Save writes
            ' shows up here.
            Assert.Equal(30L, New FileInfo(layoutFile).Length)

            ' Default resets the grid to 2 X 3 with RPM first; reading the file must then bring
            ' back both the size and the first name.
            Ui(Sub() display.menuDefault1.PerformClick())
            Assert.Equal({2, 6, "RPM", "Display Size: 2 X 3"}, Ui(Function() New Object() {grid.RowCount, grid.ColumnCount, grid(0, 0).Value, sizeCombo.Text}))
            NextFileDialog(layoutFile)
            Ui(Sub() display.menuRead.PerformClick())
            Assert.Equal({2, 8, "Battery", "Display Size: 2 X 4"}, Ui(Function() New Object() {grid.RowCount, grid.ColumnCount, grid(0, 0).Value, sizeCombo.Text}))
            ' Columns alternate name and value, so column 1 is the battery value: its calibrated
            ' number in its own format with the unit appended directly and no space, unlike the
            ' real-time plot labels.
            Assert.True(WaitFor(Function() CStr(grid(1, 0).Value) = Format(realTimeData.battery.cal, realTimeData.battery.format) & realTimeData.battery.unit))
        Finally
            ' The name bytes go back into the shared array before the combos are set; the
            ' first-name combo is set from names(0), which relies on a stored name byte being that
            ' combo's index, just as index 10 selected Battery above.
            Ui(Sub()
                   For i As Integer = 0 To 26
                       myDisplayNames(i, 1) = names(i)
                   Next
                   firstName.SelectedIndex = names(0)
                   sizeCombo.SelectedIndex = size
                   display.Close()
               End Sub)
        End Try
    End Sub

    ' ---------------------------------------------------------------- 3D plots

    <Fact>
    Public Sub ThreeDPlotsAreDrawnFromTheTablesZoomedAndRotated()
        Dim plot As frm3dPlot = Ui(Function() frm3DIgnitionPlot)
        ' Renders the whole form into a new bitmap of its current size, so pictures taken before
        ' and after a change can be compared.
        Dim picture As Func(Of Bitmap) = Function()
                                             Dim b As New Bitmap(plot.Width, plot.Height)
                                             plot.DrawToBitmap(b, New Rectangle(0, 0, b.Width, b.Height))
                                             Return b
                                         End Function
        ' Declared outside the Try, so the width read after opening can be compared once the size
        ' has been increased.
        Dim size As Integer
        Try
            Ui(Sub() main.Menu3dIgnition.PerformClick())
            Dim first As Bitmap = Ui(picture)
            size = Ui(Function() plot.Width)
            Assert.Equal("Ignition Table", Ui(Function() plot.Label1.Text))
            ' At least one pixel on the middle row must be exactly yellow, which shows the table
            ' surface was actually drawn.
            Assert.Contains(Enumerable.Range(0, first.Width), Function(x) first.GetPixel(x, first.Height \ 2).ToArgb() = Color.Yellow.ToArgb())

            ' Sends Left through ProcessCmdKey, the same path a key press takes, which turns the
            ' plot.
            Ui(Sub() Raise(plot, "ProcessCmdKey", New Message(), Keys.Left))
            Dim turned As Bitmap = Ui(picture)
            Ui(Sub() plot.MenuZoomIn.PerformClick())
            Dim zoomed As Bitmap = Ui(picture)
            ' The fingerprints must differ after turning, and again after zooming, so each step
            ' changes the drawing.
            Assert.NotEqual(Pixels(first), Pixels(turned))
            Assert.NotEqual(Pixels(turned), Pixels(zoomed))
            Ui(Sub() plot.MenuIncreaseSize.PerformClick())
            ' Increase Size grows the width by 5 percent, e.g. 600 becomes 630; CInt rounds the
            ' product the same way the assertion expects.
            Assert.Equal(CInt(size * 1.05), Ui(Function() plot.Width))

            ' The parameter plot draws the compensation table whose window has the focus.
            Ui(Sub()
                   ' The graph window is opened first, then the compensation window, which takes
                   ' the focus, so the graph must show that table's title.
                   main.menu3dGraph.PerformClick()
                   main.menuAIcomp.PerformClick()
               End Sub)
            Assert.True(WaitFor(Function() frm3dGraph.Label1.Text = "Air Temp Comp Ign"))
        Finally
            ' Each step is undone in reverse: size, zoom and rotation go back, then both plots are
            ' closed, and so is the compensation window.
            Ui(Sub()
                   plot.MenuDecreaseSize.PerformClick()
                   plot.MenuZoomOut.PerformClick()
                   Raise(plot, "ProcessCmdKey", New Message(), Keys.Right)
                   plot.MenuClose.PerformClick()
                   frm3dGraph.MenuClose.PerformClick()
                   main.frmCompArray(0).Close()
               End Sub)
        End Try
    End Sub

    ''' <summary>
    ''' Makes a fingerprint of a bitmap from every third pixel in each direction, combined as a
    ''' rolling hash modulo 1000000007. The sum stays below the modulus in size, so sum times 31
    ''' plus a colour fits easily in a Long. Two pictures that differ only in pixels that are
    ''' skipped give the same string.
    ''' </summary>
    Private Shared Function Pixels(b As Bitmap) As String
        Dim sum As Long
        For y As Integer = 0 To b.Height - 1 Step 3
            For x As Integer = 0 To b.Width - 1 Step 3
                sum = (sum * 31 + b.GetPixel(x, y).ToArgb()) Mod 1000000007L
            Next
        Next
        Return sum.ToString()
    End Function

    ' ---------------------------------------------------------------- real time plot

    <Fact>
    Public Sub RealTimePlotRecordsTheChosenChannelsInTheirRanges()
        Dim plot As frmRealTimePlot = Ui(Function() Forms.frmRealTimePlot)
        Try
            Ui(Sub() main.MenuRealTimePlot.PerformClick())
            Dim panel As Panel = plot.LeftPanel
            Dim start As Button = Ui(Function() ButtonOf(panel, "Start"))
            ' The channel combos and max boxes are picked by their order in the left panel: combos
            ' 2 and 3 are channels 3 and 4, and text box 0 is channel 1's maximum.
            Dim channel3 As ComboBox = Ui(Function() All(Of ComboBox)(panel)(2))
            Dim channel4 As ComboBox = Ui(Function() All(Of ComboBox)(panel)(3))
            Dim max1 As TextBox = Ui(Function() All(Of TextBox)(panel)(0))
            ' The old maximum is kept so it can be written back and committed before the test
            ' ends.
            Dim oldMax As String = Ui(Function() max1.Text)
            ' The four time ranges 5, 15, 30, 60 s show side by side.
            Dim ranges As List(Of Rectangle) = Ui(Function() All(Of RadioButton)(plot).Select(Function(r) r.Bounds).ToList())
            ' The pairs 5/15 and 30/60 must not overlap horizontally; And evaluates both
            ' comparisons.
            Assert.True(ranges(0).Right <= ranges(1).Left And ranges(2).Right <= ranges(3).Left)
            Ui(Sub()
                   ' Index 11 is lambda and index 4 is ignition angle, as the program lists its
                   ' channels.
                   channel3.SelectedIndex = 11                 ' lambda
                   channel4.SelectedIndex = 4                  ' ignition angle
                   start.PerformClick()
               End Sub)
            ' While recording, the button reads "Stop"; clicking it again stops the recording.
            Assert.Equal("Stop", Ui(Function() start.Text))
            ' Returns Nothing until the interval label exists, so the wait can poll it safely.
            Dim interval As Func(Of Label) = Function() All(Of Label)(plot).FirstOrDefault(Function(l) l.Text.StartsWith("Interval A->B: "))
            Assert.True(WaitFor(Function() interval() IsNot Nothing))
            ' Cursors A and B sit 10 samples (1 s) apart.
            Dim seconds As Single = Ui(Function() CSng(interval().Text.Substring(15)))
            ' The range 0.7 to 1.3 s allows for timing jitter around the expected 1 s.
            Assert.InRange(seconds, 0.7F, 1.3F)
            ' Live channel labels put a space between the value and the unit, e.g. "12.5 deg".
            Assert.True(WaitFor(Function() All(Of Label)(panel).Any(Function(l) l.Text = realTimeData.ignition.cal.ToString(realTimeData.ignition.format) & " " & realTimeData.ignition.unit)))
            ' AndAlso waits first for a nonzero lambda, then looks for its label, so a zero
            ' reading read before the unit starts sending cannot satisfy the test.
            Assert.True(WaitFor(Function() realTimeData.lambda.cal <> 0 AndAlso All(Of Label)(panel).Any(Function(l) l.Text = realTimeData.lambda.cal.ToString(realTimeData.lambda.format) & " " & realTimeData.lambda.unit)))

            Ui(Sub()
                   max1.Text = "6000"
                   ' Typing alone does not commit the maximum; the lost-focus handler is raised to
                   ' apply it, as leaving the box would.
                   Raise(plot, "maxTextLostFocus", max1, EventArgs.Empty)
                   All(Of RadioButton)(plot).First(Function(r) r.Text = "5").PerformClick()
                   start.PerformClick()
               End Sub)
            ' After a stop, the accepted maximum remains and the button is back to "Start".
            Assert.Equal({"6000", "Start"}, Ui(Function() New String() {max1.Text, start.Text}))
            Ui(Sub()
                   ' A maximum of -5 is below the minimum, so it is refused with a message and the
                   ' box returns to the last accepted value, 6000.
                   max1.Text = "-5"
                   Raise(plot, "maxTextLostFocus", max1, EventArgs.Empty)
               End Sub)
            Assert.Equal("Max must be greater that Min!", Messages.Last())
            Assert.Equal("6000", Ui(Function() max1.Text))
            ' The maximum, both channels and the 15 s range are put back because the plot's
            ' settings outlive this test.
            Ui(Sub()
                   max1.Text = oldMax
                   Raise(plot, "maxTextLostFocus", max1, EventArgs.Empty)
                   channel3.SelectedIndex = 0
                   channel4.SelectedIndex = 0
                   All(Of RadioButton)(plot).First(Function(r) r.Text = "15").PerformClick()
               End Sub)
        Finally
            Ui(Sub() plot.Close())
        End Try
    End Sub

    ' ---------------------------------------------------------------- compensation factors

    <Fact>
    Public Sub IgnitionFactorsShowTheBaseAngleInTheChosenRange()
        Dim factors As frmFactors = Ui(Function() main.frmIgnitionFactors)
        ' The factors window is closed afterwards only when it was not already shown before the
        ' test.
        Dim wasOpen As Boolean = Ui(Function() factors.Visible)
        Try
            Ui(Sub()
                   main.MenuIgnitionFactor.PerformClick()
                   ' Plot range index 2 puts -20 and 20 on the window's scale labels, each of them
                   ' twice.
                   factors.PlotCombo.SelectedIndex = 2
               End Sub)
            Dim labels As List(Of String) = Ui(Function() factors.Controls.OfType(Of Label).Select(Function(l) l.Text).ToList())
            Assert.Equal(2, labels.Where(Function(t) t = "-20").Count)
            Assert.Equal(2, labels.Where(Function(t) t = "20").Count)
            ' With no compensation active the unit's base angle is the computed one.
            Assert.True(WaitFor(Function()
                                    Dim texts = factors.Controls.OfType(Of Label).Select(Function(l) l.Text).ToList()
                                    ' Both values are compared at one decimal, so 14.96 shows as
                                    ' "Base Ignition 15.0"; the two labels can only match each
                                    ' other when no compensation changes the angle.
                                    Return texts.Contains("Base Ignition " & Format(realTimeData.ignition.cal, "F1")) And
                                           texts.Contains("Computed Ignition " & Format(realTimeData.ignition.cal, "F1"))
                                End Function))
        Finally
            Ui(Sub()
                   factors.PlotCombo.SelectedIndex = 0
                   If Not wasOpen Then factors.Close()
               End Sub)
        End Try
    End Sub

    ' ---------------------------------------------------------------- system colours

    <Fact>
    Public Sub SystemColorsAreAppliedToTheOpenIgnitionGrid()
        Dim colors As frmSystemColors = Ui(Function() Forms.frmSystemColors)
        ' The marker the first cell of the table carries.
        Dim index As Integer = Ui(Function() Array.IndexOf(IgnitionArrayMarkerColor, arrayData.ignition.backgroundColor(0, 0)))
        ' The marker colour and the background are saved so the Finally block can answer the same
        ' dialogs with the original colours.
        Dim marker As Color = Ui(Function() IgnitionArrayMarkerColor(index))
        Dim background As Color = Ui(Function() IgnitionFormsBackGroundColor)
        Dim grid As frmGrid = Ui(Function() main.frmIgnitionGrid)
        Try
            Ui(Sub()
                   main.MenuIgnition.PerformClick()
                   main.MenuSystemColors.PerformClick()
               End Sub)
            ' Each colour answer is queued just before its button, because the click opens the
            ' dialog; the order of the answers must match the order of the clicks.
            NextColorDialog(Color.FromArgb(255, 200, 160, 0))
            Ui(Sub() ButtonOf(colors, "Ignition Background").PerformClick())
            NextColorDialog(Color.FromArgb(255, 10, 20, 200))
            ' Marker buttons are numbered from 1, so marker index 0 is "Ignition Marker #1".
            Ui(Sub() ButtonOf(colors, "Ignition Marker #" & (index + 1)).PerformClick())
            Assert.Equal(Color.FromArgb(255, 200, 160, 0).ToArgb(), Ui(Function() grid.BackColor.ToArgb()))
            Dim cells As DataGridView = Ui(Function() All(Of DataGridView)(grid).First())
            ' At least one cell style must carry the new marker colour, which shows the open grid
            ' was recoloured at once.
            Assert.True(Ui(Function() cells.Rows.Cast(Of DataGridViewRow).Any(Function(r) r.Cells.Cast(Of DataGridViewCell).Any(Function(c) c.Style.BackColor.ToArgb() = Color.FromArgb(255, 10, 20, 200).ToArgb()))))
        Finally
            NextColorDialog(background)
            Ui(Sub() ButtonOf(colors, "Ignition Background").PerformClick())
            NextColorDialog(marker)
            Ui(Sub() ButtonOf(colors, "Ignition Marker #" & (index + 1)).PerformClick())
            Ui(Sub()
                   colors.Close()
                   ' After the colours are restored, the markers are set up again so the grid
                   ' shows the original marker colours.
                   main.SetupMarkers(0)
               End Sub)
        End Try
    End Sub

    ' ---------------------------------------------------------------- window handling

    <Fact>
    Public Sub CloseCurrentAndCloseAllWindowsThenResetPositions()
        Dim display As frmDisplay = Ui(Function() main.frmDisplayArray(0))
        ' Open the plot, go to the ignition table and back to the plot, which is then current.
        Ui(Sub()
               main.MenuRealTimePlot.PerformClick()
               main.MenuIgnition.PerformClick()
               Forms.frmRealTimePlot.Activate()
           End Sub)
        Assert.True(WaitFor(Function() windowWithFocus = frmRealTimePlotWindowNumber))
        Ui(Sub() main.menuCloseCurrentWindow.PerformClick())
        ' Or evaluates both sides: the form must be hidden and its saved window entry must no
        ' longer be marked open.
        Assert.False(Ui(Function() Forms.frmRealTimePlot.Visible Or saveWindow(frmRealTimePlotWindowNumber).open))

        ' Close All hides the shown windows and keeps every window for the next open.
        Dim children As Integer = Ui(Function() main.MdiChildren.Length)
        ' The window count before and after Close All must match, so the windows are hidden and
        ' not disposed.
        Ui(Sub() main.menuCloseAllWindows.PerformClick())
        Assert.Empty(Ui(Function() main.MdiChildren.Where(Function(f) f.Visible).ToList()))
        Assert.Equal(children, Ui(Function() main.MdiChildren.Length))

        ' Reset puts the default windows back where they belong, the main window too.
        Ui(Sub()
               ' Display 0 is shown and moved 100 pixels down, so Reset must visibly put its top
               ' back to the saved value.
               main.menuDisplay0.PerformClick()
               display.Top += 100
               main.menuResetWindowPositions.PerformClick()
           End Sub)
        Assert.True(Ui(Function() display.Visible And main.frmIgnitionGrid.Visible))
        Assert.Equal(Ui(Function() saveWindow(frmDisplay0WindowNumber).top), Ui(Function() display.Top))
        Assert.Equal(Ui(Function() saveWindow(frmMainWindowNumber).width), Ui(Function() main.Width))
    End Sub

    ''' <summary>A window brought to the front closes with Close Current Window, then the one in front after it.</summary>
    <Fact>
    Public Sub CloseCurrentWindowClosesTheWindowInFrontThenTheNext()
        ' System Colors is opened first and display 0 after it, so display 0 is in front and
        ' closes first.
        Dim display As frmDisplay = Ui(Function() main.frmDisplayArray(0))
        Try
            Ui(Sub()
                   main.MenuSystemColors.PerformClick()
                   main.menuDisplay0.PerformClick()
               End Sub)
            Ui(Sub() main.menuCloseCurrentWindow.PerformClick())
            Assert.False(Ui(Function() display.Visible))
            Assert.True(Ui(Function() Forms.frmSystemColors.Visible))
            Ui(Sub() main.menuCloseCurrentWindow.PerformClick())
            Assert.False(Ui(Function() Forms.frmSystemColors.Visible))
        Finally
            ' Display 0 is shown again so the test leaves it as it found it.
            Ui(Sub() main.menuDisplay0.PerformClick())
        End Try
    End Sub

    ''' <summary>
    ''' Opened once for the class with a null name, which makes Xlib use the DISPLAY environment
    ''' variable; these tests need a running X server.
    ''' </summary>
    Private Shared ReadOnly XDisplay As IntPtr = XOpenDisplay(IntPtr.Zero)

    <DllImport("libX11")>
    Private Shared Function XOpenDisplay(name As IntPtr) As IntPtr
    End Function

    <DllImport("libX11")>
    Private Shared Function XQueryTree(display As IntPtr, window As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef count As Integer) As Integer
    End Function

    ''' <summary>
    ''' Whether the display server shows the child window above all others: its frame (the parent
    ''' of its handle) is the last in the list of the frames, bottom first.
    ''' </summary>
    Private Shared Function ShownInFront(child As Form) As Boolean
        ' XQueryTree lists a window's children in stacking order, bottom first, so the window on
        ' top is the last one in the list.
        Dim root, frame, area, children As IntPtr, count As Integer
        ' First step up the tree: the parent of the form's handle is its frame.
        XQueryTree(XDisplay, child.Handle, root, frame, children, count)
        XQueryTree(XDisplay, frame, root, area, children, count)
        ' The window argument is passed by value before area is overwritten, so this lists the
        ' children of the area found in the step before; the new value written into area is not
        ' used.
        XQueryTree(XDisplay, area, root, area, children, count)
        ' Reads the last pointer in the children array, at offset (count - 1) times the pointer
        ' size, and compares it with the form's frame.
        Return Marshal.ReadIntPtr(children, (count - 1) * IntPtr.Size) = frame
    End Function

    ''' <summary>A window opened over the ignition table, closed and opened again comes up in front.</summary>
    <Fact>
    Public Sub AWindowOpenedAgainComesUpInFront()
        Dim display As frmDisplay = Ui(Function() main.frmDisplayArray(1))
        Try
            ' Display 1 is opened over the ignition table, closed, and opened again; it must then
            ' be on top at the display server, not just marked visible.
            Ui(Sub() main.MenuIgnition.PerformClick())
            Ui(Sub() main.menuDisplay1.PerformClick())
            Ui(Sub() main.menuCloseCurrentWindow.PerformClick())
            Ui(Sub() main.menuDisplay1.PerformClick())
            Assert.True(WaitFor(Function() ShownInFront(display), 3))
        Finally
            Ui(Sub() display.Visible = False)
        End Try
    End Sub

    ''' <summary>
    ''' A window the user moved and resized inside the main window opens there again once closed,
    ''' and that place is the one the config file keeps.
    ''' </summary>
    <Fact>
    Public Sub AMovedWindowOpensAgainWhereItWasLeft()
        Dim factors As frmFactors = Ui(Function() main.frmIgnitionFactors)
        Dim moved As Rectangle, before As windowType
        Try
            Ui(Sub()
                   main.MenuIgnitionFactor.PerformClick()
                   before = saveWindow(frmIgnitionFactorsWindowNumber)
                   ' Moves the window 40 pixels left and 60 down, and makes it 30 wider and 20
                   ' taller.
                   factors.Bounds = New Rectangle(factors.Left - 40, factors.Top + 60, factors.Width + 30, factors.Height + 20)
               End Sub)
            ' A move made by code ends in ResizeEnd here once the display server answers; a user's
            ' drag inside the main window does not, and leaves the place saved before.
            WaitFor(Function() saveWindow(frmIgnitionFactorsWindowNumber).left = factors.Left, 5)
            ' The bounds are read back after the wait, since the place the window really ended at
            ' is what must be saved and restored.
            moved = Ui(Function() factors.Bounds)
            ' The drag ends as Mono's window manager ends it: the window lets go of the mouse.
            Ui(Sub()
                   ' The saved entry is set back to the place from before the move, so only the
                   ' end of the drag can record the new place.
                   saveWindow(frmIgnitionFactorsWindowNumber) = before
                   ' Taking and then releasing the mouse capture ends the drag.
                   factors.Capture = True
                   factors.Capture = False
               End Sub)
            Ui(Sub() main.menuCloseCurrentWindow.PerformClick())
            Assert.False(Ui(Function() factors.Visible))
            Dim kept As windowType = Ui(Function() saveWindow(frmIgnitionFactorsWindowNumber))
            ' The place that Close keeps in saveWindow must be exactly the moved bounds.
            Assert.Equal(moved, New Rectangle(kept.left, kept.top, kept.width, kept.height))
            Ui(Sub() main.MenuIgnitionFactor.PerformClick())
            Assert.Equal(moved, Ui(Function() factors.Bounds))
        Finally
            ' Resetting the positions undoes the move for the tests that follow.
            Ui(Sub() main.menuResetWindowPositions.PerformClick())
        End Try
    End Sub

    ''' <summary>
    ''' Messages is cleared first, so the copy must produce exactly one message.
    ''' </summary>
    <Fact>
    Public Sub CopyDisplayToClipboardThenPrintIt()
        Messages.Clear()
        Ui(Sub() main.menuCopyToClipboard.PerformClick())
        Assert.Equal({"Display copied to the clipboard."}, Messages.ToArray())
        Assert.True(Ui(Function() Clipboard.ContainsImage()))

        ' Answers the print dialog with OK once; the handler clears itself before clicking.
        OnDialog = Sub(f)
                       OnDialog = Nothing
                       ButtonOf(f, "OK").PerformClick()
                   End Sub
        Ui(Sub() main.menuPrintClipBoard.PerformClick())
        ' With no printer installed, printing adds a message starting "Can't print!"; with a
        ' printer, no message is added after the one from the copy.
        If Drawing.Printing.PrinterSettings.InstalledPrinters.Count = 0 Then
            Assert.StartsWith("Can't print!", Messages.Last())
        Else
            Assert.Single(Messages)
        End If
    End Sub

    ' ---------------------------------------------------------------- data log

    ''' <summary>Opens Data Log with its folder in Folder, and records a run of about the given length.</summary>
    Private Shared Function RecordRun(seconds As Integer) As frmDataAcqSetup
        ' The program builds its log paths from dataDirectory, so the folder is given with a
        ' trailing backslash; file paths read from window titles are compared after changing
        ' backslashes to slashes.
        Dim log As frmDataAcqSetup = Ui(Function() Forms.frmDataAcqSetup)
        Ui(Sub()
               dataDirectory = Folder & "\"
               main.menuDataAcqusition.PerformClick()
               ButtonOf(log, "Manual Start").PerformClick()
           End Sub)
        ' The sleep starts only after dataAcqEvent reaches 3, so the recording length is counted
        ' from that point.
        Assert.True(WaitFor(Function() realTimeData.dataAcqEvent = 3))
        Threading.Thread.Sleep(seconds * 1000)
        Ui(Sub() ButtonOf(log, "Manual Stop").PerformClick())
        ' And evaluates both: dataAcqEvent must be 2 and the unit's run list must have at least
        ' one run.
        Assert.True(WaitFor(Function() realTimeData.dataAcqEvent = 2 And RunList(log).Count > 0))
        Return log
    End Function

    Private Shared Function RunList(log As frmDataAcqSetup) As List(Of String)
        ' The form's first ListView lists the runs on the unit; each run is read by its item text.
        Return All(Of ListView)(log)(0).Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList()
    End Function

    Private Shared Function PcList(log As frmDataAcqSetup) As ListView
        ' The form's second ListView lists the log files saved on the PC.
        Return All(Of ListView)(log)(1)
    End Function

    ''' <summary>Erases the unit's runs and the test folder, closes the windows, puts the folder back.</summary>
    Private Shared Sub CleanLog(logs As String)
        ' The runs are erased on the unit, the saved data folder is put back, and both log windows
        ' are closed before the .peLog files are deleted; other files in Folder are left alone.
        Ui(Sub()
               frmEthernet.DataAcqErase()
               dataDirectory = logs
               Forms.frmPlot.Close()
               Forms.frmDataAcqSetup.Close()
           End Sub)
        For Each f As String In Directory.GetFiles(Folder, "*.peLog")
            File.Delete(f)
        Next
    End Sub

    <Fact>
    Public Sub ManualRunIsListedDownloadedAndViewed()
        ' The program's data folder is saved before RecordRun changes it, so CleanLog can put it
        ' back.
        Dim logs As String = Ui(Function() dataDirectory)
        Try
            Dim log As frmDataAcqSetup = RecordRun(3)
            Dim run As String = Ui(Function() RunList(log)(0))
            ' Run names are "Run " followed by digits only.
            Assert.Matches("^Run \d+$", run)
            Messages.Clear()
            ' View Last downloads the newest run, saves it as exactly one .peLog file and reports
            ' "Data saved to:" once.
            Ui(Sub() ButtonOf(log, "View Last").PerformClick())
            Dim saved As String = Directory.GetFiles(Folder, "*.peLog").Single()
            Assert.StartsWith("Data saved to:", Messages.Single())
            ' The log is followed by the tune, which reads back as a tuning file.
            Assert.True(Ui(Function() Forms.frmDataAcqSetup.readPlotDataFromBinaryFile(saved)))
            Assert.Equal(saved, Ui(Function() Forms.frmPlot.Text).Replace("\", "/"))
            ' The PC list must hold only this file, shown without its extension.
            Assert.Equal({Path.GetFileNameWithoutExtension(saved)}, Ui(Function() PcList(log).Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()))
            Dim rpm As CheckBox = Ui(Function() All(Of CheckBox)(Forms.frmPlot).First(Function(c) c.Text = "RPM"))
            Assert.True(Ui(Function() rpm.Visible))
        Finally
            CleanLog(logs)
        End Try
    End Sub

    <Fact>
    Public Sub SelectedRunIsFetchedAndViewed()
        Dim logs As String = Ui(Function() dataDirectory)
        Try
            Dim log As frmDataAcqSetup = RecordRun(2)
            Dim runs As ListView = Ui(Function() All(Of ListView)(log)(0))
            Ui(Sub()
                   ' Get Selected and View Selected both act on the selected row, so the first run
                   ' is selected before each click.
                   runs.Items(0).Selected = True
                   ButtonOf(log, "Get Selected").PerformClick()
               End Sub)
            Assert.Single(Directory.GetFiles(Folder, "*.peLog"))
            Ui(Sub()
                   runs.Items(0).Selected = True
                   ButtonOf(log, "View Selected").PerformClick()
               End Sub)
            Dim viewed As String = Ui(Function() Forms.frmPlot.Text).Replace("\", "/")
            Assert.True(File.Exists(viewed))
            ' The viewed file sits in the test folder and its name begins with the run's name.
            Assert.StartsWith(Path.Combine(Folder, Ui(Function() RunList(log)(0))), viewed)
        Finally
            CleanLog(logs)
        End Try
    End Sub

    <Fact>
    Public Sub PcFileIsViewedAndErased()
        Dim logs As String = Ui(Function() dataDirectory)
        Try
            Dim log As frmDataAcqSetup = RecordRun(2)
            Ui(Sub() ButtonOf(log, "View Last").PerformClick())
            Ui(Sub() Forms.frmPlot.Close())
            Dim files As ListView = Ui(Function() PcList(log))
            Ui(Sub()
                   ' View and then Erase each act on the selected file, so the first file is
                   ' selected before each click.
                   files.Items(0).Selected = True
                   ButtonOf(log, "View").PerformClick()
               End Sub)
            Assert.True(Ui(Function() Forms.frmPlot.Visible))
            Ui(Sub()
                   files.Items(0).Selected = True
                   ButtonOf(log, "Erase").PerformClick()
               End Sub)
            Assert.Empty(Directory.GetFiles(Folder, "*.peLog"))
            ' Erase deletes the file on disk and also removes it from the PC list.
            Assert.Equal(0, Ui(Function() files.Items.Count))
        Finally
            CleanLog(logs)
        End Try
    End Sub

    ''' <summary>A saved log whose version byte is not this program's is refused when viewed: a message and no plot.</summary>
    <Fact>
    Public Sub PcFileOfAnotherVersionIsRefused()
        Dim logs As String = Ui(Function() dataDirectory)
        Try
            Dim log As frmDataAcqSetup = RecordRun(1)
            Ui(Sub() ButtonOf(log, "View Last").PerformClick())
            Ui(Sub() Forms.frmPlot.Close())
            Dim saved As String = Directory.GetFiles(Folder, "*.peLog").Single()
            Dim bytes As Byte() = File.ReadAllBytes(saved)
            ' Byte 32 of the saved log holds the major version; any other value than the program's
            ' makes View refuse the file.
            bytes(32) = 2                                      ' major version
            File.WriteAllBytes(saved, bytes)
            Messages.Clear()
            ' This handler does not clear itself, so it answers every dialog until Finally sets
            ' OnDialog to Nothing.
            OnDialog = Sub(f) ButtonOf(f, "OK").PerformClick()  ' the "invalid Header" box
            Ui(Sub()
                   PcList(log).Items(0).Selected = True
                   ButtonOf(log, "View").PerformClick()
               End Sub)
            ' The refusal must be the only message, and the plot window must stay hidden.
            Assert.Equal({"Invalid peLog File: version"}, Messages.ToArray())
            Assert.False(Ui(Function() Forms.frmPlot.Visible))
        Finally
            OnDialog = Nothing
            CleanLog(logs)
        End Try
    End Sub

    <Fact>
    Public Sub StartConditionIsSentToTheUnit()
        Dim log As frmDataAcqSetup = Ui(Function() Forms.frmDataAcqSetup)
        Dim start As ComboBox = Ui(Function()
                                       main.menuDataAcqusition.PerformClick()
                                       ' The first combo box of the setup form is the start
                                       ' condition.
                                       Return All(Of ComboBox)(log).First()
                                   End Function)
        Try
            Ui(Sub() start.SelectedIndex = 1)
            Ui(Sub()
                   ' The local value is zeroed first, so the 1 read afterwards must come through
                   ' FindEcuQuick and not straight from the combo.
                   engineData.dataAcqStartCondition = 0
                   main.FindEcuQuick(False)
               End Sub)
            Assert.Equal(1, Ui(Function() CInt(engineData.dataAcqStartCondition)))
        Finally
            Ui(Sub()
                   start.SelectedIndex = 0
                   log.Close()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub EraseAllEmptiesTheUnitsRunList()
        Dim logs As String = Ui(Function() dataDirectory)
        Try
            Dim log As frmDataAcqSetup = RecordRun(1)
            Messages.Clear()
            ' The queued "Yes" answers the "Erase All?" question; the result message must then
            ' follow it.
            Answers.Enqueue("Yes")
            Ui(Sub() ButtonOf(log, "Erase All").PerformClick())
            Assert.Equal({"Erase All?", "Data Erased!"}, Messages.ToArray())
            Assert.Empty(Ui(Function() RunList(log)))
        Finally
            CleanLog(logs)
        End Try
    End Sub

    <Fact>
    Public Sub ViewLastRunFromTheMenu()
        Dim logs As String = Ui(Function() dataDirectory)
        Try
            Dim log As frmDataAcqSetup = RecordRun(2)
            ' The setup window is closed, so the run is viewed only through the main menu.
            Ui(Sub() log.Close())
            Assert.True(WaitFor(Function() main.menuDisplayLast.Enabled))
            Ui(Sub() main.menuDisplayLast.PerformClick())
            Dim saved As String = Directory.GetFiles(Folder, "*.peLog").Single()
            Assert.Equal(saved, Ui(Function() Forms.frmPlot.Text).Replace("\", "/"))
        Finally
            CleanLog(logs)
        End Try
    End Sub

    <Fact>
    Public Sub ViewLastRunWithNoRunOnTheUnitGivesTheMessage()
        ' The unit's runs are erased, so the menu item has nothing to show; this test saves no
        ' file and leaves dataDirectory unchanged.
        Ui(Sub() frmEthernet.DataAcqErase())
        Assert.True(WaitFor(Function() main.menuDisplayLast.Enabled))
        Messages.Clear()
        Ui(Sub() main.menuDisplayLast.PerformClick())
        ' The message text is compared exactly as the program writes it.
        Assert.Equal({"No Run Avalible!"}, Messages.ToArray())
        Assert.False(Ui(Function() Forms.frmPlot.Visible))
    End Sub

    ' ---------------------------------------------------------------- log viewer

    <Fact>
    Public Sub AfterAnExportViewSelectedSavesTheRunInTheDataFolder()
        Dim logs As String = Ui(Function() dataDirectory)
        Dim csv As String = Path.Combine(Folder, "export.csv")
        Try
            Dim log As frmDataAcqSetup = RecordRun(1)
            Ui(Sub() ButtonOf(log, "View Last").PerformClick())
            ' The CSV export is answered with a path in the test folder; View Selected afterwards
            ' must still save the run into the data folder and list it on the PC.
            NextFileDialog(csv)
            Ui(Sub() Forms.frmPlot.menuExportData.PerformClick())
            Ui(Sub()
                   All(Of ListView)(log)(0).Items(0).Selected = True
                   ButtonOf(log, "View Selected").PerformClick()
               End Sub)
            Dim viewed As String = Ui(Function() Forms.frmPlot.Text).Replace("\", "/")
            Assert.StartsWith(Path.Combine(Folder, Ui(Function() RunList(log)(0))), viewed)
            Assert.Contains(Path.GetFileNameWithoutExtension(viewed), Ui(Function() PcList(log).Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList()))
        Finally
            File.Delete(csv)
            CleanLog(logs)
        End Try
    End Sub

    <Fact>
    Public Sub LogViewerZoomsMovesCursorsRescalesRecoloursAndExports()
        Dim logs As String = Ui(Function() dataDirectory)
        Dim rpmColor As Color = Color.Empty
        Try
            Dim log As frmDataAcqSetup = RecordRun(3)
            Ui(Sub() ButtonOf(log, "View Last").PerformClick())
            Dim plot As frmPlot = Ui(Function() Forms.frmPlot)
            Dim rpm As CheckBox = Ui(Function() All(Of CheckBox)(plot).First(Function(c) c.Text = "RPM"))
            ' Joins the texts of all visible labels into one string, which changes whenever the
            ' zoom, a cursor or the scale readouts change.
            Dim labels As Func(Of String) = Function() String.Join(",", plot.Controls.OfType(Of Label).Where(Function(l) l.Visible).Select(Function(l) l.Text))
            Ui(Sub() rpm.Checked = True)
            Dim before As String = Ui(labels)

            ' Zoom in to the cursors, then put the cursors inside the new window.
            Ui(Sub()
                   plot.menuZoomIn.PerformClick()
                   ' Cursor Reset after Zoom In puts both cursors inside the new time window.
                   plot.menuCursorReset.PerformClick()
               End Sub)
            Dim zoomed As String = Ui(labels)
            Assert.NotEqual(before, zoomed)
            ' Tab picks cursor A; the arrow moves it one sample.
            Ui(Sub()
                   ' Tab selects cursor A, and Right then moves it one sample, so the readouts
                   ' must change.
                   Raise(plot, "ProcessCmdKey", New Message(), Keys.Tab)
                   Raise(plot, "ProcessCmdKey", New Message(), Keys.Right)
               End Sub)
            Assert.NotEqual(zoomed, Ui(labels))
            Ui(Sub()
                   ' Rescaling and resetting the zoom bring the whole run back before the export.
                   plot.menuReScaleData.PerformClick()
                   plot.menuZoomReset.PerformClick()
               End Sub)

            ' The RPM line colour is saved first; FindIndex gives -1 when no channel is named
            ' "RPM".
            rpmColor = Ui(Function() lineColor(Array.FindIndex(dataAcqData.y, Function(y) y.text = "RPM")))
            ' The colour dialog opens from the Line Colors dialog once this answer has returned.
            OnDialog = Sub(f)
                           ' NextColorDialog replaces this handler, so the colour dialog opened by
                           ' the RPM button is answered by that handler, which then clears itself.
                           NextColorDialog(Color.FromArgb(255, 250, 20, 20))
                           f.BeginInvoke(Sub()
                                             ButtonOf(f, "RPM").PerformClick()
                                             f.Close()
                                         End Sub)
                       End Sub
            Ui(Sub() plot.menuAdvanced.PerformClick())
            ' The RPM check box takes the new line colour as its background.
            Assert.Equal(Color.FromArgb(255, 250, 20, 20).ToArgb(), Ui(Function() rpm.BackColor.ToArgb()))

            Dim csv As String = Path.Combine(Folder, "export.csv")
            NextFileDialog(csv)
            Ui(Sub() plot.menuExportData.PerformClick())
            Dim lines() As String = File.ReadAllLines(csv)
            ' The header starts with the time column and then RPM, which was switched on above.
            Assert.StartsWith("Time (sec),RPM", lines(0))
            ' One header line plus one line for each sample: with samples 0 to 29, UBound is 29,
            ' so 31 lines are expected.
            Assert.Equal(Ui(Function() UBound(dataAcqData.time) + 2), lines.Length)
            ' The RPM value in the first data row must lie between 800 and 5200.
            Assert.InRange(CInt(lines(1).Split(","c)(1)), 800, 5200)
        Finally
            ' The colour is restored only when it was saved, because rpmColor stays Empty if the
            ' test failed before that point.
            If rpmColor <> Color.Empty Then Ui(Sub() lineColor(Array.FindIndex(dataAcqData.y, Function(y) y.text = "RPM")) = rpmColor)
            File.Delete(Path.Combine(Folder, "export.csv"))
            CleanLog(logs)
        End Try
    End Sub
End Class
