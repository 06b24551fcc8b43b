''' <summary>
''' 8-character names of the digital inputs (boxes 0 to 6, digitalInputName) and digital outputs
''' (boxes 7 to 16, digitalOutputName), sent with the user data block.
''' </summary>
Public Class frmDigitalNames
    ''' <summary>
    ''' Index into frmGlobal.saveWindow, and the value put in windowWithFocus while the window is
    ''' active.
    ''' </summary>
    Dim windowNumber As Integer
    Dim setupFlag As Boolean
    Dim frame(1) As MyFrameBox
    ''' <summary>
    ''' Seventeen labels and boxes: index i below 7 is input i, and any other index is output i - 7.
    ''' </summary>
    Dim nameLabel(16) As Label
    Dim nameText(16) As MyStringBox

    Public Sub New()
        ' Kept True until construction ends, so no LostFocus during the build stores a name.
        setupFlag = True

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 69
        Me.Text = "Digital Names"
        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        SetupFrame()
        frmMain.myHelp.SetHelpString(Me, CStr(HELP_ID_SetupDigitalNames))

        setupFlag = False
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 69
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user clears the open flag; with overrideDisposeFlag set the close is
        ' cancelled and the form only hidden.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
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
            ' The output frame is the right-hand one and, with ten rows against seven, the taller,
            ' so its Right and Bottom bound both frames.
            Me.ClientSize = New Size(frame(1).Right + 10, frame(1).Bottom + 10)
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
        Dim row As Integer
        Dim f As Integer

        For f = 0 To 1
            frame(f) = New MyFrameBox
            Me.Controls.Add(frame(f))
        Next
        frame(0).Text = "Digital Inputs "
        frame(1).Text = "Digital Outputs "

        For i = 0 To 16
            ' For example, i = 9 goes to the output frame as row 2, labelled "Output #3".
            If i < 7 Then
                f = 0
                row = i
            Else
                f = 1
                row = i - 7
            End If

            nameLabel(i) = New Label
            frame(f).Controls.Add(nameLabel(i))
            With nameLabel(i)
                .AutoSize = True
                If f = 0 Then
                    .Text = "Input #" & (row + 1).ToString
                Else
                    .Text = "Output #" & (row + 1).ToString
                End If
                .Location = New Point(10, 20 + row * 25 + LabelToTextBoxOffset)
            End With

            nameText(i) = New MyStringBox
            frame(f).Controls.Add(nameText(i))
            With nameText(i)
                ' The tag holds the index, so one shared handler finds both the box and its stored
                ' name.
                .Tag = i
                .MaxLength = 8
                .Width = 75
                .TextAlign = HorizontalAlignment.Center
                .Location = New Point(75, 20 + row * 25)
            End With
            ' A name is stored only when its box loses focus, not on each keystroke.
            AddHandler nameText(i).LostFocus, AddressOf nameTextLostFocus
        Next

        frame(0).Location = New Point(10, 10)
        frame(0).Size = New Size(nameText(0).Right + 10, nameText(6).Bottom + 10)
        frame(1).Location = New Point(frame(0).Right + 10, 10)
        frame(1).Size = New Size(nameText(7).Right + 10, nameText(16).Bottom + 10)
    End Sub

    Private Sub loadData()
        Dim tempFlag = setupFlag
        setupFlag = True
        For i = 0 To 16
            ' Stored names are padded to 8 characters, so they are trimmed for display.
            nameText(i).Text = Trim(getName(i).nameString)
        Next
        setupFlag = tempFlag
    End Sub

    Private Function getName(ByVal index As Integer) As analogNameType
        If index < 7 Then
            Return frmGlobal.engineData.digitalInputName(index)
        Else
            Return frmGlobal.engineData.digitalOutputName(index - 7)
        End If
    End Function

    ''' <summary>
    ''' As frmSetupUserData.analogNameTextLostFocus: the name is trimmed, then padded or cut to 8
    ''' characters; an empty name is refused and the stored one put back.
    ''' </summary>
    Private Sub nameTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer
        Dim nameString As String
        If setupFlag Then Exit Sub

        index = CInt(CType(sender, MyStringBox).Tag)
        nameString = Trim(nameText(index).Text)
        ' "Pump" is padded out to 8 characters by frmGlobal.pad, and "Fuel Pump 2" is cut to "Fuel
        ' Pum".
        If Len(nameString) < 8 Then
            nameString = frmGlobal.pad(nameString, 8)
        Else
            nameString = Strings.Left(nameString, 8)
        End If

        ' A box left empty or holding only spaces trims to nothing here.
        If Trim(nameString) = "" Then
            frmMain.myMsgBox("Please Enter at least 1 character!", myMsgBoxType.Ok, False)
            nameText(index).Text = Trim(getName(index).nameString)
            Exit Sub
        End If

        ' Compared against the padded stored string, so retyping the same name writes nothing.
        If getName(index).nameString <> nameString Then
            If index < 7 Then
                frmGlobal.engineData.digitalInputName(index).nameString = nameString
                ' The string and its byte form are set together, so the bytes that are sent match
                ' the text.
                frmGlobal.engineData.digitalInputName(index).nameArray = frmGlobal.StringToByteArray(nameString)
            Else
                frmGlobal.engineData.digitalOutputName(index - 7).nameString = nameString
                frmGlobal.engineData.digitalOutputName(index - 7).nameArray = frmGlobal.StringToByteArray(nameString)
            End If
            Call frmEthernet.WriteUserData()
            If index < 7 Then
                ' Tells the rest of the program that these names changed.
                frmGlobal.updateDigitalInputNames()
            Else
                frmGlobal.updateDigitalOutputNames()
            End If
        End If
        ' Shows the name as stored, so text cut to 8 characters is visible at once.
        nameText(index).Text = Trim(nameString)
    End Sub

End Class
