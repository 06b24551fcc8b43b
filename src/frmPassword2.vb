''' <summary>
''' The unit's password, up to 8 characters. By default it sets a new one (typed twice) and writes
''' it to extraArray 0x27B..0x28A; an empty password removes the protection. With
''' enterPasswordFlag set before ShowDialog it only asks for a password: OK returns
''' DialogResult.OK with the text in passwordText, Cancel returns DialogResult.Cancel.
''' enterPasswordFlag is cleared when the dialog closes, so it must be set for each such showing.
''' </summary>
Public Class frmPassword2
    Public enterPasswordFlag As Boolean
    Public passwordText As String = ""
    Dim passwordLabel As Label
    Dim passwordBox As TextBox
    Dim confirmLabel As Label
    Dim confirmBox As TextBox

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        frmMain.myHelp.SetHelpString(Me, CStr(HELP_ID_PasswordProtectECU))
        SetupFrame()
    End Sub

    Private Sub SetupFrame()
        Dim okButton As New Button
        Dim quitButton As New Button

        passwordLabel = New Label()
        Me.Controls.Add(passwordLabel)
        passwordLabel.AutoSize = True
        passwordLabel.Location = New Point(10, 15)

        passwordBox = New TextBox()
        Me.Controls.Add(passwordBox)
        passwordBox.MaxLength = 8
        passwordBox.UseSystemPasswordChar = True
        passwordBox.Location = New Point(130, 12)
        passwordBox.Width = 150

        confirmLabel = New Label()
        Me.Controls.Add(confirmLabel)
        confirmLabel.AutoSize = True
        confirmLabel.Text = "Confirm Password"
        confirmLabel.Location = New Point(10, 45)

        confirmBox = New TextBox()
        Me.Controls.Add(confirmBox)
        confirmBox.MaxLength = 8
        confirmBox.UseSystemPasswordChar = True
        confirmBox.Location = New Point(130, 42)
        confirmBox.Width = 150

        Me.Controls.Add(okButton)
        okButton.Text = "OK"
        okButton.Location = New Point(120, 85)
        AddHandler okButton.Click, AddressOf okButtonClick

        Me.Controls.Add(quitButton)
        quitButton.Text = "Cancel"
        quitButton.DialogResult = DialogResult.Cancel
        quitButton.Location = New Point(okButton.Right + 10, 85)

        Me.AcceptButton = okButton
        Me.CancelButton = quitButton
    End Sub

    ''' <summary>
    ''' The form is hidden, not disposed, after ShowDialog, so each showing clears the boxes and
    ''' picks its mode here.
    ''' </summary>
    Private Sub frmVisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then Exit Sub
        passwordBox.Text = ""
        confirmBox.Text = ""
        passwordText = ""
        confirmLabel.Visible = Not enterPasswordFlag
        confirmBox.Visible = Not enterPasswordFlag
        If enterPasswordFlag Then
            Me.Text = "Enter Password"
            passwordLabel.Text = "Enter Password"
        Else
            Me.Text = "Password Protect ECU"
            passwordLabel.Text = "New Password"
        End If
        Me.ActiveControl = passwordBox
    End Sub

    Private Sub frmFormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        enterPasswordFlag = False
    End Sub

    ''' <summary>
    ''' Set mode writes only while online and with the current password accepted
    ''' (passwordValidFlag). The password is padded with spaces to 8 characters, 16 UTF-16 bytes;
    ''' encodeExtraArray applies the stored form. A failed write restores and re-encodes the previous
    ''' bytes.
    ''' </summary>
    Private Sub okButtonClick(sender As Object, e As EventArgs)
        Dim oldPassword() As Byte

        If enterPasswordFlag Then
            passwordText = passwordBox.Text
            Me.DialogResult = DialogResult.OK
            Exit Sub
        End If

        If passwordBox.Text <> confirmBox.Text Then
            frmMain.myMsgBox("The passwords do not match!", myMsgBoxType.Ok)
            Exit Sub
        End If

        If frmGlobal.ecuOnline = False Then
            frmMain.myMsgBox("ECU NOT Online!", myMsgBoxType.Ok)
            Me.DialogResult = DialogResult.Cancel
        ElseIf frmGlobal.passwordValidFlag = False Then
            frmMain.myMsgBox("The ECU password was not entered, so it can't be changed!", myMsgBoxType.Ok)
            Me.DialogResult = DialogResult.Cancel
        Else
            oldPassword = frmGlobal.arrayData.passwordArray
            frmGlobal.arrayData.passwordArray = System.Text.Encoding.Unicode.GetBytes(passwordBox.Text.PadRight(8))
            If frmEthernet.WriteExtraArray(&H27B, &H28A) Then
                If passwordBox.Text = "" Then
                    frmMain.myMsgBox("Password removed." & vbCrLf & "Use Save Settings to ECU to keep the change.", myMsgBoxType.Ok)
                Else
                    frmMain.myMsgBox("Password sent to the ECU." & vbCrLf & "Use Save Settings to ECU to keep it.", myMsgBoxType.Ok)
                End If
                Me.DialogResult = DialogResult.OK
            Else
                frmGlobal.arrayData.passwordArray = oldPassword
                frmEthernet.encodeExtraArray()
                frmMain.myMsgBox("Password NOT written to the ECU!", myMsgBoxType.Critical)
                Me.DialogResult = DialogResult.Cancel
            End If
        End If
    End Sub

End Class
