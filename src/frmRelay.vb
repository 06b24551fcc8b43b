''' <summary>
''' What the relay output does (relayType) and its thresholds. Boxes 0/1 are the fan on/off
''' temperatures, 2/3 the RPM on/off values, 4 the fuel pump prime time; only the boxes of the
''' chosen type are shown. All of them are in the setup block.
''' </summary>
Public Class frmRelay
    ''' <summary>
    ''' windowNumber indexes frmGlobal.saveWindow for this window's stored state. The same 49 is
    ''' written to windowWithFocus on activation.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' setupFlag is True during construction and while loadData fills the controls. This keeps the
    ''' combo and text box handlers from writing to the ECU on changes made by code.
    ''' </summary>
    Dim setupFlag As Boolean
    Dim typeLabel As Label
    Dim typeCombo As MyComboBox
    ''' <summary>
    ''' Declared with upper bound 4, each array holds five elements, 0 to 4. Each box also stores
    ''' its index in Tag, so the one LostFocus handler knows which value changed.
    ''' </summary>
    Dim valueLabel(4) As Label
    Dim valueText(4) As MyTextBox

    Public Sub New()
        setupFlag = True

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 49
        Me.Text = "Relay/Output Control"
        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        SetupFrame()
        frmMain.myHelp.SetHelpString(Me, CStr(HELP_ID_OnOffControl))

        setupFlag = False
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 49
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user clears the stored open flag. Any other close keeps it.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        ' With overrideDisposeFlag set, the form is hidden rather than closed, so its controls
        ' stay built for the next SetupWindow.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            ' The width is the combo's right edge plus 10: 130 + 160 + 10 = 300. The height ends
            ' below the row-1 box, because the value boxes only ever use rows 0 and 1.
            Me.ClientSize = New Size(typeCombo.Right + 10, valueText(1).Bottom + 10)
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True

        Call loadData()
    End Sub

    Public Sub SaveFormPosition()
        ' Only normal-state bounds are saved, so a minimized or maximized window does not
        ' overwrite the restored position.
        If (Me.WindowState = FormWindowState.Normal) Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Private Sub SetupFrame()
        Dim row As Integer

        typeLabel = New Label
        Me.Controls.Add(typeLabel)
        With typeLabel
            .AutoSize = True
            .Text = "Output Type"
            .Location = New Point(10, 14)
        End With

        typeCombo = New MyComboBox
        Me.Controls.Add(typeCombo)
        With typeCombo
            .Width = 160
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            ' Items are added in relayTypeArray order, so a combo index equals the relayType
            ' value. Both loadData and typeComboSelectedIndexChanged depend on that match.
            For i = 0 To UBound(frmGlobal.relayTypeArray)
                .Items.Add(frmGlobal.relayTypeArray(i))
            Next
            .Location = New Point(130, typeLabel.Top - LabelToTextBoxOffset)
        End With
        AddHandler typeCombo.SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged

        For i = 0 To 4
            ' The on/off pairs share rows 0 and 1; the prime time uses row 0.
            row = i Mod 2
            ' 4 Mod 2 is already 0, so this only states the row outright. Boxes that share a row
            ' sit in the same place, and loadData shows only the chosen type's boxes.
            If i = 4 Then row = 0

            valueLabel(i) = New Label
            Me.Controls.Add(valueLabel(i))
            With valueLabel(i)
                .AutoSize = True
                ' Each row is placed 14 pixels below the combo plus 30 per row, so row 1 sits 30
                ' pixels lower than row 0.
                .Location = New Point(10, typeCombo.Bottom + 14 + row * 30)
            End With

            valueText(i) = New MyTextBox
            Me.Controls.Add(valueText(i))
            With valueText(i)
                .Tag = i
                .Width = 75
                .TextAlign = HorizontalAlignment.Center
                ' F0 shows whole numbers for the temperature and RPM boxes. The prime-time box is
                ' switched to F1 after the loop.
                .myFormat = "F0"
                .Location = New Point(130, valueLabel(i).Top - LabelToTextBoxOffset)
            End With
            AddHandler valueText(i).LostFocus, AddressOf valueTextLostFocus
        Next
        ' Boxes 0 and 1 (temperatures, in display units) get limits of -40 to 400. Boxes 2 and 3
        ' (RPM) get 0 to 30000.
        For i = 0 To 1
            valueText(i).myMinValue = -40
            valueText(i).myMaxValue = 400
            valueText(i + 2).myMinValue = 0
            valueText(i + 2).myMaxValue = 30000
        Next
        valueText(4).myFormat = "F1"
        valueText(4).myMinValue = 0
        valueText(4).myMaxValue = 600
        ' Labels 0 and 1 are not set here, because loadData writes them with the current
        ' temperature unit.
        valueLabel(2).Text = "On (RPM)"
        valueLabel(3).Text = "Off (RPM)"
        valueLabel(4).Text = "Prime Time (s)"
    End Sub

    Private Sub loadData()
        ' The previous flag is saved and restored at the end, so a call made during setup leaves
        ' setupFlag True. Holding it True meanwhile stops the SelectedIndex assignment below from
        ' triggering a write.
        Dim tempFlag = setupFlag
        Dim unit As String
        setupFlag = True

        With frmGlobal.engineData
            ' A relayType beyond the combo's items shows index 0. engineData.relayType itself is
            ' left unchanged.
            If .relayType < typeCombo.Items.Count Then
                typeCombo.SelectedIndex = .relayType
            Else
                typeCombo.SelectedIndex = 0
            End If

            ' systemTempType 0 means Fahrenheit. Any other value is shown as Celsius.
            If .systemTempType = 0 Then unit = myDegChar & "F" Else unit = myDegChar & "C"
            valueLabel(0).Text = "On Temperature (" & unit & ")"
            valueLabel(1).Text = "Off Temperature (" & unit & ")"

            ' Temperatures and prime time are converted from ECU units for display. The RPM values
            ' are shown as stored.
            valueText(0).myValue = frmGlobal.EcuUnitsToTemperature(.fanOnTemp)
            valueText(1).myValue = frmGlobal.EcuUnitsToTemperature(.fanOffTemp)
            valueText(2).myValue = .rpmOnValue
            valueText(3).myValue = .rpmOffValue
            valueText(4).myValue = frmGlobal.EcuUnitsToTime(.fuelPumpPrimeTime)

            For i = 0 To 4
                ' Each box's text is built from myValue with its own format. A prime time of 2.5
                ' shows as "2.5", while an RPM of 3000 shows as "3000".
                valueText(i).Text = valueText(i).myValue.ToString(valueText(i).myFormat)
                Select Case i
                    Case 0, 1
                        valueText(i).Visible = (.relayType = RELAY_TYPE_FAN)
                    Case 2, 3
                        valueText(i).Visible = (.relayType = RELAY_TYPE_RPM)
                    Case Else
                        valueText(i).Visible = (.relayType = RELAY_TYPE_FUEL_PUMP)
                End Select
                ' Each label takes its box's visibility, so only the chosen type's labels and
                ' boxes appear.
                valueLabel(i).Visible = valueText(i).Visible
            Next
        End With

        setupFlag = tempFlag
    End Sub

    Private Sub typeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag Then Exit Sub

        ' The setup block is written only when the chosen type actually differs. loadData then
        ' shows the new type's boxes, and a visible frmOutputDiagnostics relabels its buttons.
        If frmGlobal.engineData.relayType <> typeCombo.SelectedIndex Then
            frmGlobal.engineData.relayType = CByte(typeCombo.SelectedIndex)
            frmEthernet.WriteSetupBlock()
            loadData()
            If frmOutputDiagnostics.Visible Then frmOutputDiagnostics.updateButtonLabels()
        End If
    End Sub

    Private Sub valueTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer
        Dim value As Single
        Dim temp As Short
        Dim writeFlag As Boolean = False
        If setupFlag Then Exit Sub

        ' Tag holds the box index assigned in SetupFrame.
        index = CInt(CType(sender, MyTextBox).Tag)
        value = valueText(index).myValue
        With frmGlobal.engineData
            Select Case index
                Case 0, 1
                    ' The temperature is converted to ECU units before the comparison, so an edit
                    ' that maps to the same stored value causes no write.
                    temp = frmGlobal.TemperatureToEcuUnits(value)
                    If index = 0 And .fanOnTemp <> temp Then
                        .fanOnTemp = temp
                        writeFlag = True
                    ElseIf index = 1 And .fanOffTemp <> temp Then
                        .fanOffTemp = temp
                        writeFlag = True
                    End If
                Case 2
                    ' CShort rounds half to even, so 1500.5 is stored as 1500. The 0 to 30000
                    ' limits fit within a Short.
                    If .rpmOnValue <> CShort(value) Then
                        .rpmOnValue = CShort(value)
                        writeFlag = True
                    End If
                Case 3
                    If .rpmOffValue <> CShort(value) Then
                        .rpmOffValue = CShort(value)
                        writeFlag = True
                    End If
                Case 4
                    ' The prime time is compared after conversion to ECU units, just as the
                    ' temperatures are.
                    If .fuelPumpPrimeTime <> frmGlobal.TimeToEcuUnits(value) Then
                        .fuelPumpPrimeTime = frmGlobal.TimeToEcuUnits(value)
                        writeFlag = True
                    End If
            End Select
        End With

        ' A changed value triggers one setup-block write. loadData then refills every box from the
        ' stored ECU units, so the display shows the value as converted back.
        If writeFlag Then
            frmEthernet.WriteSetupBlock()
            loadData()
        End If
    End Sub

End Class
