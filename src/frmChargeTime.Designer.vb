<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmChargeTime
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChargeTime))
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menuInterpRC = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuInterpR = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuInterpC = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuInterpRC, Me.menuInterpR, Me.menuInterpC})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(296, 70)
        '
        'menuInterpRC
        '
        Me.menuInterpRC.Name = "menuInterpRC"
        Me.menuInterpRC.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.menuInterpRC.Size = New System.Drawing.Size(295, 22)
        Me.menuInterpRC.Text = "Interpolate by Rows and Columns"
        '
        'menuInterpR
        '
        Me.menuInterpR.Name = "menuInterpR"
        Me.menuInterpR.Size = New System.Drawing.Size(295, 22)
        Me.menuInterpR.Text = "Interpolate by Rows"
        '
        'menuInterpC
        '
        Me.menuInterpC.Name = "menuInterpC"
        Me.menuInterpC.Size = New System.Drawing.Size(295, 22)
        Me.menuInterpC.Text = "Interpolate by Columns"
        '
        'frmChargeTime
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmChargeTime"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Charge Time"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents menuInterpRC As ToolStripMenuItem
    Friend WithEvents menuInterpR As ToolStripMenuItem
    Friend WithEvents menuInterpC As ToolStripMenuItem
End Class
