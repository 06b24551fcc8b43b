''' <summary>
''' Edits the ECU's switch-input ignition compensation settings and shows the live state of the two
''' switch inputs in a side grid. The constructor builds a compensation frame, a cut frame and the
''' status grid through setupFrame. SetupWindow restores the saved window placement, lays out the
''' controls with moveForm and fills them from engineData with loadData. While it does this,
''' setupFlag makes the change handlers return early. When a compensation control changes, its
''' handler updates engineData and sends the settings through frmEthernet.WriteDigitalInputComp.
''' updateGrid fills the grid's value column from engineData, compFactors and realTimeData, or shows
''' placeholders while the ECU is offline.
''' </summary>
Public Class frmDigitalInputModify
    ''' <summary>
    ''' Row indices in the status grid. Rows 2 and 5 are never given a label, and the cut row is
    ''' hidden in setupFrame.
    ''' </summary>
    Private Const DATA_ROW_IGN As Integer = 0
    Private Const DATA_ROW_CUT As Integer = 1
    Private Const DATA_ROW_DI_1 As Integer = 3
    Private Const DATA_ROW_DI_2 As Integer = 4

    ''' <summary>
    ''' Index into saveWindow, and the value written to windowWithFocus while this form is active.
    ''' The constructor sets it to 87.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True while code is filling controls, so that the change handlers do nothing. It is set true
    ''' in the constructor and cleared only at the end of SetupWindow, so no handler writes anything
    ''' before SetupWindow has run once.
    ''' </summary>
    Private setupFlag As Boolean
    'ignition comp
    Private ignFrame As MyFrameBox
    Private ignEnable As CheckBox
    ''' <summary>
    ''' One element per switch (indices 0 and 1). Each text box's Tag holds its index, so the shared
    ''' LostFocus handler knows which switch it belongs to.
    ''' </summary>
    Private ignText(1) As MyTextBox
    Private ignlabel(1) As Label
    Private ignInvertCheckBox(1) As CheckBox
    Private ignFilter As MyComboBox
    Private ignFilterLabel As Label
    'data grid
    Private dataGrid As statusGrid

    'ignition cut
    Private cutFrame As MyFrameBox
    Private cutEnable As CheckBox
    Private cutText(1) As MyTextBox
    Private cutlabel(1) As Label
    Private cutInvertCheckBox(1) As CheckBox
    Private cutFilter As MyComboBox
    Private cutFilterLabel As Label

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.setupFlag = True

        setupFrame()
        windowNumber = 87
        Me.Text = "Switch Inputs Modify Ignition"
        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)

    End Sub

    Private Sub frmActivated(sender As Object, e As EventArgs) Handles Me.Activated
        windowWithFocus = windowNumber
    End Sub

    Private Sub frmDeactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub
    ''' <summary>
    ''' A user close marks the window as not open; the window state is saved on every close. When
    ''' overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so the same
    ''' instance can be shown again by SetupWindow.
    ''' </summary>
    Private Sub frmFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If (e.CloseReason = CloseReason.UserClosing) Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState


        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    Public Sub SetupWindow()


        ' Raised again before loadData assigns Checked, SelectedIndex and Text, so that those
        ' assignments do not trigger writes to the ECU.
        Me.setupFlag = True

        'set the coordinates from the last time window was open during this session
        saveWindow(windowNumber).open = True

        ' The saved position and a fixed 600 x 220 client size are applied only in Normal state.
        ' After that, the saved window state is restored.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Point(600, 220)
        End If

        Me.WindowState = saveWindow(windowNumber).windowState

        Me.Visible = True

        ' Layout comes before loadData and before setupFlag is cleared.
        moveForm()
        loadData()

        Me.setupFlag = False

    End Sub

    Public Sub SaveFormPosition()

        'save all state AFTER you set the .open value from the current state
        If (Me.WindowState = FormWindowState.Normal) Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub
    Private Sub setupFrame()
        Dim maxHeight As Integer
        Dim frameWidth As Integer

        'ignition comp
        ignFrame = New MyFrameBox
        Me.Controls.Add(ignFrame)
        With ignFrame
            .Text = "Switch Input Ignition Comp"
        End With

        ignEnable = New CheckBox
        ignFrame.Controls.Add(ignEnable)
        With ignEnable
            .AutoSize = True
            .Text = "Enable"
            AddHandler .CheckedChanged, AddressOf ignEnable_CheckChanged
        End With

        ' Each compensation text box is limited to -40..40 through the MyTextBox bounds. The
        ' shared LostFocus handler reads the new value.
        For I = 0 To UBound(ignText)
            ignText(I) = New MyTextBox
            ignFrame.Controls.Add(ignText(I))
            With ignText(I)
                .Tag = I
                .Width = 50
                .myMinValue = -40
                .myMaxValue = 40
                .TextAlign = HorizontalAlignment.Center
                AddHandler .LostFocus, AddressOf ignText_LostFocus
            End With

            ignlabel(I) = New Label
            ignFrame.Controls.Add(ignlabel(I))
            With ignlabel(I)
                .AutoSize = True
                .Text = "SW #" & (I + 1)
            End With
        Next

        For I = 0 To UBound(ignInvertCheckBox)
            ignInvertCheckBox(I) = New CheckBox
            ignFrame.Controls.Add(ignInvertCheckBox(I))
            With ignInvertCheckBox(I)
                .Text = "Invert"
                .AutoSize = True
                .Tag = I
                AddHandler .CheckedChanged, AddressOf ignInvertCheckBox_CheckChanged
            End With
        Next

        ignFilter = New MyComboBox
        ignFrame.Controls.Add(ignFilter)
        With ignFilter
            .Items.Clear()
            ' The filter's selected index is stored directly as digitalInputIgnCompFilter, so the
            ' order of filterTypeArray must match the stored filter values.
            For I = 0 To UBound(filterTypeArray)
                .Items.Add(filterTypeArray(I))
            Next
            .Width = 100
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            AddHandler .SelectedIndexChanged, AddressOf ignFilter_selectedIndexChanged
        End With

        ignFilterLabel = New Label
        ignFrame.Controls.Add(ignFilterLabel)
        With ignFilterLabel
            .AutoSize = True
            .Text = "Filter"
        End With

        'ign cut frame
        cutFrame = New MyFrameBox
        Me.Controls.Add(cutFrame)
        With cutFrame
            .Text = "Digital Input Ignition Cut (%)"
        End With

        cutEnable = New CheckBox
        cutFrame.Controls.Add(cutEnable)
        With cutEnable
            .AutoSize = True
            .Text = "Enable"
        End With

        For I = 0 To UBound(cutText)
            cutText(I) = New MyTextBox
            cutFrame.Controls.Add(cutText(I))
            With cutText(I)
                .Tag = I
                .Width = 50
                .myMinValue = 0
                .myMaxValue = 100
                .TextAlign = HorizontalAlignment.Center
            End With

            cutlabel(I) = New Label
            cutFrame.Controls.Add(cutlabel(I))
            With cutlabel(I)
                .AutoSize = True
                .Text = "SW #" & (I + 1)
            End With
        Next

        For I = 0 To UBound(cutInvertCheckBox)
            cutInvertCheckBox(I) = New CheckBox
            cutFrame.Controls.Add(cutInvertCheckBox(I))
            With cutInvertCheckBox(I)
                .Text = "Invert"
                .AutoSize = True
                .Tag = I
            End With
        Next

        cutFilter = New MyComboBox
        cutFrame.Controls.Add(cutFilter)
        With cutFilter
            .Items.Clear()
            For I = 0 To UBound(filterTypeArray)
                .Items.Add(filterTypeArray(I))
            Next
            .Width = 100
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
        End With

        cutFilterLabel = New Label
        cutFrame.Controls.Add(cutFilterLabel)
        With cutFilterLabel
            .AutoSize = True
            .Text = "Filter"
        End With

        'create data grid
        dataGrid = New statusGrid
        Me.Controls.Add(dataGrid)
        With dataGrid
            ' Six rows by two columns: labels in column 0, values in column 1. The grid is
            ' disabled and has no scroll bars, so it is display-only.
            .RowCount = 6
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False

            'set row and column size so that it fits the grid size
            maxHeight = 0
            ' Height is 6 rows x 24 = 144 plus 4 for the border, giving 148. Width adds 1 per
            ' column: 201 + 76 = 277.
            For x = 0 To (.RowCount - 1) 'rows has a zero based index, count has 1 based index
                .Rows(x).Height = 24
                maxHeight = maxHeight + .Rows(x).Height
            Next
            maxHeight = maxHeight + 4

            .Columns(0).Width = 200
            .Columns(1).Width = 75
            frameWidth = 0
            For I = 0 To (.ColumnCount - 1) 'columns has zero based index, count has 1 based index
                frameWidth = frameWidth + .Columns(I).Width + 1
            Next
            .ClearSelection()
            .Size = New Point(frameWidth, maxHeight)

            For c = 0 To (.ColumnCount - 1)
                For r = 0 To (.RowCount - 1)
                    .Item(c, r).Style.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
                    .Item(c, r).Style.Format = "F0"
                    .Item(c, r).Style.BackColor = Color.Blue
                    .Item(c, r).Style.ForeColor = Color.White
                    .Item(c, r).Style.Font = New Font("Arial", fontSize10, FontStyle.Regular)
                    ' Selection colours equal the normal colours, so a selected cell looks the
                    ' same as any other cell.
                    .Item(c, r).Style.SelectionBackColor = .Item(c, r).Style.BackColor
                    .Item(c, r).Style.SelectionForeColor = .Item(c, r).Style.ForeColor
                Next
            Next


        End With

        dataGrid.Item(0, DATA_ROW_IGN).Value = "Switch Input Ignition Comp"
        dataGrid.Item(0, DATA_ROW_CUT).Value = "Switch Input Ignition Cut"
        dataGrid.Rows(1).Visible = False
        dataGrid.Item(0, DATA_ROW_DI_1).Value = "Switch Input #1"
        dataGrid.Item(0, DATA_ROW_DI_2).Value = "Switch Input #2"

    End Sub
    Public Sub updateGrid()

        ' While offline, rows with a label show "--" in the value column and rows without a label
        ' stay blank.
        If ecuOnline = False Then
            For z = 0 To (dataGrid.RowCount - 1)
                If dataGrid.Item(0, z).Value = "" Then
                    dataGrid.Item(1, z).Value = ""
                Else
                    dataGrid.Item(1, z).Value = "--"
                End If
            Next

        Else
            'Switch input ign comp
            If engineData.digitalInputIgnCompEnable > 0 Then
                ' Converts the live compensation from ECU units to an angle, shown with one
                ' decimal and the degree character.
                dataGrid.Item(1, DATA_ROW_IGN).Value = EcuUnitsToAngle(compFactors.digitalInputIgnComp).ToString("F1") & " " & myDegChar
            Else
                dataGrid.Item(1, DATA_ROW_IGN).Value = "Disabled"
            End If

            ' Switch inputs 0 and 1 fill rows 3 and 4. "On" turns the cell green and "Off"
            ' restores the blue background.
            For I = 0 To 1
                If (realTimeData.digitalInput(I) > 0) Then
                    dataGrid.Item(1, (DATA_ROW_DI_1 + I)).Value = "On"
                    dataGrid.Item(1, (DATA_ROW_DI_1 + I)).Style.BackColor = Color.LimeGreen
                Else
                    dataGrid.Item(1, (DATA_ROW_DI_1 + I)).Value = "Off"
                    dataGrid.Item(1, (DATA_ROW_DI_1 + I)).Style.BackColor = Color.Blue
                End If
            Next
        End If

    End Sub
    Private Sub moveForm()
        'data table
        dataGrid.Location = New Point(10, 10)

        'frame
        ignFrame.Location = New Point(dataGrid.Right + 10, 15)
        ' With the 600 px client width and the 277 px grid, the frame starts at x = 297 and is 600
        ' - 277 - 30 = 293 wide, which leaves a 10 px right margin.
        ignFrame.Width = Me.ClientSize.Width - dataGrid.Width - 30
        ignFrame.Height = 140

        ignEnable.Location = New Point(10, 20)

        'label
        ignText(0).Location = New Point(10, ignEnable.Bottom + 10)
        For I = 1 To UBound(ignText)
            ignText(I).Location = New Point(ignText(I - 1).Right + 15, ignText(0).Top)
        Next

        For I = 0 To UBound(ignlabel)
            ' Centres each switch label under its text box and puts the invert check box below the
            ' label.
            ignlabel(I).Location = New Point(ignText(I).Left + ignText(I).Width / 2 - ignlabel(I).Width / 2, ignText(I).Bottom + 10)
            ignInvertCheckBox(I).Location = New Point(ignText(I).Left, ignlabel(I).Bottom + 10)
        Next

        ' The filter sits 10 px from the frame's right edge, with its label just to the left.
        ignFilter.Location = New Point(ignFrame.Width - ignFilter.Width - 10, ignEnable.Top - 2)
        ignFilterLabel.Location = New Point(ignFilter.Left - ignFilterLabel.Width - 10, ignEnable.Top)

        'cut points
        cutFrame.Visible = False
        cutFrame.Location = New Point(dataGrid.Right + 10, ignFrame.Bottom + 15)
        cutFrame.Width = Me.ClientSize.Width - dataGrid.Width - 30
        cutFrame.Height = 140

        cutEnable.Location = New Point(10, 20)

        'label
        cutText(0).Location = New Point(10, cutEnable.Bottom + 10)
        For I = 1 To UBound(cutText)
            cutText(I).Location = New Point(cutText(I - 1).Right + 15, cutText(0).Top)
        Next

        For I = 0 To UBound(cutlabel)
            cutlabel(I).Location = New Point(ignText(I).Left + cutText(I).Width / 2 - cutlabel(I).Width / 2, cutText(I).Bottom + 10)
            cutInvertCheckBox(I).Location = New Point(cutText(I).Left, cutlabel(I).Bottom + 10)
        Next

        cutFilter.Location = New Point(cutFrame.Width - cutFilter.Width - 10, cutEnable.Top - 2)
        cutFilterLabel.Location = New Point(cutFilter.Left - cutFilterLabel.Width - 10, cutEnable.Top)
    End Sub
    Private Sub loadData()

        'ignition comp
        If engineData.digitalInputIgnCompEnable > 0 Then
            ignEnable.Checked = True
        Else
            ignEnable.Checked = False
        End If

        ignFilter.SelectedIndex = engineData.digitalInputIgnCompFilter

        Dim tmpByte As Byte
        For I = 0 To UBound(ignInvertCheckBox)
            tmpByte = (2 ^ I)
            If (engineData.digitalInputIgnCompInvertFlag And tmpByte) Then
                ignInvertCheckBox(I).Checked = True
            Else
                ignInvertCheckBox(I).Checked = False
            End If
        Next

        For I = 0 To UBound(ignText)
            ' Stored values are in ECU units and are converted to angles for display with one
            ' decimal.
            ignText(I).Text = EcuUnitsToAngle(engineData.digitalInputIgnComp(I)).ToString("F1")
        Next

        'cut
        If engineData.digitalInputIgnCutEnable > 0 Then
            cutEnable.Checked = True
        Else
            cutEnable.Checked = False
        End If
        cutFilter.SelectedIndex = engineData.digitalInputIgnCutFilter

        For I = 0 To UBound(cutInvertCheckBox)
            tmpByte = (2 ^ I)
            If (engineData.digitalInputIgnCutInvertFlag And tmpByte) Then
                cutInvertCheckBox(I).Checked = True
            Else
                cutInvertCheckBox(I).Checked = False
            End If
        Next

        For I = 0 To UBound(cutText)
            cutText(I).Text = engineData.digitalInputIgnCut(I).ToString("F0")
        Next
    End Sub

    Private Sub ignInvertCheckBox_CheckChanged(sender As Object, e As EventArgs)
        Dim tmpByte As Byte = 0
        Dim bitMask As Byte

        If setupFlag = True Then Exit Sub
        ' Rebuilds the whole mask from both boxes (both checked gives 1 + 2 = 3). It sends only
        ' when the mask differs from the stored flag.
        For I = 0 To UBound(ignInvertCheckBox)
            bitMask = (2 ^ I)
            If ignInvertCheckBox(I).Checked = True Then tmpByte = tmpByte + bitMask
        Next

        If engineData.digitalInputIgnCompInvertFlag <> tmpByte Then
            engineData.digitalInputIgnCompInvertFlag = tmpByte
            frmEthernet.WriteDigitalInputComp()
        End If
    End Sub

    Private Sub ignFilter_selectedIndexChanged(sender As Object, e As EventArgs)
        If setupFlag = True Then Exit Sub
        ' Sends the new filter only when it differs from the stored value.
        If ignFilter.SelectedIndex <> engineData.digitalInputIgnCompFilter Then
            engineData.digitalInputIgnCompFilter = ignFilter.SelectedIndex
            frmEthernet.WriteDigitalInputComp()
        End If

    End Sub
    ''' <summary>
    ''' Unlike the other handlers, this one always sends and then refreshes the grid so the
    ''' compensation row shows Disabled or the live value.
    ''' </summary>
    Private Sub ignEnable_CheckChanged(sender As Object, e As EventArgs)
        If setupFlag = True Then Exit Sub
        If ignEnable.Checked Then
            engineData.digitalInputIgnCompEnable = 1
        Else
            engineData.digitalInputIgnCompEnable = 0
        End If
        frmEthernet.WriteDigitalInputComp()
        updateGrid()
    End Sub
    Private Sub ignText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The sender's Tag selects the switch. The entered angle is converted to ECU units as a
        ' Short and sent only when it differs from the stored value.
        Dim index As Integer = CInt(CType(sender, MyTextBox).Tag)
        Dim tmpSng As Single
        Dim tmpShort As Short

        If setupFlag = True Then Exit Sub
        tmpSng = ignText(index).myValue
        tmpShort = AngleToEcuUnits(tmpSng)
        If engineData.digitalInputIgnComp(index) <> tmpShort Then
            engineData.digitalInputIgnComp(index) = tmpShort
            frmEthernet.WriteDigitalInputComp()
        End If

        ' Reloads every control from engineData, so the text box shows the stored value
        ' re-formatted to one decimal.
        loadData()

    End Sub

End Class
