<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFactors
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFactors))
        Me.PlotLabel = New System.Windows.Forms.Label()
        Me.PlotCombo = New fenvoTec.MyComboBox()
        Me.SuspendLayout()
        '
        'PlotLabel
        '
        Me.PlotLabel.AutoSize = True
        Me.PlotLabel.Location = New System.Drawing.Point(12, 18)
        Me.PlotLabel.Name = "PlotLabel"
        Me.PlotLabel.Size = New System.Drawing.Size(105, 13)
        Me.PlotLabel.TabIndex = 2
        Me.PlotLabel.Text = "Select Factor Range"
        '
        'PlotCombo
        '
        Me.PlotCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.PlotCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PlotCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.PlotCombo.FormattingEnabled = True
        Me.PlotCombo.Location = New System.Drawing.Point(123, 18)
        Me.PlotCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.PlotCombo.Name = "PlotCombo"
        Me.PlotCombo.Size = New System.Drawing.Size(121, 21)
        Me.PlotCombo.TabIndex = 1
        '
        'frmFactors
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(503, 428)
        Me.Controls.Add(Me.PlotLabel)
        Me.Controls.Add(Me.PlotCombo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFactors"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmFactors"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PlotCombo As MyComboBox
    Friend WithEvents PlotLabel As Label
End Class
