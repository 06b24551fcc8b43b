''' <summary>
''' The buttons a message box shows: Ok (OK), Critical (OK with an error icon), YesNo, YesNoCancel,
''' HelpOk (Help and OK) and FindEcu (Direct, Networked and Cancel).
''' </summary>
Public Enum myMsgBoxType
    Ok
    Critical
    YesNo
    YesNoCancel
    HelpOk
    FindEcu
End Enum

''' <summary>
''' The button pressed. OK answers Yes and Help answers No. Direct and Networked are 3 and 4,
''' the numbers frmEthernet compares the answer with.
''' </summary>
Public Enum myMsgBoxAnswer
    Yes = 0
    No = 1
    Cancel = 2
    Direct = 3
    Networked = 4
End Enum

''' <summary>
''' The program's message box. Closing it without a button answers Cancel.
''' </summary>
Public Class frmMsg
    Public myMessageString As String = ""
    Public myMessageType As myMsgBoxType = myMsgBoxType.Ok
    Public myMessageAnswer As myMsgBoxAnswer = myMsgBoxAnswer.Cancel

    Private Sub frmMsg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim iconBox As New PictureBox
        Dim messageLabel As New Label
        Dim buttonText() As String
        Dim buttonAnswer() As myMsgBoxAnswer

        Me.Text = frmGlobal.msgBoxTitle
        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        myMessageAnswer = myMsgBoxAnswer.Cancel

        Select Case myMessageType
            Case myMsgBoxType.YesNo
                buttonText = {"Yes", "No"}
                buttonAnswer = {myMsgBoxAnswer.Yes, myMsgBoxAnswer.No}
            Case myMsgBoxType.YesNoCancel
                buttonText = {"Yes", "No", "Cancel"}
                buttonAnswer = {myMsgBoxAnswer.Yes, myMsgBoxAnswer.No, myMsgBoxAnswer.Cancel}
            Case myMsgBoxType.HelpOk
                buttonText = {"Help", "OK"}
                buttonAnswer = {myMsgBoxAnswer.No, myMsgBoxAnswer.Yes}
            Case myMsgBoxType.FindEcu
                buttonText = {"Direct", "Networked", "Cancel"}
                buttonAnswer = {myMsgBoxAnswer.Direct, myMsgBoxAnswer.Networked, myMsgBoxAnswer.Cancel}
            Case Else
                buttonText = {"OK"}
                buttonAnswer = {myMsgBoxAnswer.Yes}
        End Select

        If myMessageType = myMsgBoxType.Critical Then
            iconBox.Image = SystemIcons.Error.ToBitmap
        ElseIf myMessageType = myMsgBoxType.Ok Then
            iconBox.Image = SystemIcons.Information.ToBitmap
        Else
            iconBox.Image = SystemIcons.Question.ToBitmap
        End If
        iconBox.SizeMode = PictureBoxSizeMode.AutoSize
        iconBox.Location = New Point(15, 15)
        Me.Controls.Add(iconBox)

        messageLabel.Text = myMessageString
        messageLabel.Location = New Point(iconBox.Right + 15, 15)
        Me.Controls.Add(messageLabel)
        ' Wrapped at 400 pixels; Mono's AutoSize would cut the last wrapped line.
        messageLabel.Size = messageLabel.GetPreferredSize(New Size(400, 0))

        Dim buttonTop As Integer = Math.Max(iconBox.Bottom, messageLabel.Bottom) + 20
        Dim buttonLeft As Integer = 15
        For i = 0 To UBound(buttonText)
            Dim myButton As New Button
            myButton.Text = buttonText(i)
            myButton.Tag = buttonAnswer(i)
            myButton.Width = 80
            myButton.Location = New Point(buttonLeft, buttonTop)
            buttonLeft = myButton.Right + 10
            AddHandler myButton.Click, AddressOf myButtonClick
            Me.Controls.Add(myButton)
            If i = 0 Then Me.AcceptButton = myButton
        Next

        Me.ClientSize = New Size(Math.Max(buttonLeft + 5, messageLabel.Right + 15), buttonTop + 45)
    End Sub

    Private Sub myButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The answer is set before the dialog closes.
        myMessageAnswer = CType(CType(sender, Button).Tag, myMsgBoxAnswer)
        Me.Close()
    End Sub

End Class
