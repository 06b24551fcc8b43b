''' <summary>
''' Help > Get Help: one place for the help routes the program has (manual, wiring diagram, help
''' topics, connector pinout) plus a short support note. Modal.
''' </summary>
Public Class frmGetHelp

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Get Help"
        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        frmMain.myHelp.SetHelpString(Me, CStr(HELP_ID_HelpDropDownMenu))
        SetupFrame()
    End Sub

    Private Sub SetupFrame()
        Dim captions() As String = {"User Manual", "Wiring Diagram", "Help Topics", "Connector Pinout"}
        Dim handlers() As EventHandler = {AddressOf manualClick, AddressOf wireDiagramClick, AddressOf helpTopicsClick, AddressOf pinoutClick}
        Dim supportLabel As New Label
        Dim closeButton As New Button
        Dim b As Button
        Dim i As Integer

        For i = 0 To UBound(captions)
            b = New Button()
            Me.Controls.Add(b)
            b.Text = captions(i)
            b.Size = New Size(150, 26)
            b.Location = New Point(15 + (i Mod 2) * 165, 15 + (i \ 2) * 36)
            AddHandler b.Click, handlers(i)
        Next

        Me.Controls.Add(supportLabel)
        With supportLabel
            .AutoSize = False
            .Size = New Size(Me.ClientSize.Width - 30, 90)
            .Text = "If the ECU is not found, check that it is powered, that the Ethernet cable is " &
                    "connected and that this program is allowed through the Windows firewall." & vbCrLf & vbCrLf &
                    "When asking for support, quote the program version (" & frmGlobal.versionString &
                    ") and the serial number shown in Help > About."
            .Location = New Point(15, 15 + 2 * 36 + 10)
        End With

        Me.Controls.Add(closeButton)
        With closeButton
            .Text = "Close"
            .DialogResult = DialogResult.OK
            .Location = New Point(Me.ClientSize.Width - .Width - 15, supportLabel.Bottom + 15)
        End With
        Me.CancelButton = closeButton
        Me.ClientSize = New Size(Me.ClientSize.Width, closeButton.Bottom + 15)
    End Sub

    Private Sub manualClick(sender As Object, e As EventArgs)
        frmMain.OpenBrowserHelpFile()
    End Sub

    Private Sub wireDiagramClick(sender As Object, e As EventArgs)
        frmMain.OpenBrowserWireDiagram()
    End Sub

    Private Sub helpTopicsClick(sender As Object, e As EventArgs)
        frmMain.displayHelp(CStr(HELP_ID_EngineControlBasics))
    End Sub

    ''' <summary>
    ''' The pinout is an MDI child, so this dialog closes first.
    ''' </summary>
    Private Sub pinoutClick(sender As Object, e As EventArgs)
        Me.Close()
        frmMain.openPinOut()
    End Sub

End Class
