' Captures crank, cam, coil, tooth, RPM and battery signals from the ECU, converts them into a
' 25-column sample table, and plots them as stacked strips beside a DataGridView. Each grid row
' labels one strip and shows the values under two cursors. A capture runs through GetData, which
' calls StartDiagnostics (directly, or earlier through one of three auto-trigger arms polled by
' checkForAutoStart), waits on Timer3, fetches the blocks over Ethernet and hands them to
' LoadGraphicsData. Zoom, pan, resize, scroll and hide changes all go through reDrawGraph, which
' runs hidePlots, MoveGrid, FindMaxMin, ScalePlot and updateText in that order before repainting.
' graphData holds the shared raw samples, pixel positions, visible index window and cursor
' indexes, and captures can be saved to or read from a binary .peDiag file or exported as CSV.
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.IO

Public Class frmTriggerDiagnostics

    ''' <summary>
    ''' Cursor A is drawn in red and its grid header uses the same colour, so the two stay matched;
    ''' Cursor B does the same in blue.
    ''' </summary>
    Dim cursorAColor As Color = Color.Red
    Dim cursorAPen As New Pen(cursorAColor, 1)
    Dim cursorBColor As Color = Color.Blue
    Dim cursorBPen As New Pen(cursorBColor, 1)
    ''' <summary>
    ''' Field initialisers run before SetupFrame turns Me.BackColor black, so this keeps the form's
    ''' original colour for the grid cells.
    ''' </summary>
    Dim gridBackgroundColor As Color = Me.BackColor
    Dim gridColor As Color = Color.Black
    Dim plotBackgroundColor As Color = Color.Black
    Dim plotLineColor As Color = Color.LimeGreen
    Dim plotLinePen As New Pen(plotLineColor, 1)
    Dim plotGridColor As Color = Color.LightGreen
    ''' <summary>
    ''' A thin pen that SetupFrame makes dotted; DrawGraph uses it for the separator line under each
    ''' visible grid row.
    ''' </summary>
    Dim plotGridPen As New Pen(plotGridColor, 0.1)
    ''' <summary>
    ''' Index into frmGlobal.saveWindow for this form's saved bounds, state and open flag; the
    ''' constructor sets it to 8, the same value frmActivated writes into windowWithFocus.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' False while the constructor builds the controls, so that reDrawGraph, MoveGrid, DrawGraph
    ''' and the event handlers do nothing until the layout objects exist.
    ''' </summary>
    Dim setupFinishedFlag As Boolean
    Dim zoomButton As Button
    Dim unZoomButton As Button
    Dim getButton As Button
    Dim redrawButton As Button
    Dim saveButton As Button
    Dim readButton As Button
    Dim extractButton As Button
    Dim armButton As Button
    ''' <summary>
    ''' Counts checkForAutoStart polls while armed; updateArmButton resets it to 0, and going past
    ''' 100 abandons the arm.
    ''' </summary>
    Dim armedCounter As Int16
    ''' <summary>
    ''' A nonzero value relabels the RPM row and the CSV column as TBT and is passed as True to
    ''' StartDiagnostics. The menu only sets 0 or 1, but a version 3 file can load any byte value.
    ''' </summary>
    Public capturePulseWidth As Byte          'capture pulse width
    ''' <summary>
    ''' Which auto trigger is armed. When arming, the menu handlers pass the same value (1, 2 or 3)
    ''' as StartDiagnostics' mode argument, while a plain Get passes 0.
    ''' </summary>
    Public armedType As Byte
    Const ARMED_TYPE_NONE As Integer = 0
    Const ARMED_TYPE_RPM As Integer = 1
    Const ARMED_TYPE_CRANK_ERROR As Integer = 2
    Const ARMED_TYPE_CRANK_SYNC As Integer = 3
    Dim hideCheckBox(1) As CheckBox
    Dim drawGraphFlag As Boolean
    Dim label1 As Label
    Dim label2 As Label
    Dim label3 As Label
    Dim label4 As Label
    Dim label5 As Label
    Dim armLabel As Label
    Dim label1Offset(1) As Single
    Dim label2Offset(1) As Single
    Dim graphX(2048) As Single
    Dim graphY(2048, 2) As Single
    ''' <summary>
    ''' Shared plot state: raw samples, their pixel positions, per-column ranges and strip windows,
    ''' the visible index window indexMin..indexMax shifted by indexOffset, and the sample indexes
    ''' of both cursors.
    ''' </summary>
    Dim graphData As graphType
    ''' <summary>
    ''' Pointer x in pixels while a cursor is dragged; DrawGraph draws the dragged cursor here
    ''' instead of at its sample.
    ''' </summary>
    Dim mouseX As Single
    Dim mouseY As Single
    Dim mouseDownFlag As Boolean
    ''' <summary>
    ''' Pixel x where DrawGraph last drew cursor A; PlotMouseDown hit-tests against it and
    ''' AdjustCursor snaps from it.
    ''' </summary>
    Dim cursorAx As Single
    Dim moveCursorAFlag As Boolean
    Dim cursorBx As Single
    Dim moveCursorBFlag As Boolean
    ''' <summary>
    ''' Set when a mouse press lands away from both cursors; from then on, mouse moves pan the view
    ''' until release.
    ''' </summary>
    Dim movePlotFlag As Boolean
    Dim plotX1 As Integer
    Dim plotX2 As Integer
    Dim myCheckBox(10) As CheckBox
    ''' <summary>
    ''' Time per sample used for the A-&gt;B interval. A value of 1.0 makes updateText report the
    ''' interval as a sample count. GetData derives this value from the capture, and readTheData
    ''' loads it from version 2 and 3 files.
    ''' </summary>
    Dim deltaTime As Single
    ''' <summary>
    ''' Counts Timer1 ticks; GetData runs only from the second tick on.
    ''' </summary>
    Dim tmpCounter As Long
    ''' <summary>
    ''' Pointer x at the start of the current pan step; PlotMouseMove moves it forward after each
    ''' step, so every pan is incremental.
    ''' </summary>
    Public panStart As Integer
    Public panDistance As Single
    ''' <summary>
    ''' Sync sensor type, injector count and coil count as fixed at capture or file load. hidePlots
    ''' uses them to pick the visible rows, and saveTheData writes them into the file header.
    ''' </summary>
    Dim myNumberOfInjectors As Byte                     'old number of injectors
    Dim myNumberOfCoils As Byte                         'old number of coils
    Dim mySyncSensorType As Byte
    Dim infoText As String = ""                     ' used to display trigger name, wheel type etc; empty before the first capture
    ''' <summary>
    ''' Set by Timer3_Tick to release GetData's wait loop.
    ''' </summary>
    Dim waitForDelayFlag As Boolean
    ''' <summary>
    ''' Cursor A and B captions built by updateText and copied onto label1 and label2 in DrawGraph.
    ''' </summary>
    Dim myLabelStrA As String
    Dim myLabelStrB As String

    ''' <summary>
    ''' Builds all controls with setupFinishedFlag off, then sets an initial 500..600 view with
    ''' cursors at its ends, and zeroes the sample table so the form can paint before any capture.
    ''' </summary>
    Sub New()
        MyBase.New()                                ' This call is required by the Windows Form Designer.
        '
        InitializeComponent()                       ' This call is required by the Windows Form Designer.
        '
        setupFinishedFlag = False
        ' DrawGraph paints straight onto the form on every Refresh, so double buffering is turned
        ' on to avoid flicker while dragging and panning.
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetupFrame()
        Me.Text = "Crank/Cam Diagnostics"
        windowNumber = 8
        ' From here on reDrawGraph and the handlers run. The window and cursor values below last
        ' only until a capture or file load resets them to the full range.
        setupFinishedFlag = True
        With graphData
            .indexMin = 500
            .indexMax = 600
            .indexOffset = 0
            .cursorBIndex = 600
            .cursorAIndex = 500
        End With
        deltaTime = 1.0!
        menuZoomIn.ShortcutKeyDisplayString = "+"
        menuZoomOut.ShortcutKeyDisplayString = "-"
        menuMoveA.ShortcutKeyDisplayString = "Arrow or drag with mouse"
        menuMoveB.ShortcutKeyDisplayString = "Shift arrow or drag with mouse"
        ' Runs after SetupFrame's LoadGraphicsData has sized the arrays, so it clears whatever
        ' that pass loaded.
        LoadDebugData()
        capturePulseWidth = 0
    End Sub

    ''' <summary>
    ''' Sets every raw sample to zero and makes xRaw equal to the sample index, giving flat traces
    ''' over a valid x range. The bounds come from whatever arrays LoadGraphicsData last allocated.
    ''' </summary>
    Private Sub LoadDebugData()

        Dim tmp As Integer
        Dim tmp1 As Integer
        With graphData
            For tmp = 0 To UBound(.yRaw, 1)
                .xRaw(tmp) = tmp
                For tmp1 = 0 To UBound(.yRaw, 2)
                    .yRaw(tmp, tmp1) = 0.0!
                Next
            Next

        End With
    End Sub

    ''' <summary>
    ''' Runs on each activation: it records focus, reapplies the row heights and hidden rows, and
    ''' ticks the sample-rate menu items from the shared settings.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        frmGlobal.windowWithFocus = 8           'keep track of which window was last active
        setupPlots()
        Select Case frmGlobal.zeroRpmSampleRate
            Case 0
                menuZeroRpmRate1.Checked = True
            Case 1
                menuZeroRpmRate2.Checked = True
            Case 2
                menuZeroRpmRate3.Checked = True
            ' Any stored rate outside 0..2 is reset to 1, which createInfoText reports as Medium;
            ' the valid-RPM rate below follows the same rule.
            Case Else
                menuZeroRpmRate2.Checked = True
                frmGlobal.zeroRpmSampleRate = 1
        End Select
        Select Case frmGlobal.validRpmSampleRate
            Case 0
                menuValidRpmRate1.Checked = True
            Case 1
                menuValidRpmRate2.Checked = True
            Case 2
                menuValidRpmRate3.Checked = True
            Case Else
                menuValidRpmRate2.Checked = True
                frmGlobal.validRpmSampleRate = 1
        End Select
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        frmGlobal.windowWithFocus = 0           'keep track of which window was last active
    End Sub

    Private Sub frmFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only a close started by the user marks the window as not open, so a close forced from
        ' elsewhere leaves it listed for restoring.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        ' When the shared flag is set, the close is cancelled and the form is only hidden, which
        ' keeps this instance and its captured data for reuse.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Creates the top-panel buttons and check boxes (all left hidden), the cursor and arm labels
    ''' that float over the plot, the info label in FillPanel, and the 26-row by 3-column grid whose
    ''' rows 1 to 25 label the plot strips. It ends by loading the current capture arrays, so
    ''' graphData is sized before any paint.
    ''' </summary>
    Private Sub SetupFrame()
        Dim tmp1 As Integer

        getButton = New Button
        getButton.Text = "Get"
        getButton.AutoSize = True
        TopPanel.Controls.Add(getButton)
        AddHandler getButton.Click, AddressOf getButtonClick
        getButton.Visible = False
        zoomButton = New Button
        zoomButton.Text = "Zoom In"
        zoomButton.AutoSize = True
        TopPanel.Controls.Add(zoomButton)
        AddHandler zoomButton.Click, AddressOf zoomButtonClick
        zoomButton.Visible = False
        unZoomButton = New Button
        unZoomButton.Text = "Zoom Out"
        unZoomButton.AutoSize = True
        TopPanel.Controls.Add(unZoomButton)
        AddHandler unZoomButton.Click, AddressOf unZoomButtonClick
        unZoomButton.Visible = False
        redrawButton = New Button
        redrawButton.Text = "Redraw"
        redrawButton.AutoSize = True
        TopPanel.Controls.Add(redrawButton)
        AddHandler redrawButton.Click, AddressOf redrawButtonClick
        redrawButton.Visible = False
        saveButton = New Button                  'saves data to file.
        saveButton.Text = "Save to File"
        saveButton.AutoSize = True
        TopPanel.Controls.Add(saveButton)
        AddHandler saveButton.Click, AddressOf saveButtonClick
        saveButton.Visible = False
        extractButton = New Button                  'extracts and saves analogdata data to file.
        extractButton.Text = "Extract Analog Data"
        extractButton.AutoSize = True
        TopPanel.Controls.Add(extractButton)
        AddHandler extractButton.Click, AddressOf extractButtonClick
        extractButton.Visible = False

        ' No click handler is attached to this button.
        armButton = New Button
        armButton.Text = "Auto Trigger"
        armButton.AutoSize = True
        TopPanel.Controls.Add(armButton)
        armedCounter = 0
        armButton.Visible = False
        readButton = New Button                     'read data from file
        readButton.Text = "Read from File"
        readButton.AutoSize = True
        TopPanel.Controls.Add(readButton)
        AddHandler readButton.Click, AddressOf readButtonClick
        readButton.Visible = False

        ' Tag holds each box's index; both boxes share one handler, which only redraws.
        For tmp1 = 0 To 1
            hideCheckBox(tmp1) = New CheckBox
            hideCheckBox(tmp1).AutoSize = True
            TopPanel.Controls.Add(hideCheckBox(tmp1))
            hideCheckBox(tmp1).Tag = tmp1
            AddHandler hideCheckBox(tmp1).CheckedChanged, AddressOf hideCheckBoxCheckChanged
        Next tmp1
        hideCheckBox(0).Text = "Hide Injectors"
        hideCheckBox(1).Text = "Hide Coils"
        hideCheckBox(0).Visible = False
        hideCheckBox(1).Visible = False


        plotGridPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
        armLabel = New Label
        Me.Controls.Add(armLabel)
        With armLabel
            .Visible = True
            .AutoSize = True
            .ForeColor = Color.White
            .BackColor = plotBackgroundColor
            .Font = New Font("Arial", frmGlobal.fontSize9, FontStyle.Regular)
            .Text = ""
        End With
        'trigger label
        label1 = New Label
        Me.Controls.Add(label1)
        With label1
            .Visible = True
            .AutoSize = True
            .ForeColor = Color.White
            .BackColor = plotBackgroundColor
            .Font = New Font("Arial", frmGlobal.fontSize9, FontStyle.Regular)
            .Text = "A"
        End With
        label1Offset(0) = -6.8
        label1Offset(1) = -19.56
        'cam label
        label2Offset(0) = -6.8
        label2Offset(1) = -19.56

        label2 = New Label                                  'Cursor B
        Me.Controls.Add(label2)
        With label2
            .Visible = True
            .AutoSize = True
            .ForeColor = Color.White
            .BackColor = plotBackgroundColor
            .Font = New Font("Arial", frmGlobal.fontSize9, FontStyle.Regular)
            .Text = "B"
        End With
        label4 = New Label
        TopPanel.Controls.Add(label4)
        With label4
            .Visible = True
            .AutoSize = True
            .Text = "Interval A->B:       "
        End With

        ' label3 sits in FillPanel below the grid and shows the configuration text from
        ' createInfoText or a loaded file. It uses a fixed-width font so the padded columns line
        ' up.
        label3 = New Label
        FillPanel.Controls.Add(label3)
        With label3
            .Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Bold)
            .AutoSize = True
            .Visible = True
            .Text = ""
        End With

        'top panel
        label5 = New Label
        TopPanel.Controls.Add(label5)
        With label5
            .Visible = True
            .AutoSize = True
            .Text = "Drag cursors with mouse to move." & vbCrLf & "Arrow to move Cursor A, shift-Arrow to move Cursor B"
            .Visible = False
        End With
        label4.Visible = False
        ' Each scroll step hides one more leading plot row (see hidePlots); GetData later sets
        ' Maximum from the coil and injector counts.
        With VScrollBar1
            .Minimum = 0
            .Maximum = 15
            .SmallChange = 1
            .LargeChange = 1
            .Value = 0
        End With
        With Grid
            ' Row 0 holds the column headers. Rows 1 to 25 each label one plot strip, and row r
            ' shows graphData column r-1; for example, row 24 (RPM) shows column 23.
            .RowCount = 26
            .ColumnCount = 3
            .Item(0, 0).Value = "Signal"
            .Item(1, 0).Value = "Cursor" & vbCrLf & "A"
            .Item(1, 0).Style.WrapMode = DataGridViewTriState.True
            .Item(2, 0).Value = "Cursor" & vbCrLf & "B"
            .Item(2, 0).Style.WrapMode = DataGridViewTriState.True

            .Item(0, 1).Value = "Crank" & vbCrLf & "Analog"
            .Item(0, 1).Style.WrapMode = DataGridViewTriState.True
            .Item(0, 2).Value = "Crank"
            .Item(0, 3).Value = "Crank Error"
            .Item(0, 4).Value = "Cam" & vbCrLf & "Analog"
            .Item(0, 4).Style.WrapMode = DataGridViewTriState.True
            .Item(0, 5).Value = "Cam"
            .Item(0, 6).Value = "Cam Error"

            .Item(0, 7).Value = "Injector #1"
            .Item(0, 8).Value = "Injector #2"
            .Item(0, 9).Value = "Injector #3"
            .Item(0, 10).Value = "Injector #4"
            .Item(0, 11).Value = "Injector #5"
            .Item(0, 12).Value = "Injector #6"
            .Item(0, 13).Value = "Injector #7"
            .Item(0, 14).Value = "Injector #8"

            .Item(0, 15).Value = "Coil #1"
            .Item(0, 16).Value = "Coil #2"
            .Item(0, 17).Value = "Coil #3"
            .Item(0, 18).Value = "Coil #4"
            .Item(0, 19).Value = "Coil #5"
            .Item(0, 20).Value = "Coil #6"
            .Item(0, 21).Value = "Coil #7"
            .Item(0, 22).Value = "Coil #8"

            .Item(0, 23).Value = "Trigger" & vbCrLf & "Tooth"
            .Item(0, 23).Style.WrapMode = DataGridViewTriState.True
            .Item(0, 24).Value = "RPM"
            .Item(0, 24).Style.WrapMode = DataGridViewTriState.True
            .Item(0, 25).Value = "Battery"
            .Item(0, 25).Style.WrapMode = DataGridViewTriState.True
            ' Selection colours copy the normal colours, so clicking a cell gives no visible
            ' highlight.
            For tmp1 = 0 To 2
                For i = 0 To .RowCount - 1
                    .Item(tmp1, i).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(tmp1, i).Style.ForeColor = gridColor
                    .Item(tmp1, i).Style.BackColor = gridBackgroundColor
                    .Item(tmp1, i).Style.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Bold)
                    .Item(tmp1, i).Style.SelectionBackColor = .Item(tmp1, i).Style.BackColor
                    .Item(tmp1, i).Style.SelectionForeColor = .Item(tmp1, i).Style.ForeColor
                Next i
            Next tmp1
            'make header text red cursor a and blue for cursor b
            .Item(2, 0).Style.ForeColor = cursorBColor
            .Item(2, 0).Style.SelectionForeColor = .Item(2, 0).Style.ForeColor
            .Item(1, 0).Style.ForeColor = cursorAColor
            .Item(1, 0).Style.SelectionForeColor = .Item(1, 0).Style.ForeColor

            setupPlots()
        End With 'grid
        TopPanel.BackColor = Me.BackColor
        LeftPanel.BackColor = Me.BackColor
        RightPanel.BackColor = Me.BackColor
        FillPanel.BackColor = Me.BackColor
        ' The panels keep the original back colour while the form itself turns black, so any
        ' uncovered area of the form becomes the plot background.
        Me.BackColor = plotBackgroundColor
        mySyncSensorType = 0
        myNumberOfCoils = 0
        myNumberOfInjectors = 0
        ' Sizes graphData from the current capture arrays so paints and redraws have valid bounds.
        ' Because the counts above are zero, hidePlots leaves only rows 0 to 3 and 23 to 25
        ' showing.
        LoadGraphicsData()
    End Sub

    ''' <summary>
    ''' Fixes the column widths and the heights of the rows that hidePlots never resizes (the
    ''' header, the crank rows and the last three), then reapplies the hiding.
    ''' </summary>
    Private Sub setupPlots()
        With Grid
            .Columns(0).Width = 85
            .Columns(1).Width = 50
            'define all rows heights.
            .Rows(0).Height = 30
            .Rows(1).Height = 90
            .Rows(2).Height = 30
            .Rows(3).Height = 30
            .Rows(23).Height = 90
            .Rows(24).Height = 60
            .Rows(25).Height = 60
        End With
        hidePlots()
    End Sub

    ''' <summary>
    ''' Recomputes row visibility from scratch. Every row is first shown; then the sync, injector
    ''' and coil rows are hidden or given their height according to the captured counts and the hide
    ''' menus; finally the scroll offset hides leading plot rows. Rows hidden for a missing sensor
    ''' also get height 0.
    ''' </summary>
    Private Sub hidePlots()
        ' this sets height to zero for unwanted rows
        Dim sensorIndex As Integer
        With Grid

            For tmp = 0 To .RowCount - 1
                .Rows(tmp).Visible = True
            Next tmp


            'hide syncSensor plots if syncSensorType = 0   'none
            If mySyncSensorType = 0 Then
                .Rows(4).Visible = False
                .Rows(4).Height = 0
                .Rows(5).Visible = False
                .Rows(5).Height = 0
                .Rows(6).Visible = False
                .Rows(6).Height = 0
            Else
                .Rows(4).Visible = True
                .Rows(4).Height = 90
                .Rows(5).Visible = True
                .Rows(5).Height = 30
                .Rows(6).Visible = True
                .Rows(6).Height = 30
            End If
            'hide injectors
            For tmp = 1 To myNumberOfInjectors
                ' Injector n is row 6+n; when the Hide Injectors menu item is checked, every
                ' injector row within the count is hidden.
                If menuHideInjectors.Checked Then
                    .Rows(6 + tmp).Visible = False
                    .Rows(6 + tmp).Height = 0
                Else
                    .Rows(6 + tmp).Visible = True
                    .Rows(6 + tmp).Height = 30
                End If
            Next tmp
            ' Rows past the injector count are always hidden, so with a count of 0 all eight stay
            ' hidden.
            For tmp = myNumberOfInjectors + 1 To 8
                sensorIndex = 6 + tmp
                .Rows(sensorIndex).Visible = False
                .Rows(sensorIndex).Height = 0
            Next tmp

            'hide coils
            For tmp = 1 To myNumberOfCoils
                ' Coil n is row 14+n and is handled the same way; 4 coils show rows 15 to 18
                ' unless Hide Coils is checked.
                If menuHideCoils.Checked Then
                    .Rows(14 + tmp).Visible = False
                    .Rows(14 + tmp).Height = 0
                Else
                    .Rows(14 + tmp).Visible = True
                    .Rows(14 + tmp).Height = 30
                End If
            Next tmp
            ' Coil rows past the count are hidden; with 4 coils that is rows 19 to 22.
            For tmp = myNumberOfCoils + 1 To 8
                sensorIndex = 14 + tmp
                .Rows(sensorIndex).Visible = False
                .Rows(sensorIndex).Height = 0
            Next tmp
            'implement scroll bar offset
            Dim count As Integer

            ' The first VScrollBar1.Value plot rows that are still visible get hidden. With Value
            ' 2 and rows 1, 2, 3, 23, 24 and 25 showing, rows 1 and 2 disappear and row 3 moves to
            ' the top. Their heights are kept, so scrolling back restores them.
            count = 0
            For tmp = 1 To .RowCount - 1
                If .Rows(tmp).Visible Then
                    If count < VScrollBar1.Value Then
                        .Rows(tmp).Visible = False
                        count += 1
                    End If
                End If

            Next tmp

            ' If scrolling has hidden every plot row, the header row is hidden too.
            count = 0
            For tmp = 1 To .RowCount - 1
                If .Rows(tmp).Visible Then
                    count += 1
                End If
            Next

            If .Rows(0).Visible Then
                If count = 0 Then
                    .Rows(0).Visible = False
                End If
            End If

        End With
        ' Both injector hide menu items are kept hidden on every pass.
        menuHideInjectors.Visible = False
        menuHideInjectors1.Visible = False
    End Sub

    ''' <summary>
    ''' The file layout is four header bytes, then the sensor counts, deltaTime and the capture
    ''' flag, then every sample row column by column, the x indexes, the info text and deltaTime
    ''' again. Zeros pad the data to 40000 bytes, and then frmMain.SaveDataToFile is called with the
    ''' same file name.
    ''' </summary>
    Private Sub saveTheData()                     'saves data to *.peDiag file
        Dim tmp1 As Byte
        Dim tmp2 As UInt16
        Dim length As Long
        Dim filename As String
        Dim directory As String
        'write data to file
        Dim saveFileDialog1 As New SaveFileDialog

        saveFileDialog1.InitialDirectory = frmGlobal.directoryForPeDiag
        saveFileDialog1.Filter = "peDiag Files (*.peDiag)|*.peDiag|All Files (*.*)|*.*"
        saveFileDialog1.AddExtension = True
        If saveFileDialog1.ShowDialog(Me) = DialogResult.OK Then
            ' FileInfo.OpenWrite does not truncate an existing file, so a longer older file is
            ' deleted first to keep its stale bytes from trailing the new data.
            If frmGlobal.FileExists(saveFileDialog1.FileName) Then
                System.IO.File.Delete(saveFileDialog1.FileName)
            End If
            'determine filename
            filename = saveFileDialog1.FileName
            Dim writeFile As New FileInfo(filename)
            directory = System.IO.Path.GetDirectoryName(filename)
            ' Remembered so the next save or open dialog starts in the same folder.
            frmGlobal.directoryForPeDiag = directory


            'write file data
            Using currentWriter As BinaryWriter = New BinaryWriter(writeFile.OpenWrite)
                'store file header
                'p e
                tmp1 = 80
                ' readTheData checks bytes 0, 1 and 3; byte 2 is the format version, which decides
                ' whether deltaTime and the capture flag follow.
                currentWriter.Write(tmp1)
                tmp1 = 69
                currentWriter.Write(tmp1)
                'version
                'V3
                tmp1 = 3
                currentWriter.Write(tmp1)
                tmp1 = 26
                currentWriter.Write(tmp1)

                'pe2 diagnostics 
                currentWriter.Write(mySyncSensorType)
                ' The header continues in the order readTheData reads it: the sync type just
                ' written, the injector count, the coil count, deltaTime as a Single and the
                ' capture flag as a byte.
                currentWriter.Write(myNumberOfInjectors)
                currentWriter.Write(myNumberOfCoils)
                currentWriter.Write(deltaTime)
                currentWriter.Write(capturePulseWidth)
                'write graph array containing floating point values.
                With graphData
                    ' In each sample row, columns 0 and 3 are Singles, column 23 is a UInt16 and
                    ' the other 22 columns are single bytes, so a row takes 8 + 2 + 22 = 32 bytes.
                    ' Assigning a Single to these integer types rounds it, so fractional values
                    ' are stored rounded, and values outside 0..255 (0..65535 for column 23) raise
                    ' OverflowException.
                    For tmp = 0 To UBound(.yRaw, 1)
                        For column = 0 To UBound(.yRaw, 2)
                            If column = 0 Or column = 3 Then
                                'these are floating point numbers
                                currentWriter.Write(.yRaw(tmp, column))
                            ElseIf column = 23 Then
                                'this array contains integers only
                                tmp2 = .yRaw(tmp, column)
                                currentWriter.Write(tmp2)
                            Else
                                tmp1 = .yRaw(tmp, column)
                                currentWriter.Write(tmp1)
                            End If
                        Next
                    Next



                    'write array containing integer numbers.

                    For tmp = 0 To UBound(.xRaw, 1)
                        ' Each xRaw entry is written as a UInt16, in index order after all the
                        ' sample rows.
                        tmp2 = .xRaw(tmp)
                        currentWriter.Write(tmp2)
                    Next tmp
                    ' BinaryWriter.Write(String) writes a length prefix before the text, which
                    ' BinaryReader.ReadString in readTheData relies on.
                    currentWriter.Write(infoText)
                    currentWriter.Write(deltaTime)
                    ' The loop writes 40000 - length zeros, so a 33000-byte stream gets 7000 zeros
                    ' and a stream already at 40000 bytes or more gets none. readTheData passes
                    ' the same 40000 to frmMain.ReadDataFromFile.
                    length = currentWriter.BaseStream.Length        'remember the length of the file.
                    tmp1 = 0
                    For i = length + 1 To 40000
                        currentWriter.Write(tmp1)                   ' write zero's to pad to 40000 bytes
                    Next i
                End With
                currentWriter.Close()
            End Using
            ' Called only after the writer has closed, so the capture section is complete on disk
            ' when frmMain uses the file.
            frmMain.SaveDataToFile(filename, True, False)
        End If
    End Sub
    Private Sub saveButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        saveTheData()
    End Sub
    ''' <summary>
    ''' Builds the multi-line configuration summary from the ECU's engine and real-time data; label3
    ''' shows it and saved files store it. When the ECU is offline the text is cleared. Rows are
    ''' separated by blank lines, and padEnd pads fields to fixed widths so they align in label3's
    ''' fixed-width font.
    ''' </summary>
    Private Sub createInfoText()
        Dim myLabel As String
        Dim row1 As String = "      "
        Dim row2 As String
        Dim syncStatus As String
        Const PAD_SIZE_36 As Int32 = 36
        Const PAD_SIZE_25 As Int32 = 25
        Const PAD_SIZE_30 As Int32 = 30
        Const PAD_SIZE_45 As Int32 = 45

        If ecuOnline Then
            With engineData
                'FIRST ROW
                myLabel = ""
                myLabel &= "Version: " & p1VersionString
                If singleProcessorFlag Then myLabel &= " IG2 "
                myLabel &= "   Serial Number: " & myMacAddressNoDashes & "   IP Address: " & myIPaddress

                myLabel &= "   Zero RPM Sample Rate"
                ' The rate codes are reported in reverse: 0 is High, 1 Medium and 2 Low. Any other
                ' value adds nothing after the caption.
                Select Case zeroRpmSampleRate
                    Case 2 : myLabel &= " Low"
                    Case 1 : myLabel &= " Medium"
                    Case 0 : myLabel &= " High"
                End Select

                myLabel &= "   Valid RPM Sample Rate"
                Select Case validRpmSampleRate
                    Case 2 : myLabel &= " Low"
                    Case 1 : myLabel &= " Medium"
                    Case 0 : myLabel &= " High"
                End Select

                myLabel &= vbCrLf & vbCrLf

                'Second ROW
                myLabel = myLabel & padEnd("Trigger Sensor: " & triggerSensorTypeArray(.triggerSensorType), PAD_SIZE_36)
                myLabel = myLabel & padEnd(triggerWheelTypeArray(.triggerWheelType), PAD_SIZE_25)
                ' Trigger sensor type 0 gets both the peak-track and zero-crossing flags; every
                ' other type only reports edge polarity.
                If (.triggerSensorType = 0) Then
                    If (.triggerPeakType > 0) Then
                        myLabel = myLabel & padEnd("Peak Track Low Checked", PAD_SIZE_30)
                    Else
                        myLabel = myLabel & padEnd("Peak Track Low NOT Checked", PAD_SIZE_30)
                    End If
                    If (.triggerPolarityType > 0) Then
                        myLabel = myLabel & "Positive Going Zero Crossing Checked"
                    Else
                        myLabel = myLabel & "Positive Going Zero Crossing NOT Checked"
                    End If
                Else
                    If (.triggerPolarityType > 0) Then
                        myLabel = myLabel & "Rising Edge Checked"
                    Else
                        myLabel = myLabel & "Rising Edge NOT Checked"
                    End If
                End If

                ' Gap sensitivity is added only for the three missing-tooth wheel types listed; an
                ' unmatched sensitivity value adds nothing.
                Select Case frmGlobal.engineData.triggerWheelType
                    Case frmGlobal.CRANK_WHEEL_TYPE_12_1, frmGlobal.CRANK_WHEEL_TYPE_36_1,
                             frmGlobal.CRANK_WHEEL_TYPE_24_2
                        Dim MissingToothSensTypeTemp As Byte = .missingToothSensitivityType
                        Select Case MissingToothSensTypeTemp
                            Case frmGlobal.MISSING_TOOTH_SENSITIVITY_NORMAL
                                myLabel = myLabel & "  Gap Sensitivity Normal Level"
                            Case frmGlobal.MISSING_TOOTH_SENSITIVITY_LOW_1
                                myLabel = myLabel & "  Gap Sensitivity Low Level 1"
                            Case frmGlobal.MISSING_TOOTH_SENSITIVITY_LOW_2
                                myLabel = myLabel & "  Gap Sensitivity Low Level 2"
                            Case frmGlobal.MISSING_TOOTH_SENSITIVITY_HIGH
                                myLabel = myLabel & "  Gap Sensitivity High Level"
                        End Select

                End Select 'select case

                myLabel &= vbCrLf
                myLabel &= vbCrLf

                'THIrd ROW
                myLabel = myLabel & padEnd("Sync Sensor: " & syncSensorTypeArray(.syncSensorType), PAD_SIZE_36)
                ' Sync type 0 shows only the sensor name. Type 4 skips the pulse count and appends
                ' channel, RPM, delta and percent instead. Type 1 reports peak tracking and zero
                ' crossing, and the remaining types report edge polarity.
                If (.syncSensorType <> 0) Then
                    ' there is a sync sensor
                    If (.syncSensorType <> 4) Then
                        myLabel = myLabel & padEnd("" & syncPulsesArray(.syncPulsesType), PAD_SIZE_25)
                    End If
                    If (.syncSensorType = 1) Then           'sync sensor is analog
                        If (.syncPeakType > 0) Then
                            myLabel = myLabel & padEnd("Peak Track Low Checked", PAD_SIZE_30)
                        Else
                            myLabel = myLabel & padEnd("Peak Track Low NOT Checked", PAD_SIZE_30)
                        End If
                        If (.syncPolarityType > 0) Then
                            myLabel = myLabel & padEnd("Positive Going Zero Crossing Checked", PAD_SIZE_45)
                        Else
                            myLabel = myLabel & padEnd("Positive Going Zero Crossing NOT Checked", PAD_SIZE_45)
                        End If
                    Else
                        If (.syncSensorType = 4) Then
                            Dim row3 As String
                            ' Channel 0 is named MAP; any other value is a 1-based index into
                            ' analogChannelName.
                            If (.pulse2syncChannel = 0) Then
                                row3 = "Channel MAP"
                            Else
                                row3 = "Channel" & engineData.analogChannelName(.pulse2syncChannel - 1).nameString
                            End If

                            ' Stored values are scaled for display: delta is divided by 1000 and
                            ' shown with two decimals, percent is divided by 10 with one decimal,
                            ' so a stored percent of 125 shows as 12.5.
                            row2 = padEnd(row3, PAD_SIZE_25) & padEnd("RPM " & engineData.pulse2SyncRpm.ToString("F0"), PAD_SIZE_30)
                            row2 = row2 & padEnd("Delta " & (engineData.pulse2SyncDelta / 1000).ToString("F2"), PAD_SIZE_25)
                            row2 = row2 & padEnd("Percent " & (engineData.pulse2SyncPercent / 10).ToString("F1"), PAD_SIZE_25)

                            myLabel = myLabel & row2

                        Else
                            If (.syncPolarityType > 0) Then
                                myLabel = myLabel & padEnd("Rising Edge Checked", PAD_SIZE_30)
                            Else
                                myLabel = myLabel & padEnd("Rising Edge NOT Checked", PAD_SIZE_30)
                            End If
                        End If
                    End If

                    ' With run-2-sync off, the sync tooth is shown except for type 4; with it on,
                    ' the run-2-sync RPM is shown instead.
                    If (engineData.run2SyncEnable = 0) Then
                        If (.syncSensorType <> 4) Then
                            myLabel = myLabel & "Sync Tooth " & engineData.syncTooth
                        End If
                    Else
                        myLabel = myLabel & "Run-2-Sync Rpm " & engineData.pulse2SyncRpm.ToString("F0")
                    End If
                End If

                'Fourth Row
                myLabel &= vbCrLf & vbCrLf
                myLabel = myLabel & padEnd("Ignition Type: " & ignitionTypeArray(engineData.ignitionType), PAD_SIZE_36)

                myLabel = myLabel & padEnd("Angle " & realTimeData.ignition.cal.ToString("F1"), PAD_SIZE_25)
                ' chargeTime is divided by 100, so a stored 350 displays as 3.50.
                myLabel = myLabel & padEnd("Charge Time " & (realTimeData.chargeTime / 100).ToString("F2"), PAD_SIZE_30)

                If engineData.smartCoilEnable > 0 Then
                    myLabel = myLabel & "Smart Coils     "
                End If
                Dim myStr As String
                myStr = computeIgnitionStatusString()
                ' InStr returns 0 when no line break is found, which the If treats as False.
                If InStr(myStr, vbCrLf) Then
                    'there are two lines so add a carraige return before adding new lines
                    myLabel = myLabel & vbCrLf & myStr
                Else
                    myLabel = myLabel & myStr
                End If

                'Fifth ROW
                myLabel = myLabel & vbCrLf & vbCrLf

                ' Must run first, because it sets numberOfCoilsAndInjectors, which bounds both the
                ' TDC tooth and TDC angle columns below.
                computeNumberOfCoilsAndInjectors()
                row1 = "TDC Tooth:    "
                row2 = "TDC Angle:    "

                For tmp = 0 To numberOfCoilsAndInjectors - 1
                    row1 = row1 & pad(engineData.cylinderTooth(tmp), 5)
                    row2 = row2 & pad(engineData.cylinderOffsetAngle(tmp), 5)
                Next

                myLabel = myLabel & vbCrLf & row1 & vbCrLf & row2

                ' Cylinder order is listed only for the cycle reference frame with wasted spark,
                ' and only for the first half of the entries, so a count of 8 gives four values.
                If (engineData.referenceFrame = REFERENCE_FRAME_CYCLE) And (engineData.ignitionType = IGNITION_SYSTEM_TYPE_WASTED_SPARK) Then
                    myLabel = myLabel & vbCrLf & "CylinderOrder:"
                    For tmp = 0 To numberOfCoilsAndInjectors \ 2 - 1
                        myLabel = myLabel & "   " & hex1(engineData.cylinderOrder(tmp))
                        Debug.Print(hex1(engineData.cylinderOrder(tmp)))
                    Next

                End If

                infoText = myLabel
            End With
        Else
            infoText = ""
        End If
    End Sub

    ''' <summary>
    ''' Reads a binary capture written by saveTheData. It checks header bytes 0, 1 and 3 and uses
    ''' version byte 2 to decide whether deltaTime (versions 2 and 3) and the capture flag (version
    ''' 3) follow. It then fills yRaw and xRaw using the arrays' current bounds, so the file must
    ''' hold at least that many rows. Afterwards it resets the view to the full range and, for a
    ''' super user, sets ecuOnline to False and loads ECU data from the same file.
    ''' </summary>
    Private Sub readTheData()
        'read peDiag file
        Dim readString As String
        Dim startFlag As Boolean
        Dim tmp1 As Byte
        Dim tmp2 As UInt16
        Dim text(3) As Byte
        Dim filename As String
        Dim directory As String

        Dim openFileDialog1 As New OpenFileDialog
        Dim fileExistsFlag As Boolean

        'disable the IG2 capture PW parameter.

        menuCapturePW.Checked = False
        ' Cleared before reading, so a file without a capture flag (versions before 3) shows RPM
        ' rather than a leftover TBT setting.
        capturePulseWidth = 0
        fileExistsFlag = True
        openFileDialog1.InitialDirectory = frmGlobal.directoryForPeDiag
        openFileDialog1.Filter = "peDiag Files (*.peDiag)|*.peDiag|All Files (*.*)|*.*"
        If openFileDialog1.ShowDialog(Me) = DialogResult.OK Then
            'determine filename
            filename = openFileDialog1.FileName
            Dim writeFile As New FileInfo(filename)
            directory = System.IO.Path.GetDirectoryName(filename)
            frmGlobal.directoryForPeDiag = directory


            Dim streamReader As BinaryReader = New BinaryReader(writeFile.OpenRead)
            Using streamReader
                For i = 0 To 3
                    text(i) = streamReader.ReadByte()
                Next
                ' A header mismatch skips all reading and leads to the version message below.
                If (text(0) = 80) And (text(1) = 69) And (text(3) = 26) Then
                    mySyncSensorType = streamReader.ReadByte()
                    myNumberOfInjectors = streamReader.ReadByte()
                    myNumberOfCoils = streamReader.ReadByte()
                    If (text(2) = 2) Or (text(2) = 3) Then
                        deltaTime = streamReader.ReadSingle()
                        If text(2) = 3 Then
                            capturePulseWidth = streamReader.ReadByte()
                            If capturePulseWidth > 0 Then
                                menuCapturePW.Checked = True
                            End If
                        End If
                    Else
                        ' Versions other than 2 and 3 carry no sample time, so deltaTime 1.0 makes
                        ' updateText report intervals in samples.
                        deltaTime = 1.0
                    End If

                    'read graph array containing floating point values.
                    With graphData
                        ' The column types must mirror saveTheData exactly (Singles for 0 and 3,
                        ' UInt16 for 23, bytes elsewhere); a mismatch would misalign every value
                        ' after it.
                        For i = 0 To UBound(.yRaw, 1)
                            For tmp = 0 To UBound(.yRaw, 2)
                                If tmp = 0 Or tmp = 3 Then
                                    .yRaw(i, tmp) = streamReader.ReadSingle()
                                ElseIf tmp = 23 Then
                                    .yRaw(i, tmp) = streamReader.ReadUInt16()
                                Else
                                    .yRaw(i, tmp) = streamReader.ReadByte()
                                End If
                            Next
                        Next
                        For i = 0 To UBound(.xRaw, 1)
                            .xRaw(i) = streamReader.ReadUInt16()
                        Next i
                        ' The info text is read inside Try, so a file that ends before the string
                        ' still loads, just with no text.
                        Try
                            readString = streamReader.ReadString()
                        Catch e As Exception
                            readString = ""
                        End Try
                        streamReader.Close()

                    End With 'graphData
                    infoText = readString
                    label3.Text = infoText & vbCrLf & vbCrLf & "File: " & filename
                Else
                    fileExistsFlag = False
                End If
            End Using
            If fileExistsFlag Then
                ' hidePlots uses the counts just read from the header to show the matching rows.
                hidePlots()
                With graphData
                    .indexMin = 0
                    .indexMax = UBound(.xData, 1)
                    ' Cursors start at 5/16 and 11/16 of the range; with indexMax 2045 that is
                    ' CInt(639.06) = 639 and CInt(1405.94) = 1406.
                    .cursorAIndex = CInt((.indexMax * 5) / 16)
                    .cursorBIndex = CInt((.indexMax * 11) / 16)
                    .indexOffset = 0
                    reDrawGraph()

                End With
                If superUserFlag Then
                    'ONLY DO THIS if this is a super user
                    ecuOnline = False
                    ' ReadDataFromFile receives the same 40000 that saveTheData pads the capture
                    ' section to, and its result decides which message appears.
                    frmMain.UpdateStatusBar()
                    fileExistsFlag = frmMain.ReadDataFromFile(filename, 0, 40000)
                    If fileExistsFlag Then
                        frmMain.myMsgBox("ECU Data has been read from the peDiag file!", myMsgBoxType.Ok, False)
                    Else
                        frmMain.myMsgBox("An error occured while reading ECU Data from the peDiag file!", myMsgBoxType.Ok, False)
                    End If
                End If
            Else
                frmMain.myMsgBox("Invalid peDiag file version. Please try v3.02.11", myMsgBoxType.Ok, False)
            End If

        End If
    End Sub

    Private Sub readButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        readTheData()
    End Sub
    ''' <summary>
    ''' Exports one CSV line per sample: the time, the crank and cam analog values, and column 23,
    ''' whose header is TBT or RPM depending on the capture flag.
    ''' </summary>
    Private Sub extractTheData()
        'write csv file

        Dim openFileDialog1 As New SaveFileDialog
        Dim tmpString1 As String
        Dim tmpString2 As String
        Dim i As Integer
        Dim timeSeconds As Single

        openFileDialog1.InitialDirectory = frmGlobal.directoryForCsv
        openFileDialog1.Filter = "csv Files (*.csv)|*.csv|All Files (*.*)|*.*"
        If openFileDialog1.ShowDialog(Me) = DialogResult.OK Then
            frmGlobal.directoryForCsv = System.IO.Path.GetDirectoryName(openFileDialog1.FileName)
            Dim streamWriter As StreamWriter = New StreamWriter(openFileDialog1.FileName)
            Using (streamWriter)
                'write header row
                If capturePulseWidth > 0 Then
                    streamWriter.WriteLine("Time (sec),Trigger (crank),Sync (cam),TBT")
                Else
                    streamWriter.WriteLine("Time (sec),Trigger (crank),Sync (cam),RPM")
                End If
                With graphData
                    For i = 0 To UBound(.yRaw, 1)
                        ' Time is the index times deltaTime divided by 1000, so sample 500 at a
                        ' deltaTime of 0.5 is written as 0.2500.
                        timeSeconds = (i * deltaTime) / 1000.0!
                        tmpString1 = timeSeconds.ToString("F4") & ", " & .yRaw(i, 0).ToString("F2") & ", " &
                                .yRaw(i, 3).ToString("F2")
                        tmpString2 = .yRaw(i, 23).ToString("F0")
                        tmpString1 = tmpString1 & "," & tmpString2
                        streamWriter.WriteLine(tmpString1)
                    Next i
                End With
                streamWriter.Close()
                frmMain.myMsgBox("Done!", myMsgBoxType.Ok, False)

            End Using

        End If

    End Sub
    Private Sub extractButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        extractTheData()
    End Sub
    Private Sub redrawButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        reDrawGraph()
    End Sub
    Private Sub zoomButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        zoom()
    End Sub
    ''' <summary>
    ''' Zooms to the span between the two cursors plus a 2% margin on each side, in either cursor
    ''' order. With A at 500 and B at 600, incr is -2 and the view becomes 498..602; swapping the
    ''' cursors makes incr +2 and gives the same window. The result is clamped to the sample range.
    ''' </summary>
    Private Sub zoom()
        Dim incr As Single
        With graphData
            incr = (.cursorAIndex - .cursorBIndex) / 50
            If .cursorAIndex < .cursorBIndex Then
                .indexMin = CInt((.cursorAIndex) + incr)
                .indexMax = CInt((.cursorBIndex) - incr)
            Else
                .indexMin = CInt((.cursorBIndex) - incr)
                .indexMax = CInt((.cursorAIndex) + incr)
            End If

            'check and make sure we are not out of bounds
            If .indexMax > UBound(.xData, 1) Then .indexMax = UBound(.xData, 1)
            If .indexMin < 0 Then .indexMin = 0

            reDrawGraph()
        End With
    End Sub
    Private Sub unZoomButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        unZoom()
    End Sub
    ''' <summary>
    ''' Widens the view by half its span on each side, by at least 10 samples, clamped to the data.
    ''' A view of 498..602 has a span of 104, so tmp is 52 and the view becomes 446..654.
    ''' </summary>
    Private Sub unZoom()
        Dim tmp As Integer
        Dim indexMaxLimit As Integer
        Dim indexMinLimit As Integer
        With graphData
            indexMinLimit = LBound(.xData, 1)
            indexMaxLimit = UBound(.xData, 1)

            tmp = CInt((.indexMax - .indexMin) / 2)
            If tmp < 10 Then tmp = 10
            .indexMax = CInt(.indexMax + tmp)
            If .indexMax > indexMaxLimit Then .indexMax = indexMaxLimit
            .indexMin = CInt(.indexMin - tmp)
            If .indexMin < indexMinLimit Then .indexMin = indexMinLimit

            reDrawGraph()
        End With

    End Sub

    ''' <summary>
    ''' Fetches 18 blocks with frmEthernet.GetDiagnosticsP1, giving each block up to 8 attempts.
    ''' Once a block uses up its attempts, the remaining blocks are skipped and False is returned.
    ''' </summary>
    Private Function GetDataPulseToSync() As Boolean ' gets engine data which changes slowly as a function of RPM
        Dim i As Integer
        Dim j As Integer
        Dim doneFlag As Boolean
        Dim responseFlag As Boolean
        Dim successFlag As Boolean

        'each sendQuery will retrieve 4 bytes (2 parameters) of data from the ECU
        successFlag = True
        For i = 0 To 17
            j = 0
            doneFlag = False
            If successFlag Then
                While Not doneFlag
                    responseFlag = frmEthernet.GetDiagnosticsP1(i, j)
                    If responseFlag Then
                        doneFlag = True
                    Else
                        j = j + 1
                        If j = (8) Then
                            successFlag = False
                            doneFlag = True
                        End If
                    End If
                End While
            End If
        Next i
        GetDataPulseToSync = successFlag
    End Function

    ''' <summary>
    ''' Runs one capture end to end. It stops the main timer, calls StartDiagnostics unless an auto
    ''' trigger already did, and waits a delay. It then fetches 18 blocks with 8 tries each, and
    ''' finally converts, resizes and redraws. Any failed block leads to a data error message, and
    ''' the main timer is re-enabled either way.
    ''' </summary>
    Private Sub GetData()       'displays plot using data in ECU
        Dim i As Integer
        Dim j As Integer
        Dim doneFlag As Boolean
        Dim responseFlag As Boolean
        Dim outerDoneFlag As Boolean
        Dim successFlag As Boolean

        frmMain.Timer1.Enabled = False
        frmMain.Cursor = Cursors.WaitCursor

        ' The arming menu handlers have already called StartDiagnostics with their own mode, so
        ' only a plain Get calls it here, with mode 0.
        If armedType = ARMED_TYPE_NONE Then
            frmEthernet.StartDiagnostics(validRpmSampleRate, zeroRpmSampleRate, 0, capturePulseWidth <> 0)                ' get data the first time
        End If

        VScrollBar1.Value = 0
        ' Slower engines get a longer wait: 4000 ms below 200 rpm, 3000 ms below 500 rpm, and 2000
        ' ms otherwise.
        If frmGlobal.realTimeData.rpm.cal < 500 Then
            Timer3.Interval = 3000
            If frmGlobal.realTimeData.rpm.cal < 200 Then Timer3.Interval = 4000
        Else
            Timer3.Interval = 2000
        End If
        Timer3.Enabled = True


        ' Busy wait that keeps the UI responsive with DoEvents until Timer3_Tick sets the flag;
        ' other events, including clicks, can run during it.
        waitForDelayFlag = False
        While Not waitForDelayFlag
            Application.DoEvents()
        End While
        ' The info text is built after the wait, so it reflects the settings current at capture
        ' time.
        createInfoText()
        label3.Text = infoText

        successFlag = True
        For i = 0 To 17
            j = 0
            doneFlag = False
            If successFlag Then
                While Not doneFlag
                    responseFlag = frmEthernet.GetDiagnostics(i, j)
                    If responseFlag Then
                        doneFlag = True
                    Else
                        j = j + 1
                        If j = (8) Then
                            successFlag = False
                            doneFlag = True
                        End If
                    End If
                End While
            End If
        Next i
        If successFlag Then
            frmEthernet.StopDiagnostics()
            ' The total sample time is spread over UBound(xData), which still comes from the
            ' previous allocation; a sample time of 1000 over an upper bound of 2045 gives about
            ' 0.489 per sample.
            deltaTime = triggerDiagnosticsSampleTime / UBound(graphData.xData, 1)
        End If

        If successFlag Then
            ' Auto-triggered captures go through unWrapDiagnosticsArray before
            ' fixDiagnosticsArray; plain captures only go through the fix.
            If armedType <> ARMED_TYPE_NONE Then
                Debug.Print("unWrap")
                frmEthernet.unWrapDiagnosticsArray()
            End If
            frmEthernet.fixDiagnosticsArray()
            mySyncSensorType = engineData.syncSensorType
            myNumberOfCoils = realTimeData.numberOfCoils
            myNumberOfInjectors = 0                                 'not implemented at this time
            ' The scroll range allows 8 steps plus one for each coil or injector row.
            VScrollBar1.Maximum = 8 + (myNumberOfCoils + myNumberOfInjectors)
            ' Rebuilds graphData from the fetched arrays; the view and cursors are then reset to
            ' the full range, as in readTheData.
            LoadGraphicsData()
            With graphData
                .indexMin = 0
                .indexMax = UBound(.xData, 1)
                .cursorAIndex = CInt((.indexMax * 5) / 16)
                .cursorBIndex = CInt((.indexMax * 11) / 16)
                .indexOffset = 0
                reDrawGraph()
            End With
            frmMain.Cursor = Cursors.Default
        Else
            frmMain.Cursor = Cursors.Default
            Timer1.Enabled = False
            frmMain.Cursor = Cursors.Default
            frmMain.myMsgBox("Data Error", myMsgBoxType.Critical, False)


        End If
        frmMain.Timer1.Enabled = True

    End Sub
    Private Sub getButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        getTheData()
    End Sub

    ''' <summary>
    ''' Keeps the Get button disabled for 3 s after a capture; Timer2_Tick re-enables it and
    ''' refreshes the arm status.
    ''' </summary>
    Private Sub getTheData()
        getButton.Enabled = False
        GetData()           'get data and display plot
        Timer2.Interval = 3000
        Timer2.Enabled = True

    End Sub
    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        'ends the wait for the capture delay
        Timer3.Enabled = False
        waitForDelayFlag = True
    End Sub
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        'reenable all the buttons so we can send data.
        Timer2.Enabled = False    'disable the ticking
        getButton.Enabled = True       'enable the button
        updateArmButton()

    End Sub
    ''' <summary>
    ''' Called by the main window to show the form. It marks the form open, restores the saved
    ''' bounds only when the current state is Normal, and then applies the saved window state.
    ''' </summary>
    Public Sub SetupWindow()
        ' gets called byMain Window
        frmGlobal.saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.Width = frmGlobal.saveWindow(windowNumber).width
            Me.Height = frmGlobal.saveWindow(windowNumber).height
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        drawGraphFlag = True
        Me.Visible = True
    End Sub
    ''' <summary>
    ''' Saves bounds only in the Normal state, so a maximised or minimised size never replaces the
    ''' restore bounds; ResizeEnd calls this each time.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    ''' <summary>
    ''' A press within 5 pixels of cursor A's last drawn x grabs cursor A. Cursor B is checked only
    ''' if A missed, so A wins when both are near. A press anywhere else starts a pan.
    ''' </summary>
    Private Sub PlotMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        mouseDownFlag = True
        If Math.Abs(e.X - cursorAx) < 5 Then
            moveCursorAFlag = True
        ElseIf Math.Abs(e.X - cursorBx) < 5 Then
            moveCursorBFlag = True
        Else
            movePlotFlag = True
            plotX1 = e.X
            panStart = e.X                            'initialisze panStart

        End If
    End Sub
    Private Sub PlotMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' While a cursor is dragged, only the pointer x is stored; the repaint draws the cursor
        ' there, and the snap to a sample happens on release.
        If (moveCursorAFlag Or moveCursorBFlag) Then
            mouseX = e.X
            Me.Refresh()
        End If
        Try

            ' Each move pans by the distance since the previous move and then moves panStart to
            ' the current x, so a 30-pixel drag spread over three events pans 10 pixels three
            ' times.
            If movePlotFlag Then
                panDistance = e.X - panStart
                pan()
                'redraw the screen after the pan
                panStart = e.X
                graphData.indexOffset = 0
                reDrawGraph()
            End If

        Catch
            ' Any exception while panning resets the offset and redraws the current view.
            graphData.indexOffset = 0
            reDrawGraph()
        End Try

    End Sub
    ''' <summary>
    ''' Converts panDistance pixels into samples at span / frameWidth samples per pixel, negated so
    ''' that dragging right moves the view to earlier samples. With a 1000-sample span over 500
    ''' pixels, a 10-pixel drag to the right shifts both ends by -20. A shift that would push either
    ''' end past the data is dropped entirely rather than clamped.
    ''' </summary>
    Private Sub pan()
        Dim deltaIndex As Single
        Dim tmpIndexMin As Long
        Dim tmpIndexMax As Long
        Dim indexMin As Long
        Dim indexMax As Long
        Dim limitFlag As Boolean

        'called from PlotMouseMove.

        With graphData
            'check limits and adjust
            indexMin = LBound(.xData, 1)
            indexMax = UBound(.xData, 1)
            'determine which direction to pan
            deltaIndex = (.indexMax - .indexMin) / .frameWidth
            deltaIndex = -deltaIndex * panDistance
            'Adjust panDistance to account for zooming.
            tmpIndexMin = CLng(.indexMin + deltaIndex)
            tmpIndexMax = CLng(.indexMax + deltaIndex)

            'check for exceeding upper or lower limits.
            limitFlag = False
            If tmpIndexMin < indexMin Then limitFlag = True
            If tmpIndexMax > indexMax Then limitFlag = True
            'update values if we are within the limits.
            If Not limitFlag Then
                .indexMin = CInt(tmpIndexMin)
                .indexMax = CInt(tmpIndexMax)
            End If
        End With

    End Sub
    ''' <summary>
    ''' On release, a dragged cursor is snapped to its nearest sample, and a pan folds indexOffset
    ''' into the window and clamps the window to the data.
    ''' </summary>
    Private Sub PlotMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        mouseDownFlag = False
        If moveCursorAFlag Then
            moveCursorAFlag = False
            AdjustCursor(0)
        End If
        If moveCursorBFlag Then
            moveCursorBFlag = False
            AdjustCursor(1)
        End If

        If movePlotFlag Then
            movePlotFlag = False
            graphData.indexMin = graphData.indexMin + graphData.indexOffset
            graphData.indexMax = graphData.indexMax + graphData.indexOffset
            graphData.indexOffset = 0
            'check and make sure we are not out of bounds
            If graphData.indexMin < 0 Then graphData.indexMin = 0
            If graphData.indexMax > UBound(graphData.xData, 1) Then graphData.indexMax = UBound(graphData.xData, 1)

        End If
    End Sub
    ''' <summary>
    ''' Turns the cursor's pixel x (cursorAx or cursorBx) into a sample index by searching column
    ''' 0's pixel positions in the visible range for the pair that brackets x, then picking the
    ''' nearer one. With neighbours at 100 and 104 and the cursor at 103, the distances 3 and 1 pick
    ''' the right-hand sample. If no pair brackets x, a cursor left of the view snaps to indexMin
    ''' and one right of it to indexMax.
    ''' </summary>
    Private Sub AdjustCursor(ByVal index As Integer)
        'called by PlotMouseUp to snap mouse to perfect value closest to mouse position.
        Dim tmp As Integer
        Dim closestIndex As Integer
        Dim foundValue As Boolean
        Dim myTime As Single
        Dim diffTime1 As Single
        Dim diffTime2 As Single

        Select Case index
            Case 0 : myTime = cursorAx
            Case 1 : myTime = cursorBx
            Case Else : myTime = 0
                MsgBox("Unknown Cursor")
        End Select

        tmp = graphData.indexMin
        foundValue = False
        While (tmp < graphData.indexMax) And Not (foundValue)
            If (myTime >= graphData.xData(tmp, 0)) And (myTime < (graphData.xData(tmp + 1, 0))) Then
                foundValue = True
                closestIndex = tmp
            End If
            tmp = tmp + 1
        End While
        If foundValue Then
            diffTime1 = Math.Abs(myTime - graphData.xData(closestIndex, 0))
            diffTime2 = Math.Abs(myTime - graphData.xData(closestIndex + 1, 0))
            If diffTime1 > diffTime2 Then
                closestIndex = closestIndex + 1
            End If
            Select Case index
                Case 0
                    graphData.cursorAIndex = closestIndex
                    updateText()
                    Me.Refresh()
                Case 1
                    graphData.cursorBIndex = closestIndex
                    updateText()
                    Me.Refresh()
            End Select
        Else
            If myTime < (graphData.xData(graphData.indexMin, 0)) Then
                'handle special case when off screen to left
                Select Case index
                    Case 0
                        graphData.cursorAIndex = (graphData.indexMin)
                        updateText()
                        Me.Refresh()
                    Case 1
                        graphData.cursorBIndex = (graphData.indexMin)
                        updateText()
                        Me.Refresh()
                End Select
            End If
            If myTime > (graphData.xData(graphData.indexMax, 0)) Then
                'handle special case when off screen to right
                Select Case index
                    Case 0
                        graphData.cursorAIndex = (graphData.indexMax)
                        updateText()
                        Me.Refresh()
                    Case 1
                        graphData.cursorBIndex = (graphData.indexMax)
                        updateText()
                        Me.Refresh()
                End Select
            End If


        End If
    End Sub
    ''' <summary>
    ''' Clears the grid's default first-cell selection when the form loads.
    ''' </summary>
    Private Sub frmTriggerDiagnostics_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Grid.ClearSelection()
    End Sub

    ''' <summary>
    ''' Lays out the form around the grid. After setup, it places the panels, the scroll bar and the
    ''' top-panel controls and sizes the grid from all row heights. Then, in every case, it sizes
    ''' the grid to the visible rows only, puts FillPanel below it and sets graphData.frameWidth,
    ''' the pixel width left for plotting that pan and ScalePlot use.
    ''' </summary>
    Private Sub MoveGrid()
        'moves grid to adjust for table changes
        Dim x As Single, y As Single
        Dim space As Single
        Dim spaceY As Single
        Dim totalHeight As Single
        If setupFinishedFlag Then
            'move panels
            TopPanel.Location = New Point(0, MenuStrip1.Bottom)         'top
            TopPanel.Size = New Point(Me.ClientSize.Width, 1)
            LeftPanel.Location = New Point(0, TopPanel.Bottom)
            LeftPanel.Size = New Point(10, Me.ClientSize.Height - TopPanel.Bottom)
            RightPanel.Location = New Point(Me.ClientSize.Width - VScrollBar1.Width - 4, TopPanel.Bottom)
            RightPanel.Size = New Point(30, Me.ClientSize.Height - TopPanel.Bottom)
            space = Me.ClientSize.Width - VScrollBar1.Width - 2
            VScrollBar1.Location = New Point(space, TopPanel.Bottom)
            VScrollBar1.Height = Me.ClientSize.Height - TopPanel.Bottom - 2

            space = 100
            spaceY = 10

            getButton.Location = New Point(spaceY, 10)
            armButton.Location = New Point(getButton.Right + spaceY, 10)
            redrawButton.Location = New Point(armButton.Right + spaceY, 10)
            zoomButton.Location = New Point(redrawButton.Right + spaceY, 10)
            unZoomButton.Location = New Point(zoomButton.Right + spaceY, 10)

            label4.Location = New Point(unZoomButton.Right + spaceY, spaceY + 2)
            saveButton.Location = New Point(label4.Right + spaceY, 10)
            readButton.Location = New Point(saveButton.Right + spaceY, 10)
            hideCheckBox(0).Location = New Point(readButton.Right + spaceY, 5)
            hideCheckBox(1).Location = New Point(readButton.Right + spaceY, 25)
            label5.Location = New Point(hideCheckBox(0).Right + 10, 5)

            extractButton.Location = New Point(label5.Right + 10, 10)

            'setup grid.
            With Grid
                'setup size
                .Location = New Point(10, TopPanel.Bottom)
                .Columns(0).Width = 85
                .Columns(1).Width = 50
                .Columns(2).Width = 50
                .Width = 185
                y = 0
                For i = 0 To .RowCount - 1
                    y = y + .Rows(i).Height
                Next
                .Height = y
            End With
            label3.Location = New Point(10, 10)
        End If  'setupfinishedflag
        'move panel
        y = 0
        ' This pass overrides the height set above by counting only visible rows, because rows
        ' hidden by scrolling keep their heights.
        For i = 0 To Grid.RowCount - 1
            If (Grid.Rows(i).Visible) Then y = y + Grid.Rows(i).Height
        Next i

        Grid.Height = y
        y = Grid.Top + Grid.Height
        x = Grid.Left
        FillPanel.Location = New Point(x, y)
        x = RightPanel.Left - LeftPanel.Right
        y = Me.ClientSize.Height - Grid.Bottom
        FillPanel.Size = New Point(x, y)
        graphData.frameWidth = Me.ClientSize.Width - LeftPanel.Width - RightPanel.Width - Grid.Width
    End Sub

    ''' <summary>
    ''' Every resize reruns the full redraw, so the layout and pixel positions follow the new size.
    ''' </summary>
    Private Sub frmTriggerDiagnostics_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        reDrawGraph()
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()
    End Sub
    ''' <summary>
    ''' Draws a two-state signal as a step trace over the visible window: a horizontal segment at
    ''' each sample's level out to the next sample's x, then a vertical segment to the next level.
    ''' The loop stops one index before the end because each step reads sample Xi + 1.
    ''' </summary>
    Private Sub DrawDigitalGraph(ByVal e As System.Drawing.Graphics, ByVal index As Integer)
        ' The program coordinates don't change, but the form coordinates changes
        Dim x1 As Integer
        Dim x2 As Integer
        Dim dx As Single
        Dim dy As Single
        Dim Xi As Int32, Yi As Int32
        With graphData
            x1 = .indexMin + .indexOffset
            x2 = .indexMax + .indexOffset - 1
            For Xi = x1 To x2
                'draw horizontal line
                e.DrawLine(plotLinePen, .xData(Xi, index), .yData(Xi, index), .xData(Xi + 1, index), .yData(Xi, index))
                'draw vertical line
                e.DrawLine(plotLinePen, .xData(Xi + 1, index), .yData(Xi, index), .xData(Xi + 1, index), .yData(Xi + 1, index))
            Next Xi
        End With
    End Sub
    ''' <summary>
    ''' Draws an analog trace as straight segments between consecutive samples, then writes the
    ''' column's visible maximum and minimum into its grid label for the crank, cam, RPM/TBT and
    ''' battery rows.
    ''' </summary>
    Private Sub DrawAnalogGraph(ByVal e As System.Drawing.Graphics, ByVal index As Integer)

        ' The program coordinates don't change, but the form coordinates changes
        Dim Xi As Int32, Yi As Int32
        Dim x1 As Integer               'index1
        Dim x2 As Integer               'index2
        With graphData
            x1 = .indexMin + .indexOffset
            x2 = .indexMax + .indexOffset - 1
            For Xi = x1 To x2
                e.DrawLine(plotLinePen, .xData(Xi, index), .yData(Xi, index), .xData(Xi + 1, index), .yData(Xi + 1, index))
            Next Xi

            'update labels
            If index = 0 Then
                ' The maximum and minimum come from FindMaxMin over the visible window, so these
                ' labels change with zoom and pan.
                Grid.Item(0, 1).Value = "Trigger" & vbCrLf & "Analog" & vbCrLf & "max= " & Format(.yMax(0), "F2") & vbCrLf & "min= " & Format(.yMin(0), "F2")
            End If
            If index = 3 Then
                If mySyncSensorType = 4 Then
                    Grid.Item(0, 4).Value = "Pulse-2-Sync" & vbCrLf & "Analog" & vbCrLf & "max= " & Format(.yMax(3), "F2") & vbCrLf & "min= " & Format(.yMin(3), "F2")
                Else
                    Grid.Item(0, 4).Value = "Sync" & vbCrLf & "Analog" & vbCrLf & "max= " & Format(.yMax(3), "F2") & vbCrLf & "min= " & Format(.yMin(3), "F2")
                End If
            End If
            If index = 23 Then
                If capturePulseWidth > 0 Then
                    Grid.Item(0, 24).Value = "TBT" & vbCrLf & "max= " & Format(.yMax(23), "F0") & vbCrLf & "min= " & Format(.yMin(23), "F0")
                Else
                    Grid.Item(0, 24).Value = "RPM" & vbCrLf & "max= " & Format(.yMax(23), "F0") & vbCrLf & "min= " & Format(.yMin(23), "F0")
                End If
            End If
            If index = 24 Then Grid.Item(0, 25).Value = "Battery" & vbCrLf & "max= " & Format(.yMax(24), "F1") & vbCrLf & "min= " & Format(.yMin(24), "F1")
        End With
    End Sub

    Private Sub frmTriggerDiagnostics_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        DrawGraph(e.Graphics)
    End Sub
    ''' <summary>
    ''' Paints, in order, the dotted separators under each visible grid row, the trace for each
    ''' visible row (row r draws column r-1, analog or stepped), and both cursors with their labels;
    ''' it then resizes the grid to the visible rows.
    ''' </summary>
    Private Sub DrawGraph(ByVal e As Graphics)
        ' Loop to draw the graph line

        Dim totalHeight As Single
        Dim xStart As Single
        Dim xEnd As Single
        Dim yStart As Single
        Dim yEnd As Single
        If setupFinishedFlag Then
            'draw grid
            xStart = Grid.Left + Grid.Columns(0).Width + Grid.Columns(1).Width + Grid.Columns(2).Width + 4
            ' The plot area starts 4 pixels past the grid's three columns and ends frameWidth - 4
            ' pixels later.
            xEnd = xStart + graphData.frameWidth - 4
            yStart = Grid.Top
            Dim tmp As Int32
            ' After this loop, yEnd holds the bottom of the last visible row, which is where both
            ' cursor lines end.
            For i = 0 To Grid.RowCount - 1
                If Grid.Rows(i).Visible Then
                    yStart = yStart + Grid.Rows(i).Height
                    yEnd = yStart
                    e.DrawLine(plotGridPen, xStart, yStart, xEnd, yEnd)
                End If
            Next i
            'draw graphs
            If Grid.Rows(1).Visible Then DrawAnalogGraph(e, 0)        'trigger analog
            If Grid.Rows(2).Visible Then DrawDigitalGraph(e, 1)       'trigger
            If Grid.Rows(3).Visible Then DrawDigitalGraph(e, 2)       'trigger error
            If Grid.Rows(4).Visible Then DrawAnalogGraph(e, 3)        'cam analog
            If Grid.Rows(5).Visible Then DrawDigitalGraph(e, 4)       'cam
            If Grid.Rows(6).Visible Then DrawDigitalGraph(e, 5)       'cam error

            If Grid.Rows(7).Visible Then DrawDigitalGraph(e, 6)       'injector #1
            If Grid.Rows(8).Visible Then DrawDigitalGraph(e, 7)       'injector #2
            If Grid.Rows(9).Visible Then DrawDigitalGraph(e, 8)       'injector #3
            If Grid.Rows(10).Visible Then DrawDigitalGraph(e, 9)      'injector #4
            If Grid.Rows(11).Visible Then DrawDigitalGraph(e, 10)     'injector #5
            If Grid.Rows(12).Visible Then DrawDigitalGraph(e, 11)     'injector #6
            If Grid.Rows(13).Visible Then DrawDigitalGraph(e, 12)     'injector #7
            If Grid.Rows(14).Visible Then DrawDigitalGraph(e, 13)     'injector #8


            If Grid.Rows(15).Visible Then DrawDigitalGraph(e, 14)     'coil #1
            If Grid.Rows(16).Visible Then DrawDigitalGraph(e, 15)     'coil #2
            If Grid.Rows(17).Visible Then DrawDigitalGraph(e, 16)     'coil #3
            If Grid.Rows(18).Visible Then DrawDigitalGraph(e, 17)     'coil #4
            If Grid.Rows(19).Visible Then DrawDigitalGraph(e, 18)     'coil #5
            If Grid.Rows(20).Visible Then DrawDigitalGraph(e, 19)     'coil #6
            If Grid.Rows(21).Visible Then DrawDigitalGraph(e, 20)     'coil #7
            If Grid.Rows(22).Visible Then DrawDigitalGraph(e, 21)     'coil #8

            If Grid.Rows(23).Visible Then DrawDigitalGraph(e, 22)     'tooth #
            If Grid.Rows(24).Visible Then
                DrawAnalogGraph(e, 23)      'rpm
            End If
            If Grid.Rows(25).Visible Then DrawAnalogGraph(e, 24)     'battery voltage


            'draw the cursors and their labels.
            'must use indexMin and IndexMax.

            With graphData
                ' A cursor is drawn only while its index lies inside the visible window; its x is
                ' stored for the hit test in PlotMouseDown.
                If .indexMin <= .cursorAIndex And .cursorAIndex <= .indexMax Then
                    If moveCursorAFlag Then
                        xStart = mouseX
                    Else
                        xStart = .xData(.cursorAIndex, 0)
                    End If
                    cursorAx = xStart
                    yStart = Grid.Top + 1 + Grid.Rows(0).Height
                    e.DrawLine(cursorAPen, xStart, yStart, xStart, yEnd)
                    label1.Visible = True
                    label1.Text = myLabelStrA
                    label1.Location = New Point(Grid.Right, Grid.Top + 4)
                Else
                    label1.Visible = False
                End If
                ' The arm label is centred between the grid and the right panel.
                armLabel.Location = New Point((Grid.Right + RightPanel.Left) / 2 - armLabel.Width / 2, Grid.Top + 4)
                If .indexMin <= .cursorBIndex And .cursorBIndex <= .indexMax Then
                    If moveCursorBFlag Then
                        xStart = mouseX
                    Else
                        xStart = .xData(.cursorBIndex, 0)
                    End If
                    cursorBx = xStart
                    yStart = Grid.Top + 1 + Grid.Rows(0).Height
                    e.DrawLine(cursorBPen, xStart, yStart, xStart, yEnd)
                    label2.Text = myLabelStrB
                    label2.Location = New Point(RightPanel.Left - label2.Width - 10, Grid.Top + 4)
                    label2.Visible = True
                Else
                    label2.Visible = False
                End If
            End With
            'adjust grid size to scroll bar
            totalHeight = 0
            For i = 0 To Grid.RowCount - 1
                If Grid.Rows(i).Visible Then totalHeight = totalHeight + Grid.Rows(i).Height
            Next i
            Grid.Height = totalHeight
        End If
    End Sub
    ''' <summary>
    ''' A full refresh in a fixed order: row visibility, then layout (which sets frameWidth),
    ''' visible ranges, pixel positions (which need both of the previous two), cursor text, and
    ''' finally a synchronous repaint. It does nothing until setup is finished.
    ''' </summary>
    Private Sub reDrawGraph() ' Redraw the form
        If setupFinishedFlag Then
            Me.SuspendLayout()
            hidePlots()
            MoveGrid()
            FindMaxMin()
            ScalePlot()
            updateText()
            Me.Refresh()
            Me.ResumeLayout()
        End If
    End Sub
    ''' <summary>
    ''' Converts the fetched capture arrays into graphData's 25 columns and sizes all the per-column
    ''' arrays. Columns: 0 crank analog, 1 crank, 2 crank error, 3 cam analog, 4 cam, 5 cam error, 6
    ''' to 13 injectors (never filled here, so they stay 0), 14 to 21 coils, 22 tooth, 23 RPM, 24
    ''' battery. xRaw holds the sample index.
    ''' </summary>
    Private Sub LoadGraphicsData() ' load graph1
        ' The program coordinates don't change, but the form coordinates changes
        Dim currentRow As Boolean
        Dim i As Integer
        Dim j As Integer

        'set up arrays
        Dim numElements As Integer = (UBound(triggerDiagnosticsTmpArray)) \ 8 - 2
        ' ReDim without Preserve discards earlier values, so every column is rebuilt below.
        ReDim graphData.xRaw(numElements)
        ReDim graphData.yRaw(numElements, 24)                     'zero based array. Developer friendly
        ReDim graphData.xData(numElements, 24)                    'zero based array. Developer friendly
        ReDim graphData.yData(numElements, 24)                    'zero based array. Developer friendly
        ReDim graphData.yMin(24)                                    'zero based array. Developer friendly
        ReDim graphData.yMax(24)                                    'zero based array.
        ReDim graphData.yMaxAxis(24)                                'zero based array.
        ReDim graphData.yMinAxis(24)                                'zero based array.
        ReDim graphData.windowHeight(24)                            'zero based array.
        ReDim graphData.windowLeft(24)                              'zero based array.
        ReDim graphData.windowTop(24)                               'zero based array.
        ReDim graphData.windowWidth(24)                             'zero based array.


        With graphData
            For i = 0 To numElements

                If singleProcessorFlag Then
                    ' With this scaling, a raw 0 gives 10.83 and a raw 128 gives 10.83 - 4.67 *
                    ' 640 / 256 = -0.845.
                    .yRaw(i, 0) = 10.83 - (4.67 * triggerDiagnosticsArrayCrank(i) * 5) / 256.0
                    .yRaw(i, 3) = 10.83 - (4.67 * triggerDiagnosticsArrayCam(i) * 5) / 256.0
                Else
                    ' Board ids 10 and 1 select the older scaling; every other id uses the same
                    ' formula as the single-processor case.
                    Select Case boardId
                        Case 10         'ver 2.1 board uses old sensor
                            currentRow = False
                        Case 1          'ver 1.3 board uses old sensor
                            currentRow = False
                        Case Else       'ver 3+ uses current sensor
                            currentRow = True
                    End Select

                    If currentRow Then          'ver 3 or later
                        .yRaw(i, 0) = 10.83 - (4.67 * triggerDiagnosticsArrayCrank(i) * 5) / 256.0
                        .yRaw(i, 3) = 10.83 - (4.67 * triggerDiagnosticsArrayCam(i) * 5) / 256.0
                    Else       'ver 2.x or 1.3 board uses old sensor
                        ' The older scaling inverts around 122: a raw 122 gives 0, and a raw 100
                        ' gives 7.5 * 22 * 5 / 256 = 3.22.
                        .yRaw(i, 0) = 7.5 * (122 - triggerDiagnosticsArrayCrank(i)) * 5 / 256.0             'reversed 512 to 0
                        .yRaw(i, 3) = 7.5 * (122 - triggerDiagnosticsArrayCam(i)) * 5 / 256.0             'reversed 512 to 0
                    End If

                End If
                ' Sync type 4 replaces whichever cam scaling applied with a plain 5/256 per count,
                ' so 128 gives 2.5.
                If engineData.syncSensorType = 4 Then
                    .yRaw(i, 3) = triggerDiagnosticsArrayCam(i) * 5.0 / 256
                End If
                ' Status bits: 4 sets crank (column 1), 8 crank error (column 2), 1 cam (column 4)
                ' and 2 cam error (column 5); each column holds 1 or 0.
                If (triggerDiagnosticsArrayStatus(i) And 4) <> 0 Then .yRaw(i, 1) = 1.0 Else .yRaw(i, 1) = 0.0
                If (triggerDiagnosticsArrayStatus(i) And 8) <> 0 Then .yRaw(i, 2) = 1.0 Else .yRaw(i, 2) = 0.0
                If (triggerDiagnosticsArrayStatus(i) And 1) <> 0 Then .yRaw(i, 4) = 1.0 Else .yRaw(i, 4) = 0.0
                If (triggerDiagnosticsArrayStatus(i) And 2) <> 0 Then .yRaw(i, 5) = 1.0 Else .yRaw(i, 5) = 0.0
                ' Bit n of the coil byte drives column 14 + n. With smart coils, the first four
                ' coil bits are inverted (a set bit gives 0); coils 5 to 8 never are.
                If engineData.smartCoilEnable > 0 Then
                    If ((triggerDiagnosticsArrayCoil(i) And 1) <> 0) Then .yRaw(i, 14) = 0.0 Else .yRaw(i, 14) = 1.0
                    If ((triggerDiagnosticsArrayCoil(i) And 2) <> 0) Then .yRaw(i, 15) = 0.0 Else .yRaw(i, 15) = 1.0
                    If ((triggerDiagnosticsArrayCoil(i) And 4) <> 0) Then .yRaw(i, 16) = 0.0 Else .yRaw(i, 16) = 1.0
                    If ((triggerDiagnosticsArrayCoil(i) And 8) <> 0) Then .yRaw(i, 17) = 0.0 Else .yRaw(i, 17) = 1.0
                Else
                    If ((triggerDiagnosticsArrayCoil(i) And 1) <> 0) Then .yRaw(i, 14) = 1.0 Else .yRaw(i, 14) = 0.0
                    If ((triggerDiagnosticsArrayCoil(i) And 2) <> 0) Then .yRaw(i, 15) = 1.0 Else .yRaw(i, 15) = 0.0
                    If ((triggerDiagnosticsArrayCoil(i) And 4) <> 0) Then .yRaw(i, 16) = 1.0 Else .yRaw(i, 16) = 0.0
                    If ((triggerDiagnosticsArrayCoil(i) And 8) <> 0) Then .yRaw(i, 17) = 1.0 Else .yRaw(i, 17) = 0.0

                End If
                If ((triggerDiagnosticsArrayCoil(i) And 16) <> 0) Then .yRaw(i, 18) = 1.0 Else .yRaw(i, 18) = 0.0
                If ((triggerDiagnosticsArrayCoil(i) And 32) <> 0) Then .yRaw(i, 19) = 1.0 Else .yRaw(i, 19) = 0.0
                If ((triggerDiagnosticsArrayCoil(i) And 64) <> 0) Then .yRaw(i, 20) = 1.0 Else .yRaw(i, 20) = 0.0
                If ((triggerDiagnosticsArrayCoil(i) And 128) <> 0) Then .yRaw(i, 21) = 1.0 Else .yRaw(i, 21) = 0.0

                .yRaw(i, 22) = triggerDiagnosticsArrayTooth(i)
                .yRaw(i, 23) = triggerDiagnosticArrayRpm(i)
                ' With this scaling, a raw 100 gives (44000 / 51 + 31) / 100 = 8.94.
                .yRaw(i, 24) = ((triggerDiagnosticArrayBattery(i) * 440) / 51.0 + 31) / 100
                .xRaw(i) = i
            Next
        End With
        ' Rows are re-hidden so the next paint matches the counts held at this point.
        hidePlots()

    End Sub
    ''' <summary>
    ''' Clamps both cursors into the data and keeps them apart, fills the grid's two value columns
    ''' from the cursor samples, and builds the A-&gt;B caption. A local deltaTime shadows the
    ''' field: the local is the signed interval, and Me.deltaTime is the time per sample.
    ''' </summary>
    Private Sub updateText()
        Dim deltaTime As Single
        Dim tmpTime As Int16
        Dim avgRpm As Single
        Dim indexMin As Int32
        Dim indexMax As Int32
        Dim crankAngle As Single

        Dim tmp As Int32

        With graphData
            tmpTime = UBound(.xData, 1)
            'check and make sure we are not out of bounds
            If .cursorAIndex < 0 Then .cursorAIndex = 0
            If .cursorAIndex > tmpTime Then .cursorAIndex = tmpTime
            If .cursorBIndex < 0 Then .cursorBIndex = 0
            If .cursorBIndex > tmpTime Then .cursorBIndex = tmpTime
            'make sure they are not equal
            If .cursorAIndex = .cursorBIndex Then
                ' Equal cursors would give a zero interval, so B moves one sample right of A, or
                ' one left when A is at the last sample.
                If .cursorAIndex < tmpTime Then
                    .cursorBIndex = .cursorAIndex + 1
                Else
                    .cursorBIndex = .cursorAIndex - 1
                End If
            End If

            Grid.Item(1, 1).Value = .yRaw(.cursorAIndex, 0).ToString("F2")        'row1 is trigger analog in volts
            Grid.Item(2, 1).Value = .yRaw(.cursorBIndex, 0).ToString("F2")        'row1 is trigger analog in volts
            Grid.Item(1, 2).Value = .yRaw(.cursorAIndex, 1).ToString("F0")        'row2 is trigger digital
            Grid.Item(2, 2).Value = .yRaw(.cursorBIndex, 1).ToString("F0")        'row2 is trigger digital
            Grid.Item(1, 3).Value = .yRaw(.cursorAIndex, 2).ToString("F0")        'row3 is trigger error digital
            Grid.Item(2, 3).Value = .yRaw(.cursorBIndex, 2).ToString("F0")        'row3 is trigger error digital
            Grid.Item(1, 4).Value = .yRaw(.cursorAIndex, 3).ToString("F2")        'row4 synchronous analoG in volts
            Grid.Item(2, 4).Value = .yRaw(.cursorBIndex, 3).ToString("F2")        'row4 synchronous analoG in volts
            ' Rows 5 to 24 show columns 4 to 23 as whole numbers.
            For tmp = 4 To 23
                Grid.Item(1, tmp + 1).Value = .yRaw(.cursorAIndex, tmp).ToString("F0")         'row5+ is digital
                Grid.Item(2, tmp + 1).Value = .yRaw(.cursorBIndex, tmp).ToString("F0")         'row5+ is digital
            Next tmp

            Grid.Item(1, 25).Value = .yRaw(.cursorAIndex, 24).ToString("F1")        'row25 is battery
            Grid.Item(2, 25).Value = .yRaw(.cursorBIndex, 24).ToString("F1")        'row25 is battery
            ' The interval is signed, so with B left of A it is negative and also takes the
            ' under-1000 branch.
            deltaTime = CSng(.cursorBIndex - .cursorAIndex) * Me.deltaTime

            If deltaTime < 1000 Then
                If .cursorAIndex > .cursorBIndex Then
                    indexMin = .cursorBIndex
                    indexMax = .cursorAIndex
                Else
                    indexMin = .cursorAIndex
                    indexMax = .cursorBIndex
                End If

                ' RPM is averaged over every sample from the lower cursor to the higher one
                ' inclusive. The angle is revolutions per second times seconds times 360, so 3000
                ' rpm over 10 ms gives 50 * 0.01 * 360 = 180 degrees.
                avgRpm = 0
                For i = indexMin To indexMax
                    avgRpm = avgRpm + .yRaw(i, 23)
                Next
                avgRpm = avgRpm / (indexMax - indexMin + 1)

                crankAngle = avgRpm / 60 * deltaTime / 1000 * 360

                myLabelStrB = ""
                ' Super users get extra detail (time per sample, both indexes and average RPM)
                ' plus the angle caption for cursor B; with deltaTime at 1.0 there is no time
                ' base, and the interval is a sample count.
                If superUserFlag Then
                    If Me.deltaTime = 1.0 Then
                        myLabelStrA = "Interval A->B: " & deltaTime.ToString("F0") & " (samples)"
                    Else
                        myLabelStrA = "Interval A->B: " & deltaTime.ToString("F1") & " ms   ( " & Me.deltaTime & "  " & .cursorAIndex & "  " & .cursorBIndex & " " & avgRpm.ToString("F0") & " )"
                        myLabelStrB = "Angle A->B: " & crankAngle.ToString("F0") & " deg"
                    End If
                Else
                    If Me.deltaTime = 1.0 Then
                        myLabelStrA = "Interval A->B: " & deltaTime.ToString("F0") & " (samples)"
                    Else
                        myLabelStrA = "Interval A->B: " & deltaTime.ToString("F1") & " (ms)"
                    End If
                End If
            Else
                ' At 1000 or more, the interval switches to seconds when a time base exists, so
                ' 2500 shows as 2.500 (s).
                If Me.deltaTime > 1.0 Then
                    myLabelStrA = "Interval A->B: " & (deltaTime / 1000.0).ToString("F3") & " (s)"
                Else
                    myLabelStrA = "Interval A->B: " & deltaTime.ToString("F0") & " (samples)"
                End If
            End If

        End With
    End Sub
    ''' <summary>
    ''' Finds the x extremes and each column's y extremes over the visible window and turns them
    ''' into axis limits with a 10% margin, or a margin of 1 when the trace is flat. A digital
    ''' column running from 0 to 1 gets -0.1..1.1; a flat RPM of 800 first gets 799..801, and the
    ''' RPM rule below then widens it to 749..851.
    ''' </summary>
    Private Sub FindMaxMin()
        Dim i As Integer : Dim j As Integer
        With graphData

            ' Keeps the window start from indexing below 0 when indexOffset is negative.
            If .indexMin + .indexOffset < 0 Then
                .indexMin = 0 - .indexOffset
            End If
            .xMin = .xRaw(.indexMin + .indexOffset)
            .xMax = .xRaw(.indexMax + .indexOffset)
            For i = .indexMin + .indexOffset To .indexMax + .indexOffset - 1
                If .xRaw(i) > .xMax Then .xMax = .xRaw(i)
                If .xRaw(i) < .xMin Then .xMin = .xRaw(i)
            Next

            For j = 0 To UBound(.yRaw, 2) ' inner loop variable finds yMin(j), yMax(j)
                .yMax(j) = .yRaw(.indexMin + .indexOffset, j)
                .yMin(j) = .yMax(j)
                For i = .indexMin + .indexOffset To .indexMax + .indexOffset - 1
                    If .yRaw(i, j) > .yMax(j) Then .yMax(j) = .yRaw(i, j)
                    If .yRaw(i, j) < .yMin(j) Then .yMin(j) = .yRaw(i, j)
                Next

                Dim offset As Single
                offset = CSng((.yMax(j) - .yMin(j)) * 0.1)                  ' offset is 10% of the difference
                If offset = 0 Then offset = 1                               'if offset is zero then set it to 1
                .yMaxAxis(j) = .yMax(j) + offset
                .yMinAxis(j) = .yMin(j) - offset
            Next
            ' Check if yMax and yMin are too close together. This avoids bad numerics
            If graphData.yMaxAxis(0) - graphData.yMinAxis(0) < 2 Then
                ' Analog columns 0, 3 and 24 need an axis span of at least 2, and RPM (column 23,
                ' below) at least 100; narrower spans grow by 1 on each side, or by 50 for RPM.
                graphData.yMaxAxis(0) = graphData.yMaxAxis(0) + 1
                graphData.yMinAxis(0) = graphData.yMinAxis(0) - 1
            End If
            If graphData.yMaxAxis(3) - graphData.yMinAxis(3) < 2 Then
                graphData.yMaxAxis(3) = graphData.yMaxAxis(3) + 1
                graphData.yMinAxis(3) = graphData.yMinAxis(3) - 1
            End If
            If graphData.yMaxAxis(24) - graphData.yMinAxis(24) < 2 Then
                graphData.yMaxAxis(24) = graphData.yMaxAxis(24) + 1
                graphData.yMinAxis(24) = graphData.yMinAxis(24) - 1
            End If
            If graphData.yMaxAxis(23) - graphData.yMinAxis(23) < 100 Then
                graphData.yMaxAxis(23) = graphData.yMaxAxis(23) + 50
                graphData.yMinAxis(23) = graphData.yMinAxis(23) - 50
            End If
        End With
    End Sub
    ''' <summary>
    ''' Maps each column's samples into pixel positions inside its strip. Column j's strip is grid
    ''' row j+1: its top is the grid top plus the heights of visible rows 0 to j, its height is row
    ''' j+1's height, and its left edge sits just past the grid. x is linear in xRaw across the
    ''' window, and y is flipped so yMaxAxis lands at the strip top. A strip with top 100, height 30
    ''' and axis -0.1..1.1 puts 1 at 102.5 and 0 at 127.5.
    ''' </summary>
    Private Sub ScalePlot()

        Dim i As Integer
        Dim SizeGrid As Integer
        Dim tmpRow As Integer
        Dim j As Integer
        Dim sensorIndex As Integer
        Dim left As Single
        Dim top As Single

        left = Grid.Left + Grid.Columns(0).Width + Grid.Columns(1).Width + Grid.Columns(2).Width
        top = Grid.Top

        ' hard cord the window size here
        With graphData
            For j = 0 To UBound(.yRaw, 2) ' middle loop finds windows for all subgraphs between x1 to x2 and y1 to y2


                ' hard cord the window size here
                .windowLeft(j) = left + 4
                If Grid.Rows(j).Visible Then
                    top = top + Grid.Rows(j).Height
                End If
                .windowTop(j) = top
                .windowWidth(j) = graphData.frameWidth - 4
                .windowHeight(j) = Grid.Rows(j + 1).Height
            Next

            ' New section to translate from user coordinates (pw, advance, angle) to form coordinates

            For j = 0 To UBound(.yRaw, 2)
                ' Only the visible window is converted, so panning and zooming need this rerun
                ' before painting.
                For i = .indexMin + .indexOffset To .indexMax + .indexOffset
                    .xData(i, j) = .windowLeft(j) + (.xRaw(i) - .xMin) * .windowWidth(j) / (.xMax - .xMin)      'mouse left column
                    .yData(i, j) = .windowTop(j) + .windowHeight(j) - (.windowHeight(j) * (.yRaw(i, j) - .yMinAxis(j)) / (.yMaxAxis(j) - .yMinAxis(j)))
                Next i
            Next j

            ' End of New Section
        End With

    End Sub
    Private Sub Grid_RowHeightChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles Grid.RowHeightChanged
        ' A hidden row's height does not show. Mono raises this event for every height hidePlots
        ' sets below the minimum, so redrawing for hidden rows would never end.
        If setupFinishedFlag And e.Row.Visible Then reDrawGraph()
    End Sub

    ''' <summary>
    ''' Each tick from the second one on runs a capture, and the timer stops once the ECU is
    ''' offline.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        tmpCounter += 1 'Incase of timer freezeup
        If tmpCounter > 1 Then
            GetData()
        End If
        If Not ecuOnline Then
            Timer1.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Sees keys before any control does, so arrows and zoom keys work whichever control has focus.
    ''' Left and Right move cursor A by one sample, or cursor B with Shift; plus and minus zoom.
    ''' Arrows and zoom keys are reported as handled, and any other key goes to the base class.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean

        'captures up, down, left, right arrow regardless of focus.
        Dim arrowKey As Integer
        Dim keyCode As Byte
        Dim keyValue As Long
        Dim returnFlag As Boolean

        arrowKey = 0
        returnFlag = True
        If (keyData And Keys.Shift) > 0 Then
            keyCode = 1
        Else
            keyCode = 0
        End If
        'get character
        keyValue = (keyData And &HFFFF)
        ' Masking to the low 16 bits drops the modifier flags, so Shift+Left still matches
        ' Keys.Left.
        Select Case keyValue
            'arrow keys
            Case Keys.Left
                arrowKey = -1
            Case Keys.Right
                arrowKey = 1
            Case System.Windows.Forms.Keys.Add, Keys.Oemplus
                zoom()
            Case System.Windows.Forms.Keys.Subtract, Keys.OemMinus
                unZoom()
        End Select
        If arrowKey <> 0 Then
            Select Case keyCode
                Case 0 'Move Cursor A
                    graphData.cursorAIndex = graphData.cursorAIndex + arrowKey
                    updateText()
                    Me.Refresh()
                Case 1 'Move Cursor B
                    graphData.cursorBIndex = graphData.cursorBIndex + arrowKey
                    updateText()
                    Me.Refresh()
            End Select
        Else
            returnFlag = MyBase.ProcessCmdKey(msg, keyData)
        End If

        Return returnFlag

    End Function

    Private Sub hideCheckBoxCheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFinishedFlag Then
            reDrawGraph()
        End If

    End Sub
    ''' <summary>
    ''' The scroll value feeds hidePlots; MoveGrid runs again after the redraw so the grid and
    ''' FillPanel follow the new set of visible rows.
    ''' </summary>
    Private Sub VScrollBar1_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar1.Scroll
        'changes offset in the range specified
        If setupFinishedFlag Then
            reDrawGraph()
            MoveGrid()
        End If
    End Sub
    ''' <summary>
    ''' Shows the arm state as text, sets a wait cursor while armed, and restarts the armed timeout
    ''' count.
    ''' </summary>
    Private Sub updateArmButton()
        If setupFinishedFlag Then
            armButton.Enabled = True
            Select Case armedType               ' armedType 0=not armed, 1=looking for RPM.
                Case ARMED_TYPE_NONE
                    armLabel.Text = ""
                    armButton.Text = "Auto Trigger"
                Case ARMED_TYPE_RPM
                    armLabel.Text = "Searching for RPM"             'unattended waiting for engine to start.
                    frmMain.Cursor = Cursors.WaitCursor
                Case ARMED_TYPE_CRANK_ERROR
                    armLabel.Text = "Searching for crank error"     'start and capture trigger/sync waveforms every crank error.
                    frmMain.Cursor = Cursors.WaitCursor
                Case ARMED_TYPE_CRANK_SYNC
                    armLabel.Text = "Searching for crank sync"      'start and capture trigger/sync waveforms at beginning of every sync.
                    frmMain.Cursor = Cursors.WaitCursor
            End Select
            armedCounter = 0
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Fires a capture as soon as the armed condition holds (RPM above 10; a crank status or error
    ''' count above 0; or a sync pulse flag or crank error count above 0), then disarms. After 100
    ''' polls without the condition it calls StopDiagnostics, reports that no trigger was found and
    ''' disarms. Every exit path clears both auto-trigger menu checks.
    ''' </summary>
    Public Sub checkForAutoStart()          '' called by main timer every two seconds to check auto trigger
        Select Case armedType
            Case ARMED_TYPE_NONE
            'nothing to do
            Case ARMED_TYPE_RPM
                If realTimeData.rpm.cal > 10 Then           'only start if engine has started
                    getButton.Enabled = False
                    armButton.Enabled = False
                    ' The buttons stay disabled during the capture, and Timer2 re-enables them 3 s
                    ' later.
                    GetData()
                    Timer2.Interval = 3000
                    Timer2.Enabled = True
                    armButton.Text = "Triggered"
                    armLabel.Text = ""
                    menuAutoTrigger.Checked = False
                    menuAutoTriggerError.Checked = False

                    armedType = ARMED_TYPE_NONE
                Else
                    armedCounter = armedCounter + 1
                    If armedCounter > 100 Then
                        'trigger not found. stop
                        frmMain.Cursor = Cursors.Default
                        frmEthernet.StopDiagnostics()
                        frmMain.myMsgBox("Trigger NOT found!", myMsgBoxType.Ok, False)
                        ' reset the state back to idle
                        armLabel.Text = ""
                        menuAutoTrigger.Checked = False
                        menuAutoTriggerError.Checked = False

                        armedType = ARMED_TYPE_NONE
                    End If
                End If
            Case ARMED_TYPE_CRANK_ERROR
                'waiting for crank error.
                If realTimeData.p2CrankStatus > 0 Or realTimeData.crankErrorCount > 0 Then           'p2CrankStatus will be > 0 only when crank error occurs
                    getButton.Enabled = False
                    armButton.Enabled = False
                    GetData()
                    Timer2.Interval = 3000
                    Timer2.Enabled = True
                    armButton.Text = "Triggered"
                    armLabel.Text = ""
                    menuAutoTrigger.Checked = False
                    menuAutoTriggerError.Checked = False


                    armedType = ARMED_TYPE_NONE
                Else
                    armedCounter = armedCounter + 1
                    If armedCounter > 100 Then
                        'trigger not found. stop
                        frmMain.Cursor = Cursors.Default
                        frmEthernet.StopDiagnostics()
                        frmMain.myMsgBox("Trigger NOT found!", myMsgBoxType.Ok, False)
                        ' reset the state back to idle
                        armLabel.Text = ""
                        menuAutoTrigger.Checked = False
                        menuAutoTriggerError.Checked = False

                        armedType = ARMED_TYPE_NONE
                    End If
                End If
            Case ARMED_TYPE_CRANK_SYNC
                'waiting for sync or crank error.
                If (realTimeData.pulse2SyncFlag > 0) Or realTimeData.crankErrorCount > 0 Then
                    getButton.Enabled = False
                    armButton.Enabled = False
                    GetData()
                    Timer2.Interval = 3000
                    Timer2.Enabled = True
                    armButton.Text = "Triggered"
                    armLabel.Text = ""
                    menuAutoTrigger.Checked = False
                    menuAutoTriggerError.Checked = False

                    armedType = ARMED_TYPE_NONE
                Else
                    armedCounter = armedCounter + 1
                    If armedCounter > 100 Then
                        'trigger not found. stop
                        frmMain.Cursor = Cursors.Default
                        frmEthernet.StopDiagnostics()
                        frmMain.myMsgBox("Trigger NOT found!", myMsgBoxType.Ok, False)
                        ' reset the state back to idle
                        armLabel.Text = ""
                        menuAutoTrigger.Checked = False
                        menuAutoTriggerError.Checked = False

                        armedType = ARMED_TYPE_NONE
                    End If
                End If
        End Select
    End Sub
    Private Sub menuRedraw1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuRedraw1.Click
        reDrawGraph()
    End Sub
    Private Sub menuRedraw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuRedraw.Click
        ' menu selection
        reDrawGraph()
    End Sub
    Private Sub menuZoomIn1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZoomIn1.Click
        'context menu item zoom in
        zoom()
    End Sub

    Private Sub menuZoomOut1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZoomOut1.Click
        'context menu zoom out
        unZoom()
    End Sub
    Private Sub menuZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZoomIn.Click
        'menu zoom in
        zoom()
    End Sub

    Private Sub menuZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZoomOut.Click
        'menu zoom out
        unZoom()
    End Sub
    Private Sub menuSaveData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSaveData.Click
        saveTheData()
    End Sub
    Private Sub menuReadData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuReadData.Click
        readTheData()
    End Sub
    Private Sub menuExtract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuExtract.Click
        extractTheData()
    End Sub
    ''' <summary>
    ''' The context item toggles the main menu item, which hidePlots reads, and mirrors that check
    ''' onto itself.
    ''' </summary>
    Private Sub menuHideInjectors1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHideInjectors1.Click
        menuHideInjectors.Checked = Not menuHideInjectors.Checked
        menuHideInjectors1.Checked = menuHideInjectors.Checked
        If setupFinishedFlag Then reDrawGraph()                      'now that menu is properly initialized we can load on demand.
    End Sub
    Private Sub menuHideInjectors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHideInjectors.Click
        menuHideInjectors.Checked = Not menuHideInjectors.Checked
        If setupFinishedFlag Then reDrawGraph()                      'now that menu is properly initialized we can load on demand.
    End Sub
    Private Sub menuHideCoils1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHideCoils1.Click
        menuHideCoils.Checked = Not menuHideCoils.Checked
        menuHideCoils1.Checked = menuHideCoils.Checked
        If setupFinishedFlag Then reDrawGraph()                      'now that menu is properly initialized we can load on demand.
    End Sub
    Private Sub menuHideCoils_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHideCoils.Click
        menuHideCoils.Checked = Not menuHideCoils.Checked
        If setupFinishedFlag Then reDrawGraph()                      'now that menu is properly initialized we can load on demand.
    End Sub
    ''' <summary>
    ''' A plain Get always disarms first, so GetData calls StartDiagnostics itself with mode 0.
    ''' </summary>
    Private Sub menuGet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGet.Click
        armedType = ARMED_TYPE_NONE
        getTheData()
    End Sub
    ''' <summary>
    ''' Always arms, with no check toggle, in mode 3; because StartDiagnostics is called here,
    ''' GetData later skips it.
    ''' </summary>
    Private Sub menuAutoTriggerSync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAutoTriggerSync.Click
        armedType = ARMED_TYPE_CRANK_SYNC
        frmMain.Cursor = Cursors.WaitCursor
        frmEthernet.StartDiagnostics(validRpmSampleRate, zeroRpmSampleRate, 3, capturePulseWidth <> 0)
        updateArmButton()
    End Sub
    ''' <summary>
    ''' An auto trigger clicked off again is disarmed: no capture is waiting and the unit stops sampling.
    ''' </summary>
    Private Sub disarmTrigger()
        armedType = ARMED_TYPE_NONE
        frmMain.Cursor = Cursors.Default
        frmEthernet.StopDiagnostics()
        ' Runs last so the label, button text and timeout count reflect ARMED_TYPE_NONE.
        updateArmButton()
    End Sub
    ''' <summary>
    ''' Toggles the arm: unchecking disarms and calls StopDiagnostics, while checking arms
    ''' crank-error mode 2 and calls StartDiagnostics.
    ''' </summary>
    Private Sub menuAutoTriggerError_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAutoTriggerError.Click
        menuAutoTriggerError.Checked = Not menuAutoTriggerError.Checked
        If Not menuAutoTriggerError.Checked Then
            disarmTrigger()
            Exit Sub
        End If
        armedType = ARMED_TYPE_CRANK_ERROR
        frmMain.Cursor = Cursors.WaitCursor
        frmEthernet.StartDiagnostics(validRpmSampleRate, zeroRpmSampleRate, 2, capturePulseWidth <> 0)
        updateArmButton()
    End Sub
    Private Sub menuAutoTrigger_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAutoTrigger.Click
        menuAutoTrigger.Checked = Not menuAutoTrigger.Checked
        If Not menuAutoTrigger.Checked Then
            disarmTrigger()
            Exit Sub
        End If
        armedType = ARMED_TYPE_RPM
        frmMain.Cursor = Cursors.WaitCursor
        frmEthernet.StartDiagnostics(validRpmSampleRate, zeroRpmSampleRate, 1, capturePulseWidth <> 0)
        updateArmButton()
    End Sub
    ''' <summary>
    ''' Each rate item sets the shared rate code and checks only itself; the code is passed on at
    ''' the next StartDiagnostics call.
    ''' </summary>
    Private Sub menuZeroRpmRate1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuZeroRpmRate1.Click
        setupZeroRpmRate(0)
        menuZeroRpmRate1.Checked = True
        menuZeroRpmRate2.Checked = False
        menuZeroRpmRate3.Checked = False
    End Sub
    Private Sub menuZeroRpmRate2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuZeroRpmRate2.Click
        setupZeroRpmRate(1)
        menuZeroRpmRate1.Checked = False
        menuZeroRpmRate2.Checked = True
        menuZeroRpmRate3.Checked = False
    End Sub
    Private Sub menuZeroRpmRate3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuZeroRpmRate3.Click
        setupZeroRpmRate(2)
        menuZeroRpmRate1.Checked = False
        menuZeroRpmRate2.Checked = False
        menuZeroRpmRate3.Checked = True
    End Sub
    Private Sub setupZeroRpmRate(ByVal rate As Byte)
        zeroRpmSampleRate = rate
    End Sub
    Private Sub menuValidRpmRate1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuValidRpmRate1.Click
        setupValidRpmRate(0)
        menuValidRpmRate1.Checked = True
        menuValidRpmRate2.Checked = False
        menuValidRpmRate3.Checked = False
    End Sub
    Private Sub menuValidRpmRate2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuValidRpmRate2.Click
        setupValidRpmRate(1)
        menuValidRpmRate1.Checked = False
        menuValidRpmRate2.Checked = True
        menuValidRpmRate3.Checked = False
    End Sub
    Private Sub menuValidRpmRate3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuValidRpmRate3.Click
        setupValidRpmRate(2)
        menuValidRpmRate1.Checked = False
        menuValidRpmRate2.Checked = False
        menuValidRpmRate3.Checked = True
    End Sub
    Private Sub setupValidRpmRate(ByVal rate As Byte)
        validRpmSampleRate = rate
    End Sub
    Private Sub menuGetQuick_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGetQuick.Click
        armedType = ARMED_TYPE_NONE
        getTheData()
    End Sub
    Private Sub menuGet1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGet1.Click
        armedType = ARMED_TYPE_NONE
        getTheData()
    End Sub
    ''' <summary>
    ''' Toggles the capture flag between 1 and 0 and redraws so the RPM/TBT label follows; the flag
    ''' is passed on at the next StartDiagnostics call.
    ''' </summary>
    Private Sub menuCapturePW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCapturePW.Click
        menuCapturePW.Checked = Not menuCapturePW.Checked
        If menuCapturePW.Checked Then capturePulseWidth = 1 Else capturePulseWidth = 0
        reDrawGraph()
    End Sub
    ''' <summary>
    ''' Wheel up raises the scroll value and hides one more leading row, while wheel down shows one
    ''' back; both stay within the bar's range.
    ''' </summary>
    Private Sub frmTriggerDiagnostics_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        If setupFinishedFlag Then
            If e.Delta > 0 Then
                ' mouse wheel is up so move up
                If VScrollBar1.Value < VScrollBar1.Maximum Then VScrollBar1.Value += 1
            Else
                If VScrollBar1.Value > VScrollBar1.Minimum Then VScrollBar1.Value -= 1
            End If
            reDrawGraph()
            MoveGrid()
        End If
    End Sub
End Class
