''' <summary>
''' Progress of a data-log download (frmDataAcqSetup.getTheFile). The caller reads Tag after each
''' page, and True asks it to stop. The form is only ever hidden, never disposed, so the default
''' instance keeps its Tag while the loop runs.
''' </summary>
Public Class frmProgress
    Dim fileLabel As Label
    Dim pageLabel As Label
    Dim pageBar As ProgressBar
    Dim stopButton As Button

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Downloading Data Log"
        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        SetupFrame()
    End Sub

    Private Sub SetupFrame()
        fileLabel = New Label()
        Me.Controls.Add(fileLabel)
        With fileLabel
            .AutoSize = False
            .AutoEllipsis = True
            .Location = New Point(10, 10)
            .Size = New Size(Me.ClientSize.Width - 20, 16)
        End With

        pageBar = New ProgressBar()
        Me.Controls.Add(pageBar)
        With pageBar
            .Location = New Point(10, fileLabel.Bottom + 6)
            .Size = New Size(Me.ClientSize.Width - 20, 20)
        End With

        pageLabel = New Label()
        Me.Controls.Add(pageLabel)
        With pageLabel
            .AutoSize = True
            .Location = New Point(10, pageBar.Bottom + 10)
        End With

        stopButton = New Button()
        Me.Controls.Add(stopButton)
        With stopButton
            .Text = "Cancel"
            .Location = New Point(Me.ClientSize.Width - .Width - 10, pageBar.Bottom + 6)
            AddHandler .Click, AddressOf stopButtonClick
        End With
    End Sub

    ''' <summary>
    ''' endPage may already hold the wrap (+DATA_ACQ_MAX_PAGE), so the range is endPage - startPage
    ''' pages. The caller sets Visible and Tag afterwards.
    ''' </summary>
    Public Sub setupWindow(ByVal startPage As UInt16, ByVal endPage As UInt16, ByVal FileName As String)
        Me.Owner = frmMain
        pageBar.Minimum = 0
        pageBar.Maximum = CInt(endPage) - CInt(startPage)
        pageBar.Value = 0
        fileLabel.Text = FileName
        pageLabel.Text = "Page 0 of " & CStr(pageBar.Maximum)
        stopButton.Enabled = True
        Me.Tag = False
        Me.Left = frmMain.Left + (frmMain.Width - Me.Width) \ 2
        Me.Top = frmMain.Top + (frmMain.Height - Me.Height) \ 2
    End Sub

    ''' <summary>
    ''' One call per page read. The caller runs DoEvents afterwards, which paints the change.
    ''' </summary>
    Public Sub updateValue()
        If pageBar.Value < pageBar.Maximum Then pageBar.Value += 1
        pageLabel.Text = "Page " & CStr(pageBar.Value) & " of " & CStr(pageBar.Maximum)
    End Sub

    Private Sub stopButtonClick(sender As Object, e As EventArgs)
        Me.Tag = True
        stopButton.Enabled = False
    End Sub

    ''' <summary>
    ''' The X asks for a cancel and only hides the form. Any other close (for example the owner
    ''' closing) goes ahead, so it cannot block the program from exiting.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            Me.Tag = True
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

End Class
