Imports System.Windows.Forms

Public Class MyComboBox
    Inherits ComboBox

    Private _myFormatFlag As System.Windows.Forms.TextFormatFlags
    Private _selectedIndex As Integer = 0
    Private _onMouseWheel As Boolean = False
    Private _dropDownFlag As Boolean = False

    Private Sub MyComboBox_DropDown(sender As Object, e As System.EventArgs) Handles Me.DropDown
        _dropDownFlag = True
        _onMouseWheel = False
    End Sub

    Private Sub MyComboBox_DropDownClosed(sender As Object, e As System.EventArgs) Handles Me.DropDownClosed
        _dropDownFlag = False
    End Sub


    ''' <summary>
    ''' With the list open the wheel scrolls items normally, so only a closed-list turn records the
    ''' index to restore.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(e As System.Windows.Forms.MouseEventArgs)
        If _dropDownFlag = False Then
            _onMouseWheel = True
            _selectedIndex = Me.SelectedIndex
        Else
            _onMouseWheel = False
        End If

        MyBase.OnMouseWheel(e)
    End Sub

    ''' <summary>
    ''' A wheel turn with the list closed is undone here, so the selection stays where it was.
    ''' Setting SelectedIndex re-enters this method while the flag is still set. The index then
    ''' already matches, so the nested call only clears the flag, and handlers see the restored
    ''' index.
    ''' </summary>
    Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
        If _onMouseWheel = True Then
            If Me.SelectedIndex <> _selectedIndex Then
                Me.SelectedIndex = _selectedIndex
            End If
            _onMouseWheel = False
        End If

        MyBase.OnSelectedIndexChanged(e)
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        If _dropDownFlag = False Then

            ' Key codes 37 to 40 are the arrow keys. With the list closed they move focus as Tab
            ' does, and the base is skipped so the selection does not change.
            If e.KeyValue = 40 Or e.KeyValue = 38 Or e.KeyValue = 37 Or e.KeyValue = 39 Then
                e.Handled = True
                SendKeys.Send("{TAB}")
            Else
                MyBase.OnKeyDown(e)
            End If
        Else
            MyBase.OnKeyDown(e)
        End If

    End Sub


    Public Sub New()

        MyBase.New()

        ' OwnerDrawFixed is needed for the DrawItem handler below to run at all; DropDownList
        ' stops free text being typed.
        Me.DrawMode = DrawMode.OwnerDrawFixed
        Me._myFormatFlag = TextFormatFlags.Default
        Me.DropDownStyle = ComboBoxStyle.DropDownList

        Me.Items.Clear()

    End Sub


    Private Sub MyDrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) _
    Handles Me.DrawItem
        e.DrawBackground()
        Dim Text As String = ""
        'Must verify Index =/= -1, because if SelectedIndex is changed by Program,
        '      then .Items.Clear then DropDown, it create an error
        '      due to Value ComboBox.Text that doesn't exist in ComboBox.Items
        If e.Index >= 0 Then Text = Me.Items(e.Index).ToString
        ' MyFormatFlag controls alignment and clipping for every item, including the closed box.
        TextRenderer.DrawText(e.Graphics, Text, e.Font, e.Bounds, e.ForeColor, Me._myFormatFlag)
        e.DrawFocusRectangle()
    End Sub

    Public Property MyFormatFlag() As System.Windows.Forms.TextFormatFlags
        Get
            Return Me._myFormatFlag
        End Get
        Set(ByVal value As System.Windows.Forms.TextFormatFlags)
            Me._myFormatFlag = value
        End Set
    End Property

End Class

Public Class MyDataGridView
    Inherits DataGridView

    Private _myEscKeyPressedFlag As Boolean

    Public Property myEscKeyPressedFlag() As System.Boolean
        Get
            Return Me._myEscKeyPressedFlag
        End Get
        Set(ByVal value As System.Boolean)
            Me._myEscKeyPressedFlag = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        Me.Visible = False

        Me.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        Me.ShowEditingIcon = False
        Me.ShowRowErrors = False
        Me.ShowCellToolTips = False
        Me.ShowCellErrors = False
        Me.AllowUserToAddRows = False
        Me.AllowUserToDeleteRows = False
        Me.AllowUserToResizeColumns = False
        Me.AllowUserToResizeRows = False
        Me.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.[Single]

        Me.EnableHeadersVisualStyles = False

        Me.AutoSize = False
        Me.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        Me.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None

        Me.MultiSelect = True

        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)

        Try
            ' If fontSize8 cannot be read or converted, 8 point Arial is used instead.
            Me.Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
        Catch ex As Exception
            Me.Font = New Font("Arial", 8.0!, FontStyle.Regular)
        End Try

    End Sub

    ''' <summary>
    ''' The base is not called, so CellFormatting handlers attached to this grid are never raised.
    ''' </summary>
    Protected Overrides Sub OnCellFormatting(e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)

    End Sub

    Protected Overrides Sub OnColumnHeaderMouseClick(e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
        ' The setter throws if any column has SortMode Automatic, so columns must use another sort
        ' mode.
        Me.SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
        MyBase.OnColumnHeaderMouseClick(e)
    End Sub

    Protected Overrides Sub OnRowHeaderMouseClick(e As DataGridViewCellMouseEventArgs)
        Me.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect
        MyBase.OnRowHeaderMouseClick(e)
    End Sub

    Protected Overrides Sub OnCellMouseDown(e As DataGridViewCellMouseEventArgs)
        'if ctrl not pressed and shift not pressed
        If (CStr(Control.ModifierKeys) & CStr(Keys.Control)) = Keys.Control Then
            MyBase.OnCellMouseDown(e)
        End If
    End Sub

    ''' <summary>
    ''' Mono begins an edit when a click lands on the current cell, before the click narrows the
    ''' selection. As on Windows, a plain click makes the clicked cell the only selection first.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        Dim hit As HitTestInfo = HitTest(e.X, e.Y)
        If e.Button = MouseButtons.Left AndAlso ModifierKeys = Keys.None AndAlso hit.Type = DataGridViewHitTestType.Cell AndAlso
            CurrentCellAddress = New Point(hit.ColumnIndex, hit.RowIndex) Then
            ClearSelection()
            Me(hit.ColumnIndex, hit.RowIndex).Selected = True
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Private keyBeginsNoEdit As Boolean

    ''' <summary>
    ''' Mono's grid begins an edit on every message of a letter or digit key: its key-up, and one
    ''' held with Alt or Ctrl (a menu shortcut). On Windows only a plain key press begins one.
    ''' </summary>
    Protected Overrides Function ProcessKeyEventArgs(ByRef m As Message) As Boolean
        keyBeginsNoEdit = m.Msg <> &H100 OrElse (ModifierKeys And (Keys.Alt Or Keys.Control)) <> Keys.None
        Try
            Return MyBase.ProcessKeyEventArgs(m)
        Finally
            keyBeginsNoEdit = False
        End Try
    End Function

    Public Overrides Function BeginEdit(selectAll As Boolean) As Boolean
        Return Not keyBeginsNoEdit AndAlso MyBase.BeginEdit(selectAll)
    End Function

    Protected Overrides Sub OnCellBeginEdit(e As DataGridViewCellCancelEventArgs)
        ' The flag is reset on every edit start, so after an edit it tells only whether that edit
        ' ended with Escape.
        _myEscKeyPressedFlag = False
        ' Mono starts an edit on a click into the current cell without selecting it. As a click
        ' does on Windows, the edited cell becomes the selection, the region the windows write.
        If Not Me(e.ColumnIndex, e.RowIndex).Selected Then
            ClearSelection()
            Me(e.ColumnIndex, e.RowIndex).Selected = True
        End If
        MyBase.OnCellBeginEdit(e)
    End Sub

    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        If keyData = Keys.Escape Then _myEscKeyPressedFlag = True
        ' Enter commits the edit and keeps the current cell (what the grid does for Ctrl+Enter,
        ' which Mono's grid ignores).
        If keyData = Keys.Enter Then
            EndEdit()
            Return True
        End If
        ' Escape cancels the edit; Mono's grid then raises no CellEndEdit and leaves the keyboard
        ' on the closed edit box, where Windows raises the event and gives the grid the keys back.
        If keyData = Keys.Escape AndAlso IsCurrentCellInEditMode Then
            MyBase.ProcessDialogKey(keyData)
            OnCellEndEdit(New DataGridViewCellEventArgs(CurrentCell.ColumnIndex, CurrentCell.RowIndex))
            Focus()
            Return True
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function


    Protected Overrides Sub OnRowPostPaint(e As DataGridViewRowPostPaintEventArgs)
        MyBase.OnRowPostPaint(e)
    End Sub

    Protected Overrides Sub OnCellPainting(e As DataGridViewCellPaintingEventArgs)

        'manage cell background rendering
        ' With Custom paint event we received Graphics 
        ' so we could paint something onto the Cell

        Dim backGroundColorBrush As New SolidBrush(e.CellStyle.BackColor)
        Dim myGridColor As New SolidBrush(Me.GridColor)
        Dim myGridPen As New System.Drawing.Pen(myGridColor)
        Dim myFormat As New StringFormat
        Dim colString As String
        Dim myForeColor As New SolidBrush(Me.RowHeadersDefaultCellStyle.ForeColor)


        'draw row header
        If e.ColumnIndex = -1 And e.RowIndex >= 0 Then
            ' screen refresh
            e.Graphics.FillRectangle(backGroundColorBrush, e.CellBounds)
            'draw lines
            e.Graphics.DrawLine(myGridPen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1) 'left to right, at the bottom of the cell
            e.Graphics.DrawLine(myGridPen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom) 'right, on the edge of the cell
            'write text
            myFormat.Alignment = StringAlignment.Center
            myFormat.LineAlignment = StringAlignment.Center
            ' Row i shows loadLabels(i), so loadLabels needs at least as many entries as there are
            ' rows.
            e.Graphics.DrawString(frmGlobal.arrayData.loadLabels(e.RowIndex), e.CellStyle.Font, myForeColor, e.CellBounds, myFormat)
            'sign handled
            e.Handled = True
        End If

        'draw column header
        If e.RowIndex = -1 And e.ColumnIndex >= 0 Then
            'screen refresh
            e.Graphics.FillRectangle(backGroundColorBrush, e.CellBounds)
            'draw lines
            e.Graphics.DrawLine(myGridPen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1) 'left to right, at the bottom of the cell
            e.Graphics.DrawLine(myGridPen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom) 'right, on the edge of the cell
            'write text
            myFormat.Alignment = StringAlignment.Center
            myFormat.LineAlignment = StringAlignment.Center
            ' Column j shows rpmArray(j) in rpmFormat, so rpmArray needs at least as many entries
            ' as there are columns.
            colString = frmGlobal.arrayData.rpmArray(e.ColumnIndex).ToString(frmGlobal.arrayData.rpmFormat)
            e.Graphics.DrawString(colString, e.CellStyle.Font, myForeColor, e.CellBounds, myFormat)
            'sign handled
            e.Handled = True
        End If

        ' The top-left corner cell (-1, -1) matches neither branch and is painted by the base.
        If e.Handled = False Then
            'handled by real row/col-painting
            MyBase.OnCellPainting(e)
        End If

        backGroundColorBrush.Dispose()
        myGridPen.Dispose()
        myGridColor.Dispose()
        myFormat.Dispose()
        myForeColor.Dispose()

    End Sub

    Private Sub MyDataGridView_EditingControlShowing(sender As Object,
                                                     e As DataGridViewEditingControlShowingEventArgs) Handles Me.EditingControlShowing
        'manage entry data as numeric
        Dim tb As TextBox = DirectCast(e.Control, TextBox)
        ' DirectCast throws if a column's editing control is not a TextBox, so every editable
        ' column must be a text column.
        RemoveHandler tb.KeyPress, AddressOf TextBox_KeyPress
        AddHandler tb.KeyPress, AddressOf TextBox_KeyPress
    End Sub

    Private Sub TextBox_KeyPress(sender As Object, e As KeyPressEventArgs)
        'allow digits, '.', '-' and backspace
        If Char.IsDigit(e.KeyChar) Or e.KeyChar = "." Or e.KeyChar = "-" Then
        ElseIf e.KeyChar = vbBack Then
        Else
            ' Only single characters are checked, so text like "-.-" can still be typed. Whatever
            ' reads the value must parse it.
            e.Handled = True
        End If
    End Sub

End Class

''' <summary>
''' The table grid of the setup windows: MyDataGridView's editing and Escape flag, with headers
''' that show the column index and, in the row header, the unit of MyTypeFlag (0 %, 3 RPM, 4 psi,
''' 5 kPa, 7 g/rev).
''' </summary>
Public Class MyOtherDataGridView
    Inherits MyDataGridView

    Public Property MyTypeFlag As Integer
    Public Property MyUnitFlag As Integer

    Protected Overrides Sub OnCellPainting(e As DataGridViewCellPaintingEventArgs)
        Dim headerText As String = Nothing
        If e.RowIndex = -1 And e.ColumnIndex >= 0 Then
            headerText = e.ColumnIndex.ToString
        ElseIf e.ColumnIndex = -1 And e.RowIndex >= 0 Then
            Select Case MyTypeFlag
                Case 0
                    headerText = "%"
                Case 3
                    headerText = "RPM"
                Case 4
                    headerText = "psi"
                Case 5
                    headerText = "kPa"
                Case 7
                    headerText = "g/rev"
                Case Else
                    headerText = ""
            End Select
        End If
        If headerText Is Nothing Then
            ' Data cells and the corner cell paint as in MyDataGridView.
            MyBase.OnCellPainting(e)
            Return
        End If
        Dim myFormat As New StringFormat
        myFormat.Alignment = StringAlignment.Center
        myFormat.LineAlignment = StringAlignment.Center
        e.Graphics.FillRectangle(New SolidBrush(e.CellStyle.BackColor), e.CellBounds)
        e.Graphics.DrawLine(New Pen(Me.GridColor), e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
        e.Graphics.DrawLine(New Pen(Me.GridColor), e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)
        e.Graphics.DrawString(headerText, e.CellStyle.Font, New SolidBrush(Me.RowHeadersDefaultCellStyle.ForeColor), e.CellBounds, myFormat)
        e.Handled = True
    End Sub

End Class
