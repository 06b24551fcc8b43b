''' <summary>
''' Shows live engine readings from the shared realTimeData and engineData structures in a fixed
''' two-row, twelve-column read-only grid of label/value cell pairs, and paints status lamps for
''' switch inputs and a relay output beside labels along the bottom edge. SetupWindow restores
''' bounds and state from saveWindow(windowNumber), then builds the grid (SetupDataGrid), fills it
''' (UpdateDataGrid) and lays it out (DataGridMove), and that order matters. Each later
''' UpdateDataGrid call rewrites values and warning colors and then forces a repaint, which runs
''' OnPaint and so drawInputs. Bounds and open state go back into saveWindow on resize end and on
''' closing, and the shared windowWithFocus is set to 3 while the form is active and to 0 when it is
''' not.
''' </summary>
Public Class frmData

  ' Window Data
  Private windowNumber As Integer
  ''' <summary>
  ''' Cleared at the start of every UpdateDataGrid call and set True only when ignition is
  ''' configured and p2CoilStatus is nonzero.
  ''' </summary>
  Private overCurrrentFlag As Boolean
  ''' <summary>
  ''' Cleared at the start of every drawInputs call and set True only when the relay lamp is drawn
  ''' yellow.
  ''' </summary>
  Private overCurrentFlag1 As Boolean

  ''' <summary>
  ''' Makes the grid a fixed display: users cannot add, delete, resize, sort or edit, headers are
  ''' hidden, and only one cell can be selected.
  ''' </summary>
  Public Sub New()

    Dim dgv As DataGridView

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call that is not done in the designer
    dgv = dataGrid
    dgv.ShowEditingIcon = False
    dgv.ShowRowErrors = False
    dgv.ShowCellToolTips = False
    dgv.ShowCellErrors = False
    dgv.AllowUserToAddRows = False
    dgv.AllowUserToDeleteRows = False
    dgv.AllowUserToResizeColumns = False
    dgv.AllowUserToResizeRows = False
    dgv.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
    dgv.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
    dgv.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
    dgv.EnableHeadersVisualStyles = False
    dgv.AutoSize = False
    dgv.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
    dgv.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
    dgv.MultiSelect = False
    Me.Font = New Font("Arial", fontSize9, FontStyle.Regular)
    dgv.ColumnHeadersVisible = False
    dgv.RowHeadersVisible = False
    ' This later assignment overrides the earlier False; tooltips must stay on for the ignition
    ' status tooltip set in dataGrid_CellFormatting.
    dgv.ShowCellToolTips = True
    dgv.ReadOnly = True
    ' Clears only the local alias; the grid itself is still referenced by dataGrid.
    dgv = Nothing
    ' Double buffering cuts flicker, because each Refresh repaints both the grid and the lamps
    ' drawn in OnPaint.
    DoubleBuffered = True
    SetStyle(ControlStyles.DoubleBuffer, True)
    SetStyle(ControlStyles.AllPaintingInWmPaint, True)

    windowNumber = 3     ' This must match the index associated with this window in the structure - this is to help match to the .settings name

    Label3.BackColor = Color.Yellow
    Label3.ForeColor = Color.Black
    ' Nothing in this class makes this label visible again.
    Label3.Visible = False

    ' label text
    Label1.Text = "Switch Inputs"
    Label2.Text = "Relay Outputs"
    Label3.Text = "Check System Status"

  End Sub

  Private Sub frmData_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
    ' 3 is the same number as windowNumber, so other code can tell this window has focus.
    windowWithFocus = 3
  End Sub
  Private Sub frmData_Deactivate(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Deactivate
    windowWithFocus = 0
  End Sub
  ''' <summary>
  ''' Only a user close marks the window as closed, so a close started by the program leaves open as
  ''' True in saveWindow. The window state is saved on every close. When overrideDisposeFlag is True
  ''' the close is cancelled and the form is only hidden, so this same instance can be shown again
  ''' through SetupWindow.
  ''' </summary>
  Private Sub frmData_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

    If e.CloseReason = CloseReason.UserClosing Then
      saveWindow(windowNumber).open = False
    End If

    ' Save State
    saveWindow(windowNumber).windowState = WindowState

    ' check to see if we are simply closing the sub form
    If overrideDisposeFlag = True Then
      e.Cancel = True
      Me.Visible = False
    End If

  End Sub

  ''' <summary>
  ''' Needs saveWindow(windowNumber) filled first. Bounds are applied before WindowState is
  ''' restored, so a window saved as maximized still gets its normal bounds to restore to.
  ''' SetupDataGrid must run before UpdateDataGrid because it creates the rows and columns.
  ''' DataGridMove runs last because UpdateDataGrid may hide the lambda columns, which changes the
  ''' visible column count used for the widths.
  ''' </summary>
  Public Sub SetupWindow()
    ' Save Status
    saveWindow(windowNumber).open = True            ' window is open

    ' Set Position
    If WindowState = FormWindowState.Normal Then
      Me.Top = saveWindow(windowNumber).top
      Me.Left = saveWindow(windowNumber).left
      Me.Width = saveWindow(windowNumber).width
      Me.Height = saveWindow(windowNumber).height
    End If

    ' Set Window State
    WindowState = saveWindow(windowNumber).windowState

    ' Restore graphics
    Me.Visible = True
    SetupDataGrid()
    UpdateDataGrid()
    DataGridMove()

  End Sub

  ''' <summary>
  ''' Bounds are stored only in the Normal state, so a maximized or minimized size never overwrites
  ''' the restore bounds.
  ''' </summary>
  Public Sub SaveFormPosition()
    If WindowState = FormWindowState.Normal Then
      saveWindow(windowNumber).top = Me.Top
      saveWindow(windowNumber).left = Me.Left
      saveWindow(windowNumber).width = Me.Width
      saveWindow(windowNumber).height = Me.Height
    End If
  End Sub

  Private Sub frmData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Starts with no selected cell; selection colors are also copied from the normal colors, so a
    ' selection would not show anyway.
    dataGrid.ClearSelection()
  End Sub

  '  Resize the Data Grid...
  Private Sub frmData_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
    DataGridMove()
  End Sub
  Private Sub DataGridMove()

    Dim tsfLayoutGap As Integer = 2    ' gap between label and object
    Dim rowWidth As Integer
    Dim colCount As Integer, setColumnWidth As Single
    Dim columnIndex As Integer

    ' Adjust Form Layout
    Label1.Location = New Point(10, ClientRectangle.Height - (Label1.Height + tsfLayoutGap))
    ' Label2 is placed nine lamp-widths to the right of Label1 to leave room for the input lamps.
    ' For example, with a label height of 15 the gap is (15 + 2) * 9 = 153 pixels.
    Label2.Location = New Point(Label1.Right + (Label1.Height + tsfLayoutGap) * 9, ClientRectangle.Height - (Label2.Height + tsfLayoutGap))
    ' Uses the same spacing rule as Label2 but with thirteen steps, which leaves room for the
    ' output lamp.
    Label3.Location = New Point(Label2.Right + (Label2.Height + tsfLayoutGap) * 13, ClientRectangle.Height - (Label3.Height + tsfLayoutGap))

    ' Adjust Data Grid Width
    dataGrid.Width = ClientRectangle.Width

    ' Adjust Data Grid Height
    dataGrid.Height = ClientRectangle.Height - ((Label1.Height + (2 * tsfLayoutGap)))

    ' Count the visible columns
    rowWidth = 0
    ' rowWidth counts visible columns here; it is not a pixel width.
    For columnIndex = 0 To dataGrid.ColumnCount - 1
      If dataGrid.Columns(columnIndex).Visible = True Then
        rowWidth = rowWidth + 1
      End If
    Next
    colCount = rowWidth

    ' Set the individual column widths so that they fill the width of the data grid
    setColumnWidth = dataGrid.Width / colCount
    For columnIndex = 0 To dataGrid.ColumnCount - 1
      dataGrid.Columns(columnIndex).Width = setColumnWidth
    Next

    ' The grid keeps its own cell values; nothing feeds them on demand.
    dataGrid.VirtualMode = False

  End Sub

  ''' <summary>
  ''' Fires once after the user finishes moving or resizing, so bounds are saved once instead of on
  ''' every Resize event.
  ''' </summary>
  Private Sub frmData_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
    SaveFormPosition()
    Refresh()
  End Sub

  '   Initialize data grid
  Private Sub SetupDataGrid()

    Dim columnIndex As Integer, rowIndex As Integer

    With dataGrid

      ' Define size of table
      .ColumnCount = 12
      .RowCount = 2

      ' columns are not sortable
      For columnIndex = 0 To .ColumnCount - 1
        .Columns(columnIndex).SortMode = DataGridViewColumnSortMode.NotSortable
      Next

      .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

      ' Enter Row 1

      With dataGrid
        ' Row1 Column 1
        .Item(realTimeData.rpm.cell.colLabel, realTimeData.rpm.cell.rowLabel).Value = realTimeData.rpm.label
        .Item(realTimeData.rpm.cell.colLabel, realTimeData.rpm.cell.rowLabel).Style.ForeColor = foreColorLabel
        .Item(realTimeData.rpm.cell.colLabel, realTimeData.rpm.cell.rowLabel).Style.BackColor = backColorLabel

        'Row1 Column 2
        .Item(realTimeData.rpm.cell.colData, realTimeData.rpm.cell.rowData).Style.ForeColor = foreColorData
        .Item(realTimeData.rpm.cell.colData, realTimeData.rpm.cell.rowData).Style.BackColor = backColorData

        'Row1 Column 3
        .Item(realTimeData.ignition.cell.colLabel, realTimeData.ignition.cell.rowLabel).Value = realTimeData.ignition.label
        .Item(realTimeData.ignition.cell.colLabel, realTimeData.ignition.cell.rowLabel).Style.ForeColor = foreColorLabel
        .Item(realTimeData.ignition.cell.colLabel, realTimeData.ignition.cell.rowLabel).Style.BackColor = backColorLabel

        'Row1 Column 4
        .Item(realTimeData.ignition.cell.colData, realTimeData.ignition.cell.rowData).Style.ForeColor = foreColorData
        .Item(realTimeData.ignition.cell.colData, realTimeData.ignition.cell.rowData).Style.BackColor = backColorData

        'Row1 Column 5
        .Item(realTimeData.tps.cell.colLabel, realTimeData.tps.cell.rowLabel).Value = realTimeData.tps.label
        .Item(realTimeData.tps.cell.colLabel, realTimeData.tps.cell.rowLabel).Style.ForeColor = foreColorLabel
        .Item(realTimeData.tps.cell.colLabel, realTimeData.tps.cell.rowLabel).Style.BackColor = backColorLabel

        'Row1 Column 6
        .Item(realTimeData.tps.cell.colData, realTimeData.tps.cell.rowData).Style.ForeColor = foreColorData
        .Item(realTimeData.tps.cell.colData, realTimeData.tps.cell.rowData).Style.BackColor = backColorData

        'Row1 Column 7
        .Item(realTimeData.map.cell.colLabel, realTimeData.map.cell.rowLabel).Value = realTimeData.map.label
        .Item(realTimeData.map.cell.colLabel, realTimeData.map.cell.rowLabel).Style.ForeColor = foreColorLabel
        .Item(realTimeData.map.cell.colLabel, realTimeData.map.cell.rowLabel).Style.BackColor = backColorLabel

        'Row1 Column 8
        .Item(realTimeData.map.cell.colData, realTimeData.map.cell.rowData).Style.ForeColor = foreColorData
        .Item(realTimeData.map.cell.colData, realTimeData.map.cell.rowData).Style.BackColor = backColorData

        'Row1 Column 9
        .Item(realTimeData.lambda.cell.colLabel, realTimeData.lambda.cell.rowLabel).Style.ForeColor = foreColorLabel
        .Item(realTimeData.lambda.cell.colLabel, realTimeData.lambda.cell.rowLabel).Style.BackColor = backColorLabel

        'Row1 Column 10
        .Item(realTimeData.lambda.cell.colData, realTimeData.lambda.cell.rowData).Style.ForeColor = foreColorData
        .Item(realTimeData.lambda.cell.colData, realTimeData.lambda.cell.rowData).Style.BackColor = backColorData

        'Row1 Column 11
        .Item(realTimeData.extra.cell.colLabel, realTimeData.extra.cell.rowLabel).Style.ForeColor = foreColorLabel
        .Item(realTimeData.extra.cell.colLabel, realTimeData.extra.cell.rowLabel).Style.BackColor = backColorLabel

        'Row1 Column 12
        .Item(realTimeData.extra.cell.colData, realTimeData.extra.cell.rowData).Style.ForeColor = foreColorData
        .Item(realTimeData.extra.cell.colData, realTimeData.extra.cell.rowData).Style.BackColor = backColorData

        ' Enter Row 2

        'Row2 Column 1
        .Item(realTimeData.air.cell.colLabel, realTimeData.air.cell.rowLabel).Value = realTimeData.air.label
        .Item(realTimeData.air.cell.colLabel, realTimeData.air.cell.rowLabel).Style.ForeColor = foreColorLabel
        .Item(realTimeData.air.cell.colLabel, realTimeData.air.cell.rowLabel).Style.BackColor = backColorLabel

        'Row2 Column 2
        .Item(realTimeData.air.cell.colData, realTimeData.air.cell.rowData).Style.ForeColor = foreColorData
        .Item(realTimeData.air.cell.colData, realTimeData.air.cell.rowData).Style.BackColor = backColorData

        'Row2 Column 3
        .Item(realTimeData.water.cell.colLabel, realTimeData.water.cell.rowLabel).Value = realTimeData.water.label
        .Item(realTimeData.water.cell.colLabel, realTimeData.water.cell.rowLabel).Style.ForeColor = foreColorLabel
        .Item(realTimeData.water.cell.colLabel, realTimeData.water.cell.rowLabel).Style.BackColor = backColorLabel

        'Row2 Column 4
        .Item(realTimeData.water.cell.colData, realTimeData.water.cell.rowData).Style.ForeColor = foreColorData
        .Item(realTimeData.water.cell.colData, realTimeData.water.cell.rowData).Style.BackColor = backColorData

        'Row2 Column 5
        .Item(realTimeData.battery.cell.colLabel, realTimeData.battery.cell.rowLabel).Value = realTimeData.battery.label
        .Item(realTimeData.battery.cell.colLabel, realTimeData.battery.cell.rowLabel).Style.ForeColor = foreColorLabel
        .Item(realTimeData.battery.cell.colLabel, realTimeData.battery.cell.rowLabel).Style.BackColor = backColorLabel

        'Row2 Column 6
        .Item(realTimeData.battery.cell.colData, realTimeData.battery.cell.rowData).Style.ForeColor = foreColorData
        .Item(realTimeData.battery.cell.colData, realTimeData.battery.cell.rowData).Style.BackColor = backColorData

      End With

      ' Set the style of all cells
      For columnIndex = 0 To .ColumnCount - 1
        For rowIndex = 0 To .RowCount - 1
          .Item(columnIndex, rowIndex).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
          .Item(columnIndex, rowIndex).Style.SelectionBackColor = .Item(columnIndex, rowIndex).Style.BackColor
          .Item(columnIndex, rowIndex).Style.SelectionForeColor = .Item(columnIndex, rowIndex).Style.ForeColor
          .Item(columnIndex, rowIndex).ReadOnly = True
        Next
      Next

    End With ' dataGrid

  End Sub

  '   Updates the Data Grid
  Public Sub UpdateDataGrid()

    overCurrrentFlag = False    ' over current condition detected - not related to paint
    With Me.dataGrid

      'Row1Col4
      If engineData.ignitionType = IGNITION_SYSTEM_TYPE_NONE Then
        .Item(realTimeData.ignition.cell.colData, realTimeData.ignition.cell.rowData).Style.ForeColor = foreColorData
        .Item(realTimeData.ignition.cell.colData, realTimeData.ignition.cell.rowData).Style.BackColor = backColorData

      Else

        ' no primary coil charging (in constant dwell mode at least)
        If realTimeData.p2CoilStatus = 0 Then

          ' ignition is not disabled
          If realTimeData.ignitionDisable = 0 Then

            ' Warning - display ignition data in a different color when a soft rev limit is active
            If realTimeData.primarySoftRevLimitFlag > 0 Or realTimeData.secondarySoftRevLimitFlag > 0 Then
              .Item(realTimeData.ignition.cell.colData, realTimeData.ignition.cell.rowData).Style.ForeColor = foreColorDataWarning
              .Item(realTimeData.ignition.cell.colData, realTimeData.ignition.cell.rowData).Style.BackColor = backColorDataWarning
            Else

              ' warn if launch control is active or pending
              If CBool(realTimeData.systemStatus1 And 128) _
                 Or CBool(realTimeData.systemStatus1 And 64) _
                 Or CBool((realTimeData.p2SystemStatus And 32) = 32) Then
                .Item(realTimeData.ignition.cell.colData, realTimeData.ignition.cell.rowData).Style.ForeColor = foreColorDataWarning
                .Item(realTimeData.ignition.cell.colData, realTimeData.ignition.cell.rowData).Style.BackColor = backColorDataWarning
              Else
                .Item(realTimeData.ignition.cell.colData, realTimeData.ignition.cell.rowData).Style.ForeColor = foreColorData
                .Item(realTimeData.ignition.cell.colData, realTimeData.ignition.cell.rowData).Style.BackColor = backColorData
              End If

            End If
          Else
            'error colors for ignition when ignitionDisable
            .Item(realTimeData.ignition.cell.colData, realTimeData.ignition.cell.rowData).Style.ForeColor = foreColorDataError
            .Item(realTimeData.ignition.cell.colData, realTimeData.ignition.cell.rowData).Style.BackColor = backColorDataError

          End If

        Else
          ' primary coil is ON - loss of CPS input -  or learn mode?
          .Item(realTimeData.ignition.cell.colData, realTimeData.ignition.cell.rowData).Style.ForeColor = foreColorDataWarning
          .Item(realTimeData.ignition.cell.colData, realTimeData.ignition.cell.rowData).Style.BackColor = backColorDataWarning
          overCurrrentFlag = True
        End If

      End If

      'Row1Col2
      .Item(realTimeData.rpm.cell.colData, realTimeData.rpm.cell.rowData).Value = Format(realTimeData.rpm.cal, realTimeData.rpm.format)    ' cannot use a warning style forr rpm (cell is included in zebra stripes)

      'Row1Col4
      If realTimeData.rpm.cal < 10 Then
        .Item(realTimeData.ignition.cell.colData, realTimeData.ignition.cell.rowData).Value = ""
      Else
        Debug.Print(realTimeData.fireOnToothEdgeFlag)
        If realTimeData.fireOnToothEdgeFlag > 0 Then
          .Item(realTimeData.ignition.cell.colData, realTimeData.ignition.cell.rowData).Value = "TDC Edge"
        Else
          .Item(realTimeData.ignition.cell.colData, realTimeData.ignition.cell.rowData).Value = Format(realTimeData.ignition.cal, realTimeData.ignition.format) & realTimeData.ignition.unit
        End If
      End If

      If engineData.ignitionType = IGNITION_SYSTEM_TYPE_NONE Then
        .Item(realTimeData.ignition.cell.colData, realTimeData.ignition.cell.rowData).Value = ""
      End If

      'Row1Col6
      If engineData.tpsSensorType = 0 Then
        .Item(realTimeData.tps.cell.colData, realTimeData.tps.cell.rowData).Value = ""
        .Item(realTimeData.tps.cell.colData, realTimeData.tps.cell.rowData).Style.ForeColor = foreColorData
        .Item(realTimeData.tps.cell.colData, realTimeData.tps.cell.rowData).Style.BackColor = backColorData
      Else
        .Item(realTimeData.tps.cell.colData, realTimeData.tps.cell.rowData).Value = Format(realTimeData.tps.cal, realTimeData.tps.format) & realTimeData.tps.unit
        ' Bit masks used for sensors in this method: 1 air, 2 water, 4 tps, 8 map. For example,
        ' sensorLowStatus = 12 turns on the warning for both tps and map.
        If CBool((realTimeData.sensorHighStatus And 4) Or CBool((realTimeData.sensorLowStatus And 4))) Then
          .Item(realTimeData.tps.cell.colData, realTimeData.tps.cell.rowData).Style.ForeColor = foreColorDataWarning
          .Item(realTimeData.tps.cell.colData, realTimeData.tps.cell.rowData).Style.BackColor = backColorDataWarning
        Else
          .Item(realTimeData.tps.cell.colData, realTimeData.tps.cell.rowData).Style.ForeColor = foreColorData
          .Item(realTimeData.tps.cell.colData, realTimeData.tps.cell.rowData).Style.BackColor = backColorData
        End If
      End If

      'Row1Col8
      If engineData.mapSensorType = 0 Then
        .Item(realTimeData.map.cell.colData, realTimeData.map.cell.rowData).Value = ""
        .Item(realTimeData.map.cell.colData, realTimeData.map.cell.rowData).Style.ForeColor = foreColorData
        .Item(realTimeData.map.cell.colData, realTimeData.map.cell.rowData).Style.BackColor = backColorData
      Else
        .Item(realTimeData.map.cell.colData, realTimeData.map.cell.rowData).Value = Format(realTimeData.map.cal, realTimeData.map.format) & realTimeData.map.unit
        If CBool((realTimeData.sensorHighStatus And 8) Or CBool((realTimeData.sensorLowStatus And 8))) Then
          .Item(realTimeData.map.cell.colData, realTimeData.map.cell.rowData).Style.ForeColor = foreColorDataWarning
          .Item(realTimeData.map.cell.colData, realTimeData.map.cell.rowData).Style.BackColor = backColorDataWarning
        Else
          .Item(realTimeData.map.cell.colData, realTimeData.map.cell.rowData).Style.ForeColor = foreColorData
          .Item(realTimeData.map.cell.colData, realTimeData.map.cell.rowData).Style.BackColor = backColorData
        End If
      End If

      'Row1Col10
      If engineData.lambdaSensorChannel = 0 Then
        .Columns(realTimeData.lambda.cell.colData).Visible = False
        .Columns(realTimeData.lambda.cell.colLabel).Visible = False
      Else
        .Columns(realTimeData.lambda.cell.colData).Visible = True
        .Columns(realTimeData.lambda.cell.colLabel).Visible = True
        .Item(realTimeData.lambda.cell.colData, realTimeData.lambda.cell.rowData).Value = Format(realTimeData.lambda.cal, realTimeData.lambda.format) & realTimeData.lambda.unit
        .Item(realTimeData.lambda.cell.colLabel, realTimeData.lambda.cell.rowLabel).Value = realTimeData.lambda.label
      End If

      'Row2Col2
      If engineData.airTempSensorType = 0 Then
        .Item(realTimeData.air.cell.colData, realTimeData.air.cell.rowData).Value = ""
        .Item(realTimeData.air.cell.colData, realTimeData.air.cell.rowData).Style.ForeColor = foreColorData
        .Item(realTimeData.air.cell.colData, realTimeData.air.cell.rowData).Style.BackColor = backColorData
      Else
        .Item(realTimeData.air.cell.colData, realTimeData.air.cell.rowData).Value = Format(realTimeData.air.cal, realTimeData.air.format) & realTimeData.air.unit
        If CBool((realTimeData.sensorHighStatus And 1) Or CBool((realTimeData.sensorLowStatus And 1))) Then
          .Item(realTimeData.air.cell.colData, realTimeData.air.cell.rowData).Style.ForeColor = foreColorDataWarning
          .Item(realTimeData.air.cell.colData, realTimeData.air.cell.rowData).Style.BackColor = backColorDataWarning
        Else
          .Item(realTimeData.air.cell.colData, realTimeData.air.cell.rowData).Style.ForeColor = foreColorData
          .Item(realTimeData.air.cell.colData, realTimeData.air.cell.rowData).Style.BackColor = backColorData
        End If
      End If

      'Row2Col4
      If engineData.waterTempSensorType = 0 Then
        .Item(realTimeData.water.cell.colData, realTimeData.water.cell.rowData).Value = ""
        .Item(realTimeData.water.cell.colData, realTimeData.water.cell.rowData).Style.ForeColor = foreColorData
        .Item(realTimeData.water.cell.colData, realTimeData.water.cell.rowData).Style.BackColor = backColorData
      Else
        .Item(realTimeData.water.cell.colData, realTimeData.water.cell.rowData).Value = Format(realTimeData.water.cal, realTimeData.water.format) & realTimeData.water.unit
        If CBool((realTimeData.sensorHighStatus And 2) Or CBool((realTimeData.sensorLowStatus And 2))) Then
          .Item(realTimeData.water.cell.colData, realTimeData.water.cell.rowData).Style.ForeColor = foreColorDataWarning
          .Item(realTimeData.water.cell.colData, realTimeData.water.cell.rowData).Style.BackColor = backColorDataWarning
        Else
          .Item(realTimeData.water.cell.colData, realTimeData.water.cell.rowData).Style.ForeColor = foreColorData
          .Item(realTimeData.water.cell.colData, realTimeData.water.cell.rowData).Style.BackColor = backColorData
        End If
      End If

      'Row2Col6
      .Item(realTimeData.battery.cell.colData, realTimeData.battery.cell.rowData).Value = Format(realTimeData.battery.cal, realTimeData.battery.format) & realTimeData.battery.unit

      .ResumeLayout()

    End With

    ' repaint
    Refresh()

  End Sub

  ''' <summary>
  ''' Each lamp's diameter is the label text height divided by 1.4, and it is centered on the label
  ''' vertically. For example, a text height of 14 gives a diameter of 10 at y = Label1.Top + 2. The
  ''' lamps start 10 pixels after the label text.
  ''' </summary>
  Private Sub drawInputs(g As Graphics)

    Dim gbYellow As New SolidBrush(Color.Yellow)
    Dim gbRed As New SolidBrush(Color.Red)
    Dim gbGreen As New SolidBrush(Color.LimeGreen)
    Dim gb As Pen
    gb = New Pen(Color.Black)
    Dim gbb As New SolidBrush(Color.Gray)
    Dim textSize As SizeF
    Dim pointX As Single             ' x- coordinate for ellipses (in points)
    Dim bitValue As Byte
    Dim ioStatus As Byte
    Dim rowIndex As Integer, columnIndex As Integer
    Dim ellipseSizeF As Single, pointSizeF As Single

    ' initialize overcurrent flag
    overCurrentFlag1 = False    ' over current condition detected - not related to paint

    '   set text type and size
    textSize = g.MeasureString(Label1.Text, Label1.Font)       ' get font sizes for calculations
    ellipseSizeF = textSize.Height / 1.4                       ' size of ellipses to draw
    pointSizeF = Label1.Top + (textSize.Height - ellipseSizeF) / 2     ' y coordinate of ellipses

    rowIndex = 0
    For columnIndex = 0 To 1          ' input
      ' Gives masks 1 and 2 for bits 0 and 1 of inputStatus.
      bitValue = 2 ^ columnIndex
      ' For example, with Label1.Left 10, text width 80 and diameter 10, the lamps sit at x = 100
      ' and x = 116.
      pointX = Label1.Left + textSize.Width + 10 + ((ellipseSizeF + 6) * rowIndex)
      ' And leaves a nonzero value when the bit is set, and that value converts to True.
      If (bitValue And realTimeData.inputStatus) Then
        g.FillEllipse(gbGreen, pointX, pointSizeF, ellipseSizeF, ellipseSizeF)
        g.DrawEllipse(gb, pointX, pointSizeF, ellipseSizeF, ellipseSizeF)
      Else
        g.FillEllipse(gbb, pointX, pointSizeF, ellipseSizeF, ellipseSizeF)
        g.DrawEllipse(gb, pointX, pointSizeF, ellipseSizeF, ellipseSizeF)
      End If
      rowIndex = rowIndex + 1
      If columnIndex = 3 Then                   ' distance between inputs
        rowIndex = rowIndex + 1
      End If
    Next

    ' Coil Output
    '   set text type and size
    textSize = g.MeasureString(Label2.Text, Label2.Font)       ' get font sizes for calculations
    ellipseSizeF = textSize.Height / 1.4                       ' size of ellipses to draw
    pointSizeF = Label2.Top + (textSize.Height - ellipseSizeF) / 2     ' y coordinate of ellipses
    rowIndex = 0
    pointX = Label2.Left + textSize.Width + 10 + ((ellipseSizeF + 6) * rowIndex)
    ' ioStatus 1 means green (output enabled and on), 2 means gray (enabled but off), and 3 means
    ' yellow (output disabled). The offline check comes after, so an offline ECU always gives gray
    ' and never sets overCurrentFlag1.
    If realTimeData.digitalOutputEnableFlag > 0 Then
      If realTimeData.outputStatus > 0 Then
        ioStatus = 1
      Else
        ioStatus = 2
      End If
    Else
      ioStatus = 3
    End If
    If ecuOnline = False Then
      ioStatus = 2
    End If
    Select Case ioStatus
      Case 1
        g.FillEllipse(gbGreen, pointX, pointSizeF, ellipseSizeF, ellipseSizeF)
        g.DrawEllipse(gb, pointX, pointSizeF, ellipseSizeF, ellipseSizeF)
      Case 2
        g.FillEllipse(gbb, pointX, pointSizeF, ellipseSizeF, ellipseSizeF)
        g.DrawEllipse(gb, pointX, pointSizeF, ellipseSizeF, ellipseSizeF)
      Case 3
        g.FillEllipse(gbYellow, pointX, pointSizeF, ellipseSizeF, ellipseSizeF)
        g.DrawEllipse(gb, pointX, pointSizeF, ellipseSizeF, ellipseSizeF)
        overCurrentFlag1 = True    ' over current condition detected - not related to paint
      Case Else
        Debug.Print("Unknown Case drawInputs")
    End Select

    ' All brushes and the pen are created on every paint, so they are all disposed here to release
    ' their GDI handles.
    gbYellow.Dispose()
    gbRed.Dispose()
    gbGreen.Dispose()
    gb.Dispose()
    gbb.Dispose()


  End Sub

  ''' <summary>
  ''' The lamps are drawn on the form surface in the label area below the grid before the base class
  ''' raises Paint.
  ''' </summary>
  Protected Overrides Sub OnPaint(e As PaintEventArgs)

    ' Draw the input and output status
    drawInputs(e.Graphics)

    ' Do the real painting
    MyBase.OnPaint(e)
  End Sub

  ''' <summary>
  ''' Runs whenever the ignition data cell is formatted. It sets that cell's tooltip from
  ''' computeIgnitionStatusString and copies its current colors into the selection colors, because
  ''' UpdateDataGrid may have changed its colors to warning or error after SetupDataGrid made its
  ''' copy.
  ''' </summary>
  Private Sub dataGrid_CellFormatting(ByVal sender As Object, _
  ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dataGrid.CellFormatting

    Dim status As String

    If e.ColumnIndex = realTimeData.ignition.cell.colData And e.RowIndex = realTimeData.ignition.cell.rowData Then
      status = computeIgnitionStatusString()
      dataGrid.Rows(realTimeData.ignition.cell.rowData).Cells(realTimeData.ignition.cell.colData).ToolTipText = status
      e.CellStyle.SelectionBackColor = e.CellStyle.BackColor
      e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor
    End If

  End Sub

  Private Sub dataGrid_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dataGrid.CellMouseDown
  End Sub

End Class
