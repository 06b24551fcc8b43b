''' <summary>
''' "System Diagnostics": a read-only list of versions, hardware ids, network addresses, link
''' counters and directories. An MDI child shown with Show (like frmDebug), with no window number
''' and no saved position.
''' </summary>
Public Class frmSystem
    Dim infoBox As TextBox
    Dim refreshButton As Button

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "System Diagnostics"
        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        frmMain.myHelp.SetHelpString(Me, CStr(HELP_ID_SystemInfo))
        Me.ClientSize = New Size(420, 400)
        SetupFrame()
    End Sub

    Private Sub SetupFrame()
        refreshButton = New Button()
        Me.Controls.Add(refreshButton)
        With refreshButton
            .Text = "Refresh"
            .Location = New Point(10, 10)
            AddHandler .Click, AddressOf refreshButtonClick
        End With

        infoBox = New TextBox()
        Me.Controls.Add(infoBox)
        With infoBox
            .Multiline = True
            .ReadOnly = True
            .ScrollBars = ScrollBars.Vertical
            .Location = New Point(10, refreshButton.Bottom + 10)
            .Size = New Size(Me.ClientSize.Width - 20, Me.ClientSize.Height - .Top - 10)
        End With
    End Sub

    ''' <summary>
    ''' Each Show (the menu) re-lists the values, also after CloseAllWindows only hid the form.
    ''' </summary>
    Private Sub frmVisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then loadData()
    End Sub

    ''' <summary>
    ''' The firmware strings and hardwareId are only as fresh as the last ReadVersion, so Refresh
    ''' reads the version again when the unit is online.
    ''' </summary>
    Private Sub refreshButtonClick(sender As Object, e As EventArgs)
        If frmGlobal.ecuOnline Then frmEthernet.ReadVersion()
        loadData()
    End Sub

    Private Sub loadData()
        Dim t As String

        t = "Program Version: " & frmGlobal.versionString & vbCrLf
        t &= "ECU Online: " & If(frmGlobal.ecuOnline, "Yes", "No") & vbCrLf
        t &= vbCrLf
        t &= "Firmware P1: " & frmGlobal.p1VersionString & vbCrLf
        t &= "Firmware P2: " & frmGlobal.p2VersionString & vbCrLf
        t &= "Boot Loader: " & frmGlobal.p1BootVersionString & vbCrLf
        t &= "Single Processor: " & If(frmGlobal.singleProcessorFlag, "Yes", "No") & vbCrLf
        t &= "Hardware Id: " & CStr(frmGlobal.hardwareId) & vbCrLf
        t &= "Board Id: " & CStr(frmGlobal.boardId) & vbCrLf
        t &= "Daughter Board Id: " & CStr(frmGlobal.daughterBoardID) & vbCrLf
        t &= vbCrLf
        t &= "ECU IP Address: " & frmGlobal.myIpAddress & vbCrLf
        t &= "ECU MAC Address: " & frmGlobal.myMacAddress & vbCrLf
        t &= "PC IP Address: " & pcAddresses() & vbCrLf
        t &= "Frames Missed: " & CStr(frmGlobal.frameMissedCount) & vbCrLf
        t &= "Receive Timeout: " & CStr(frmGlobal.ethernetTimeOutValue) & " ms" & vbCrLf
        t &= "Config File Error: " & If(frmGlobal.configFileErrorFlag, "Yes", "No") & vbCrLf
        t &= vbCrLf
        t &= "Program Directory: " & frmGlobal.startUpDirectory & vbCrLf
        t &= "Config Directory: " & frmGlobal.iniDirectory & vbCrLf
        t &= "Tune Directory: " & frmGlobal.tuneDirectory & vbCrLf
        t &= "Data Log Directory: " & frmGlobal.dataDirectory & vbCrLf
        t &= "csv Directory: " & frmGlobal.directoryForCsv & vbCrLf
        t &= "ped Directory: " & frmGlobal.directoryForPed & vbCrLf
        t &= "peb Directory: " & frmGlobal.directoryForPeb & vbCrLf
        t &= "Diagnostics Directory: " & frmGlobal.directoryForPeDiag & vbCrLf
        t &= "Display Directory: " & frmGlobal.directoryForPeDisp & vbCrLf

        infoBox.Text = t
    End Sub

    ''' <summary>
    ''' The PC's IPv4 addresses, comma separated. myIPHost is filled once at start; if it is not
    ''' set, the host is looked up again. Also used by frmEthernetSetup.
    ''' </summary>
    Public Shared Function pcAddresses() As String
        Dim host As System.Net.IPHostEntry = frmGlobal.myIPHost
        Dim t As String = ""

        If host Is Nothing Then host = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName)
        For Each a As System.Net.IPAddress In host.AddressList
            If a.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                If t <> "" Then t &= ", "
                t &= a.ToString
            End If
        Next
        Return t
    End Function

End Class
