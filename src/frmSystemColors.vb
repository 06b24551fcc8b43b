''' <summary>
''' Colours of the ignition windows: buttons 0 to 3 are IgnitionArrayMarkerColor(0..3), 4 the
''' tracer and 5 the window background. The colours are kept in the config file only; nothing is
''' written to the unit.
''' </summary>
Public Class frmSystemColors
    ''' <summary>
    ''' Index into frmGlobal.saveWindow. The same number, 20, is written to windowWithFocus when the
    ''' form is activated.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' True only while the constructor runs. The click handlers return at once while it is set, so
    ''' building the controls cannot open a colour dialog.
    ''' </summary>
    Dim setupFlag As Boolean
    ''' <summary>
    ''' Six elements, 0 to 5, matching the button numbering in the class summary.
    ''' </summary>
    Dim colorButton(5) As Button
    Dim resetButton As Button

    Public Sub New()
        setupFlag = True

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 20
        Me.Text = "System Colors"
        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        SetupFrame()
        frmMain.myHelp.SetHelpString(Me, CStr(HELP_ID_SystemColors))

        setupFlag = False
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 20
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Only a user close clears the saved open flag; other close reasons leave it unchanged. The
    ''' window state is saved in every case. With overrideDisposeFlag set, the close is cancelled
    ''' and the form is only hidden, so the same instance can be shown again by SetupWindow.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Restores the saved position, but not the saved width and height. The client area is fitted
    ''' to the buttons instead: the reset button's right edge of 190 and bottom of 290, plus 10,
    ''' give 200 by 300.
    ''' </summary>
    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New Size(resetButton.Right + 10, resetButton.Bottom + 10)
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True

        Call loadData()
    End Sub

    Public Sub SaveFormPosition()
        ' Bounds are recorded only in the Normal state, so a minimized or maximized form does not
        ' overwrite the restore position.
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
        For i = 0 To 5
            colorButton(i) = New Button
            Me.Controls.Add(colorButton(i))
            With colorButton(i)
                ' Holds the index that colorButtonClick reads back to choose which global colour
                ' to change.
                .Tag = i
                .Size = New Size(180, 30)
                ' Buttons are 40 pixels apart. Button 5 sits at y 210 with its bottom at 240, so
                ' the reset button goes at 260.
                .Location = New Point(10, 10 + i * 40)
                If i < 4 Then .Text = "Ignition Marker #" & (i + 1).ToString
            End With
            AddHandler colorButton(i).Click, AddressOf colorButtonClick
        Next
        colorButton(4).Text = "Ignition Tracer"
        colorButton(5).Text = "Ignition Background"

        resetButton = New Button
        Me.Controls.Add(resetButton)
        With resetButton
            .Text = "Reset Colors"
            .Size = New Size(180, 30)
            .Location = New Point(10, colorButton(5).Bottom + 20)
        End With
        AddHandler resetButton.Click, AddressOf resetButtonClick
    End Sub

    Private Sub loadData()
        For i = 0 To 3
            colorButton(i).BackColor = frmGlobal.IgnitionArrayMarkerColor(i)
        Next
        colorButton(4).BackColor = frmGlobal.IgnitionTracerColor
        colorButton(5).BackColor = frmGlobal.IgnitionFormsBackGroundColor
    End Sub

    ''' <summary>
    ''' A cancelled dialog returns the input colour. The caller therefore sees a cancel as no
    ''' change.
    ''' </summary>
    Private Function pickColor(ByVal inColor As Color) As Color
        Dim c As New ColorDialog()
        c.Color = inColor
        If c.ShowDialog = Windows.Forms.DialogResult.OK Then
            pickColor = c.Color
        Else
            pickColor = inColor
        End If
    End Function

    Private Sub colorButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim newColor As Color
        If setupFlag Then Exit Sub

        index = CInt(CType(sender, Button).Tag)
        newColor = pickColor(colorButton(index).BackColor)
        ' An unchanged or cancelled pick leaves the globals untouched and skips the redraw of the
        ' other windows.
        If newColor = colorButton(index).BackColor Then Exit Sub

        Select Case index
            Case 0 To 3
                frmGlobal.IgnitionArrayMarkerColor(index) = newColor
            Case 4
                frmGlobal.IgnitionTracerColor = newColor
            Case 5
                frmGlobal.IgnitionFormsBackGroundColor = newColor
        End Select
        updateColors()
    End Sub

    Private Sub resetButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag Then Exit Sub
        ' Restores the colours to their defaults through frmGlobal, then takes the same redraw
        ' path as a single colour change.
        frmGlobal.ResetSystemColors()
        updateColors()
    End Sub

    ''' <summary>
    ''' Grid cells hold marker colours, which the encoded extra array keeps as marker indexes, so
    ''' decoding it again gives the cells the new colours before the windows are redrawn.
    ''' </summary>
    Private Sub updateColors()
        loadData()
        frmEthernet.decodeExtraArray()
        ' SetupWindow, not LoadData: the grid takes its tracer colour only there.
        If frmMain.frmIgnitionGrid.Visible Then frmMain.frmIgnitionGrid.SetupWindow()
        ' Only visible comp windows are recoloured and have their enables set again; hidden ones
        ' are skipped.
        For i = 0 To UBound(frmMain.frmCompArray)
            If frmMain.frmCompArray(i).Visible Then
                frmMain.frmCompArray(i).setupColors()
                frmMain.frmCompArray(i).setupEnables()
            End If
        Next
        frmMain.SetupMarkers(2)
    End Sub

End Class
