''' <summary>
''' Drives a firmware update of an ECU over UDP from a form. The user picks a .peb file, its header
''' is checked, and then one of two upload sequences runs. Button1 pings the P1 processor. If it
''' answers in ECU mode, its boot sector is erased and it is pinged again until it reports boot
''' mode; then its flash is erased, write setup is sent, the file's records are streamed and a
''' reboot is sent. Button2 needs P1 in ECU mode and does the same for P2 through the SendP2
''' functions and P2LoadCode. Every exchange is a short frame starting with "PE" and a command
''' letter, sent through frmEthernet's UDP clients and answered synchronously, with progress
''' appended to TextBox1. verifyFileType copies the chosen path into the shared
''' firmwareUpdateFileName, so it must run before the loaders reread that file.
''' </summary>
Public Class frmLoad


    'private variables
    Private windowNumber As Integer

    Public bootLoaderFoundFlag As Boolean




    Public ecuFoundFlag As Boolean


    ''' <summary>
    ''' Result codes of FindEcu. SendP2Hello reuses 1 and 2 for the P2 boot and ECU replies, which
    ''' is why Button2_Click selects on the literals 1 and 2.
    ''' </summary>
    Private Const MODE_BOOT_P1 = 1
    Private Const MODE_ECU_P1 = 2
    Private Const MODE_NOT_FOUND = 3

    ''' <summary>
    ''' Result codes of verifyFileType. Both button handlers show a message only for
    ''' FILE_TYPE_WRONG; the other failures either showed their own message inside verifyFileType or
    ''' show nothing.
    ''' </summary>
    Private Const FILE_NOT_FOUND = 0
    Private Const FILE_OK = 1
    Private Const FILE_TYPE_WRONG = 2
    Private Const FILE_NOT_SELECTED = 3
    Private Const FILE_ERROR = 4


    ''' <summary>
    ''' Counts Timer1 ticks since restoreButtons started the timer; reset to 0 on each
    ''' restoreButtons call.
    ''' </summary>
    Private timerCounter As Integer


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Me.DoubleBuffered = True
        ' The log box is output only, and it takes the file box's colour so it does not look
        ' greyed out while read-only.
        TextBox1.ReadOnly = True
        TextBox1.BackColor = FileTextBox.BackColor


        Me.DoubleBuffered = True

        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)

    End Sub


    ''' <summary>
    ''' Pings the P1 processor and classifies its reply. The reply must be exactly 16 bytes, start
    ''' with "PEh", and carry "B1" (boot loader) or "E1" (running ECU code) at bytes 4 and 5. Every
    ''' other case logs its reason and returns MODE_NOT_FOUND.
    ''' </summary>
    Public Function FindEcu() As Byte
        'finds, texts, returns what ever is online


        Dim returnByteValue, errorCode As Byte
        Dim msgPing(4) As Byte
        Dim byteData() As Byte
        ' A one-element array stands in for a failed receive, so a reply length of 1 below means a
        ' timeout or socket error rather than real data.
        Dim byteDataFail() As Byte = New Byte(0) {}


        ' This flag is only cleared here and is not set again in this method.
        bootLoaderFoundFlag = False

        'P1 Query

        msgPing(0) = AscW("P")
        msgPing(1) = AscW("E")
        msgPing(2) = AscW("h")
        msgPing(3) = &H7C
        msgPing(4) = &H0

        ' The ping frame is five bytes: "PEh", command byte &H7C, then a zero.
        frmEthernet.sendingUdpClient.Send(msgPing, msgPing.Length)

        Try

            ' Blocks until a datagram arrives or the client's receive timeout throws. The
            ' exception is swallowed and replaced with the one-byte fail array.
            byteData = frmEthernet.receivingUdpClient.Receive(frmEthernet.myIpEndPoint)

        Catch
            byteData = byteDataFail
        End Try

        returnByteValue = MODE_NOT_FOUND

        ' A reply that is really one byte long is also reported as "not found", because it cannot
        ' be told apart from the fail array.
        If byteData.Length = 1 Then
            TextBox1.Text = TextBox1.Text & "ECU Not Found" & vbCrLf
        Else
            'check length of message
            If byteData.Length = 16 Then
                'check message type
                If (byteData(0) = AscW("P")) And (byteData(1) = AscW("E")) And (byteData(2) = AscW("h")) Then
                    'check id string for boot or ecu
                    If (byteData(4) = AscW("B")) And (byteData(5) = AscW("1")) Then

                        TextBox1.Text = TextBox1.Text & "BootLoad Mode" & vbCrLf
                        returnByteValue = MODE_BOOT_P1
                    ElseIf (byteData(4) = AscW("E")) And (byteData(5) = AscW("1")) Then
                        TextBox1.Text = TextBox1.Text & "ECU Mode" & vbCrLf
                        returnByteValue = MODE_ECU_P1
                    Else
                        TextBox1.Text = TextBox1.Text & "Invalid Response" & vbCrLf


                    End If
                Else
                    TextBox1.Text = TextBox1.Text & "Incorrect Message Data" & vbCrLf
                End If
            Else
                TextBox1.Text = TextBox1.Text & "Incorrect Message Length" & vbCrLf
            End If

        End If

        Return returnByteValue

    End Function

    ''' <summary>
    ''' Disables both update buttons so a second upload cannot start while one is running;
    ''' restoreButtons re-enables them after a delay.
    ''' </summary>
    Public Sub hideButtons()
        'hide the buttons
        Button1.Enabled = False
        Button2.Enabled = False

    End Sub

    ''' <summary>
    ''' Does not enable the buttons directly. It restarts the tick count so that Timer1_Tick enables
    ''' them a few seconds after the operation ends.
    ''' </summary>
    Public Sub restoreButtons()
        'activates timer 1
        Timer1.Interval = 100
        timerCounter = 0
        Timer1.Enabled = True

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        'run every 100 ms and enable buttons after 4.5 seconds
        timerCounter = timerCounter + 1
        ' With a 100 ms interval the buttons come back on the 46th tick, about 4.6 seconds after
        ' restoreButtons, and the timer stops itself.
        If timerCounter > 45 Then
            Timer1.Enabled = False
            Button1.Enabled = True
            Button2.Enabled = True

        End If

    End Sub


    ''' <summary>
    ''' Updates the P2 processor. The path is: check the file, see P1 in ECU mode via FindEcu, then
    ''' use the P2 hello reply to pick erase-and-load directly (P2 already in its boot loader) or
    ''' erase the P2 boot sector and wait for P2 to come back in boot mode first.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim returnByteValue As Byte
        Dim flashSuccessFlag As Boolean
        Dim responseByte As Integer

        Dim sendCounter As Byte

        returnByteValue = verifyFileType()

        ' superUserFlag lets a file that failed the type check go on. The filename check below
        ' still stops an empty selection.
        If returnByteValue = FILE_OK Or superUserFlag Then


            ' Any pending tuning changes are handled before the flag is cleared, so the update
            ' does not leave unsaved-data state behind.
            Call frmMain.CheckDataChanged()
            dataChangedFlag = False

            'hide buttons
            Call hideButtons()

            ' verifyFileType has just copied FileTextBox into firmwareUpdateFileName, so this
            ' tests what the user typed or browsed to.
            If firmwareUpdateFileName <> "" And firmwareUpdateFileName <> " " Then

                TextBox1.Text = "Searching for ECU" & vbCrLf
                ' Lets the form repaint the log before the blocking UDP calls that follow.
                Application.DoEvents()

                ' Marks the ECU as offline for the rest of the program while the update runs.
                ecuOnline = False
                Call frmMain.UpdateStatusBar()


                returnByteValue = FindEcu()


                ' P2 is only contacted when P1 runs its normal code. A P1 in boot mode gets the
                ' message below, and no reply at all only leaves the log text from FindEcu.
                If returnByteValue = MODE_ECU_P1 Then
                    responseByte = SendP2Hello()
                    Select Case responseByte
                        Case 1
                            TextBox1.Text = TextBox1.Text & "Bootload Mode (P2)" & vbCrLf
                            TextBox1.Text = TextBox1.Text & "Erase Flash (P2)" & vbCrLf
                            ' SendP2EraseFlash returns 255 or 0 as a Byte, which becomes True or
                            ' False here.
                            flashSuccessFlag = SendP2EraseFlash()

                            If flashSuccessFlag Then
                                Call P2LoadCode()
                            Else
                                TextBox1.Text = TextBox1.Text & vbCrLf & "Upload Fail! (13) " & vbCrLf
                            End If

                        Case 2

                            TextBox1.Text = TextBox1.Text & "ECU Mode (P2) " & vbCrLf

                            ' The erase reply is stored but not checked. Success is judged by P2
                            ' coming back in boot mode.
                            responseByte = SendP2EraseBootSector()

                            TextBox1.Text = TextBox1.Text & "Waiting for P2 " & vbCrLf

                            Call frmMain.Delay(1)

                            ' Asks again up to five more times, one Delay(1) apart, while P2 gives
                            ' no reply (0). A reply of 2 (still ECU mode) ends the loop at once
                            ' and falls to failure code 10.
                            sendCounter = 0
                            responseByte = SendP2Hello()
                            While responseByte = 0 And sendCounter < 5
                                sendCounter = sendCounter + 1
                                TextBox1.Text = TextBox1.Text & "Waiting for P2 " & vbCrLf
                                Call frmMain.Delay(1)

                                responseByte = SendP2Hello()
                            End While

                            ' Only a boot-mode answer (1) from P2 lets the erase and load go
                            ' ahead.
                            If responseByte = 1 Then
                                TextBox1.Text = TextBox1.Text & "Bootload Mode (P2)" & vbCrLf
                                TextBox1.Text = TextBox1.Text & "Erase Flash (P2)" & vbCrLf
                                flashSuccessFlag = SendP2EraseFlash()

                                If flashSuccessFlag Then
                                    Call P2LoadCode()
                                Else
                                    TextBox1.Text = TextBox1.Text & vbCrLf & "Upload Fail! (12) " & vbCrLf
                                End If
                            Else
                                TextBox1.Text = TextBox1.Text & vbCrLf & "Upload Fail! (10) " & vbCrLf
                            End If


                        Case Else
                            TextBox1.Text = TextBox1.Text & vbCrLf & "Upload Fail! (11) " & vbCrLf

                    End Select


                End If

                ' A P1 already in its boot loader means it holds no running code to reach P2
                ' through, so the user is told to load P1 first.
                If returnByteValue = MODE_BOOT_P1 Then
                    frmMain.myMsgBox("P1 code Must be loaded first", myMsgBoxType.Critical, False)
                End If



            Else
                frmMain.myMsgBox("Please select a file!", myMsgBoxType.Critical, False)
            End If

            'restore buttons
            Call restoreButtons()


        Else

            Select Case returnByteValue
                Case FILE_OK

                Case FILE_ERROR

                Case FILE_NOT_SELECTED

                Case FILE_TYPE_WRONG
                    frmMain.myMsgBox("The file selected is for a differnet ECU!", myMsgBoxType.Critical, False)

            End Select

        End If

    End Sub


    ''' <summary>
    ''' Reads the selected file into memory and checks its header. Bytes 0 to 2 must be 80, 69, 32.
    ''' Bytes 31 and 32 must be 86 and 51. Bytes 70 and 71 must be 86 and 51 for a two-processor
    ''' ECU, or 78 and 65 when singleProcessorFlag is set.
    ''' </summary>
    Private Function verifyFileType() As Byte
        Dim returnByteValue As Byte

        Dim FileError As Exception
        Dim capturedBytes() As Byte
        Dim message As String


        ' Starts as FILE_ERROR, so an unreadable file or one of 101 bytes or fewer ends with that
        ' code.
        returnByteValue = FILE_ERROR

        ' Publishes the path for the later loaders, which read the file again by this name.
        firmwareUpdateFileName = FileTextBox.Text


        If firmwareUpdateFileName <> "" And firmwareUpdateFileName <> " " Then


            message = firmwareUpdateFileName
            Dim objFile As New System.IO.FileInfo(message)


            Try

                Using BR As New System.IO.BinaryReader(objFile.OpenRead())
                    ' ReadBytes takes the whole file length at once. FileInfo.Length is a Long and
                    ' is narrowed to the Integer count that ReadBytes expects.
                    capturedBytes = BR.ReadBytes(objFile.Length)
                End Using

            Catch FileError
                frmMain.myMsgBox("File Error!" & vbCrLf & vbCrLf & FileError.Message, myMsgBoxType.Critical, False)
                ' On a read error a two-byte array replaces the data, so the size test below fails
                ' and FILE_ERROR is kept without indexing out of range.
                ReDim capturedBytes(1)
                capturedBytes(1) = 0
                returnByteValue = FILE_ERROR

            End Try

            ' UBound over 100 means at least 102 bytes, which covers every header index tested
            ' below (highest 71).
            If UBound(capturedBytes) > 100 Then
                'checkfor data  PE
                If (capturedBytes(0) = 80) And (capturedBytes(1) = 69) And (capturedBytes(2) = 32) Then
                    'these exist as 86(V)51(3). P1 is at 0x1F. P2 is at 0x46

                    'check p1
                    If Not singleProcessorFlag Then
                        ' Two-processor files must carry the same marker at both offsets. Example:
                        ' bytes 31, 32, 70, 71 = 86, 51, 86, 51 gives FILE_OK, and 86, 51, 78, 65
                        ' gives FILE_TYPE_WRONG.
                        If (capturedBytes(31) = 86) And (capturedBytes(32) = 51) And (capturedBytes(70) = 86) And (capturedBytes(71) = 51) Then
                            returnByteValue = FILE_OK
                        Else
                            returnByteValue = FILE_TYPE_WRONG
                        End If

                    Else
                        If (capturedBytes(31) = 86) And (capturedBytes(32) = 51) And (capturedBytes(70) = 78) And (capturedBytes(71) = 65) Then
                            returnByteValue = FILE_OK
                        Else
                            returnByteValue = FILE_TYPE_WRONG
                        End If

                    End If


                Else 'no data
                    returnByteValue = FILE_ERROR
                End If

            End If

        Else
            frmMain.myMsgBox("Please select a file!", myMsgBoxType.Critical, False)
            returnByteValue = FILE_NOT_SELECTED

        End If

        Return returnByteValue

    End Function


    ''' <summary>
    ''' Updates the P1 processor after a warning that tuning data will be erased. If P1 runs its
    ''' code, its boot sector is erased and it is polled again; once it is in boot mode the code is
    ''' uploaded and a reboot is sent.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim returnByteValue As Byte
        Dim flashSuccessFlag As Boolean

        Dim msgAnswer As myMsgBoxAnswer

        Dim sendCounter As Byte

        returnByteValue = verifyFileType()

        If returnByteValue = FILE_OK Or superUserFlag Then

            msgAnswer = frmMain.myMsgBox("All tuning data will be erased! Be sure to save your tuning file to the PC before continuing." & vbCrLf & "Proceed with Update?", myMsgBoxType.YesNo, False)


            ' Declining the prompt skips restoreButtons as well, but the buttons were never
            ' disabled on that path.
            If msgAnswer = myMsgBoxAnswer.Yes Then
                dataChangedFlag = False
                'hide buttons
                Call hideButtons()


                If firmwareUpdateFileName <> "" And firmwareUpdateFileName <> " " Then

                    TextBox1.Text = "Updating ECU Code" & vbCrLf
                    frmMain.Cursor = Cursors.WaitCursor
                    Application.DoEvents()

                    ecuOnline = False
                    Call frmMain.UpdateStatusBar()

                    'find the boot loader
                    returnByteValue = FindEcu()
                    'sometimes it doesn't like being sent a message from a form still having focus on the ecu


                    Me.BringToFront()
                    'erase the boot sector if ecu is in ECU-P1 mode
                    If returnByteValue = MODE_ECU_P1 Then
                        ' The boot-sector erase gets no reply. The wait below gives the ECU time
                        ' to restart into its boot loader before the second FindEcu.
                        EraseBootSector()
                        TextBox1.Text = TextBox1.Text & "Wait" & vbCrLf
                        'delay and data

                        Dim i As Integer
                        ' 21 passes of Delay(2), each adding a dot to the log so the user can see
                        ' progress during the wait.
                        For i = 0 To 20
                            TextBox1.AppendText(".")
                            Call frmMain.Delay(2)
                        Next

                        Me.BringToFront()

                        TextBox1.Text = TextBox1.Text & vbCrLf
                        TextBox1.Text = TextBox1.Text & "Find Ecu" & vbCrLf
                        ' The result of this second ping replaces the first, so the upload below
                        ' runs only if P1 now reports boot mode.
                        returnByteValue = FindEcu()
                    End If


                    'sometimes it says its erasing then dies
                    'if ecu is in Bootloader mode, update code
                    If returnByteValue = MODE_BOOT_P1 Then
                        ' Reboot is sent only after a complete, acknowledged upload. A failed
                        ' upload leaves the ECU in its boot loader for another try.
                        flashSuccessFlag = UpLoadCode()
                        If flashSuccessFlag Then
                            SendReboot()
                        End If
                    End If

                    frmMain.Cursor = Cursors.Default
                    Me.BringToFront()

                Else
                    frmMain.myMsgBox("Please select a file!", myMsgBoxType.Critical, False)
                End If

                'restore buttons
                Call restoreButtons()
            End If

        Else

            Select Case returnByteValue
                Case FILE_OK

                Case FILE_ERROR

                Case FILE_NOT_SELECTED

                Case FILE_TYPE_WRONG
                    frmMain.myMsgBox("The file selected is for a differnet ECU!", myMsgBoxType.Critical, False)

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Lets the user pick a .peb file. It starts in the last used folder and remembers the new
    ''' folder and file. Cancel keeps the previous name, which is still copied back into the text
    ''' box.
    ''' </summary>
    Private Sub BrowseButton_Click(sender As Object, e As EventArgs) Handles BrowseButton.Click

        '  Load OpenFileDialog with variables setting
        OpenFileDialog1.InitialDirectory = directoryForPeb
        OpenFileDialog1.FileName = firmwareUpdateFileName
        OpenFileDialog1.Filter = "peb (*.peb)|*.peb| All Files (*.*)|*.*"

        '  Display OpenFileDialog by calling ShowDialog method
        If OpenFileDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then

            '  If file was selected and OK was chosen, get FileName and set some variable
            Dim filename As String
            filename = OpenFileDialog1.FileName

            directoryForPeb = System.IO.Path.GetDirectoryName(filename)
            firmwareUpdateFileName = filename
        End If

        'Display the file string in the text box.
        FileTextBox.Text = firmwareUpdateFileName

    End Sub

    ''' <summary>
    ''' Clears the update flag that frmLoad_Load set, so other windows can show and edit EEPROM data
    ''' again.
    ''' </summary>
    Private Sub frmLoad_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        'ensures eeprom data is not being displayed or changed
        ecuUpdateCodeFlag = False
    End Sub

    ''' <summary>
    ''' Sets the update flag and closes the other windows before anything else, then lays out the
    ''' controls by hand. The client area is 710 by 650. The form is centred horizontally over
    ''' frmMain and placed 50 pixels below its top.
    ''' </summary>
    Private Sub frmLoad_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim centerX, centerY, windowWith As Integer

        ecuUpdateCodeFlag = True
        frmMain.CloseAllWindows()

        windowWith = 350

        FileTextBox.Text = firmwareUpdateFileName

        ' Width is windowWith + 360 = 710. Button2 at 540 plus 150 wide ends at 690, leaving a 20
        ' pixel margin that matches Button1's left edge.
        ClientSize = New Point(windowWith + 360, 650)


        'center in parent window
        centerX = frmMain.Left + (frmMain.Width - Me.Width) / 2
        centerY = frmMain.Top + 50
        Me.Location = New System.Drawing.Point(centerX, centerY)

        Button1.Location = New Point(20, 20)
        Button1.Size = New Point(150, 23)
        Button1.Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        Button1.AutoSize = True


        Button2.Location = New Point(windowWith + 190, 20)
        Button2.Size = New Point(150, 23)
        Button2.Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        Button2.AutoSize = True

        BrowseButton.Location = New Point(20, 63)
        BrowseButton.Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        BrowseButton.AutoSize = True

        FileTextBox.Location = New Point(BrowseButton.Right + 10, 63)
        ' The file box stretches from just right of Browse to Button2's right edge. Button2 must
        ' therefore be placed first, even when it is hidden.
        FileTextBox.Size = New Point(Button2.Right - FileTextBox.Left, 20)

        TextBox1.Location = New Point(20, 106)
        ' The log fills the rest of the client height, starting at 106 and leaving 14 pixels at
        ' the bottom, for example 650 - 120 = 530 high.
        TextBox1.Size = New Point(windowWith + 320, Me.ClientRectangle.Height - 120)
        TextBox1.Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)

        ' Single-processor ECUs have no P2, so the P2 update button is hidden.
        If singleProcessorFlag Then
            Button2.Visible = False
            Button1.Text = "Update Firmware"
        Else
            Button2.Visible = True
            Button1.Text = "Update Firmware"
        End If

    End Sub


    ''' <summary>
    ''' Runs the P1 sequence: erase flash, write setup, then stream the file. Each step runs only if
    ''' the one before succeeded, and the success or failure line is logged only once streaming has
    ''' been attempted.
    ''' </summary>
    Private Function UpLoadCode() As Boolean
        'performs all the functions to erase and load code
        Dim successFlag As Boolean


        successFlag = EraseFlash()

        If successFlag Then
            successFlag = WriteFlashSetup()
        End If

        If successFlag Then
            'fills array, sends array to boot load
            successFlag = ReadBinaryFile()

            If Not successFlag Then
                TextBox1.Text = TextBox1.Text & vbCrLf & "Upload Failed! " & vbCrLf
            Else
                TextBox1.Text = TextBox1.Text & vbCrLf & "Upload Success!" & vbCrLf
            End If

        End If

        Return successFlag

    End Function

    ''' <summary>
    ''' Sends "PEe" with command &amp;H7D and waits for a six-byte "PEe" reply whose status bytes 4
    ''' and 5 are &amp;HC0 and &amp;H00. Any other status is logged as numbers.
    ''' </summary>
    Private Function EraseFlash() As Boolean
        'erases the ecu
        'responds with the bytes erased on success
        Dim returnBooleanValue As Boolean

        Dim msgErase(4) As Byte
        Dim byteData() As Byte
        Dim byteDataFail() As Byte = New Byte(0) {}

        returnBooleanValue = False
        bootLoaderFoundFlag = False

        msgErase(0) = AscW("P")
        msgErase(1) = AscW("E")
        msgErase(2) = AscW("e")
        msgErase(3) = &H7D
        msgErase(4) = &H0

        'send message to controller
        frmEthernet.sendingUdpClient.Send(msgErase, msgErase.Length)

        'cannot get this one, max 18 sec for peChangeSpeed

        frmEthernet.receivingUdpClient.Client.ReceiveTimeout = 10000
        Try
            byteData = frmEthernet.receivingUdpClient.Receive(frmEthernet.myIpEndPoint)
        Catch
            byteData = byteDataFail
        End Try
        ' The normal timeout is restored on every path, because the Catch above swallows the
        ' timeout exception instead of leaving the method.
        frmEthernet.receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue


        If byteData.Length = 1 Then
            TextBox1.Text = TextBox1.Text & "Erase Flash: No Response" & vbCrLf
        Else
            'check length of message
            If byteData.Length = 6 Then
                'check message type, 192=ok, 128-191=warning, 0-127=error  ,, P=&H50, E=&H45, e=&H65, &HC0=ok
                If (byteData(0) = AscW("P")) And (byteData(1) = AscW("E")) And (byteData(2) = AscW("e")) Then

                    If (byteData(4) = &HC0) And (byteData(5) = &H0) Then
                        TextBox1.Text = TextBox1.Text & "Flash Erased" & vbCrLf
                        returnBooleanValue = True
                    Else
                        TextBox1.Text = TextBox1.Text & "Flash Not Erased " & byteData(4).ToString & " " & byteData(5).ToString & vbCrLf
                    End If

                Else
                    TextBox1.Text = TextBox1.Text & "Erase Flash: Incorrect Message Data" & vbCrLf
                End If
            Else
                TextBox1.Text = TextBox1.Text & "Erase Flash: Incorrect Message Length" & vbCrLf
            End If

        End If

        Return returnBooleanValue


    End Function


    ''' <summary>
    ''' Fire-and-forget "PEB" frame with command &amp;H7D. The caller must wait and ping again to
    ''' learn the outcome.
    ''' </summary>
    Private Sub EraseBootSector()
        'erases the boot sector, no reply

        Dim msgEraseBoot(4) As Byte

        msgEraseBoot(0) = AscW("P")
        msgEraseBoot(1) = AscW("E")
        msgEraseBoot(2) = AscW("B")
        msgEraseBoot(3) = &H7D
        msgEraseBoot(4) = &H0

        'send message to controller
        frmEthernet.sendingUdpClient.Send(msgEraseBoot, msgEraseBoot.Length)

    End Sub


    ''' <summary>
    ''' Sends "PEw" with command &amp;H7E and succeeds only on a six-byte "PEw" reply with status
    ''' &amp;HC0 &amp;H01. This differs from EraseFlash, which expects &amp;HC0 &amp;H00.
    ''' </summary>
    Private Function WriteFlashSetup() As Boolean
        'prepares eeprom to be written
        Dim msgWriteFlash(4) As Byte
        Dim byteData() As Byte
        Dim returnBooleanValue As Boolean
        Dim byteDataFail() As Byte = New Byte(0) {}

        returnBooleanValue = False

        msgWriteFlash(0) = AscW("P")
        msgWriteFlash(1) = AscW("E")
        msgWriteFlash(2) = AscW("w")
        msgWriteFlash(3) = &H7E
        msgWriteFlash(4) = &H0

        'send message to controller
        frmEthernet.sendingUdpClient.Send(msgWriteFlash, msgWriteFlash.Length)

        Try
            byteData = frmEthernet.receivingUdpClient.Receive(frmEthernet.myIpEndPoint)
        Catch
            byteData = byteDataFail
        End Try


        If byteData.Length = 1 Then
            TextBox1.Text = TextBox1.Text & "Write Flash Setup: No Response" & vbCrLf
        Else
            'check length of message
            If byteData.Length = 6 Then
                'check message type, 192=ok, 128-191=warning, 0-127=error  ,, P=&H50, E=&H45, w=&H77, &HC0=ok
                If (byteData(0) = AscW("P")) And (byteData(1) = AscW("E")) And (byteData(2) = AscW("w")) Then

                    If (byteData(4) = &HC0) And (byteData(5) = &H1) Then
                        TextBox1.Text = TextBox1.Text & "Write Flash Setup" & vbCrLf
                        returnBooleanValue = True
                    Else
                        TextBox1.Text = TextBox1.Text & "Write Flash Not Setup " & byteData(4).ToString & " " & byteData(5).ToString & vbCrLf
                    End If

                Else
                    TextBox1.Text = TextBox1.Text & "Write Flash Setup: Incorrect Message Data" & vbCrLf
                End If
            Else
                TextBox1.Text = TextBox1.Text & "Write Flash Setup: Incorrect Message Length" & vbCrLf
            End If

        End If

        Return returnBooleanValue

    End Function

    ''' <summary>
    ''' Streams the file to the P1 boot loader one record at a time and waits for an acknowledgement
    ''' of each. Records start at offset 100. Each has a six-byte little-endian header (address,
    ''' length in 16-bit words, repeat) followed by length*2 data bytes, and the list ends at the
    ''' first record whose address or length is zero.
    ''' </summary>
    Function ReadBinaryFile() As Boolean
        'returns true if succesfull

        Dim flashUpdateFlag, returnLoadCodeFlag As Boolean

        Dim FileError As Exception
        Dim capturedBytes() As Byte
        Dim RecordCount As Integer
        Dim msgLen As Integer
        Dim message As String
        Dim i, address, length, lengthRepeat, data As Integer
        Dim errorFlag As Boolean
        Dim errorCode As Integer
        Dim length16 As UInt16


        Dim loadCodeMsg(0 To 100) As Byte
        Dim byteData() As Byte
        Dim byteDataFail() As Byte = New Byte(0) {}

        'read the file
        message = firmwareUpdateFileName
        Dim objFile As New System.IO.FileInfo(message)


        Try

            Using BR As New System.IO.BinaryReader(objFile.OpenRead())
                capturedBytes = BR.ReadBytes(objFile.Length)
            End Using

        Catch FileError
            frmMain.myMsgBox("File Error!" & vbCrLf & vbCrLf & FileError.Message, myMsgBoxType.Critical, False)
            ReDim capturedBytes(1)
            capturedBytes(1) = 0
        End Try


        ' The file is read again here rather than reused from verifyFileType. checkBinaryFile
        ' repeats only the "PE " and size test.
        returnLoadCodeFlag = checkBinaryFile(capturedBytes)

        If returnLoadCodeFlag Then

            errorCode = 0

            'assign identifier
            loadCodeMsg(0) = AscW("P")
            loadCodeMsg(1) = AscW("E")
            loadCodeMsg(2) = AscW("W")
            ' Frame layout: bytes 0 to 3 are "PEW" and &H7F, bytes 4 and 5 the big-endian frame
            ' size, bytes 6 to 11 the record header, and data from byte 12.
            loadCodeMsg(3) = &H7F

            'index past all characters up to line 2 at char 2
            i = 100
            errorFlag = False

            While errorFlag = False

                ' Little-endian pairs, for example bytes &H00 &H40 give address &H4000.
                address = capturedBytes(i) + capturedBytes(i + 1) * 256
                length = capturedBytes(i + 2) + capturedBytes(i + 3) * 256
                lengthRepeat = capturedBytes(i + 4) + capturedBytes(i + 5) * 256

                loadCodeMsg(6) = capturedBytes(i)
                loadCodeMsg(7) = capturedBytes(i + 1)
                loadCodeMsg(8) = capturedBytes(i + 2)
                loadCodeMsg(9) = capturedBytes(i + 3)
                loadCodeMsg(10) = capturedBytes(i + 4)
                loadCodeMsg(11) = capturedBytes(i + 5)

                ' Example: length 4 words gives msgLen = 4*2 + 6 = 14, and i moves 14 bytes to the
                ' next record header. The copy below starts six bytes in and runs msgLen bytes, so
                ' it also takes the six bytes that follow this record's data.
                msgLen = length * 2 + 6

                ' loadCodeMsg has indices 0 to 100, so 12 + msgLen - 1 must stay at or below 100.
                ' That means a record length of at most 41 words.
                For data = 0 To msgLen - 1
                    loadCodeMsg(12 + data) = capturedBytes(data + i + 6)
                Next

                i = i + msgLen

                ' The terminating record is not sent. Setting errorCode to True stores -1 in the
                ' Integer, which is the marker for a normal end of the list.
                If address = 0 Or length = 0 Then
                    errorFlag = True
                    errorCode = True
                End If

                If errorFlag = False Then

                    ' Toggling the flag adds one progress dot for every two records sent.
                    If flashUpdateFlag = True Then
                        TextBox1.AppendText(".")
                        flashUpdateFlag = False
                    Else
                        flashUpdateFlag = True
                    End If
                    Application.DoEvents()

                    'send the byte array
                    length16 = msgLen + 6

                    loadCodeMsg(4) = HighByte(length16)
                    loadCodeMsg(5) = LowByte(length16)

                    'send message to controller
                    frmEthernet.sendingUdpClient.Send(loadCodeMsg, length16 + 6)

                    Try
                        byteData = frmEthernet.receivingUdpClient.Receive(frmEthernet.myIpEndPoint)

                    Catch
                        byteData = byteDataFail
                    End Try


                    If byteData.Length = 1 Then
                        TextBox1.Text = TextBox1.Text & "Write Flash: No Response" & vbCrLf
                        errorFlag = True
                    Else
                        'check length of message
                        If byteData.Length = 6 Then
                            'check message type ,, P=&H50, E=&H45, W=&H57, &HC0=ok
                            If (byteData(0) = AscW("P")) And (byteData(1) = AscW("E")) And (byteData(2) = AscW("W")) Then

                                ' Each record must be acknowledged with a six-byte "PEW" reply
                                ' whose status is &HC0 &H00. Anything else stops the stream and
                                ' sets errorCode to 0.
                                If (byteData(4) = &HC0) And (byteData(5) = &H0) Then

                                    'all ok

                                Else
                                    TextBox1.Text = TextBox1.Text & "Write Flash: Error " & byteData(4).ToString & " " & byteData(5).ToString & vbCrLf
                                    errorFlag = True
                                    errorCode = 0
                                End If

                            Else
                                TextBox1.Text = TextBox1.Text & "Write Flash: Incorrect Message Data" & vbCrLf
                                errorFlag = True
                                errorCode = 0
                            End If
                        Else
                            TextBox1.Text = TextBox1.Text & "Write Flash: Incorrect Message Length" & vbCrLf
                            errorFlag = True
                            errorCode = 0
                        End If

                    End If


                End If

            End While

            ' Address and length are logged only on failure, showing the last record read when
            ' streaming stopped.
            If errorCode = 0 Then
                TextBox1.Text = TextBox1.Text & vbCrLf & "Address " & Hex(address) & vbCrLf
                TextBox1.Text = TextBox1.Text & "Length " & Hex(length) & vbCrLf

            End If

        Else
            TextBox1.Text = TextBox1.Text & vbCrLf & "Binary File Error"
            errorCode = 0
        End If


        ' Converted to Boolean: -1 (normal end of list) gives True, and 0 (any failure or a bad
        ' file) gives False.
        Return (errorCode)

    End Function


    ''' <summary>
    ''' Example: &amp;H0126 gives &amp;H26.
    ''' </summary>
    Private Function LowByte(ByVal data As UInt16) As Byte
        Return data And &HFFS
    End Function

    ''' <summary>
    ''' Integer division by 256, for example &amp;H0126 gives &amp;H01. Values up to &amp;HFFFF
    ''' always fit in a Byte.
    ''' </summary>
    Private Function HighByte(ByVal data As UInt16) As Byte
        Return data \ &H100S
    End Function

    ''' <summary>
    ''' Sends "PEn" through frmEthernet.SendUdpData and maps a six-byte reply with "B2" to 1 (boot)
    ''' or "E2" to 2 (ECU). Any other reply, or none, gives 0.
    ''' </summary>
    Public Function SendP2Hello() As Byte
        'hello<CR>														    reply 0,1,2 for none,boot,ecu

        Dim returnByteValue As Byte
        Dim byteDataReceived(), byteDataSend(5) As Byte

        returnByteValue = 0
        byteDataSend(0) = AscW("P")
        byteDataSend(1) = AscW("E")
        byteDataSend(2) = AscW("n")
        byteDataSend(3) = &H7C
        byteDataSend(4) = &H0
        byteDataSend(5) = &H0


        ' The override flag is raised only for the duration of this SendUdpData call and lowered
        ' right after. The same pattern appears in the other SendP2 and load calls.
        overRideEcuOnlineFlag = True
        byteDataReceived = frmEthernet.SendUdpData(byteDataSend, -1)
        overRideEcuOnlineFlag = False

        returnByteValue = 0

        If byteDataReceived.Length = 6 Then
            If (byteDataReceived(4) = AscW("B")) And (byteDataReceived(5) = AscW("2")) Then
                returnByteValue = MODE_BOOT_P1
            End If

            If (byteDataReceived(4) = AscW("E")) And (byteDataReceived(5) = AscW("2")) Then
                returnByteValue = MODE_ECU_P1
            End If
        End If

        Return returnByteValue

    End Function

    ''' <summary>
    ''' Sends "PEb" with a 10 second wait and yields 255 only for a six-byte reply whose bytes 4 and
    ''' 5 are "B" and 0. A reply of any other length yields 0 with no message box.
    ''' </summary>
    Public Function SendP2EraseBootSector() As Boolean
        'EraseBootFlash<CR>												reply boolean


        Dim errorFlag As Byte
        Dim byteDataReceived(), byteDataSend(5) As Byte


        frmMain.Cursor = Cursors.WaitCursor

        errorFlag = 0
        byteDataSend(0) = AscW("P")
        byteDataSend(1) = AscW("E")
        byteDataSend(2) = AscW("b")
        byteDataSend(3) = &H7C
        byteDataSend(4) = &H0
        byteDataSend(5) = &H0

        overRideEcuOnlineFlag = True

        byteDataReceived = frmEthernet.SendUdpData(byteDataSend, 10000)

        overRideEcuOnlineFlag = False


        errorFlag = 0
        frmMain.Cursor = Cursors.Default

        If byteDataReceived.Length = 6 Then
            If (byteDataReceived(4) = AscW("B")) And (byteDataReceived(5) = &H0) Then
                errorFlag = 255
            Else
                frmMain.myMsgBox("BootSector Erase Error", myMsgBoxType.Critical, False)

            End If
        End If

        ' The Byte is converted to the Boolean result: 255 becomes True and 0 becomes False.
        Return errorFlag

    End Function

    ''' <summary>
    ''' Sends "PEe" with command &amp;H7C (P1's erase uses &amp;H7D) with a 10 second wait, and
    ''' succeeds only on a six-byte reply whose bytes 4 and 5 are both 0.
    ''' </summary>
    Public Function SendP2EraseFlash() As Boolean
        'EraseFlash<CR>														reply boolean

        Dim errorFlag As Byte
        Dim byteDataReceived(), byteDataSend(5) As Byte


        frmMain.Cursor = Cursors.WaitCursor

        errorFlag = 0
        byteDataSend(0) = AscW("P")
        byteDataSend(1) = AscW("E")
        byteDataSend(2) = AscW("e")
        byteDataSend(3) = &H7C
        byteDataSend(4) = &H0
        byteDataSend(5) = &H0

        overRideEcuOnlineFlag = True

        byteDataReceived = frmEthernet.SendUdpData(byteDataSend, 10000)

        overRideEcuOnlineFlag = False

        errorFlag = 0
        frmMain.Cursor = Cursors.Default

        If byteDataReceived.Length = 6 Then
            If (byteDataReceived(4) = &H0) And (byteDataReceived(5) = &H0) Then
                errorFlag = 255
            Else
                frmMain.myMsgBox("Flash Erase Error", myMsgBoxType.Critical, False)

            End If
        End If

        Return errorFlag

    End Function

    ''' <summary>
    ''' Fire-and-forget "PER" frame with command &amp;H7B. It is sent only after UpLoadCode reports
    ''' success.
    ''' </summary>
    Public Sub SendReboot()
        'reboot<CR>															no reply
        Dim msgErase(4) As Byte

        msgErase(0) = AscW("P")
        msgErase(1) = AscW("E")
        msgErase(2) = AscW("R")
        msgErase(3) = &H7B
        msgErase(4) = &H0

        'send message to controller
        frmEthernet.sendingUdpClient.Send(msgErase, msgErase.Length)

    End Sub

    ''' <summary>
    ''' Runs the P2 load: load setup, then ReadBinaryFileP2. Failure codes 21 and 20 tell the two
    ''' steps apart in the log. The caret is moved to the end so the last lines stay in view.
    ''' </summary>
    Public Sub P2LoadCode()
        'performs all the functions to erase and load code

        Dim successFlag As Boolean
        Dim loadCodeResult As Byte

        frmMain.Cursor = Cursors.WaitCursor
        successFlag = SendLoadSetup()

        If successFlag Then
            'fills array, sends array to boot load
            loadCodeResult = ReadBinaryFileP2()

            If loadCodeResult = 0 Then
                TextBox1.Text = TextBox1.Text & vbCrLf & "Upload Failed! (20) " & vbCrLf
            Else
                TextBox1.Text = TextBox1.Text & vbCrLf & "Upload Success!" & vbCrLf
            End If
        Else
            TextBox1.Text = TextBox1.Text & vbCrLf & "Upload Failed! (21) " & vbCrLf
        End If

        frmMain.Cursor = Cursors.Default
        TextBox1.SelectionStart = Len(TextBox1.Text)

    End Sub

    ''' <summary>
    ''' Sends "PEr" with command &amp;H7C and succeeds only on a six-byte reply whose bytes 4 and 5
    ''' are 1 and 0.
    ''' </summary>
    Public Function SendLoadSetup() As Boolean
        'LoadCodeSetup<CR>											        reply boolean

        Dim returnBooleanValue As Boolean
        Dim byteDataReceived(), byteDataSend(5) As Byte


        returnBooleanValue = 0
        byteDataSend(0) = AscW("P")
        byteDataSend(1) = AscW("E")
        byteDataSend(2) = AscW("r")
        byteDataSend(3) = &H7C
        byteDataSend(4) = &H0
        byteDataSend(5) = &H0

        overRideEcuOnlineFlag = True

        byteDataReceived = frmEthernet.SendUdpData(byteDataSend, -1)

        overRideEcuOnlineFlag = False

        returnBooleanValue = False

        If byteDataReceived.Length = 6 Then
            If (byteDataReceived(4) = 1) And (byteDataReceived(5) = 0) Then
                returnBooleanValue = True
            Else

            End If

        End If

        Return returnBooleanValue

    End Function

    ''' <summary>
    ''' Sends exactly the same "PEr" frame as SendLoadSetup and accepts the same 1, 0 reply, but
    ''' returns 255 or 0 instead of a Boolean.
    ''' </summary>
    Public Function SendLoadRecord()
        'LoadCode<CR>														boolean

        Dim errorCode As Byte
        Dim byteDataReceived(), byteDataSend(5) As Byte


        errorCode = 0
        byteDataSend(0) = AscW("P")
        byteDataSend(1) = AscW("E")
        byteDataSend(2) = AscW("r")
        byteDataSend(3) = &H7C
        byteDataSend(4) = &H0
        byteDataSend(5) = &H0

        overRideEcuOnlineFlag = True

        byteDataReceived = frmEthernet.SendUdpData(byteDataSend, -1)

        overRideEcuOnlineFlag = False


        errorCode = 0

        If byteDataReceived.Length = 6 Then
            If (byteDataReceived(4) = 1) And (byteDataReceived(5) = 0) Then
                errorCode = 255
            Else
            End If

        End If

        Return errorCode

    End Function


    ''' <summary>
    ''' Accepts an array only if it holds at least 101 bytes and starts with 80, 69, 32. The loaders
    ''' rely on this before they read records from offset 100.
    ''' </summary>
    Public Function checkBinaryFile(x() As Byte) As Boolean
        'ensure the file starts with PE followed by a space

        Dim returnBooleanValue As Boolean

        returnBooleanValue = False


        If UBound(x) < 100 Then
            returnBooleanValue = False

        Else
            'check for data  PE
            If (x(0) = 80) And (x(1) = 69) And (x(2) = 32) Then
                returnBooleanValue = True
            Else 'no data
                returnBooleanValue = False
            End If

        End If


        Return returnBooleanValue


    End Function

    ''' <summary>
    ''' Streams the file to the P2 boot loader. It first walks every record to find the end of the
    ''' list, then sends records from two bytes before that point with "PEq" frames, each of which
    ''' except the terminator must be acknowledged. In this function errorFlag True means success
    ''' and is what is returned.
    ''' </summary>
    Public Function ReadBinaryFileP2() As Boolean
        'peWdD 50 69 57 7f 1d 00 0000 4000 2007 7c02 0000 0008
        'peWdC 50 69 ec 7f 06 00 00 00 00 00 00

        Dim flashUpdateFlag As Boolean

        Dim FileError As Exception
        Dim capturedBytes() As Byte
        Dim msgLen_8bits As Integer
        Dim msgLength As UInt16
        Dim message As String
        Dim indexData, address, length, lengthRepeat, data As Integer
        Dim errorFlag, addressFinished, finished As Boolean

        Dim loadCodeMsg(0 To 100) As Byte
        Dim byteData() As Byte
        Dim byteDataFail() As Byte = New Byte(0) {}
        Dim checkAddress As Boolean

        'read the file
        message = firmwareUpdateFileName

        Dim returnBooleanValue As Boolean
        Dim objFile As New System.IO.FileInfo(message)


        Try

            Using BR As New System.IO.BinaryReader(objFile.OpenRead())
                capturedBytes = BR.ReadBytes(objFile.Length)
            End Using

        Catch FileError
            frmMain.myMsgBox("File Error!" & vbCrLf & vbCrLf & FileError.Message, myMsgBoxType.Critical, False)
            ReDim capturedBytes(1)
            capturedBytes(1) = 0
        End Try


        checkAddress = checkBinaryFile(capturedBytes)

        If checkAddress Then
            'get the first address
            'peWdD 49 69 57 7f 1d 00 0000 4000 2007 7c02 0000 0008
            'peWdC 50 69 ec 7f 06 00 00 00 00 00 00


            'find last two addresses
            'start after PE W 19 7c 01 00 0000, index past the pattern
            indexData = 100

            addressFinished = False
            While addressFinished = False
                'get the ap address
                address = capturedBytes(indexData) + capturedBytes(indexData + 1) * 256
                length = capturedBytes(indexData + 2) + capturedBytes(indexData + 3) * 256
                lengthRepeat = capturedBytes(indexData + 4) + capturedBytes(indexData + 5) * 256

                loadCodeMsg(6) = capturedBytes(indexData)
                loadCodeMsg(7) = capturedBytes(indexData + 1)
                loadCodeMsg(8) = capturedBytes(indexData + 2)
                loadCodeMsg(9) = capturedBytes(indexData + 3)

                msgLen_8bits = length * 2 + 6


                For data = 0 To msgLen_8bits - 1
                    loadCodeMsg(10 + data) = capturedBytes(data + indexData + 6)
                    ' Debug.Print output appears only in debug builds.
                    Debug.Print("loadCodeMsg(10 + data) = capturedBytes(data + indexData + 6) " & " " & 10 + data & " " & Hex(capturedBytes(data + indexData + 6)))
                Next

                indexData = indexData + msgLen_8bits
                Debug.Print("indexData= " & indexData & " data index " & data & " ")

                ' The scan stops after stepping past the first record whose address or length is
                ' zero. indexData is then msgLen_8bits beyond that record's header.
                If address = 0 Or length = 0 Then
                    addressFinished = True
                End If

            End While

            'move the index back by 2
            indexData = indexData - 2

            finished = False
            errorFlag = True
            loadCodeMsg(0) = AscW("P")
            loadCodeMsg(1) = AscW("E")
            loadCodeMsg(2) = AscW("q")
            ' Frame layout: "PEq" and &H7C, a big-endian size in bytes 4 and 5, then the record
            ' copied from its header onward starting at byte 6. This overwrites anything the scan
            ' loop left in loadCodeMsg.
            loadCodeMsg(3) = &H7C

            While finished = False
                TextBox1.AppendText(".")
                Application.DoEvents()
                address = capturedBytes(indexData) + capturedBytes(indexData + 1) * 256
                length = capturedBytes(indexData + 2) + capturedBytes(indexData + 3) * 256
                lengthRepeat = capturedBytes(indexData + 4) + capturedBytes(indexData + 5) * 256

                loadCodeMsg(6) = capturedBytes(indexData)
                loadCodeMsg(7) = capturedBytes(indexData + 1)
                Dim fleshWrite As Integer
                fleshWrite = loadCodeMsg(6) + loadCodeMsg(7) * 256

                loadCodeMsg(8) = capturedBytes(indexData + 2)
                loadCodeMsg(9) = capturedBytes(indexData + 3)

                msgLen_8bits = length * 2 + 6
                ' Example: length 4 words gives msgLen_8bits = 14, a size field of 20, and 26
                ' bytes sent.
                msgLength = msgLen_8bits + 6

                loadCodeMsg(4) = HighByte(msgLength)
                loadCodeMsg(5) = LowByte(msgLength)

                For data = 0 To msgLen_8bits - 1
                    loadCodeMsg(6 + data) = capturedBytes(data + indexData)
                Next

                'move the pointer up by the length
                indexData = indexData + msgLen_8bits

                ' The record is sent before the zero check, so the terminating record is
                ' transmitted too but no reply is awaited for it.
                frmEthernet.sendingUdpClient.Send(loadCodeMsg, msgLength + 6)

                ' Reaching a zero address or length is the only way to finish with errorFlag True,
                ' that is, success.
                If address = 0 Or length = 0 Then
                    finished = True
                    errorFlag = True
                Else

                    Try
                        byteData = frmEthernet.receivingUdpClient.Receive(frmEthernet.myIpEndPoint)

                    Catch
                        byteData = byteDataFail
                    End Try
                    If byteData.Length = 1 Then
                        TextBox1.Text = TextBox1.Text & "Write Flash: No Response" & vbCrLf
                        finished = True
                        errorFlag = False
                    Else
                        'check length of message
                        If byteData.Length = 6 Then
                            'check status bytes, &HC0 &H00 = ok
                            If (byteData(4) = &HC0) And (byteData(5) = &H0) Then

                                'all ok

                            Else
                                TextBox1.Text = TextBox1.Text & "Write Flash: Error " & byteData(4).ToString & " " & byteData(5).ToString & vbCrLf
                                finished = True
                                errorFlag = False
                            End If

                        Else
                            TextBox1.Text = TextBox1.Text & "Write Flash: Incorrect Message Data" & vbCrLf
                            finished = True
                            errorFlag = False

                        End If
                    End If

                End If

            End While

            ' Address and length are logged only on failure, showing the record that was being
            ' sent when the stream stopped.
            If errorFlag = False Then
                TextBox1.Text = TextBox1.Text & vbCrLf & "Address " & Hex(address) & vbCrLf
                TextBox1.Text = TextBox1.Text & "Length " & Hex(length) & vbCrLf
            End If

        Else
            TextBox1.Text = TextBox1.Text & vbCrLf & "Binary File Error"
            errorFlag = False
        End If

        Return errorFlag


    End Function

    ''' <summary>
    ''' Fire-and-forget "PES" frame with the same command byte &amp;H7B as SendReboot.
    ''' </summary>
    Public Sub SendRebootFix()
        'reboot fix<CR>														no reply
        Dim msgErase(4) As Byte

        msgErase(0) = AscW("P")
        msgErase(1) = AscW("E")
        msgErase(2) = AscW("S")
        msgErase(3) = &H7B
        msgErase(4) = &H0

        'send message to controller
        frmEthernet.sendingUdpClient.Send(msgErase, msgErase.Length)

    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only where a handler is attached to it explicitly.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs)
        SendRebootFix()
    End Sub


End Class
