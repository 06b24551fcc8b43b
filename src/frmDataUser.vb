''' <summary>
''' Shows eight named user analog channel values in a read-only, two-row grid of label and value
''' cell pairs, and saves and restores the window's placement through the shared saveWindow entry at
''' index 33. SetupWindow is the entry point: it restores the bounds and state, shows the form, then
''' calls SetupDataGrid, UpdateDataGrid and DataGridMove in that order. The grid has to be built
''' before it can be filled, and the columns are sized last. Each resize, and each call to
''' UpdateDataGrid, splits the grid width evenly among the visible columns. When overrideDisposeFlag
''' is set, closing only hides the form, so the same instance can be shown again.
''' </summary>
Public Class frmDataUser
  Private windowNumber As Integer
  Private overCurrrentFlag As Boolean
  Private overCurrentFlag1 As Boolean

  Public Sub New()

    ' This call is required by the designer.
    Me.InitializeComponent()

    Dim dg As DataGridView = Me.dataGrid


    'Setup data grid view -------------
    With dg
      ' can't edit cells but can select them - used just to show results
      .ShowEditingIcon = False
      .ShowRowErrors = False
      .ShowCellToolTips = False
      .ShowCellErrors = False
      .AllowUserToAddRows = False
      .AllowUserToDeleteRows = False
      .AllowUserToResizeColumns = False
      .AllowUserToResizeRows = False
      .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
      .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
      .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
      .EnableHeadersVisualStyles = False
      .AutoSize = False
      .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
      .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
      .MultiSelect = False

      Me.Font = New Font("Arial", CSng(fontSize9), FontStyle.Regular)
      .ColumnHeadersVisible = False
      .RowHeadersVisible = False
      .ShowCellToolTips = True
      .ScrollBars = ScrollBars.None
      .ReadOnly = True
    End With
    dg = Nothing

    Me.DoubleBuffered = True
    Me.SetStyle(ControlStyles.DoubleBuffer, True)
    Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)

    ' Index into saveWindow for this form; it matches the value written to windowWithFocus on
    ' activation.
    windowNumber = 33
  End Sub

  Private Sub frmData_Activated(sender As Object, e As EventArgs) Handles Me.Activated
    windowWithFocus = 33

  End Sub

  Private Sub frmData_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
    windowWithFocus = 0
  End Sub


  Private Sub frmData_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
    ' Only a close by the user marks the window as not open; any other close reason leaves the
    ' saved open flag unchanged.
    If e.CloseReason = CloseReason.UserClosing Then
      saveWindow(windowNumber).open = False
    End If
    saveWindow(windowNumber).windowState = CType(Me.WindowState, Integer)

    ' Cancelling the close and hiding keeps the form and its grid alive instead of disposing them.
    If overrideDisposeFlag Then
      e.Cancel = True
      Me.Visible = False
    End If
  End Sub

  Public Sub SetupWindow()        ' this must run in the main form's thread
    saveWindow(windowNumber).open = True

    ' Saved bounds are applied only while the window is Normal, so they are not lost to maximized
    ' or minimized geometry. The saved state is applied afterwards.
    If Me.WindowState = FormWindowState.Normal Then
      Me.Top = saveWindow(windowNumber).top
      Me.Left = saveWindow(windowNumber).left
      Me.Width = saveWindow(windowNumber).width
      Me.Height = saveWindow(windowNumber).height
    End If

    Me.WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)

    Me.Visible = True

    SetupDataGrid()
    UpdateDataGrid()
    DataGridMove()
  End Sub

  Public Sub SaveFormPosition()
    ' Bounds are saved only in the Normal state, so the last normal size survives a maximize or
    ' minimize.
    If Me.WindowState = FormWindowState.Normal Then
      saveWindow(windowNumber).top = Me.Top
      saveWindow(windowNumber).left = Me.Left
      saveWindow(windowNumber).width = Me.Width
      saveWindow(windowNumber).height = Me.Height
    End If
  End Sub

  Private Sub frmData_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    dataGrid.ClearSelection()
  End Sub


  Private Sub frmData_Resize(sender As Object, e As EventArgs) Handles Me.Resize
    DataGridMove()
  End Sub

  Public Sub DataGridMove()
    Dim countColumns As Integer
    Dim columnWidth As Integer

    With Me.dataGrid
      ' size the data grid
      .Location = New Point(0, 0)
      .Size = New Point(ClientSize.Width, ClientSize.Height)

      ' count the number of columns
      countColumns = 0
      ' Columns are counted whether visible or not, but widths are then set on the first
      ' countColumns indexes. This relies on UpdateDataGrid keeping the visible columns at the
      ' front.
      For index = 0 To .ColumnCount - 1
        If .Columns(index).Visible = True Then
          countColumns += 1
        End If
      Next
      If countColumns = 0 Then
        Exit Sub
      End If

      ' size each column
      columnWidth = .Width \ countColumns
      For index = 0 To countColumns - 1
        .Columns(index).Width = columnWidth
      Next
    End With

  End Sub

  Private Sub frmData_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
    SaveFormPosition()
    Me.Refresh()
  End Sub

  Private Sub SetupDataGrid()
    With Me.dataGrid
      ' Seven label/value column pairs by two rows. UpdateDataGrid indexes cells directly, so this
      ' must run first.
      .ColumnCount = 7 * 2
      .RowCount = 2

      ' disable sorting
      For index = 0 To .ColumnCount - 1
        .Columns(index).SortMode = DataGridViewColumnSortMode.NotSortable
      Next

      ' setup colors
      Me.dataGrid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      Me.dataGrid.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
      ' Even columns hold channel names in label colors, and the odd column to their right holds
      ' the value in data colors.
      For index = 0 To .ColumnCount - 1 Step 2
        For index2 = 0 To .RowCount - 1
          .Item(index, index2).Style.ForeColor = foreColorLabel
          .Item(index, index2).Style.BackColor = backColorLabel

          .Item(index + 1, index2).Style.ForeColor = foreColorData
          .Item(index + 1, index2).Style.BackColor = backColorData
        Next
      Next
      For index = 0 To .ColumnCount - 1
        For index2 = 0 To .RowCount - 1
          .Item(index, index2).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
          ' Selection colors copy the normal colors, so a selected cell looks unchanged.
          .Item(index, index2).Style.SelectionBackColor = .Item(index, index2).Style.BackColor
          .Item(index, index2).Style.SelectionForeColor = .Item(index, index2).Style.ForeColor
          .Item(index, index2).ReadOnly = True
        Next
      Next

    End With
  End Sub

  Public Sub UpdateDataGrid()
    Dim colIndex As Integer
    Dim rowIndex As Integer
    Dim index As Integer
    Dim channelMask As Byte

    Dim countColumns As Integer
    Dim columnWidth As Integer

    Dim tempString As String

    If engineData.systemTempType = 0 Then
      tempString = " " & myDegChar & "F"
    Else
      tempString = " " & myDegChar & "C"
    End If

    ' update the user data
    rowIndex = 1
    colIndex = -2

    With Me.dataGrid
      .SuspendLayout()

      ' clear the grid
      For index = 0 To .RowCount - 1
        For index2 = 0 To .ColumnCount - 1
          .Item(index2, index).Value = ""
        Next
      Next

      ' Each pass alternates rows and moves two columns right on every return to row 0. Channels
      ' 0/1 share columns 0–1, 2/3 share 2–3, and so on up to 6/7 in columns 6–7. After the loop
      ' colIndex is 6, so columns 8–13 are hidden.
      For channelIndex = 0 To 7

        channelMask = CByte(2 ^ channelIndex)

        If rowIndex = 0 Then
          rowIndex = 1
        Else
          rowIndex = 0
          colIndex += 2
        End If

        .Item(colIndex, rowIndex).Value = engineData.analogChannelName(channelIndex).nameString
        ' Values are shown with two decimal places.
        .Item(colIndex + 1, rowIndex).Value = realTimeData.userAnalog(channelIndex).userValue.ToString("F2")
        .Columns(colIndex).Visible = True
        .Columns(colIndex + 1).Visible = True
      Next

      ' turn on all Header columns
      For index = 0 To colIndex + 1
        .Columns(index).Visible = True
      Next

      ' Turn off extra columns
      For index = colIndex + 2 To .ColumnCount - 1
        .Columns(index).Visible = False
      Next

      If colIndex < 0 Then
        Label1.Visible = True
        Label1.Text = "No User Data to display!"
      Else
        Label1.Visible = False
      End If

      countColumns = 0
      ' size each column
      For index = 0 To .ColumnCount - 1
        If .Columns(index).Visible = True Then
          countColumns += 1
        End If
      Next

      If countColumns <> 0 Then
        ' Same even split as DataGridMove, repeated here because column visibility has just
        ' changed.
        columnWidth = .Width \ countColumns
        For index = 0 To countColumns - 1
          .Columns(index).Width = columnWidth
        Next
      End If

      .ResumeLayout()
    End With
  End Sub

End Class
