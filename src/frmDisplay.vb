' Shows up to twelve live engine values in a grid of name and value cell pairs, with an optional
' strip of painted digital input and relay output indicators below it. Its layout is held in
' shared arrays indexed by myIndex (size code, font code, digital strip flag and the chosen value
' codes), and the context menu, the two preset layouts and .peDisp files all change those arrays.
' SetupWindow has to run first, because its SetupFrame call creates the labels and combos that
' loadData uses. loadData then sizes the grid and calls updateValues, which fills cells from
' realTimeData, and moveGrid stretches rows and columns over the client area. setupFlag makes the
' menu handlers ignore changes until that first build is done.
Imports System.IO

Public Class frmDisplay
    ' class to show multiple values at once
    Private grid As New displayGrid
    ''' <summary>
    ''' Slot in saveWindow where this window's position, size, state and open flag are kept;
    ''' updateForm sets it to 72, 73 or 74, the same numbers frmActivated puts in windowWithFocus.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True from construction until SetupWindow has run SetupFrame once; while it is set, the
    ''' combo, menu and Resize handlers do nothing, so combos filled by code neither write into the
    ''' shared settings nor call loadData before the grid exists.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' 0, 1 or 2 from the constructor; it picks the title and windowNumber, and it is the element
    ''' of myDisplaySize, myDisplayFont and myDisplayIncludeDigital, and the second index of
    ''' myDisplayNames, that this window reads and writes.
    ''' </summary>
    Private myIndex As Integer
    Private displaySizeCombo As ToolStripComboBox
    ''' <summary>
    ''' Point size taken from displayFontArray at index myDisplayFont(myIndex); loadData applies it
    ''' to each grid cell.
    ''' </summary>
    Private displayFontSize As Byte
    Private displayFontCombo As ToolStripComboBox

    ''' <summary>
    ''' One entry per display position 0 to 11, matching the twelve displayNameCombo menus; loadData
    ''' sets name and updateValues sets the text, colors and tooltip.
    ''' </summary>
    Private value(11) As valueStruct
    Private displayNameCombo(11) As ToolStripComboBox
    ''' <summary>
    ''' The index of each entry is the value code stored in myDisplayNames and matched by the Select
    ''' Case in updateValues, so entries are assigned by index, not in list order; codes run 0 to
    ''' 26.
    ''' </summary>
    Private displayNameArray(26) As String
    ''' <summary>
    ''' numCols counts name and value pairs, not grid columns; the grid gets twice as many columns.
    ''' </summary>
    Private numRows As Integer
    Private numCols As Integer
    Private drawFormFlag As Boolean

    ''' <summary>
    ''' Two labels placed under the grid; drawInputs measures their text and draws its circles to
    ''' the right of each.
    ''' </summary>
    Private myLabel(1) As Label
    ''' <summary>
    ''' typeFlag becomes myIndex before updateForm reads it. setupFlag is set before
    ''' InitializeComponent, so a Resize raised while the designer sizes the form is ignored. The
    ''' grid, labels and menu combos are not built here; SetupWindow builds them.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Byte)
        ' This call is required by the designer.
        setupFlag = True
        myIndex = typeFlag

        InitializeComponent()
        DoubleBuffered = True
        drawFormFlag = True
        updateForm()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub updateForm()

        ' A myIndex outside 0 to 2 leaves windowNumber at 0 and keeps the designer title.
        Select Case myIndex
            Case 0
                windowNumber = 72
                Me.Text = "Engine Data:  (right click to configure)"
            Case 1
                windowNumber = 73
                Me.Text = "Data Display A: (right click to configure)"
            Case 2
                windowNumber = 74
                Me.Text = "Data Display B:  (right click to configure)"

        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds the 27 names and the items of each position combo, so calling it again picks up a
    ''' change in engineData.lambdaDisplayType for code 11. Each item carries its position, e.g.
    ''' combo 2, item 6 reads "Position 3: MAP". The combos must already exist, and SetupFrame
    ''' creates them before calling this.
    ''' </summary>
    Public Sub createDisplayNameArray()
        displayNameArray(0) = "Not Used"
        displayNameArray(1) = "RPM"
        displayNameArray(2) = "RPM Rate"
        displayNameArray(3) = "Ignition"
        displayNameArray(4) = "TPS"
        displayNameArray(5) = "TPS Rate"
        displayNameArray(6) = "MAP"
        displayNameArray(7) = "MAP Rate"
        displayNameArray(8) = "Air"
        displayNameArray(9) = "Coolant"
        displayNameArray(10) = "Battery"

        If engineData.lambdaDisplayType = 0 Then

            displayNameArray(11) = "Lambda"
        Else
            displayNameArray(11) = "AFR"
        End If
        displayNameArray(12) = "Oil Pressure"
        displayNameArray(13) = "Oil Temp"
        displayNameArray(14) = "Fuel Pressure"
        displayNameArray(24) = "Sensor #1 Voltage"
        displayNameArray(25) = "Sensor #2 Voltage"
        displayNameArray(26) = "Sensor #3 Voltage"
        displayNameArray(15) = "Air Comp"
        displayNameArray(16) = "Coolant Comp"
        displayNameArray(17) = "User #1 Comp"
        displayNameArray(18) = "User #2 Comp"
        displayNameArray(19) = "User #3 Comp"
        displayNameArray(21) = "User #1 Cut"
        displayNameArray(22) = "User #2 Cut"
        displayNameArray(23) = "User #3 Cut"
        displayNameArray(20) = "Cut Percent"

        For i = 0 To UBound(displayNameCombo)
            With displayNameCombo(i)
                .Items.Clear()
                For j = 0 To UBound(displayNameArray)
                    .Items.Add("Position " & i + 1 & ": " & displayNameArray(j))
                Next
                ' The stored code is used as the item index, so a code outside 0 to 26 throws
                ' ArgumentOutOfRangeException here. Once setupFlag is False, this assignment can
                ' raise displayNameComboSelectedIndexChanged, which writes the same code back and
                ' calls loadData.
                .SelectedIndex = myDisplayNames(i, myIndex)
            End With
        Next
    End Sub
    ''' <summary>
    ''' Publishes which display window has focus through the shared windowWithFocus, using the same
    ''' 72 to 74 numbers as windowNumber; frmDeactivate resets it to 0.
    ''' </summary>
    Private Sub frmActivated(sender As System.Object, e As System.EventArgs) Handles Me.Activated
        Select Case myIndex
            Case 0
                windowWithFocus = 72
            Case 1
                windowWithFocus = 73
            Case 2
                windowWithFocus = 74
        End Select
    End Sub

    Private Sub frmDeactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' The open flag is cleared only when the user closes the window, so a close for any other
    ''' reason keeps the saved flag as it was; the window state is saved in both cases. With
    ''' overrideDisposeFlag set, the close is cancelled and the form is hidden, so this instance and
    ''' its grid stay alive for a later SetupWindow call.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState  ' save current state
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub


    Public Sub SetupWindow()
        ' this subroutine draws the window based on the data in the save file.
        ' because there are 2 display windows (different sizes) the menus 
        ' are setup separately depending on if is the 'A' window or the 'B' window.


        saveWindow(windowNumber).open = True

        ' Saved bounds are applied only while the form is in Normal state, and the saved
        ' WindowState is applied after them, so a window restored from the save file starts from
        ' the stored rectangle.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If

        Me.WindowState = saveWindow(windowNumber).windowState


        ' On the first call SetupFrame builds the controls, and setupFlag is cleared before
        ' loadData so later combo events are handled; layout is suspended while controls are
        ' added. Later calls only reload data into the existing grid.
        If setupFlag Then
            Me.SuspendLayout()

            SetupFrame()
            setupFlag = False
            loadData()

            Me.ResumeLayout()
        Else
            loadData()

        End If
        ' moveGrid runs after the form is visible and its state applied, so the cell sizes come
        ' from the final client area.
        Me.Visible = True
        moveGrid()
        Me.Refresh()

    End Sub
    ''' <summary>
    ''' Only Normal-state bounds are stored, so a minimized or maximized size never replaces the
    ''' saved rectangle; frm_ResizeEnd calls this.
    ''' </summary>
    Public Sub SaveFormPosition()
        ' this subroutine save the current window positions in the save file.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    ''' <summary>
    ''' Runs once per form, since SetupWindow clears setupFlag right after calling it. It adds the
    ''' two labels, puts the grid at the origin, creates twelve position combos, fills them through
    ''' createDisplayNameArray, then builds the size and font combos. The context menu ends up
    ''' holding the size combo, the font combo, then positions 1 to 12.
    ''' </summary>
    Private Sub SetupFrame()
        Dim i As Integer

        For i = 0 To UBound(myLabel)
            myLabel(i) = New Label
            Me.Controls.Add(myLabel(i))
            With myLabel(i)
                .AutoSize = True
                .Font = New Font("Arial", fontSize10, FontStyle.Regular)
            End With
        Next
        myLabel(0).Text = "Switch Inputs"
        myLabel(1).Text = "Relay Outputs"

        Me.Controls.Add(grid)
        grid.Location = New Point(0, 0)

        For i = 0 To UBound(displayNameCombo)
            displayNameCombo(i) = New ToolStripComboBox
            With displayNameCombo(i)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                ' The position index is kept in Tag, so the single shared handler knows which row
                ' of myDisplayNames to update.
                .Tag = i
                .AutoSize = False
                .Width = 200
                AddHandler .SelectedIndexChanged, AddressOf displayNameComboSelectedIndexChanged

            End With
        Next
        createDisplayNameArray()
        displaySizeCombo = New ToolStripComboBox
        With displaySizeCombo
            For i = 0 To UBound(displaySizeArray)
                .Items.Add("Display Size: " & displaySizeArray(i))
            Next
            ' setupFlag is still True here, so this assignment and the one for the font combo
            ' raise events that the handlers ignore.
            .SelectedIndex = myDisplaySize(myIndex)
            .AutoSize = False
            .Width = 200
            AddHandler .SelectedIndexChanged, AddressOf displaySizeComboSelectedIndexChanged
        End With


        ' The font size is read before the combo is built, so the first loadData already uses the
        ' stored font.
        displayFontSize = displayFontArray(myDisplayFont(myIndex))
        displayFontCombo = New ToolStripComboBox
        With displayFontCombo
            For i = 0 To UBound(displayFontArray)
                .Items.Add("Font Size: " & displayFontArray(i))
            Next
            .SelectedIndex = myDisplayFont(myIndex)
            .AutoSize = False
            .Width = 200
            AddHandler .SelectedIndexChanged, AddressOf displayFontComboSelectedIndexChanged
        End With


        Me.ContextMenuStrip1.Items.AddRange({displaySizeCombo})
        Me.ContextMenuStrip1.Items.AddRange({displayFontCombo})

        For i = 0 To 11
            Me.ContextMenuStrip1.Items.AddRange({displayNameCombo(i)})
        Next

    End Sub

    ''' <summary>
    ''' The local value is the position taken from Tag and hides the value field. The new code goes
    ''' into the shared array, and loadData renames the positions and refills the cells; the grid
    ''' size is unchanged, so moveGrid is not needed.
    ''' </summary>
    Private Sub displayNameComboSelectedIndexChanged(sender As Object, e As EventArgs)
        Dim value As Integer = CInt(CType(sender, ToolStripComboBox).Tag)

        If setupFlag = False Then
            myDisplayNames(value, myIndex) = displayNameCombo(value).SelectedIndex
            loadData()
        End If
    End Sub
    Private Sub displayFontComboSelectedIndexChanged(sender As Object, e As EventArgs)
        If setupFlag Then Exit Sub
        ' The comparison skips a reload when code sets the combo to the index already stored, as
        ' menuRead does after updating myDisplayFont.
        If myDisplayFont(myIndex) <> displayFontCombo.SelectedIndex Then
            myDisplayFont(myIndex) = displayFontCombo.SelectedIndex
            displayFontSize = displayFontArray(myDisplayFont(myIndex))
            loadData()
        End If
    End Sub
    ''' <summary>
    ''' A size change alters the row and column counts, so moveGrid must follow loadData to give the
    ''' new rows and columns their heights and widths. loadData sets this combo to
    ''' myDisplaySize(myIndex), so the event it raises finds the two equal and returns.
    ''' </summary>
    Private Sub displaySizeComboSelectedIndexChanged(sender As Object, e As EventArgs)
        If setupFlag Then Exit Sub
        If myDisplaySize(myIndex) <> displaySizeCombo.SelectedIndex Then
            myDisplaySize(myIndex) = displaySizeCombo.SelectedIndex
            loadData()
            moveGrid()
            Me.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' The grid fills the client area, less a 20 pixel strip at the bottom when the digital
    ''' indicators are on; the two labels sit 2 pixels below the grid at x 10 and x 300. For
    ''' example, a 600 by 200 client with the strip and a 2 by 3 layout gives 6 columns of 100 and 2
    ''' rows of 90.
    ''' </summary>
    Private Sub moveGrid()
        Dim rowHeight, columnWidth As Single
        With grid
            .Location = New Point(0, 0)
            .Width = Me.ClientSize.Width
            If myDisplayIncludeDigital(myIndex) Then
                .Height = Me.ClientSize.Height - 20
            Else
                .Height = Me.ClientSize.Height
            End If
        End With

        ' Floating-point division gives each row and column an equal share; converting to Integer
        ' rounds each share, so the rounded sizes can add up to a few pixels more or less than the
        ' grid.
        columnWidth = CType(grid.Width / grid.ColumnCount, Single)
        rowHeight = CType(grid.Height / grid.RowCount, Single)

        For row As Integer = 0 To grid.RowCount - 1
            grid.Rows(row).Height = CType(rowHeight, Integer)
        Next
        For col As Integer = 0 To grid.ColumnCount - 1
            grid.Columns(col).Width = CType(columnWidth, Integer)
        Next

        myLabel(0).Location = New Point(10, grid.Bottom + 2)
        myLabel(1).Location = New Point(300, grid.Bottom + 2)
        ' Each size code gives at least one row and two columns, so cell (0,0) exists;
        ' updateValues makes selection colors equal to the cell colors, so the selected cell looks
        ' the same as the others.
        grid(0, 0).Selected = True

    End Sub

    ''' <summary>
    ''' Works in three passes. The first builds text, colors and tooltip for each of the 12
    ''' positions from its code. The second copies positions into the grid row by row. The third
    ''' copies each cell's colors into its selection colors. Each position starts with the normal
    ''' data colors, no tooltip and "--", so a value whose sensor or feature is not configured shows
    ''' "--".
    ''' </summary>
    Public Sub updateValues()

        For index = 0 To UBound(value)  ' this sets up the display names first so you can match column and row with the display name
            value(index).foreColor = foreColorData
            value(index).backColor = backColorData
            value(index).toolTip = ""
            value(index).value = "--"
            ' Cases are matched by code, not by order; they follow displayNameArray, e.g. 6 is MAP
            ' and 11 is Lambda or AFR.
            Select Case myDisplayNames(index, myIndex)
                Case 0
                    value(index).value = ""
                Case 1
                    value(index).value = Format(realTimeData.rpm.cal, "F0")
                Case 2
                    value(index).value = Format(realTimeData.rpmRateOfChange, "F0") & " rpm/sec"
                Case 4
                    If engineData.tpsSensorType > 0 Then
                        ' And binds tighter than Or, so this is (high And &H4) Or (low And &H4),
                        ' and any nonzero result counts as True. The same test uses bit &H1 for
                        ' air, &H2 for coolant, &H8 for MAP and &H20 for lambda; either the high
                        ' or the low flag marks the reading out of range.
                        If (realTimeData.sensorHighStatus And &H4 Or realTimeData.sensorLowStatus And &H4) Then
                            value(index).foreColor = foreColorDataWarning
                            value(index).backColor = backColorDataWarning
                            value(index).toolTip = "Out of Range"
                        End If
                        value(index).value = Format(realTimeData.tps.cal, realTimeData.tps.format) + realTimeData.tps.unit
                    End If
                Case 5
                    If engineData.tpsSensorType > 0 Then
                        value(index).value = Format(realTimeData.tpsRateOfChange, "F0") & " %/sec"
                    End If
                Case 6
                    If engineData.mapSensorType > 0 Then
                        If (realTimeData.sensorHighStatus And &H8 Or realTimeData.sensorLowStatus And &H8) Then
                            value(index).foreColor = foreColorDataWarning
                            value(index).backColor = backColorDataWarning
                            value(index).toolTip = "Out of Range"
                        End If
                        value(index).value = Format(realTimeData.map.cal, realTimeData.map.format) + realTimeData.map.unit
                    End If
                Case 7
                    If engineData.mapSensorType > 0 Then
                        value(index).value = Format(realTimeData.mapRateOfChange, "F0") + realTimeData.map.unit + "/sec"
                    End If
                Case 8
                    If engineData.airTempSensorChannel > 0 Then
                        If (realTimeData.sensorHighStatus And &H1 Or realTimeData.sensorLowStatus And &H1) Then
                            value(index).foreColor = foreColorDataWarning
                            value(index).backColor = backColorDataWarning
                            value(index).toolTip = "Out of Range"
                        End If
                        value(index).value = Format(realTimeData.air.cal, realTimeData.air.format) + realTimeData.air.unit
                    End If
                Case 9
                    If engineData.waterTempSensorChannel > 0 Then
                        If (realTimeData.sensorHighStatus And &H2 Or realTimeData.sensorLowStatus And &H2) Then
                            value(index).foreColor = foreColorDataWarning
                            value(index).backColor = backColorDataWarning
                            value(index).toolTip = "Out of Range"
                        End If
                        value(index).value = Format(realTimeData.water.cal, realTimeData.water.format) + realTimeData.water.unit
                    End If
                Case 11
                    If engineData.lambdaSensorChannel > 0 Then
                        If (realTimeData.sensorHighStatus And &H20 Or realTimeData.sensorLowStatus And &H20) Then
                            value(index).foreColor = foreColorDataWarning
                            value(index).backColor = backColorDataWarning
                            value(index).toolTip = "Out of Range"
                        End If
                        value(index).value = Format(realTimeData.lambda.cal, realTimeData.lambda.format) + realTimeData.lambda.unit
                    End If
                ' Ignition states are ranked. A nonzero coil status gives error colors and leaves
                ' the text "--". When ignition is disabled, error colors are used. Otherwise each
                ' later test overwrites the earlier ones: soft rev limit, clipped charge angle,
                ' clipped charge time, missing sync (magenta), then ignition cut (tomato), which
                ' wins when several apply.
                Case 3
                    If realTimeData.p2CoilStatus > 0 Then
                        value(index).foreColor = foreColorDataError
                        value(index).backColor = backColorDataError
                        value(index).toolTip = computeIgnitionStatusString()
                    Else
                        If engineData.ignitionEnable > 0 Then
                            value(index).value = Format(realTimeData.ignition.cal, realTimeData.ignition.format) & realTimeData.ignition.unit

                            If realTimeData.ignitionDisable > 0 Then
                                value(index).foreColor = foreColorDataError
                                value(index).backColor = backColorDataError
                                value(index).toolTip = computeIgnitionStatusString()
                            Else
                                If (realTimeData.primarySoftRevLimitFlag > 0 Or realTimeData.secondarySoftRevLimitFlag > 0) Then
                                    value(index).foreColor = foreColorDataWarning
                                    value(index).backColor = backColorDataWarning
                                    value(index).toolTip = computeIgnitionStatusString()
                                End If
                                If (realTimeData.systemStatus1 And &H80 Or realTimeData.systemStatus1 And &H40) Then
                                    value(index).foreColor = foreColorDataWarning
                                    value(index).backColor = backColorDataWarning
                                    value(index).toolTip = "Ignition: Charge Angle Clipped"
                                End If
                                If (realTimeData.p2SystemStatus And &H20) = &H20 Then
                                    value(index).foreColor = foreColorDataWarning
                                    value(index).backColor = backColorDataWarning
                                    value(index).toolTip = "Ignition: Charge Time Clipped"
                                End If
                                If engineData.syncSensorType = 4 Then ' pulse-2-sync enabled
                                    If realTimeData.pulse2SyncFlag = 0 Then
                                        value(index).toolTip = "Ignition: No Pulse-2-Sync"
                                        value(index).backColor = Color.Magenta
                                        value(index).foreColor = Color.Black
                                    End If
                                End If
                                If engineData.run2SyncEnable > 0 Then
                                    If realTimeData.pulse2SyncFlag = 0 Then
                                        value(index).toolTip = "Ignition: No Run-2-Sync"
                                        value(index).backColor = Color.Magenta
                                        value(index).foreColor = Color.Black
                                    End If

                                End If
                                If realTimeData.ignitionCutPercent > 0 Then
                                    value(index).foreColor = Color.Black
                                    value(index).backColor = Color.Tomato
                                    value(index).toolTip = "Ignition Cut: " & realTimeData.ignitionCutPercent.ToString("F0") & " %"
                                End If
                            End If
                            ' These text overrides run after the colors are chosen, so a warning
                            ' color stays. Below 10 rpm the number becomes "--", and because the
                            ' tooth-edge test runs last, "TDC Tooth" wins over "--".
                            If realTimeData.rpm.cal < 10 Then value(index).value = "--"
                            If realTimeData.fireOnToothEdgeFlag > 0 Then value(index).value = "TDC Tooth"
                        Else
                            value(index).value = "Not Enabled"
                        End If
                    End If
                Case 10
                    value(index).value = Format(realTimeData.battery.cal, realTimeData.battery.format) & realTimeData.battery.unit
                Case 12
                    If engineData.oilPressureSensorChannel > 0 Then

                        value(index).value = Format(realTimeData.oilPressure.cal, realTimeData.oilPressure.format) & realTimeData.oilPressure.unit
                    End If
                Case 13
                    If engineData.oilTempSensorChannel > 0 Then

                        value(index).value = Format(realTimeData.oilTemperature.cal, realTimeData.oilTemperature.format) & realTimeData.oilTemperature.unit
                    End If
                Case 14
                    If engineData.fuelPressureSensorChannel > 0 Then

                        value(index).value = Format(realTimeData.fuelPressure.cal, realTimeData.fuelPressure.format) & realTimeData.fuelPressure.unit
                    End If
                ' User analog voltages are not gated by any channel setting and always show a
                ' number with two decimals and " V".
                Case 24

                    value(index).value = realTimeData.userAnalog(0).cal.ToString("F2") & " V"
                Case 25

                    value(index).value = realTimeData.userAnalog(1).cal.ToString("F2") & " V"
                Case 26

                    value(index).value = realTimeData.userAnalog(2).cal.ToString("F2") & " V"
                ' Cut percentages are joined with no format string; code 20 puts a space before
                ' "%" and codes 21 to 23 do not.
                Case 21
                    value(index).value = realTimeData.userInputIgnitionCutPercent(0) & "%"
                Case 22
                    value(index).value = realTimeData.userInputIgnitionCutPercent(1) & "%"
                Case 23
                    value(index).value = realTimeData.userInputIgnitionCutPercent(2) & "%"
                Case 20
                    value(index).value = realTimeData.ignitionCutPercent & " %"

                ' Compensation factors are read in tenths of a degree, so 25 becomes "2.5"
                ' followed by myDegChar.
                Case 15
                    ' ignition comp air-temp eanbled only if ignition is enabled
                    If engineData.ignitionCompAirEnable > 0 Then value(index).value = (compFactors.airTempIgnitionComp / 10).ToString("F1") & myDegChar
                Case 16
                    ' ignition comp coolant-temp eanbled only if ignition is enabled
                    If engineData.ignitionCompWaterEnable > 0 Then
                        value(index).value = (compFactors.waterTempIgnitionComp / 10).ToString("F1") & myDegChar

                    End If
                ' A user channel shows its ignition compensation only when its type is
                ' USER_TYPE_MODIFY_IGNITION and it is enabled; otherwise the text stays "--".
                Case 17
                    If engineData.user(0).type = USER_TYPE_MODIFY_IGNITION And engineData.user(0).enable > 0 Then value(index).value = (compFactors.userIgnitionComp(0) / 10).ToString("F1") & myDegChar
                Case 18
                    If engineData.user(1).type = USER_TYPE_MODIFY_IGNITION And engineData.user(1).enable > 0 Then value(index).value = (compFactors.userIgnitionComp(1) / 10).ToString("F1") & myDegChar
                Case 19
                    If engineData.user(2).type = USER_TYPE_MODIFY_IGNITION And engineData.user(2).enable > 0 Then value(index).value = (compFactors.userIgnitionComp(2) / 10).ToString("F1") & myDegChar
                ' Codes outside the listed cases, such as a byte read from a file, show "Unknown".
                Case Else
                    value(index).value = "Unknown"
            End Select
        Next


        ' index2 walks the positions in row-major order, with the name in even column col and the
        ' value in col + 1. In a 2 row, 3 pair layout, row 1 column 2 holds the name of position
        ' 4. The largest layouts hold 12 positions, so index2 never passes the last element of
        ' value.
        Dim index2, row, col As Integer
        index2 = 0
        For row = 0 To grid.RowCount - 1
            For col = 0 To grid.ColumnCount - 1 Step 2
                ' A position set to "Not Used" gets a blank name cell, and its value text is empty
                ' too, but both cells still take the normal colors.
                If value(index2).name = displayNameArray(0) Then
                    grid(col, row).Value = ""

                Else
                    grid(col, row).Value = value(index2).name
                End If
                grid(col, row).Style.BackColor = value(index2).backColor
                grid(col, row).Style.ForeColor = value(index2).foreColor
                grid(col, row).ToolTipText = value(index2).toolTip
                grid.CellBorderStyle = DataGridViewCellBorderStyle.None
                grid(col + 1, row).Value = value(index2).value
                grid(col + 1, row).Style.ForeColor = value(index2).foreColor
                grid(col + 1, row).Style.BackColor = value(index2).backColor
                grid(col + 1, row).ToolTipText = value(index2).toolTip

                index2 += 1
            Next
        Next
        With grid
            For row = 0 To .RowCount - 1
                For col = 0 To .ColumnCount - 1
                    .Item(col, row).Style.SelectionBackColor = .Item(col, row).Style.BackColor
                    .Item(col, row).Style.SelectionForeColor = .Item(col, row).Style.ForeColor
                Next
            Next

        End With
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Turns the size code into rows and name and value pairs; codes 0 to 22 give 1 to 6 rows with
    ''' up to 12 positions, and any other code falls back to 1 by 1. For example, code 8 gives 2
    ''' rows and 3 pairs, so the grid gets 6 columns. Row heights and column widths are not set
    ''' here, so callers that change the size call moveGrid afterwards.
    ''' </summary>
    Private Sub loadData()
        Select Case myDisplaySize(myIndex)
            Case 0
                numRows = 1
                numCols = 1
            Case 1
                numRows = 1
                numCols = 2
            Case 2
                numRows = 1
                numCols = 3
            Case 3
                numRows = 1
                numCols = 4
            Case 4
                numRows = 1
                numCols = 5
            Case 5
                numRows = 1
                numCols = 6
            Case 6
                numRows = 2
                numCols = 1
            Case 7
                numRows = 2
                numCols = 2
            Case 8
                numRows = 2
                numCols = 3
            Case 9
                numRows = 2
                numCols = 4
            Case 10
                numRows = 2
                numCols = 5
            Case 11
                numRows = 2
                numCols = 6
            Case 12
                numRows = 3
                numCols = 1
            Case 13
                numRows = 3
                numCols = 2
            Case 14
                numRows = 3
                numCols = 3
            Case 15
                numRows = 3
                numCols = 4
            Case 16
                numRows = 4
                numCols = 1
            Case 17
                numRows = 4
                numCols = 2
            Case 18
                numRows = 4
                numCols = 3
            Case 19
                numRows = 5
                numCols = 1
            Case 20
                numRows = 5
                numCols = 2
            Case 21
                numRows = 6
                numCols = 1
            Case 22
                numRows = 6
                numCols = 2

            Case Else
                numRows = 1
                numCols = 1
        End Select


        ' Two grid columns per pair, one for the name and one for the value.
        grid.ColumnCount = numCols * 2
        grid.RowCount = numRows

        ' Names are set here, not in updateValues, so a change of code only shows after loadData
        ' runs.
        For i = 0 To UBound(value)
            value(i).name = displayNameArray(myDisplayNames(i, myIndex))
        Next


        For row = 0 To grid.RowCount - 1
            For col = 0 To grid.ColumnCount - 1

                ' A new Font is created for each cell on each reload, so a font change reaches the
                ' cells added by a size change.
                grid(col, row).Style.Font = New Font("Arial", displayFontSize, FontStyle.Regular)
            Next
        Next
        menuInlcudeDigital.Checked = myDisplayIncludeDigital(myIndex)
        ' A layout read from a file or a standard display changes the size, so the menu follows.
        displaySizeCombo.SelectedIndex = myDisplaySize(myIndex)

        ' Fills the resized grid with current values and colors, which also refreshes the form.
        updateValues()

    End Sub

    ''' <summary>
    ''' Ignored until setup is done. After that, each resize rescales the cells and refills them,
    ''' and the Refresh repaints the indicator strip at its new position.
    ''' </summary>
    Private Sub frmDisplay_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If setupFlag = False Then
            moveGrid()
            updateValues()
            Me.Refresh()
        End If
    End Sub
    Private Sub frm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        ' this should save the postion and size of the window if the user moves or resizes
        SaveFormPosition()
        Me.Refresh()

    End Sub
    ''' <summary>
    ''' Paints the indicator strip that moveGrid leaves under the grid, and only when the strip is
    ''' enabled. Circle diameter is the label's text height divided by 1.4, centred on that text,
    ''' starting 10 pixels after it and spaced by diameter plus 6. For example, a text height of 14
    ''' gives a diameter of 10, drawn 2 pixels below the label top, with circles 16 pixels apart.
    ''' </summary>
    Private Sub drawInputs(e As Graphics)

        If myDisplayIncludeDigital(myIndex) = False Then Exit Sub

        Dim brushYellow As New System.Drawing.SolidBrush(Color.Yellow)
        Dim brushRed As New System.Drawing.SolidBrush(Color.Red)
        Dim brushGreen As New System.Drawing.SolidBrush(Color.LimeGreen)
        Dim penArrow As New Pen(Color.Black)
        Dim brushGray As New System.Drawing.SolidBrush(Color.Gray)
        Dim x, y, size As Single
        Dim stringSize As SizeF
        Dim inputMask As Byte
        Dim index As Integer
        Dim columnNumber As Integer
        Dim displayStatus As Byte


        stringSize = e.MeasureString(myLabel(0).Text, myLabel(0).Font)
        size = CType(stringSize.Height / 1.4, Single)
        y = CType(myLabel(0).Top + (stringSize.Height - size) / 2, Single)

        columnNumber = 0

        For index = 0 To UBound(engineData.digitalInputType)
            ' One bit per input: index 0 tests mask 1 and index 3 tests mask 8. The circle is
            ' green when that bit is set in inputStatus and gray otherwise.
            inputMask = CType(2 ^ index, Byte)
            x = CType(myLabel(0).Left + stringSize.Width + 10 + ((size + 6) * columnNumber), Single)

            If (inputMask And realTimeData.inputStatus) Then
                e.FillEllipse(brushGreen, x, y, size, size)
                e.DrawEllipse(penArrow, x, y, size, size)
            Else
                e.FillEllipse(brushGray, x, y, size, size)
                e.DrawEllipse(penArrow, x, y, size, size)
            End If
            columnNumber += 1
            ' Leaves an empty slot after the fourth input, so the fifth circle starts two steps to
            ' the right.
            If index = 3 Then
                columnNumber += 1
            End If

        Next


        stringSize = e.MeasureString(myLabel(1).Text, myLabel(1).Font)
        size = CType(stringSize.Height / 1.4, Single)
        y = CType(myLabel(1).Top + (stringSize.Height - size) / 2, Single)

        columnNumber = 0
        ' Relay outputs are shown as one circle at the first slot after the second label.
        x = CType(myLabel(1).Left + stringSize.Width + 10 + ((size + 6) * columnNumber), Single)

        If realTimeData.digitalOutputEnableFlag > 0 Then
            If realTimeData.outputStatus > 0 Then
                displayStatus = 1 ' green
            Else
                displayStatus = 2 ' gray

            End If
        Else
            displayStatus = 3 'yellow
        End If
        ' When the ECU is offline the relay circle is gray, whatever the output flags say.
        If ecuOnline = False Then displayStatus = 2
        Select Case displayStatus
            Case 1 ' green
                e.FillEllipse(brushGreen, x, y, size, size)
                e.DrawEllipse(penArrow, x, y, size, size)
            Case 2  ' gray
                e.FillEllipse(brushGray, x, y, size, size)
                e.DrawEllipse(penArrow, x, y, size, size)
            Case 3 ' yellow
                e.FillEllipse(brushYellow, x, y, size, size)
                e.DrawEllipse(penArrow, x, y, size, size)
            Case Else
                Debug.Print("Unknown Case drawInputs")
        End Select
        ' Brushes and the pen are made on each paint and disposed here, so nothing is held between
        ' paints.
        brushYellow.Dispose()
        brushRed.Dispose()
        brushGreen.Dispose()
        penArrow.Dispose()
        brushGray.Dispose()

    End Sub
    ''' <summary>
    ''' Each Refresh call in this form raises Paint, which redraws the indicators over the form
    ''' surface.
    ''' </summary>
    Private Sub frmDisplay_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        drawInputs(e.Graphics)

    End Sub


    ''' <summary>
    ''' The handler toggles the check itself and then stores it. Only the layout changes, so
    ''' moveGrid and a repaint are enough, with no data reload.
    ''' </summary>
    Private Sub menuInlcudeDigital_Click(sender As Object, e As EventArgs) Handles menuInlcudeDigital.Click
        menuInlcudeDigital.Checked = Not menuInlcudeDigital.Checked
        If setupFlag Then Exit Sub
        myDisplayIncludeDigital(myIndex) = menuInlcudeDigital.Checked
        moveGrid()
        Me.Refresh()


    End Sub
    ''' <summary>
    ''' Preset layout with the digital strip and size code 8 (2 rows of 3 pairs). Positions 0 to 6
    ''' get fixed codes, and the other positions keep their current codes. The font is left as it
    ''' is. createDisplayNameArray runs last so each position combo shows its new code.
    ''' </summary>
    Private Sub menuDefault1_Click(sender As Object, e As EventArgs) Handles menuDefault1.Click


        myDisplayIncludeDigital(myIndex) = True
        myDisplaySize(myIndex) = 8
        myDisplayNames(0, myIndex) = 1
        myDisplayNames(1, myIndex) = 4
        myDisplayNames(2, myIndex) = 8
        myDisplayNames(3, myIndex) = 10
        myDisplayNames(4, myIndex) = 3
        myDisplayNames(5, myIndex) = 9
        myDisplayNames(6, myIndex) = 6
        loadData()
        moveGrid()
        createDisplayNameArray()
    End Sub

    ''' <summary>
    ''' Same size and strip as the first preset, but positions 0 to 8 are set, including code 11
    ''' (Lambda or AFR) and the two temperature compensation codes 15 and 16.
    ''' </summary>
    Private Sub menuDefault2_Click(sender As Object, e As EventArgs) Handles menuDefault2.Click
        myDisplaySize(myIndex) = 8
        myDisplayIncludeDigital(myIndex) = True
        myDisplayNames(0, myIndex) = 1
        myDisplayNames(1, myIndex) = 4
        myDisplayNames(2, myIndex) = 11
        myDisplayNames(3, myIndex) = 3
        myDisplayNames(4, myIndex) = 8
        myDisplayNames(5, myIndex) = 9
        myDisplayNames(6, myIndex) = 6
        myDisplayNames(7, myIndex) = 15
        myDisplayNames(8, myIndex) = 16
        loadData()
        moveGrid()
        createDisplayNameArray()

    End Sub

    ''' <summary>
    ''' Writes this window's layout in the order menuRead reads it back: size, font, digital flag,
    ''' then one name code for each index of the first dimension of myDisplayNames.
    ''' </summary>
    Private Sub menuSave_Click(sender As Object, e As EventArgs) Handles menuSave.Click

        Dim mySaveFileDialog As New SaveFileDialog

        mySaveFileDialog.InitialDirectory = directoryForPeDisp
        mySaveFileDialog.Filter = "peDisp Files (*.peDisp)|*.peDisp|All Files (*.*)|*.*"
        mySaveFileDialog.AddExtension = True
        Dim response As DialogResult = mySaveFileDialog.ShowDialog(Me)
        If response = System.Windows.Forms.DialogResult.OK Then

            ' FileInfo.OpenWrite opens an existing file without truncating it, so the old file is
            ' deleted first; otherwise a shorter layout would leave old bytes at the end.
            If FileExists(mySaveFileDialog.FileName) Then
                File.Delete(mySaveFileDialog.FileName)
            End If

            Dim fileName As String = mySaveFileDialog.FileName 'Path for file
            Dim fileToWriteTo As FileInfo = New FileInfo(fileName)
            'Write the data
            directoryForPeDisp = Path.GetDirectoryName(fileName)

            Using binWriter As BinaryWriter = New BinaryWriter(fileToWriteTo.OpenWrite)
                binWriter.Write(myDisplaySize(myIndex))
                binWriter.Write(myDisplayFont(myIndex))
                binWriter.Write(myDisplayIncludeDigital(myIndex))
                For i As Integer = 0 To UBound(myDisplayNames)
                    binWriter.Write(myDisplayNames(i, myIndex))

                Next
                binWriter.Close()
            End Using

        End If

    End Sub

    ''' <summary>
    ''' Reads the layout in the order menuSave writes it. Each name byte is read in its own Try, so
    ''' a short file leaves the remaining positions with their current codes. Failures elsewhere,
    ''' such as a missing header byte, go to the outer Catch and show a message box, and fields read
    ''' before the failure keep their new values.
    ''' </summary>
    Private Sub menuRead_Click(sender As Object, e As EventArgs) Handles menuRead.Click
        Dim myOpenFileDialog As New OpenFileDialog

        myOpenFileDialog.InitialDirectory = directoryForPeDisp
        myOpenFileDialog.Filter = "peDisp Files (*.peDisp)|*.peDisp|All Files (*.*)|*.*"
        Try
            If myOpenFileDialog.ShowDialog(Me) = DialogResult.OK Then

                Dim fileName As String = myOpenFileDialog.FileName 'Path for file
                Dim fileToReadFrom As FileInfo = New FileInfo(fileName)
                directoryForPeDisp = Path.GetDirectoryName(fileName)

                Using binReader As BinaryReader = New BinaryReader(fileToReadFrom.OpenRead)
                    myDisplaySize(myIndex) = binReader.ReadByte
                    myDisplayFont(myIndex) = binReader.ReadByte
                    myDisplayIncludeDigital(myIndex) = binReader.ReadBoolean
                    For i As Integer = 0 To UBound(myDisplayNames)
                        Try
                            myDisplayNames(i, myIndex) = binReader.ReadByte
                        Catch
                        End Try
                    Next
                    binReader.Close()
                End Using
            End If

            ' These steps sit outside the dialog test, so they also run after Cancel and reapply
            ' the current settings.
            displayFontSize = displayFontArray(myDisplayFont(myIndex))
            ' myDisplayFont is updated before the combo is set, so the font handler sees equal
            ' indexes and returns, and loadData runs just once, on the next line.
            displayFontCombo.SelectedIndex = myDisplayFont(myIndex)
            loadData()
            moveGrid()
            createDisplayNameArray()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Holds the contents of one display position: loadData sets name, and updateValues sets the
    ''' rest and copies them into the position's name cell and value cell.
    ''' </summary>
    Private Structure valueStruct
        Dim name As String
        Dim value As String
        Dim backColor As Color
        Dim foreColor As Color
        Dim toolTip As String
    End Structure

End Class
