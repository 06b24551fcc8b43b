' Shows a debug log window where text lines and hex dumps of byte blocks are appended to one text
' box. displaySendBlock and displayReceiveBlock write a labelled line through displayString and
' then dump the bytes through displayArray. Every append rebuilds the text box contents and
' repaints the form. moveForm puts the two buttons along the top and stretches the text box over
' the rest of the client area; it runs on load and on every resize.
Imports System.ComponentModel
Public Class frmDebug
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        TextBox1.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        Me.DoubleBuffered = True
        Me.Text = "Debug"
    End Sub
    Public Sub clearScreen()
        TextBox1.Text = ""
    End Sub
    Public Sub displayString(ByVal tmpStr As String, Optional ByVal newLine As Boolean = True)
        ' Appends by rebuilding the whole Text, so the cost grows with the size of the log.
        ' Refresh paints the new text at once, even when the caller keeps the UI thread busy.
        TextBox1.Text = TextBox1.Text & tmpStr

        If newLine Then
            TextBox1.Text = TextBox1.Text & vbCrLf
        End If

        Me.Refresh()
    End Sub

    Public Sub displayArray(ByVal data() As Byte)
        Dim mycount As Integer
        Dim myremainder As Integer
        Dim myhex As String = ""
        Dim mytotalcount As Integer

        ' Find the last element in the array
        mycount = data.Length - 1

        ' Start mytotalcount off at 0
        mytotalcount = 0

        ' Each byte is written as its hex1 text padded with a space on each side. After every 16th
        ' byte a line break is added, because index X gives remainder 15 at X = 15, 31 and so on.
        ' For example, 20 bytes give one line of 16 and a second line of 4.
        For X = 0 To data.Length - 1


            myhex = myhex & " " & hex1(data(X)) & " "
            Math.DivRem(X, 16, myremainder)

            If myremainder = 15 Then
                myhex = myhex & vbCrLf
            End If

        Next


        TextBox1.Text = TextBox1.Text & myhex & vbCrLf

        Me.Refresh()
    End Sub
    Private Sub frmDebug_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Location = New Point(0, 0)
        Me.Size = New Point(525, 600)
        moveForm()
        TextBox1.Text = ""
        Button1.Text = "Clear Screen"
        Button2.Text = "Copy"
    End Sub
    Private Sub moveForm()
        Button1.Location = New Point(10, 10)
        Button2.Location = New Point(Button1.Right + 10, 10)
        TextBox1.Location = New Point(0, Button1.Bottom + 10)
        ' Height is the client height minus the text box top, so the box fills all the space below
        ' the buttons.
        TextBox1.Size = New Point(Me.ClientSize.Width, Me.ClientSize.Height - TextBox1.Top)
    End Sub
    Private Sub frmDebug_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        moveForm()
    End Sub
    Public Sub displaySendBlock(ByVal tmpStr As String, ByVal data() As Byte)
        displayString("send " & tmpStr & ": ")
        displayArray(data)
    End Sub
    Public Sub displayReceiveBlock(ByVal tmpStr As String, ByVal data() As Byte)
        displayString("receive " & tmpStr & ": ")
        displayArray(data)
    End Sub
    Private Sub frmDebug_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        clearScreen()

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' TextBox.Copy puts only the currently selected text on the clipboard, not the whole log.
        Me.TextBox1.Copy()
    End Sub
End Class
