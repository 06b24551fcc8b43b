''' <summary>
''' Which codes of infoLightArray light the info light. Bit i of engineData.infoLightEnable enables
''' code i (the INFO_LIGHT_* constants are these bit numbers); the byte is in the setup block.
''' </summary>
Public Class frmLight
    ''' <summary>
    ''' Index of this form's slot in frmGlobal.saveWindow; the same number 12 is set in
    ''' windowWithFocus and opens this form in SetupAllWindows.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' While True, checkbox changes are ignored, so filling the boxes from engineData does not
    ''' write the setup block back to the unit.
    ''' </summary>
    Dim setupFlag As Boolean
    Dim frame As MyFrameBox
    Dim codeCheckBox(4) As CheckBox

    Public Sub New()
        ' Set before InitializeComponent so no CheckedChanged raised during construction triggers
        ' a write.
        setupFlag = True

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 12
        Me.Text = "Info Light Config"
        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        SetupFrame()
        frmMain.myHelp.SetHelpString(Me, CStr(HELP_ID_InfoLightConfig))

        setupFlag = False
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 12
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user clears the open flag; a form closed along with the main form
        ' stays marked open and reopens at the next start.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        ' With the override set, the close is cancelled and the form only hidden, so the same
        ' instance can be shown again through SetupWindow.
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
            ' Fits the client area to the frame plus a 10-pixel margin.
            Me.ClientSize = New Size(frame.Right + 10, frame.Bottom + 10)
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True

        Call loadData()
    End Sub

    Public Sub SaveFormPosition()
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
        frame = New MyFrameBox
        Me.Controls.Add(frame)
        frame.Text = "Light the Info Light on "

        ' Five boxes, indexes 0 to 4, one per enable bit, so infoLightArray needs at least five
        ' entries.
        For i = 0 To UBound(codeCheckBox)
            codeCheckBox(i) = New CheckBox
            frame.Controls.Add(codeCheckBox(i))
            With codeCheckBox(i)
                .AutoSize = True
                .Text = frmGlobal.infoLightArray(i)
                .Location = New Point(10, 20 + i * 25)
            End With
            AddHandler codeCheckBox(i).CheckedChanged, AddressOf codeCheckBoxCheckedChanged
        Next

        frame.Location = New Point(10, 10)
        ' Height comes from the last box, which sits at y = 20 + 4 × 25 = 120 inside the frame.
        frame.Size = New Size(codeCheckBox.Max(Function(c) c.Right) + 10, codeCheckBox(4).Bottom + 10)
    End Sub

    Private Sub loadData()
        ' Restores the previous flag value rather than clearing it, so a call made during
        ' construction stays suppressed.
        Dim tempFlag = setupFlag
        setupFlag = True
        For i = 0 To UBound(codeCheckBox)
            ' For example, infoLightEnable &H05 checks boxes 0 and 2.
            codeCheckBox(i).Checked = ((frmGlobal.engineData.infoLightEnable And (1 << i)) <> 0)
        Next
        setupFlag = tempFlag
    End Sub

    Private Sub codeCheckBoxCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim value As Byte = 0
        If setupFlag Then Exit Sub

        For i = 0 To UBound(codeCheckBox)
            ' Rebuilt from every box, not only the sender; boxes 0 and 2 checked give &H05.
            If codeCheckBox(i).Checked Then value = value Or CByte(1 << i)
        Next
        ' Bits 5 to 7 are kept as read from the unit.
        value = value Or (frmGlobal.engineData.infoLightEnable And CByte(&HE0))
        ' For example, bits 0 and 2 with a stored &H80 give &H85; the block is written only when
        ' this differs from the stored byte.
        If frmGlobal.engineData.infoLightEnable <> value Then
            frmGlobal.engineData.infoLightEnable = value
            frmEthernet.WriteSetupBlock()
        End If
    End Sub

End Class
