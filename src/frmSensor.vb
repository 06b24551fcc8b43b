''' <summary>
''' Builds the sensor setup window and keeps its controls in step with the shared engineData record,
''' sending edits to the unit through WriteSensorBlock and, for thermistor tables,
''' WriteTemperatureArray. SetupWindow builds every frame once through SetupFrame while setupFlag is
''' True, then clears the flag and calls UpdateValues, which loads engineData into the combos and
''' text boxes. After that, each selection or LostFocus handler converts its control's value and
''' stores and writes it only when it differs from engineData; most then call the Update routine for
''' their frame, so visibility, enabled state and label text follow the new setting. The filter and
''' out-of-range control arrays are created without a parent and adopted by the MAP, TPS and lambda
''' frames. The form's position and window state persist in saveWindow slot 32.
''' </summary>
Public Class frmSensor
    Private windowNumber As Integer
    Private setupFlag As Boolean
    '-----------------------------------------------
    Public mapFrame As MyFrameBox
    ''' <summary>
    ''' Four labels. Entries 0 and 1 caption the out-of-range limit boxes, which UpdateMap always
    ''' hides. Entries 2 and 3 caption the calibration pressures at 0.5 V and 4.5 V.
    ''' </summary>
    Private maplabel(3) As System.Windows.Forms.Label
    ''' <summary>
    ''' The selected index is the MAP sensor type stored in engineData.mapSensorType.
    ''' </summary>
    Private mapCombo As MyComboBox
    ''' <summary>
    ''' Four boxes whose Tag equals their index: 0 and 1 hold the lower and upper out-of-range
    ''' limits, 2 and 3 the lower and upper calibration points.
    ''' </summary>
    Private mapText(3) As MyTextBox
    '-----------------------------------------------
    Private filterCombo(7) As MyComboBox
    ''' <summary>
    ''' Eight labels with the text "Filter", paired by index with filterCombo; an index's label and
    ''' combo are always moved and hidden together.
    ''' </summary>
    Private filterLabel(7) As System.Windows.Forms.Label
    '-----------------------------------------------
    Public unitFrame As MyFrameBox
    ''' <summary>
    ''' Three combos: 0 selects the system pressure unit, 1 the temperature unit and 2 the lambda
    ''' display type. Their Tag equals their index.
    ''' </summary>
    Private unitCombo(2) As MyComboBox
    ''' <summary>
    ''' Entries 0 and 1 caption the stoichiometric ratio boxes; entry 2 is the multi-line list of
    ''' common ratios placed to their right.
    ''' </summary>
    Private unitLabel(2) As System.Windows.Forms.Label
    ''' <summary>
    ''' Both boxes edit the single field engineData.lambdaStochRatio, held in hundredths.
    ''' </summary>
    Private unitText(1) As MyTextBox
    '-----------------------------------------------
    Public tpsFrame As MyFrameBox
    ''' <summary>
    ''' The selected index is engineData.tpsSensorType, where type 0 hides the voltage rows.
    ''' </summary>
    Private tpsCombo As MyComboBox
    ''' <summary>
    ''' Entries 0 to 3 caption tpsText by the same index; entry 4 has no box and shows the live TPS
    ''' voltage.
    ''' </summary>
    Private tpsLabel(4) As System.Windows.Forms.Label
    ''' <summary>
    ''' Tags 0 to 3 select the closed-throttle volts, full-throttle volts, low limit and high limit
    ''' in TpsTextLostFocus.
    ''' </summary>
    Private tpsText(3) As MyTextBox
    '-----------------------------------------------
    Public airFrame As MyFrameBox
    ''' <summary>
    ''' Three labels showing the thermistor resistance at 0, 20 and 80 °C, read from row 0 of
    ''' engineData.tempSensorResistance.
    ''' </summary>
    Private airlabel(2) As System.Windows.Forms.Label
    ''' <summary>
    ''' The selected index is engineData.airTempSensorType; only type 0 enables the Calibrate
    ''' button.
    ''' </summary>
    Private airTypeCombo As MyComboBox
    ''' <summary>
    ''' The selected index is engineData.airTempSensorChannel; channel 0 hides the rest of the air
    ''' frame.
    ''' </summary>
    Private airChannelCombo As MyComboBox
    ''' <summary>
    ''' Opens the thermistor calibration dialog for row 0, then refreshes the air frame.
    ''' </summary>
    Private airButton As System.Windows.Forms.Button
    '-----------------------------------------------
    Public waterFrame As MyFrameBox
    ''' <summary>
    ''' Same layout as airlabel, using row 1 of tempSensorResistance.
    ''' </summary>
    Private waterlabel(2) As System.Windows.Forms.Label
    Private waterTypeCombo As MyComboBox
    Private waterChannelCombo As MyComboBox
    Private waterButton As System.Windows.Forms.Button
    '-----------------------------------------------
    Public oilTempFrame As MyFrameBox
    ''' <summary>
    ''' Same layout as airlabel, using row 2 of tempSensorResistance.
    ''' </summary>
    Private oilTemplabel(2) As System.Windows.Forms.Label
    Private oilTempTypeCombo As MyComboBox
    Private oilTempChannelCombo As MyComboBox
    Private oilTempButton As System.Windows.Forms.Button
    '-----------------------------------------------
    Private lambdaFrame As MyFrameBox
    ''' <summary>
    ''' The selected index is engineData.lambdaSensorChannel; only channels 1 to 3 show the type
    ''' combo and calibration rows.
    ''' </summary>
    Private lambdaChannelCombo As MyComboBox
    ''' <summary>
    ''' Captions for the lambda values read at 0 V and 5 V.
    ''' </summary>
    Private lambdaLabel(1) As System.Windows.Forms.Label
    ''' <summary>
    ''' Tag 0 edits lambda1Cal_0V and Tag 1 edits lambda1Cal_5V.
    ''' </summary>
    Private lambdaText(1) As MyTextBox
    ''' <summary>
    ''' Types 0 and 1 carry fixed calibrations that updateLambda imposes; other types keep the
    ''' values typed into lambdaText.
    ''' </summary>
    Private lambdaTypeCombo As MyComboBox
    '-----------------------------------------------
    Private outOfRangeLabel(7) As System.Windows.Forms.Label
    ''' <summary>
    ''' Eight boxes whose Tag equals their index, matching the cases in outOfRangeText_LostFocus.
    ''' </summary>
    Private outOfRangeText(7) As MyTextBox
    '-----------------------------------------------
    Private oilPressureFrame As MyFrameBox
    ''' <summary>
    ''' The selected index is engineData.oilPressureSensorChannel; channel 0 hides
    ''' oilPressureTypeCombo.
    ''' </summary>
    Private oilPressureChannelCombo As MyComboBox
    ''' <summary>
    ''' The selected index is engineData.oilPressureSensorType, with items from
    ''' pressureSensorTypeArray.
    ''' </summary>
    Private oilPressureTypeCombo As MyComboBox
    '-----------------------------------------------
    Private fuelPressureFrame As MyFrameBox
    ''' <summary>
    ''' The selected index is engineData.fuelPressureSensorChannel; channel 0 hides
    ''' fuelPressureTypeCombo.
    ''' </summary>
    Private fuelPressureChannelCombo As MyComboBox
    ''' <summary>
    ''' The selected index is engineData.fuelPressureSensorType, with items from
    ''' pressureSensorTypeArray.
    ''' </summary>
    Private fuelPressureTypeCombo As MyComboBox
    '-----------------------------------------------
    ' forms code
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Setup Sensors"
        ' Slot 32 of saveWindow holds this form's position and state; frmActivated uses the same
        ' number for windowWithFocus.
        windowNumber = 32
        ' Stays True until SetupFrame has built every control. The selection handlers test it, so
        ' filling the combos during construction never writes to the unit. SetupWindow clears it
        ' before the first UpdateValues, because updateOil, updateFuel and the lambda/AFR label
        ' text in UpdateUnits act only once it is False.
        setupFlag = True
    End Sub
    '-----------------------------------------------
    Private Sub frmActivated(sender As Object, e As System.EventArgs) Handles Me.Activated
        ' Uses the same number as windowNumber; it is cleared to 0 on deactivation.
        windowWithFocus = 32
    End Sub
    Private Sub frmDeactivate(sender As Object, e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub
    Private Sub frmFormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            ' Only a close by the user marks the window as closed in saveWindow; other close
            ' reasons leave the stored open flag unchanged.
            saveWindow(windowNumber).open = False
        End If
        ' The window state is stored on every close reason, so the next SetupWindow restores it
        ' even when the open flag was left unchanged.
        saveWindow(windowNumber).windowState = Me.WindowState
        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden. The
        ' same instance keeps its built controls, and because setupFlag stays False, the next
        ' SetupWindow does not build them again.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Shows the form. It marks slot 32 open, restores the saved position, builds the controls only
    ''' on the first call, reloads every control from engineData and then makes the form visible.
    ''' Calling it again on a hidden instance skips the build and only refreshes values.
    ''' </summary>
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            ' Position and size are applied only in Normal state, and the fixed size replaces the
            ' designer's 296x239. The saved window state is assigned afterwards.
            Me.ClientSize = New Point(790, 615)
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        If setupFlag = True Then
            ' Layout is suspended while SetupFrame adds several dozen controls and resumed once
            ' the values are loaded, so layout logic does not run after each addition.
            Me.SuspendLayout()
            SetupFrame()
            ' Cleared before UpdateValues so the update routines that depend on it run. The combo
            ' handlers raised by UpdateValues find engineData already equal to the new selection
            ' and write nothing.
            setupFlag = False
            UpdateValues()
            Me.ResumeLayout()
        Else
            ' On later calls the controls already exist. Reloading still raises combo handlers
            ' wherever an index changes, but each compares with engineData first and writes
            ' nothing when they match.
            UpdateValues()
        End If
        ' Setting Visible shows the form without a modal loop; frmFormClosing may hide it again
        ' instead of disposing it.
        Me.Visible = True
    End Sub
    ''' <summary>
    ''' Width and height are stored, but SetupWindow restores only top and left and then applies its
    ''' own fixed client size.
    ''' </summary>
    Public Sub SaveFormPosition()
        ' Only Normal-state bounds are stored, so a maximized or minimized form does not overwrite
        ' the saved position.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    '-----------------------------------------------
    Private Sub frm_ResizeEnd(sender As Object, e As System.EventArgs) Handles Me.ResizeEnd
        ' ResizeEnd is also raised when the user finishes moving the form, so dragging the window
        ' updates the saved position too.
        SaveFormPosition()
        ' Forces an immediate repaint of the form and its child frames once the move or resize
        ' ends.
        Me.Refresh()
    End Sub
    '-----------------------------------------------
    Private Sub SetupFrame()
        ' Order matters here. setupFilter and setupOutOfRange must run before SetupMap, SetupTps
        ' and setupLambda, which move filterCombo and outOfRange entries into their frames and
        ' would find Nothing otherwise. SetupUnitsFrame runs first while outOfRangeLabel is still
        ' empty; that works only because UpdateUnits skips those labels while setupFlag is True.
        ' moveframes runs last because it reads the sizes of the frames built above.
        SetupUnitsFrame()
        setupFilter()
        setupOutOfRange()
        SetupMap()
        SetupTps()
        ' Air, coolant and oil temperature frames use only their own controls and shared lookup
        ' arrays; they take no filter or out-of-range entries.
        SetupAir()
        SetupWater()
        setupLambda()
        setupOilPressure()
        SetupOilTemp()
        setupFuelPressure()
        moveframes()
    End Sub
    Private Sub moveframes()
        ' Positions are chained, with each frame placed from an edge of one placed before it, so
        ' frame sizes must be final and this order kept. TPS, air and oil temperature run down the
        ' left under the units frame. MAP sits right of TPS, coolant right of air, and lambda, oil
        ' pressure and fuel pressure stack right of MAP.
        unitFrame.Location = New Point(10, 10)
        ' A fixed width of 770 puts the units frame's right edge at 780, within the 790-pixel
        ' client width SetupWindow sets. The three columns below end at 730: TPS from 10 to 260,
        ' MAP from 270 to 520 and lambda from 530 to 730.
        unitFrame.Width = 510 + 260
        ' With the units frame 125 high starting at 10, its bottom is 135, so the TPS frame starts
        ' at y = 145.
        tpsFrame.Location = New Point(10, unitFrame.Bottom + 10)

        ' MAP shares the TPS top and starts at x = 270, since TPS is 250 wide from x = 10.
        mapFrame.Location = New Point(tpsFrame.Right + 10, tpsFrame.Top)


        ' TPS is 100 high, so the air frame starts at 145 + 100 + 10 = 255; at 160 high it ends at
        ' 415, putting oil temperature at 425 with its bottom at 585.
        airFrame.Location = New Point(10, tpsFrame.Bottom + 10)
        waterFrame.Location = New Point(airFrame.Right + 10, airFrame.Top)
        oilTempFrame.Location = New Point(10, airFrame.Bottom + 10)
        ' The lambda column lines up with the TPS top, so the lambda, oil pressure and fuel
        ' pressure frames run from y 145 to 290, 300 to 445 and 455 to 600.
        lambdaFrame.Location = New Point(mapFrame.Right + 10, tpsFrame.Top)
        ' The size is fixed here, after setupLambda has placed its controls, so it ignores the
        ' contents. The 180-pixel combos at x 10 fit inside the 200-pixel width, and oil and fuel
        ' pressure copy this size.
        lambdaFrame.Size = New Point(200, 145)
        oilPressureFrame.Location = New Point(lambdaFrame.Left, lambdaFrame.Bottom + 10)
        oilPressureFrame.Size = lambdaFrame.Size
        fuelPressureFrame.Location = New Point(oilPressureFrame.Left, oilPressureFrame.Bottom + 10)
        fuelPressureFrame.Size = lambdaFrame.Size
    End Sub
    ''' <summary>
    ''' Builds the lambda frame: channel combo, type combo, two calibration rows, and filter entry 5
    ''' adopted from setupFilter. The frame's size and position come later from moveframes.
    ''' </summary>
    Private Sub setupLambda()
        lambdaFrame = New MyFrameBox
        Me.Controls.Add(lambdaFrame)
        lambdaFrame.Text = "Wideband Lambda/AFR Sensor"
        '-----------------------------------------------
        lambdaChannelCombo = New MyComboBox
        lambdaFrame.Controls.Add(lambdaChannelCombo)
        lambdaChannelCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        lambdaChannelCombo.Location = New Point(10, 20)
        lambdaChannelCombo.Width = 180
        lambdaChannelCombo.Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        lambdaChannelCombo.Items.Clear()

        Dim i As Integer
        ' The stored index is assigned before the handler is attached, so this initial selection
        ' writes nothing.
        For i = 0 To UBound(lambdaChannelArray)
            lambdaChannelCombo.Items.Add(lambdaChannelArray(i).ToString)
        Next
        lambdaChannelCombo.SelectedIndex = engineData.lambdaSensorChannel
        AddHandler lambdaChannelCombo.SelectedIndexChanged, AddressOf LambdaChannelComboSelectedIndexChanged
        '-----------------------------------------------
        lambdaTypeCombo = New MyComboBox
        lambdaFrame.Controls.Add(lambdaTypeCombo)
        ' The type combo receives no index here. Its first selection comes from updateLambda
        ' inside UpdateValues, after setupFlag is False, and the handler then finds engineData
        ' already equal and writes nothing.
        With lambdaTypeCombo
            .Location = New Point(10, lambdaChannelCombo.Bottom + 5)
            .Width = lambdaChannelCombo.Width
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            For i = 0 To UBound(lambdaTypeArray)
                .Items.Add(lambdaTypeArray(i))
            Next
            AddHandler .SelectedIndexChanged, AddressOf LambdaTypeComboSelectedIndexChanged
        End With


        '-----------------------------------------------
        Dim mySpace As Single
        Dim myY As Integer
        Dim offset As Integer
        mySpace = 25
        myY = lambdaTypeCombo.Bottom - 20
        offset = 0

        For i = 0 To 1
            lambdaLabel(i) = New System.Windows.Forms.Label
            ' Labels sit LabelToTextBoxOffset lower than their boxes. Rows are 25 pixels apart and
            ' start at the type combo's bottom, since myY subtracts the 20 that is added back
            ' here.
            lambdaLabel(i).Location = New Point(10, 20 + myY + mySpace * (i + offset) + LabelToTextBoxOffset)
            lambdaLabel(i).AutoSize = True
            lambdaLabel(i).Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            lambdaFrame.Controls.Add(lambdaLabel(i))
            lambdaText(i) = New MyTextBox
            lambdaText(i).Location = New Point(130, 20 + myY + mySpace * (i + offset))
            lambdaText(i).TextAlign = HorizontalAlignment.Center
            ' Tag selects lambda1Cal_0V (0) or lambda1Cal_5V (1) in lambdaTextBoxLostFocus.
            lambdaText(i).Tag = i
            lambdaText(i).Width = 60
            lambdaFrame.Controls.Add(lambdaText(i))
            ' Edits are committed when a box loses focus, not on each keystroke.
            AddHandler lambdaText(i).LostFocus, AddressOf lambdaTextBoxLostFocus
            If i = 1 Then
                offset = -1
            End If
        Next
        lambdaLabel(0).Text = "Lambda at 0 (V)"
        lambdaLabel(1).Text = "Lambda at 5 (V)"

        ' Index 5 is the entry filterComboSelectedIndexChanged maps to lambda1FilterType. Adding
        ' the detached pair here gives it a parent inside this frame.
        i = 5
        lambdaFrame.Controls.Add(filterLabel(i))
        lambdaFrame.Controls.Add(filterCombo(i))

        filterCombo(i).Width = 90
        ' The filter row takes the third row slot, below the two calibration rows.
        filterLabel(i).Location = New Point(10, 20 + myY + (2) * mySpace)
        ' With myY equal to the type combo's bottom minus 20, the rows land at that bottom plus 0,
        ' 25 and 50, and the filter takes the last.
        filterCombo(i).Location = New Point(100, 20 + myY + (2) * mySpace)

    End Sub
    ''' <summary>
    ''' Builds the oil pressure frame with a channel combo and a type combo. No index is set and
    ''' adding items selects nothing, so no handler fires until updateOil assigns the stored indexes
    ''' once setupFlag is False.
    ''' </summary>
    Private Sub setupOilPressure()
        oilPressureFrame = New MyFrameBox
        Me.Controls.Add(oilPressureFrame)
        With oilPressureFrame
            .Text = "Oil Pressure"
        End With
        '-----------------------------------------------
        oilPressureChannelCombo = New MyComboBox
        oilPressureFrame.Controls.Add(oilPressureChannelCombo)
        With oilPressureChannelCombo
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Width = 180
            .Location = New Point(10, 20)
            .Items.Clear()
            Dim i As Integer
            For i = 0 To UBound(sensorChannelArray)
                .Items.Add(sensorChannelArray(i))
            Next
            AddHandler .SelectedIndexChanged, AddressOf oilPressureChannelCombo_SelectedIndexChanged
        End With
        '-----------------------------------------------
        oilPressureTypeCombo = New MyComboBox
        oilPressureFrame.Controls.Add(oilPressureTypeCombo)
        With oilPressureTypeCombo
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Width = 180
            ' The type combo sits 10 pixels under the channel combo, on the same left edge and at
            ' the same 180-pixel width.
            .Location = New Point(10, oilPressureChannelCombo.Bottom + 10)
            .Items.Clear()
            Dim i As Integer
            For i = 0 To UBound(pressureSensorTypeArray)
                .Items.Add(pressureSensorTypeArray(i))
            Next
            AddHandler .SelectedIndexChanged, AddressOf oilPressureTypeCombo_SelectedIndexChanged
        End With
        '-----------------------------------------------
    End Sub
    ''' <summary>
    ''' Mirrors setupOilPressure for the fuel pressure sensor. updateFuel fills in the selections.
    ''' </summary>
    Private Sub setupFuelPressure()
        fuelPressureFrame = New MyFrameBox
        Me.Controls.Add(fuelPressureFrame)
        With fuelPressureFrame
            .Text = "Fuel Pressure"
        End With
        '-----------------------------------------------
        fuelPressureChannelCombo = New MyComboBox
        fuelPressureFrame.Controls.Add(fuelPressureChannelCombo)
        With fuelPressureChannelCombo
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Width = 180
            .Location = New Point(10, 20)
            .Items.Clear()
            Dim i As Integer
            For i = 0 To UBound(sensorChannelArray)
                .Items.Add(sensorChannelArray(i))
            Next
            AddHandler .SelectedIndexChanged, AddressOf fuelPressureChannelCombo_SelectedIndexChanged
        End With
        '-----------------------------------------------
        fuelPressureTypeCombo = New MyComboBox
        fuelPressureFrame.Controls.Add(fuelPressureTypeCombo)
        With fuelPressureTypeCombo
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Width = 180
            .Location = New Point(10, fuelPressureChannelCombo.Bottom + 10)
            .Items.Clear()
            Dim i As Integer
            For i = 0 To UBound(pressureSensorTypeArray)
                .Items.Add(pressureSensorTypeArray(i))
            Next
            AddHandler .SelectedIndexChanged, AddressOf fuelPressureTypeCombo_SelectedIndexChanged
        End With
        '-----------------------------------------------
    End Sub
    '-----------------------------------------------
    Private Sub SetupAir()
        ' Builds the air temperature frame: channel and type combos, a Calibrate button and three
        ' resistance labels. Controls are created first and placed afterwards, because each
        ' position is taken from the Bottom of the control above it.
        airFrame = New MyFrameBox
        Me.Controls.Add(airFrame)
        airFrame.Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        airFrame.Width = 250
        airFrame.Height = 160
        airFrame.Text = "Air Temperature "
        '-----------------------------------------------
        airChannelCombo = New MyComboBox
        airFrame.Controls.Add(airChannelCombo)
        With airChannelCombo
            ' Both combos span the frame less a 10-pixel margin on each side, 230 pixels for the
            ' 250-pixel frame.
            .Width = airFrame.Width - 20
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            Dim i As Integer
            For i = 0 To UBound(tempSensorChannelArray)
                airChannelCombo.Items.Add(tempSensorChannelArray(i).ToString)
            Next
            AddHandler .SelectedIndexChanged, AddressOf AirChannelComboSelectedIndexChanged
        End With
        '-----------------------------------------------
        airTypeCombo = New MyComboBox
        airFrame.Controls.Add(airTypeCombo)
        With airTypeCombo
            .Width = airFrame.Width - 20
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            Dim i As Integer
            For i = 0 To UBound(tempSensorArray)
                .Items.Add(tempSensorArray(i).ToString)
            Next
            AddHandler .SelectedIndexChanged, AddressOf AirTypeComboSelectedIndexChanged
        End With
        '-----------------------------------------------
        airButton = New Button
        airFrame.Controls.Add(airButton)
        With airButton
            .Text = "Calibrate"
            AddHandler .Click, AddressOf airButtonClick
        End With
        '-----------------------------------------------
        Dim i1 As Integer
        For i1 = 0 To UBound(airlabel)
            airlabel(i1) = New System.Windows.Forms.Label
            airFrame.Controls.Add(airlabel(i1))
            airlabel(i1).AutoSize = True
        Next


        ' The channel combo comes first and the type combo 10 pixels below it, so rows read
        ' channel, type, then the three resistance labels.
        airChannelCombo.Location = New Point(10, 20)
        airTypeCombo.Location = New Point(10, airChannelCombo.Bottom + 10)

        airlabel(0).Location = New Point(10, airTypeCombo.Bottom + 10)

        ' Each resistance label is placed 10 pixels under the bottom of the one above it.
        For i1 = 1 To 2
            airlabel(i1).Location = New Point(10, airlabel(i1 - 1).Bottom + 10)
        Next

        ' The button sits 10 pixels in from the frame's right edge, level with the 20 °C label and
        ' raised by LabelToTextBoxOffset.
        airButton.Location = New Point(airFrame.Width - airButton.Width - 10, airlabel(1).Top - LabelToTextBoxOffset)

    End Sub

    Private Sub airButtonClick(sender As Object, e As System.EventArgs)
        ' Index 0 matches the air row of tempSensorResistance. It is set before the modal dialog
        ' opens, and UpdateAir runs only after the dialog closes.
        thermistorCalIndex = 0
        frmSensor1.ShowDialog(Me)
        UpdateAir()
    End Sub
    ''' <summary>
    ''' Tag 0 and 1 edit the air temperature lower and upper bounds through TemperatureToEcuUnits,
    ''' writing only on change. Tags 2 to 6 do nothing, and any other tag shows a message.
    ''' </summary>
    Private Sub AirTextLostFocus(sender As Object, e As System.EventArgs)
        Dim myVal As Short
        Dim myText As MyTextBox
        myText = DirectCast(sender, MyTextBox)
        Dim i As Integer
        i = myText.Tag
        Select Case i
            Case 0
                myVal = TemperatureToEcuUnits(myText.SingleValue)
                If myVal <> engineData.airTempLowerBounds Then
                    engineData.airTempLowerBounds = myVal
                    WriteSensorBlock()
                End If
            Case 1
                myVal = TemperatureToEcuUnits(myText.SingleValue)
                If myVal <> engineData.airTempUpperBounds Then
                    engineData.airTempUpperBounds = myVal
                    WriteSensorBlock()
                End If
            Case 2

            Case 3
            Case 4
            Case 5
            Case 6
            Case Else
                MsgBox("Not Defined")
        End Select
    End Sub
    '--------------
    Private Sub waterButtonClick(sender As Object, e As System.EventArgs)
        ' Index 1 is the coolant row.
        thermistorCalIndex = 1
        frmSensor1.ShowDialog(Me)
        UpdateWater()
    End Sub
    ''' <summary>
    ''' Converts the text before checking the tag, then stores the coolant lower (Tag 0) or upper
    ''' (Tag 1) bound only if it changed; any other tag shows a message.
    ''' </summary>
    Private Sub WaterTextLostFocus(sender As Object, e As System.EventArgs)
        Dim myIndex As Integer
        Dim myVal As Short
        Dim myText As MyTextBox
        myText = DirectCast(sender, MyTextBox)
        myIndex = myText.Tag
        myVal = TemperatureToEcuUnits(myText.SingleValue)
        Select Case myIndex
            Case 0
                If myVal <> engineData.waterTempLowerBounds Then
                    engineData.waterTempLowerBounds = myVal
                    WriteSensorBlock()
                End If
            Case 1
                If myVal <> engineData.waterTempUpperBounds Then
                    engineData.waterTempUpperBounds = myVal
                    WriteSensorBlock()
                End If
            Case Else
                MsgBox("waterTempLostFocus: Not Defined")
        End Select
    End Sub

    Private Sub UpdateAir()
        ' Assigning the index raises the combo handler only when it changes. engineData already
        ' matches, so the handler writes nothing, and its nested UpdateAir ends because assigning
        ' the same index raises no further event.
        airTypeCombo.SelectedIndex = engineData.airTempSensorType
        ' The type index is assigned before the channel, so the type combo already holds its
        ' stored value when the channel handler, if raised, calls UpdateAir again.
        airChannelCombo.SelectedIndex = engineData.airTempSensorChannel
        Dim myDegF As String
        Dim show As Boolean
        ' Channel 0 means no air sensor: the type combo, resistance labels and Calibrate button
        ' are hidden.
        If engineData.airTempSensorChannel = 0 Then
            show = False
        Else
            show = True
        End If
        Dim i As Integer
        For i = 0 To UBound(airlabel)
            airlabel(i).Visible = show
        Next
        airTypeCombo.Visible = show
        If show = True Then
            If engineData.systemTempType = 0 Then
                myDegF = myDegChar & "F"
            Else
                myDegF = myDegChar & "C"
            End If


            With airlabel(0)
                ' Resistances come from row 0 of tempSensorResistance, one for each fixed point at
                ' 0, 20 and 80 °C. The labels always show both scales, whatever systemTempType is.
                .Text = " 0" & myDegChar & "C ( 32" & myDegChar & "F) " & " ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(0, 0)) & " Ohms"
            End With
            With airlabel(1)
                .Text = "20" & myDegChar & "C ( 68" & myDegChar & "F) " & " ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(0, 1)) & " Ohms"
            End With
            With airlabel(2)
                .Text = "80" & myDegChar & "C (176" & myDegChar & "F) " & " ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(0, 2)) & " Ohms"
            End With
            airButton.Visible = True
            ' Calibrate is enabled only for sensor type 0.
            If engineData.airTempSensorType = 0 Then
                airButton.Enabled = True
            Else
                airButton.Enabled = False
            End If
        Else
            airTypeCombo.Visible = False
            airButton.Visible = False
            Dim i1 As Integer
            For i1 = 0 To UBound(airlabel)
                airlabel(i1).Visible = False
            Next
        End If
    End Sub
    '________________________________________________________________________________________
    Private Sub SetupWater()
        ' Mirrors SetupAir for the coolant sensor, with its own combos, Calibrate button and
        ' resistance labels wired to the water handlers.
        waterFrame = New MyFrameBox
        Me.Controls.Add(waterFrame)
        waterFrame.Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        waterFrame.Width = 250
        waterFrame.Height = 160
        waterFrame.Text = "Coolant Temperature "
        '-----------------------------------------------------------
        waterChannelCombo = New MyComboBox
        waterFrame.Controls.Add(waterChannelCombo)
        With waterChannelCombo
            .Width = waterFrame.Width - 20
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            Dim i As Integer
            For i = 0 To UBound(tempSensorChannelArray)
                waterChannelCombo.Items.Add(tempSensorChannelArray(i).ToString)
            Next
            AddHandler .SelectedIndexChanged, AddressOf waterChannelComboSelectedIndexChanged
        End With
        '-----------------------------------------------
        waterTypeCombo = New MyComboBox
        waterFrame.Controls.Add(waterTypeCombo)
        With waterTypeCombo
            .Width = waterFrame.Width - 20
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            Dim i As Integer
            For i = 0 To UBound(tempSensorArray)
                .Items.Add(tempSensorArray(i).ToString)
            Next
            AddHandler .SelectedIndexChanged, AddressOf waterTypeComboSelectedIndexChanged
        End With
        '-----------------------------------------------
        waterButton = New Button
        waterFrame.Controls.Add(waterButton)
        With waterButton
            .Text = "Calibrate"
            AddHandler .Click, AddressOf waterButtonClick
        End With
        '-----------------------------------------------
        Dim i1 As Integer
        For i1 = 0 To UBound(waterlabel)
            waterlabel(i1) = New System.Windows.Forms.Label
            waterFrame.Controls.Add(waterlabel(i1))
            waterlabel(i1).AutoSize = True
        Next


        waterChannelCombo.Location = New Point(10, 20)
        waterTypeCombo.Location = New Point(10, waterChannelCombo.Bottom + 10)

        waterlabel(0).Location = New Point(10, waterTypeCombo.Bottom + 10)

        For i1 = 1 To 2
            waterlabel(i1).Location = New Point(10, waterlabel(i1 - 1).Bottom + 10)
        Next

        ' The Calibrate button is placed as in the air frame: right-aligned and level with the 20
        ' °C label.
        waterButton.Location = New Point(waterFrame.Width - waterButton.Width - 10, waterlabel(1).Top - LabelToTextBoxOffset)
    End Sub

    Private Sub updateOil()
        If setupFlag = False Then
            Debug.Print("updateOil")
            ' Does nothing while setupFlag is True. SetupWindow clears the flag before the first
            ' UpdateValues, so the combos still receive their stored indexes. The type combo is
            ' hidden for channel 0.
            Me.oilPressureChannelCombo.SelectedIndex = engineData.oilPressureSensorChannel
            Me.oilPressureTypeCombo.SelectedIndex = engineData.oilPressureSensorType
            Dim show As Boolean
            If engineData.oilPressureSensorChannel = 0 Then
                show = False
            Else
                show = True
            End If
            Me.oilPressureTypeCombo.Visible = show
        End If

    End Sub
    Private Sub updateFuel()
        If setupFlag = False Then
            Debug.Print("updateFuel")
            ' Same rule as updateOil.
            Me.fuelPressureChannelCombo.SelectedIndex = engineData.fuelPressureSensorChannel
            Me.fuelPressureTypeCombo.SelectedIndex = engineData.fuelPressureSensorType
            Dim show As Boolean
            If engineData.fuelPressureSensorChannel = 0 Then
                show = False
            Else
                show = True
            End If
            Me.fuelPressureTypeCombo.Visible = show
        End If

    End Sub

    '____________________________________________________________________________________________
    Private Sub SetupTps()
        ' Height 100 fits the combo row and the two voltage rows whose boxes sit at y 50 and 75.
        ' Rows 2 to 5 lie below the frame edge, and UpdateTps keeps all of them hidden.
        tpsFrame = New MyFrameBox
        Me.Controls.Add(tpsFrame)
        tpsFrame.Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        tpsFrame.Width = 250
        tpsFrame.Height = 100
        tpsFrame.Text = "TPS "
        '-----------------------------------------------
        tpsCombo = New MyComboBox
        tpsFrame.Controls.Add(tpsCombo)
        tpsCombo.Location = New Point(10, 20)
        ' The combo is 130 pixels wide, leaving room for the live voltage label to its right.
        tpsCombo.Width = tpsFrame.Width - 120
        tpsCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        tpsCombo.Items.Clear()
        Dim i As Integer
        For i = 0 To UBound(tpsSensorArray)
            tpsCombo.Items.Add(tpsSensorArray(i).ToString)
        Next
        ' Assigned before AddHandler, so no write is triggered during construction.
        tpsCombo.SelectedIndex = engineData.tpsSensorType
        AddHandler tpsCombo.SelectedIndexChanged, AddressOf TpsComboSelectedIndexChanged

        For i = 0 To 3
            tpsLabel(i) = New System.Windows.Forms.Label
            tpsFrame.Controls.Add(tpsLabel(i))
            tpsLabel(i).AutoSize = True
            tpsText(i) = New MyTextBox
            tpsFrame.Controls.Add(tpsText(i))
            ' Tag carries the row index that TpsTextLostFocus uses to pick the engineData field.
            tpsText(i).Tag = i
            AddHandler tpsText(i).LostFocus, AddressOf TpsTextLostFocus

        Next
        ' The fifth label has no text box; UpdateTpsVoltage rewrites its text with the current
        ' reading.
        tpsLabel(4) = New System.Windows.Forms.Label
        tpsFrame.Controls.Add(tpsLabel(4))
        tpsLabel(4).AutoSize = True

        Dim mySpace As Single
        ' Half the height difference between text box and label centres each label on its row. For
        ' example, a 20-pixel box and a 13-pixel label give 3.5. Rows are 25 pixels apart starting
        ' at y = 50.
        mySpace = (tpsText(0).Height - tpsLabel(0).Height) / 2
        For i = 0 To 3
            tpsLabel(i).Location = New Point(10, 50 + 25 * i + mySpace)
            tpsText(i).Location = New Point(180, 50 + 25 * i)
            tpsText(i).Width = 60
        Next
        tpsLabel(0).Text = "  0% Throttle Voltage"
        tpsLabel(1).Text = "100% Throttle Voltage"
        tpsLabel(2).Text = "Low Out Of Range Limit (V)"
        tpsLabel(3).Text = "High Out Of Range Limit (V)"
        tpsLabel(4).Text = "TPS Voltage"
        ' The live voltage label starts at x 150, 10 pixels past the combo's right edge at 140.
        tpsLabel(4).Location = New Point(tpsCombo.Right + 10, 20)

        ' The filter and out-of-range rows take slots 4 and 5, below the four voltage rows.
        i = 3
        tpsFrame.Controls.Add(filterLabel(i))
        tpsFrame.Controls.Add(filterCombo(i))

        filterCombo(i).Width = 90
        ' The filter row lands at y 150 and the out-of-range row below it at y 175.
        filterLabel(i).Location = New Point(10, 50 + mySpace + (4) * 25)
        filterCombo(i).Location = New Point(150, 50 + (4) * 25)


        ' Index 3 is the entry outOfRangeText_LostFocus maps to tpsSensorOutOfRangeValue, stored
        ' through PercentToEcuUnits.
        i = 3
        tpsFrame.Controls.Add(outOfRangeLabel(i))
        tpsFrame.Controls.Add(outOfRangeText(i))
        outOfRangeLabel(i).Text = "Out of Range (%)"

        outOfRangeLabel(i).Location = New Point(10, 50 + mySpace + (5) * 25)
        outOfRangeText(i).Location = New Point(180, 50 + 5 * 25)
    End Sub

    ''' <summary>
    ''' Formats realTimeData.tpsVolts to two decimals, so 0.4567 shows as "TPS Voltage 0.46". There
    ''' is no setupFlag test, so SetupTps must already have created tpsLabel(4).
    ''' </summary>
    Public Sub UpdateTpsVoltage()
        tpsLabel(4).Text = "TPS Voltage " & realTimeData.tpsVolts.ToString("F2")
    End Sub
    ''' <summary>
    ''' Tag selects the field: 0 closed-throttle volts, 1 full-throttle volts, 2 low out-of-range
    ''' limit, 3 high out-of-range limit. Writes happen only on change, so leaving a box unedited
    ''' sends nothing.
    ''' </summary>
    Private Sub TpsTextLostFocus(sender As Object, e As System.EventArgs)
        Dim myVal As Short
        Dim myText As MyTextBox
        myText = DirectCast(sender, MyTextBox)
        Dim myIndex As Integer
        myIndex = myText.Tag

        ' The conversion is done once before the Select, so all four boxes share the same 0 to 5 V
        ' scaling.
        myVal = VoltsToEcuUnits(myText.SingleValue, 5)
        Select Case myIndex
            Case 0
                If myVal <> engineData.tpsSensorMinVolts Then
                    engineData.tpsSensorMinVolts = myVal
                    WriteSensorBlock()
                End If
            Case 1
                If myVal <> engineData.tpsSensorMaxVolts Then
                    engineData.tpsSensorMaxVolts = myVal
                    WriteSensorBlock()
                End If
            Case 2
                If myVal <> engineData.tpsSensorLowerBounds Then
                    engineData.tpsSensorLowerBounds = myVal
                    WriteSensorBlock()
                End If
            Case 3
                If myVal <> engineData.tpsSensorUpperBounds Then
                    engineData.tpsSensorUpperBounds = myVal
                    WriteSensorBlock()
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Voltage rows show only for a TPS type other than 0. The out-of-range limit rows, the filter
    ''' and the out-of-range value are hidden for every type.
    ''' </summary>
    Private Sub UpdateTps()
        Dim show As Boolean
        If engineData.tpsSensorType = 0 Then
            show = False
        Else
            show = True
        End If
        Dim i As Integer
        For i = 0 To 3
            tpsLabel(i).Visible = show
            tpsText(i).Visible = show
        Next
        tpsLabel(2).Visible = False
        tpsLabel(3).Visible = False
        tpsText(2).Visible = False
        tpsText(3).Visible = False

        ' The live voltage label follows the same rule as the calibration rows and appears only
        ' for a nonzero TPS type.
        tpsLabel(4).Visible = show

        filterCombo(3).Visible = False
        filterLabel(3).Visible = False
        outOfRangeLabel(3).Visible = False
        outOfRangeText(3).Visible = False

        ' When the index already matches, no event is raised. Otherwise
        ' TpsComboSelectedIndexChanged finds engineData equal, writes nothing, and calls UpdateTps
        ' once more, where the same index raises no further event.
        tpsCombo.SelectedIndex = engineData.tpsSensorType

        i = 0
        With tpsText(i)
            ' Each voltage box accepts 0 to 5 and shows two decimals of the stored value converted
            ' by EcuUnitsToVolts.
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.tpsSensorMinVolts)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
        i = 1
        With tpsText(i)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.tpsSensorMaxVolts)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
        i = 2
        With tpsText(i)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.tpsSensorLowerBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
        i = 3
        With tpsText(i)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.tpsSensorUpperBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
        i = 3
        With outOfRangeText(i)
            ' The out-of-range percentage accepts -3000 to 3000 and shows one decimal.
            .myMaxValue = 3000
            .myMinValue = -3000
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.tpsSensorOutOfRangeValue)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
    End Sub
    '--------------------------------------------------------------------------------------------------------------------
    Private Sub SetupUnitsFrame()
        ' Builds the display units frame. It is the only setup routine that loads values straight
        ' away, because its closing UpdateUnits call sets the three unit combos and the ratio
        ' boxes before the other frames exist.
        unitFrame = New MyFrameBox
        Me.Controls.Add(unitFrame)
        unitFrame.Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        unitFrame.Height = 125
        unitFrame.Text = "Display Units "
        Dim i As Integer
        For i = 0 To UBound(unitCombo)
            unitCombo(i) = New MyComboBox
            unitFrame.Controls.Add(unitCombo(i))
            ' Combos 0 and 1 stack on the left at y 20 and 50; combo 2 goes to (250, 20).
            If i < 2 Then
                unitCombo(i).Location = New Point(10, 20 + i * 30)
            ElseIf i = 3 Then
                unitCombo(i).Location = New Point(10, 80)
            Else
                unitCombo(i).Location = New Point(250, 20)
            End If
            unitCombo(i).Width = 200
            unitCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
            unitCombo(i).Items.Clear()
            unitCombo(i).Tag = i
        Next

        For i = 0 To UBound(unitLabel)
            unitLabel(i) = New System.Windows.Forms.Label
            unitFrame.Controls.Add(unitLabel(i))
            With unitLabel(i)
                .AutoSize = True
                .Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            End With

        Next
        ' Labels 0 and 1 share the same caption; UpdateUnits keeps label 1 and its box hidden.
        unitLabel(0).Text = "Stoichiometric Air-Fuel Ratio"
        unitLabel(1).Text = "Stoichiometric Air-Fuel Ratio"
        unitLabel(2).Text = _
         "Common Stoichiometric Air-Fuel Ratios" & vbCrLf & _
         "14.7 - Gasoline" & vbCrLf & _
         "15.5 - LPG" & vbCrLf & _
         "6.4 - Methanol" & vbCrLf & _
         "9.0 - Ethanol" & vbCrLf & _
         "17.2 - CNG" & vbCrLf & _
         "14.6 - Diesel"

        unitLabel(0).Location = New Point(250, 20 + 30)
        unitLabel(1).Location = New Point(250, 20 + 25 * 2)
        ' The reference list starts at x 560, 10 pixels above the first combo row.
        unitLabel(2).Location = New Point(250 + 300 + 10, 20 - 10)

        For i = 0 To UBound(unitText)
            unitText(i) = New MyTextBox
            unitFrame.Controls.Add(unitText(i))
            With unitText(i)
                .Width = 60
                .Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
                .TextAlign = Windows.Forms.HorizontalAlignment.Center
                ' The ratio box accepts 0 to 20 and shows two decimals, matching the hundredths
                ' that unitTextLostFocus stores.
                .myMaxValue = 20
                .myMinValue = 0
                ' Box positions depend on unitLabel(1).Right and on each label's Top, so the
                ' labels must already have text and a position. unitLabel(0) is moved 5 pixels
                ' down only after the boxes are placed.
                .Location = New Point(unitLabel(1).Right + 10, unitLabel(i).Top + LabelToTextBoxOffset)
                .myFormat = "F2"
                .Tag = i
                AddHandler unitText(i).LostFocus, AddressOf unitTextLostFocus
            End With
        Next

        unitLabel(0).Location = New Point(250, 25 + 30)
        ' Widens the lambda display combo so it ends level with the ratio box's right edge.
        unitCombo(2).Width = unitText(0).Right - unitLabel(0).Left
        unitCombo(0).Items.Clear()
        Dim i1 As Integer
        For i1 = 0 To UBound(systemPressureTypeArray)
            unitCombo(0).Items.Add(systemPressureTypeArray(i1).ToString)
        Next
        unitCombo(1).Items.Clear()
        For i1 = 0 To UBound(systemTemperatureTypeArray)
            unitCombo(1).Items.Add(systemTemperatureTypeArray(i1).ToString)
        Next
        unitCombo(2).Items.Clear()
        For i1 = 0 To UBound(lambdaDisplayTypeArray)
            unitCombo(2).Items.Add(lambdaDisplayTypeArray(i1).ToString)
        Next

        ' The handlers are attached after the items exist and before UpdateUnits selects them. The
        ' pressure handler then does nothing while setupFlag is True, but the temperature and
        ' lambda handlers still refresh the other forms.
        AddHandler unitCombo(0).SelectedIndexChanged, AddressOf PressureUnitComboSelectedIndexChanged
        AddHandler unitCombo(1).SelectedIndexChanged, AddressOf TemperatureUnitComboSelectedIndexChanged
        AddHandler unitCombo(2).SelectedIndexChanged, AddressOf lambdaUnitComboSelectedIndexChanged

        ' This is the only update routine called during SetupFrame; every other frame waits for
        ' UpdateValues.
        UpdateUnits()
    End Sub
    ''' <summary>
    ''' Mirrors UpdateAir for the coolant sensor, reading row 1 of tempSensorResistance and the
    ''' water channel and type.
    ''' </summary>
    Private Sub UpdateWater()
        waterTypeCombo.SelectedIndex = engineData.waterTempSensorType
        waterChannelCombo.SelectedIndex = engineData.waterTempSensorChannel
        Dim myDegF As String
        Dim show As Boolean
        If engineData.waterTempSensorChannel = 0 Then
            show = False
        Else
            show = True
        End If
        Dim i As Integer
        For i = 0 To UBound(waterlabel)
            waterlabel(i).Visible = show
        Next
        waterTypeCombo.Visible = show
        If show = True Then
            If engineData.systemTempType = 0 Then
                myDegF = myDegChar & "F"
            Else
                myDegF = myDegChar & "C"
            End If
            With waterlabel(0)
                .Text = " 0" & myDegChar & "C ( 32" & myDegChar & "F) " & " ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(1, 0)) & " Ohms"
            End With
            With waterlabel(1)
                .Text = "20" & myDegChar & "C ( 68" & myDegChar & "F) " & " ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(1, 1)) & " Ohms"
            End With
            With waterlabel(2)
                .Text = "80" & myDegChar & "C (176" & myDegChar & "F) " & " ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(1, 2)) & " Ohms"
            End With
            waterButton.Visible = True

            If engineData.waterTempSensorType = 0 Then
                waterButton.Enabled = True
            Else
                waterButton.Enabled = False
            End If
        Else
            waterTypeCombo.Visible = False
            waterButton.Visible = False
            Dim i1 As Integer
            For i1 = 0 To UBound(waterlabel)
                waterlabel(i1).Visible = False
            Next
        End If
    End Sub
    Private Sub UpdateUnits()
        ' Each assignment raises that combo's handler only when the index changes; the handler
        ' then finds engineData equal and writes nothing.
        unitCombo(0).SelectedIndex = engineData.systemPressureType
        unitCombo(1).SelectedIndex = engineData.systemTempType
        unitCombo(2).SelectedIndex = engineData.lambdaDisplayType
        ' Hundredths back to the ratio, so 1470 shows as 14.70.
        unitText(0).myValue = engineData.lambdaStochRatio / 100
        unitText(1).myValue = engineData.lambdaStochRatio / 100
        ' Format with the "F2" myFormat set in SetupUnitsFrame gives two decimals, so 1470
        ' hundredths displays as 14.70.
        unitText(0).Text = Format(unitText(0).myValue, unitText(0).myFormat)
        unitText(1).Text = Format(unitText(1).myValue, unitText(1).myFormat)
        Dim enabled As Boolean

        ' Display type 0 disables the ratio entry; any other type enables it.
        If engineData.lambdaDisplayType = 0 Then
            enabled = False
        Else
            enabled = True
        End If
        unitLabel(0).Enabled = enabled
        unitLabel(1).Enabled = enabled
        unitText(0).Enabled = enabled
        unitText(1).Enabled = enabled
        ' The second ratio box and its label are hidden on every refresh, leaving box 0 as the
        ' only visible editor.
        unitText(1).Visible = False
        unitLabel(1).Visible = False

        ' outOfRangeLabel is still Nothing when SetupUnitsFrame calls this during setup, so the
        ' label text is set only once setupFlag is False.
        If setupFlag = False Then
            If engineData.lambdaDisplayType = 0 Then
                outOfRangeLabel(5).Text = "Out of Range Value (Lambda)"
                outOfRangeLabel(6).Text = "Out of Range Value (Lambda)"
            Else
                outOfRangeLabel(5).Text = "Out of Range Value (AFR)"
                outOfRangeLabel(6).Text = "Out of Range Value (AFR)"
            End If
        End If

    End Sub
    ''' <summary>
    ''' Reloads every frame from engineData. SetupWindow calls it, and so do the lambda type and
    ''' channel handlers after a change; any combo whose index changes raises its handler, which
    ''' compares with engineData before writing.
    ''' </summary>
    Private Sub UpdateValues()
        UpdateUnits()
        UpdateMap()
        UpdateTps()
        UpdateAir()
        UpdateWater()
        updateLambda()
        updateOil()
        UpdateOilTemp()
        updateFuel()
        ' filterCombo(4) has no stored field and always shows the first filter type.
        filterCombo(0).SelectedIndex = engineData.airTempFilterType
        ' These assignments raise filterComboSelectedIndexChanged only when an index changes, and
        ' it writes nothing because the value already matches engineData.
        filterCombo(1).SelectedIndex = engineData.waterTempFilterType
        filterCombo(2).SelectedIndex = engineData.mapFilterType
        filterCombo(3).SelectedIndex = engineData.tpsFilterType
        filterCombo(4).SelectedIndex = 0
        ' The lambda filter is selected after updateLambda, which hides filterCombo(5) in either
        ' branch.
        filterCombo(5).SelectedIndex = engineData.lambda1FilterType
    End Sub
    '--------------------------------------------------------------
    Private Sub SetupMap()
        ' Builds the MAP frame, at the same 250 by 100 size as TPS, with the sensor type combo,
        ' four calibration and limit rows and the adopted filter and out-of-range entries 2.
        mapFrame = New MyFrameBox
        Me.Controls.Add(mapFrame)
        mapFrame.Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        mapFrame.Width = 250
        mapFrame.Height = 100
        mapFrame.Text = "MAP "
        '-----------------------------------------------
        mapCombo = New MyComboBox
        mapFrame.Controls.Add(mapCombo)
        mapCombo.Location = New Point(10, 20)
        mapCombo.Width = mapFrame.Width - 20
        mapCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        mapCombo.Items.Clear()
        Dim i As Integer
        For i = 0 To UBound(mapSensorArray)
            mapCombo.Items.Add(mapSensorArray(i).ToString)
        Next
        ' Assigned before AddHandler, so no write is triggered during construction.
        mapCombo.SelectedIndex = engineData.mapSensorType
        AddHandler mapCombo.SelectedIndexChanged, AddressOf MapComboSelectedIndexChanged

        For i = 0 To UBound(mapText)
            maplabel(i) = New System.Windows.Forms.Label
            mapFrame.Controls.Add(maplabel(i))
            maplabel(i).AutoSize = True
            mapText(i) = New MyTextBox
            mapFrame.Controls.Add(mapText(i))
            mapText(i).Tag = i
            AddHandler mapText(i).LostFocus, AddressOf MapTextLostFocus
        Next

        Dim mySpace As Single
        ' Half the height difference between box and label centres each label on its row, as in
        ' SetupTps.
        mySpace = (mapText(0).Height - maplabel(0).Height) / 2
        ' All four boxes are first placed at rows y 50 to 125; boxes 2 and 3 are then moved up
        ' onto the first two rows.
        For i = 0 To UBound(mapText)
            mapText(i).Location = New Point(180, 50 + 25 * i)
            mapText(i).Width = 60
        Next
        ' Boxes 2 and 3 move onto the first two rows, the positions first given to boxes 0 and 1,
        ' which UpdateMap always hides.
        For i = 2 To 3
            maplabel(i).Location = New Point(10, 50 + 25 * (i - 2) + mySpace)
            mapText(i).Location = New Point(180, 50 + 25 * (i - 2))
        Next

        ' Index 2 is the entry filterComboSelectedIndexChanged maps to mapFilterType. Its row at y
        ' 150 lies below the 100-pixel frame, and UpdateMap hides it.
        i = 2
        mapFrame.Controls.Add(filterLabel(i))
        mapFrame.Controls.Add(filterCombo(i))

        filterCombo(2).Width = 90
        filterLabel(i).Location = New Point(10, 50 + mySpace + (4) * 25)
        filterCombo(2).Location = New Point(150, 50 + (4) * 25)

        ' Index 2 is the entry outOfRangeText_LostFocus maps to mapSensorOutOfRangeValue through
        ' PressureToEcuUnits; UpdateMap keeps it hidden.
        i = 2
        mapFrame.Controls.Add(outOfRangeLabel(2))
        mapFrame.Controls.Add(outOfRangeText(2))
        outOfRangeLabel(2).Location = New Point(10, 50 + mySpace + (5) * 25)
        outOfRangeText(2).Location = New Point(180, 50 + 5 * 25)
    End Sub
    '__________________________________________________________________________
    Private Sub setupFilter()
        ' Creates eight filter label/combo pairs with no parent; SetupMap, SetupTps and
        ' setupLambda take entries 2, 3 and 5. The handler is attached before items are added, and
        ' adding items does not change the selection, so no event fires here.
        Dim i As Integer
        For i = 0 To UBound(filterCombo)
            filterLabel(i) = New Windows.Forms.Label
            filterLabel(i).Text = "Filter"
            filterLabel(i).AutoSize = True

            filterCombo(i) = New MyComboBox
            With filterCombo(i)
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                .Tag = i
                AddHandler .SelectedIndexChanged, AddressOf filterComboSelectedIndexChanged
                .Items.Clear()
                Dim i1 As Integer
                For i1 = 0 To UBound(filterTypeArray)
                    .Items.Add(filterTypeArray(i1))
                Next
            End With

        Next

    End Sub
    ''' <summary>
    ''' Tag maps each combo to its engineData field: 0 air temperature, 1 coolant temperature, 2
    ''' MAP, 3 TPS, 5 lambda. There is no setupFlag test. Writes happen only when the selection
    ''' differs from engineData, so UpdateValues loading the stored values sends nothing.
    ''' </summary>
    Private Sub filterComboSelectedIndexChanged(sender As Object, e As System.EventArgs)
        Dim myMc As MyComboBox
        Dim myIndex As Integer
        myMc = DirectCast(sender, MyComboBox)
        myIndex = myMc.Tag
        Dim newValue As Byte
        ' SelectedIndex must be 0 or more here; -1 cannot be converted to Byte and raises an
        ' OverflowException.
        newValue = filterCombo(myIndex).SelectedIndex
        Select Case myIndex
            Case 0
                If engineData.airTempFilterType <> newValue Then
                    engineData.airTempFilterType = newValue
                    WriteSensorBlock()
                End If
            Case 1
                If engineData.waterTempFilterType <> newValue Then
                    engineData.waterTempFilterType = newValue
                    WriteSensorBlock()
                End If
            Case 2
                If engineData.mapFilterType <> newValue Then
                    engineData.mapFilterType = newValue
                    WriteSensorBlock()
                End If
            Case 3
                If engineData.tpsFilterType <> newValue Then
                    engineData.tpsFilterType = newValue
                    WriteSensorBlock()
                End If
            ' Tags 4, 6 and 7 store nothing, so a selection in those combos never writes.
            Case 4

            Case 5
                If engineData.lambda1FilterType <> newValue Then
                    engineData.lambda1FilterType = newValue
                    WriteSensorBlock()
                End If
            Case 6

            Case 7

        End Select
    End Sub

    Private Sub MapTextLostFocus(sender As Object, e As System.EventArgs)
        Dim myVal As Short
        Dim myText As MyTextBox
        myText = DirectCast(sender, MyTextBox)
        Dim i As Integer
        ' Tag is the box index set in SetupMap, 0 to 3.
        i = myText.Tag
        Dim kpaValue As Single
        ' Boxes 0 and 1 hold out-of-range limits in the chosen system pressure unit. Boxes 2 and 3
        ' are calibration points entered in kPa and stored as kpa2psi(value) × 100 in a Short, so
        ' two decimals survive; for example, a result of 14.5038 is stored as 1450. Each box is
        ' rewritten from the stored value, so it shows what will be written.
        If i < 2 Then
            myVal = PressureToEcuUnits(myText.SingleValue)
            ' The box is rewritten from the converted value, so it shows the limit exactly as it
            ' will be stored.
            mapText(i).Text = EcuUnitsToPressure(myVal).ToString(mapText(i).myFormat)
        Else
            ' A kpa2psi result above 327.67 makes the product exceed the Short range, and the
            ' assignment throws an OverflowException.
            myVal = kpa2psi(myText.SingleValue) * 100
            kpaValue = psi2kpa(myVal / 100)
            ' The calibration box shows one decimal after an edit, while UpdateMap later shows the
            ' same stored value with two decimals.
            mapText(i).Text = kpaValue.ToString("F1")
        End If

        ' Every case writes only when the converted value differs from the stored one, so leaving
        ' a box unedited sends nothing.
        Select Case i
            Case 0
                If myVal <> engineData.mapSensorLowerBounds Then
                    engineData.mapSensorLowerBounds = myVal
                    WriteSensorBlock()
                End If
            Case 1
                If myVal <> engineData.mapSensorUpperBounds Then
                    engineData.mapSensorUpperBounds = myVal
                    WriteSensorBlock()
                End If
            Case 2
                If myVal <> engineData.mapSensorLowerCal Then
                    engineData.mapSensorLowerCal = myVal
                    WriteSensorBlock()
                End If
            Case 3
                If myVal <> engineData.mapSensorUpperCal Then
                    engineData.mapSensorUpperCal = myVal
                    WriteSensorBlock()
                End If
            Case Else
                MsgBox("MapTextLostFocus")
        End Select
    End Sub
    Private Sub UpdateMap()

        Dim show As Boolean
        ' MAP_SENSOR_TYPE_NONE hides every map entry. Boxes 0 and 1, the filter and the
        ' out-of-range value are hidden again below for every type.
        If engineData.mapSensorType = MAP_SENSOR_TYPE_NONE Then
            show = False
        Else
            show = True
        End If
        Dim i As Integer
        For i = 0 To UBound(mapText)
            maplabel(i).Visible = show
            mapText(i).Visible = show
        Next
        maplabel(0).Visible = False
        maplabel(1).Visible = False
        mapText(0).Visible = False
        mapText(1).Visible = False
        filterCombo(2).Visible = False
        filterLabel(2).Visible = False
        outOfRangeLabel(2).Visible = False
        outOfRangeText(2).Visible = False


        ' Setting the same index raises no event; after a change, MapComboSelectedIndexChanged
        ' stores it and calls UpdateMap again, where the index then matches.
        mapCombo.SelectedIndex = engineData.mapSensorType
        Dim myDegF As String
        ' Pressure type 0 labels the limits in psi and any other type in kPa; the calibration
        ' labels below are always in kPa.
        If engineData.systemPressureType = 0 Then
            myDegF = "(psi)"
        Else
            myDegF = "(kPa)"
        End If
        maplabel(0).Text = "Low Out Of Range Limit " & myDegF
        maplabel(1).Text = "High Out Of Range Limit " & myDegF
        maplabel(2).Text = "Pressure (kPa) at 0.5 (V)"
        maplabel(3).Text = "Pressure (kPa) at 4.5 (V)"

        outOfRangeLabel(2).Text = "Out of Range Value " & myDegF

        i = 0
        With mapText(i)
            .myMinValue = -3000
            .myMaxValue = 3000
            .myFormat = "F2"
            ' Limits use EcuUnitsToPressure in the current pressure unit, range ±3000 and show two
            ' decimals.
            .myValue = EcuUnitsToPressure(engineData.mapSensorLowerBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
        i = 1
        With mapText(i)
            .myMinValue = -3000
            .myMaxValue = 3000
            .myFormat = "F2"
            .myValue = EcuUnitsToPressure(engineData.mapSensorUpperBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
        i = 2
        With mapText(i)
            ' Calibration points are stored in hundredths, as MapTextLostFocus writes them, hence
            ' the division by 100 before psi2kpa.
            .myValue = psi2kpa(engineData.mapSensorLowerCal / 100)

            .myMinValue = -3000
            .myMaxValue = 3000
            .myFormat = "F2"
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
        i = 3
        With mapText(i)
            .myValue = psi2kpa(engineData.mapSensorUpperCal / 100)
            .myFormat = "F2"
            .myMinValue = -3000
            .myMaxValue = 3000
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center

        End With
        i = 2
        With outOfRangeText(i)
            .myValue = EcuUnitsToPressure(engineData.mapSensorOutOfRangeValue)
            .myMinValue = -3000
            .myMaxValue = 3000
            .myFormat = "F2"
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
        Dim enabled As Boolean
        ' The calibration boxes can be edited only for the user-defined sensor type.
        If engineData.mapSensorType = MAP_SENSOR_TYPE_USER_DEFINED Then
            enabled = True
        Else
            enabled = False
        End If
        For i = 2 To 3
            mapText(i).Enabled = enabled
        Next


        ' frmSetup refreshes its ignition enables after a MAP change, but only while it is
        ' visible.
        If frmSetup.Visible Then
            frmSetup.setupIgnitionEnables()
        End If

    End Sub
    ''' <summary>
    ''' Does nothing while setupFlag is True. Otherwise a changed type is stored and written, and
    ''' UpdateMap runs even without a change, so the calibration boxes show the values
    ''' pickMapCalValues chose.
    ''' </summary>
    Private Sub MapComboSelectedIndexChanged(sender As Object, e As System.EventArgs)
        If setupFlag = False Then
            If engineData.mapSensorType <> mapCombo.SelectedIndex Then
                engineData.mapSensorType = mapCombo.SelectedIndex
                ' checkForDisabledSensors and pickMapCalValues update engineData before
                ' WriteSensorBlock, so one write carries the new type together with its
                ' calibration values.
                checkForDisabledSensors()
                pickMapCalValues(engineData.mapSensorType, 0)
                WriteSensorBlock()
            End If
            UpdateMap()
        End If
    End Sub

    ''' <summary>
    ''' Does nothing while setupFlag is True. Otherwise a changed type is stored and written, and
    ''' UpdateTps always runs to reset row visibility.
    ''' </summary>
    Private Sub TpsComboSelectedIndexChanged(sender As Object, e As System.EventArgs)
        If setupFlag = False Then
            If engineData.tpsSensorType <> tpsCombo.SelectedIndex Then
                engineData.tpsSensorType = tpsCombo.SelectedIndex
                WriteSensorBlock()
            End If
            UpdateTps()

        End If
    End Sub
    ''' <summary>
    ''' Does nothing while setupFlag is True. Otherwise a changed unit is stored, SetupUnits runs,
    ''' and the block is written; UpdateMap and updateAllFormsWithPressureUnits run even when the
    ''' unit did not change, relabelling psi or kPa here and elsewhere.
    ''' </summary>
    Private Sub PressureUnitComboSelectedIndexChanged(sender As Object, e As System.EventArgs)
        Dim i As Integer
        i = DirectCast(sender, MyComboBox).SelectedIndex
        Dim message As String
        message = "Warning! Changing the units does not convert values from one unit to the other elsewhere in the Monitor program." & vbCrLf
        message &= "Values entered in other areas of the program must be changed manually by the user to reflect the correct pressure units."
        If setupFlag = False Then
            If engineData.systemPressureType <> i Then
                engineData.systemPressureType = i
                ' SetupUnits runs after the new type is stored and before the write, so it sees
                ' the new unit.
                SetupUnits()
                WriteSensorBlock()
            End If
            UpdateMap()
            updateAllFormsWithPressureUnits()
        End If
    End Sub
    Private Sub lambdaUnitComboSelectedIndexChanged(sender As Object, e As System.EventArgs)
        Dim i As Integer
        i = DirectCast(sender, MyComboBox).SelectedIndex
        If setupFlag = False Then
            If engineData.lambdaDisplayType <> i Then
                engineData.lambdaDisplayType = i
                ' Same order as the pressure handler: store, SetupUnits, then write.
                SetupUnits()
                WriteSensorBlock()
            End If
        End If
        ' These run even while setupFlag is True. When UpdateUnits first selects this combo during
        ' SetupUnitsFrame, the other forms are refreshed without any write.
        updateAllFormsWithLambdaUnits()
        UpdateUnits()
    End Sub
    ''' <summary>
    ''' A changed temperature unit is stored, SetupUnits runs and the block is written; the three
    ''' temperature frames are then refreshed even without a change.
    ''' </summary>
    Private Sub TemperatureUnitComboSelectedIndexChanged(sender As Object, e As System.EventArgs)
        Dim i As Integer
        i = DirectCast(sender, MyComboBox).SelectedIndex
        Dim message As String
        message = "Warning! Changing the units does not convert values from one unit to the other elsewhere in the Monitor program." & vbCrLf
        message &= "Values entered in other areas of the program must be changed manually by the user to reflect the correct temperature units."
        If setupFlag = False Then
            If engineData.systemTempType <> i Then
                engineData.systemTempType = i
                SetupUnits()
                WriteSensorBlock()
            End If
            UpdateAir()
            UpdateWater()
            UpdateOilTemp()
        End If
        ' Runs even during setup, as in the lambda unit handler.
        updateAllFormsWithTempUnits()
    End Sub
    ''' <summary>
    ''' Ignored during setup. A changed type triggers the resistance and table rebuild below;
    ''' UpdateAir and the other forms' temperature refresh run either way.
    ''' </summary>
    Private Sub AirTypeComboSelectedIndexChanged(sender As Object, e As System.EventArgs)
        If setupFlag = False Then
            If engineData.airTempSensorType <> airTypeCombo.SelectedIndex Then
                engineData.airTempSensorType = airTypeCombo.SelectedIndex
                checkForDisabledSensors()
                ' A new thermistor type needs its resistance points and temperature table rebuilt.
                ' The table goes out through WriteTemperatureArray before the sensor block. The
                ' index argument 0 is the air row, the same row as in tempSensorResistance (1
                ' coolant, 2 oil).
                pickThermistorResistance(engineData.airTempSensorType, 0)
                ComputeTemperatureArray(engineData.airTempSensorType, 0)
                WriteTemperatureArray(0)
                WriteSensorBlock()
            End If
            UpdateAir()
            updateAllFormsWithTempUnits()
        End If
    End Sub
    ''' <summary>
    ''' Ignored during setup. A changed channel is stored and, after checkForDisabledSensors,
    ''' written; UpdateAir then shows or hides the frame for channel 0.
    ''' </summary>
    Private Sub AirChannelComboSelectedIndexChanged(sender As Object, e As System.EventArgs)
        If setupFlag = False Then
            If engineData.airTempSensorChannel <> airChannelCombo.SelectedIndex Then
                engineData.airTempSensorChannel = airChannelCombo.SelectedIndex
                checkForDisabledSensors()
                WriteSensorBlock()
            End If
            UpdateAir()
            updateAllFormsWithTempUnits()
        End If
        Debug.Print("air ch " & engineData.airTempSensorChannel)
    End Sub

    ''' <summary>
    ''' Same flow as AirTypeComboSelectedIndexChanged for the coolant sensor.
    ''' </summary>
    Private Sub waterTypeComboSelectedIndexChanged(sender As Object, e As System.EventArgs)
        If setupFlag = False Then
            If engineData.waterTempSensorType <> waterTypeCombo.SelectedIndex Then
                engineData.waterTempSensorType = waterTypeCombo.SelectedIndex
                checkForDisabledSensors()
                ' Same sequence as the air sensor, using row 1.
                pickThermistorResistance(engineData.waterTempSensorType, 1)
                ComputeTemperatureArray(engineData.waterTempSensorType, 1)
                WriteTemperatureArray(1)
                WriteSensorBlock()
            End If
            UpdateWater()
            updateAllFormsWithTempUnits()
        End If
    End Sub
    ''' <summary>
    ''' Same flow as AirChannelComboSelectedIndexChanged for the coolant sensor; channel 0 hides the
    ''' coolant controls.
    ''' </summary>
    Private Sub waterChannelComboSelectedIndexChanged(sender As Object, e As System.EventArgs)
        If setupFlag = False Then
            If engineData.waterTempSensorChannel <> waterChannelCombo.SelectedIndex Then
                engineData.waterTempSensorChannel = waterChannelCombo.SelectedIndex
                checkForDisabledSensors()
                WriteSensorBlock()
            End If
            UpdateWater()
            updateAllFormsWithTempUnits()
        End If
    End Sub
    ''' <summary>
    ''' checkForDisabledSensors runs after the new channel is stored and before the write, so the
    ''' written block includes whatever it changes; updateOil then resets visibility.
    ''' </summary>
    Private Sub oilPressureChannelCombo_SelectedIndexChanged(sender As Object, e As System.EventArgs)
        If setupFlag = False Then
            If engineData.oilPressureSensorChannel <> oilPressureChannelCombo.SelectedIndex Then
                engineData.oilPressureSensorChannel = oilPressureChannelCombo.SelectedIndex
                checkForDisabledSensors()
                WriteSensorBlock()
            End If
            updateOil()
        End If
    End Sub

    ''' <summary>
    ''' Same sequence for the oil pressure sensor type.
    ''' </summary>
    Private Sub oilPressureTypeCombo_SelectedIndexChanged(sender As Object, e As System.EventArgs)
        If setupFlag = False Then
            If engineData.oilPressureSensorType <> oilPressureTypeCombo.SelectedIndex Then
                engineData.oilPressureSensorType = oilPressureTypeCombo.SelectedIndex
                checkForDisabledSensors()
                WriteSensorBlock()
            End If
            updateOil()
        End If
    End Sub
    ''' <summary>
    ''' Same sequence as the oil pressure channel, for the fuel pressure sensor.
    ''' </summary>
    Private Sub fuelPressureChannelCombo_SelectedIndexChanged(sender As Object, e As System.EventArgs)
        If setupFlag = False Then
            If engineData.fuelPressureSensorChannel <> fuelPressureChannelCombo.SelectedIndex Then
                engineData.fuelPressureSensorChannel = fuelPressureChannelCombo.SelectedIndex
                checkForDisabledSensors()
                WriteSensorBlock()
            End If
            updateFuel()
        End If
    End Sub
    ''' <summary>
    ''' Same sequence for the fuel pressure sensor type.
    ''' </summary>
    Private Sub fuelPressureTypeCombo_SelectedIndexChanged(sender As Object, e As System.EventArgs)
        If setupFlag = False Then
            If engineData.fuelPressureSensorType <> fuelPressureTypeCombo.SelectedIndex Then
                engineData.fuelPressureSensorType = fuelPressureTypeCombo.SelectedIndex
                checkForDisabledSensors()
                WriteSensorBlock()
            End If
            updateFuel()
        End If
    End Sub
    Public Sub updateLambda()

        ' Sensor types 0 and 1 have fixed calibrations. These values replace the stored ones on
        ' every refresh, and the boxes below are disabled. Any other type keeps the stored values
        ' and allows editing. Nothing is written to the unit from here.
        If engineData.lambdaSensorType = 0 Then
            ' The fixed calibration voltages are converted on the same 5 V scale VoltsToEcuUnits
            ' uses for TPS.
            engineData.lambda1Cal_0V = VoltsToEcuUnits(0.58, 5)
            engineData.lambda1Cal_5V = VoltsToEcuUnits(1.28, 5)
        End If
        If engineData.lambdaSensorType = 1 Then
            engineData.lambda1Cal_0V = VoltsToEcuUnits(0.68, 5)
            engineData.lambda1Cal_5V = VoltsToEcuUnits(1.36, 5)

        End If

        Dim enabled As Boolean

        ' Types 0 and 1 lock both calibration boxes; any other type allows editing.
        If engineData.lambdaSensorType = 1 Or engineData.lambdaSensorType = 0 Then
            enabled = False
        Else
            enabled = True
        End If

        ' Lambda controls appear only for channels 1 to 3; channel 0 and anything above 3 hide
        ' them.
        If engineData.lambdaSensorChannel > 0 And engineData.lambdaSensorChannel < 4 Then
            lambdaTypeCombo.Visible = True
            lambdaText(0).Visible = True
            lambdaLabel(0).Visible = True
            lambdaText(1).Visible = True
            lambdaLabel(1).Visible = True
            ' The lambda filter combo and its label are hidden in both branches.
            filterCombo(5).Visible = False
            filterLabel(5).Visible = False
            lambdaText(0).Enabled = enabled
            lambdaText(1).Enabled = enabled
        Else
            lambdaTypeCombo.Visible = False
            lambdaLabel(0).Visible = False
            lambdaText(0).Visible = False
            lambdaLabel(1).Visible = False
            lambdaText(1).Visible = False
            filterCombo(5).Visible = False
            filterLabel(5).Visible = False
        End If
        Dim i As Integer
        i = 0
        With lambdaText(i)
            ' Both calibration boxes accept 0 to 10 and show two decimals of the stored value
            ' converted back by EcuUnitsToLambda.
            .myMinValue = 0
            .myMaxValue = 10
            .myFormat = "F2"
            .myValue = EcuUnitsToLambda(engineData.lambda1Cal_0V, False)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
        i = 1
        With lambdaText(i)
            .myMinValue = 0
            .myMaxValue = 10
            .myFormat = "F2"
            .myValue = EcuUnitsToLambda(engineData.lambda1Cal_5V, False)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With


        ' The combos are set last. On the first UpdateValues this gives lambdaTypeCombo its first
        ' index, raising LambdaTypeComboSelectedIndexChanged, which finds the type unchanged and
        ' writes nothing.
        lambdaChannelCombo.SelectedIndex = engineData.lambdaSensorChannel
        lambdaTypeCombo.SelectedIndex = engineData.lambdaSensorType

        Debug.Print("UpdateLambda " & engineData.lambda1Cal_0V & " " & engineData.lambda1Cal_5V)

    End Sub
    ''' <summary>
    ''' Box 0 holds the lambda value at 0 V and box 1 the value at 5 V, both converted by
    ''' LambdaToEcuUnits. Nothing happens during setup.
    ''' </summary>
    Private Sub lambdaTextBoxLostFocus(sender As Object, e As System.EventArgs)
        If setupFlag = False Then
            Dim myVal As Short
            Dim myText As MyTextBox
            myText = DirectCast(sender, MyTextBox)
            Dim i As Integer
            i = myText.Tag
            Dim mySing As Single
            ' The text is read from the array entry picked by Tag, which is the sender itself.
            mySing = lambdaText(i).SingleValue
            myVal = mySing
            Select Case i
                Case 0
                    myVal = LambdaToEcuUnits(mySing, False)
                    If myVal <> engineData.lambda1Cal_0V Then
                        engineData.lambda1Cal_0V = myVal
                        WriteSensorBlock()
                    End If
                Case 1
                    myVal = LambdaToEcuUnits(mySing, False)
                    If myVal <> engineData.lambda1Cal_5V Then
                        engineData.lambda1Cal_5V = myVal
                        WriteSensorBlock()
                    End If
                Case Else
                    MsgBox("frmLambda unknown case: " & i)
            End Select
        End If

    End Sub
    Private Sub LambdaTypeComboSelectedIndexChanged(sender As Object, e As System.EventArgs)
        If setupFlag = False Then
            Dim myIndex As Integer
            myIndex = lambdaTypeCombo.SelectedIndex
            ' For types 0 and 1 the fixed calibration is set by updateLambda inside UpdateValues,
            ' so the block is written after it.
            If engineData.lambdaSensorType <> myIndex Then
                engineData.lambdaSensorType = myIndex
                UpdateValues()
                WriteSensorBlock()
                updateAllFormsWithLambdaUnits()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the type handler, this writes before UpdateValues. The type is unchanged, so
    ''' updateLambda reproduces the fixed calibration it already set on earlier refreshes.
    ''' </summary>
    Private Sub LambdaChannelComboSelectedIndexChanged(sender As Object, e As System.EventArgs)
        If setupFlag = False Then
            Dim myIndex As Integer
            myIndex = lambdaChannelCombo.SelectedIndex
            If engineData.lambdaSensorChannel <> myIndex Then
                engineData.lambdaSensorChannel = myIndex
                WriteSensorBlock()
                UpdateValues()
                updateAllFormsWithLambdaUnits()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds and writes the air (index 0) and coolant (index 1) temperature tables. A table that
    ''' fails to compute is not written; its sensor channel is set to 0, which these forms treat as
    ''' no sensor. One message covers all failures, and the result is False if any table failed.
    ''' Index 2, oil temperature, is not handled here.
    ''' </summary>
    Public Function updateTemperatureArrays() As Boolean

        Dim temp As Boolean
        Dim numberOfCalsThatFailed As Byte
        numberOfCalsThatFailed = 0
        ' Each row runs pickThermistorResistance before ComputeTemperatureArray, which returns
        ' True on success; only a successful table is sent.
        pickThermistorResistance(engineData.airTempSensorType, 0)
        temp = ComputeTemperatureArray(engineData.airTempSensorType, 0)
        If temp = True Then
            WriteTemperatureArray(0)
        Else
            ' Setting channel 0 makes UpdateAir hide the air controls on the next refresh; nothing
            ' here writes the sensor block.
            engineData.airTempSensorChannel = 0
            numberOfCalsThatFailed = numberOfCalsThatFailed + 1

        End If
        pickThermistorResistance(engineData.waterTempSensorType, 1)
        temp = ComputeTemperatureArray(engineData.waterTempSensorType, 1)
        If temp = True Then
            WriteTemperatureArray(1)
        Else
            engineData.waterTempSensorChannel = 0
            numberOfCalsThatFailed = numberOfCalsThatFailed + 1
        End If
        ' The counter ends at 0, 1 or 2, and a single message covers either failure count.
        If numberOfCalsThatFailed = 0 Then
            updateTemperatureArrays = True
        Else
            updateTemperatureArrays = False
            frmMain.myMsgBox("An Error occured with one or more Temperature Calibration(s). Please check your sensor settings.", myMsgBoxType.Critical, False)
        End If

    End Function
    Private Sub unitTextLostFocus(sender As Object, e As System.EventArgs)
        Dim index As Integer
        Dim value As Short
        Dim myText As MyTextBox
        myText = DirectCast(sender, MyTextBox)
        index = myText.Tag
        ' The stoichiometric ratio is stored in hundredths in a Short, so 14.7 becomes 1470, and
        ' UpdateUnits divides by 100. The box's myMaxValue of 20 corresponds to 2000. Both boxes
        ' edit the same field; box 1 is kept hidden.
        value = myText.SingleValue * 100
        ' Both branches do the same thing: an unchanged value writes nothing, and a changed one is
        ' stored, written and pushed to the other forms through updateAllFormsWithLambdaUnits.
        If index = 0 Then
            If engineData.lambdaStochRatio <> value Then
                engineData.lambdaStochRatio = value
                WriteSensorBlock()
                updateAllFormsWithLambdaUnits()
            End If
        Else
            If engineData.lambdaStochRatio <> value Then
                engineData.lambdaStochRatio = value
                WriteSensorBlock()
                updateAllFormsWithLambdaUnits()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Creates eight out-of-range pairs with no parent; SetupMap and SetupTps move entries 2 and 3
    ''' into their frames. Tag equals the index for the LostFocus handler.
    ''' </summary>
    Private Sub setupOutOfRange()
        Dim i As Integer
        ' All eight pairs are created, each box with a fixed 60-pixel width and centred text;
        ' labels get their text later from SetupTps, UpdateMap or UpdateUnits.
        For i = 0 To UBound(outOfRangeLabel)
            outOfRangeLabel(i) = New Windows.Forms.Label
            With outOfRangeLabel(i)
                .AutoSize = True
            End With
            outOfRangeText(i) = New MyTextBox
            With outOfRangeText(i)
                .Width = 60
                .TextAlign = HorizontalAlignment.Center
                .Tag = i
                AddHandler .LostFocus, AddressOf outOfRangeText_LostFocus
            End With
        Next

    End Sub
    ''' <summary>
    ''' Tag selects the field: 0 air temperature and 1 coolant temperature (temperature units), 2
    ''' MAP (pressure units), 3 TPS (percent). After a write, the owning frame is refreshed so the
    ''' box shows the value converted back from unit form.
    ''' </summary>
    Private Sub outOfRangeText_LostFocus(sender As Object, e As System.EventArgs)
        If setupFlag = False Then
            Dim myValue As Single
            Dim myVal As Short
            ' Tag is stored as an Object, so CInt recovers the index before the Select.
            Select Case CInt(DirectCast(sender, MyTextBox).Tag)
                Case 0
                    myValue = outOfRangeText(0).SingleValue
                    ' The value is converted with TemperatureToEcuUnits and compared against
                    ' engineData before anything is written.
                    myVal = TemperatureToEcuUnits(myValue)
                    If myVal <> engineData.airTempSensorOutOfRangeValue Then
                        engineData.airTempSensorOutOfRangeValue = myVal
                        WriteSensorBlock()
                        UpdateAir()
                    End If
                Case 1
                    myValue = outOfRangeText(1).SingleValue
                    myVal = TemperatureToEcuUnits(myValue)

                    If myVal <> engineData.waterTempSensorOutOfRangeValue Then
                        engineData.waterTempSensorOutOfRangeValue = myVal
                        WriteSensorBlock()
                        UpdateWater()
                    End If

                Case 2
                    myValue = outOfRangeText(2).SingleValue
                    myVal = PressureToEcuUnits(myValue)
                    If myVal <> engineData.mapSensorOutOfRangeValue Then
                        engineData.mapSensorOutOfRangeValue = myVal
                        WriteSensorBlock()
                        ' Refreshing the MAP frame redraws the out-of-range box from the stored
                        ' value, so it shows the rounded result.
                        UpdateMap()
                    End If
                Case 3
                    myValue = outOfRangeText(3).SingleValue
                    ' The TPS value is converted as a percentage with PercentToEcuUnits, then
                    ' UpdateTps redraws it with one decimal.
                    myVal = PercentToEcuUnits(myValue)
                    If myVal <> engineData.tpsSensorOutOfRangeValue Then
                        engineData.tpsSensorOutOfRangeValue = myVal
                        WriteSensorBlock()
                        UpdateTps()
                    End If

                Case Else
                    MsgBox("unknown case")
            End Select
        End If
    End Sub
    '--------------
    Private Sub SetupOilTemp()
        ' Mirrors SetupAir for the oil temperature sensor, with controls wired to the oilTemp
        ' handlers and to row 2.
        oilTempFrame = New MyFrameBox
        Me.Controls.Add(oilTempFrame)
        oilTempFrame.Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        oilTempFrame.Width = 250
        oilTempFrame.Height = 160
        oilTempFrame.Text = "Oil Temperature "
        '-----------------------------------------------------------
        oilTempChannelCombo = New MyComboBox
        oilTempFrame.Controls.Add(oilTempChannelCombo)
        With oilTempChannelCombo
            .Width = oilTempFrame.Width - 20
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            Dim i As Integer
            For i = 0 To UBound(tempSensorChannelArray)
                oilTempChannelCombo.Items.Add(tempSensorChannelArray(i).ToString)
            Next
            AddHandler .SelectedIndexChanged, AddressOf oilTempChannelComboSelectedIndexChanged
        End With
        '-----------------------------------------------
        oilTempTypeCombo = New MyComboBox
        oilTempFrame.Controls.Add(oilTempTypeCombo)
        With oilTempTypeCombo
            .Width = oilTempFrame.Width - 20
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            Dim i As Integer
            For i = 0 To UBound(tempSensorArray)
                .Items.Add(tempSensorArray(i).ToString)
            Next
            AddHandler .SelectedIndexChanged, AddressOf oilTempTypeComboSelectedIndexChanged
        End With
        '-----------------------------------------------
        oilTempButton = New Button
        oilTempFrame.Controls.Add(oilTempButton)
        With oilTempButton
            .Text = "Calibrate"
            AddHandler .Click, AddressOf oiltempButtonClick
        End With
        '-----------------------------------------------
        Dim i1 As Integer
        For i1 = 0 To UBound(oilTemplabel)
            oilTemplabel(i1) = New System.Windows.Forms.Label
            oilTempFrame.Controls.Add(oilTemplabel(i1))
            oilTemplabel(i1).AutoSize = True
        Next


        oilTempChannelCombo.Location = New Point(10, 20)
        oilTempTypeCombo.Location = New Point(10, oilTempChannelCombo.Bottom + 10)

        oilTemplabel(0).Location = New Point(10, oilTempTypeCombo.Bottom + 10)

        For i1 = 1 To 2
            oilTemplabel(i1).Location = New Point(10, oilTemplabel(i1 - 1).Bottom + 10)
        Next

        ' Placed as in the air frame: right-aligned and level with the 20 °C label.
        oilTempButton.Location = New Point(oilTempFrame.Width - oilTempButton.Width - 10, oilTemplabel(1).Top - LabelToTextBoxOffset)
    End Sub
    Private Sub oilTempTypeComboSelectedIndexChanged(sender As Object, e As System.EventArgs)
        If setupFlag = False Then
            If engineData.oilTempSensorType <> oilTempTypeCombo.SelectedIndex Then
                engineData.oilTempSensorType = oilTempTypeCombo.SelectedIndex
                checkForDisabledSensors()
                ' Same sequence as the air sensor, using row 2.
                pickThermistorResistance(engineData.oilTempSensorType, 2)
                ComputeTemperatureArray(engineData.oilTempSensorType, 2)
                WriteTemperatureArray(2)
                WriteSensorBlock()
            End If
            UpdateOilTemp()
            updateAllFormsWithTempUnits()
        End If
    End Sub
    ''' <summary>
    ''' Same flow as the air channel handler, for oil temperature; channel 0 hides the oil
    ''' temperature controls.
    ''' </summary>
    Private Sub oilTempChannelComboSelectedIndexChanged(sender As Object, e As System.EventArgs)
        If setupFlag = False Then
            If engineData.oilTempSensorChannel <> oilTempChannelCombo.SelectedIndex Then
                engineData.oilTempSensorChannel = oilTempChannelCombo.SelectedIndex
                checkForDisabledSensors()
                WriteSensorBlock()
            End If
            UpdateOilTemp()
            updateAllFormsWithTempUnits()
        End If
    End Sub
    ''' <summary>
    ''' Mirrors UpdateAir for oil temperature, reading row 2 of tempSensorResistance and the oil
    ''' channel and type.
    ''' </summary>
    Private Sub UpdateOilTemp()
        oilTempTypeCombo.SelectedIndex = engineData.oilTempSensorType
        oilTempChannelCombo.SelectedIndex = engineData.oilTempSensorChannel
        Dim myDegF As String
        Dim show As Boolean
        If engineData.oilTempSensorChannel = 0 Then
            show = False
        Else
            show = True
        End If
        Dim i As Integer
        For i = 0 To UBound(oilTemplabel)
            oilTemplabel(i).Visible = show
        Next
        oilTempTypeCombo.Visible = show
        If show = True Then
            If engineData.systemTempType = 0 Then
                myDegF = myDegChar & "F"
            Else
                myDegF = myDegChar & "C"
            End If


            With oilTemplabel(0)
                .Text = " 0" & myDegChar & "C ( 32" & myDegChar & "F) " & " ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(2, 0)) & " Ohms"
            End With
            With oilTemplabel(1)
                .Text = "20" & myDegChar & "C ( 68" & myDegChar & "F) " & " ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(2, 1)) & " Ohms"
            End With
            With oilTemplabel(2)
                .Text = "80" & myDegChar & "C (176" & myDegChar & "F) " & " ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(2, 2)) & " Ohms"
            End With
            oilTempButton.Visible = True
            ' Calibrate is enabled only for oil temperature sensor type 0, as in the air and
            ' coolant frames.
            If engineData.oilTempSensorType = 0 Then
                oilTempButton.Enabled = True
            Else
                oilTempButton.Enabled = False
            End If
        Else
            oilTempTypeCombo.Visible = False
            oilTempButton.Visible = False
            Dim i1 As Integer
            For i1 = 0 To UBound(oilTemplabel)
                oilTemplabel(i1).Visible = False
            Next
        End If
    End Sub
    Private Sub oiltempButtonClick(sender As Object, e As System.EventArgs)
        ' Index 2 is the oil temperature row.
        thermistorCalIndex = 2
        frmSensor1.ShowDialog(Me)
        UpdateOilTemp()
    End Sub
End Class
