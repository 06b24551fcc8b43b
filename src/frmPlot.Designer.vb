<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmPlot
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPlot))
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menuZoomIn = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuZoomOut = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuZoomReset = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCursorReset = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuReScaleData = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAdvanced = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuMatchScale = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuExportData = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGridLines = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuResetColors = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuFontSize = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuFontSmall = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuFontLarge = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuFloatingCursor = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuZoomIn, Me.menuZoomOut, Me.menuZoomReset, Me.menuCursorReset, Me.menuReScaleData, Me.menuAdvanced, Me.menuMatchScale, Me.menuExportData, Me.menuGridLines, Me.menuFloatingCursor, Me.menuResetColors, Me.menuFontSize})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(224, 290)
        '
        'menuZoomIn
        '
        Me.menuZoomIn.Name = "menuZoomIn"
        Me.menuZoomIn.Size = New System.Drawing.Size(223, 22)
        Me.menuZoomIn.Text = "Zoom In"
        '
        'menuZoomOut
        '
        Me.menuZoomOut.Name = "menuZoomOut"
        Me.menuZoomOut.Size = New System.Drawing.Size(223, 22)
        Me.menuZoomOut.Text = "Zoom Out"
        '
        'menuZoomReset
        '
        Me.menuZoomReset.Name = "menuZoomReset"
        Me.menuZoomReset.Size = New System.Drawing.Size(223, 22)
        Me.menuZoomReset.Text = "Zoom Reset"
        '
        'menuCursorReset
        '
        Me.menuCursorReset.Name = "menuCursorReset"
        Me.menuCursorReset.Size = New System.Drawing.Size(223, 22)
        Me.menuCursorReset.Text = "Cursor Reset"
        '
        'menuReScaleData
        '
        Me.menuReScaleData.Name = "menuReScaleData"
        Me.menuReScaleData.Size = New System.Drawing.Size(223, 22)
        Me.menuReScaleData.Text = "reScale Data"
        '
        'menuAdvanced
        '
        Me.menuAdvanced.Name = "menuAdvanced"
        Me.menuAdvanced.Size = New System.Drawing.Size(223, 22)
        Me.menuAdvanced.Text = "Line Colors"
        '
        'menuMatchScale
        '
        Me.menuMatchScale.Name = "menuMatchScale"
        Me.menuMatchScale.Size = New System.Drawing.Size(223, 22)
        Me.menuMatchScale.Text = "Match Scale"
        '
        'menuExportData
        '
        Me.menuExportData.Name = "menuExportData"
        Me.menuExportData.Size = New System.Drawing.Size(223, 22)
        Me.menuExportData.Text = "Export Data"
        '
        'menuGridLines
        '
        Me.menuGridLines.Name = "menuGridLines"
        Me.menuGridLines.Size = New System.Drawing.Size(223, 22)
        Me.menuGridLines.Text = "Show Grid Lines"
        '
        'menuResetColors
        '
        Me.menuResetColors.Name = "menuResetColors"
        Me.menuResetColors.Size = New System.Drawing.Size(223, 22)
        Me.menuResetColors.Text = "Reset Colors"
        '
        'menuFontSize
        '
        Me.menuFontSize.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuFontSmall, Me.menuFontLarge})
        Me.menuFontSize.Name = "menuFontSize"
        Me.menuFontSize.Size = New System.Drawing.Size(223, 22)
        Me.menuFontSize.Text = "Font Size"
        '
        'menuFontSmall
        '
        Me.menuFontSmall.Name = "menuFontSmall"
        Me.menuFontSmall.Size = New System.Drawing.Size(133, 22)
        Me.menuFontSmall.Text = "Small Font "
        '
        'menuFontLarge
        '
        Me.menuFontLarge.Name = "menuFontLarge"
        Me.menuFontLarge.Size = New System.Drawing.Size(133, 22)
        Me.menuFontLarge.Text = "Font Large"
        '
        'menuFloatingCursor
        '
        Me.menuFloatingCursor.Name = "menuFloatingCursor"
        Me.menuFloatingCursor.Size = New System.Drawing.Size(223, 22)
        Me.menuFloatingCursor.Text = "Show Floating Cursor Values"
        '
        'frmPlot
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(284, 261)
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "frmPlot"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmPlot"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents menuZoomIn As ToolStripMenuItem
    Friend WithEvents menuZoomOut As ToolStripMenuItem
    Friend WithEvents menuZoomReset As ToolStripMenuItem
    Friend WithEvents menuAdvanced As ToolStripMenuItem
    Friend WithEvents menuMatchScale As ToolStripMenuItem
    Friend WithEvents menuExportData As ToolStripMenuItem
    Friend WithEvents menuGridLines As ToolStripMenuItem
    Friend WithEvents menuCursorReset As ToolStripMenuItem
    Friend WithEvents menuReScaleData As ToolStripMenuItem
    Friend WithEvents menuResetColors As ToolStripMenuItem
    Friend WithEvents menuFontSize As ToolStripMenuItem
    Friend WithEvents menuFontSmall As ToolStripMenuItem
    Friend WithEvents menuFontLarge As ToolStripMenuItem
    Friend WithEvents menuFloatingCursor As ToolStripMenuItem
End Class
