''' <summary>
''' Edits the calibration of one analog channel, chosen by typeFlag: a range combo plus two points,
''' each made of a voltage and a user value. The constructor builds the controls, then loadData
''' fills them from the engineData analogChannel arrays at myIndex. Each text box saves itself on
''' LostFocus: the entry is converted to ECU units and stored, and WriteUserData is called only when
''' the stored value changes. All boxes are then reloaded. Changing the range saves and reloads in
''' the same way, because the user values are converted through the range. Done only closes the
''' form, since every edit has already been saved.
''' </summary>
Public Class frmSetupUserData1

    ''' <summary>
    ''' Headings in order: Range, Point #1, Point #2, Voltage, Value.
    ''' </summary>
    Private calLabel(4) As Label
    ''' <summary>
    ''' Tag 0 and 2 are the voltages of points 1 and 2; Tag 1 and 3 are their user values.
    ''' </summary>
    Private calText(3) As MyTextBox
    Private calCombo As MyComboBox
    Private doneButton As Button

    Private titleStr As String
    Private nameLabel As Label

    Private myIndex As Byte

    Public Sub New(ByVal typeFlag As Byte, ByVal nameStr As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        myIndex = typeFlag

        ' Size is set before setupForm because the layout is computed from ClientSize.
        Size = New Point(200, 250)
        Text = "Calibrate"

        titleStr = Trim(nameStr)

        setupForm()
        loadData()

    End Sub

    Private Sub setupForm()

        nameLabel = New Label
        Controls.Add(nameLabel)
        With nameLabel
            .AutoSize = True
            .Text = titleStr
            .Location = New Point((ClientSize.Width - .Width) / 2, 15)
        End With

        For index = 0 To UBound(calLabel)
            calLabel(index) = New Label
            Controls.Add(calLabel(index))
            With calLabel(index)
                .AutoSize = True
            End With
        Next
        calLabel(0).Text = "Range"
        calLabel(1).Text = "Point #1"
        calLabel(2).Text = "Point #2"
        calLabel(3).Text = "Voltage"
        calLabel(4).Text = "Value"

        calLabel(0).Location = New Point(10, nameLabel.Bottom + 20)

        calCombo = New MyComboBox
        Controls.Add(calCombo)
        With calCombo
            .Width = 100
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            For index = 0 To UBound(analogChannelRangeArray)
                .Items.Add(analogChannelRangeArray(index))
            Next
            ' The first selection is made before the handler is attached, so it does not write
            ' user data.
            .SelectedIndex = 0
            .Location = New Point(calLabel(0).Right + 20, calLabel(0).Top - LabelToTextBoxOffset)
            AddHandler .SelectedIndexChanged, AddressOf calCombo_SelectedIndexChanged
        End With

        For index = 0 To UBound(calText)
            calText(index) = New MyTextBox
            Controls.Add(calText(index))
            With calText(index)
                .Width = 50
                .TextAlign = HorizontalAlignment.Center
                .myMinValue = -32000
                .myMaxValue = 32000
                .myFormat = "F2"
                ' The shared LostFocus handler reads Tag to tell which field left focus.
                .Tag = index
                AddHandler calText(index).LostFocus, AddressOf calText_LostFocus
            End With
        Next

        doneButton = New Button
        Controls.Add(doneButton)
        With doneButton
            .Text = "Done"
            .Location = New Point((ClientSize.Width - doneButton.Width) / 2, ClientSize.Height - doneButton.Height - 10)
            AddHandler .Click, AddressOf doneButton_click
        End With

        ' The column headings are placed under the combo first, and the row labels go beneath
        ' them. Voltage sits at the width of "Point #1" plus 20 so it clears the row labels; the
        ' boxes then take their x from the headings and their y from the row labels.
        calLabel(3).Location = New Point(calLabel(1).Width + 20, calCombo.Bottom + 20)
        calLabel(4).Location = New Point(calLabel(3).Right + 20, calLabel(3).Top)
        calLabel(1).Location = New Point(10, calLabel(3).Bottom + 20)
        calLabel(2).Location = New Point(10, calLabel(1).Bottom + 20)

        calText(0).Location = New Point(calLabel(3).Left, calLabel(1).Top - LabelToTextBoxOffset)
        calText(1).Location = New Point(calLabel(4).Left, calText(0).Top)
        calText(2).Location = New Point(calLabel(3).Left, calLabel(2).Top - LabelToTextBoxOffset)
        calText(3).Location = New Point(calLabel(4).Left, calText(2).Top)

    End Sub

    Private Sub doneButton_click(ByVal sender As Object, ByVal e As System.EventArgs)

        Close()

    End Sub

    Private Sub loadData()

        ' Setting SelectedIndex here raises calCombo_SelectedIndexChanged. That handler returns at
        ' once because the index already equals the stored range, so reloading causes no write.
        ' The stored range must be a valid item index.
        calCombo.SelectedIndex = engineData.analogChannelCalRange(myIndex)

        calText(0).Text = EcuUnitsToVolts(engineData.analogChannelCalVoltage1(myIndex)).ToString("F2")
        calText(2).Text = EcuUnitsToVolts(engineData.analogChannelCalVoltage2(myIndex)).ToString("F2")
        ' User values are converted through the channel's range; voltages do not depend on it.
        calText(1).Text = EcuUnitsToUserAnalog(engineData.analogChannelCalValue1(myIndex), engineData.analogChannelCalRange(myIndex)).ToString("F2")
        calText(3).Text = EcuUnitsToUserAnalog(engineData.analogChannelCalValue2(myIndex), engineData.analogChannelCalRange(myIndex)).ToString("F2")

    End Sub

    Private Sub calText_LostFocus(ByVal sender As Object, ByVal e As EventArgs)

        Dim textIndex As Integer = CType(sender, MyTextBox).Tag
        Dim value As Single = calText(textIndex).myValue
        Dim unitValue As Short

        Select Case textIndex
            Case 0
                ' The comparison is made in ECU units, so an entry that rounds to the already
                ' stored units triggers no WriteUserData.
                unitValue = VoltsToEcuUnits(value, 5)
                If unitValue <> engineData.analogChannelCalVoltage1(myIndex) Then
                    engineData.analogChannelCalVoltage1(myIndex) = unitValue
                    WriteUserData()
                End If
            Case 2
                unitValue = VoltsToEcuUnits(value, 5)
                If unitValue <> engineData.analogChannelCalVoltage2(myIndex) Then
                    engineData.analogChannelCalVoltage2(myIndex) = unitValue
                    WriteUserData()
                End If
            Case 1
                unitValue = UserAnalogToEcuUnits(value, engineData.analogChannelCalRange(myIndex))
                If unitValue <> engineData.analogChannelCalValue1(myIndex) Then
                    engineData.analogChannelCalValue1(myIndex) = unitValue
                    WriteUserData()
                End If
            Case 3
                unitValue = UserAnalogToEcuUnits(value, engineData.analogChannelCalRange(myIndex))
                If unitValue <> engineData.analogChannelCalValue2(myIndex) Then
                    engineData.analogChannelCalValue2(myIndex) = unitValue
                    WriteUserData()
                End If
            Case Else
                Debug.Print("Case " & textIndex & " not done")
        End Select

        ' The reload runs even when nothing changed, so the typed text is replaced by the stored
        ' value after the round trip through ECU units, formatted "F2".
        loadData()

    End Sub

    Private Sub calCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        ' This guard stops the SelectedIndex assignment in loadData from writing again and
        ' reloading in a loop.
        If calCombo.SelectedIndex = engineData.analogChannelCalRange(myIndex) Then Exit Sub

        engineData.analogChannelCalRange(myIndex) = calCombo.SelectedIndex
        WriteUserData()
        ' The stored ECU values for the points are kept; only their displayed user values change
        ' under the new range.
        loadData()

    End Sub

End Class
