' Handles the main MDI form's menu and toolbar events. Most handlers only forward to open helpers
' elsewhere in the class, but a few do real work: hiding the focused child window, capturing the
' form to the clipboard and printing it, rebooting the ECU, importing data from a peLog file, and
' pushing a CAN bus rate change to the ECU. windowWithFocus is shared state read by
' closeCurrentWindow and the gradient toolbar handlers. bmpScreen is written by the clipboard copy
' and read by the print page handler, so a copy must come before printing anything useful.
' toolStripGradientCheckedChangeFlag and setupCanFlag let code set a control without its change
' handler reacting, and MyHelpProvider sends help requests through frmMain.displayHelp.
Option Explicit On
Imports System.Linq.Enumerable
Imports System.IO
Imports System.IO.Ports

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Makes the system form an MDI child of this window before showing it, then raises it above
    ''' the other children in case it was already open behind them.
    ''' </summary>
    Private Sub menuSystemInfo_Click(sender As Object, e As EventArgs) Handles menuSystemInfo.Click
        frmSystem.MdiParent = Me
        frmSystem.Show()
        frmSystem.BringToFront()
    End Sub

    Private Sub menu2DGraph_Click(sender As Object, e As EventArgs) Handles menu2DGraph.Click
        Open2dGraph()
    End Sub

    Private Sub menu3dGraph_Click(sender As Object, e As EventArgs) Handles menu3dGraph.Click
        Open3dGraph()
    End Sub

    Private Sub menuEthernetSetup_Click(sender As Object, e As EventArgs) Handles menuEthernetSetup.Click
        OpenEthernetSetup()
    End Sub

    ''' <summary>
    ''' The eight menuUser handlers have no Handles clause, so they run only if attached with
    ''' AddHandler; each passes its slot number straight to openUser.
    ''' </summary>
    Private Sub menuUser0_Click(sender As Object, e As EventArgs)
        openUser(0)
    End Sub

    Private Sub menuUser1_Click(sender As Object, e As EventArgs)
        openUser(1)
    End Sub

    Private Sub menuUser2_Click(sender As Object, e As EventArgs)
        openUser(2)
    End Sub

    Private Sub menuUser3_Click(sender As Object, e As EventArgs)
        openUser(3)
    End Sub

    Private Sub menuUser4_Click(sender As Object, e As EventArgs)
        openUser(4)
    End Sub

    Private Sub menuUser5_Click(sender As Object, e As EventArgs)
        openUser(5)
    End Sub

    Private Sub menuUser6_Click(sender As Object, e As EventArgs)
        openUser(6)
    End Sub

    Private Sub menuUser7_Click(sender As Object, e As EventArgs)
        openUser(7)
    End Sub

    Private Sub menuUserCut_Click(sender As Object, e As EventArgs) Handles menuUserCut.Click
        OpenAnalog1()
    End Sub

    Private Sub menuSetupLight_Click(sender As Object, e As EventArgs) Handles menuSetupLight.Click
        OpenLight()
    End Sub
    ''' <summary>
    ''' Refreshes the three user comp menu captions from engineData.user slots 0 to 2, so it must
    ''' run again whenever that data is replaced, as importFromDataAcq does.
    ''' </summary>
    Public Sub setupMenus()
        menuUserComp1.Text = getUserText(0)
        menuUserComp2.Text = getUserText(1)
        menuUserComp3.Text = getUserText(2)
    End Sub
    ''' <summary>
    ''' Builds a caption from a zero-based slot shown one-based: slot 0 with channel
    ''' USER_CHANNEL_NONE gives "U1 Comp: Not Defined", otherwise "U1 Comp: " followed by the
    ''' trimmed nameString.
    ''' </summary>
    Private Function getUserText(ByVal index As Byte) As String
        If engineData.user(index).channel = USER_CHANNEL_NONE Then
            getUserText = "U" + CStr(index + 1) + " Comp: Not Defined"
        Else
            getUserText = "U" + CStr(index + 1) + " Comp: "
            getUserText = getUserText + Trim(engineData.user(index).nameString)

        End If
    End Function

    ''' <summary>
    ''' Hides, rather than closes, the child form whose numeric code is in windowWithFocus, then
    ''' clears that code's open flag in saveWindow so the saved window state no longer counts it as
    ''' open.
    ''' </summary>
    Public Sub closeCurrentWindow()
        Dim focusTracked As Int32
        Dim windowFoundFlag As Boolean
        ' Works from a local copy so the whole Select and the saveWindow update use the same code
        ' even if windowWithFocus changes meanwhile.
        focusTracked = windowWithFocus
        windowFoundFlag = True
        Select Case focusTracked
            Case 3
                frmData.Visible = False
            Case 2
                frmIgnitionGrid.Visible = False
            Case 26
                frmRealTimePlot.Visible = False
            Case 4
                frmSetup.Visible = False
            Case 9
            Case 78
                frmCanBus.Visible = False
            Case 8
                frmTriggerDiagnostics.Visible = False
            Case 11
                frmCylinderIgnition.Visible = False
            Case 52
                frmAnalog1.Visible = False
            Case 15
                frmTables.Visible = False
            Case 13
                frmDigitalInput.Visible = False
            Case 14
                frmOutput.Visible = False
            Case 7
                frmOutputDiagnostics.Visible = False
            Case 69
                frmDigitalNames.Visible = False
            Case 5
                frm3DFuelPlot.Visible = False
            Case 6
                frm3DIgnitionPlot.Visible = False
            Case 29
                frm3DLambdaCorrection.Visible = False
            Case 28
                frm3DLambdaDesired.Visible = False
            Case 17
                frmIgnitionFactors.Visible = False
            Case 18
                frmStatus.Visible = False
            Case 70
                frmStatus1.Visible = False
            Case 21
                frmDataAcqSetup.Visible = False
            Case 22
                frmInputDiagnostics.Visible = False
            Case 76
                frmStart.Visible = False
            Case 32
                frmSensor.Visible = False
            Case 33
                frmDataUser.Visible = False
            Case 34
                frmSetupUserData.Visible = False
            Case 20
                frmSystemColors.Visible = False
            Case 45
                frmNotes.Visible = False
            Case 54
            Case 55
                frmExtra.Visible = False
            Case 56
            Case 57
                frm3dGraph.Visible = False
            Case 12
                frmLight.Visible = False
            Case 46
                frmCompArray(0).Visible = False
            Case 47
                frmCompArray(1).Visible = False
            Case 83
                frmCompArray(0).Visible = False
            Case 60
                frmUserArray(0).Visible = False
            Case 61
                frmUserArray(1).Visible = False
            Case 62
                frmUserArray(2).Visible = False
            Case 63
                frmUserArray(3).Visible = False
            Case 64
                frmUserArray(4).Visible = False
            Case 65
                frmUserArray(5).Visible = False
            Case 66
                frmUserArray(6).Visible = False
            Case 67
                frmUserArray(7).Visible = False
            Case 72
                frmDisplayArray(0).Visible = False
            Case 73
                frmDisplayArray(1).Visible = False
            Case 74
                frmDisplayArray(2).Visible = False
            Case 82
                frmChargeTime.Visible = False
            Case 75
                frmSlider.Visible = False

            Case 87
                frmDigitalInputModify.Visible = False
            Case 49
                frmRelay.Visible = False
            Case 58
                frmEthernetSetup.Visible = False
            Case 96
                frmPinout.Visible = False
            ' Zero is treated as no match, but unlike unknown codes it is not printed to debug
            ' output.
            Case 0
                windowFoundFlag = False
            Case Else
                windowFoundFlag = False
                Debug.Print("unknown Window   " + CStr(focusTracked))
        End Select
        ' The saveWindow entry is touched only for a matched code, so zero and unknown codes never
        ' index into saveWindow.
        If windowFoundFlag Then
            saveWindow(focusTracked).open = False
        End If
    End Sub

    Private Sub menuCloseCurrentWindow_Click(sender As Object, e As EventArgs) Handles menuCloseCurrentWindow.Click
        closeCurrentWindow()
    End Sub

    Private Sub menuDebug_Click(sender As Object, e As EventArgs) Handles menuDebug.Click
        frmDebug.MdiParent = Me
        frmDebug.Show()
        frmDebug.displayString("Debug Start", True)
    End Sub

    Private Sub menuStatus1_Click(sender As Object, e As EventArgs) Handles menuStatus1.Click
        OpenStatus1()
    End Sub

    Private Sub menuDisplay_Click(sender As Object, e As EventArgs) Handles menuDisplay0.Click
        openDisplay(0)
    End Sub

    Private Sub menuDisplay1_Click(sender As Object, e As EventArgs) Handles menuDisplay1.Click
        openDisplay(1)
    End Sub

    Private Sub menuDisplay2_Click(sender As Object, e As EventArgs) Handles menuDisplay2.Click
        openDisplay(2)
    End Sub

    Private Sub menuTuningSlider_Click(sender As Object, e As EventArgs) Handles menuTuningSlider.Click
        openSlider()
    End Sub

    Private Sub menuStartingComp1_Click(sender As Object, e As EventArgs) Handles menuStartingComp.Click
        openStart()
    End Sub

    Private Sub menuCopyToClipboard_Click(sender As Object, e As EventArgs) Handles menuCopyToClipboard.Click
        ' Processes pending messages first so the form can repaint after the menu closes, before
        ' screen pixels are read.
        Application.DoEvents()
        Dim formRectangle As Rectangle
        formRectangle = New Rectangle
        formRectangle.Width = Me.Width
        formRectangle.Height = Me.Height
        formRectangle.X = Me.Top
        formRectangle.Y = Me.Left
        ' Releases the previous capture before replacing it; the field is kept rather than
        ' disposed at the end because the print handler draws from it later.
        If bmpScreen IsNot Nothing Then
            bmpScreen.Dispose()
        End If
        ' The bitmap matches the form's outer size, so it includes the border and title bar as
        ' they appear on screen.
        bmpScreen = New Bitmap(formRectangle.Width, formRectangle.Height, Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(bmpScreen)
        ' Copies screen pixels into the bitmap starting at its top-left corner; the Graphics
        ' object is disposed immediately, while the bitmap lives on for the clipboard and
        ' printing.
        g.CopyFromScreen(formRectangle.Top, formRectangle.Left, 0, 0, formRectangle.Size, CopyPixelOperation.SourceCopy)
        g.Dispose()
        My.Computer.Clipboard.SetImage(bmpScreen)
        myMsgBox("Display copied to the clipboard.", myMsgBoxType.Ok, False)
    End Sub

    Private Sub menuPrintClipBoard_Click(sender As Object, e As EventArgs) Handles menuPrintClipBoard.Click
        ' Prints whatever image the last Copy to Clipboard stored in bmpScreen, not the
        ' clipboard's current contents.
        PrintDialog1.Document = PrintDocument1
        If (PrintDialog1.ShowDialog() = DialogResult.OK) Then
            ' With no printer installed Print throws; that is reported in a message.
            Try
                PrintDocument1.Print()
            Catch ex As Exception
                myMsgBox("Can't print!" & vbNewLine & vbNewLine & ex.Message, myMsgBoxType.Ok, False)
            End Try
        End If
    End Sub

    Private Sub printDocument1_PrintPage(sender As Object, e As Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        ' Draws the captured bitmap at the page's top-left corner as a single page; HasMorePages
        ' is left False, so printing stops after this page.
        e.Graphics.DrawImage(bmpScreen, 0, 0)
    End Sub

    Private Sub menuHelpChm_Click(sender As Object, e As EventArgs) Handles menuHelpChm.Click
        displayHelp(CStr(10001))
    End Sub

    Private Sub menuResetStartup_Click(sender As Object, e As EventArgs) Handles menuResetStartup.Click
        ' Only sets the flags; nothing is shown here, so the screens reappear wherever those flags
        ' are next read.
        displaySplashScreenFlag = True
        displayOfflineScreenFlag = True
    End Sub

    ''' <summary>
    ''' Acts only when window code 2, the ignition grid, has focus. If the enable check box is off,
    ''' it is checked with the suppression flag raised so toolStripGradientEnableCheckChanged
    ''' returns early, leaving enableGradient(True, True) as the only call to the grid.
    ''' </summary>
    Private Sub toolStripGradientButton_Click(sender As Object, e As EventArgs) Handles toolStripGradientButton.Click
        Dim windowToSave As Int32
        windowToSave = windowWithFocus
        Select Case windowToSave
            Case 2
                If Not toolStripGradientEnable.Checked Then
                    toolStripGradientCheckedChangeFlag = True
                    toolStripGradientEnable.Checked = True
                    toolStripGradientCheckedChangeFlag = False
                End If
                frmIgnitionGrid.enableGradient(True, True)
            Case Else
                ' meaning the tool strip button is not enabled
        End Select
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only if attached with AddHandler; it returns at once while
    ''' code is changing the check state, and otherwise passes the new state to the grid with False
    ''' as the first argument.
    ''' </summary>
    Private Sub toolStripGradientEnableCheckChanged(sender As Object, e As EventArgs)
        If toolStripGradientCheckedChangeFlag Then
            Exit Sub
        End If
        Dim windowToSave As Int32
        windowToSave = windowWithFocus
        Select Case windowToSave
            Case 2
                frmIgnitionGrid.enableGradient(False, toolStripGradientEnable.Checked)
            Case Else
                ' meaning the tool strip button is not enabled
        End Select
    End Sub

    Private Sub TuningSliderButton_Click(sender As Object, e As EventArgs) Handles TuningSliderButton.Click
        openSlider()
    End Sub

    Private Sub menuChargeTime_Click(sender As Object, e As EventArgs) Handles menuChargeTime.Click
        openChargeTime()
    End Sub

    ''' <summary>
    ''' Requires the ECU to be online and a Yes answer. After the reboot command the online flag is
    ''' cleared and the status bar refreshed, then FindEcu(True) runs; windows are set up again only
    ''' if ecuOnline is True once FindEcu returns.
    ''' </summary>
    Public Sub reBootEcu()
        If ecuOnline Then
            Dim answer As myMsgBoxAnswer
            answer = myMsgBox("ReBoot ECU? data not saved will be lost!", myMsgBoxType.YesNo, False)
            If answer = myMsgBoxAnswer.Yes Then
                frmEthernet.SendReboot()
                ecuOnline = False
                UpdateStatusBar()
                FindEcu(True)
                If ecuOnline Then
                    SetupAllWindows()
                    UpdateStatusBar()
                End If


            End If
        Else
            myMsgBox("ECU must be online!", myMsgBoxType.Ok, False)
        End If
    End Sub


    Private Sub menuReBoot_Click_1(sender As Object, e As EventArgs) Handles menuReBoot.Click
        reBootEcu()
    End Sub

    Private Sub menuUserDigitalInputs_Click(sender As Object, e As EventArgs) Handles menuUserDigitalInputs.Click
        OpenDigitalInputModify()
    End Sub

    Private Sub menuImportFromDataAcq_Click(sender As Object, e As EventArgs) Handles menuImportFromDataAcq.Click
        ' The dialog starts in directoryForCsv and lists peLog files by default, with an All Files
        ' option.
        Dim OpenFileDialog1 As New OpenFileDialog()
        OpenFileDialog1.InitialDirectory = directoryForCsv
        OpenFileDialog1.Filter = "peLog Files (*.peLog)|*.peLog|All Files (*.*)|*.*"
        If OpenFileDialog1.ShowDialog(Me) = DialogResult.OK Then
            Dim fullPath As String
            fullPath = OpenFileDialog1.FileName
            ' Remembers the chosen file's folder so the next import dialog opens there.
            directoryForCsv = Path.GetDirectoryName(fullPath)
            importFromDataAcq(fullPath)
        End If
    End Sub

    ''' <summary>
    ''' Reads a peLog file in two stages: frmDataAcqSetup.readPlotDataFromBinaryFile first, then
    ''' ReadDataFromFile from offset 0 with dataAcqFileLength + 1 as its last argument. The ECU data
    ''' read is tried only if the first stage succeeds, and each stage's failure has its own
    ''' message.
    ''' </summary>
    Private Sub importFromDataAcq(FileName As String)
        Dim readLoggedDataFromNTFlag As Boolean
        readLoggedDataFromNTFlag = frmDataAcqSetup.readPlotDataFromBinaryFile(FileName)
        If readLoggedDataFromNTFlag Then
            readLoggedDataFromNTFlag = ReadDataFromFile(FileName, 0, dataAcqFileLength + 1)
            If readLoggedDataFromNTFlag Then
                ' After a successful read, data is checked first, then menu captions, windows and
                ' the status bar are refreshed, so every view reflects the checked data.
                CheckForBadData()
                setupMenus()
                SetupAllWindows()
                UpdateStatusBar()
                myMsgBox("ECU Data has been read from the peLog file!", myMsgBoxType.Ok, False)
            Else
                myMsgBox("An error occured while reading ECU Data from the peLog file!", myMsgBoxType.Ok, False)
            End If
        Else
            myMsgBox("An error occured while reading the peLog file!", myMsgBoxType.Ok, False)
        End If
    End Sub

    Private Sub menuFileCompare_Click(sender As Object, e As EventArgs) Handles menuFileCompare.Click
        frmCompare.Visible = True
    End Sub


    Private Sub menuViewer_Click(sender As Object, e As EventArgs) Handles menuViewer.Click
        ' Looks for a running process by name and starts peViewer only if none is found; start
        ' failures, such as the program not being found, are caught and their message shown.
        Dim processName As String = "peViewer"
        Dim p() As Process = Process.GetProcessesByName(processName)
        If p.Length = 0 Then
            Try
                Process.Start(processName)
            Catch ex As Exception
                myMsgBox(ex.Message, myMsgBoxType.Ok, False)
            End Try
        Else
            myMsgBox("peViewer is already running!", myMsgBoxType.Ok, False)
        End If
    End Sub

    Private Sub menuSpecialDiagnostics_Click(sender As Object, e As EventArgs) Handles menuSpecialDiagnostics.Click
        ' Delegates straight to the Ethernet form; nothing is shown here unless ReadDiagnostic
        ' shows it.
        frmEthernet.ReadDiagnostic()
    End Sub

    Private Sub menuUserComp1_Click(sender As Object, e As EventArgs) Handles menuUserComp1.Click
        openUser(0)
    End Sub

    Private Sub menuUserComp2_Click(sender As Object, e As EventArgs) Handles menuUserComp2.Click
        openUser(1)
    End Sub

    Private Sub menuUserComp3_Click(sender As Object, e As EventArgs) Handles menuUserComp3.Click
        openUser(2)
    End Sub


    ''' <summary>
    ''' Has no Handles clause; the menu item is wired to menuDataAcqusition_Click_1, which does the
    ''' same thing.
    ''' </summary>
    Private Sub menuDataAcqusition_Click(sender As Object, e As EventArgs)
        OpenDataAcquisition()
    End Sub

    ''' <summary>
    ''' Needs a positive result from getDirectory. fileName starts empty and goes to getLastFile,
    ''' and getPcFile runs only if that returns True. createOldDirectory runs whenever the directory
    ''' check passes, whether or not the file steps succeed, and file-step failures show no message.
    ''' </summary>
    Private Sub menuDisplayLast_Click(sender As Object, e As EventArgs) Handles menuDisplayLast.Click
        Dim result As Boolean
        Dim fileName As String
        Dim directoryFlag As Int32
        fileName = ""
        directoryFlag = frmDataAcqSetup.getDirectory()
        If directoryFlag > 0 Then
            result = frmDataAcqSetup.getLastFile(fileName)
            If result Then
                result = frmDataAcqSetup.getPcFile(fileName)
            End If
            frmDataAcqSetup.createOldDirectory()
        Else
            myMsgBox("No Run Avalible!", myMsgBoxType.Ok, False)
        End If
    End Sub

    Private Sub menuDataAcqusition_Click_1(sender As Object, e As EventArgs) Handles menuDataAcqusition.Click
        OpenDataAcquisition()
    End Sub
    ''' <summary>
    ''' Sets up the CAN bus window and raises it above the other MDI children.
    ''' </summary>
    Private Sub openCanBus()
        frmCanBus.SetupWindow()
        frmCanBus.BringToFront()
    End Sub

    Private Sub menuGetHelp_Click(sender As Object, e As EventArgs) Handles menuGetHelp.Click
        ' Opens the help request form modally with this form as owner, blocking the main window
        ' until it closes.
        frmGetHelp.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Public so other code can open the pinout window the same way this menu does.
    ''' </summary>
    Public Sub openPinOut()
        frmPinout.SetupWindow()
        frmPinout.BringToFront()
    End Sub

    Private Sub menuPinout_Click(sender As Object, e As EventArgs) Handles menuPinout.Click
        openPinOut()
    End Sub
    ''' <summary>
    ''' Selects the combo entry whose index equals engineData.canBusRate; for example, a stored rate
    ''' of 2 selects the third entry. The flag is raised around the assignment so the change handler
    ''' does not write the same value back to the ECU.
    ''' </summary>
    Public Sub setupCan()
        Debug.Print("------------------ setupCan --------------------- ")
        setupCanFlag = True
        canBusCombo.SelectedIndex = engineData.canBusRate
        setupCanFlag = False
    End Sub

    ''' <summary>
    ''' Only user changes reach the body. A new rate is stored as a Byte and sent with
    ''' WriteSetupBlock, while picking the rate already stored sends nothing.
    ''' </summary>
    Private Sub canBusCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles canBusCombo.SelectedIndexChanged
        If Not setupCanFlag Then
            If engineData.canBusRate <> canBusCombo.SelectedIndex Then
                engineData.canBusRate = CByte(canBusCombo.SelectedIndex)
                Debug.Print("sel " + CStr(canBusCombo.SelectedIndex))
                frmEthernet.WriteSetupBlock()
            End If
        End If
    End Sub
End Class
''' <summary>
''' Replaces the help text lookup so that asking for help on a control opens help through
''' frmMain.displayHelp, using the help string stored for that control as the key.
''' </summary>
Public Class MyHelpProvider
    Inherits HelpProvider
    Public Overrides Function GetHelpString(ByVal ctl As Control) As String
        Dim href As String = Nothing
        href = MyBase.GetHelpString(ctl).ToString()
        ' Passes the stored string on and returns an empty string instead of the stored text, so
        ' the key itself is not handed back to the caller as help text.
        frmMain.displayHelp(href)
        Return ""
    End Function
End Class
