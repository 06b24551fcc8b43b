' A DataGridView subclass that shows values in a read-only grid with no headers, no scroll bars
' and no user editing or resizing, starting as a single cell. The constructor fixes the grid's
' look and behaviour. OnCellPainting replaces the standard drawing of every cell: it fills the
' background, draws thick black lines between rows and after each pair of columns, and centres the
' value text.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Reflection.MethodBase
Imports System.Runtime.CompilerServices
Imports System.Drawing

Public Class displayGrid : Inherits DataGridView
     
    ''' <summary>
    ''' Some properties are set twice (Visible, ShowCellToolTips, AllowUserToResizeColumns), and the
    ''' later assignment is the one that takes effect.
    ''' </summary>
    Public Sub New()
        Visible = False
        EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        ShowEditingIcon = False
        ShowRowErrors = False
        ShowCellToolTips = False
        ShowCellErrors = False
        AllowUserToAddRows = False
        AllowUserToDeleteRows = False
        AllowUserToResizeColumns = True
        AllowUserToResizeRows = False
        ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
        ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        EnableHeadersVisualStyles = False ' Disable heading visual styles
        AutoSize = False
        AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        MultiSelect = False ' No multiple cell selection 
        DoubleBuffered = True ' Reduce "flicker" when dynamically flashing values

        Enabled = True

        ' default cell style 
        DefaultCellStyle.BackColor = Color.LightBlue
        DefaultCellStyle.ForeColor = Color.Black
        ' Selection colours match the normal colours, so the current cell never looks highlighted.
        DefaultCellStyle.SelectionBackColor = DefaultCellStyle.BackColor
        DefaultCellStyle.SelectionForeColor = DefaultCellStyle.ForeColor
        DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        'Initialize as a 1x1 array 
        'The unit defaults do not have column names 
        RowHeadersVisible = False  'Turn off row header column
        ColumnHeadersVisible = False  'Turn off column headers (names) 
        Me.ReadOnly = True               ' No changes 
        Visible = True
        ColumnCount = 1
        RowCount = 1
        ScrollBars = ScrollBars.None
        ShowCellToolTips = True
        AllowUserToResizeColumns = False
        AllowUserToResizeRows = False
    End Sub

    Protected Overrides Sub OnCellPainting(e As DataGridViewCellPaintingEventArgs)

        ' Brushes, the format and the pen are created for each cell and released in the Finally
        ' block, even when drawing throws.
        Dim BackColorBrush As SolidBrush = New SolidBrush(e.CellStyle.BackColor)
        Dim ForeColorBrush As SolidBrush = New SolidBrush(e.CellStyle.ForeColor)
        Dim Style As StringFormat = New StringFormat

        Dim borderPen As Pen = New Pen(Color.Black, 4)
        Try
            ' Setting Handled first tells the grid to skip its own painting of this cell.
            e.Handled = True

            'Color the individual cell for the row 
            e.Graphics.FillRectangle(BackColorBrush, e.CellBounds)

            ' DRAW BORDERS if not the last row cell 
            If (e.RowIndex <> RowCount - 1) Then
                ' Each row except the last gets a bottom line, so the outer edge has no border.
                e.Graphics.DrawLine(borderPen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right, e.CellBounds.Bottom - 1)
            End If

            'if odd cell number then draw right border
            Dim c As Integer
            ' c is the column index mod 2, so columns 1, 3, 5… get a right border, grouping
            ' columns in pairs; with four columns only column 1 gets one, because column 3 is the
            ' last.
            Math.DivRem(e.ColumnIndex, 2, c)
            If ((c = 1) And (e.ColumnIndex <> ColumnCount - 1)) Then
                e.Graphics.DrawLine(borderPen, e.CellBounds.Right - 2, e.CellBounds.Top - 1, e.CellBounds.Right - 2, e.CellBounds.Bottom - 1)
            End If

            'Draw the value 
            Style.Alignment = StringAlignment.Center
            Style.LineAlignment = StringAlignment.Center
            e.Graphics.DrawString(e.Value, e.CellStyle.Font, ForeColorBrush, e.CellBounds, Style)
        Catch
        Finally
            BackColorBrush.Dispose()
            ForeColorBrush.Dispose()
            Style.Dispose()
            borderPen.Dispose()
        End Try
        ' Handled is already True at this point, so the base painting runs only if that flag was
        ' cleared.
        If Not e.Handled Then
            MyBase.OnCellPainting(e)
        End If
    End Sub
End Class
