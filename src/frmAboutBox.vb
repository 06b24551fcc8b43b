''' <summary>
''' Help > About. Modal; the caller disposes it after ShowDialog, so each showing is built anew.
''' </summary>
Public Class frmAboutBox

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "About " & frmGlobal.msgBoxTitle
        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        frmMain.myHelp.SetHelpString(Me, CStr(HELP_ID_About))
        SetupFrame()
    End Sub

    ''' <summary>
    ''' Firmware is listed only once a version has been read, and the serial number (the unit's
    ''' MAC address, as written into saved files) only once a unit has answered.
    ''' </summary>
    Private Sub SetupFrame()
        Dim infoLabel As New Label
        Dim okButton As New Button
        Dim t As String

        If frmGlobal.mainWindowLabel <> "" Then t = frmGlobal.mainWindowLabel Else t = frmGlobal.msgBoxTitle
        t &= vbCrLf & vbCrLf & "Program Version: " & frmGlobal.versionString
        If frmGlobal.p1VersionString <> "" Then
            t &= vbCrLf & "Firmware: " & frmGlobal.p1VersionString
            ' As FindTheEcu does, a second processor reporting all 255 counts as absent.
            If frmGlobal.p2VersionString <> "255.255.255.255" Then t &= "  /  " & frmGlobal.p2VersionString
        End If
        If frmGlobal.p1BootVersionString <> "" Then t &= vbCrLf & "Boot Loader: " & frmGlobal.p1BootVersionString
        If frmGlobal.myMacAddressNoDashes <> "" And frmGlobal.myMacAddressNoDashes <> "--" Then
            t &= vbCrLf & "Serial Number: " & frmGlobal.myMacAddressNoDashes
        End If

        Me.Controls.Add(infoLabel)
        With infoLabel
            .AutoSize = True
            .MaximumSize = New Size(Me.ClientSize.Width - 30, 0)
            .Text = t
            .Location = New Point(15, 15)
        End With

        Me.Controls.Add(okButton)
        With okButton
            .Text = "OK"
            .DialogResult = DialogResult.OK
            .Location = New Point((Me.ClientSize.Width - .Width) \ 2, infoLabel.Bottom + 20)
        End With
        Me.AcceptButton = okButton
        Me.CancelButton = okButton
        Me.ClientSize = New Size(Me.ClientSize.Width, okButton.Bottom + 15)
    End Sub

End Class
