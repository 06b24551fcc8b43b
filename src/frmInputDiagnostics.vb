' Shows a read-only diagnostic grid of live engine inputs, with one row per sensor or switch and
' columns for raw bits, voltage and calibrated value. SetupWindow restores the saved placement
' from the shared saveWindow entry for this form, then calls SetupFrame, which builds the grid and
' fills it once through UpdateValues. After that, UpdateValues can be called again to refresh the
' cells from the shared realTimeData and engineData. Resizing keeps the grid inset 10 pixels on
' each side, and the end of a resize stores the new bounds. Closing can be turned into hiding, so
' the same instance can be shown again.
Imports System.ComponentModel

Public Class frmInputDiagnostics
    ''' <summary>
    ''' Index of this form's entry in saveWindow, also the value written to windowWithFocus while
    ''' the form is active.
    ''' </summary>
    Private windowNumber As Integer
    Private setupFlag As Boolean
    Private grid As New statusGrid
    Public gridBackColor As Color
    Public gridForeColor As Color
    ''' <summary>
    ''' Grid row for each parameter. Row 0 holds the column headers, and LAST_ROW must equal the
    ''' highest row because it sets RowCount. A new row needs its own constant, and LAST_ROW must be
    ''' raised to match.
    ''' </summary>
    Private Const TPS_ROW As Integer = 1
    Private Const MAP_ROW As Integer = 2
    Private Const AIR_ROW As Integer = 3
    Private Const WATER_ROW As Integer = 4
    Private Const BATTERY_ROW As Integer = 5
    Private Const SENSOR_1_ROW As Integer = 6
    Private Const SENSOR_2_ROW As Integer = 7
    Private Const SENSOR_3_ROW As Integer = 8
    Private Const LAMBDA_ROW As Integer = 9
    Private Const OIL_PRESSURE_ROW As Integer = 10
    Private Const OIL_TEMP_ROW As Integer = 11
    Private Const FUEL_PRESSURE_ROW As Integer = 12
    Private Const DIGITAL_1_ROW As Integer = 13
    Private Const DIGITAL_2_ROW As Integer = 14
    Private Const LAST_ROW As Integer = 14


    Public Sub New()

        InitializeComponent()
        windowNumber = 22

    End Sub
    Private Sub frmActivated(sender As Object, e As EventArgs) Handles Me.Activated

        windowWithFocus = 22

    End Sub
    Private Sub frmDeactivate(sender As Object, e As EventArgs) Handles Me.Deactivate

        windowWithFocus = 0

    End Sub

    Private Sub frmFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Only a close by the user marks the window as not open. A close for any other reason
        ' leaves the open flag set, so the window still counts as open.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        ' The window state is saved for every close reason, so SetupWindow can restore it.
        saveWindow(windowNumber).windowState = Me.WindowState
        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' the instance and its grid stay alive for reuse.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub
    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True
        ' Saved position is applied only in the Normal state. The size is always reset to 610 by
        ' 400 rather than taken from the saved width and height.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = 610
            Me.Height = 400
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True
        setupFlag = True
        ' SetupFrame adds the grid to the form's controls, so the grid's placement and size are
        ' set after this call.
        SetupFrame()
        setupFlag = False
        grid.Location = New Point(10, 10)
        grid.Width = Me.ClientSize.Width - 20
        grid.Height = Me.ClientSize.Height - 20
        grid.ReadOnly = True
        grid.ScrollBars = ScrollBars.None

    End Sub
    Public Sub SaveFormPosition()

        ' Bounds are stored only in the Normal state, so maximized or minimized bounds never
        ' overwrite the last normal placement.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    Private Sub frmInputDiagnostics_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        ' Keeps a 10-pixel margin around the grid. For example, a client width of 594 gives a grid
        ' width of 574.
        grid.Location = New Point(10, 10)
        grid.Width = Me.ClientSize.Width - 20
        grid.Height = Me.ClientSize.Height - 20

    End Sub

    Private Sub frm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd

        Debug.Print(Me.ClientSize.ToString)
        ' Bounds are saved once when the resize or move ends, not on every Resize event.
        SaveFormPosition()
        Me.Refresh()

    End Sub
    Private Sub SetupFrame()

        Me.Text = "Input Diagnostics"
        Me.gridBackColor = Color.LightBlue
        Me.gridForeColor = Color.Black
        Me.Controls.Add(grid)
        grid.Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        ' Six columns are created but only Parameter, Voltage and Calibrated stay visible. Bits
        ' (column 1) is filled by UpdateValues but hidden, and columns 4 and 5 are hidden and
        ' never written.
        grid.ColumnCount = 6
        ' One header row plus rows 1 through LAST_ROW, which gives 15 rows.
        grid.RowCount = LAST_ROW + 1
        grid.Visible = True
        grid.Item(0, 0).Value = "Parameter"
        grid.Columns(0).Width = 180
        grid.Item(1, 0).Value = "Bits"
        grid.Columns(1).Width = 135
        grid.Item(2, 0).Value = "Voltage"
        grid.Columns(2).Width = 135
        grid.Item(3, 0).Value = "Calibrated"
        grid.Columns(3).Width = 135
        grid.Columns.Item(1).Visible = False
        grid.Columns.Item(4).Visible = False
        grid.Columns.Item(5).Visible = False
        ' Fills the grid once right after it is built, so the window never shows empty value
        ' cells.
        UpdateValues()

    End Sub
    Public Sub UpdateValues()

        ' Selecting all cells and then clearing the selection leaves no cell highlighted after
        ' each refresh.
        grid.SelectAll()
        grid.ClearSelection()
        Dim tempUnitsString As String
        ' A systemTempType of 0 labels temperatures in Fahrenheit. Any other value labels them in
        ' Celsius.
        If engineData.systemTempType = 0 Then
            tempUnitsString = " (" & myDegChar & "F)"
        Else
            tempUnitsString = " (" & myDegChar & "C)"
        End If

        'TPS
        grid.Item(0, TPS_ROW).Value = "TPS"
        ' A sensor type or channel above zero counts as configured. Otherwise the value cells are
        ' blanked, so values from an earlier configuration do not linger.
        If engineData.tpsSensorType > 0 Then
            grid.Item(1, TPS_ROW).Value = realTimeData.tps.raw.ToString("F0")
            ' The voltage comes from the raw bits through BitsToVolts. CUShort rounds to the
            ' nearest integer and throws OverflowException when raw is outside 0 to 65535.
            grid.Item(2, TPS_ROW).Value = (BitsToVolts(CUShort(realTimeData.tps.raw)).ToString("F2") & " (V)")
            ' F1 gives one decimal place, so 12.345 shows as "12.3 (%)".
            grid.Item(3, TPS_ROW).Value = realTimeData.tps.cal.ToString("F1") & " (%)"
        Else
            grid.Item(1, TPS_ROW).Value = ""
            grid.Item(2, TPS_ROW).Value = ""
            grid.Item(3, TPS_ROW).Value = ""
        End If

        'MAP
        grid.Item(0, MAP_ROW).Value = "MAP"
        If engineData.mapSensorType > 0 Then
            grid.Item(1, MAP_ROW).Value = realTimeData.map.raw.ToString("F0")
            grid.Item(2, MAP_ROW).Value = (BitsToVolts(CUShort(realTimeData.map.raw)).ToString("F2") & " (V)")
            ' A systemPressureType of 0 labels pressures in psi. Any other value labels them in
            ' kPa. The same rule applies to fuel and oil pressure below.
            If engineData.systemPressureType = 0 Then
                grid.Item(3, MAP_ROW).Value = realTimeData.map.cal.ToString("F1") & " (psi)"
            Else
                grid.Item(3, MAP_ROW).Value = realTimeData.map.cal.ToString("F1") & " (kPa)"
            End If
        Else
            grid.Item(1, MAP_ROW).Value = ""
            grid.Item(2, MAP_ROW).Value = ""
            grid.Item(3, MAP_ROW).Value = ""
        End If

        'Air Temp
        grid.Item(0, AIR_ROW).Value = "Air Temp"
        If engineData.airTempSensorChannel > 0 Then
            grid.Item(1, AIR_ROW).Value = realTimeData.air.raw.ToString("F0")
            grid.Item(2, AIR_ROW).Value = (BitsToVolts(CUShort(realTimeData.air.raw)).ToString("F2") & " (V)")
            ' F0 rounds temperatures to whole degrees, so 87.6 shows as 88 followed by the unit
            ' suffix chosen above.
            grid.Item(3, AIR_ROW).Value = realTimeData.air.cal.ToString("F0") & tempUnitsString
        Else
            grid.Item(1, AIR_ROW).Value = ""
            grid.Item(2, AIR_ROW).Value = ""
            grid.Item(3, AIR_ROW).Value = ""
        End If

        ' Coolant Temp
        grid.Item(0, WATER_ROW).Value = "Coolant Temp"
        If engineData.waterTempSensorChannel > 0 Then
            grid.Item(1, WATER_ROW).Value = realTimeData.water.raw.ToString("F0")
            grid.Item(2, WATER_ROW).Value = (BitsToVolts(CUShort(realTimeData.water.raw)).ToString("F2") & " (V)")
            grid.Item(3, WATER_ROW).Value = realTimeData.water.cal.ToString("F0") & tempUnitsString
        Else
            grid.Item(1, WATER_ROW).Value = ""
            grid.Item(2, WATER_ROW).Value = ""
            grid.Item(3, WATER_ROW).Value = ""
        End If

        ' Oil Temp
        grid.Item(0, OIL_TEMP_ROW).Value = "Oil Temp"
        If engineData.oilTempSensorChannel > 0 Then
            grid.Item(1, OIL_TEMP_ROW).Value = realTimeData.oilTemperature.raw.ToString("F0")
            grid.Item(2, OIL_TEMP_ROW).Value = (BitsToVolts(CUShort(realTimeData.oilTemperature.raw)).ToString("F2") & " (V)")
            grid.Item(3, OIL_TEMP_ROW).Value = realTimeData.oilTemperature.cal.ToString("F0") & tempUnitsString
        Else
            grid.Item(1, OIL_TEMP_ROW).Value = ""
            grid.Item(2, OIL_TEMP_ROW).Value = ""
            grid.Item(3, OIL_TEMP_ROW).Value = ""
        End If

        ' Battery
        grid.Item(0, BATTERY_ROW).Value = "Battery"
        ' Battery, the three user sensors and both switches are written with no configuration
        ' check.
        grid.Item(1, BATTERY_ROW).Value = realTimeData.battery.raw.ToString("F0")
        ' The Voltage column holds the pin voltage worked out from the bits. The Calibrated column
        ' holds cal, which is also labeled in volts.
        grid.Item(2, BATTERY_ROW).Value = (BitsToVolts(CUShort(realTimeData.battery.raw)).ToString("F2") & " (V)")
        grid.Item(3, BATTERY_ROW).Value = realTimeData.battery.cal.ToString("F1") & " (V)"

        ' Sensor #1
        grid.Item(0, SENSOR_1_ROW).Value = "Sensor 1"
        grid.Item(1, SENSOR_1_ROW).Value = realTimeData.userAnalog(0).raw.ToString("F0")
        ' For the user sensors, cal goes straight into the Voltage column without BitsToVolts, and
        ' the Calibrated column is left empty.
        grid.Item(2, SENSOR_1_ROW).Value = realTimeData.userAnalog(0).cal.ToString("F2") & " (V)"

        ' Sensor #2
        grid.Item(0, SENSOR_2_ROW).Value = "Sensor 2"
        grid.Item(1, SENSOR_2_ROW).Value = realTimeData.userAnalog(1).raw.ToString("F0")
        grid.Item(2, SENSOR_2_ROW).Value = realTimeData.userAnalog(1).cal.ToString("F2") & " (V)"

        ' Sensor #3
        grid.Item(0, SENSOR_3_ROW).Value = "Sensor 3"
        grid.Item(1, SENSOR_3_ROW).Value = realTimeData.userAnalog(2).raw.ToString("F0")
        grid.Item(2, SENSOR_3_ROW).Value = realTimeData.userAnalog(2).cal.ToString("F2") & " (V)"

        ' Lambda
        grid.Item(0, LAMBDA_ROW).Value = "Lambda"

        If engineData.lambdaSensorChannel > 0 Then
            ' The lambda raw value is formatted directly as volts with no bits conversion. The
            ' Bits column is never written for this row.
            grid.Item(2, LAMBDA_ROW).Value = realTimeData.lambda.raw.ToString("F2") & "(V)"
            ' The number format and the unit text both come from realTimeData.lambda, so the
            ' decimal places and the unit follow that structure rather than fixed strings.
            grid.Item(3, LAMBDA_ROW).Value = realTimeData.lambda.cal.ToString(realTimeData.lambda.format) & realTimeData.lambda.unit
        Else
            grid.Item(2, LAMBDA_ROW).Value = ""
            grid.Item(3, LAMBDA_ROW).Value = ""
        End If

        ' Digital #1
        grid.Item(0, DIGITAL_1_ROW).Value = "Switch #1"
        ' Switch states go into the Voltage column as whole numbers.
        grid.Item(2, DIGITAL_1_ROW).Value = realTimeData.digitalInput(0).ToString("F0")

        ' Digital #2
        grid.Item(0, DIGITAL_2_ROW).Value = "Switch #2"
        grid.Item(2, DIGITAL_2_ROW).Value = realTimeData.digitalInput(1).ToString("F0")

        ' Fuel Pressure
        grid.Item(0, FUEL_PRESSURE_ROW).Value = "Fuel Pressure"
        If engineData.fuelPressureSensorChannel > 0 Then
            ' The fuel pressure raw value is shown with two decimals as a voltage without
            ' BitsToVolts. The calibrated pressure is rounded to a whole number.
            grid.Item(2, FUEL_PRESSURE_ROW).Value = realTimeData.fuelPressure.raw.ToString("F2") & " (V)"
            If engineData.systemPressureType = 0 Then
                grid.Item(3, FUEL_PRESSURE_ROW).Value = realTimeData.fuelPressure.cal.ToString("F0") & " (psi)"
            Else
                grid.Item(3, FUEL_PRESSURE_ROW).Value = realTimeData.fuelPressure.cal.ToString("F0") & " (kPa)"
            End If
        Else
            ' This branch also clears the Bits column, which the configured branch never writes.
            grid.Item(1, FUEL_PRESSURE_ROW).Value = ""
            grid.Item(2, FUEL_PRESSURE_ROW).Value = ""
            grid.Item(3, FUEL_PRESSURE_ROW).Value = ""
        End If

        ' Oil Pressure
        grid.Item(0, OIL_PRESSURE_ROW).Value = "Oil Pressure"
        If engineData.oilPressureSensorChannel > 0 Then

            ' Oil pressure follows the same scheme as fuel pressure: raw as volts with two
            ' decimals, calibrated pressure as a whole number.
            grid.Item(2, OIL_PRESSURE_ROW).Value = realTimeData.oilPressure.raw.ToString("F2") & " (V)"

            If engineData.systemPressureType = 0 Then
                grid.Item(3, OIL_PRESSURE_ROW).Value = realTimeData.oilPressure.cal.ToString("F0") & " (psi)"
            Else
                grid.Item(3, OIL_PRESSURE_ROW).Value = realTimeData.oilPressure.cal.ToString("F0") & " (kPa)"
            End If
        Else
            grid.Item(1, OIL_PRESSURE_ROW).Value = ""
            grid.Item(2, OIL_PRESSURE_ROW).Value = ""
            grid.Item(3, OIL_PRESSURE_ROW).Value = ""
        End If

    End Sub
End Class
