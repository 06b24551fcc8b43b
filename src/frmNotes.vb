''' <summary>
''' The 64-character note kept in the unit's extra array (bytes 0x1FB to 0x27A, UTF-16).
''' </summary>
Public Class frmNotes
    ''' <summary>
    ''' windowNumber indexes frmGlobal.saveWindow, where this window's open flag, position, size and
    ''' state are kept. The same number, 45, is written to windowWithFocus while the window is
    ''' active.
    ''' </summary>
    Dim windowNumber As Integer
    Dim setupFlag As Boolean
    Dim notesText As TextBox
    Dim saveButton As Button

    Public Sub New()
        ' setupFlag stays True until the constructor finishes, so a handler that checks it does
        ' nothing while the controls are being built.
        setupFlag = True

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 45
        Me.Text = "ECU Notes"
        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        SetupFrame()
        frmMain.myHelp.SetHelpString(Me, CStr(HELP_ID_ECUNotes))

        setupFlag = False
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 45
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user marks the window as closed in saveWindow. A close for any other
        ' reason leaves the stored open flag unchanged.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden. The
        ' same instance and its controls are then reused by the next SetupWindow.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            ' The client size comes from the controls, not from the saved width and height. The
            ' box is 400 wide at x 10, so its right edge is 410, giving a client width of 420.
            Me.ClientSize = New Size(notesText.Right + 10, saveButton.Bottom + 10)
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True

        ' The stored note is padded with spaces to 64 characters.
        notesText.Text = RTrim(frmGlobal.arrayData.infoString)
    End Sub

    Public Sub SaveFormPosition()
        ' Bounds are saved only in the normal state, so a minimized or maximized form never
        ' overwrites the position that SetupWindow restores.
        If (Me.WindowState = FormWindowState.Normal) Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Private Sub SetupFrame()
        notesText = New TextBox
        Me.Controls.Add(notesText)
        With notesText
            ' MaxLength keeps the typed text within the 64 characters that the note area holds.
            .MaxLength = 64
            .Width = 400
            .Location = New Point(10, 10)
        End With

        saveButton = New Button
        Me.Controls.Add(saveButton)
        With saveButton
            .Text = "Save"
            ' The button's right edge lines up with the text box. Its left edge is the box's right
            ' edge minus the button's own default width.
            .Location = New Point(notesText.Right - .Width, notesText.Bottom + 10)
        End With
        AddHandler saveButton.Click, AddressOf saveButtonClick
    End Sub

    ''' <summary>
    ''' WriteExtraArray encodes the whole extra array from arrayData, then sends only the note.
    ''' </summary>
    Private Sub saveButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag Then Exit Sub
        ' The text passes through ConvertToDisplayableString before it replaces the note in
        ' arrayData, which is what WriteExtraArray encodes.
        frmGlobal.arrayData.infoString = frmGlobal.ConvertToDisplayableString(notesText.Text)
        frmEthernet.WriteExtraArray(&H1FB, &H27A)
        frmMain.SetupEcuNotes()
    End Sub

End Class
