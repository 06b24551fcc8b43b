''' <summary>
''' Samples up to four selectable engine channels on a timer and draws them as stacked strip charts,
''' with two cursors that can be dragged to read values and the time between them. The Start button
''' enables Timer1, and each tick LoadGraphicsData stores the current calibrated values from
''' realTimeData in graphData.yRaw. The buffer first fills from the left and then shifts left by one
''' sample per tick. Refresh then raises Paint, which runs DrawGraph: ScalePlot turns raw samples
''' into pixel coordinates inside each plot's window, then grid, traces and cursors are drawn and
''' updateCursors fills the cursor readouts. MoveGrid computes those windows and places the
''' left-panel controls, shrinking any plot set to Off into a 30-pixel strip. Channel choices and
''' min/max limits come from the global realTimePlot arrays at construction and are written back by
''' saveData when the form closes.
''' </summary>
Public Class frmRealTimePlot

    ''' <summary>
    ''' Count of stacked plots. Other loops are written as 0 To 3 and the control arrays are
    ''' declared (4), so they rely on this being 4.
    ''' </summary>
    Const NUM_PLOTS = 4

    ''' <summary>
    ''' The channel indexes equal a combo's SelectedIndex and the position in rtpArray. They also
    ''' index channelFormat and channelUnit. Index 0 means the plot is switched off.
    ''' </summary>
    Const RTP_INDEX_OFF = 0
    Const RTP_INDEX_RPM = 1
    Const RTP_INDEX_TPS = 2
    Const RTP_INDEX_MAP = 3
    Const RTP_INDEX_IGN = 4
    Const RTP_INDEX_AIR = 5
    Const RTP_INDEX_WATER = 6
    Const RTP_INDEX_BATTERY = 7
    Const RTP_INDEX_OIL_TEMP = 8
    Const RTP_INDEX_OIL_PRESSURE = 9
    Const RTP_INDEX_FUEL_PRESSURE = 10
    Const RTP_INDEX_LAMBDA = 11

    Dim cursorAColor As Color = Color.Red
    Dim cursorAPen As Pen = New Pen(cursorAColor, 1.0F)

    Dim cursorBColor As Color = Color.Blue
    Dim cursorBPen As Pen = New Pen(cursorBColor, 1.0F)

    ''' <summary>
    ''' The field initializer reads the form's BackColor before SetupFrame changes it to
    ''' plotBackgroundColor.
    ''' </summary>
    Dim gridBackgroundColor As Color = BackColor
    Dim gridColor As Color = Color.Black

    Dim plotBackgroundColor As Color = Color.Black
    Dim plotLineColor As Color = Color.LimeGreen
    Dim plotLinePen As Pen = New Pen(plotLineColor, 1.0F)
    Dim plotGridColor As Color = Color.Green
    ''' <summary>
    ''' Both grid pens are set to dashed lines in SetupFrame.
    ''' </summary>
    Dim plotGridPen As Pen = New Pen(plotGridColor, 0.1F)
    Dim plotGridPen1 As Pen = New Pen(Color.LightGreen, 0.1F)

    ''' <summary>
    ''' Index into the global saveWindow array, used to restore and save this form's bounds, state
    ''' and open flag.
    ''' </summary>
    Dim windowNumber As Integer

    Dim startButton As Button
    ''' <summary>
    ''' Toggled by the Start/Stop button. It is true while Timer1 is sampling.
    ''' </summary>
    Dim startFlag As Boolean

    ''' <summary>
    ''' Stays False for the whole constructor, so handlers raised while controls are built and
    ''' preset (combo selection, radio button select) return at once. MoveGrid and DrawGraph also do
    ''' nothing until it is set.
    ''' </summary>
    Dim setupFinishedFlag As Boolean

    ''' <summary>
    ''' Shared sample store. yRaw(sample, plot) holds raw values and xRaw(sample) the sample
    ''' position. timeCounter holds a counter per sample. xData/yData hold the pixel points that
    ''' ScalePlot derives, and the window arrays hold each plot's rectangle from MoveGrid.
    ''' </summary>
    Dim graphData As realTimegraphType
    ''' <summary>
    ''' Slot that the next sample is written to while the buffer fills. Start resets it to 0, and
    ''' Timer1_Tick stops advancing it once it reaches maxDataLength.
    ''' </summary>
    Dim currentDataIndex As Integer
    ''' <summary>
    ''' True while samples are still appended at currentDataIndex. False once the buffer is full,
    ''' after which LoadGraphicsData scrolls the data left instead. Start and a time-range change
    ''' set it true again.
    ''' </summary>
    Dim fillingBufferFlag As Boolean

    ''' <summary>
    ''' VB bounds are upper indexes, so these arrays hold elements 0 to 4. The code only ever uses 0
    ''' to 3.
    ''' </summary>
    Dim timeRange(4) As RadioButton
    Dim timeRangeLabel As Label
    Dim timeLabel As Label

    Dim channelCombo(4) As MyComboBox
    Dim maxText(4) As MyTextBox
    Dim maxLabel(4) As Label
    Dim minText(4) As MyTextBox

    Dim currentValueLabel(4) As Label
    Dim minLabel(4) As Label

    ''' <summary>
    ''' Column headers for the cursor A and cursor B readouts.
    ''' </summary>
    Dim cursorLabel(2) As Label
    Dim cursorALabel(4) As Label
    Dim cursorBLabel(4) As Label

    ''' <summary>
    ''' Per-channel ToString format and unit text, indexed by channel number and filled by fixUnits.
    ''' Only entries 0 to 11 are assigned.
    ''' </summary>
    Dim channelFormat(30) As String
    Dim channelUnit(30) As String


    ''' <summary>
    ''' Latest mouse X during a cursor drag. DrawGraph draws the dragged cursor here instead of at
    ''' its sample.
    ''' </summary>
    Dim mouseX As Integer
    Dim mouseY As Integer
    Dim mouseDownFlag As Boolean

    ''' <summary>
    ''' Pixel X at which DrawGraph last drew cursor A. PlotMouseDown hit-tests against it, and
    ''' AdjustCursor snaps from it to the nearest sample.
    ''' </summary>
    Dim cursorAx As Single
    Dim moveCursorAFlag As Boolean
    Dim cursorBx As Single
    Dim moveCursorBFlag As Boolean

    Dim movePlotFlag As Boolean

    Dim plotX1 As Integer
    Dim plotX2 As Integer

    ''' <summary>
    ''' Number of sample intervals across the plot width, set to the time-range Tag times 10. The
    ''' start value 150 matches the default 15 button. The largest Tag, 60, gives 600, well inside
    ''' the 2049-sample buffers.
    ''' </summary>
    Dim maxDataLength As Integer


    ''' <summary>
    ''' The order must match the RTP_INDEX constants, because the selected combo index is used
    ''' directly as the channel number.
    ''' </summary>
    Dim rtpArray() As String = {"Off", "RPM", "TPS", "MAP", "Igntion Anagle", "Air Temp", "Coolant Temp", "Battery", "Oil Temp", "Oil Pressure", "Fuel Pressure", "Lambda"}


    ''' <summary>
    ''' InitGraphicsData must run before SetupFrame, which writes yMin/yMax and reads channel
    ''' formats. The setup flag is raised only after both, so that events raised during setup are
    ''' ignored.
    ''' </summary>
    Sub New()

        ' This call is Required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        setupFinishedFlag = False

        ' The form is repainted on every timer tick and every mouse move during a drag. Double
        ' buffering keeps those full repaints from flickering.
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)

        InitGraphicsData()
        SetupFrame()

        Me.Text = "Real Time Plot"
        windowNumber = frmRealTimePlotWindowNumber
        startFlag = False

        setupFinishedFlag = True


        ' Sampling runs at the same interval as the main form's timer.
        Timer1.Interval = frmMain.Timer1.Interval
    End Sub

    Private Sub InitGraphicsData()

        ' Buffers hold samples 0 to 2048 and plot columns 0 to 4. LoadGraphicsData reads sample i
        ' + 1 up to maxDataLength, so maxDataLength must stay below 2048.
        ReDim graphData.xRaw(2048)
        ReDim graphData.timeCounter(2048)
        ReDim graphData.yRaw(2048, NUM_PLOTS)

        ReDim graphData.xData(2048, NUM_PLOTS)
        ReDim graphData.yData(2048, NUM_PLOTS)

        ReDim graphData.yMin(NUM_PLOTS)
        ReDim graphData.yMax(NUM_PLOTS)

        ReDim graphData.windowHeight(NUM_PLOTS)
        ReDim graphData.windowLeft(NUM_PLOTS)
        ReDim graphData.windowTop(NUM_PLOTS)
        ReDim graphData.windowWidth(NUM_PLOTS)

    End Sub

    Private Sub frmActivated(sender As Object, e As System.EventArgs) Handles Me.Activated
        ' Records this window in windowWithFocus while it is active, and 0 once it loses
        ' activation.
        windowWithFocus = frmRealTimePlotWindowNumber
    End Sub

    Private Sub frmDeactivate(sender As Object, e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Copies each plot's channel choice and min/max text into the global arrays that SetupFrame
    ''' and buildCombo read back when the form is next built.
    ''' </summary>
    Sub saveData()
        For i = 0 To NUM_PLOTS - 1
            realTimePlotChannel(i) = channelCombo(i).SelectedIndex
            realTimePlotMax(i) = maxText(i).Text
            realTimePlotMin(i) = minText(i).Text
        Next

    End Sub

    Private Sub frmFormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user clears the saved open flag. Other close reasons leave it as it
        ' was, while state and channel settings are saved in every case.
        If (e.CloseReason = CloseReason.UserClosing) Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState

        saveData()

        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so
        ' this instance and its buffers stay alive.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Marks the window open and restores its saved bounds, then its saved state, before showing
    ''' it. Bounds are applied only when the form is currently Normal. MoveGrid then lays out the
    ''' plots for the new size, and fixUnits reloads channel formats.
    ''' </summary>
    Sub SetupWindow()
        saveWindow(windowNumber).open = True

        If Me.WindowState = FormWindowState.Normal Then

            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If

        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        MoveGrid()
        fixUnits()
    End Sub

    Sub SaveFormPosition()

        ' Only Normal-state bounds are stored, so a maximized or minimized size never replaces the
        ' saved normal position.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    ''' <summary>
    ''' Draws the left panel's dividers: a horizontal line at each plot's top, one below the last
    ''' plot, and vertical lines at x 150 and 200. The vertical lines separate the channel column
    ''' from the cursor A column (labels at 160) and the cursor B column (labels at 210).
    ''' </summary>
    Private Sub LeftPanel_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles LeftPanel.Paint
        Dim myPen As Pen = New Pen(Color.Black, 1.0F)

        With graphData
            For i = 0 To NUM_PLOTS - 1
                e.Graphics.DrawLine(myPen, 0, .windowTop(i), .windowLeft(i), .windowTop(i))
            Next

            e.Graphics.DrawLine(myPen, 0, .windowTop(NUM_PLOTS - 1) + .windowHeight(NUM_PLOTS - 1), .windowWidth(NUM_PLOTS - 1), .windowTop(NUM_PLOTS - 1) + .windowHeight(NUM_PLOTS - 1))


            e.Graphics.DrawLine(myPen, 150, Me.ClientRectangle.Top, 150, .windowTop(NUM_PLOTS - 1) + .windowHeight(NUM_PLOTS - 1))

            e.Graphics.DrawLine(myPen, 200, Me.ClientRectangle.Top, 200, .windowTop(NUM_PLOTS - 1) + .windowHeight(NUM_PLOTS - 1))

        End With
        myPen.Dispose()

    End Sub

    Private Sub frmRealTimePlot_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' All plotting happens in DrawGraph, so every Refresh redraws grid, traces and cursors
        ' from graphData.
        DrawGraph(e.Graphics)
    End Sub

    ''' <summary>
    ''' Layout and saved position are updated once when resizing ends, not during each resize step.
    ''' </summary>
    Private Sub frm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd

        SaveFormPosition()
        MoveGrid()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Refills every channel combo with rtpArray, then restores the saved channel for each plot. A
    ''' saved value outside 0 to UBound(rtpArray) (11), such as 15 or -1, becomes 0 (Off) in both
    ''' the combo and the global array.
    ''' </summary>
    Sub buildCombo()
        Dim MaxX As Byte
        Dim X As Integer
        ' clear combo box

        For i = 0 To (NUM_PLOTS - 1)
            With channelCombo(i)
                .Items.Clear()
                For X = 0 To UBound(rtpArray)
                    .Items.Add(rtpArray(X))
                Next
            End With
        Next

        'do tests for current selection 
        MaxX = UBound(rtpArray)


        For i = 0 To (NUM_PLOTS - 1)
            If ((realTimePlotChannel(i) <= (MaxX)) And (realTimePlotChannel(i) >= 0)) Then
                ' Setting SelectedIndex raises channelSelectedIndexChanged. During construction,
                ' setupFinishedFlag makes that handler skip its work.
                channelCombo(i).SelectedIndex = realTimePlotChannel(i)
            Else
                channelCombo(i).SelectedIndex = 0
                realTimePlotChannel(i) = 0
            End If
        Next

        fixUnits()

    End Sub

    ''' <summary>
    ''' Runs SetupUnits first, then copies each channel's format and unit from realTimeData into the
    ''' lookup arrays. Entry 0 is blank, so an Off plot shows no number or unit.
    ''' </summary>
    Private Sub fixUnits()

        SetupUnits()
        'Note unit 0 is off
        channelFormat(0) = ""
        channelUnit(0) = ""
        channelFormat(RTP_INDEX_RPM) = realTimeData.rpm.format
        channelUnit(RTP_INDEX_RPM) = realTimeData.rpm.unit

        channelFormat(RTP_INDEX_TPS) = realTimeData.tps.format
        channelUnit(RTP_INDEX_TPS) = realTimeData.tps.unit

        channelFormat(RTP_INDEX_MAP) = realTimeData.map.format
        channelUnit(RTP_INDEX_MAP) = realTimeData.map.unit

        channelFormat(RTP_INDEX_IGN) = realTimeData.ignition.format
        channelUnit(RTP_INDEX_IGN) = realTimeData.ignition.unit

        channelFormat(RTP_INDEX_AIR) = realTimeData.air.format
        channelUnit(RTP_INDEX_AIR) = realTimeData.air.unit

        channelFormat(RTP_INDEX_WATER) = realTimeData.water.format
        channelUnit(RTP_INDEX_WATER) = realTimeData.water.unit

        channelFormat(RTP_INDEX_BATTERY) = realTimeData.battery.format
        channelUnit(RTP_INDEX_BATTERY) = realTimeData.battery.unit

        channelFormat(RTP_INDEX_OIL_PRESSURE) = realTimeData.oilPressure.format
        channelUnit(RTP_INDEX_OIL_PRESSURE) = realTimeData.oilPressure.unit

        channelFormat(RTP_INDEX_OIL_TEMP) = realTimeData.oilTemperature.format
        channelUnit(RTP_INDEX_OIL_TEMP) = realTimeData.oilTemperature.unit

        channelFormat(RTP_INDEX_FUEL_PRESSURE) = realTimeData.fuelPressure.format
        channelUnit(RTP_INDEX_FUEL_PRESSURE) = realTimeData.fuelPressure.unit

        channelFormat(RTP_INDEX_LAMBDA) = realTimeData.lambda.format
        channelUnit(RTP_INDEX_LAMBDA) = realTimeData.lambda.unit

    End Sub
    ''' <summary>
    ''' Builds every runtime control, wires the handlers and seeds graphData. It runs from the
    ''' constructor while setupFinishedFlag is False, so control positions are left to MoveGrid.
    ''' </summary>
    Private Sub SetupFrame()

        startButton = New Button
        startButton.Text = "Start"
        startButton.Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
        LeftPanel.Controls.Add(startButton)
        AddHandler startButton.Click, AddressOf startButtonClick

        timeLabel = New Label
        timeLabel.Text = "Interval A->B:"
        Me.Controls.Add(timeLabel)
        timeLabel.ForeColor = Color.White
        timeLabel.BackColor = plotBackgroundColor
        timeLabel.AutoSize = True
        timeLabel.Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)

        'Add time range radio buttons

        timeRangeLabel = New Label
        timeRangeLabel.Text = "Time Range:"
        Me.Controls.Add(timeRangeLabel)
        timeRangeLabel.ForeColor = Color.White
        timeRangeLabel.BackColor = plotBackgroundColor
        timeRangeLabel.AutoSize = True
        timeRangeLabel.Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)

        For i = 0 To 3
            timeRange(i) = New RadioButton
            Me.Controls.Add(timeRange(i))
            timeRange(i).ForeColor = Color.White
            timeRange(i).BackColor = plotBackgroundColor
            timeRange(i).AutoSize = True
            timeRange(i).Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
            AddHandler timeRange(i).CheckedChanged, AddressOf timeRangeChanged
        Next

        ' Each time-range Tag is a span in seconds. timeRangeChanged multiplies it by 10 to get
        ' the sample count.
        timeRange(0).Tag = 5
        timeRange(1).Tag = 15
        timeRange(2).Tag = 30
        timeRange(3).Tag = 60

        For i = 0 To 3
            timeRange(i).Text = timeRange(i).Tag
            ' Mono leaves an AutoSize radio button at a width that covers the next one.
            timeRange(i).Size = timeRange(i).PreferredSize
        Next
        timeRange(1).Select()

        plotGridPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
        plotGridPen1.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash

        For i = 0 To 3
            channelCombo(i) = New MyComboBox
            LeftPanel.Controls.Add(channelCombo(i))
            channelCombo(i).Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
            channelCombo(i).Width = 130
            ' The Tag holds the plot row, so the shared handlers can find the matching controls in
            ' the arrays.
            channelCombo(i).Tag = i
            channelCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
            channelCombo(i).Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Bold)
            channelCombo(i).Tag = i
            AddHandler channelCombo(i).SelectedIndexChanged, AddressOf channelSelectedIndexChanged
        Next

        ' Runs after the combos exist and before the setup flag is raised, so restoring selections
        ' does not trigger layout or redraws.
        buildCombo()

        LeftPanel.BackColor = BackColor

        For i = 0 To 3

            'build Max value text boxes
            currentValueLabel(i) = New Label()
            LeftPanel.Controls.Add(currentValueLabel(i))
            currentValueLabel(i).AutoSize = True
            currentValueLabel(i).TextAlign = ContentAlignment.MiddleRight

            maxLabel(i) = New Label()
            LeftPanel.Controls.Add(maxLabel(i))
            maxLabel(i).Text = "Max"
            maxLabel(i).AutoSize = True

            maxLabel(i).ForeColor = Color.Black
            maxLabel(i).Font = New Font("Arial", fontSize8, FontStyle.Bold)


            minLabel(i) = New Label()
            LeftPanel.Controls.Add(minLabel(i))
            minLabel(i).Text = "Min"
            minLabel(i).AutoSize = True
            minLabel(i).ForeColor = Color.Black
            minLabel(i).Font = New Font("Arial", fontSize8, FontStyle.Bold)

            maxText(i) = New MyTextBox

            LeftPanel.Controls.Add(maxText(i))
            maxText(i).Width = 50
            maxText(i).Tag = i
            maxText(i).Enabled = True
            AddHandler maxText(i).LostFocus, AddressOf maxTextLostFocus
            ' Value limits handed to MyTextBox for the min/max entry boxes.
            maxText(i).myMaxValue = 100000
            maxText(i).myMinValue = -100000
            maxText(i).TextAlign = HorizontalAlignment.Center

            minText(i) = New MyTextBox

            LeftPanel.Controls.Add(minText(i))
            minText(i).Width = 50
            minText(i).Tag = i
            minText(i).Enabled = True
            AddHandler minText(i).LostFocus, AddressOf minTextLostFocus
            minText(i).myMaxValue = 100000
            minText(i).myMinValue = -100000
            minText(i).TextAlign = HorizontalAlignment.Center

        Next

        'cursor labels
        For i = 0 To 1
            cursorLabel(i) = New Label()
            LeftPanel.Controls.Add(cursorLabel(i))
            cursorLabel(i).TextAlign = ContentAlignment.MiddleCenter
            cursorLabel(i).AutoSize = True
            cursorLabel(i).Font = New Font("Arial", fontSize8, FontStyle.Bold)
        Next

        cursorLabel(0).Text = "Cursor" & ControlChars.NewLine & "A"
        cursorLabel(1).Text = "Cursor" & ControlChars.NewLine & "B"

        cursorLabel(0).ForeColor = cursorAColor
        cursorLabel(1).ForeColor = cursorBColor

        For i = 0 To 3
            cursorALabel(i) = New Label
            LeftPanel.Controls.Add(cursorALabel(i))
            cursorALabel(i).Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Bold)
            cursorALabel(i).Text = ""
            cursorALabel(i).AutoSize = True

            cursorBLabel(i) = New Label
            LeftPanel.Controls.Add(cursorBLabel(i))
            cursorBLabel(i).Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Bold)
            cursorBLabel(i).Text = ""
            cursorBLabel(i).AutoSize = True
        Next


        BackColor = plotBackgroundColor
        maxDataLength = 150

        ' The x axis spans sample 0 to maxDataLength. The y limits come from the saved min/max,
        ' and the cursors start at samples 10 and 20.
        With graphData
            .xMin = 0
            .xMax = maxDataLength
            For i = 0 To 3
                .yMin(i) = realTimePlotMin(i)
                .yMax(i) = realTimePlotMax(i)
            Next

            .indexMax = maxDataLength
            .cursorAIndex = 10
            .cursorBIndex = 20
        End With

        updateData()
    End Sub

    ''' <summary>
    ''' Writes each plot's current yMax/yMin into its text boxes, using the format of the plot's
    ''' selected channel.
    ''' </summary>
    Private Sub updateData()
        Dim selectedItemIndex As Byte

        For i = 0 To 3
            selectedItemIndex = channelCombo(i).SelectedIndex
            maxText(i).Text = graphData.yMax(i).ToString(channelFormat(selectedItemIndex))
            minText(i).Text = graphData.yMin(i).ToString(channelFormat(selectedItemIndex))
        Next


    End Sub
    ''' <summary>
    ''' CheckedChanged fires both for the button being unchecked and for the one being checked, so
    ''' only the checked one is acted on. currentDataIndex is kept, so going from 15 to 30 appends
    ''' from the current slot up to sample 300 before scrolling resumes.
    ''' </summary>
    Private Sub timeRangeChanged(sender As Object, e As System.EventArgs)
        If setupFinishedFlag Then
            Dim radioButton As RadioButton = sender
            If radioButton.Checked Then
                maxDataLength = radioButton.Tag * 10
                graphData.xMax = maxDataLength
                graphData.indexMax = maxDataLength
                fillingBufferFlag = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Choosing any channel other than Off sets indexEnd to 0, so no trace segments are drawn until
    ''' the next sample arrives. The row's limits are then reformatted, and the plots are re-laid
    ''' out because Off rows are shorter.
    ''' </summary>
    Private Sub channelSelectedIndexChanged(sender As Object, e As System.EventArgs)
        If setupFinishedFlag Then
            Dim myCombo As MyComboBox = sender
            Dim index As Integer = myCombo.Tag
            Dim selectedItemIndex As Integer = channelCombo(index).SelectedIndex

            If selectedItemIndex <> RTP_INDEX_OFF Then
                graphData.indexEnd = 0
            End If


            updateData()

            MoveGrid()
            Me.Refresh()
        End If
    End Sub

    Private Sub startButtonClick(sender As Object, e As System.EventArgs)
        ' Starting resets the fill position so the buffer is refilled from the left edge. Stopping
        ' only disables the timer, and the buffered data stays on screen.
        startFlag = Not (startFlag)
        If startFlag Then
            Timer1.Enabled = True
            startButton.Text = "Stop"
            fillingBufferFlag = True
            currentDataIndex = 0
        Else
            Timer1.Enabled = False
            startButton.Text = "Start"
        End If

        With graphData
            For index = 0 To NUM_PLOTS - 1
            Next

        End With

    End Sub

    ''' <summary>
    ''' Lays out the fixed top controls, stretches the left panel (250 wide) to the client height,
    ''' and stacks the four plot windows to its right starting at y 35. Off plots get 30 pixels, and
    ''' the rest share what remains of the panel height minus 40.
    ''' </summary>
    Private Sub MoveGrid()
        Dim posX, posY0, posY As Single
        Dim value As Integer
        Dim numberOfFreePlots As Integer
        Dim eachPlotHeight As Single

        If setupFinishedFlag Then

            'move time area text boxes
            timeLabel.Location = New Point(300, 5)
            startButton.Location = New Point(35, 5)
            timeRangeLabel.Location = New Point(425, 5)
            For i = 0 To 3
                timeRange(i).Location = New Point(500 + i * 50, 5)

            Next

            LeftPanel.Location = New Point(0, 0)
            LeftPanel.Height = Me.ClientSize.Height
            LeftPanel.Width = 250

            posY0 = LeftPanel.Top
            posX = LeftPanel.Left + LeftPanel.Width

            ' This value survives only when all four plots are Off, because the Select below has
            ' no Case 4. In that case every window uses offHeight anyway.
            eachPlotHeight = (LeftPanel.Height - 40) / NUM_PLOTS

            numberOfFreePlots = 0
            For i = 0 To NUM_PLOTS - 1
                value = channelCombo(i).SelectedIndex
                If value = 0 Then
                    numberOfFreePlots = numberOfFreePlots + 1
                End If
            Next

            Dim offHeight As Single
            offHeight = 30
            Dim freeHeight As Single
            freeHeight = LeftPanel.Height - 40
            ' Example: panel height 440 gives freeHeight 400. With one plot Off, that plot gets 30
            ' and each of the other three gets (400 - 30) / 3 ≈ 123.3.
            Select Case numberOfFreePlots
                Case 0
                    eachPlotHeight = freeHeight / NUM_PLOTS
                Case 1
                    eachPlotHeight = (freeHeight - offHeight) / (NUM_PLOTS - 1)
                Case 2
                    eachPlotHeight = (freeHeight - offHeight * 2) / (NUM_PLOTS - 2)
                Case 3
                    eachPlotHeight = freeHeight - offHeight * 3

            End Select


            For i = 0 To NUM_PLOTS - 1
                With graphData
                    value = channelCombo(i).SelectedIndex
                    .windowLeft(i) = posX
                    .windowWidth(i) = Me.ClientSize.Width - posX

                    If value = 0 Then
                        .windowHeight(i) = offHeight
                    Else
                        .windowHeight(i) = eachPlotHeight
                    End If

                    If i = 0 Then
                        .windowTop(i) = 35 + posY0
                    Else
                        ' Each window starts where the previous one ends, so windows never overlap
                        ' or leave gaps.
                        .windowTop(i) = .windowTop(i - 1) + .windowHeight(i - 1)
                    End If
                End With
            Next

            For i = 0 To NUM_PLOTS - 1
                posY = graphData.windowTop(i)

                channelCombo(i).Location = New Point(10, 5 + posY)
                cursorALabel(i).Location = New Point(160, 5 + posY)

                cursorBLabel(i).Location = New Point(210, 5 + posY)

                ' The min/max entry controls are hidden on Off rows, whose 30-pixel strip has no
                ' room for them.
                If channelCombo(i).SelectedIndex = 0 Then
                    maxLabel(i).Visible = False
                    maxText(i).Visible = False
                    minLabel(i).Visible = False
                    minText(i).Visible = False

                Else
                    maxLabel(i).Visible = True
                    maxText(i).Visible = True
                    minLabel(i).Visible = True
                    minText(i).Visible = True
                End If

                maxLabel(i).Location = New Point(10, 36 + posY)
                maxText(i).Location = New Point(40, 35 + posY)
                minLabel(i).Location = New Point(10, 66 + posY)
                minText(i).Location = New Point(40, 65 + posY)

                currentValueLabel(i).Location = New Point(10, 95 + posY)
            Next

            cursorLabel(0).Location = New Point(154, 5)
            cursorLabel(1).Location = New Point(204, 5)

        End If
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' The current slot is filled before the index moves. With maxDataLength 150, ticks fill
        ' samples 0 to 150. At index 150 filling stops and the index stays at 150, so from then on
        ' each tick scrolls the buffer and writes at the end.
        LoadGraphicsData(currentDataIndex)

        If currentDataIndex >= maxDataLength Then
            fillingBufferFlag = False
        Else
            currentDataIndex += 1
        End If
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Joins consecutive scaled points from sample 0 to indexEnd. With indexEnd 0, no segment is
    ''' drawn.
    ''' </summary>
    Private Sub DrawAnalogGraph(e As Graphics, index As Integer)

        Dim i As Integer

        With graphData
            For i = 0 To .indexEnd - 1
                e.DrawLine(plotLinePen, .xData(i, index), .yData(i, index), .xData(i + 1, index), .yData(i + 1, index))
            Next
        End With


    End Sub

    Private Sub LoadGraphicsData(index As Integer)
        'add new point to x and y array
        'if yRaw array is full, scroll to left by 1
        'we shift the array left rather than
        'keeping track of the current "end" 
        'of the y array so we can increment it,
        'this way all the curves are constructed from 0

        Dim channelNumber, i As Integer

        ' Once full, columns 0 to 3 of yRaw and timeCounter move one slot left and the new sample
        ' goes in the last slot. xRaw is not shifted, so x positions stay fixed while the data
        ' slides across them.
        If Not (fillingBufferFlag) Then
            With graphData
                For i = 0 To maxDataLength - 1
                    .yRaw(i, 0) = .yRaw(i + 1, 0)
                    .yRaw(i, 1) = .yRaw(i + 1, 1)
                    .yRaw(i, 2) = .yRaw(i + 1, 2)
                    .yRaw(i, 3) = .yRaw(i + 1, 3)

                    .timeCounter(i) = .timeCounter(i + 1)

                Next

                index = maxDataLength

                graphData.timeCounter(index) = realTimeData.timeCounter

            End With

        Else
            'we are still filling the buffer
            graphData.xRaw(index) = index
            graphData.timeCounter(index) = realTimeData.timeCounter
        End If

        ' indexEnd marks the newest valid sample. DrawAnalogGraph, updateCursors and AdjustCursor
        ' all stop there.
        graphData.indexEnd = index

        'load current data for these indexes

        With graphData

            ' Each plot stores the calibrated value of its selected channel, or 0 for Off or an
            ' unknown index. Its live readout is then refreshed with the channel's format and
            ' unit.
            For i = 0 To 3
                channelNumber = channelCombo(i).SelectedIndex
                Select Case channelNumber

                    Case RTP_INDEX_OFF
                        .yRaw(index, i) = 0
                    Case RTP_INDEX_RPM
                        .yRaw(index, i) = realTimeData.rpm.cal
                    Case RTP_INDEX_TPS
                        .yRaw(index, i) = realTimeData.tps.cal
                    Case RTP_INDEX_MAP
                        .yRaw(index, i) = realTimeData.map.cal
                    Case RTP_INDEX_IGN
                        .yRaw(index, i) = realTimeData.ignition.cal
                    Case RTP_INDEX_AIR
                        .yRaw(index, i) = realTimeData.air.cal
                    Case RTP_INDEX_WATER
                        .yRaw(index, i) = realTimeData.water.cal
                    Case RTP_INDEX_BATTERY
                        .yRaw(index, i) = realTimeData.battery.cal
                    Case RTP_INDEX_OIL_TEMP
                        .yRaw(index, i) = realTimeData.oilTemperature.cal
                    Case RTP_INDEX_OIL_PRESSURE
                        .yRaw(index, i) = realTimeData.oilPressure.cal
                    Case RTP_INDEX_FUEL_PRESSURE
                        .yRaw(index, i) = realTimeData.fuelPressure.cal
                    Case RTP_INDEX_LAMBDA
                        .yRaw(index, i) = realTimeData.lambda.cal
                    Case Else
                        .yRaw(index, i) = 0
                End Select

                If channelNumber = RTP_INDEX_OFF Then
                    currentValueLabel(i).Text = ""
                Else
                    currentValueLabel(i).Text = _
                        .yRaw(index, i).ToString(channelFormat(channelNumber)) + " " + _
                        channelUnit(channelNumber)
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' Refreshes only the live value labels from realTimeData, using the same channel mapping as
    ''' LoadGraphicsData, and leaves the sample buffers untouched. A SelectedIndex of 0 or below
    ''' blanks the label.
    ''' </summary>
    Public Sub updateRealTimeData()
        Dim channelNumber As Integer
        Dim value As Single

        For i = 0 To 3
            channelNumber = channelCombo(i).SelectedIndex
            Select Case channelNumber

                Case RTP_INDEX_OFF
                    value = 0
                Case RTP_INDEX_RPM
                    value = realTimeData.rpm.cal
                Case RTP_INDEX_TPS
                    value = realTimeData.tps.cal
                Case RTP_INDEX_MAP
                    value = realTimeData.map.cal
                Case RTP_INDEX_IGN
                    value = realTimeData.ignition.cal
                Case RTP_INDEX_AIR
                    value = realTimeData.air.cal
                Case RTP_INDEX_WATER
                    value = realTimeData.water.cal
                Case RTP_INDEX_BATTERY
                    value = realTimeData.battery.cal
                Case RTP_INDEX_OIL_TEMP
                    value = realTimeData.oilTemperature.cal
                Case RTP_INDEX_OIL_PRESSURE
                    value = realTimeData.oilPressure.cal
                Case RTP_INDEX_FUEL_PRESSURE
                    value = realTimeData.fuelPressure.cal
                Case RTP_INDEX_LAMBDA
                    value = realTimeData.lambda.cal
                Case Else
                    value = 0
            End Select

            If channelNumber > 0 Then
                currentValueLabel(i).Text = value.ToString(channelFormat(channelNumber)) + " " + channelUnit(channelNumber)
            Else
                currentValueLabel(i).Text = ""
            End If
        Next

    End Sub
    ''' <summary>
    ''' Fills the cursor readouts from yRaw at each cursor's sample and sets the A-&gt;B interval
    ''' label. A cursor beyond indexEnd has no data yet, so it shows blank. The interval is shown
    ''' only when both cursors have a value on at least one active plot.
    ''' </summary>
    Private Sub updateCursors()

        Dim myChannel As Integer
        Dim cursorAFlag, cursorBFlag As Boolean
        cursorAFlag = False
        cursorBFlag = False

        With graphData
            For i = 0 To 3
                myChannel = channelCombo(i).SelectedIndex

                If myChannel = RTP_INDEX_OFF Then 'this control is off
                    currentValueLabel(i).Text = ""
                    cursorALabel(i).Text = ""
                    cursorBLabel(i).Text = ""
                Else
                    If .indexEnd < .cursorAIndex Then  'cursor hasn't come on stream yet
                        cursorALabel(i).Text = ""

                    Else
                        cursorALabel(i).Text = .yRaw(.cursorAIndex, i).ToString(channelFormat(myChannel))
                        cursorAFlag = True
                    End If

                    If .indexEnd < .cursorBIndex Then  'cursor hasn't come on stream yet
                        cursorBLabel(i).Text = ""
                    Else
                        cursorBLabel(i).Text = .yRaw(.cursorBIndex, i).ToString(channelFormat(myChannel))
                        cursorBFlag = True
                    End If
                End If
            Next

            If cursorAFlag And cursorBFlag Then
                ' Column 0 is used because every window shares the same left edge and width, so
                ' all columns have the same x positions.
                Dim xDifference As Long = .xData(.cursorBIndex, 0) - .xData(.cursorAIndex, 0)
                ' The timeCounter difference is divided by 800. When its sign disagrees with the
                ' cursors' left-to-right order, it is corrected by 81.91875 as a rollover. For
                ' example, B right of A with a difference of -1.0 shows 80.91875, and A right of B
                ' with 2.0 shows 79.91875.
                Dim yDifference = (.timeCounter(.cursorBIndex) - .timeCounter(.cursorAIndex)) / 800.0F
                If xDifference > 0 Then
                    If yDifference < 0 Then     'roll over
                        yDifference = 81.91875 + yDifference
                    End If
                End If
                If xDifference < 0 Then
                    If yDifference > 0 Then
                        yDifference = 81.91875 - yDifference
                    End If
                End If

                timeLabel.Text = "Interval A->B: " & yDifference.ToString("F2")
            Else
                timeLabel.Text = ""
            End If


        End With

    End Sub

    ''' <summary>
    ''' Rescales first, so pixel positions always reflect the current window sizes and limits. It
    ''' then draws each plot's top grid line, dashed quarter lines for active plots, the bottom
    ''' border, the traces and both cursors. updateCursors runs after drawing because it reads the
    ''' freshly scaled xData.
    ''' </summary>
    Private Sub DrawGraph(ByVal e As System.Drawing.Graphics)
        Dim i As Integer
        Dim gridCenter As Single
        Dim cursorX, cursorY0, cursorY1 As Single

        If setupFinishedFlag Then

            Me.SuspendLayout()

            ScalePlot()

            With graphData
                For i = 0 To NUM_PLOTS - 1
                    e.DrawLine(plotGridPen, .windowLeft(i), .windowTop(i), .windowLeft(i) + .windowWidth(i), .windowTop(i))

                    If channelCombo(i).SelectedIndex <> RTP_INDEX_OFF Then
                        gridCenter = .windowTop(i) + .windowHeight(i) / 4
                        e.DrawLine(plotGridPen1, .windowLeft(i), gridCenter, .windowLeft(i) + .windowWidth(i), gridCenter)

                        gridCenter = .windowTop(i) + .windowHeight(i) / 2
                        e.DrawLine(plotGridPen1, .windowLeft(i), gridCenter, .windowLeft(i) + .windowWidth(i), gridCenter)

                        gridCenter = .windowTop(i) + .windowHeight(i) * 3 / 4
                        e.DrawLine(plotGridPen1, .windowLeft(i), gridCenter, .windowLeft(i) + .windowWidth(i), gridCenter)

                    End If

                Next

                e.DrawLine(plotGridPen, .windowLeft(3), .windowTop(3) + .windowHeight(3), .windowLeft(3) + .windowWidth(3), .windowTop(3) + .windowHeight(3))


                For i = 0 To NUM_PLOTS - 1
                    If channelCombo(i).SelectedIndex <> RTP_INDEX_OFF Then
                        DrawAnalogGraph(e, i)
                    End If
                Next

                'draw cursors
                'determine the x position of cursor a
                'if in display mode then mouse pos else index pos

                If .cursorAIndex <= .indexMax Then
                    ' While a cursor is being dragged it follows the mouse. Otherwise it sits on
                    ' its sample's x position. The drawn X is saved for hit-testing the next mouse
                    ' down.
                    If moveCursorAFlag Then
                        cursorX = mouseX
                    Else
                        cursorX = .xData(.cursorAIndex, 0)
                    End If

                    cursorY0 = .windowTop(0)
                    cursorY1 = .windowTop(3) + .windowHeight(3)

                    e.DrawLine(cursorAPen, cursorX, cursorY0, cursorX, cursorY1)
                    cursorAx = cursorX

                End If

                If .cursorBIndex <= .indexMax Then
                    If moveCursorBFlag Then
                        cursorX = mouseX
                    Else
                        cursorX = .xData(.cursorBIndex, 0)
                    End If

                    cursorY0 = .windowTop(0)
                    cursorY1 = .windowTop(3) + .windowHeight(3)

                    e.DrawLine(cursorBPen, cursorX, cursorY0, cursorX, cursorY1)
                    cursorBx = cursorX

                End If

            End With
            Me.ResumeLayout()
            updateCursors()
        End If
    End Sub

    ''' <summary>
    ''' Converts every sample up to indexMax into pixels for each yRaw column. x = left + (xRaw -
    ''' xMin) * width / (xMax - xMin). y is flipped so that yMin is at the window's bottom and yMax
    ''' at its top. Example: top 35, height 100, range 0 to 8000, value 2000 gives 35 + 100 - 25 =
    ''' 110.
    ''' </summary>
    Private Sub ScalePlot()
        Dim i, ch As Integer

        With graphData
            For i = 0 To 3
                ' Equal limits would give a zero divisor, so min is moved one unit below max and
                ' the min text box shows the new value.
                If .yMin(i) = .yMax(i) Then
                    .yMin(i) = .yMax(i) - 1
                    minText(i).Text = .yMin(i)
                    minText(i).Text = .yMin(i).ToString(channelFormat(channelCombo(i).SelectedIndex))
                End If
            Next


            For ch = 0 To UBound(.yRaw, 2)
                For i = 0 To .indexMax

                    .xData(i, ch) = .windowLeft(ch) + (.xRaw(i) - .xMin) * .windowWidth(ch) / (.xMax - .xMin)
                    .yData(i, ch) = .windowTop(ch) + .windowHeight(ch) - .windowHeight(ch) * (.yRaw(i, ch) - .yMin(ch)) / (.yMax(ch) - .yMin(ch))
                Next
            Next

        End With


    End Sub

    ''' <summary>
    ''' Accepts the typed maximum only if it is above the current minimum. Otherwise it shows a
    ''' message and puts the old maximum back, so with min 0, typing -5 is rejected. The box is then
    ''' rewritten in the channel's format, and Refresh rescales the plot.
    ''' </summary>
    Private Sub maxTextLostFocus(sender As Object, e As System.EventArgs)
        If setupFinishedFlag Then
            Dim myTextBox As MyTextBox
            myTextBox = sender
            Dim index As Integer
            Dim newValue As Single

            index = myTextBox.Tag
            newValue = maxText(index).Text

            If newValue > graphData.yMin(index) Then
                graphData.yMax(index) = newValue
            Else
                frmMain.myMsgBox("Max must be greater that Min!", myMsgBoxType.Ok, False)
                newValue = graphData.yMax(index)
            End If

            Dim selectedItemIndex As Integer = channelCombo(index).SelectedIndex

            maxText(index).myFormat = channelFormat(selectedItemIndex)
            maxText(index).Text = newValue.ToString(channelFormat(selectedItemIndex))

            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Mirror of maxTextLostFocus: a new minimum must be below the current maximum, or the old
    ''' minimum is restored.
    ''' </summary>
    Private Sub minTextLostFocus(sender As Object, e As System.EventArgs)
        If setupFinishedFlag Then
            Dim myTextBox As MyTextBox
            myTextBox = sender
            Dim index As Integer
            Dim newValue As Single

            index = myTextBox.Tag
            newValue = minText(index).Text

            If newValue < graphData.yMax(index) Then
                graphData.yMin(index) = newValue
            Else
                frmMain.myMsgBox("Min must be less that Max!", myMsgBoxType.Ok, False)
                newValue = graphData.yMin(index)
            End If

            Dim selectedItemIndex As Integer = channelCombo(index).SelectedIndex

            minText(index).myFormat = channelFormat(selectedItemIndex)
            minText(index).Text = newValue.ToString(channelFormat(selectedItemIndex))


            Me.Refresh()
        End If
    End Sub

    Private Sub PlotMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown

        mouseDownFlag = True

        ' A press within 5 pixels of a cursor's last drawn X starts dragging it. Cursor A is
        ' tested first, so it wins when the two cursors are close together.
        If (Math.Abs(e.X - cursorAx) < 5.0F) Then
            moveCursorAFlag = True
        Else
            If Math.Abs(e.X - cursorBx) < 5.0F Then
                moveCursorBFlag = True
            End If
        End If

    End Sub

    Private Sub PlotMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove

        ' Only drags cause repaints. Each move redraws the dragged cursor at the new mouse X.
        If moveCursorAFlag Or moveCursorBFlag Then
            mouseX = e.X

            Me.Refresh()
        End If

    End Sub

    Private Sub PlotMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp

        mouseDownFlag = False

        ' The drag flag is cleared before AdjustCursor repaints, so DrawGraph places the cursor on
        ' its snapped sample rather than at the mouse position.
        If moveCursorAFlag Then
            moveCursorAFlag = False
            AdjustCursor(0)

        End If

        If (moveCursorBFlag) Then
            moveCursorBFlag = False
            AdjustCursor(1)
        End If

    End Sub

    ''' <summary>
    ''' Snaps a dropped cursor to the nearest sample in column 0 of xData. A linear search finds the
    ''' interval [xData(i), xData(i + 1)) containing the drop X, then the closer end is chosen. For
    ''' example, ends 250 and 253.3 with a drop at 252 select i + 1. A drop outside all intervals
    ''' puts the cursor on indexEnd, the newest sample.
    ''' </summary>
    Private Sub AdjustCursor(index As Integer)
        Dim i, xIndex As Integer
        Dim xTarget As Single
        Dim foundIt As Boolean

        Select Case index
            Case 0
                xTarget = cursorAx
            Case 1
                xTarget = cursorBx
            Case Else
                xTarget = 0
                MsgBox("Unknown Cursor")
        End Select

        i = 0
        foundIt = False

        Do While i < graphData.indexMax And Not (foundIt)

            If (xTarget >= graphData.xData(i, 0)) And (xTarget < graphData.xData(i + 1, 0)) Then
                foundIt = True
                xIndex = i
            End If

            i = i + 1
        Loop

        If foundIt Then
            Dim d1, d2 As Single
            d1 = Math.Abs(xTarget - graphData.xData(xIndex, 0))
            d2 = Math.Abs(xTarget - graphData.xData(xIndex + 1, 0))

            If d1 > d2 Then
                xIndex = xIndex + 1
            End If

            Select Case index
                Case 0
                    graphData.cursorAIndex = xIndex
                    Me.Refresh()
                Case 1
                    graphData.cursorBIndex = xIndex
                    Me.Refresh()
            End Select

        Else
            Select Case index
                Case 0
                    graphData.cursorAIndex = graphData.indexEnd
                    Me.Refresh()
                Case 1
                    graphData.cursorBIndex = graphData.indexEnd
                    Me.Refresh()
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Steps cursor B when flag is True, otherwise cursor A, by x samples, kept within 0 to
    ''' indexMax.
    ''' </summary>
    Private Sub moveCursors(x As Integer, flag As Boolean)
        If flag Then
            graphData.cursorBIndex = graphData.cursorBIndex + x
            If graphData.cursorBIndex < 0 Then
                graphData.cursorBIndex = 0
            End If

            If graphData.cursorBIndex > graphData.indexMax Then
                graphData.cursorBIndex = graphData.indexMax
            End If

        Else
            graphData.cursorAIndex = graphData.cursorAIndex + x
            If graphData.cursorAIndex < 0 Then
                graphData.cursorAIndex = 0
            End If

            If graphData.cursorAIndex > graphData.indexMax Then
                graphData.cursorAIndex = graphData.indexMax
            End If
        End If

    End Sub

    ''' <summary>
    ''' Has the ProcessCmdKey signature but is declared without Overrides, so it takes effect only
    ''' when called directly. Left and Right move a cursor one sample, with Shift choosing cursor B.
    ''' Readouts and plot are refreshed only for those keys, and the key is then passed to the base
    ''' ProcessCmdKey.
    ''' </summary>
    Public Function NotInUse(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim BothCursorFlag As Boolean = True
        Dim updateScreenFlag As Boolean = True
        Dim shiftFlag As Boolean

        If (keyData And Keys.Shift) Then
            shiftFlag = True
        Else
            shiftFlag = False
        End If

        Select Case keyData And Keys.KeyCode
            Case Keys.Left
                BothCursorFlag = True
                moveCursors(-1, shiftFlag)

            Case Keys.Right
                moveCursors(1, shiftFlag)
                BothCursorFlag = True

            Case Else
                BothCursorFlag = False

        End Select

        If BothCursorFlag Then
            updateCursors()
            Me.Refresh()
        End If

        ' Call the base class
        Return MyBase.ProcessCmdKey(msg, keyData)

    End Function
End Class
