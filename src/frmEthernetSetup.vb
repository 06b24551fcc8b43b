''' <summary>
''' Network settings (window 58): the receive timeout, the direct or networked search, the
''' addresses in use and a hello test. Nothing here is sent to the unit.
''' </summary>
Public Class frmEthernetSetup
    ''' <summary>
    ''' Index into frmGlobal.saveWindow, and the value put in windowWithFocus while active.
    ''' </summary>
    Dim windowNumber As Integer
    Dim setupFlag As Boolean
    Dim timeOutLabel As Label
    Dim timeOutCombo As MyComboBox
    Dim directRadio As RadioButton
    Dim networkedRadio As RadioButton
    Dim addressLabel As Label
    Dim testButton As Button

    Public Sub New()
        ' Kept True through SetupFrame, which ends by calling loadData, so the first fill triggers
        ' no handler.
        setupFlag = True

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 58
        Me.Text = "Ethernet Setup"
        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        frmMain.myHelp.SetHelpString(Me, CStr(HELP_ID_EthernetSetup))
        SetupFrame()

        setupFlag = False
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 58
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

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
    ''' The size is fixed at 300 by 260. The values are read again each time the window is shown.
    ''' </summary>
    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New Point(300, 260)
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
        Dim searchFrame As GroupBox

        timeOutLabel = New Label()
        Me.Controls.Add(timeOutLabel)
        With timeOutLabel
            .AutoSize = True
            .Text = "Receive Timeout"
            .Location = New Point(10, 15)
        End With

        timeOutCombo = New MyComboBox()
        Me.Controls.Add(timeOutCombo)
        With timeOutCombo
            ' A drop-down list only, so the timeout can only be one of the listed steps.
            .DropDownStyle = ComboBoxStyle.DropDownList
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            For i = 0 To UBound(frmGlobal.ethernetTimeOutArray)
                .Items.Add(frmGlobal.ethernetTimeOutArray(i))
            Next
            .Location = New Point(timeOutLabel.Right + 10, timeOutLabel.Top - 3)
            AddHandler .SelectedIndexChanged, AddressOf timeOutComboSelectedIndexChanged
        End With

        searchFrame = New GroupBox()
        Me.Controls.Add(searchFrame)
        With searchFrame
            .Text = "Search for ECU"
            .Location = New Point(10, timeOutCombo.Bottom + 10)
            .Size = New Size(280, 45)
        End With

        directRadio = New RadioButton()
        searchFrame.Controls.Add(directRadio)
        With directRadio
            .AutoSize = True
            .Text = "Direct"
            .Location = New Point(10, 18)
            ' Both radio buttons share this handler; since they sit in the same group box,
            ' checking one unchecks the other, and the handler reads both states, so either call
            ' gives the same result.
            AddHandler .CheckedChanged, AddressOf searchRadioCheckedChanged
        End With

        networkedRadio = New RadioButton()
        searchFrame.Controls.Add(networkedRadio)
        With networkedRadio
            .AutoSize = True
            .Text = "Networked"
            .Location = New Point(140, 18)
            AddHandler .CheckedChanged, AddressOf searchRadioCheckedChanged
        End With

        addressLabel = New Label()
        Me.Controls.Add(addressLabel)
        With addressLabel
            .AutoSize = False
            .Location = New Point(10, searchFrame.Bottom + 10)
            .Size = New Size(280, 60)
        End With

        testButton = New Button()
        Me.Controls.Add(testButton)
        With testButton
            .Text = "Test"
            .Location = New Point(10, addressLabel.Bottom + 10)
            AddHandler .Click, AddressOf testButtonClick
        End With
        ' Called while setupFlag is True, from New, so the controls get their first values without
        ' any handler acting on them.
        loadData()
    End Sub

    ''' <summary>
    ''' Index 0 is 500 ms and index k is k seconds. A value between steps shows the step below it.
    ''' </summary>
    Public Sub loadData()
        Dim tempFlag = setupFlag
        setupFlag = True
        ' Milliseconds over 1000, capped at the last entry: 500 gives index 0, 2500 gives index 2,
        ' and a value above the list gives its last entry.
        timeOutCombo.SelectedIndex = Math.Min(frmGlobal.ethernetTimeOutValue \ 1000, UBound(frmGlobal.ethernetTimeOutArray))
        ' A port of 0 checks neither button; testButtonClick then asks for a choice.
        directRadio.Checked = (frmGlobal.myIpPort = 2)
        networkedRadio.Checked = (frmGlobal.myIpPort = 1)
        addressLabel.Text = "ECU IP Address: " & frmGlobal.myIpAddress & vbCrLf &
                            "ECU MAC Address: " & frmGlobal.myMacAddress & vbCrLf &
                            "PC IP Address: " & frmSystem.pcAddresses()
        setupFlag = tempFlag
    End Sub

    Private Sub timeOutComboSelectedIndexChanged(sender As Object, e As EventArgs)
        If setupFlag Then Exit Sub
        ' The inverse of loadData: index 0 is 500 ms and index 3 is 3000 ms.
        If timeOutCombo.SelectedIndex = 0 Then
            frmGlobal.ethernetTimeOutValue = 500
        Else
            frmGlobal.ethernetTimeOutValue = timeOutCombo.SelectedIndex * 1000
        End If
        ' Applied to the receiving socket at once, in milliseconds, without waiting for the next
        ' search.
        frmEthernet.receivingUdpClient.Client.ReceiveTimeout = frmGlobal.ethernetTimeOutValue
    End Sub

    ''' <summary>
    ''' 2 is the fixed direct address and 1 the broadcast. The next Find ECU uses it.
    ''' </summary>
    Private Sub searchRadioCheckedChanged(sender As Object, e As EventArgs)
        If setupFlag Then Exit Sub
        If directRadio.Checked Then frmGlobal.myIpPort = 2
        If networkedRadio.Checked Then frmGlobal.myIpPort = 1
    End Sub

    ''' <summary>
    ''' Sends a hello on the chosen search and reports who answered. ecuOnline is not changed.
    ''' The test connects the sending client to the direct or broadcast address, so an online link
    ''' is pointed back at the unit afterwards.
    ''' </summary>
    Private Sub testButtonClick(sender As Object, e As EventArgs)
        Dim result As Byte
        Dim text As String

        ' Checked in this order: the network first, then the search mode.
        If frmGlobal.ethernetOkFlag = False Then
            frmMain.myMsgBox("Ethernet not available!", myMsgBoxType.Ok)
            Exit Sub
        End If
        If frmGlobal.myIpPort = 0 Then
            frmMain.myMsgBox("Select Direct or Networked first.", myMsgBoxType.Ok)
            Exit Sub
        End If
        Try
            ' Result 1 is the ECU, 2 the ECU in boot loader mode, 3 an unknown device, and any
            ' other value no answer.
            result = frmEthernet.FindTheEcuTestMode()
            If frmGlobal.ecuOnline Then frmEthernet.sendingUdpClient.Connect(frmGlobal.myIpAddress, 54323)
        Catch ex As Exception
            frmMain.myMsgBox("Connection Error - No Network Found" & vbNewLine & vbNewLine & ex.Message, myMsgBoxType.Critical)
            Exit Sub
        End Try
        Select Case result
            Case 1
                text = "ECU found."
            Case 2
                text = "ECU found in boot loader mode."
            Case 3
                text = "Unknown device answered."
            Case Else
                text = "No ECU found."
        End Select
        ' Refreshed before the result is shown, so the address text is as it stands after the
        ' test.
        loadData()
        frmMain.myMsgBox(text, myMsgBoxType.Ok)
    End Sub

End Class
