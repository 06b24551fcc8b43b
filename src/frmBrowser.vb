' Shows a read-only rich text document in a resizable window, jumps to a search term when loading,
' and offers zoom and find-next controls. The constructor flag picks which frmGlobal.saveWindow
' slot the form uses for its saved bounds and open state, 31 or 51. The same number is written to
' frmGlobal.windowWithFocus while the form is active. Callers must call SetupWindow after
' construction; it restores the geometry, shows the form, styles it through setupFrame, lays it
' out and then loads the file.
Imports System.Windows.Forms
Imports System.Drawing

Public Class frmBrowser
    ''' <summary>
    ''' Index into frmGlobal.saveWindow; flags other than 1 or 2 leave it at 0 and keep the designer
    ''' title.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' True while SetupWindow styles the form and loads the file; processZoomTextBox skips reading
    ''' the zoom box while it is set.
    ''' </summary>
    Dim setupFlag As Boolean
    Dim myIndex As Byte
    ''' <summary>
    ''' Normal and highlight colours, kept in fields so processFindText can un-highlight the
    ''' previous match and highlight the next one.
    ''' </summary>
    Dim rtbBackColor As System.Drawing.Color
    Dim rtbForeColor As System.Drawing.Color
    Dim rtbSelectBackColor As System.Drawing.Color
    Dim rtbSelectForeColor As System.Drawing.Color

    Public Sub New(ByVal typeFlag As Byte)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myIndex = typeFlag
        Select Case myIndex
            Case 1
                windowNumber = 31
                Me.Text = "EcuV3 Help"
            Case 2
                windowNumber = 51
                Me.Text = "EcuV3 Wiring Diagram"
        End Select

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Select Case myIndex
            Case 1
                frmGlobal.windowWithFocus = 31
            Case 2
                frmGlobal.windowWithFocus = 51
        End Select
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close marks the slot closed; other close reasons leave the saved open flag
        ' unchanged.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so the
        ' same instance can be shown again through SetupWindow.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow(ByVal fileName As String, ByVal searchStr As String)

        frmGlobal.saveWindow(windowNumber).open = True

        ' Saved bounds are applied only while the form is in the Normal state, before the saved
        ' window state is applied.
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.Width = frmGlobal.saveWindow(windowNumber).width
            Me.Height = frmGlobal.saveWindow(windowNumber).height
        End If

        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState

        Me.Visible = True

        setupFlag = True
        setupFrame()

        ' Must follow setupFrame, which places rtb at x=30 below the toolstrip; MoveForm sizes it
        ' to fill the rest.
        MoveForm()
        loadFile(fileName, searchStr)
        setupFlag = False

    End Sub

    Public Sub SaveFormPosition()
        ' Only Normal-state bounds are stored, so a maximized or minimized size never replaces the
        ' restore bounds.
        If (Me.WindowState = FormWindowState.Normal) Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub MoveForm()
        ' For example, a client area of 800x600 with a 25-pixel toolstrip gives rtb 770x575.
        rtb.Width = ClientSize.Width - 30
        rtb.Height = ClientSize.Height - ToolStrip1.Height
    End Sub

    Private Sub frmBrowser_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        MoveForm()
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Public Sub loadFile(ByVal fileName As String, ByVal searchStr As String)
        Try
            ' A load failure only shows a message; the search below still runs on whatever text
            ' the box holds.
            rtb.LoadFile(fileName)
        Catch ex As Exception
            frmMain.myMsgBox("Can't load Help File!" & vbCrLf & vbCrLf & ex.Message, myMsgBoxType.Ok, False)
        End Try

        ' The caret is reset so Find scans from the start; Find selects the case-sensitive match,
        ' and zeroing the length leaves the caret at the match without a highlight.
        rtb.SelectionLength = 0
        rtb.SelectionStart = 0
        Dim index As Integer = rtb.Find(searchStr, RichTextBoxFinds.MatchCase)
        rtb.SelectionLength = 0
        If index <> -1 Then
            rtb.ScrollToCaret()
        End If
        ' Replaces the title set in the constructor with the search term, e.g. "(Wiring)".
        Me.Text = "(" & searchStr & ")"
    End Sub

    Private Sub zoomMinusButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles zoomMinusButton.Click
        Try
            ' Each click divides the zoom by 1.1, so 100% becomes "91%". A value the control
            ' rejects is swallowed and leaves the zoom as it was.
            rtb.ZoomFactor = rtb.ZoomFactor / 1.1
        Catch ex As ArgumentOutOfRangeException
        End Try
        ZoomTextBox.Text = (rtb.ZoomFactor * 100).ToString("F0") & "%"
    End Sub

    Private Sub zoomPlusButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles zoomPlusButton.Click
        ' Each click multiplies the zoom by 1.1, so 100% shows "110%".
        rtb.ZoomFactor = rtb.ZoomFactor * 1.1
        ZoomTextBox.Text = (rtb.ZoomFactor * 100).ToString("F0") & "%"
    End Sub

    Private Sub setupFrame()
        rtb.Location = New Point(30, ToolStrip1.Bottom)
        zoomMinusButton.Text = "Click to decrease magnification of the entire page"
        zoomPlusButton.Text = "Click to increase magnification of the entire page"

        rtbBackColor = Color.White
        rtbForeColor = Color.Black
        rtbSelectBackColor = SystemColors.Highlight
        rtbSelectForeColor = Color.White
        Me.BackColor = rtbBackColor
        Me.ForeColor = rtbForeColor
        rtb.BackColor = rtbBackColor
        rtb.ForeColor = rtbForeColor
        rtb.SelectionColor = rtbSelectForeColor
        rtb.SelectionBackColor = rtbSelectBackColor
        ZoomTextBox.Text = "100%"
        rtb.ZoomFactor = 1.0
        FindTextBox.Text = "Find"
        rtb.ReadOnly = True
    End Sub

    Private Sub ZoomTextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ZoomTextBox.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Suppressing the key stops Enter from reaching the text box after the zoom is
            ' applied.
            e.SuppressKeyPress = True
            processZoomTextBox()
        End If
    End Sub

    Private Sub processZoomTextBox()
        Dim fValue As Single
        If setupFlag = False Then
            Try
                ' "150%" becomes "150 ", which the implicit conversion turns into 150, giving a
                ' zoom of 1.5. Text that is not a number falls back to the current zoom.
                Dim textString = ZoomTextBox.Text
                textString = Replace(textString, "%", " ")
                fValue = textString
            Catch
                fValue = rtb.ZoomFactor * 100
            End Try
        End If
        Try
            rtb.ZoomFactor = fValue / 100
        Catch ex As ArgumentOutOfRangeException
        End Try
        ' Redisplays the zoom the control actually holds, so rejected input snaps back to the real
        ' value.
        ZoomTextBox.Text = (rtb.ZoomFactor * 100).ToString("F0") & "%"
    End Sub

    Private Sub FindTextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles FindTextBox.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            processFindText(FindTextBox.Text)
        End If
    End Sub

    Private Sub processFindText(ByVal textToFind As String)

        Dim temp() As String = rtb.Lines

        ' Repaints the current match in normal colours before searching for the next one.
        rtb.SelectionColor = rtbForeColor
        rtb.SelectionBackColor = rtbBackColor

        ' Searching starts just past the current match, so repeated Enter presses step through the
        ' occurrences without regard to case.
        Dim elementNumber As Integer = rtb.Find(textToFind, rtb.SelectionStart + rtb.SelectionLength, RichTextBoxFinds.None)

        If elementNumber = -1 Then
            ' Wraps around once: if nothing is found after the caret and the caret is not already
            ' at 0, the search restarts from the top.
            If rtb.SelectionStart <> 0 Then
                rtb.SelectionStart = 0
                rtb.SelectionLength = 0
                elementNumber = rtb.Find(textToFind, rtb.SelectionStart + rtb.SelectionLength, RichTextBoxFinds.None)
            End If
        End If

        If elementNumber <> -1 Then
            rtb.ScrollToCaret()
        End If

        ' Highlights whatever is now selected: the new match, or the unchanged selection when
        ' nothing was found.
        rtb.SelectionColor = rtbSelectForeColor
        rtb.SelectionBackColor = rtbSelectBackColor

    End Sub

End Class
