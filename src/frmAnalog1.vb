''' <summary>
''' Edits four analog "cut" settings held in engineData, each made of a channel, a type and two
''' threshold points, in a modeless window that behaves like a dialog box. SetupWindow restores the
''' saved placement from frmGlobal.saveWindow, builds the controls on its first call and afterwards
''' only refreshes them through updateWindow. Each combo or text-box handler writes the edited value
''' into engineData and calls frmEthernet.WriteAnalogArrays only when the value actually changed,
''' then calls updateWindow to redraw from engineData. setupFlag stays True until SetupFrame has
''' finished, so the handlers ignore the events raised while the controls are being filled.
''' </summary>
Public Class frmAnalog1

    ''' <summary>
    ''' Index into frmGlobal.saveWindow; the same number 52 is written to frmGlobal.windowWithFocus
    ''' while this window is active.
    ''' </summary>
    Dim windowNumber As Integer
    Dim setupFlag As Boolean

    ''' <summary>
    ''' Each array bound of 3 gives four cuts, indexed 0 to 3. myLabel(i, 0) and myLabel(i, 1)
    ''' caption the two points, myLabel(i, 2) shows the units, and myText(i, 0..1) holds the two
    ''' point values.
    ''' </summary>
    Dim myFrame(3) As MyFrameBox
    Dim myChannelCombo(3) As MyComboBox
    Dim myTypeCombo(3) As MyComboBox
    Dim myLabel(3, 2) As Label
    Dim myText(3, 1) As MyTextBox

    Sub New()
        InitializeComponent()
        windowNumber = 52
        setupFlag = True
    End Sub

    '************************************************************************************
    'Make this window modeless and emulate a dialog box
    '************************************************************************************

    Private Sub frmActivated(sender As Object, e As EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 52
        Me.Text = "User Inputs: Cut Ignition"
    End Sub
    Private Sub frmDeactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '*******************************************************************************
        'if the user wants to close this window then just close it but
        'if the program wants to close this window then just make it invisible
        'the user is required to have it open all the time in order to trap messages
        'and keep track of the program's state.
        '*******************************************************************************
        If (e.CloseReason = CloseReason.UserClosing) Then frmGlobal.saveWindow(windowNumber).open = False
        ' The window state is saved whatever the close reason. When overrideDisposeFlag is set,
        ' the close is cancelled and the form is only hidden, so the same instance can be shown
        ' again by SetupWindow.
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        If (frmGlobal.overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    '************************************************************************************

    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True
        ' Position and the fixed 850x170 client size are applied only in the Normal state; the
        ' saved state (e.g. minimized) is restored afterwards.
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New Point(850, 170)
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True
        If (setupFlag) Then
            SetupFrame()
            setupFlag = False
        Else
            updateWindow()
        End If
    End Sub

    ''' <summary>
    ''' Bounds are stored only in the Normal state, so minimized or maximized bounds never overwrite
    ''' the last normal placement.
    ''' </summary>
    Public Sub SaveFormPosition()
        If (Me.WindowState = FormWindowState.Normal) Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        'All we need to do here is redraw the screen
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Private Sub SetupFrame()

        Dim i, j As Integer

        For i = 0 To UBound(myFrame)
            myFrame(i) = New MyFrameBox
            Controls.Add(myFrame(i))
            myFrame(i).Text = "Cut #" & i + 1
            myFrame(i).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

            myChannelCombo(i) = New MyComboBox
            myFrame(i).Controls.Add(myChannelCombo(i))
            ' Tag holds the cut index, so the shared SelectedIndexChanged handlers know which
            ' column raised the event.
            myChannelCombo(i).Tag = i

            myTypeCombo(i) = New MyComboBox
            myFrame(i).Controls.Add(myTypeCombo(i))
            myTypeCombo(i).Tag = i

            myTypeCombo(i).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            myChannelCombo(i).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        Next i

        For i = 0 To UBound(myLabel)
            For j = 0 To 1
                myLabel(i, j) = New Label
                myText(i, j) = New MyTextBox
                myFrame(i).Controls.Add(myLabel(i, j))
                myFrame(i).Controls.Add(myText(i, j))
                myLabel(i, j).AutoSize = True
                myLabel(i, j).Text = "Point #" & j + 1
                myLabel(i, j).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                myText(i, j).Width = 50
                myText(i, j).TextAlign = HorizontalAlignment.Center
                ' Tag packs both indexes as i + 10 * j, e.g. cut 2, point 1 gives 12;
                ' myText_LostFocus unpacks it, which works only while i stays below 10.
                myText(i, j).Tag = i + 10 * j
                myText(i, j).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                AddHandler myText(i, j).LostFocus, AddressOf myText_LostFocus
                ' These limits are the same for every box, whether the channel shows volts or
                ' temperature.
                myText(i, j).myMinValue = 0.0 'Volts
                myText(i, j).myMaxValue = 6000.0 'Volts
            Next j

            'Add a "volts" label
            myLabel(i, 2) = New Label
            myFrame(i).Controls.Add(myLabel(i, 2))
            myLabel(i, 2).AutoSize = True
            myLabel(i, 2).Text = "(Volts)"
            myLabel(i, 2).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        Next i

        For i = 0 To UBound(myTypeCombo)
            myTypeCombo(i).Items.Clear()
            ' Items are added in array order, and updateWindow later sets SelectedIndex straight
            ' from the stored byte, so the entry order must match the codes kept in engineData.
            For j = 0 To UBound(frmGlobal.analogCutTypeArray)
                myTypeCombo(i).Items.Add(frmGlobal.analogCutTypeArray(j))
                myTypeCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
            Next j
            AddHandler myTypeCombo(i).SelectedIndexChanged, AddressOf myTypeCombo_SelectedIndexChanged
        Next i

        For i = 0 To UBound(myChannelCombo)
            myChannelCombo(i).Items.Clear()
            For j = 0 To UBound(frmGlobal.analogCutChannelArray)
                myChannelCombo(i).Items.Add(frmGlobal.analogCutChannelArray(j))
                myChannelCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
            Next j
            AddHandler myChannelCombo(i).SelectedIndexChanged, AddressOf myChannelCombo_SelectedIndexChanged
        Next i

        ' setupFlag is still True here, so the SelectedIndexChanged events raised by updateWindow
        ' return early and nothing is sent.
        updateWindow()
        moveFrame()

    End Sub

    Private Sub moveFrame()
        Dim w As Integer = 200
        Dim h As Integer = 150
        Dim deltaX As Integer = 10
        Dim deltaY As Integer = 10
        Dim i As Integer

        For i = 0 To UBound(myFrame)
            ' Frames are 200 wide with 10-pixel gaps, so frame i starts at x = 10 + 210 * i; frame
            ' 3 starts at 640 and ends at 840, inside the 850-pixel client width.
            myFrame(i).Location = New Point(deltaX + (deltaX + w) * i, deltaY)
            myFrame(i).Size = New Point(w, h)
        Next i

        For i = 0 To UBound(myChannelCombo)
            myChannelCombo(i).Location = New Point(deltaX, 2 * deltaY)
            myChannelCombo(i).Width = w - 20
            myChannelCombo(i).Tag = i
            myTypeCombo(i).Location = New Point(deltaX, 5 * deltaY)
            myTypeCombo(i).Width = w - 20
        Next i

        For i = 0 To UBound(myLabel)
            ' w is reused as the x position of the second point: 200 - 50 - 15 = 135, leaving a
            ' 15-pixel margin on the right.
            w = myFrame(i).Width - myText(i, 1).Width - 15
            myLabel(i, 0).Location = New Point(15, 100)
            myText(i, 0).Location = New Point(15, 120)
            myLabel(i, 1).Location = New Point(w, 100)
            myText(i, 1).Location = New Point(w, 120)
            ' The units label sits 15 pixels to the right of the first point's text box.
            myLabel(i, 2).Location = New Point(myText(i, 0).Right + 15, 120)
        Next i

    End Sub

    Private Sub myTypeCombo_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim i, typ As Integer
        Dim tmp As Byte
        i = CType(sender, MyComboBox).Tag
        If (setupFlag = True) Then Exit Sub
        typ = myTypeCombo(i).SelectedIndex
        ' Comparing with the stored value first means reselecting the current entry sends nothing
        ' over Ethernet.
        If (typ <> engineData.analogCutType(i)) Then
            tmp = CByte(typ)
            engineData.analogCutType(i) = tmp
            frmEthernet.WriteAnalogArrays()
        End If
        updateWindow()
    End Sub

    Private Sub myChannelCombo_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim i, chan As Integer
        Dim tmp As Byte
        i = CType(sender, MyComboBox).Tag
        If (setupFlag = True) Then Exit Sub
        chan = myChannelCombo(i).SelectedIndex
        If (chan <> engineData.analogCutChannel(i)) Then
            tmp = CByte(chan)
            engineData.analogCutChannel(i) = tmp
            ' Channel 0 means the cut is disabled, so its type is reset to 0. That hides the
            ' points in updateWindow. In ignition-only mode the type combo is hidden, so the type
            ' is forced to 1 instead.
            If (chan = 0) Then 'Disabled
                engineData.analogCutType(i) = 0
            Else 'Cut type must be group of all points or single points
                If frmGlobal.ignitionOnlyFlag = True Then engineData.analogCutType(i) = 1
            End If
            frmEthernet.WriteAnalogArrays()
        End If
        updateWindow()
    End Sub

    Public Sub updateWindow()
        Dim i, j As Integer
        Dim flag As Boolean
        Dim chan As Byte
        ' Copies engineData into the controls. Channels 5 to 7 show volts with two decimals,
        ' channels 1 and 2 show temperature with one decimal (°F when systemTempType is 0,
        ' otherwise °C), and any other channel leaves the points blank. The loop bound comes from
        ' analogCutType, so that array must not exceed the four controls.
        With engineData

            For i = 0 To UBound(.analogCutType)
                myTypeCombo(i).SelectedIndex = .analogCutType(i)
                myChannelCombo(i).SelectedIndex = .analogCutChannel(i)
                For j = 0 To UBound(.analogCutPoints, 2)
                    chan = .analogCutChannel(i)
                    If (chan >= 5) AndAlso (chan <= 7) Then
                        myText(i, j).Text = frmGlobal.EcuUnitsToVolts(.analogCutPoints(i, j)).ToString("F2")
                        myLabel(i, 2).Text = "(Volts)"
                    ElseIf (chan >= 1) AndAlso (chan <= 2) Then
                        myText(i, j).Text = frmGlobal.EcuUnitsToTemperature(.analogCutPoints(i, j)).ToString("F1")
                        If (frmGlobal.engineData.systemTempType = 0) Then
                            myLabel(i, 2).Text = "(" & frmGlobal.myDegChar & "F)"
                        Else
                            myLabel(i, 2).Text = "(" & frmGlobal.myDegChar & "C)"
                        End If
                    Else
                        myText(i, j).Text = ""
                    End If
                Next j
            Next i

            ' The type combo is shown only when a channel is chosen. The points and the units
            ' label are shown only when the type is nonzero.
            For i = 0 To UBound(.analogCutChannel)
                If (.analogCutChannel(i) = 0) Then
                    flag = False
                Else
                    flag = True
                End If
                myTypeCombo(i).Visible = flag
                If (.analogCutType(i) = 0) Then
                    flag = False
                Else
                    flag = True
                End If
                For j = 0 To UBound(.analogCutPoints, 2)
                    myLabel(i, j).Visible = flag
                    myText(i, j).Visible = flag
                Next j
                myLabel(i, 2).Visible = flag
            Next i

        End With

        ' Runs after the visibility pass, so in ignition-only mode it overrides the channel-based
        ' visibility of every type combo.
        For i = 0 To 3
            If (ignitionOnlyFlag = True) Then myTypeCombo(i).Visible = False
        Next i
    End Sub

    Private Sub myText_LostFocus(sender As Object, e As EventArgs)
        Dim senderText As MyTextBox
        Dim num1, num2 As Integer
        Dim i, j As Integer
        Dim volts As Single
        Dim tmp As Short
        Dim chan As Byte

        ' Decodes the Tag, converts the entered number to ECU units according to the cut's
        ' channel, stores it and sends it if it changed, then redraws.
        If (setupFlag = True) Then Exit Sub
        senderText = sender
        num1 = senderText.Tag
        ' Unpacking example: Tag 12 gives num2 = 1, so j = 1 and i = 12 - 10 = 2.
        num2 = num1 \ 10
        i = num1 - num2 * 10
        j = num2

        volts = myText(i, j).SingleValue
        chan = engineData.analogCutChannel(i)

        If (chan >= 5) AndAlso (chan <= 7) Then
            tmp = frmGlobal.VoltsToEcuUnits(volts, 5.0)
        ElseIf (chan >= 1) AndAlso (chan <= 2) Then
            tmp = frmGlobal.TemperatureToEcuUnits(volts)
        Else
            ' On a channel with no unit, the stored point becomes 0 whatever was typed.
            tmp = 0
        End If

        If (tmp <> engineData.analogCutPoints(i, j)) Then
            engineData.analogCutPoints(i, j) = tmp
            frmEthernet.WriteAnalogArrays()
        End If
        ' The text is rewritten from the stored ECU units, so the box shows the value as converted
        ' back rather than as typed.
        updateWindow()
    End Sub

End Class
