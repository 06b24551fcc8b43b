' Startup, file and ECU-transfer logic for the main MDI window. The constructor sizes the
' child-form arrays, computes DPI-scaled font sizes, loads data and configuration, and adds
' toolbar items. The Load handler then forces a period decimal separator, restores the saved
' window geometry, applies the command-line feature flags and creates the child forms. It also
' initialises Ethernet, searches for the ECU and reopens windows. Opening a .ped file goes through
' OpenEcuFile, which reads the file with ReadDataFromFile and can then push it to the ECU with
' SendDataToECU. Opening and saving are both refused while the secondary tables are selected, and
' both remember the last folder in directoryForPed.
Imports fenvoTec.frmGlobal

Imports System.IO
Imports System.Security.Permissions

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Commandline Flags"

''' <summary>
''' Derives the feature flags from command-line switches, then sets menu visibility and fills the
''' CAN bus combo from them; frmMain_Load calls it before creating the child form arrays.
''' </summary>
Private Sub CheckForCommandLineArgs()
    Dim myArgs As String()
    Dim arg As String
    Dim msg As String
    Dim ii As Integer

    '------------------------------------------------------
    myArgs = System.Environment.GetCommandLineArgs()

    ' The flags are reset first, so only switches present in this run can enable features.
    superUserFlag = False
    experimentalUserFlag = False
    uavUserFlag = False

    ' Index 0 is the executable path and never matches; each argument is lowercased, so "-S" and
    ' "-s" both count, and unknown arguments are ignored.
    For ii = 0 To UBound(myArgs)
        arg = myArgs(ii).ToLower
        If arg = "-s" Then
            superUserFlag = True
        ElseIf arg = "-x" Then
            experimentalUserFlag = True
        ElseIf arg = "-uav" Then
            uavUserFlag = True
        End If
    Next

    SetupStatusBar()

    ' One line per enabled feature: "-s -x" gives two lines, one asterisk sound and a single
    ' message box.
    msg = ""
    If superUserFlag Then msg = msg & "Super User Features Enabled" & vbCrLf
    If experimentalUserFlag Then msg = msg & "Experimental Features Enabled" & vbCrLf
    If uavUserFlag Then msg = msg & "UAV Features Enabled"

    If msg <> "" Then
        Media.SystemSounds.Asterisk.Play()
        myMsgBox(msg, myMsgBoxType.Ok, False)
    End If

    '------------------------------------------------------

    menuTest.Visible = superUserFlag

    ' Baseline feature set for a plain run; the super-user and experimental blocks below only
    ' switch features on, never off.
    etcEnablFlag = False
    tractionControlEnableFlag = True
    pwmClosedLoopEnableFlag = True
    launchControlEnableFlag = True
    antiLagControlEnableFlag = False

    oilInjectionEnableFlag = True
    speedoEnableFlag = False

    menuSpecialDiagnostics.Visible = False
    menuDigitalNames.Visible = False

    menuCanBus.Visible = True

    ' -s also forces uavUserFlag on, but the message above is already built by then, so it lists
    ' UAV only when -uav itself was passed.
    If superUserFlag = True Then
        pwmClosedLoopEnableFlag = True
        launchControlEnableFlag = True
        antiLagControlEnableFlag = True

        uavUserFlag = True
        etcEnablFlag = True
        oilInjectionEnableFlag = True
        speedoEnableFlag = True

        menuSpecialDiagnostics.Visible = True

    Else
        ' We are conservative here 

    End If

    ' -x enables the same features as -s except anti-lag, the UAV flag and the special diagnostics
    ' menu.
    If experimentalUserFlag = True Then
        launchControlEnableFlag = True
        pwmClosedLoopEnableFlag = True
        etcEnablFlag = True
        oilInjectionEnableFlag = True
        speedoEnableFlag = True
    End If

    ' The if/else block below sets this visibility again, so the launch-control menu finally
    ' depends only on -s or -x.
    menuLaunchControl.Visible = launchControlEnableFlag

    menuHelpManual.Visible = False
    menuWireDiagram.Visible = False

    ' turn some menu off for areas that have flaky code 
    If superUserFlag Or experimentalUserFlag Then
        MenuData.Visible = False
        menuUserData.Visible = False
        menuExtra.Visible = True
        menuLaunchControl.Visible = True
        menuSetupLight.Visible = True
        menu2DGraph.Visible = True
        menu3dGraph.Visible = True
        menuSetupUserSensors.Visible = True
        menuDebug.Visible = True
    Else
        MenuData.Visible = False
        menuUserData.Visible = False
        menuExtra.Visible = False
        menuLaunchControl.Visible = False
        menuSetupLight.Visible = False
        menu2DGraph.Visible = False
        menu3dGraph.Visible = False
        menuSetupUserSensors.Visible = False
        menuDebug.Visible = False
    End If

    menuDisplay1.Visible = False
    menuDisplay2.Visible = False
    menuHelpChm.Visible = False
    menuViewer.Visible = False
    ToolStripSeparator30.Visible = False

    menuEthernetSetup.Visible = False
    menuStatus1.Visible = False

    ' if uav is off, take uav window off the saveWindow list so that the menu isn't displayed
    If Not uavUserFlag Then
        saveWindow(frmUavWindowNumber).open = False
    End If

    ' Items are added in rising bit-rate order after "Off", and SelectedIndex 0 starts the combo
    ' on "Off".
    canBusCombo.Items.Clear()

    canBusCombo.Items.Add("Off")
    canBusCombo.Items.Add("125 kbit/sec")
    canBusCombo.Items.Add("250 kbit/sec")
    canBusCombo.Items.Add("500 kbit/sec")
    canBusCombo.Items.Add("1000 kbit/sec")
    canBusCombo.SelectedIndex = 0
    canBusCombo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter

End Sub

#End Region

    ''' <summary>
    ''' Order matters here: error checking stays off through okToCheckForErrorsFlag until Ethernet
    ''' has been initialised and the ECU search has run, and setupFlag, set True in New, is cleared
    ''' only after that.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A clone of the current culture gets a period decimal separator and a comma group
        ' separator, so number formatting and parsing on this thread use the "1,234.5" style
        ' whatever the regional settings. Cloning is needed because the current culture object can
        ' be read-only.
        Dim nfi As Globalization.NumberFormatInfo = New Globalization.NumberFormatInfo()
        ' Save the changes in the NumberFormatInfo.
        nfi.NumberDecimalSeparator = "."
        nfi.NumberGroupSeparator = ","
        Dim ci As Globalization.CultureInfo = DirectCast(System.Threading.Thread.CurrentThread.CurrentCulture.Clone(), Globalization.CultureInfo)
        ci.NumberFormat = nfi
        System.Threading.Thread.CurrentThread.CurrentCulture = ci


        Dim x As Integer
        monitorModeFlag = 0
        okToCheckForErrorsFlag = False
        Dim myColor As Drawing.Color

        ' First() throws if the form has no MdiClient child control.
        Dim mdiArea As MdiClient = Controls.OfType(Of MdiClient).First()
        AddHandler mdiArea.Layout, AddressOf mdiArea_Layout
        AddHandler mdiArea.ControlAdded, AddressOf mdiArea_ControlAdded
        ToolStripContainer1.Dock = DockStyle.Top
        ToolStripContainer1.Height = ToolStrip1.Height + 4

        ' Geometry comes from the saved window table; a saved minimized state is restored as
        ' Normal, so the main window never starts minimized.
        Me.Top = saveWindow(frmMainWindowNumber).top
        Me.Left = saveWindow(frmMainWindowNumber).left
        Me.Width = saveWindow(frmMainWindowNumber).width
        Me.Height = saveWindow(frmMainWindowNumber).height
        If (saveWindow(frmMainWindowNumber).windowState = FormWindowState.Minimized) Then
            Me.WindowState = FormWindowState.Normal
        Else
            Me.WindowState = saveWindow(frmMainWindowNumber).windowState
        End If

        Me.Text = mainWindowLabel
        ' The menu strip's own colour is copied onto the tool strips and container panels so they
        ' all match.
        myColor = MenuStrip.BackColor

        MenuStrip.BackColor = myColor
        ToolStripContainer1.TopToolStripPanel.BackColor = myColor
        ToolStripContainer1.ContentPanel.BackColor = myColor
        ToolStrip1.BackColor = myColor
        ToolStrip2.BackColor = myColor
        ToolStrip3.BackColor = myColor

        ToolStripSmoothButton.Visible = False
        ToolStripSeparator28.Visible = False

        ' Runs before the child forms are created and before enablePasswordFeatures, reDraw and
        ' the Ethernet setup below.
        CheckForCommandLineArgs()

        ' These bounds match the arrays allocated in New: two comp windows, eight user windows and
        ' three display windows, each constructed with its own index.
        For x = 0 To UBound(frmCompArray)
            frmCompArray(x) = New frmCompA(x)
        Next

        For x = 0 To 7
            frmUserArray(x) = New frmUser(x)
        Next

        For x = 0 To 2
            frmDisplayArray(x) = New frmDisplay(x)
        Next

        SaveAsToolStripMenuItem.Visible = False
        PrintToolStripButton.Visible = False 'until i get the print routine working
        ToolStripSeparator2.Visible = False
        ToolStripButton2.Visible = False
        ToolStripSeparator29.Visible = False

        frmGlobal.overrideDisposeFlag = True

        ToolStrip3.AutoSize = True
        ToolStrip3.GripStyle = ToolStripGripStyle.Hidden
        ' ToolStripButton1 is sized to the menu strip height plus the tool strip container height,
        ' minus 8 pixels.
        ToolStripButton1.Height = MenuStrip.Height + ToolStripContainer1.Height - 8
        ToolStripButton2.Height = ToolStripButton1.Height()

        ToolStripLabel1.ImageAlign = ContentAlignment.MiddleCenter
        ToolStripLabel1.Height = ToolStrip3.Height
        ToolStripLabel1.Width = 64
        ToolStripLabel1.Text = ""

        ' Places ToolStrip3 against the right edge of the client area.
        ToolStrip3.Left = Me.ClientSize.Width - ToolStrip3.Width

        ToolStripButton1.Text = "Save" & vbCrLf & "Settings To The" & vbCrLf & "ECU"

        ToolStripButton1.BackColor = Drawing.Color.Black
        ToolStripButton1.ForeColor = Drawing.Color.Yellow
        ToolStripButton1.Font = New Drawing.Font("Arial", frmGlobal.fontSize8, Drawing.FontStyle.Bold)


        ToolStripButton2.Text = "Display " & vbCrLf & "Last Run"

        ToolStripButton2.BackColor = Drawing.Color.Black
        ToolStripButton2.ForeColor = Drawing.Color.Yellow
        ToolStripButton2.Font = New Drawing.Font("Arial", frmGlobal.fontSize8, Drawing.FontStyle.Bold)

        OpenToolStripButton.ToolTipText = "Open Tuning File from PC"
        SaveToolStripButton.ToolTipText = "Save Tuning File to PC"
        SaveButton.Text = "Save Settings to the ECU"

        SetupStatusBar()
        SetupMarkers(0)

        SetupAddMultSmooth(0)    'setup add, mult, smooth

        SetupTimer()

        ' Lets pending paint and layout messages run before the password, redraw and network
        ' steps.
        Application.DoEvents()

        enablePasswordFeatures()

        reDraw()

        ' If the displaySplashScreen flag is true then display splash 
        If displaySplashScreenFlag Then
            frmSplash.ShowDialog(Me)
        End If

        ' When init returns False, the warning is shown and setupNoEthernet runs, but FindEcu
        ' below still runs.
        ethernetOkFlag = frmEthernet.init()
        If ethernetOkFlag = False Then
            myMsgBox("Ethernet config error. " & vbCrLf & "Usually due to running multiple copies of pe3Monitor.", myMsgBoxType.Critical, False)
            setupNoEthernet()
        End If
        ' Unlike in OpenEcuFile, the result of the ECU search is not stored here.
        FindEcu(True)
        singleProcessorFlag = True
        okToCheckForErrorsFlag = True
        setupFlag = False

        Me.SetStyle(0, True)
        Me.UpdateStyles()

        SetupForms()

        SetupAllWindows()       ' This will open the previous set of open windows

        SetupStatusBar()        ' Temp fix

    End Sub

    ''' <summary>
    ''' Both the status-bar label and the menu item open the notes, but only once passwordValidFlag
    ''' is set; otherwise the click does nothing.
    ''' </summary>
    Private Sub ecuNotesLabel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ecuNotesLabel.Click, menuEcuNotes.Click
        If passwordValidFlag Then
            OpenNotes()
        End If
    End Sub

    Public Sub OpenNotes()
        frmNotes.SetupWindow()
        frmNotes.BringToFront()
    End Sub

    ''' <summary>
    ''' Spring lets the label take up the free width of the status strip, and Trim drops padding
    ''' from the stored info string.
    ''' </summary>
    Public Sub SetupEcuNotes()
        ecuNotesLabel.Spring = True
        ecuNotesLabel.TextAlign = ContentAlignment.MiddleLeft
        ecuNotesLabel.Text = "ECU Notes: " & Trim(arrayData.infoString)
    End Sub

#Region "Send To ECU"

    ''' <summary>
    ''' Writes the in-memory data to the ECU over Ethernet. Index 0 writes every block, index 2
    ''' writes the ignition array, the tables and the setup block, and any other index writes
    ''' nothing and reports no error. Each write is guarded by returnOk, so the chain stops at the
    ''' first call that returns False and a single error box follows.
    ''' </summary>
    Public Sub SendDataToECU(ByVal index As Integer)
        Dim returnOk As Boolean
        Dim a As Integer

        returnOk = True

        If index = 0 Then
            frmSensor.updateTemperatureArrays()

            returnOk = frmEthernet.WriteAnalogArrays()
            If returnOk = True Then returnOk = frmEthernet.WriteCompA(0)
            If returnOk = True Then returnOk = frmEthernet.WriteCompA(1)

            If returnOk = True Then returnOk = frmEthernet.WriteDigitalArrays()
            If returnOk = True Then returnOk = frmEthernet.WriteSetupBlock()
            If returnOk = True Then returnOk = frmEthernet.WriteSensorBlock()
            If returnOk = True Then returnOk = frmEthernet.DataAcqErase()
            If returnOk = True Then returnOk = frmEthernet.WriteTableArrays()
            If returnOk = True Then returnOk = frmEthernet.WriteChargeTime()
            If returnOk = True Then returnOk = frmEthernet.WritePrimarySecondaryArrays(False, 1)
            If returnOk = True Then returnOk = frmEthernet.WriteExtraArray(0, 634)
            If returnOk = True Then returnOk = frmEthernet.WriteUserData()
            If returnOk = True Then returnOk = frmEthernet.WriteExtra()
            If returnOk = True Then returnOk = frmEthernet.WriteCylinderComp()
            If returnOk = True Then returnOk = frmEthernet.writeStarting()

            ' we need to write all the user registers
            If returnOk = True Then
                ' One write per user register set, from 0 to its upper bound; after a failure the
                ' remaining iterations do nothing because returnOk stays False.
                For a = 0 To UBound(engineData.user)
                    If returnOk = True Then returnOk = frmEthernet.WriteUserArrays(a)
                Next
            End If

            If returnOk = True Then
                For a = 0 To UBound(engineData.comp)
                Next
            End If

            ' This second erase runs even after a failed write, and its result is not checked, so
            ' it never changes the outcome.
            frmEthernet.DataAcqErase()
        End If

        ' For index 0 this writes the table arrays a second time, after the ignition array. For
        ' index 2 it is the whole transfer: with every call returning True it sends the ignition
        ' array, the tables and the setup block, and shows nothing.
        If (index = 0 Or index = 2) Then
            If returnOk = True Then
                ' The raw ignition array is sent whole, from 0 to the upper bound of its second
                ' dimension and from 0 to the upper bound of its first.
                returnOk = frmEthernet.WriteIgnitionArray(0, UBound(arrayData.ignition.raw, 2), 0, UBound(arrayData.ignition.raw, 1))
                If returnOk = True Then
                    returnOk = frmEthernet.WriteTableArrays()
                    If returnOk = True And index = 2 Then returnOk = frmEthernet.WriteSetupBlock()
                End If
            End If
        End If

        ' If we get this far and there is no error then the write was ok 

        If returnOk = False Then
            myMsgBox("Data Write Error!", myMsgBoxType.Critical, False)
        End If

    End Sub

#End Region



    ''' <summary>
    ''' The same index is passed to ReadDataFromFile and SendDataToECU. After a good read with
    ''' ecuOnline set, the user chooses whether to send: Yes closes all windows, writes the data and
    ''' sets ecuOnline from a fresh FindEcu(False); No, or a bad read, leaves the program offline.
    ''' When offline, only a bad read shows a message.
    ''' </summary>
    Private Sub OpenEcuFile(ByVal index As Integer)

        Dim returnOk As Boolean
        Dim result As myMsgBoxAnswer

        Dim openFileDialog1 As OpenFileDialog = New OpenFileDialog()

        ' Loading is refused before any dialog opens while the secondary tables are active.
        If usingSecondaryTablesFlag Then
            myMsgBox("Please Change to the Primary Tables before you open a file!", myMsgBoxType.Ok, False)
            Exit Sub
        End If

        ' Set the initial directory
        openFileDialog1.InitialDirectory = directoryForPed
        openFileDialog1.Filter = "ped Files (*.ped)|*.ped|All Files (*.*)|*.*"

        ' Look at the File.Dialog help topic for more information about the Filter property.
        If openFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then

            Dim FileName As String = openFileDialog1.FileName

            ' The chosen folder becomes the start folder for the next open or save dialog.
            directoryForPed = System.IO.Path.GetDirectoryName(FileName)

            ' The header is read from byte 0 here, and CheckForBadData runs next even when the
            ' read failed.
            returnOk = ReadDataFromFile(FileName, index, 0)

            '' check for possible errors due to older versions
            frmGlobal.CheckForBadData()


            setupMenus()
            SetupAllWindows()

            If ecuOnline = True Then
                If returnOk Then
                    result = myMsgBox("Send Data to ECU?", myMsgBoxType.YesNo, False)
                    If result = myMsgBoxAnswer.Yes Then
                        CloseAllWindows()
                        SendDataToECU(index)
                        ecuOnline = FindEcu(False)
                    Else
                        ecuOnline = False
                    End If
                Else
                    ecuOnline = False
                    UpdateStatusBar()
                    result = myMsgBox("Data Error!", myMsgBoxType.Critical, False)
                End If
            ElseIf Not returnOk Then
                result = myMsgBox("Data Error!", myMsgBoxType.Critical, False)
            End If

            ' The filename is kept only after a successful read, so a failed load leaves the
            ' previous save name in place.
            If returnOk Then currentSaveFilename = FileName
            SetupAllWindows()
            UpdateStatusBar()

        End If

    End Sub


    ''' <summary>
    ''' The open handlers in this file pass fixed indexes: 0 for a full load, and 1, 2 or 3 for the
    ''' single-table variants.
    ''' </summary>
    Private Sub OpenFile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripButton.Click, OpenToolStripMenuItem.Click
        OpenEcuFile(0)
    End Sub


    Private Sub OpenFuelMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OpenEcuFile(1)
    End Sub

    Private Sub OpenIgnitionMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenIgnitionMenu.Click
        OpenEcuFile(2)
    End Sub

    Private Sub OpenDesiredLambdaOnly_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OpenEcuFile(3)
    End Sub


    Private Sub menuOpenFuelTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OpenEcuFile(1)
    End Sub

    Private Sub menuOpenIgnitionTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuOpenIgnitionTable.Click
        OpenEcuFile(2)
    End Sub

    Private Sub menuOpenDesiredLambdaTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OpenEcuFile(3)
    End Sub

    Private Sub SaveToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripButton.Click
        saveTheFile()
    End Sub

    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        saveTheFile()
    End Sub

    Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAsToolStripMenuItem.Click
        ' Calls a dialog that asks for File Name and Directory To Save
        saveTheFile()

    End Sub

    ''' <summary>
    ''' Shared by the Save button and both Save menu items, so saving shows the dialog even when
    ''' currentSaveFilename is already set.
    ''' </summary>
    Private Sub saveTheFile()

        'Declares A New Save File Dialog

        Dim saveFileDialog1 As New SaveFileDialog

        If (usingSecondaryTablesFlag = True) Then
            myMsgBox("Please select the Primary Tables before you save the file!", myMsgBoxType.Ok, False)
            Exit Sub
        End If

        'Can Filter for different file types Ex: Word Files (*.doc)|*.doc"
        'Saving the ped file 
        saveFileDialog1.InitialDirectory = directoryForPed

        saveFileDialog1.Filter = "ped Files (*.ped)|*.ped"

        'saveFileDialog extension not used nicely on saves
        'Seems like a bug in .net... or something like that but 
        'by setting specifically it works... :)
        saveFileDialog1.AddExtension = True
        ' With AddExtension on, a typed name such as "tune" is saved as "tune.ped".
        saveFileDialog1.DefaultExt = "ped"

        'Shows The Save Dialog Box
        'If The Dialog Returned OK (User clicked on Ok button) then...
        If saveFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then

            Dim FileName As String = saveFileDialog1.FileName
            'Saves the last directory
            directoryForPed = System.IO.Path.GetDirectoryName(FileName)

            ' currentSaveFilename is updated without checking the result of SaveDataToFile.
            SaveDataToFile(FileName, False, False)
            currentSaveFilename = FileName
            UpdateStatusBar()

        End If


    End Sub

    ''' <summary>
    ''' Appends ext unless the name already ends with it, compared case-insensitively. With ".ped",
    ''' "tune" becomes "tune.ped" and "tune.PED" is left unchanged. A name shorter than ext is
    ''' returned whole by Strings.Right, so it gets the extension.
    ''' </summary>
    Function fixFileName(ByVal fileName As String, ByVal ext As String) As String

        Dim newFileName As String = fileName
        Dim x As String = Strings.Right(fileName, ext.Length)

        If x.ToLower <> ext.ToLower Then
            newFileName = newFileName & ext
        End If

        Return newFileName

    End Function

    ''' <summary>
    ''' Converts stored temperatures into ECU units with TemperatureToEcuUnits, overwriting each
    ''' value in place, so every call converts each value once more.
    ''' </summary>
    Private Sub fixTempParameters()

        Dim myTemp As Single
        Dim gg As Integer
        Dim x As Integer
        With engineData

            For gg = 0 To UBound(.digitalOutputType)
                ' Each digital output owns two consecutive entries in digitalOutputValues, at gg*2
                ' and gg*2+1, so output 3 uses entries 6 and 7. Only air and water outputs are
                ' converted, and unlike the arrays below they are passed without dividing by ten.
                If .digitalOutputType(gg) = DIGITAL_OUTPUT_TYPE_AIR Or .digitalOutputType(gg) = DIGITAL_OUTPUT_TYPE_WATER Then
                    .digitalOutputValues(gg * 2 + 0) = TemperatureToEcuUnits(.digitalOutputValues(gg * 2 + 0))
                    .digitalOutputValues(gg * 2 + 1) = TemperatureToEcuUnits(.digitalOutputValues(gg * 2 + 1))
                End If
            Next


            For gg = 0 To UBound(.comp)     ' temp array
                For x = 0 To UBound(.comp(gg).tempArray)
                    ' Each stored value is divided by ten first, so 850 is passed as 85.0.
                    myTemp = .comp(gg).tempArray(x) / 10
                    .comp(gg).tempArray(x) = TemperatureToEcuUnits(myTemp)
                Next
            Next

            For gg = 0 To UBound(.analogCutChannel)     ' analog cut
                ' Only cut channels numbered 1 or 2 are converted, and both cut points of such a
                ' channel are converted.
                If .analogCutChannel(gg) = 1 Or .analogCutChannel(gg) = 2 Then
                    myTemp = .analogCutPoints(gg, 0) / 10
                    .analogCutPoints(gg, 0) = TemperatureToEcuUnits(myTemp)
                    myTemp = .analogCutPoints(gg, 1) / 10
                    .analogCutPoints(gg, 1) = TemperatureToEcuUnits(myTemp)
                End If
            Next

            For gg = 0 To UBound(.accelTempArray)     ' accel temp
                myTemp = .accelTempArray(gg) / 10
                .accelTempArray(gg) = TemperatureToEcuUnits(myTemp)
            Next

        End With

    End Sub

    ''' <summary>
    ''' Converts pressure parameters with kpa2psi. The map sensor calibration points are converted
    ''' on every call. Everything else is converted only when systemPressureType is 1, and each
    ''' table only when its own type selects MAP.
    ''' </summary>
    Private Sub fixPressureParameters()
        Dim gg As Integer

        If engineData.systemPressureType = 1 Then
            With engineData
                For gg = 0 To UBound(.digitalOutputType)
                    If .digitalOutputType(gg) = DIGITAL_OUTPUT_TYPE_MAP Then
                        .digitalOutputValues(gg * 2 + 0) = kpa2psi(.digitalOutputValues(gg * 2 + 0))
                        .digitalOutputValues(gg * 2 + 1) = kpa2psi(.digitalOutputValues(gg * 2 + 1))
                    End If
                Next


                'ACCEL TBL
                If engineData.accelType = ACCEL_TYPE_MAP Then
                    For gg = 0 To UBound(engineData.accelRateArray)
                        engineData.accelRateArray(gg) = kpa2psi(engineData.accelRateArray(gg))
                    Next
                    For gg = 0 To UBound(engineData.accelLoadArray)
                        ' The load breakpoints are scaled by ten after conversion, unlike the rate
                        ' array.
                        engineData.accelLoadArray(gg) = kpa2psi(engineData.accelLoadArray(gg)) * 10
                    Next
                End If

                ' kpa to psi in map Comp
                For gg = 0 To UBound(engineData.mapCompMapArray)
                    engineData.mapCompMapArray(gg) = kpa2psi(engineData.mapCompMapArray(gg))
                Next

            End With

            'iac load type
            If engineData.iacLoadType = IAC_LOAD_TYPE_MAP Then
                For gg = 0 To UBound(engineData.iacLoadArray)
                    engineData.iacLoadArray(gg) = kpa2psi(engineData.iacLoadArray(gg))
                Next
                engineData.iacMaxLoad = kpa2psi(engineData.iacMaxLoad)
            End If

        End If   ' systemPressureType 

        ' These two lines sit outside both systemPressureType checks, so they run whatever the
        ' pressure type.
        engineData.mapSensorUpperCal = kpa2psi(engineData.mapSensorUpperCal)
        engineData.mapSensorLowerCal = kpa2psi(engineData.mapSensorLowerCal)

        If engineData.systemPressureType = 1 Then

            ' lambda / load table is also load type
            If engineData.loadType = LOAD_TYPE_MAP Then
                For gg = 0 To UBound(arrayData.loadArray)
                    arrayData.loadArray(gg) = kpa2psi(arrayData.loadArray(gg))
                Next
            End If

        End If
    End Sub

    Private Sub oldDataWarning()
        myMsgBox("You have loaded data from an older version. Please check you data!", myMsgBoxType.Ok, False)
    End Sub


    ''' <summary>
    ''' Reads a .ped file into memory. The file is opened before the Try, so a missing or locked
    ''' file throws out of this function. Once the file is open, Finally disposes the reader, and a
    ''' read error is passed on to the caller because there is no Catch. Returns False when the
    ''' header prefix does not match or the major version is not 6; otherwise it returns the result
    ''' of ReadData_V_6.
    ''' </summary>
    Public Function ReadDataFromFile(ByVal FileName As String, ByVal index As Integer, Optional ByVal StartingPosition As Integer = 0) As Boolean
        Dim Reader As BinaryReader
        Dim myFile As System.IO.FileInfo = New System.IO.FileInfo(FileName)

        Dim ReturnOk As Boolean
        Dim Data As String
        Dim Version As String
        Dim padBytes As Byte()
        Dim fid As Byte
        Dim majorVersion As Byte
        Dim minorVersion As Byte
        Dim badVersionFileFlag As Boolean

        ReturnOk = True


        Reader = New BinaryReader(myFile.OpenRead())

        Try

            'This Code Reads in the beginning of the header file and populates the current
            'data class with all the file information that relates to this. 
            If StartingPosition > 0 Then padBytes = Reader.ReadBytes(StartingPosition)

            ' 51 characters are read in one block, decoded with the reader's default UTF-8
            ' encoding. The first 33 must equal the fixed header prefix, and characters 38 to 44
            ' (Mid counts from 1) hold the version text that is compared with versionString.
            Data = New String(Reader.ReadChars(33 + 18))
            Version = Data

            Data = Strings.Left(Data, 33)

            Version = Mid(Version, 38, 7) ' file version

            badVersionFileFlag = False

            ' A version mismatch only raises a warning later on; it does not stop the load.
            If Not StrComp(Version, versionString, CompareMethod.Binary) = 0 Then
                badVersionFileFlag = True
            End If

            If StrComp("Performance Electronics File (V6.", Data, CompareMethod.Binary) = 0 Then
                ' Three bytes follow the header text: the major version, the minor version and a
                ' file id. The minor version is handed to the V6 reader, and the id is only
                ' printed.
                majorVersion = Reader.ReadByte()
                minorVersion = Reader.ReadByte()
                fid = Reader.ReadByte()

                Debug.Print("version " & majorVersion & "." & minorVersion & " " & fid)

                If majorVersion = 6 Then
                    ' V6 file

                    If badVersionFileFlag Then
                        myMsgBox("Warning: This file was created in version. (V" & Version & ")" & vbCrLf & "Please check your data!", myMsgBoxType.Critical, False)
                    End If

                    ReturnOk = ReadData_V_6(Reader, index, minorVersion)

                Else
                    ReturnOk = False
                End If
            Else
                ReturnOk = False

            End If

        Finally
            ' Dispose the BinaryReader.
            If Not (Reader Is Nothing) Then
                CType(Reader, IDisposable).Dispose()
            End If
        End Try

        Return ReturnOk

    End Function


    Private Sub ExitToolsStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        'Exits the Application 
        ' Here's the SHUTDOWN Notification
        'can trap for anything on exit here 
        Me.Close()
    End Sub

    Private Sub CloseAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCloseAllWindows.Click
        'Closes all Child Forms
        Dim ChildForm As Form
        ' MdiChildren returns an array, so closing children inside the loop does not disturb the
        ' iteration. Only the shown ones are closed: Close disposes a child that was never shown,
        ' and the program keeps reusing every child.
        For Each ChildForm In Me.MdiChildren
            If ChildForm.Visible Then ChildForm.Close()
        Next ChildForm

    End Sub

    ''' <summary>
    ''' The About form is disposed after its dialog closes.
    ''' </summary>
    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        'Displays the About Dialog
        frmAboutBox.ShowDialog(Me)
        frmAboutBox.Dispose()

    End Sub

    ''' <summary>
    ''' Sends one short ASCII datagram from local port 54322 to a fixed endpoint, then checks 51
    ''' times for a reply, each check after an empty counting loop; any reply overwrites B.
    ''' </summary>
    Private Sub Button2_ClickDELME(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '''''''''''''''''''''''''''DELME

        Dim i, j As UInt16
        ''''''''network code
        Dim U As New System.Net.Sockets.UdpClient(54322)

        Dim Ip As System.Net.IPAddress = System.Net.IPAddress.Parse("192.168.1.123") ' server ip
        Dim Port As Integer = 54322 ' local port
        Dim ep As New System.Net.IPEndPoint(Ip, Port)
        U.Connect(ep) 'connect to server
        Dim B() As Byte = System.Text.Encoding.ASCII.GetBytes("Hello")
        U.Send(B, B.Length)

        For i = 0 To 50
            For j = 0 To 30000
            Next

            If U.Available > 0 Then
                B = U.Receive(ep)
            End If
        Next

        U.Close()

    End Sub



    ''' <summary>
    ''' Builds the form in a fixed order. The child-form arrays are allocated, and the default font
    ''' is set before InitializeComponent. Data, directories and the config file are loaded before
    ''' setupMenus. setupFlag stays True until frmMain_Load clears it.
    ''' </summary>
    Public Sub New()
        myProcess = New System.Diagnostics.Process()
        frmIgnitionGrid = New frmGrid(2)
        ' VB array bounds are upper indexes, so this gives 3 display slots (0 to 2), frmCompA(1)
        ' gives 2 and frmUser(7) gives 8; frmMain_Load fills all of them.
        frmDisplayArray = New frmDisplay(2) {}
        frmIgnitionFactors = New frmFactors(False)
        frmCompArray = New frmCompA(1) {}
        frmUserArray = New frmUser(7) {}
        myHelp = New MyHelpProvider()
        setupFlag = True

        ' This call is required by the Windows Form Designer.
        Dim graphics As System.Drawing.Graphics
        Dim dpi As Integer
        Dim myFontScaler As Single

        Me.Font = New Drawing.Font("Arial", 8)

        InitializeComponent()
        ' Make the scaling slightly independant of the displayed dpi of the system.
        graphics = Me.CreateGraphics()
        ' Font sizes are scaled by 96 / DPI to keep text at a similar pixel size: at 120 DPI the
        ' factor is 0.8, so fontSize10 becomes 8.
        dpi = graphics.DpiX
        graphics.Dispose()
        myFontScaler = 96 / dpi
        fontSize10 = 10 * myFontScaler
        fontSize12 = 12 * myFontScaler
        fontSize8 = 8 * myFontScaler
        fontSize9 = 9 * myFontScaler

        SetMainBackGroundColor(OFFLINE_COLOR)

        ' Add any initialization after the InitializeComponent() call.
        InitData()

        resetDirectories()              ' set directory combo to startup

        ReadConfigFile()

        setupMenus()

        ' The checkbox is added in code rather than by the designer, and its CheckedChanged
        ' handler is attached right after.
        toolStripGradientEnable = New MyToolStripCheckBox()
        ToolStrip2.Items.Add(toolStripGradientEnable)
        toolStripGradientEnable.Text = "Enable Gradient"

        AddHandler toolStripGradientEnable.CheckedChanged, AddressOf toolStripGradientEnableCheckChanged

        ' The three tool strips are laid side by side from the left, each starting one pixel after
        ' the previous one ends.
        ToolStrip.Left = 1
        ToolStrip2.Left = 1 + ToolStrip.Left + ToolStrip.Width
        ToolStrip1.Left = 1 + ToolStrip2.Left + ToolStrip2.Width

    End Sub

    ''' <summary>
    ''' Only the MdiClient, the area behind the child windows, gets the colour; New starts it at
    ''' OFFLINE_COLOR.
    ''' </summary>
    Public Sub SetMainBackGroundColor(ByVal myColor As System.Drawing.Color)
        Dim ctl As Control
        For Each ctl In Me.Controls
            If TypeOf ctl Is MdiClient Then ctl.BackColor = myColor
        Next
    End Sub

    Private Sub MenuAWBcomp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OpenComp()
    End Sub

    Private Sub Menu3dFuel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Open3dFuelPlot()
    End Sub

    Private Sub MenuSetupSensors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSetupSensors.Click
        OpenSensor()
    End Sub

    Private Sub MenuOutputDiagnostics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOutputDiagnostics.Click
        OpenOutputDiagnostics()
    End Sub

    Private Sub MenuInputDiagnostics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuInputDiagnostics.Click
        OpenInputDiagnostics()
    End Sub

    Private Sub Menu3dIgnition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu3dIgnition.Click
        Open3dIgnitionPlot()
    End Sub

    Private Sub MenuSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSetup.Click
        OpenSetup()
    End Sub

    Private Sub MenuSetupTables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSetupTables.Click
        OpenTables()
    End Sub

    ''' <summary>
    ''' The button and the menu item do the same thing: open the ignition grid and display window 0.
    ''' </summary>
    Private Sub IgnitionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IgnitionButton.Click
        OpenIgnitionGrid()
        openDisplay(0)
    End Sub

    Private Sub MenuIgnition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuIgnition.Click
        OpenIgnitionGrid()
        openDisplay(0)
    End Sub

    Private Sub MenuData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuData.Click
        OpenDataGrid()
    End Sub

End Class
