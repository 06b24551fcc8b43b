' Builds and runs a window for one relay output: a type combo plus two threshold boxes labelled On
' and Off, mirrored to and from frmGlobal.engineData. The constructor builds the controls with
' setupFlag set, and SetupWindow restores the saved window, fills the controls and only then
' clears setupFlag. User edits go one way: a type change or a box losing focus converts the entry
' to ECU units, stores it and calls frmEthernet.WriteDigitalArrays. UpdateForm goes the other way,
' turning stored ECU values back into display units. Window placement and open state are kept in
' frmGlobal.saveWindow under slot 14.
Option Explicit On
Public Class frmOutput

    ''' <summary>
    ''' Index into frmGlobal.saveWindow, and the value written to frmGlobal.windowWithFocus while
    ''' this form is active.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True only while UpdateForm runs, so the combo change it causes is ignored by
    ''' SelectedIndexChanged.
    ''' </summary>
    Private updateFormFlag As Boolean
    ''' <summary>
    ''' True from the constructor until the end of SetupWindow; both edit handlers do nothing while
    ''' it is set.
    ''' </summary>
    Private setupFlag As Boolean

    Private myFrame As MyFrameBox
    Private myCombo As MyComboBox
    ''' <summary>
    ''' Two boxes: index 0 holds the On threshold and index 1 the Off threshold, matching
    ''' digitalOutputValues(0) and (1).
    ''' </summary>
    Private TextBox1(1) As MyTextBox
    Private Label1(1) As Label
    Private infoLabel As Label
    Private unitLabel As Label

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Set before SetupFrame attaches the handlers, so no event raised during construction
        ' reaches engineData.
        setupFlag = True

        ' Add any initialization after the InitializeComponent() call.
        SetupFrame()

        windowNumber = 14
        Me.Text = "Relay Control"
        Me.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 14
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' A user close marks the window as closed, while any other close reason leaves the open flag
    ''' as it was. The window state is saved in every case. With overrideDisposeFlag set, the close
    ''' is cancelled and the form is hidden, so this instance stays alive for later reuse.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If (e.CloseReason = CloseReason.UserClosing) Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = CInt(Me.WindowState)
        If (frmGlobal.overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    Public Sub SetupWindow()

        ' Restores the saved position only in the normal state. The client size is fixed at 850 by
        ' 430, and the saved width and height are not read here.
        frmGlobal.saveWindow(windowNumber).open = True

        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New System.Drawing.Point(850, 430)
        End If


        ' The saved state is applied after the bounds, so a window restored as maximized keeps its
        ' saved normal position underneath.
        Me.WindowState = CType(frmGlobal.saveWindow(windowNumber).windowState, FormWindowState)
        Me.Visible = True
        ' On this first call, UpdateForm formats with the "F0" set in SetupFrame, because
        ' UpdateLimits runs only afterwards. Clearing setupFlag last keeps the handlers silent
        ' while the controls are filled.
        UpdateForm()
        UpdateLimits()
        setupFlag = False

    End Sub

    Public Sub SaveFormPosition()

        ' Only normal-state bounds are saved, so closing while minimized or maximized keeps the
        ' last normal placement.
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()

    End Sub

    Private Sub SetupFrame()

        Dim VerticalDistance As Single = 10
        Dim HorizontalDistance As Single = 10
        Dim frameWidth As Single = 200
        Dim frameHeight As Single = 121
        Dim frameWidthSpace As Single = frameWidth + 10
        Dim frameHeightSpace As Single = frameHeight + 10

        myFrame = New MyFrameBox
        ' frameNumber is never assigned, so it stays 0. The frame therefore sits at (10,10), 200
        ' by 121, and is titled "Digital Output #1 ".
        Dim frameNumber As Integer

        myFrame.Location = New System.Drawing.Point(CInt(HorizontalDistance + frameWidthSpace * frameNumber), CInt(VerticalDistance))
        myFrame.Size = New System.Drawing.Point(CInt(frameWidth), CInt(frameHeight))
        myFrame.Text = "Digital Output #" & (frameNumber + 1).ToString() & " "
        Me.Controls.Add(myFrame)

        myCombo = New MyComboBox
        myCombo.Location = New System.Drawing.Point(CInt(HorizontalDistance), CInt(2 * VerticalDistance))
        myCombo.Width = CInt(frameWidth - 2 * HorizontalDistance)
        myCombo.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        myCombo.Tag = frameNumber
        myCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        ' The combo items follow the order of frmGlobal.digitalOutputTypeArray, so a SelectedIndex
        ' value is used directly as the stored output type.
        For i As Integer = 0 To UBound(frmGlobal.digitalOutputTypeArray)
            myCombo.Items.Add(frmGlobal.digitalOutputTypeArray(i).ToString)
        Next
        myFrame.Controls.Add(myCombo)

        Dim textBoxNumber As Integer = 0
        Dim CurrentRow As Integer
        ' With two boxes, this loop runs once with CurrentRow 0. It places box 0 at (10,70) and
        ' box 1 at (130,70), each 60 wide, with their labels 20 pixels above at x 20 and 140.
        For CurrentRow = 0 To UBound(TextBox1) Step 2

            TextBox1(CurrentRow) = New MyTextBox
            TextBox1(CurrentRow + 1) = New MyTextBox
            Label1(CurrentRow) = New Label
            Label1(CurrentRow + 1) = New Label
            Label1(CurrentRow).AutoSize = True
            Label1(CurrentRow + 1).AutoSize = True
            TextBox1(CurrentRow).Location = New Point(CInt(1.0 * HorizontalDistance), CInt(7 * VerticalDistance))
            Label1(CurrentRow).Location = New Point(CInt(2 * HorizontalDistance), CInt(5 * VerticalDistance))
            Label1(CurrentRow).Width = CInt(6 * HorizontalDistance)
            TextBox1(CurrentRow).Width = CInt(6 * HorizontalDistance)
            TextBox1(CurrentRow + 1).Location = New Point(CInt(13 * HorizontalDistance), CInt(7 * VerticalDistance))
            Label1(CurrentRow + 1).Location = New Point(CInt(14 * HorizontalDistance), CInt(5 * VerticalDistance))
            Label1(CurrentRow + 1).Width = CInt(6 * HorizontalDistance)
            TextBox1(CurrentRow + 1).Width = CInt(6 * HorizontalDistance)
            TextBox1(CurrentRow).TextAlign = HorizontalAlignment.Center
            TextBox1(CurrentRow + 1).TextAlign = HorizontalAlignment.Center
            TextBox1(CurrentRow).myFormat = "F0"
            TextBox1(CurrentRow + 1).myFormat = "F0"
            ' The Tag holds the box index, which TextBoxLostFocus uses both as the
            ' digitalOutputValues slot and, divided by 2, as the type entry.
            TextBox1(CurrentRow).Tag = CurrentRow
            TextBox1(CurrentRow + 1).Tag = CurrentRow + 1
            myFrame.Controls.Add(TextBox1(CurrentRow))
            myFrame.Controls.Add(TextBox1(CurrentRow + 1))
            myFrame.Controls.Add(Label1(CurrentRow))
            myFrame.Controls.Add(Label1(CurrentRow + 1))
            textBoxNumber += 1

        Next

        infoLabel = New Label
        myFrame.Controls.Add(infoLabel)
        infoLabel.Text = ""
        infoLabel.AutoSize = True
        infoLabel.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        ' Placed below the combo, over the area the On label uses, for the text shown when the
        ' boxes are hidden.
        infoLabel.Location = New Point(10, myCombo.Bottom + 8)

        unitLabel = New Label
        myFrame.Controls.Add(unitLabel)
        With unitLabel
            .Text = ""
            .AutoSize = True
            .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        End With

        ' Handlers are attached last, after every control exists. setupFlag still blocks them
        ' until SetupWindow ends.
        AddHandler myCombo.SelectedIndexChanged, AddressOf SelectedIndexChanged

        For i As Integer = 0 To UBound(TextBox1)
            AddHandler TextBox1(i).LostFocus, AddressOf TextBoxLostFocus
        Next
    End Sub

    Private Sub UpdateLimits()

        Dim index As Integer
        Dim index2 As Integer
        Dim maxValue As Single
        Dim minValue As Single
        Dim format As String

        ' Entry n sets the limits and format of boxes 2n and 2n+1, so entry 0 drives boxes 0 and
        ' 1. Temperature, percent and volt bounds pass through the ...ToEcuUnits helpers, while
        ' the RPM and MAP bounds are literal numbers.
        For index = 0 To UBound(frmGlobal.engineData.digitalOutputType)

            Select Case frmGlobal.engineData.digitalOutputType(index)

                Case frmGlobal.DIGITAL_OUTPUT_TYPE_AIR
                    maxValue = frmGlobal.TemperatureToEcuUnits(3000)
                    minValue = frmGlobal.TemperatureToEcuUnits(-3000)
                    format = "F0"

                Case frmGlobal.DIGITAL_OUTPUT_TYPE_WATER
                    maxValue = frmGlobal.TemperatureToEcuUnits(3000)
                    minValue = frmGlobal.TemperatureToEcuUnits(-3000)
                    format = "F0"

                Case frmGlobal.DIGITAL_OUTPUT_TYPE_RPM
                    maxValue = 30000
                    minValue = 0
                    format = "F0"

                Case frmGlobal.DIGITAL_OUTPUT_TYPE_MAP
                    maxValue = 3000
                    minValue = -3000
                    format = "F1"

                Case frmGlobal.DIGITAL_OUTPUT_TYPE_TPS
                    maxValue = frmGlobal.PercentToEcuUnits(100)
                    minValue = frmGlobal.PercentToEcuUnits(0)
                    format = "F1"

                Case frmGlobal.DIGITAL_OUTPUT_TYPE_ANALOG_1 To frmGlobal.DIGITAL_OUTPUT_TYPE_ANALOG_3
                    ' The second argument is 5 for the analog inputs and 22 for battery voltage,
                    ' the same pairing TextBoxLostFocus uses when it converts entries.
                    maxValue = frmGlobal.VoltsToEcuUnits(5, 5)
                    minValue = frmGlobal.VoltsToEcuUnits(0, 5)
                    format = "F2"

                Case frmGlobal.DIGITAL_OUTPUT_TYPE_BATTERY_VOLTAGE
                    maxValue = frmGlobal.VoltsToEcuUnits(30, 22)
                    minValue = frmGlobal.VoltsToEcuUnits(0, 22)
                    format = "F2"

                Case Else
                    ' Types with no threshold get a 0..0 range. Their boxes are hidden by
                    ' UpdateForm anyway.
                    maxValue = 0
                    minValue = 0
                    format = "F0"

            End Select

            index2 = index * 2
            TextBox1(index2).myMaxValue = maxValue
            TextBox1(index2).myMinValue = minValue
            TextBox1(index2).myFormat = format
            TextBox1(index2 + 1).myMaxValue = maxValue
            TextBox1(index2 + 1).myMinValue = minValue
            TextBox1(index2 + 1).myFormat = format

        Next
    End Sub

    ''' <summary>
    ''' Loads the output type and its two thresholds in display units, the reverse of
    ''' TextBoxLostFocus. updateFormFlag keeps the combo change from writing to the unit. Types
    ''' with no threshold hide the boxes.
    ''' </summary>
    Public Sub UpdateForm()
        Dim i As Integer
        Dim value As Single
        Dim unitText As String = ""
        Dim showValues As Boolean = True
        ' Only type entry 0 is read, and it serves both boxes.
        Dim outputType As Integer = frmGlobal.engineData.digitalOutputType(0)

        ' Set before SelectedIndex changes, because that assignment raises SelectedIndexChanged.
        updateFormFlag = True
        myCombo.SelectedIndex = outputType
        For i = 0 To UBound(TextBox1)
            ' RPM and the hidden types keep the raw stored number, while the other cases overwrite
            ' it with a converted display value.
            value = frmGlobal.engineData.digitalOutputValues(i)
            Select Case outputType
                Case frmGlobal.DIGITAL_OUTPUT_TYPE_MAP
                    value = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.digitalOutputValues(i))
                    unitText = frmGlobal.realTimeData.map.unit
                Case frmGlobal.DIGITAL_OUTPUT_TYPE_TPS
                    value = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.digitalOutputValues(i))
                    unitText = " %"
                Case frmGlobal.DIGITAL_OUTPUT_TYPE_ANALOG_1 To frmGlobal.DIGITAL_OUTPUT_TYPE_ANALOG_3, frmGlobal.DIGITAL_OUTPUT_TYPE_BATTERY_VOLTAGE
                    value = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.digitalOutputValues(i))
                    unitText = " V"
                Case frmGlobal.DIGITAL_OUTPUT_TYPE_AIR, frmGlobal.DIGITAL_OUTPUT_TYPE_WATER
                    value = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.digitalOutputValues(i))
                    ' Water temperature also uses the air channel's unit text.
                    unitText = frmGlobal.realTimeData.air.unit
                Case frmGlobal.DIGITAL_OUTPUT_TYPE_RPM
                    unitText = " rpm"
                Case frmGlobal.DIGITAL_OUTPUT_TYPE_OFF, frmGlobal.DIGITAL_OUTPUT_TYPE_ALWAYS_ON, frmGlobal.DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_1, frmGlobal.DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_2
                    showValues = False
            End Select
            TextBox1(i).myValue = value
            ' The text uses whatever myFormat holds now. After a type change, UpdateLimits has
            ' already run, so a MAP threshold shows with one decimal ("F1").
            TextBox1(i).Text = value.ToString(TextBox1(i).myFormat)
            TextBox1(i).Visible = showValues
            Label1(i).Visible = showValues
        Next
        Label1(0).Text = "On"
        Label1(1).Text = "Off"
        unitLabel.Text = unitText
        unitLabel.Visible = showValues
        ' Sits just right of the Off box: its right edge is 130+60=190, so the label lands at
        ' (195,73).
        unitLabel.Location = New Point(TextBox1(1).Right + 5, TextBox1(1).Top + 3)
        infoLabel.Text = myCombo.Text
        ' It sits where the On label is, so it shows only when the boxes are hidden.
        infoLabel.Visible = Not showValues
        updateFormFlag = False
    End Sub

    ''' <summary>
    ''' Converts the edited display value back into ECU units for its slot. The entry is ignored
    ''' until setup has finished.
    ''' </summary>
    Private Sub TextBoxLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        If (setupFlag = False) Then

            Dim valueBox As MyTextBox = CType(sender, MyTextBox)

            Dim textBoxNumber As Integer
            Dim singleValue As Single
            Dim myValue As Integer

            textBoxNumber = CInt(valueBox.Tag)
            ' The value is read through the Tag index rather than the sender, so the Tag must
            ' match the box's position in TextBox1.
            singleValue = Convert.ToSingle(TextBox1(textBoxNumber).SingleValue)

            ' Box 0 or 1 divided by 2 gives type entry 0.
            Select Case frmGlobal.engineData.digitalOutputType(textBoxNumber \ 2)

                Case frmGlobal.DIGITAL_OUTPUT_TYPE_MAP
                    ' The Short keeps its sign in myValue, so a pressure below zero stays negative.
                    myValue = frmGlobal.PressureToEcuUnits(singleValue)

                Case frmGlobal.DIGITAL_OUTPUT_TYPE_TPS
                    myValue = CUShort(frmGlobal.PercentToEcuUnits(singleValue))

                Case frmGlobal.DIGITAL_OUTPUT_TYPE_ANALOG_1 To frmGlobal.DIGITAL_OUTPUT_TYPE_ANALOG_3
                    myValue = frmGlobal.VoltsToEcuUnits(singleValue, 5)

                Case frmGlobal.DIGITAL_OUTPUT_TYPE_BATTERY_VOLTAGE
                    myValue = frmGlobal.VoltsToEcuUnits(singleValue, 22)

                Case frmGlobal.DIGITAL_OUTPUT_TYPE_AIR
                    myValue = frmGlobal.TemperatureToEcuUnits(singleValue)

                Case frmGlobal.DIGITAL_OUTPUT_TYPE_WATER
                    myValue = frmGlobal.TemperatureToEcuUnits(singleValue)

                Case Else
                    ' For RPM and any other type without a conversion, the number is stored as
                    ' typed. CUShort raises an OverflowException below 0 or above 65535, and the
                    ' RPM limits of 0..30000 keep entries inside that range.
                    myValue = CUShort(singleValue)

            End Select

            ' A value is written only when it differs from the stored one, so a box that merely
            ' loses focus sends nothing. CShort accepts only -32768..32767.
            If (myValue <> frmGlobal.engineData.digitalOutputValues(textBoxNumber)) Then
                frmGlobal.engineData.digitalOutputValues(textBoxNumber) = CShort(myValue)
                frmEthernet.WriteDigitalArrays()
            End If
        End If
    End Sub

    Private Sub SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Ignores the change UpdateForm makes when it loads the stored type.
        If (updateFormFlag = True) Then
            Exit Sub
        End If

        If (setupFlag = False) Then

            Dim typeCombo As MyComboBox = CType(sender, MyComboBox)
            Dim comboNumber As Integer = CInt(typeCombo.Tag)

            ' The combo index is stored as a Byte type code, which assumes the item order matches
            ' the type constants.
            If frmGlobal.engineData.digitalOutputType(comboNumber) <> typeCombo.SelectedIndex Then
                frmGlobal.engineData.digitalOutputType(comboNumber) = CByte(typeCombo.SelectedIndex)
                frmEthernet.WriteDigitalArrays()
                ' UpdateLimits runs before UpdateForm so the boxes are redrawn with the new type's
                ' format and range.
                UpdateLimits()
                UpdateForm()
            End If
        End If

    End Sub

End Class
