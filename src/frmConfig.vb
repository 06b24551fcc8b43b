' Shows frmGlobal.configErrorString in a red window sized to fit the text; updateMessage reads
' that string each time it runs, so set it before calling.
Option Strict On

Public Class frmConfig
    Public Sub New()
        InitializeComponent()
        BackColor = Color.Red
        ForeColor = Color.Black
        Font = New Font("Arial", CSng(frmGlobal.fontSize10), FontStyle.Regular)
        Label1.Location = New Point(10, 10)
        Label1.Font = Font
        Label1.AutoSize = True

        Location = New Point(0, 0)
    End Sub

    Public Sub updateMessage()
        Label1.Text = "Configuration Error:" & vbNewLine & frmGlobal.configErrorString

        ' Label1 auto-sizes to the new text, so this leaves a 10-pixel margin on each side.
        Width = Label1.Width + 20
        Height = Label1.Height + 20

        System.Media.SystemSounds.Asterisk.Play()
    End Sub
End Class
