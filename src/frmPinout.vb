''' <summary>
''' Connector pinout (window 96). The pinout picture does not ship, so the picture box holds a
''' blank placeholder. The grid lists the input and output names the program currently holds.
''' </summary>
Public Class frmPinout
    ''' <summary>
    ''' windowNumber indexes frmGlobal.saveWindow for this window's stored open flag, position, size
    ''' and state. The same 96 is written to windowWithFocus on activation.
    ''' </summary>
    Dim windowNumber As Integer
    Dim pinoutPicture As PictureBox
    Dim nameGrid As DataGridView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 96
        Me.Text = "Connector Pinout"
        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        frmMain.myHelp.SetHelpString(Me, CStr(HELP_ID_WireDiagram))
        SetupFrame()
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 96
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user clears the stored open flag. Other close reasons keep it as it
        ' was.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        ' When overrideDisposeFlag is set, the close is cancelled and the form is hidden instead.
        ' The picture and grid built in SetupFrame then survive for the next SetupWindow.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The size is fixed at 320 by 520. The names are listed again each time the window is shown.
    ''' </summary>
    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            ' 320 by 520 follows from the layout. The width is 10 + 300 + 10. For the height, the
            ' picture spans 10 to 160 and the grid 170 to 510, plus a 10 margin, giving 520.
            Me.ClientSize = New Point(320, 520)
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True

        Call loadData()
    End Sub

    Public Sub SaveFormPosition()
        ' Only normal-state bounds are saved, so minimizing or maximizing does not replace the
        ' position restored by SetupWindow.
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
        ' A new Bitmap starts fully transparent, so it is cleared to white below to show a blank
        ' white area inside the bordered box.
        Dim placeholder As New Bitmap(300, 150)

        ' Using disposes only the Graphics object. The bitmap itself stays alive as the picture
        ' box's Image.
        Using g As Graphics = Graphics.FromImage(placeholder)
            g.Clear(Color.White)
        End Using

        pinoutPicture = New PictureBox()
        Me.Controls.Add(pinoutPicture)
        With pinoutPicture
            .BorderStyle = BorderStyle.FixedSingle
            .SizeMode = PictureBoxSizeMode.StretchImage
            .Image = placeholder
            .Location = New Point(10, 10)
            .Size = New Size(300, 150)
        End With

        nameGrid = New DataGridView()
        Me.Controls.Add(nameGrid)
        With nameGrid
            ' The grid is display-only: the user cannot edit, add or delete rows, and every row
            ' comes from loadData.
            .ReadOnly = True
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeRows = False
            .RowHeadersVisible = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' Fill makes the two columns share the grid's 300-pixel width instead of sizing to
            ' their contents.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .Columns.Add("signal", "Input/Output")
            .Columns.Add("name", "Name")
            .Location = New Point(10, pinoutPicture.Bottom + 10)
            .Size = New Size(300, 340)
        End With
    End Sub

    ''' <summary>
    ''' One row per name slot: analog channels, digital inputs (switches), digital outputs.
    ''' </summary>
    Public Sub loadData()
        Dim i As Integer

        ' The rows are cleared first, so a repeated showing does not append a second copy of every
        ' name.
        nameGrid.Rows.Clear()
        With frmGlobal.engineData
            ' Each loop runs to UBound, so the row count follows the array sizes in engineData.
            ' Labels count from 1, so index 0 is listed as "Analog Input 1". Trim strips the
            ' padding spaces from the stored names.
            For i = 0 To UBound(.analogChannelName)
                nameGrid.Rows.Add("Analog Input " & CStr(i + 1), Trim(.analogChannelName(i).nameString))
            Next
            For i = 0 To UBound(.digitalInputName)
                nameGrid.Rows.Add("Digital Input " & CStr(i + 1), Trim(.digitalInputName(i).nameString))
            Next
            For i = 0 To UBound(.digitalOutputName)
                nameGrid.Rows.Add("Digital Output " & CStr(i + 1), Trim(.digitalOutputName(i).nameString))
            Next
        End With
    End Sub

End Class
