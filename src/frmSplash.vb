''' <summary>
''' Start-up screen, shown modally by frmMain_Load when displaySplashScreenFlag is set. It closes
''' on OK, on a click, or by itself after 5 seconds. The check box clears the flag, which the
''' config file keeps.
''' </summary>
Public Class frmSplash
    ''' <summary>
    ''' Created in SetupFrame, started on Load and stopped on FormClosed, so its Tick can only close
    ''' the form while it is shown.
    ''' </summary>
    Dim closeTimer As Timer
    Dim dontShowCheck As CheckBox

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = frmGlobal.msgBoxTitle
        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        SetupFrame()
    End Sub

    ''' <summary>
    ''' Builds every control in code. The check box and OK button are placed from ClientSize as it
    ''' is when this runs, and no anchors are set, so a later size change does not move them.
    ''' </summary>
    Private Sub SetupFrame()
        Dim titleLabel As New Label
        Dim versionLabel As New Label
        Dim okButton As New Button

        Me.Controls.Add(titleLabel)
        With titleLabel
            .AutoSize = True
            .Font = New Font("Arial", frmGlobal.fontSize12, FontStyle.Bold)
            .Text = frmGlobal.msgBoxTitle
            .Location = New Point(15, 20)
            AddHandler .Click, AddressOf splashClick
        End With

        Me.Controls.Add(versionLabel)
        With versionLabel
            .AutoSize = True
            .Text = "Version " & frmGlobal.versionString
            ' Set after the title's font and text, so the version line sits 10 pixels below the
            ' title's bottom edge.
            .Location = New Point(15, titleLabel.Bottom + 10)
            AddHandler .Click, AddressOf splashClick
        End With

        dontShowCheck = New CheckBox()
        Me.Controls.Add(dontShowCheck)
        With dontShowCheck
            .AutoSize = True
            .Text = "Don't show this again"
            .Location = New Point(15, Me.ClientSize.Height - 35)
            AddHandler .CheckedChanged, AddressOf dontShowCheckChanged
        End With

        Me.Controls.Add(okButton)
        With okButton
            .Text = "OK"
            ' With DialogResult set, the button ends the modal dialog without a click handler.
            ' AcceptButton and CancelButton give Enter and Esc the same effect.
            .DialogResult = DialogResult.OK
            .Location = New Point(Me.ClientSize.Width - .Width - 15, Me.ClientSize.Height - 38)
        End With
        Me.AcceptButton = okButton
        Me.CancelButton = okButton
        AddHandler Me.Click, AddressOf splashClick

        closeTimer = New Timer()
        closeTimer.Interval = 5000
        ' The timeout shares the click handler, so all three ways of closing go through Close.
        AddHandler closeTimer.Tick, AddressOf splashClick
    End Sub

    Private Sub frmLoad(sender As Object, e As EventArgs) Handles Me.Load
        closeTimer.Start()
    End Sub

    Private Sub frmFormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        closeTimer.Stop()
    End Sub

    Private Sub splashClick(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    Private Sub dontShowCheckChanged(sender As Object, e As EventArgs)
        ' The flag is always the inverse of the box, so checking and then unchecking restores it
        ' before the form closes.
        frmGlobal.displaySplashScreenFlag = Not dontShowCheck.Checked
    End Sub

End Class
