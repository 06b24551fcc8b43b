' Provides a small window for choosing the CAN bus speed from frmGlobal.canBusRateArray. The
' chosen combo index is stored as frmGlobal.engineData.canBusRate, and a real user change pushes
' it out through frmEthernet.WriteSetupBlock. setupFlag masks the change handler while code sets
' the selection, both during construction and in loadData. The form uses saveWindow slot 78 for
' its position and open state, and focus id 78.
Imports System.Windows.Forms
Imports System.Drawing

Public Class frmCanBus
    Dim windowNumber As Integer
    Dim setupFlag As Boolean
    Dim rateLabel As Label
    Dim rateCombo As MyComboBox

    Public Sub New()
        ' Raised before InitializeComponent and SetupFrame so that selecting the initial index
        ' does not trigger a setup write.
        setupFlag = True

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 78
        Me.Text = "CAN Bus Setup"
        SetupFrame()

        setupFlag = False
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 78
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        ' As with the other forms, overrideDisposeFlag turns the close into a hide so the instance
        ' can be reused.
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
            ' Only the saved position is restored; the client area is always set to 300x220.
            Me.ClientSize = New Point(300, 220)
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True

        Call moveForm()
        ' Re-syncs the combo with engineData each time the window is shown.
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
        Debug.Print(Me.ClientSize.ToString)
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Private Sub SetupFrame()
        rateLabel = New Label()
        Me.Controls.Add(rateLabel)
        With rateLabel
            .AutoSize = True
            .Text = "Bus Speed"
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        End With

        rateCombo = New MyComboBox()
        Me.Controls.Add(rateCombo)
        With rateCombo
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            ' Combo item i is array element i, so canBusRate holds an index into canBusRateArray
            ' rather than a speed.
            For i = 0 To UBound(frmGlobal.canBusRateArray)
                .Items.Add(frmGlobal.canBusRateArray(i))
            Next
            ' The handler is attached before loadData runs, which is why loadData has to mask it.
            AddHandler .SelectedIndexChanged, AddressOf rateComboSelectedIndexChanged
        End With
        loadData()
    End Sub

    Public Sub loadData()
        ' Saves and restores the caller's flag, so a call from SetupFrame stays masked and a later
        ' call from SetupWindow unmasks the handler again afterwards.
        Dim tempFlag = setupFlag
        setupFlag = True
        ' An index past the list falls back to item 0; for example, a stored 9 with five items
        ' selects index 0 without changing engineData.
        If frmGlobal.engineData.canBusRate < rateCombo.Items.Count Then
            rateCombo.SelectedIndex = frmGlobal.engineData.canBusRate
        Else
            rateCombo.SelectedIndex = 0
        End If
        setupFlag = tempFlag
    End Sub

    Private Sub moveForm()
        rateLabel.Location = New Point(10, 15)
        ' The combo sits 10 pixels right of the label and 3 pixels above its top.
        rateCombo.Location = New Point(rateLabel.Right + 10, rateLabel.Top - 3)
    End Sub

    Private Sub rateComboSelectedIndexChanged(sender As Object, e As EventArgs)
        If setupFlag = False Then
            ' Writes only when the index really differs from the stored rate, so re-selecting the
            ' same speed sends nothing.
            If frmGlobal.engineData.canBusRate <> rateCombo.SelectedIndex Then
                frmGlobal.engineData.canBusRate = rateCombo.SelectedIndex
                Call frmEthernet.WriteSetupBlock()
            End If
        End If
    End Sub

End Class
