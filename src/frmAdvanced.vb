' Shows a small window where the user picks a color for each enabled data line and for two
' cursors, and writes each choice straight into the shared frmGlobal arrays. The constructor
' builds the controls in setupWindow and then positions them in moveForm. That order is required,
' because moveForm reads label widths and button heights that setupWindow sets. Every control
' stores its array index in Tag, so one click handler serves all buttons, and cursor buttons add
' 100 to keep their index apart from line indices. The rescale and limits checkboxes are created
' and wired to the global flags but are always left hidden.
Option Explicit On

Imports fenvoTec.frmGlobal 'for global variables
Public Class frmAdvanced
    Inherits System.Windows.Forms.Form

    Dim titleLabel(2) As Label
	''' <summary>
	''' Bounds of 32 give 33 controls, indices 0 to 32, so lineRescaleFlag, lineShowLimitsFlag,
	''' lineColor and dataAcqData.y must each hold at least 33 entries.
	''' </summary>
	Dim nameCheck(32) As CheckBox
	Dim colorButton(32) As Button
	Dim limitsCheck(32) As CheckBox
    Dim cursorLabel(1) As Label
    Dim cursorButton(1) As Button

    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Debug.Print("frmadv: New")
        InitializeComponent()
        ' This client size is only temporary, because moveForm sets the final size from the number
        ' of visible rows.
        Me.Text = "Line Colors"
        Me.ClientSize = New System.Drawing.Point(250, 100)

        setupWindow()
        moveForm()

    End Sub
    Private Sub setupWindow()
        Dim m_colorW As Integer = 100
        Dim m_nameW As Integer = 60
        Dim m_limitsW As Integer = 60
        'set controls
        Dim t As Integer
        For t = 0 To UBound(titleLabel)
            titleLabel(t) = New Label
            Me.Controls.Add(titleLabel(t))
            With titleLabel(t)
                .AutoSize = False
                .TextAlign = ContentAlignment.MiddleCenter
            End With
        Next

        titleLabel(0).Text = "Line" & vbCrLf & "Color"
        titleLabel(0).Width = 100
        titleLabel(0).Height = 60

        titleLabel(1).Text = "Auto" & vbCrLf & "Rescale"
        titleLabel(1).Width = 60
        titleLabel(1).Height = 60

        titleLabel(2).Text = "Show" & vbCrLf & " Limits" & vbCrLf & " (dotted)"
        titleLabel(2).Width = 60
        titleLabel(2).Height = 60
        titleLabel(2).Visible = False
        titleLabel(1).Visible = False
        titleLabel(0).Visible = False


        ' This replaces the width of 100 set above, so both the line buttons and the cursor
        ' buttons are 120 pixels wide.
        m_colorW = 120
        For t = 0 To UBound(nameCheck)
            nameCheck(t) = New CheckBox()
            Me.Controls.Add(nameCheck(t))
            With nameCheck(t)
                .Width = m_nameW
                .Text = ""
                ' Each checkbox starts from the current global flag, and its handler keeps the
                ' flag in step after that.
                .Checked = lineRescaleFlag(t)
                .Tag = t
                AddHandler nameCheck(t).CheckedChanged, AddressOf nameCheck_CheckChanged
                .Visible = False
            End With
        Next

        For t = 0 To UBound(limitsCheck)
            limitsCheck(t) = New CheckBox()
            Me.Controls.Add(limitsCheck(t))
            With limitsCheck(t)
                .Width = m_limitsW
                .Text = ""
                .Checked = lineShowLimitsFlag(t)
                .Tag = t
                AddHandler limitsCheck(t).CheckedChanged, AddressOf limitsCheck_CheckChanged
                .Visible = False
            End With
        Next

        For t = 0 To UBound(colorButton)
            colorButton(t) = New Button()
            Me.Controls.Add(colorButton(t))
            With colorButton(t)
                .Text = dataAcqData.y(t).text
                .Width = m_colorW
                .BackColor = lineColor(t)
                .Tag = t
                AddHandler colorButton(t).Click, AddressOf colorButtonClick
            End With
        Next
        With cursorButton
            Dim cur As Integer
            For cur = 0 To UBound(cursorButton)
                cursorButton(cur) = New Button
                Me.Controls.Add(cursorButton(cur))

                With cursorButton(cur)
                    .Width = m_colorW
                    ' An offset of 100 lets colorButtonClick tell cursors from lines. For example,
                    ' Cursor B gets tag 101, which maps back to index 1.
                    .Tag = cur + 100
                    AddHandler cursorButton(cur).Click, AddressOf colorButtonClick
                End With
            Next
        End With
        cursorButton(0).Text = "Cursor A"
        cursorButton(1).Text = "Cursor B"
		cursorButton(0).BackColor = frmGlobal.cursorColor(0)
		cursorButton(1).BackColor = frmGlobal.cursorColor(1)
		Debug.Print("frmAdv: SetupWindow " & frmGlobal.cursorColor(0).ToString)

    End Sub
    Private Sub moveForm()
        Dim colorButtonH As Integer
        Dim margin As Integer

        ' This centers a checkbox under its 60-wide title: 60 / 2 - 5 = 25 pixels from the label's
        ' left edge.
        Dim nameWH As Integer = CInt(titleLabel(1).Width / 2 - 5)
        Dim limitsWH As Integer = CInt(titleLabel(2).Width / 2 - 5)

        titleLabel(0).Location = New Point(10, 10)
        titleLabel(1).Location = New Point(titleLabel(0).Right + 10, 10)
        titleLabel(2).Location = New Point(titleLabel(1).Right + 10, 10)

        Dim t, ofs As Integer
        Dim visible As Boolean
        ' The row pitch is a button's height plus a 5-pixel gap. With the default button height of
        ' 23, each row is 28 pixels.
        colorButtonH = colorButton(0).Height + 5

        cursorButton(0).Location = New Point(10, 5)
        cursorButton(1).Location = New Point(10, cursorButton(0).Bottom + 5)

        ofs = 0

        For t = 0 To UBound(colorButton)
            ' The first line row starts below the two cursor rows plus 5 pixels. With a 28-pixel
            ' pitch, that is 28 * 2 + 5 = 61.
            margin = colorButtonH * 2 + 5
            visible = False

            ' Only enabled lines are placed and advance ofs, so the visible buttons stack without
            ' gaps. Disabled buttons keep their default location and are hidden.
            If dataAcqData.y(t).enable Then 'only display graphed items
                colorButton(t).Location = New Point(titleLabel(0).Left, margin + colorButtonH * ofs)
                nameCheck(t).Location = New Point(titleLabel(1).Left + nameWH, colorButton(t).Top - 4)
                limitsCheck(t).Location = New Point(titleLabel(2).Left + nameWH, nameCheck(t).Top)
                visible = True
                ofs = ofs + 1
            End If

            colorButton(t).Visible = visible
            nameCheck(t).Visible = False
            limitsCheck(t).Visible = False

        Next

        ' The height ends just below the last visible row. With 3 enabled lines: 61 + 28 * 3 + 5 =
        ' 150. The width of 140 fits the 120-wide buttons at x = 10.
        Me.ClientSize = New System.Drawing.Point(140, margin + colorButtonH * ofs + 5)
    End Sub
    ''' <summary>
    ''' On cancel this returns the color it was given, so callers can always assign the result
    ''' without changing anything.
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
        index = CType(CType(sender, Button).Tag, Integer)
        ' Tags of 100 or more come only from cursor buttons. Subtracting 100 gives the index into
        ' cursorButton and cursorColor.
        If index >= 100 Then
            index = index - 100
            cursorButton(index).BackColor = pickColor(cursorButton(index).BackColor)
            frmGlobal.cursorColor(index) = cursorButton(index).BackColor
        Else
            ' The button's new color is stored into lineColor at the same index, which is what
            ' other code reads for drawing.
            colorButton(index).BackColor = pickColor(colorButton(index).BackColor)
			frmGlobal.lineColor(index) = colorButton(index).BackColor
        End If


    End Sub
    Private Sub frmAdvanced_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
    End Sub
    Private Sub nameCheck_CheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer
        index = CType(CType(sender, CheckBox).Tag, Integer)
        ' The sender's Tag selects the flag slot, so each checkbox updates only its own line.
        lineRescaleFlag(index) = nameCheck(index).Checked

    End Sub
    Private Sub limitsCheck_CheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer
        index = CType(CType(sender, CheckBox).Tag, Integer)
        lineShowLimitsFlag(index) = limitsCheck(index).Checked

    End Sub
    Private Sub frmAdvanced_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        Debug.Print(Me.ClientSize.ToString) ' If using automin, then get size here and set to scale0
    End Sub

    Private Sub frmAdvanced_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' me.show in parent module
    End Sub
End Class
