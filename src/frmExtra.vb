''' <summary>
''' Engineering words. Rows 0 to 7 are the unsigned words, rows 8 to 15 the signed ones: the text
''' box edits UIextraS / SIextraS, the label beside it shows the live UIextraD / SIextraD.
''' </summary>
Public Class frmExtra
    ''' <summary>
    ''' Window 55 is this form's slot in frmGlobal.saveWindow, and the same number is written to
    ''' windowWithFocus on activation.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' While True, setTextLostFocus returns at once, so filling the boxes from engineData does not
    ''' write anything to the ecu.
    ''' </summary>
    Dim setupFlag As Boolean
    Dim headLabel(1) As Label
    Dim nameLabel(15) As Label
    Dim setText(15) As MyTextBox
    Dim liveLabel(15) As Label

    Public Sub New()
        setupFlag = True

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 55
        Me.Text = "Extra"
        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        SetupFrame()

        ' Cleared only after SetupFrame has built every control, so edits count from here on.
        setupFlag = False
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 55
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user marks the window as not open. Other close reasons keep the
        ' saved open flag as it was.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        ' With overrideDisposeFlag set, the close is cancelled and the form is hidden, so the same
        ' instance and its controls are kept.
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
            ' The size comes from the bottom-right control, the last live label, plus a 10 px
            ' margin, and is only applied in the Normal state.
            Me.ClientSize = New Size(liveLabel(15).Right + 10, liveLabel(15).Bottom + 10)
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True

        ' loadData fills the set boxes from engineData first, then updateData fills the live
        ' labels.
        Call loadData()
        Call updateData()
    End Sub

    Public Sub SaveFormPosition()
        ' Only the Normal state is stored, so a maximised or minimised window does not overwrite
        ' the saved geometry.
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
        Dim y As Integer

        For i = 0 To 1
            headLabel(i) = New Label
            Me.Controls.Add(headLabel(i))
            With headLabel(i)
                .AutoSize = False
                .Size = New Size(60, 15)
                .TextAlign = ContentAlignment.MiddleCenter
                .Location = New Point(50 + i * 70, 10)
            End With
        Next
        headLabel(0).Text = "Set"
        headLabel(1).Text = "Live"

        y = headLabel(0).Bottom + 5
        For i = 0 To 15
            nameLabel(i) = New Label
            Me.Controls.Add(nameLabel(i))
            With nameLabel(i)
                .AutoSize = True
                If i < 8 Then
                    .Text = "UI " & i.ToString
                Else
                    .Text = "SI " & (i - 8).ToString
                End If
                ' LabelToTextBoxOffset moves each name label down so it lines up with its text box
                ' on the same row.
                .Location = New Point(10, y + LabelToTextBoxOffset)
            End With

            setText(i) = New MyTextBox
            Me.Controls.Add(setText(i))
            With setText(i)
                ' The row index 0 to 15 is read back by setTextLostFocus to pick the engineData
                ' word.
                .Tag = i
                .Width = 60
                .TextAlign = HorizontalAlignment.Center
                .myFormat = "F0"
                If i < 8 Then
                    ' These are the full UShort and Short ranges that setTextLostFocus converts
                    ' the value to.
                    .myMinValue = 0
                    .myMaxValue = 65535
                Else
                    .myMinValue = -32768
                    .myMaxValue = 32767
                End If
                .Location = New Point(50, y)
            End With
            AddHandler setText(i).LostFocus, AddressOf setTextLostFocus

            liveLabel(i) = New Label
            Me.Controls.Add(liveLabel(i))
            With liveLabel(i)
                .AutoSize = False
                .BorderStyle = BorderStyle.Fixed3D
                .TextAlign = ContentAlignment.MiddleCenter
                .Size = New Size(60, setText(i).Height)
                .Location = New Point(120, y)
            End With

            ' Rows are 2 px apart, and an extra 8 px after row 7 splits the UI group from the SI
            ' group.
            y = setText(i).Bottom + 2
            If i = 7 Then y = y + 8
        Next
    End Sub

    Private Sub loadData()
        ' The previous flag is restored rather than forced to False, so a call made while the flag
        ' is already True leaves it True.
        Dim tempFlag = setupFlag
        setupFlag = True
        For i = 0 To 15
            With setText(i)
                If i < 8 Then
                    .myValue = frmGlobal.engineData.UIextraS(i)
                Else
                    .myValue = frmGlobal.engineData.SIextraS(i - 8)
                End If
                .Text = .myValue.ToString(.myFormat)
            End With
        Next
        setupFlag = tempFlag
    End Sub

    ''' <summary>
    ''' Runs every 0.5 s from frmMain.updateWindows while the window is visible.
    ''' </summary>
    Public Sub updateData()
        If frmGlobal.ecuOnline Then
            ' The read refreshes realTimeData before the labels use it. When offline, every label
            ' shows "--".
            frmEthernet.ReadExtraData()
            For i = 0 To 7
                liveLabel(i).Text = frmGlobal.realTimeData.UIextraD(i).ToString
                ' One pass fills both groups: row i from UIextraD(i) and row i + 8 from
                ' SIextraD(i).
                liveLabel(i + 8).Text = frmGlobal.realTimeData.SIextraD(i).ToString
            Next
        Else
            For i = 0 To 15
                liveLabel(i).Text = "--"
            Next
        End If
    End Sub

    Private Sub setTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer
        If setupFlag Then Exit Sub

        index = CInt(CType(sender, MyTextBox).Tag)
        With frmGlobal.engineData
            If index < 8 Then
                ' An unchanged value exits without a write, so moving through the boxes sends
                ' nothing. Example: stored 1200 and box 1200 gives no WriteExtra.
                If .UIextraS(index) = CUShort(setText(index).myValue) Then Exit Sub
                .UIextraS(index) = CUShort(setText(index).myValue)
            Else
                If .SIextraS(index - 8) = CShort(setText(index).myValue) Then Exit Sub
                ' Rows 8 to 15 map to SIextraS 0 to 7. Row 10, for example, writes SIextraS(2).
                .SIextraS(index - 8) = CShort(setText(index).myValue)
            End If
        End With
        ' Runs only after engineData holds the new value, so the write sends the edited word.
        frmEthernet.WriteExtra()
    End Sub

End Class
