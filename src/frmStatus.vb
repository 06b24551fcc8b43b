' Shows an engine controller's error counters and live status in a read-only grid on a child
' window, with buttons that send counter-reset requests. The constructor builds the layout once
' through SetupFrame, which sizes the columns and then calls UpdateValues. UpdateValues fills the
' coil and relay rows and passes the right-hand columns to UpdateValuesOther; both fall back to
' displayOffLine when ecuOnline is false. The window's bounds, state and open flag live in the
' shared saveWindow entry: SaveFormPosition and the closing handler write it, and SetupWindow
' reads it back. Cell values are whatever realTimeData and engineData hold when UpdateValues runs.
Imports System.Drawing
Public Class frmStatus
    ''' <summary>
    ''' Index of this window in saveWindow, and the value written to windowWithFocus while it is
    ''' active; both uses assume 18.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True from construction until SetupWindow has restored the saved placement.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' Created with the form, but added to Controls and given its columns only in SetupFrame, so
    ''' SetupFrame must run before any cell is touched.
    ''' </summary>
    Private grid As statusGrid = New statusGrid()
  ''' <summary>
  ''' Error and normal cell colours. SetupFrame assigns all four, and every restyle in UpdateValues,
  ''' upDateDo, upDateSensor and UpdateValuesOther reads them.
  ''' </summary>
  Public errorBackColor As Color
    Public errorForeColor As Color
    Public gridBackColor As Color
    Public gridForeColor As Color
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        grid.Visible = True
        Me.Text = "System Status"
        ' fontSize8 is converted to Single because the Font constructor takes a float size.
        Me.Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        windowNumber = 18
        setupFlag = True
        ' SetupFrame fills the grid during construction, so the window already holds content or
        ' the offline labels before SetupWindow makes it visible.
        SetupFrame()
        Me.DoubleBuffered = True
    End Sub
    Private Sub frmActivated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' Marks this window (18) as holding focus; Deactivate clears it back to 0.
        windowWithFocus = 18
    End Sub
    Private Sub frmDeactivate(sender As Object, e As EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub
   Private Sub frmFormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only a close by the user clears the open flag; other close reasons leave it unchanged.
        ' The window state is saved in every case.
        If e.CloseReason = CloseReason.UserClosing Then saveWindow(windowNumber).open = False
        saveWindow(windowNumber).windowState = Me.WindowState
        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' the same instance and its grid can be shown again.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' Saved bounds are applied only while the form is Normal, and the saved WindowState is
        ' applied after them.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True
        setupFlag = False
    End Sub

    Public Sub SaveFormPosition()
        ' Bounds are recorded only in Normal state, so a maximised or minimised size never
        ' overwrites the stored normal placement.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    Private Sub frmStatus_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Button2 is hidden by SetupFrame and is not positioned. The visible buttons sit left to
        ' right as Button1, Button4, Button3, each 150 wide with 10 pixel gaps.
        Button1.Width = 150
        Button2.Width = 150
        Button3.Width = 150
        Button4.Width = 150

        Button1.Location = New Drawing.Point(10, 10)
        Button4.Location = New Drawing.Point(Button1.Right + 10, 10)
        Button3.Location = New Drawing.Point(Button4.Right + 10, 10)

        ' The grid fills the client area below the buttons with a 10 pixel margin. For example, a
        ' 600x400 client with Button1.Bottom at 33 gives a grid at y=43 that is 580 wide and 347
        ' high.
        grid.Location = New Drawing.Point(10, Button1.Bottom + 10)
        grid.Width = ClientSize.Width - 20
        grid.Height = ClientSize.Height - grid.Top - 10

    End Sub
    Private Sub frm_ResizeEnd(sender As System.Object, e As System.EventArgs) Handles MyBase.ResizeEnd
        ' Position is saved only when a drag or resize finishes, not on every Resize event.
        SaveFormPosition()
        Me.Refresh()
    End Sub
    'Sets up the buttons and the grid columns on the window
    Private Sub SetupFrame()

        ' This Graphics is used only to measure text and is disposed after the columns are sized.
        ' It is not the form's own: that would create the hidden window, which Mono then shows
        ' whenever another MDI child is hidden.
        Dim graphic As Graphics = Graphics.FromImage(New Bitmap(1, 1))
        Dim tmpsize As SizeF
        'Insert colors here as changing this will reset
        errorBackColor = Color.Yellow
        errorForeColor = Color.Black
        gridBackColor = Color.LightBlue
        gridForeColor = Color.Black

        Button1.Text = "Reset Error Counters"
        Button2.Text = ""
        Button3.Text = "Global Reset"
        Button4.Text = "Reset User Hour Meter"

        Button2.Visible = False
        Button4.Visible = True
        Me.Controls.Add(grid)

        ' Columns 2–5 hold the error table (name, live status, error count, total) and column 6 is
        ' a narrow spacer. Columns 7–8 hold the parameter/value table. Columns 0, 1 and 9 end up
        ' hidden, and column 10 is shown only to super users.
        grid.ColumnCount = 11
        grid.ReadOnly = True
        ' Super users also see the lifetime Total Count column (5), column 10 and the Global Reset
        ' button.
        If superUserFlag Then
            grid.Columns(5).Visible = True
            Button3.Visible = True
            grid.Columns(10).Visible = True
        Else
            grid.Columns(5).Visible = False
            Button3.Visible = False
            grid.Columns(10).Visible = False
        End If
        grid.Columns(6).Visible = True
        grid.Columns(7).Visible = True
        grid.Columns(8).Visible = True
        grid.Columns(9).Visible = False
        ' Row 0 serves as the header row because statusGrid hides its column headers;
        ' UpdateValuesOther can add rows through checkForNewRow.
        grid.RowCount = 8
        grid.Visible = True

        grid.Columns(0).Width = 50
        grid.Columns(1).Width = 50

        ' Text columns are sized to a sample string in the grid font plus 10 pixels, so the widest
        ' expected label fits.
        tmpsize = graphic.MeasureString("  Digital Output #10 Over Current   ", grid.Font)
        grid.Columns(2).Width = CInt(tmpsize.Width + 10)
        tmpsize = graphic.MeasureString("  Real Time Status", grid.Font)
        grid.Columns(3).Width = CInt(tmpsize.Width + 10)
        tmpsize = graphic.MeasureString("   Total Error Count   ", grid.Font)
        grid.Columns(4).Width = CInt(tmpsize.Width + 10)
        tmpsize = graphic.MeasureString("   Total Count   ", grid.Font)
        grid.Columns(5).Width = CInt(tmpsize.Width + 10)

        grid.Columns(6).Width = 30

        tmpsize = graphic.MeasureString("  Digital Output #10 Over Current   ", grid.Font)
        grid.Columns(7).Width = CInt(tmpsize.Width + 10)

        ' Columns 8–10 copy the widths of 3–5 so the right-hand table lines up with the left one.
        grid.Columns(8).Width = grid.Columns(3).Width
        grid.Columns(9).Width = grid.Columns(4).Width
        grid.Columns(10).Width = grid.Columns(5).Width

        UpdateValues()
        graphic.Dispose()

    End Sub

    Public Sub UpdateValues()
        Dim myOutputFlag As Byte, i As Integer, j, tmpInt As Integer
        ' When offline, p2SystemStatus is set to 1 and digitalOutputEnableFlag to all bits set, so
        ' the enable test in upDateDo reads OK for every output.
        If ecuOnline = False Then
            realTimeData.p2SystemStatus = 1
            realTimeData.digitalOutputEnableFlag = 255 '0xFF
        End If
        ' Row 0 is skipped so the header labels stay. Every other cell is emptied and given the
        ' normal colours before the live or offline values are written.
        For j = 0 To grid.ColumnCount - 1
            For i = 1 To grid.RowCount - 1
                grid(j, i).Value = ""
                grid(j, i).Style.BackColor = gridBackColor
                grid(j, i).Style.ForeColor = gridForeColor
            Next
        Next
        grid.Columns(0).Visible = False
        grid.Columns(1).Visible = False
        grid(2, 0).Value = "Parameter"
        grid(3, 0).Value = "Real Time Status"
        grid(4, 0).Value = "Total Error Count"
        grid(5, 0).Value = "Total Count"
        grid(6, 0).Value = " "
        grid(7, 0).Value = "Parameter"
        grid(8, 0).Value = "Value"
        grid(9, 0).Value = ""
        grid(10, 0).Value = ""
        ignitionOnlyFlag = True
        If ecuOnline Then
            i = 1
            grid(7, 1).Value = "Power On Events"
            grid(7, 2).Value = "Hour Meter HH:MM:SS"
            grid(7, 3).Value = "User Hour Meter HH:MM:SS"
            grid(7, 4).Value = "System Information"
            ' Coils 1–4 go to rows 1–4. Each coil's bit in p2CoilStatus is 2^j; for example coil 3
            ' (j=2) tests mask 4, and a set bit shows Over Current.
            For j = 0 To 3
                grid(2, i).Value = "Coil # " & (j + 1) & " Over Current"
                grid(4, i).Value = Format(engineData.coilOverCurrentCounter(j), "F0")
                grid(5, i).Value = Format(engineData.coilOverCurrentCounterTotal(j), "F0")
                ' The error count cell takes the error colours whenever the resettable counter is
                ' non-zero; the Total Count column is never highlighted.
                If engineData.coilOverCurrentCounter(j) > 0 Then
                    grid(4, i).Style.BackColor = errorBackColor
                    grid(4, i).Style.ForeColor = errorForeColor
                Else
                    grid(4, i).Style.BackColor = gridBackColor
                    grid(4, i).Style.ForeColor = gridForeColor
                End If

                ' 2 ^ j yields a Double, which is narrowed to Byte on assignment; j stays within
                ' 0–3, so the value fits.
                myOutputFlag = 2 ^ j
                If (realTimeData.p2CoilStatus And myOutputFlag) Then
                    grid(3, i).Value = "Over Current"
                    grid(3, i).Style.BackColor = errorBackColor
                    grid(3, i).Style.ForeColor = errorForeColor
                Else
                    grid(3, i).Value = "OK"
                    grid(3, i).Style.BackColor = gridBackColor
                    grid(3, i).Style.ForeColor = gridForeColor
                End If
                i += 1
            Next
            i += 1
            tmpInt = 0
            'relay outputs:
            i = 5
            For j = 0 To 0
                i += 1
                myOutputFlag = 2 ^ j
                ' tmpInt is 0, so upDateDo writes into columns 2–5, the same columns as the coil
                ' rows.
                upDateDo(tmpInt, i, j, myOutputFlag, "Relay Output Over Current", True)
            Next
            i += 1
            ' UpdateValuesOther fills columns 7–8 and repeats the offline check itself.
            UpdateValuesOther()

        Else
            displayOffLine()
        End If

    End Sub
    ''' <summary>
    ''' Writes one output row: the name, the resettable and lifetime over-current counters, and a
    ''' live status taken from digitalOutputEnableFlag. offset shifts all four columns together.
    ''' </summary>
    Private Sub upDateDo(offset As Integer, row As Integer, index As Integer, bit As Byte, tmpStr As String, highFlag As Boolean)
        Dim tmp As Byte
        tmp = realTimeData.digitalOutputEnableFlag
        ' index is overwritten with 0, so the counters come from entry 0 whatever the caller
        ' passed.
        index = 0
        grid(2 + offset, row).Value = tmpStr
        grid(4 + offset, row).Value = Format(engineData.digitalOutputOverCurrentCounter(index), "F0")
        grid(5 + offset, row).Value = Format(engineData.digitalOutputOverCurrentCounterTotal(index), "F0")
        If engineData.digitalOutputOverCurrentCounter(index) > 0 Then
            grid(4 + offset, row).Style.BackColor = errorBackColor
            grid(4 + offset, row).Style.ForeColor = errorForeColor
        Else
            grid(4 + offset, row).Style.BackColor = gridBackColor
            grid(4 + offset, row).Style.ForeColor = gridForeColor
        End If
        ' Here a clear bit means fault, the opposite of the coil and sensor tests. With the
        ' offline value 255 every bit is set, so the row reads OK.
        If (tmp And bit) = 0 Then ' if the bit is clear the output is not enabled
            grid(3 + offset, row).Value = "Over Current"
            grid(3 + offset, row).Style.BackColor = errorBackColor
            grid(3 + offset, row).Style.ForeColor = errorForeColor
        Else
            grid(3 + offset, row).Style.BackColor = gridBackColor
            grid(3 + offset, row).Style.ForeColor = gridForeColor
            grid(3 + offset, row).Value = "OK"
        End If
    End Sub
    ''' <summary>
    ''' Same row layout as upDateDo, but for a sensor. highFlag picks sensorHighStatus or
    ''' sensorLowStatus, index selects the out-of-range counters, and a set bit means Out Of Range.
    ''' </summary>
    Private Sub upDateSensor(offset As Integer, row As Integer, index As Integer, bit As Byte, tmpStr As String, highFlag As Boolean)
        Dim tmp As Byte
        If highFlag Then
            tmp = realTimeData.sensorHighStatus
        Else
            tmp = realTimeData.sensorLowStatus
        End If
        grid(2 + offset, row).Value = tmpStr
        grid(4 + offset, row).Value = Format(engineData.sensorOutOfRangeCounters(index), "F0")
        grid(5 + offset, row).Value = Format(engineData.sensorOutOfRangeCountersTotal(index), "F0")
        If engineData.sensorOutOfRangeCounters(index) > 0 Then
            grid(4 + offset, row).Style.BackColor = errorBackColor
            grid(4 + offset, row).Style.ForeColor = errorForeColor
        Else
            grid(4 + offset, row).Style.BackColor = gridBackColor
            grid(4 + offset, row).Style.ForeColor = gridForeColor
        End If
        If tmp And bit Then
            grid(3 + offset, row).Value = "Out Of Range"
            grid(3 + offset, row).Style.BackColor = errorBackColor
            grid(3 + offset, row).Style.ForeColor = errorForeColor
        Else
            grid(3 + offset, row).Style.BackColor = gridBackColor
            grid(3 + offset, row).Style.ForeColor = gridForeColor
            grid(3 + offset, row).Value = "OK"
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' overrideCheckStatusFlag stays raised for the whole reset sequence and is lowered only at
        ' the end.
        overrideCheckStatusFlag = True
        ' Reset codes 0 and 1 are sent one after the other, each followed by a Delay1(1) pause.
        ResetEventCounters(0)
        frmMain.Delay1(1)
        ResetEventCounters(1)
        frmMain.Delay1(1)
        ' The output diagnostics window's outputs are switched off only if that window is visible.
        If frmOutputDiagnostics.Visible Then frmOutputDiagnostics.turnAllOff()
        ReadRealTimeData()
        ' Bit 2 of systemStatus1 is polled at most four times, each after Delay1(5) and a fresh
        ' ReadRealTimeData. Once the bit is set the remaining checks do nothing; if it never sets,
        ' the handler still finishes.
        If (realTimeData.systemStatus1 And 2) = 0 Then  'looking to see that we have started
            frmMain.Delay1(5)
            ReadRealTimeData()
            Debug.Print("---- status " & hex1(realTimeData.systemStatus1))
        End If
        If (realTimeData.systemStatus1 And 2) = 0 Then  'looking to see that we have started
            frmMain.Delay1(5)
            ReadRealTimeData()
            Debug.Print("---- status " & hex1(realTimeData.systemStatus1))
        End If
        If (realTimeData.systemStatus1 And 2) = 0 Then  'looking to see that we have started
            frmMain.Delay1(5)
            ReadRealTimeData()
            Debug.Print("---- status " & hex1(realTimeData.systemStatus1))
        End If
        If (realTimeData.systemStatus1 And 2) = 0 Then  'looking to see that we have started
            frmMain.Delay1(5)
            ReadRealTimeData()
            Debug.Print("---- status " & hex1(realTimeData.systemStatus1))
        End If
        overrideCheckStatusFlag = False

    End Sub

    ''' <summary>
    ''' Each of the other buttons sends a single ResetEventCounters code: 1 here, 2 for Button3 and
    ''' 4 for Button4.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ResetEventCounters(1)
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ResetEventCounters(2)
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ResetEventCounters(4)
    End Sub

    ''' <summary>
    ''' Writes only the row labels; the value cells stay empty, as UpdateValues cleared them. The
    ''' relay label goes to row 6 to match the online layout.
    ''' </summary>
    Private Sub displayOffLine()
        Dim i, j As Integer
        'coil over current section:
        i = 1
        For j = 0 To 3
            grid(2, i).Value = "Coil # " & (j + 1) & " Over Current"
            i += 1
        Next
        grid(2, i).Value = ""
        i += 1
        grid(2, i).Value = "Digital Output #1 Over Current"
        grid(7, 1).Value = "Power On Events"
        grid(7, 2).Value = "Hour Meter HH:MM:SS"
        grid(7, 3).Value = "User Hour Meter HH:MM:SS"
        grid(7, 4).Value = "System Information"
    End Sub
    ''' <summary>
    ''' Fills columns 7 and 8 with the power-on count, two HH:MM:SS meters, and a list of system
    ''' information lines that can grow the grid.
    ''' </summary>
    Public Sub UpdateValuesOther()
        Dim tmpStr As String
        ' Repeats the offline defaults so this public method behaves the same when called without
        ' UpdateValues.
        If ecuOnline = False Then
            realTimeData.p2SystemStatus = 1
            realTimeData.digitalOutputEnableFlag = 255 '0xFF
        End If
        grid(7, 0).Value = "Parameter"
        grid(8, 0).Value = "Value"

        If ecuOnline Then
            grid(7, 1).Value = "Power On Events"
            grid(8, 1).Value = engineData.powerOnCounter.ToString("F0")
            Dim i, j As Integer
            Dim tmpLong1, tmpLong2 As Long
            Dim Hours, Min, Sec As Long
            Dim UserHours, UserMin, UserSec As Long
            Try
                ' Bytes 0–3 and 4–7 of runningCounter are each combined little-endian into a
                ' seconds count. If either expression throws, both meters show 00:00:00.
                tmpLong1 = (((engineData.runningCounter(3) * 256 + engineData.runningCounter(2)) * 256 + engineData.runningCounter(1)) * 256 + engineData.runningCounter(0))
                tmpLong2 = (((engineData.runningCounter(7) * 256 + engineData.runningCounter(6)) * 256 + engineData.runningCounter(5)) * 256 + engineData.runningCounter(4))
            Catch
                tmpLong1 = 0
                tmpLong2 = 0
            End Try
            ' Seconds are split by integer division: for example, 3725 gives 1 hour, 2 minutes and
            ' 5 seconds, displayed as 01:02:05. Hours above 99 print with more digits.
            Hours = tmpLong1 \ 3600
            Min = (tmpLong1 - (Hours * 3600)) \ 60
            Sec = tmpLong1 - (Hours * 3600) - (Min * 60)
            UserHours = tmpLong2 \ 3600
            UserMin = (tmpLong2 - (UserHours * 3600)) \ 60
            UserSec = tmpLong2 - (UserHours * 3600) - (UserMin * 60)
            grid(7, 2).Value = "Hour Meter HH:MM:SS"
            grid(8, 2).Value = Format(Hours, "00") & ":" & Format(Min, "00") & ":" & Format(Sec, "00")
            grid(7, 3).Value = "User Hour Meter HH:MM:SS"
            grid(8, 3).Value = Format(UserHours, "00") & ":" & Format(UserMin, "00") & ":" & Format(UserSec, "00")
            ' tmpStr is set to a space, the degree character, then F when systemTempType is 0 and
            ' C otherwise.
            If engineData.systemTempType = 0 Then
                tmpStr = " " & myDegChar & "F"
            Else
                tmpStr = " " & myDegChar & "C"

            End If

            ' j is the next row in column 8, and i records whether any fault line was written.
            ' Each fault takes its own row starting at row 4, and OK is written only if there was
            ' none.
            j = 4
            i = 0
            grid(7, j).Value = "System Information"
            ' A clear bit 1 of p2SystemStatus means Invalid Configuration; a clear bit 4 means
            ' Invalid State.
            If (realTimeData.p2SystemStatus And 1) = 0 Then
                grid(8, j).Value = "Invalid Configuration"
                grid(8, j).Style.BackColor = errorBackColor
                grid(8, j).Style.ForeColor = errorForeColor
                j += 1
                i = 1
                ' checkForNewRow adds a row once j passes the last one, so the next line written
                ' always has a row to go into.
                checkForNewRow(j)
            End If

            If (realTimeData.p2SystemStatus And 4) = 0 Then
                grid(8, j).Value = "Invalid State"
                grid(8, j).Style.BackColor = errorBackColor
                grid(8, j).Style.ForeColor = errorForeColor
                j += 1
                i = 1
                checkForNewRow(j)
            End If
            If i = 0 Then
                grid(8, j).Value = "OK"
                grid(8, j).Style.BackColor = gridBackColor
                grid(8, j).Style.ForeColor = gridForeColor
                j += 1
                checkForNewRow(j)
            End If

            checkForNewRow(j)
        Else
            displayOffLine()
        End If
    End Sub
    ''' <summary>
    ''' Grows the grid until row newRow exists. It never removes rows, so added rows remain for
    ''' later updates.
    ''' </summary>
    Private Sub checkForNewRow(newRow As Integer)
        If newRow >= grid.RowCount Then
            grid.RowCount = newRow + 1
        End If
    End Sub

End Class

''' <summary>
''' A DataGridView preset for display only: no adding, deleting or row resizing, no row or column
''' headers, centred cells, and user-resizable columns.
''' </summary>
Public Class statusGrid
    Inherits DataGridView


    Public Sub New()

        ' Starts hidden; frmStatus sets Visible after construction.
        Visible = False
        EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        ShowEditingIcon = False
        ShowRowErrors = False
        ShowCellToolTips = False
        ShowCellErrors = False
        AllowUserToAddRows = False
        AllowUserToDeleteRows = False
        AllowUserToResizeColumns = True
        AllowUserToResizeRows = False
        ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
        ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        EnableHeadersVisualStyles = False
        AutoSize = False
        AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        MultiSelect = False
        DoubleBuffered = True
        Enabled = True
        DefaultCellStyle.BackColor = Color.LightBlue
        DefaultCellStyle.ForeColor = Color.Black
        ' Selection colours copy the default colours, so clicking a cell produces no visible
        ' highlight.
        DefaultCellStyle.SelectionBackColor = DefaultCellStyle.BackColor
        DefaultCellStyle.SelectionForeColor = DefaultCellStyle.ForeColor
        DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        RowHeadersVisible = False
        ' Column headers are hidden; frmStatus writes its header text into row 0 instead.
        ColumnHeadersVisible = False


    End Sub

End Class
