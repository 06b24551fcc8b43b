' Custom WinForms controls. A group box paints its own frame in a chosen color. Two tool strip
' hosts pass a hosted button's click and a hosted check box's changes on to the host item. Three
' text boxes filter keystrokes and turn Enter into a Tab so focus moves on. MyTextBox keeps a
' stored Single that is clamped to its min and max range and reformatted only when the box loses
' focus; Escape puts that stored value back into the text.
Imports System.ComponentModel
Imports System.Globalization
Public Class MyFrameBox
    Inherits GroupBox

    Public Sub New()

    End Sub

    Dim _borderColor As Color = Color.Black

    Public Property BorderColor As Color
        Set(value As Color)
            _borderColor = value
        End Set
        Get
            Return _borderColor
        End Get
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)

        Dim tSize As SizeF
        Dim borderRect As Rectangle
        Dim cutRect As Rectangle
        Dim borderPen As Pen

        ' The caption's height places the frame's top edge through the middle of the caption line,
        ' and its width sizes the gap. For example, a height of 14 moves the top down 7 and
        ' shrinks the height by 8.
        tSize = e.Graphics.MeasureString(Me.Text, Me.Font)

        borderRect = Me.ClientRectangle
        borderRect.Y = CInt(borderRect.Y + (tSize.Height / 2))
        borderRect.Height = CInt(borderRect.Height - (tSize.Height / 2) - 1)
        ' DrawRectangle covers width+1 by height+1 pixels, so the -1 here and on the height keeps
        ' the right and bottom edges inside the client area.
        borderRect.Width = borderRect.Width - 1

        ' A new pen is made on every paint and disposed right after drawing.
        borderPen = New Pen(_borderColor)
        borderPen.Alignment = Drawing2D.PenAlignment.Inset
        borderPen.LineJoin = Drawing2D.LineJoin.Round
        e.Graphics.DrawRectangle(borderPen, borderRect)
        borderPen.Dispose()

        ' The strip starts 6 pixels in and is 4 pixels wider than the caption. It is filled with
        ' the back color after the border is drawn so the line under the caption is erased before
        ' the text goes on top.
        cutRect = Me.ClientRectangle
        cutRect.X = cutRect.X + 6
        cutRect.Width = CInt(tSize.Width + 4)
        cutRect.Height = CInt(tSize.Height)
        Using backBrush As New SolidBrush(Me.BackColor)
            e.Graphics.FillRectangle(backBrush, cutRect)
        End Using

        Using foreBrush As New SolidBrush(Me.ForeColor)
            e.Graphics.DrawString(Me.Text, Me.Font, foreBrush, cutRect)
        End Using

    End Sub

End Class
Public Class MyToolStripButton
    Inherits ToolStripControlHost

    ''' <summary>
    ''' Raised when the button is clicked. Mono's host does not pass the button's Click on.
    ''' </summary>
    Public Shadows Event Click As EventHandler

    Public Sub New()
        MyBase.New(New Button)
        ' The event is raised with the host item as sender, not the inner button.
        AddHandler Control.Click, Sub(sender, e) RaiseEvent Click(Me, e)
    End Sub

End Class

''' <summary>
''' A check box on a tool strip. CheckedChanged is raised for every change of Checked, the ones
''' made by code included.
''' </summary>
Public Class MyToolStripCheckBox
    Inherits ToolStripControlHost

    Public Event CheckedChanged As EventHandler

    Public Sub New()
        MyBase.New(New CheckBox)
        ' The handler sits on the hosted check box, so changes made by users and by the Checked
        ' setter both reach CheckBoxCheckedChanged.
        AddHandler CType(Control, CheckBox).CheckedChanged, AddressOf CheckBoxCheckedChanged
    End Sub

    Public Property Checked As Boolean
        Get
            Return CType(Control, CheckBox).Checked
        End Get
        Set(value As Boolean)
            CType(Control, CheckBox).Checked = value
        End Set
    End Property

    Private Sub CheckBoxCheckedChanged(sender As Object, e As EventArgs)
        RaiseEvent CheckedChanged(Me, e)
    End Sub

End Class

Public Class MyToolStripTextBox
    Inherits ToolStripTextBox

    Public Sub New()

        TextBoxTextAlign = HorizontalAlignment.Center
        ' Mono's tool strip leaves the hosted box 1 pixel wide; it keeps the item's size instead.
        AutoSize = False

    End Sub

    Protected Overrides Sub OnBoundsChanged()
        MyBase.OnBoundsChanged()
        ' With AutoSize off, the hosted box is resized to the item's width on every bounds change.
        TextBox.Width = Width
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)


        Dim SpaceOK As Boolean
        'Allow only numbers, decimals and comas
        Dim nfi As NumberFormatInfo = System.Globalization.CultureInfo.CurrentCulture.NumberFormat

        Dim decSeparator As String = nfi.NumberDecimalSeparator
        Dim groupSeparator As String = nfi.NumberGroupSeparator
        Dim negativeSign As String = nfi.NegativeSign


        Dim keyInput As String = e.KeyChar.ToString()
        SpaceOK = True

        ' Separators come from the current culture. In a culture whose decimal separator is a
        ' comma, ',' is accepted here.
        If Char.IsDigit(e.KeyChar) Then
            ' Digits are OK
        ElseIf keyInput.Equals(decSeparator) OrElse keyInput.Equals(groupSeparator) OrElse keyInput.Equals(negativeSign) Then
            ' Decimal separator or group separator or negative sign are OK
        ElseIf e.KeyChar = vbBack Then
            ' Back is OK
        Else
            ' Enter is OK
            If e.KeyChar = ControlChars.Cr Then
                e.Handled = True
                ' Enter is kept out of the text, and a Tab is sent so focus moves to the next
                ' control.
                SendKeys.Send("{TAB}")
            Else
                ' Consume this invalid key.
                e.Handled = True
            End If
        End If

        If SpaceOK Then
            ' Keys marked Handled still reach the base handler, but Handled keeps them out of the
            ' text.
            MyBase.OnKeyPress(e)
        End If


    End Sub




End Class

Public Class MyTextBox
    Inherits TextBox
    Dim SpaceOK As Boolean = False
    ''' <summary>
    ''' Defaults are a range of 0 to 100, a value of 0, and one decimal place.
    ''' </summary>
    Private _myMaxValue As Single = 100.0F
    Private _myMinValue As Single = 0.0F
    Private _myValue As Single = 0.0F
    Private _myFormat As String = "F1"


    Public Property myMaxValue() As Single
        Get
            Return _myMaxValue
        End Get
        Set(ByVal Value As Single)
            ' The range setters neither clamp myValue nor reformat Text; the new range takes
            ' effect at the next UpdateValue.
            _myMaxValue = Value
        End Set
    End Property

    Public Property myMinValue() As Single
        Get
            Return _myMinValue
        End Get
        Set(ByVal Value As Single)
            _myMinValue = Value

        End Set
    End Property

    Public Property myValue() As Single
        Get
            Return _myValue
        End Get
        Set(ByVal Value As Single)
            ' Setting myValue leaves Text unchanged until Escape or a loss of focus rewrites it.
            _myValue = Value

        End Set
    End Property


    Public Property myFormat() As String
        Get
            Return _myFormat
        End Get
        Set(ByVal Value As String)
            _myFormat = Value
        End Set
    End Property

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)

        ' KeyValue 40 is Down and 38 is Up. Down sends Tab to move forward, and Up sends Shift+Tab
        ' to move back.
        If e.KeyValue = 40 Or e.KeyValue = 38 Then 'keyup or keydown

            e.Handled = True
            If e.KeyValue = 40 Then
                SendKeys.Send("{TAB}")
            Else
                SendKeys.Send("+{TAB}")
            End If

        Else
            MyBase.OnKeyDown(e)
        End If


    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)

        'Allow only numbers, decimals and comas
        Dim nfi As NumberFormatInfo = System.Globalization.CultureInfo.CurrentCulture.NumberFormat

        Dim decSeparator As String = nfi.NumberDecimalSeparator
        Dim groupSeparator As String = nfi.NumberGroupSeparator
        Dim negativeSign As String = nfi.NegativeSign


        Dim keyInput As String = e.KeyChar.ToString()
        SpaceOK = True

        If Char.IsDigit(e.KeyChar) Then
            ' Digits are OK
        ElseIf keyInput.Equals(decSeparator) OrElse keyInput.Equals(groupSeparator) OrElse keyInput.Equals(negativeSign) Then
            ' Decimal separator or group separator or negative sign are OK
        ElseIf e.KeyChar = vbBack Then
            ' Back is OK
        Else

            'Escape has been pressed, reset displayed value to value stored
            If e.KeyChar = ChrW(Keys.Escape) Then
                ' Escape rewrites Text from the stored value, for example 12.34 with "F1" shows
                ' "12.3". Handled is not set, so the key still goes to the base handler.
                Me.Text = Format(Me.myValue, Me.myFormat)
                'Enter Key
            ElseIf e.KeyChar = ControlChars.Cr Then
                e.Handled = True
                SendKeys.Send("{TAB}")
            Else
                ' Consume this invalid key.
                e.Handled = True
            End If

        End If
        If SpaceOK Then
            MyBase.OnKeyPress(e)
        End If
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)

        ' The value is updated before the base call, so LostFocus handlers see the clamped value.
        UpdateValue()
        MyBase.OnLostFocus(e)

    End Sub

    ''' <summary>
    ''' Parses Text with the current culture, and text that fails to parse counts as 0. The result
    ''' is clamped and written back formatted. For example, "150" with max 100 becomes "100.0", and
    ''' "abc" with min 5 becomes "5.0".
    ''' </summary>
    Private Sub UpdateValue()
        Dim temp As Single
        Try
            temp = Single.Parse(Me.Text)
        Catch
            temp = 0
        End Try

        If temp > Me._myMaxValue Then
            Me.myValue = Me._myMaxValue
        ElseIf temp < Me._myMinValue Then
            Me.myValue = Me._myMinValue
        Else
            Me.myValue = temp
        End If
        Me.Text = Format(Me._myValue, Me._myFormat)
    End Sub

    Public ReadOnly Property IntValue() As Integer
        Get
            ' Reads the current Text, not the stored value. Single.Parse throws on text that is
            ' not a number, and CInt rounds halves to even, so 2.5 gives 2.
            Return CInt(Single.Parse(Me.Text))
        End Get
    End Property

    Public ReadOnly Property SingleValue() As Decimal
        Get
            ' The parsed Single is converted to a Decimal.
            Dim temp2 As Decimal = New Decimal(Single.Parse(Me.Text))
            Return temp2
        End Get
    End Property



End Class

Public Class MyStringBox
    Inherits TextBox
    Public Sub New()

    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)

        ' Unlike MyTextBox, both Up and Down move focus forward.
        If e.KeyValue = 40 Or e.KeyValue = 38 Then 'keyup or keydown
            e.Handled = True
            SendKeys.Send("{TAB}")
        Else
            MyBase.OnKeyDown(e)
        End If


    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)


        'Block commas

        Dim keyInput As String = e.KeyChar.ToString()
        Dim SpaceOK As Boolean = True

        ' Only Enter and ',' are consumed. Enter becomes a Tab, and every other key passes
        ' through.
        If e.KeyChar = ControlChars.Cr Then
            e.Handled = True
            SendKeys.Send("{TAB}")
        ElseIf e.KeyChar = "," Then
            e.Handled = True
        End If

        If SpaceOK Then
            MyBase.OnKeyPress(e)
        End If

    End Sub

End Class
