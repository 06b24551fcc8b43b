''' <summary>
''' Per-cylinder ignition compensation. cylinderCompIgnitionValueArray(a, b) holds input point a
''' for cylinder b (the order InitData fills it in), so grid cell (col, row) is ValueArray(row, col):
''' one column per cylinder, one row per point of the input axis shown on the left.
''' </summary>
Public Class frmCylinderIgnition
    ''' <summary>
    ''' Index into frmGlobal.saveWindow for this window's saved position, state and open flag; it is
    ''' also the value frmActivated puts in windowWithFocus.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' While True, the check box and combo handlers return at once, so values filled in by code are
    ''' never written to the unit; loadData and setupEnables save and restore it so a nested call
    ''' keeps the caller's setting.
    ''' </summary>
    Dim setupFlag As Boolean
    Dim enableCheckBox As CheckBox
    Dim typeLabel As Label
    Dim typeCombo As MyComboBox
    Dim frame As MyFrameBox
    Dim axisLabel As Label
    Dim cylinderLabel(7) As Label
    Private WithEvents axisGrid As MyOtherDataGridView
    Private WithEvents grid As MyOtherDataGridView
    ''' <summary>
    ''' Cells, as (column, row) points, that grid_CellEndEdit writes the typed value to; X is the
    ''' cylinder and Y the input point, so each is stored at ValueArray(Y, X).
    ''' </summary>
    Dim editCells As New List(Of Point)

    Public Sub New()
        ' Kept True until construction ends, so no change handler writes to the unit while the
        ' controls are being built.
        setupFlag = True

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 11
        Me.Text = "Cylinder Compensation - Ignition"
        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        SetupFrame()
        frmMain.myHelp.SetHelpString(Me, CStr(HELP_ID_CylinderCompensationIgnition))

        setupFlag = False
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 11
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user clears the open flag; a close for any other reason leaves the
        ' window recorded as open.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        ' With overrideDisposeFlag set, the close is cancelled and the form only hidden, so this
        ' instance and its controls remain for a later SetupWindow.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The client size follows the layout; saved width and height are not applied.
    ''' </summary>
    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New Size(frame.Right + 10, frame.Bottom + 10)
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True

        ' Runs on every showing, so the grid reflects engineData as it stands, not as it was when
        ' the window was built.
        Call loadData()
    End Sub

    Public Sub SaveFormPosition()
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
        ' Shared by the grid columns and the cylinder labels so each header sits over its column;
        ' label i is placed at grid.Left + 1 + i * 42, so cylinder #3 (i = 2) starts 85 px right
        ' of the grid's edge.
        Dim colWidth As Integer = 42
        Dim labelHeight As Integer = 42

        enableCheckBox = New CheckBox
        Me.Controls.Add(enableCheckBox)
        With enableCheckBox
            .AutoSize = True
            .Text = "Enable"
            .Location = New Point(10, 10)
        End With
        AddHandler enableCheckBox.CheckedChanged, AddressOf enableCheckBoxCheckChanged

        typeLabel = New Label
        Me.Controls.Add(typeLabel)
        With typeLabel
            .AutoSize = True
            .Text = "Input"
            .Location = New Point(enableCheckBox.Right + 30, 14)
        End With

        typeCombo = New MyComboBox
        Me.Controls.Add(typeCombo)
        With typeCombo
            .Width = 80
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            For i = 0 To UBound(frmGlobal.cylinderCompIgnitionTypeArray)
                .Items.Add(frmGlobal.cylinderCompIgnitionTypeArray(i))
            Next
            .Location = New Point(typeLabel.Right + 10, typeLabel.Top - LabelToTextBoxOffset)
        End With
        ' Attached after the items are added, so filling the list raises no handler.
        AddHandler typeCombo.SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged

        frame = New MyFrameBox
        Me.Controls.Add(frame)
        frame.Text = "Compensation - Degrees (Positive Degrees Advance Timing) "

        axisLabel = New Label
        frame.Controls.Add(axisLabel)
        With axisLabel
            .AutoSize = False
            .TextAlign = ContentAlignment.BottomCenter
            .Size = New Size(60, labelHeight)
            .Location = New Point(10, 20)
        End With

        ' Row r of this one-column grid is input point r; it shares the main grid's Top and row
        ' height, so each axis value lines up with its row of angles.
        axisGrid = New MyOtherDataGridView
        frame.Controls.Add(axisGrid)
        With axisGrid
            .RowCount = 8
            .ColumnCount = 1
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .ScrollBars = ScrollBars.None
            .Visible = True
            .Columns(0).Width = 60
            ' Sized to exactly eight rows plus a 3 px border, so with scroll bars off every row
            ' shows and none is hidden; with 22 px rows the height is 179.
            .Size = New Size(60 + 3, .Rows(0).Height * 8 + 3)
            .Location = New Point(10, axisLabel.Bottom + 2)
            For row = 0 To .RowCount - 1
                .Item(0, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            Next
        End With

        grid = New MyOtherDataGridView
        frame.Controls.Add(grid)
        With grid
            .RowCount = 8
            .ColumnCount = 8
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .ScrollBars = ScrollBars.None
            .Visible = True
            For col = 0 To .ColumnCount - 1
                .Columns(col).Width = colWidth
                For row = 0 To .RowCount - 1
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Next
            Next
            ' Eight 42 px columns plus the border give a width of 339, again with no scrolling.
            .Size = New Size(colWidth * 8 + 3, .Rows(0).Height * 8 + 3)
            .Location = New Point(axisGrid.Right + 10, axisGrid.Top)
        End With

        For i = 0 To 7
            cylinderLabel(i) = New Label
            frame.Controls.Add(cylinderLabel(i))
            With cylinderLabel(i)
                .AutoSize = False
                .TextAlign = ContentAlignment.BottomCenter
                .Size = New Size(colWidth, labelHeight)
                .Location = New Point(grid.Left + 1 + i * colWidth, axisLabel.Top)
            End With
        Next

        frame.Location = New Point(10, typeCombo.Bottom + 10)
        ' The grid's coordinates are inside the frame, so this leaves a 10 px margin right of and
        ' below the grid.
        frame.Size = New Size(grid.Right + 10, grid.Bottom + 10)
    End Sub

    ''' <summary>
    ''' Fills the combo, the axis and the grid from engineData without writing to the unit.
    ''' </summary>
    Private Sub loadData()
        Dim tempFlag = setupFlag
        setupFlag = True

        With frmGlobal.engineData
            ' An out-of-range stored type shows as entry 0 in the combo, but the stored type is
            ' left unchanged, and the axis label and decodeInput still follow it.
            If .cylinderCompIgnitionType < typeCombo.Items.Count Then
                typeCombo.SelectedIndex = .cylinderCompIgnitionType
            Else
                typeCombo.SelectedIndex = 0
            End If
            ' Any type other than TPS or MAP is labelled RPM; for MAP, systemPressureType 0 gives
            ' psi and any other value kPa.
            Select Case .cylinderCompIgnitionType
                Case frmGlobal.CYLINDER_COMP_IGNITION_TYPE_TPS
                    axisLabel.Text = "TPS (%)"
                Case frmGlobal.CYLINDER_COMP_IGNITION_TYPE_MAP
                    If .systemPressureType = 0 Then
                        axisLabel.Text = "MAP (psi)"
                    Else
                        axisLabel.Text = "MAP (kPa)"
                    End If
                Case Else
                    axisLabel.Text = "RPM"
            End Select

            For row = 0 To 7
                axisGrid(0, row).Value = decodeInput(.cylinderCompIgnitionInputArray(row))
                For col = 0 To 7
                    ' Cell (col, row) reads ValueArray(row, col), shown as degrees with one
                    ' decimal.
                    grid(col, row).Value = frmGlobal.EcuUnitsToAngle(.cylinderCompIgnitionValueArray(row, col)).ToString("F1")
                Next
            Next
        End With
        ' Called while setupFlag is still True, so setting the check box inside it writes nothing
        ' to the unit.
        setupEnables()

        ' Leaves no cell highlighted after a reload.
        axisGrid.ClearSelection()
        grid.ClearSelection()
        setupFlag = tempFlag
    End Sub

    ''' <summary>
    ''' Called from frmSetup when ignition or cylinder settings change. Only cylinders below
    ''' numberOfCoilsAndInjectors can be edited; a distributor without a sync sensor has only
    ''' cylinder 1 (the rule of frmFactors.setupEnables).
    ''' </summary>
    Public Sub setupEnables()
        Dim tempFlag = setupFlag
        Dim active As Boolean
        Dim myColor As Color
        Dim axisColor As Color
        setupFlag = True

        ' Set under setupFlag, so enableCheckBoxCheckChanged returns without writing.
        enableCheckBox.Checked = (frmGlobal.engineData.cylinderCompIgnitionEnable > 0)
        ' Enabled gives active cells the marker colour and the axis sky blue; disabled greys both,
        ' and inactive columns below are grey either way.
        If frmGlobal.engineData.cylinderCompIgnitionEnable > 0 Then
            myColor = frmGlobal.IgnitionArrayMarkerColor(0)
            axisColor = Color.SkyBlue
        Else
            myColor = frmGlobal.DISABLE_COLOR
            axisColor = frmGlobal.DISABLE_COLOR
        End If
        For row = 0 To 7
            axisGrid(0, row).Style.BackColor = axisColor
        Next

        ' Recomputed first so the column test uses the current ignition and cylinder settings.
        frmGlobal.computeNumberOfCoilsAndInjectors()
        For col = 0 To 7
            ' For example, with numberOfCoilsAndInjectors at 4, columns 0 to 3 are active and
            ' columns 4 to 7 are read-only and grey.
            active = (col < frmGlobal.numberOfCoilsAndInjectors)
            If (frmGlobal.engineData.ignitionType = frmGlobal.IGNITION_SYSTEM_TYPE_DISTRIBUTOR) And
                (frmGlobal.engineData.syncSensorType = 0) And (col > 0) Then active = False

            ' In the revolution reference frame each column is labelled as a paired cylinder.
            If frmGlobal.engineData.referenceFrame = frmGlobal.REFERENCE_FRAME_REVOLUTION Then
                cylinderLabel(col).Text = "Paired" & vbCrLf & "Cylinder" & vbCrLf & "#" & (col + 1).ToString
            Else
                cylinderLabel(col).Text = "Cylinder" & vbCrLf & "#" & (col + 1).ToString
            End If
            cylinderLabel(col).Enabled = active

            ' A read-only column cannot be edited, and grid_CellBeginEdit leaves its selected
            ' cells out of editCells.
            grid.Columns(col).ReadOnly = Not active
            For row = 0 To 7
                If active Then
                    grid(col, row).Style.BackColor = myColor
                Else
                    grid(col, row).Style.BackColor = frmGlobal.DISABLE_COLOR
                End If
            Next
        Next

        setupFlag = tempFlag
    End Sub

    Private Sub enableCheckBoxCheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim value As Byte
        If setupFlag Then Exit Sub

        If enableCheckBox.Checked Then value = 1 Else value = 0
        ' Only an actual change is written; the grid is then recoloured and, if frmSetup is
        ' showing, its ignition enables are refreshed.
        If frmGlobal.engineData.cylinderCompIgnitionEnable <> value Then
            frmGlobal.engineData.cylinderCompIgnitionEnable = value
            frmEthernet.WriteCylinderComp()
            setupEnables()
            If frmSetup.Visible Then frmSetup.setupIgnitionEnables()
        End If
    End Sub

    ''' <summary>
    ''' Old axis values are in the previous input's units, so a new input type puts back the axis
    ''' InitData sets (0 to 3500 in steps of 500).
    ''' </summary>
    Private Sub typeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag Then Exit Sub

        If frmGlobal.engineData.cylinderCompIgnitionType <> typeCombo.SelectedIndex Then
            frmGlobal.engineData.cylinderCompIgnitionType = CByte(typeCombo.SelectedIndex)
            ' The axis is reset in engineData before the write, so the write follows both the new
            ' type and the new axis; with eight points it becomes 0, 500, ... 3500.
            For i = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionInputArray)
                frmGlobal.engineData.cylinderCompIgnitionInputArray(i) = CShort(500 * i)
            Next
            frmEthernet.WriteCylinderComp()
            ' Reloading relabels the axis and shows the reset values in the new input's units.
            loadData()
        End If
    End Sub

    ''' <summary>
    ''' Raw stored axis value to display text, by the stored input type: TPS as percent and MAP as
    ''' pressure with one decimal, anything else as a whole number, so 1500 shows as "1500".
    ''' </summary>
    Private Function decodeInput(ByVal data As Short) As String
        Select Case frmGlobal.engineData.cylinderCompIgnitionType
            Case frmGlobal.CYLINDER_COMP_IGNITION_TYPE_TPS
                decodeInput = frmGlobal.EcuUnitsToPercent(data).ToString("F1")
            Case frmGlobal.CYLINDER_COMP_IGNITION_TYPE_MAP
                decodeInput = frmGlobal.EcuUnitsToPressure(data).ToString("F1")
            Case Else
                decodeInput = data.ToString("F0")
        End Select
    End Function

    ''' <summary>
    ''' Negative input becomes 0; TPS is capped at 100 and RPM at 30000, which keeps CShort below
    ''' the Short limit of 32767, so 35000 is stored as 30000; MAP gets no upper cap here.
    ''' </summary>
    Private Function encodeInput(ByVal value As Single) As Short
        If value < 0 Then value = 0
        Select Case frmGlobal.engineData.cylinderCompIgnitionType
            Case frmGlobal.CYLINDER_COMP_IGNITION_TYPE_TPS
                If value > 100 Then value = 100
                encodeInput = frmGlobal.PercentToEcuUnits(value)
            Case frmGlobal.CYLINDER_COMP_IGNITION_TYPE_MAP
                encodeInput = frmGlobal.PressureToEcuUnits(value)
            Case Else
                If value > 30000 Then value = 30000
                encodeInput = CShort(value)
        End Select
    End Function

    ''' <summary>
    ''' The axis must keep rising from row 0 to row 7; a value that breaks the order is refused.
    ''' </summary>
    Private Sub axisGrid_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles axisGrid.CellEndEdit
        Dim value As Single
        Dim temp As Short
        Dim row As Integer = e.RowIndex

        With frmGlobal.engineData
            ' On Esc nothing is stored; the last line still puts the stored value back in the
            ' cell.
            If Not axisGrid.myEscKeyPressedFlag Then
                Try
                    ' Text that is not a number makes CSng throw, the empty Catch drops it, and
                    ' the cell is restored below.
                    value = CSng(axisGrid(0, row).Value)
                    temp = encodeInput(value)
                    ' The test is strict, so a value equal to a neighbour is refused: with row 1
                    ' at 1000 and row 3 at 1500, row 2 accepts 1200 but not 1500.
                    If ((row = 0) OrElse (temp > .cylinderCompIgnitionInputArray(row - 1))) And
                        ((row = 7) OrElse (temp < .cylinderCompIgnitionInputArray(row + 1))) Then
                        If .cylinderCompIgnitionInputArray(row) <> temp Then
                            .cylinderCompIgnitionInputArray(row) = temp
                            frmEthernet.WriteCylinderComp()
                        End If
                    Else
                        frmMain.myMsgBox("Input axis must be increasing", myMsgBoxType.Ok, False)
                    End If
                Catch
                End Try
            End If
            ' Always rewritten from the stored value, so the cell shows the value as kept, for
            ' example "1200" after typing 1200.4 on the RPM axis.
            axisGrid(0, row).Value = decodeInput(.cylinderCompIgnitionInputArray(row))
        End With
    End Sub

    Private Sub grid_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles grid.CellBeginEdit
        ' Rebuilt at each edit start from the selection, keeping only cells of editable columns.
        editCells.Clear()
        For Each cell As DataGridViewCell In grid.SelectedCells
            If Not grid.Columns(cell.ColumnIndex).ReadOnly Then editCells.Add(New Point(cell.ColumnIndex, cell.RowIndex))
        Next
        ' The cell being edited is always included, once.
        If Not editCells.Contains(New Point(e.ColumnIndex, e.RowIndex)) Then editCells.Add(New Point(e.ColumnIndex, e.RowIndex))
    End Sub

    ''' <summary>
    ''' The typed angle, limited to plus or minus 20 degrees, goes to every selected cell of an
    ''' active cylinder, then the whole block is sent once.
    ''' </summary>
    Private Sub grid_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grid.CellEndEdit
        Dim value As Single
        Dim temp As Short
        Dim changed As Boolean = False

        With frmGlobal.engineData
            ' Esc puts back only the edited cell and writes nothing.
            If grid.myEscKeyPressedFlag Then
                grid(e.ColumnIndex, e.RowIndex).Value = frmGlobal.EcuUnitsToAngle(.cylinderCompIgnitionValueArray(e.RowIndex, e.ColumnIndex)).ToString("F1")
                Exit Sub
            End If

            ' If the text does not parse, the edited cell's stored angle is used, and that value
            ' is then written to every cell in editCells.
            Try
                value = CSng(grid(e.ColumnIndex, e.RowIndex).Value)
            Catch
                value = frmGlobal.EcuUnitsToAngle(.cylinderCompIgnitionValueArray(e.RowIndex, e.ColumnIndex))
            End Try
            ' For example, 25 becomes 20 and -30 becomes -20.
            If value > 20 Then value = 20
            If value < -20 Then value = -20
            ' Converted once, and each cell then shows EcuUnitsToAngle(temp), so the display is
            ' the angle as stored, not as typed.
            temp = frmGlobal.AngleToEcuUnits(value)

            For Each p As Point In editCells
                ' changed is set only when at least one cell really differs, so an edit that
                ' alters nothing sends nothing.
                If .cylinderCompIgnitionValueArray(p.Y, p.X) <> temp Then
                    .cylinderCompIgnitionValueArray(p.Y, p.X) = temp
                    changed = True
                End If
                grid(p.X, p.Y).Value = frmGlobal.EcuUnitsToAngle(temp).ToString("F1")
            Next
        End With
        ' A single write covers any number of changed cells.
        If changed Then frmEthernet.WriteCylinderComp()
    End Sub

End Class
