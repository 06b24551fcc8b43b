' Exchanges settings and live data with the ECU over UDP. Every request is a frame that starts
' with the bytes 'P' and 'E' and a command byte, goes out through sendingUdpClient, and gets its
' reply from receivingUdpClient, where the reply's exact length mostly decides whether it is
' accepted. init binds both sockets, FindTheEcu locates the unit with the hello exchange, and once
' the unit is online GetEcuData reads every settings block, in a fixed order, into the shared
' engineData, arrayData and realTimeData structures. Each Write function serializes those
' structures back, using byte layouts that mirror the matching Read decoders, and returns True
' when the ECU is offline. Shared flags such as ecuOnline, overRideEcuOnlineFlag and
' usingSecondaryTablesFlag decide which requests go out and which table a read selects.
Option Explicit On

Imports System.Net
Imports System.Net.Sockets

Module frmEthernet

    ''' <summary>
    ''' Set by DecodeHello from hello reply bytes 10 to 15 as dotted decimal text. A failed or
    ''' unrecognised hello resets it to the all-zero text.
    ''' </summary>
    Private destMacAddress As String
    ''' <summary>
    ''' Dotted decimal address built from hello reply bytes 6 to 9. FindTheEcu compares it with the
    ''' direct address setting, reconnects the sending client to it once the unit is online, and
    ''' copies it into myIpAddress.
    ''' </summary>
    Private destIpAddress As String

    ''' <summary>
    ''' init replaces this with a client bound to local port 54323. Connect fixes its default
    ''' destination, so each Send without an endpoint goes to the address last connected.
    ''' FindTheEcu, FindTheEcuTestMode, sendEraseFram and sendResetEeprom are the places that change
    ''' that destination.
    ''' </summary>
    Public sendingUdpClient As New UdpClient
    ''' <summary>
    ''' init binds this to local port 54322. It is never connected, so Receive returns any datagram
    ''' that reaches that port, and callers can only tell replies apart by length and content.
    ''' Several functions raise its ReceiveTimeout for one exchange and then restore it to
    ''' ethernetTimeOutValue.
    ''' </summary>
    Public receivingUdpClient As New UdpClient
    ''' <summary>
    ''' Passed by reference to every Receive call, which overwrites it with the sender of the
    ''' datagram just read. Its value before a call does not limit which sender is accepted.
    ''' </summary>
    Public myIpEndPoint As New IPEndPoint(0, 0)


    ''' <summary>
    ''' Creates both sockets and sets the default receive timeout. It returns False if either
    ''' constructor throws, for example when another process already holds one of the ports. The
    ''' caller must check the result, because on failure the module keeps the unbound clients
    ''' created at declaration.
    ''' </summary>
    Public Function init() As Boolean

        Dim success As Boolean = False

        Try
            ' This endpoint only seeds the ByRef argument that every Receive call overwrites, so
            ' its address and port do not filter incoming replies.
            myIpEndPoint = New IPEndPoint(IPAddress.Any, 54322)

            ' Both clients are bound to fixed local ports, so a second instance of the program
            ' cannot open them. The constructor throws in that case and the Catch below turns the
            ' failure into False.
            sendingUdpClient = New UdpClient(54323)
            receivingUdpClient = New UdpClient(54322)
            '**********************************************
            receivingUdpClient.Client.ReceiveTimeout = 500
            ' Shared timeout that functions restore after raising ReceiveTimeout for a longer
            ' exchange. SendUdpData also raises this value to 500 whenever it finds it lower.
            frmGlobal.ethernetTimeOutValue = 500
            '*********************************************

            success = True
        Catch ex As Exception
            success = False
        End Try
        Return success
    End Function



    ''' <summary>
    ''' Runs the same connect and hello exchange as FindTheEcu but shows no result dialogs and
    ''' changes no online state. It returns DecodeHello's raw status: 1 for an ECU, 2 for a
    ''' bootloader, 3 for another board and 0 for no valid reply.
    ''' </summary>
    Public Function FindTheEcuTestMode() As Byte

        receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue

        ' A myIpPort of 2 targets the direct address setting and 1 the broadcast address setting.
        ' Any other value only shows a message, and the hello then goes through whatever
        ' connection the sending client already has.
        Select Case myIpPort
            Case 2
                sendingUdpClient.Connect(My.Settings.EcuDirectAddress, 54323)
            Case 1
                sendingUdpClient.Connect(My.Settings.EcuBroadcastAddress, 54323)
            Case Else
                MsgBox("Unknown Port")
        End Select

        ' SendHello drains queued datagrams before sending, so the Receive in DecodeHello reads
        ' the reply to this hello rather than a leftover packet.
        Call SendHello()
        Return DecodeHello()
    End Function


    ''' <summary>
    ''' Connects, sends a hello and turns DecodeHello's status into UI messages and the shared
    ''' ecuOnline flag. Only an ECU with the expected firmware version goes online, and when it
    ''' does, the sending client is re-pointed at the unit's own address and GetEcuData loads all
    ''' settings. The function returns ecuOnline as it stands after that load, so a failed load also
    ''' returns False.
    ''' </summary>
    Public Function FindTheEcu(Optional displayFoundFlag As Boolean = True) As Boolean

        Dim errorStatus As Byte = 0

        Dim textString As String
        Dim versString As String

        receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue

        Select Case myIpPort
            Case 2
                Try
                    sendingUdpClient.Connect(My.Settings.EcuDirectAddress, 54323)

                Catch ex As Exception
                    ' Status 10 records a failed Connect. Its message has already been shown, so
                    ' the final Select only marks the unit offline for this case.
                    errorStatus = 10
                    frmMain.myMsgBox("Connection Error - No network Found" & vbNewLine & vbNewLine & ex.Message, myMsgBoxType.Critical)
                End Try
            Case 1
                Try
                    sendingUdpClient.Connect(My.Settings.EcuBroadcastAddress, 54323)
                Catch ex As Exception
                    errorStatus = 10
                    frmMain.myMsgBox("Connection Error - No Network Found" & vbNewLine & vbNewLine & ex.Message, myMsgBoxType.Critical)
                End Try
            Case Else
                MsgBox("Unknown Port")
        End Select

        ' The hello runs only when Connect succeeded. After a connect failure destIpAddress keeps
        ' whatever an earlier search left in it.
        If errorStatus = 0 Then
            Call SendHello()
            errorStatus = DecodeHello()
        End If
        ' A broadcast search (myIpPort 1) that is answered by a unit reporting the same address as
        ' the direct address setting becomes status 4. The user is then told to switch to a direct
        ' connection.
        If errorStatus = 1 And myIpPort = 1 Then
            If destIpAddress = My.Settings.EcuDirectAddress Then errorStatus = 4
        End If
        '
        bootLoadModeFlag = False
        ' Both mode flags are cleared on every search, so a bootloader or wrong-version result
        ' from an earlier search does not carry over to this one.
        incorrectVersionModeFlag = False

        Select Case errorStatus
            Case 1
                'ECU found
                If displayFoundFlag Then
                    ' When displayFoundFlag is False, status 1 skips the version check and leaves
                    ' ecuOnline as it was before the call. This branch is the only place this
                    ' function sets ecuOnline to True.
                    ReadVersion()
                    ' checkForValidVersion reads the p1 and p2 version fields that ReadVersion has
                    ' just filled. ReadVersion sends its request even while ecuOnline is still
                    ' False, because its override argument defaults to True.
                    If checkForValidVersion() Then
                        textString = "ECU Found!" & vbNewLine & "IP Address " & destIpAddress & vbNewLine
                        'Write to Message area

                        frmMain.myMsgBox(textString, myMsgBoxType.Ok)
                        ecuOnline = True
                    Else

                        'Incorrect Version
                        versString = frmGlobal.versionString
                        Dim debugTmp As Boolean = False
                        incorrectVersionModeFlag = True
                        textString = "ECU Found!" & vbNewLine & "IP Address " & destIpAddress & vbNewLine
                        textString = textString & "Incorrect Version!" & vbNewLine & vbNewLine
                        textString = textString & "Expecting: " & versString & vbNewLine
                        ' ReadVersion builds exactly this text when all four P2 bytes are 255,
                        ' since padZeros never shortens 255. That case is a single-processor unit,
                        ' so only the P1 version is listed.
                        If p2VersionString = "255.255.255.255" Then
                            textString = textString & "Found: " & p1VersionString & vbNewLine
                        Else
                            textString = textString & "Found: (P1) " & p1VersionString & vbNewLine
                            textString = textString & "Found: (P2) " & p2VersionString & vbNewLine
                        End If

                        ecuOnline = False
                        Call frmMain.UpdateStatusBar()
                        frmMain.myMsgBox(textString, myMsgBoxType.Critical)
                    End If
                End If
            ' A unit in bootload mode answers the hello, but it is kept offline so none of the
            ' normal settings reads are attempted against it.
            Case 2
                'We have a board in bootload mode
                Call frmMain.UpdateStatusBar()
                bootLoadModeFlag = True
                ecuOnline = False
                'Write to Message area
                frmMain.myMsgBox("ECU found! (Bootload Mode)", myMsgBoxType.Ok)
            Case 3
                'Answer from board, but not an ECU
                ecuOnline = False
                Call ecuNotFoundMessage()
            Case 4
                ecuOnline = False
                textString = "ECU connection error! " & vbNewLine & "Please try a direct connection."

                'Write to Message area
                frmMain.myMsgBox(textString, myMsgBoxType.Critical)
            Case 10
                'some connection error (error messsage already displayed)
                ecuOnline = False
            Case Else
                ecuOnline = False
                Call ecuNotFoundMessage()
        End Select
        ' The live poll updates the status bar only while online, so a failed search shows
        ' Offline here.
        If Not ecuOnline Then Call frmMain.UpdateStatusBar()
        ' Reconnecting to the address the unit reported makes later requests unicast even when the
        ' search used the broadcast address. GetEcuData can set ecuOnline to False when a read
        ' fails, and the value returned below reflects that.
        If ecuOnline Then
            sendingUdpClient.Connect(destIpAddress, 54323)
            Call GetEcuData()
        End If
        ' The result is read after GetEcuData, so a settings load that fails inside it makes this
        ' search return False even though the hello succeeded.
        FindTheEcu = ecuOnline
        myIpAddress = destIpAddress

    End Function
    ''' <summary>
    ''' Shows the not-found box. When that box returns No, a second box lists the power, cable and
    ''' firewall checks.
    ''' </summary>
    Public Sub ecuNotFoundMessage()
        Dim tmp As myMsgBoxAnswer
        Dim textString As String
        tmp = frmMain.myMsgBox("ECU not Found!", myMsgBoxType.HelpOk)

        If tmp = myMsgBoxAnswer.No Then
            textString = "Please check: "
            textString = textString & vbNewLine & "1) Power is on."
            textString = textString & vbNewLine & "2) Ethernet connected."
            textString = textString & vbNewLine & "3) Monitor allowed thru the windows firewall. "

            frmMain.myMsgBox(textString, myMsgBoxType.Critical, True)
        End If
    End Sub
    Public Function checkForValidVersion() As Boolean

        Dim retFlag As Boolean = False
        If p2VersionMajor = 255 And p2VersionMinor = 255 And p2VersionBuild = 255 And p2VersionBuildSub = 255 Then
            singleProcessorFlag = True
            If p1VersionMajor = 3 Then
                If p1VersionMinor = 5 Then
                    If p1VersionBuild = 8 Then
                        If p1VersionBuildSub = 0 Then
                            retFlag = True
                        End If
                    End If
                End If
            End If

        Else
            singleProcessorFlag = False
            If p1VersionMajor = 3 And p2VersionMajor = 3 Then
                If p1VersionMinor = 5 And p2VersionMinor = 5 Then
                    If p1VersionBuild = 8 And p2VersionBuild = 8 Then
                        If p1VersionBuildSub = 0 And p2VersionBuildSub = 0 Then
                            retFlag = True
                        End If
                    End If
                End If
            End If
        End If
        Return retFlag
    End Function

    ''' <summary>
    ''' Returns True only when the decoded password is neither all spaces nor the pattern that an
    ''' erased store decodes to. The password bytes come from decodeExtraArray, so ReadExtraArray
    ''' must run first, which GetEcuData does.
    ''' </summary>
    Public Function CheckForPassword() As Boolean

        Dim i As Integer
        Dim flag As Boolean
        Dim checkFlag As Boolean
        Dim defaultArray(15) As Byte

        flag = False
        checkFlag = True
        ' Eight spaces in UTF-16 give 16 bytes, each 0x20 followed by 0x00, matching the 16-byte
        ' password array. This assignment replaces the array declared above.
        defaultArray = System.Text.Encoding.Unicode.GetBytes(Space(8)) 'empty password as Unicode array

        ' Is password as expected (either empty or whatever BELLETO wants?)
        For i = 0 To UBound(arrayData.passwordArray)
            ' Any byte that differs from the blank pattern marks the password as set.
            If defaultArray(i) <> arrayData.passwordArray(i) Then flag = True
        Next

        'If not then is is something else that the xor of the BELLETO encoding knocks back to something that the BELLETO expects
        If flag = True Then
            ' decodeExtraArray XORs each stored byte with myArray. A stored block of all 0xFF
            ' bytes therefore decodes to 255 Xor myArray, and this second pass treats that result
            ' as no password either.
            checkFlag = False
            For i = 0 To UBound(arrayData.passwordArray)

                'reencode password into format expected by BELLETO
                If ((255 Xor myArray(i)) <> arrayData.passwordArray(i)) Then checkFlag = True
            Next
        End If

        ' A blank password returns False directly. A non-blank one returns whether it differs
        ' somewhere from the erased pattern.
        If flag = True Then
            Return checkFlag
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Loads every settings block in a fixed order, stopping at the first read that fails. The
    ''' extra array comes first because it carries the password checked before anything else.
    ''' Whatever the outcome, it then refreshes password features, bad-data checks, menus and
    ''' hardware-dependent display.
    ''' </summary>
    Public Sub GetEcuData()

        Dim NowTime As Double
        Dim successFlag As Boolean

        Dim passwordMode As Boolean

        Dim TotalTime As Double
        Dim checkResult As Byte
        Dim i As Integer
        Dim counter As Integer = 0

        ' ReadExtraArray also decodes passwordArray, which CheckForPassword needs on the next
        ' steps.
        successFlag = ReadExtraArray()
        If successFlag Then

            counter = counter + 1


            '####    PASSWORD     ######################
            '###############################################
            '###############################################
            passwordMode = False ' False is testing mode
            ' The password is taken as valid unless the user fails the prompt below. In that case
            ' loading still goes on, with reduced access tracked through passwordValidFlag.
            passwordValidFlag = True

            ' passwordMode is fixed to False just above, so this branch always runs. Every path
            ' through it leaves successFlag True, so a wrong password never stops the load.
            If (Not passwordMode) Then
                If (CheckForPassword()) Then
                    If (frmMain.AskForPassword()) Then
                        successFlag = True
                    Else
                        successFlag = True
                        passwordValidFlag = False
                    End If
                Else
                    successFlag = True
                End If
            Else
                successFlag = True
            End If

            NowTime = Microsoft.VisualBasic.DateAndTime.Timer


            checkResult = 230


            ' Each read runs only while every earlier read succeeded. counter goes up once per
            ' attempted step, so after a failure it identifies the step that failed.
            If successFlag Then
                successFlag = ReadVersion()
                counter = counter + 1
            End If

            If successFlag Then
                successFlag = ReadOther()
                counter = counter + 1
            End If

            If successFlag Then
                successFlag = ReadUserData()
                counter = counter + 1
            End If
            '########################################################
            '########################################################
            '########################################################
            For i = 0 To 2
                ' User input arrays 0, 1 and 2 are read in turn. The loop keeps going after a
                ' failure, but its guard skips the remaining reads.
                If successFlag Then
                    successFlag = ReadUserArrays(CByte(i))
                    counter = counter + 1
                End If
            Next
            ' ReadCompA also copies the enable byte of each table into ignitionCompAirEnable
            ' (table 0) or ignitionCompWaterEnable (table 1).
            If successFlag Then
                successFlag = ReadCompA(0)
                counter = counter + 1
            End If

            If successFlag Then
                successFlag = ReadCompA(1)
                counter = counter + 1
            End If


            If successFlag Then
                successFlag = ReadIgnitionArray()

                counter = counter + 1
            End If

            If successFlag Then
                successFlag = ReadRealTimeData()
                counter = counter + 1

            End If

            If successFlag Then
                ' ReadSwappedArrays picks its table from usingSecondaryTablesFlag, which only
                ' decodeRealTime sets, so it must stay after ReadRealTimeData.
                successFlag = ReadSwappedArrays()

                counter = counter + 1
            End If

            If successFlag Then
                successFlag = readStarting()
                counter = counter + 1
            End If

            If successFlag Then
                successFlag = ReadChargeTime()
                counter = counter + 1
            End If

            If successFlag Then
                successFlag = ReadDigitalInputComp()
                counter = counter + 1

            End If

            TotalTime = Microsoft.VisualBasic.DateAndTime.Timer - NowTime

            ' The wrong-password warning appears only after all reads have finished, so the user
            ' sees it with the data already loaded.
            If passwordValidFlag = False Then

                Call frmMain.UpdateStatusBar()
                'Write to Message area
                frmMain.myMsgBox("Incorrect Password! " & vbNewLine &
                            "You have reduced access to the ECU", myMsgBoxType.Critical)

            End If


        End If

        If successFlag = False Then
            ' The number shown is how many steps were attempted, and the failing step is that
            ' number. 0 means ReadExtraArray failed, 2 is ReadVersion, 3 ReadOther, 4
            ' ReadUserData, 5 to 7 the three user arrays, 8 and 9 the two compensation tables, 10
            ' the ignition map, 11 real time, 12 the swapped map, 13 starting, 14 charge time and
            ' 15 digital input compensation. A full load leaves the counter at 15 and never shows
            ' this box.
            frmMain.myMsgBox("Load Fail! (" & counter.ToString & ")", myMsgBoxType.Critical)
            ecuOnline = False
        End If

        ' These four calls run even after a failed load, so menus and features match the final
        ' ecuOnline and passwordValidFlag values.
        Call frmMain.enablePasswordFeatures()
        Call CheckForBadData()
        Call frmMain.setupMenus()
        Call frmMain.ConfigMonitorBasedOnHardware()

    End Sub

    ''' <summary>
    ''' Asks the ECU to save its settings and waits for one reply. It returns the 16-bit count from
    ''' reply bytes 4 and 5, 100000 when the reply is missing or has the wrong length, and 0 when
    ''' offline. 100000 cannot come from two bytes, whose largest value is 65535, so callers can
    ''' tell it apart.
    ''' </summary>
    Public Function SaveEcuData() As Long

        Dim numBytesRead As Long
        Dim buffer(4) As Byte
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte

        buffer(0) = Asc("P")
        buffer(1) = Asc("E")
        buffer(2) = Asc("2")
        buffer(3) = &H7B   '{ trailer byte
        buffer(4) = &H0   'checkSum

        If ecuOnline Then
            sendingUdpClient.Send(buffer, buffer.Length)
            ' This one reply may take up to 25 seconds, so the timeout is raised for it and
            ' restored right after. A wait cursor is shown meanwhile.
            receivingUdpClient.Client.ReceiveTimeout = 25000
            frmMain.Cursor = Cursors.WaitCursor
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = rxBuffer
            End Try
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
            frmMain.Cursor = Cursors.Default

            ' Example: reply bytes 4 and 5 of 0x01 and 0x2C give 1 * 256 + 44 = 300.
            If receiveBytes.Length = 6 Then
                numBytesRead = CLng(receiveBytes(4) * 256 + receiveBytes(5))
            Else
                numBytesRead = 100000
            End If
            ' The changed flag is cleared whenever a save was attempted online, even when the
            ' reply timed out.
            dataChangedFlag = False
            Return numBytesRead
        End If

        Return 0

    End Function
    '
    '

    Public Sub clearInputBuffer()
        ' Reads and discards every queued datagram, so the next Receive returns a reply to the
        ' request sent after this call.
        Dim stopFlag As Boolean

        stopFlag = False
        While (Not stopFlag)
            ' Available counts bytes already queued and does not wait. A datagram that arrives
            ' just after this loop ends is kept for the next Receive.
            If receivingUdpClient.Available > 0 Then
                Dim rxBuffer() As Byte = receivingUdpClient.Receive(myIpEndPoint)
            Else
                stopFlag = True
            End If
        End While

    End Sub



    ''' <summary>
    ''' Sends the five-byte hello frame, command 'h'. The reply is left for DecodeHello to read. A
    ''' send error shows a message and marks the ECU offline.
    ''' </summary>
    Public Sub SendHello()
        Dim buffer(4) As Byte


        buffer(0) = Asc("P")
        buffer(1) = Asc("E")
        buffer(2) = Asc("h")
        buffer(3) = &H7B   '{ trailer byte
        buffer(4) = &H0   'checkSum

        ' Queued datagrams are drained first so the reply to this hello is the next one Receive
        ' returns.
        Call clearInputBuffer()
        Try
            sendingUdpClient.Send(buffer, buffer.Length)
            If frmDebug.Visible Then frmDebug.displaySendBlock("Hello", buffer)

        Catch ex As Exception
            frmMain.myMsgBox("Connection Error! " & vbNewLine & vbNewLine & ex.Message, myMsgBoxType.Critical)
            ecuOnline = False
        End Try

    End Sub

    ''' <summary>
    ''' Sends the FRAM erase command, asking the user which address to use when none has been chosen
    ''' yet. The override flag lets the frame go out while ecuOnline is False. The result is True
    ''' only for a "ZZ" reply.
    ''' </summary>
    Public Function sendEraseFram() As Boolean

        Dim buffer(6) As Byte
        Dim receiveBytes() As Byte
        Dim response As Integer
        sendEraseFram = False
        ' A myIpPort of 0 means no address has been chosen. A response of 3 selects the direct
        ' address and 4 the broadcast address; any other response leaves myIpPort at 0, and
        ' nothing is sent.
        If myIpPort = 0 Then
            response = frmMain.myMsgBox("Search for ECU?", myMsgBoxType.FindEcu)
            If response = 3 Then
                myIpPort = 2
                sendingUdpClient.Connect(My.Settings.EcuDirectAddress, 54323)
            End If
            If response = 4 Then
                myIpPort = 1
                sendingUdpClient.Connect(My.Settings.EcuBroadcastAddress, 54323)
            End If
        End If
        ' Any nonzero myIpPort counts as True here.
        If myIpPort Then
            buffer(0) = Asc("P")
            buffer(1) = Asc("E")
            buffer(2) = Asc("0")
            ' Bytes 4 and 5 give a payload length of 1, and byte 6 holds the single payload byte.
            buffer(3) = &H7C   '| trailer byte
            buffer(4) = &H0
            buffer(5) = &H1
            buffer(6) = &H9
            ' SendUdpData refuses to send while ecuOnline is False unless this override is set, so
            ' it is raised only for this exchange and cleared straight after.
            overRideEcuOnlineFlag = True
            receiveBytes = SendUdpData(buffer)
            sendEraseFram = CheckForOK(receiveBytes)
            overRideEcuOnlineFlag = False
        Else
            sendEraseFram = False
        End If
    End Function

    ''' <summary>
    ''' Same flow as sendEraseFram, but sends the five-byte command '*' with no length field. The
    ''' result is True only for a "ZZ" reply.
    ''' </summary>
    Public Function sendResetEeprom() As Boolean

        Dim buffer(4) As Byte
        Dim receiveBytes() As Byte
        Dim response As Integer

        sendResetEeprom = False
        If myIpPort = 0 Then
            response = frmMain.myMsgBox("Search for ECU?", myMsgBoxType.FindEcu)
            If response = 3 Then
                myIpPort = 2
                sendingUdpClient.Connect(My.Settings.EcuDirectAddress, 54323)
            End If
            If response = 4 Then
                myIpPort = 1
                sendingUdpClient.Connect(My.Settings.EcuBroadcastAddress, 54323)
            End If
        End If
        If myIpPort Then
            buffer(0) = Asc("P")
            buffer(1) = Asc("E")
            buffer(2) = Asc("*")
            buffer(3) = &H7B   '{ trailer byte
            buffer(4) = &H0
            overRideEcuOnlineFlag = True
            receiveBytes = SendUdpData(buffer)
            sendResetEeprom = CheckForOK(receiveBytes)
            overRideEcuOnlineFlag = False
        Else
            sendResetEeprom = False
        End If
    End Function

    ''' <summary>
    ''' Sends the reboot command without waiting for any reply. The ECU must already be marked
    ''' online.
    ''' </summary>
    Public Sub SendReboot()

        Dim buffer(4) As Byte

        If ecuOnline Then
            buffer(0) = Asc("P")
            buffer(1) = Asc("E")
            buffer(2) = Asc("R")
            buffer(3) = &H7B   '{ trailer byte
            buffer(4) = &H0   'checkSum
            sendingUdpClient.Send(buffer, buffer.Length)

        Else
            frmMain.myMsgBox("ECU must be online!", myMsgBoxType.Ok)
        End If

    End Sub


    '
    '
    '
    Public Function ReadRealTimeData() As Boolean

        ' Sends command 10 with a rolling counter and decodes a reply of exactly 600 bytes into
        ' realTimeData. A longer reply still counts as success but is not decoded, so realTimeData
        ' keeps its previous values. A shorter reply, or the one-byte placeholder used on timeout,
        ' fails.
        Dim successFlag As Boolean
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim txBuff(4) As Byte
        successFlag = True

        ' The counter cycles 0 to 255 and then wraps to 0. It travels in byte 3, where most
        ' commands put a trailer byte, and the reply is not checked against it.
        If (realTimeDataCounter < 255) Then
            realTimeDataCounter = CByte(realTimeDataCounter + 1)
        Else
            realTimeDataCounter = 0
        End If
        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = CByte(10)
        txBuff(3) = realTimeDataCounter
        txBuff(4) = &H0   'checkSum

        If ecuOnline Then

            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
            Try
                sendingUdpClient.Send(txBuff, txBuff.Length)
            Catch ex As Exception
                frmMain.myMsgBox("Connection Error! " & vbNewLine & vbNewLine & ex.Message, myMsgBoxType.Critical)
                successFlag = False
                ecuOnline = False

            End Try

            ' Try reading until we find the packet we want
            ' This packet has too much info to bother with sync
            ' Then eventually we end up dumping the buffer if there are
            ' no more packets with the desired header
            ' Eventually there is a timeout that will get us out as well
            If successFlag Then
                Try
                    ' A single Receive bounded by ReceiveTimeout. A timeout throws and is replaced
                    ' by the one-byte buffer, which fails the length check below.
                    receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
                    successFlag = True
                Catch ex As Exception
                    receiveBytes = rxBuffer
                    Debug.Print("Real Time: No Data  TimeOut " & ethernetTimeOutValue)
                    successFlag = False
                End Try
            Else
                receiveBytes = rxBuffer
            End If

            If successFlag = True Then
                ' 600 is the only length decodeRealTime accepts. Its field offsets reach byte 529,
                ' so the whole packet must be present.
                If receiveBytes.Length = 600 Then
                    Call decodeRealTime(receiveBytes)
                Else

                    If receiveBytes.Length > 600 Then
                        Debug.Print("Try to recover")
                        successFlag = True
                    Else
                        successFlag = False
                    End If


                End If
            End If
        End If

        If Not successFlag Then
            Debug.Print("ReadRealTimeData Fail")
        End If

        ReadRealTimeData = successFlag

    End Function

    ''' <summary>
    ''' Variant that waits for data to arrive before reading and retries Receive up to 11 times,
    ''' pumping Windows messages between tries. It decodes only replies of exactly 600 bytes.
    ''' </summary>
    Public Function ReadRealTimeDataNew() As Boolean

        Dim successFlag As Boolean
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim txBuff(4) As Byte
        Dim cycleCount As Integer

        Dim waitFlag As Boolean


        successFlag = True
        receiveBytes = rxBuffer
        cycleCount = 0

        If (realTimeDataCounter < 255) Then
            realTimeDataCounter = CByte(realTimeDataCounter + 1)
        Else
            realTimeDataCounter = 0
        End If
        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = CByte(10)
        txBuff(3) = realTimeDataCounter
        txBuff(4) = &H0   'checkSum

        If ecuOnline Then

            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
            ' Raised for the whole exchange and cleared at the end, which every path reaches, so
            ' other code can see a real-time read is in progress.
            waitingOnRealTimeDataFlag = True
            Try
                sendingUdpClient.Send(txBuff, txBuff.Length)
            Catch ex As Exception
                frmMain.myMsgBox("Connection Error! " & vbNewLine & vbNewLine & ex.Message, myMsgBoxType.Critical)
                successFlag = False
                ecuOnline = False

            End Try

            ' Try reading until we find the packet we want
            ' This packet has too much info to bother with sync
            ' Then eventually we end up dumping the buffer if there are
            ' no more packets with the desired header
            ' Eventually there is a timeout that will get us out as well
            waitFlag = False
            cycleCount = 0
            If successFlag Then
                ' The result of the wait is not used. The wait only delays until more than 10
                ' bytes are queued or the count runs out, and Receive then still applies its own
                ' timeout.
                Call waitForEthernetData(500)   '5 second timeout
                While (Not waitFlag)
                    Try
                        receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
                        successFlag = True
                        waitFlag = True
                    Catch ex As Exception
                        successFlag = False
                    End Try
                    If Not waitFlag Then
                        ' DoEvents lets queued window messages run between failed receives, so UI
                        ' event handlers can execute in the middle of this exchange.
                        Application.DoEvents()
                        cycleCount = cycleCount + 1
                        If cycleCount > 10 Then waitFlag = True
                    End If
                End While
            End If


            If successFlag Then
                If receiveBytes.Length = 600 Then
                    Call decodeRealTime(receiveBytes)

                Else

                    If receiveBytes.Length > 600 Then
                        Debug.Print("Try to recover")
                        successFlag = True
                    Else
                        successFlag = False
                    End If

                End If
            End If

        End If
        If Not successFlag Then
            Debug.Print("ReadRealTimeData Fail")
        End If

        waitingOnRealTimeDataFlag = False
        ReadRealTimeDataNew = successFlag

    End Function

    ''' <summary>
    ''' Polls the receive queue until more than 10 bytes are waiting, which returns True, or until
    ''' the delay count passes timeOut10Ms, which returns False. With 500 it makes at most 501 calls
    ''' to Delay1(1).
    ''' </summary>
    Private Function waitForEthernetData(ByVal timeOut10Ms As Integer) As Boolean
        'this routine will wait some time for the ethernet fifo to fill up to more than 10 bytes
        'Normally it only takes 10ms or so
        'but when it takes the BELLETO to dumb the data on Start Of Day, the whole thing seem to bog down
        ' and the wait can go up to 800-900mS or so
        Dim errorFlag As Boolean = False
        Dim waitCounter As Long
        Dim timeOutCounter As Long

        errorFlag = False
        waitCounter = timeOut10Ms
        timeOutCounter = 0

        Dim waitFlag As Boolean = False
        ' The queue is checked before the first delay, so no delay happens when data is already
        ' waiting.
        If receivingUdpClient.Available > 10 Then
            waitFlag = True
            errorFlag = True
        End If
        While (Not waitFlag)
            frmMain.Delay1(1)
            timeOutCounter = timeOutCounter + 1

            If timeOutCounter > waitCounter Then
                waitFlag = True
                errorFlag = False
            End If
            If receivingUdpClient.Available > 10 Then
                waitFlag = True
                errorFlag = True
            End If
        End While
        If timeOutCounter > 1 Then Debug.Print("TimeOutCounter " & timeOutCounter)
        Return errorFlag
    End Function

    Private Sub decodeRealTime(ByVal receiveBytes() As Byte)

        With realTimeData
            ' Multi-byte fields are big-endian, high byte first. Example: bytes 0x0B and 0xB8 give
            ' 11 * 256 + 184 = 3000 rpm.
            .rpm.cal = CInt(receiveBytes(4) * 256 + receiveBytes(5))
            ' Signed fields pass through SignedIntConversion, so negative readings survive, and
            ' then go through the unit converters.
            .air.cal = EcuUnitsToTemperature(CShort(SignedIntConversion(receiveBytes(6), receiveBytes(7))))
            .water.cal = EcuUnitsToTemperature(CShort(SignedIntConversion(receiveBytes(8), receiveBytes(9))))
            ' Throttle is sent in tenths. Example: 0x03 and 0xE8 give 1000, which becomes 100.0.
            .tps.cal = CSng(SignedIntConversion(receiveBytes(10), receiveBytes(11)) / 10.0)
            .map.cal = EcuUnitsToPressure(CShort(SignedIntConversion(receiveBytes(12), receiveBytes(13))))
            ' Lambda is sent in thousandths, so 1000 becomes 1.000.
            .lambda.cal = CSng(SignedIntConversion(receiveBytes(14), receiveBytes(15)) / 1000.0)
            .crankErrorCount = receiveBytes(16)
            .ignition.cal = CSng(SignedIntConversion(receiveBytes(17), receiveBytes(18)) / 10.0)
            .battery.cal = CSng(SignedIntConversion(receiveBytes(19), receiveBytes(20)) / 100.0)
            .userAnalog(0).cal = CSng(SignedIntConversion(receiveBytes(21), receiveBytes(22)) / 1000.0)
            .userAnalog(1).cal = CSng(SignedIntConversion(receiveBytes(23), receiveBytes(24)) / 1000.0)
            .userAnalog(2).cal = CSng(SignedIntConversion(receiveBytes(25), receiveBytes(26)) / 1000.0)
            .lambda.raw = CSng(SignedIntConversion(receiveBytes(27), receiveBytes(28)) / 1000.0)

            .dataAcqEvent = receiveBytes(29)
            .oilPressure.cal = CSng(SignedIntConversion(receiveBytes(30), receiveBytes(31)) / 10.0)
            ' When systemPressureType is 1, the value is converted with psi2kpa after scaling. The
            ' fuel pressure below uses the same rule.
            If engineData.systemPressureType = 1 Then .oilPressure.cal = psi2kpa(.oilPressure.cal)
            .fuelPressure.cal = CSng(SignedIntConversion(receiveBytes(32), receiveBytes(33)) / 10.0)
            If engineData.systemPressureType = 1 Then .fuelPressure.cal = psi2kpa(.fuelPressure.cal)
            .oilPressure.raw = CSng(SignedIntConversion(receiveBytes(34), receiveBytes(35)) / 1000.0)
            .fuelPressure.raw = CSng(SignedIntConversion(receiveBytes(36), receiveBytes(37)) / 1000.0)
            .oilTemperature.cal = EcuUnitsToTemperature(CShort(SignedIntConversion(receiveBytes(38), receiveBytes(39))))

            .ignitionDisableUserInputs = receiveBytes(44)

            .inputStatus = receiveBytes(45)

            .outputStatus = receiveBytes(46)

            .systemStatus1 = receiveBytes(48)

            .lookupLoad1 = receiveBytes(49)
            .lookupLoad2 = receiveBytes(50)
            .lookupRpm1 = receiveBytes(51)
            .lookupRpm2 = receiveBytes(52)

            .p2SystemStatus = receiveBytes(53)
            .p2CrankStatus = receiveBytes(54)
            .p2InjectorStatus = receiveBytes(55)
            .p2CoilStatus = receiveBytes(56)

            .digitalOutputEnableFlag = receiveBytes(57)

            ' Output current is a single byte in tenths. Example: 25 becomes 2.5.
            .digitalOutputCurrent.cal = receiveBytes(59) / 10.0
            .tpsVolts = CSng((receiveBytes(60) * 256 + receiveBytes(61)) / 1000)

            Call DecodeUserOutputs()
            Call decodeOtherStuff()

            ' Raw converter readings are divided by 64. Example: bytes 0x10 and 0x00 give 4096 /
            ' 64 = 64.0.
            .map.raw = CSng((receiveBytes(64) * 256 + receiveBytes(65)) / 64.0)
            .tps.raw = CSng((receiveBytes(66) * 256 + receiveBytes(67)) / 64.0)
            .air.raw = CSng((receiveBytes(68) * 256 + receiveBytes(69)) / 64.0)
            .water.raw = CSng((receiveBytes(70) * 256 + receiveBytes(71)) / 64.0)
            .battery.raw = CSng((receiveBytes(72) * 256 + receiveBytes(73)) / 64.0)
            .userAnalog(0).raw = CSng((receiveBytes(74) * 256 + receiveBytes(75)) / 64.0)
            .userAnalog(1).raw = CSng((receiveBytes(76) * 256 + receiveBytes(77)) / 64.0)
            .userAnalog(2).raw = CSng((receiveBytes(78) * 256 + receiveBytes(79)) / 64.0)

            .oilTemperature.raw = CSng((receiveBytes(80) * 256 + receiveBytes(81)) / 64.0)
            .digitalOutputCurrent.raw = CSng((receiveBytes(90) * 256 + receiveBytes(91)) / 64.0)
            .startingCompPrimingPulse = receiveBytes(92) * 256 + receiveBytes(93)
            .systemTemperature.raw = CSng((receiveBytes(94) * 256.0 + receiveBytes(95)) / 64.0)

            .digitalInput(0) = receiveBytes(96)
            .digitalInput(1) = receiveBytes(97)
            .digitalInput(2) = receiveBytes(98)
            .digitalInput(3) = receiveBytes(99)
            .digitalInput(4) = receiveBytes(100)
            .digitalInput(5) = receiveBytes(101)
            .digitalInput(6) = receiveBytes(102)

            .totalCrankErrors = CUShort(receiveBytes(118) * 256 + receiveBytes(119))
            ' This is a module-level variable, not a realTimeData field, even though it is set
            ' inside the With block.
            dataAcquisitionSfmDevice = receiveBytes(121)
            .primarySoftRevLimitFlag = receiveBytes(122)
            .secondarySoftRevLimitFlag = receiveBytes(123)
            .systemStatus2 = receiveBytes(125)
            .timeCounter = CUShort(receiveBytes(126) * 256 + receiveBytes(127))
            .fireOnToothEdgeFlag = receiveBytes(128)
            ' Built from three bytes that are not next to each other: byte 43 is the low byte,
            ' byte 133 the middle and byte 131 the high. Example: 1, 2 and 3 give 1 + 2 * 256 + 3
            ' * 65536 = 197121.
            .ignitionDisable = receiveBytes(43) + receiveBytes(133) * 256 + receiveBytes(131) * 256 * 256
            .sensorHighStatus = receiveBytes(134)
            .sensorHighStatusLatched = receiveBytes(135)
            .sensorLowStatus = receiveBytes(136)
            .sensorLowStatusLatched = receiveBytes(137)
            .p2ConfigStatus1 = receiveBytes(146)
            .p2ConfigStatus2 = receiveBytes(147)
            .p2ConfigStatus3 = receiveBytes(148)
            .otherStatus = receiveBytes(168)

            .numberOfCoils = receiveBytes(173)

            .chargeTime = CUShort(receiveBytes(174) * 256 + receiveBytes(175))
            .dataAcqWrapFlag = receiveBytes(177)
            .dataAcqFileIndex = receiveBytes(178)


            ' Bit value 8 of systemStatus1 sets usingSecondaryTablesFlag. ReadSwappedArrays uses
            ' that flag to choose which table to request.
            If (realTimeData.systemStatus1 And 8) = 8 Then
                usingSecondaryTablesFlag = True
            Else
                usingSecondaryTablesFlag = False
            End If
            '****   COMP FACTORS   *************************
            '*********************************************
            '*********************************************

            With compFactors
                ' Compensation factors are signed big-endian words, stored without scaling.
                .airTempIgnitionComp = SignedIntConversion(receiveBytes(204), receiveBytes(205))
                .waterTempIgnitionComp = SignedIntConversion(receiveBytes(206), receiveBytes(207))

                .userIgnitionComp(0) = SignedIntConversion(receiveBytes(208), receiveBytes(209))
                .userIgnitionComp(1) = SignedIntConversion(receiveBytes(210), receiveBytes(211))
                .userIgnitionComp(2) = SignedIntConversion(receiveBytes(212), receiveBytes(213))
                .userIgnitionComp(3) = SignedIntConversion(receiveBytes(214), receiveBytes(215))
                .userIgnitionComp(4) = SignedIntConversion(receiveBytes(216), receiveBytes(217))
                .userIgnitionComp(5) = SignedIntConversion(receiveBytes(218), receiveBytes(219))
                .userIgnitionComp(6) = SignedIntConversion(receiveBytes(220), receiveBytes(221))
                .userIgnitionComp(7) = SignedIntConversion(receiveBytes(222), receiveBytes(223))

                .ignitionAngleLookup = SignedIntConversion(receiveBytes(228), receiveBytes(229))

                .digitalInputIgnComp = SignedIntConversion(receiveBytes(246),
                                receiveBytes(247))

                ' Per-cylinder compensation words occupy bytes 403 to 418, two bytes per cylinder.
                .cylinderCompIgnition(0) = SignedIntConversion(receiveBytes(403),
                                              receiveBytes(404))
                .cylinderCompIgnition(1) = SignedIntConversion(receiveBytes(405),
                                                 receiveBytes(406))
                .cylinderCompIgnition(2) = SignedIntConversion(receiveBytes(407),
                                receiveBytes(408))
                .cylinderCompIgnition(3) = SignedIntConversion(receiveBytes(409),
                                   receiveBytes(410))
                .cylinderCompIgnition(4) = SignedIntConversion(receiveBytes(411),
                                receiveBytes(412))
                .cylinderCompIgnition(5) = SignedIntConversion(receiveBytes(413),
                                receiveBytes(414))
                .cylinderCompIgnition(6) = SignedIntConversion(receiveBytes(415),
                                    receiveBytes(416))
                .cylinderCompIgnition(7) = SignedIntConversion(receiveBytes(417),
                                                 receiveBytes(418))
            End With   '    realTimeData.compFactors

            '*************************************************
            '********   SYNC    *********************************
            '*******************************************************

            With realTimeData
                .random2SyncFlag = receiveBytes(249)
                .pulse2SyncFlag = receiveBytes(279)
                .startingCompState = receiveBytes(287)
                ' Starting times are in hundredths. Example: 0x01 and 0xF4 give 500, which becomes
                ' 5.0.
                .startingCompTime = CSng(((receiveBytes(288) * 256 +
                                           receiveBytes(289)) / 100.0))
                .startingCompDecayTime = CSng(((receiveBytes(290) * 256 +
                                                receiveBytes(291)) / 100.0))
                .startingCompDelayTime = CSng(((receiveBytes(292) * 256 +
                                                receiveBytes(293)) / 100.0))

                .startingCompTemp = SignedIntConversion(receiveBytes(294),
                                                receiveBytes(295))

                .startingCompPercentAfterStart =
                       SignedIntConversion(receiveBytes(296),
                                                  receiveBytes(297))

                .startingCompPercentBeforeStart =
                       SignedIntConversion(receiveBytes(298),
                                                  receiveBytes(299))

                .rpmRateOfChange =
                   SignedIntConversion(receiveBytes(345),
                                              receiveBytes(346))

                .tpsRateOfChange =
                    SignedIntConversion(receiveBytes(347),
                                               receiveBytes(348))

                .mapRateOfChange =
                   SignedIntConversion(receiveBytes(349),
                                              receiveBytes(350))

                '******* USER RAW ********************
                '*************************************
                '*************************************
                .userAnalog(0).userRaw = SignedIntConversion(receiveBytes(449),
                                                receiveBytes(450))
                .userAnalog(1).userRaw = SignedIntConversion(receiveBytes(451),
                                                receiveBytes(452))
                .userAnalog(2).userRaw = SignedIntConversion(receiveBytes(453),
                                                receiveBytes(454))
                .userAnalog(3).userRaw = SignedIntConversion(receiveBytes(455),
                                                receiveBytes(456))
                .userAnalog(4).userRaw = SignedIntConversion(receiveBytes(457),
                                                receiveBytes(458))
                .userAnalog(5).userRaw = SignedIntConversion(receiveBytes(459),
                                                receiveBytes(460))
                .userAnalog(6).userRaw = SignedIntConversion(receiveBytes(461),
                                                receiveBytes(462))
                .userAnalog(7).userRaw = SignedIntConversion(receiveBytes(463),
                                                receiveBytes(464))

                .dataAcqSubSector = CUShort(receiveBytes(506) * 256 + receiveBytes(507))
                .dataAcqSubSubSector = receiveBytes(508)
                ' Combines the two parts the same way ReadDataAcqPage splits a page. Example:
                ' sub-sector 2 with sub-sub-sector 5 gives 2 * 16 + 5 = 37.
                .dataAcqPage = .dataAcqSubSector * 16 + .dataAcqSubSubSector
                '
                .userInputIgnitionCutPercent(0) = receiveBytes(521)
                .userInputIgnitionCutPercent(1) = receiveBytes(522)
                .userInputIgnitionCutPercent(2) = receiveBytes(523)
                .userInputIgnitionCutPercent(3) = receiveBytes(524)
                .userInputIgnitionCutPercent(4) = receiveBytes(525)
                .userInputIgnitionCutPercent(5) = receiveBytes(526)
                .userInputIgnitionCutPercent(6) = receiveBytes(527)
                .userInputIgnitionCutPercent(7) = receiveBytes(528)
                .ignitionCutPercent = receiveBytes(529)

            End With

            '*******        Lambda Display             **************
            If engineData.lambdaDisplayType = 1 Then

                ' Display type 1 scales lambda by the stored ratio divided by 100. Example: a
                ' lambda of 1.000 with a ratio of 1470 becomes 14.7.
                realTimeData.lambda.cal = realTimeData.lambda.cal * engineData.lambdaStochRatio / 100.0F
            End If

            ' CalUserData runs last so it converts the userRaw values assigned just above.
            Call CalUserData()

            '**************************************************************

        End With
    End Sub

    ''' <summary>
    ''' Sends command 'F' with the current counter, without advancing it, and takes the four table
    ''' lookup indices from a reply of exactly 12 bytes. A longer reply counts as success but leaves
    ''' the indices unchanged.
    ''' </summary>
    Public Function ReadTracerData() As Boolean

        Dim successFlag As Boolean
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim txBuff(4) As Byte
        successFlag = True

        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = Asc("F")
        txBuff(3) = realTimeDataCounter
        txBuff(4) = &H0   'checkSum

        If ecuOnline Then

            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
            If ethernetTimeOutValue < 500 Then Debug.Print("WTF ReadTracer: ethernetTimeOutValue " & ethernetTimeOutValue)
            Try
                sendingUdpClient.Send(txBuff, txBuff.Length)
            Catch ex As Exception
                frmMain.myMsgBox("Connection Error! " & vbNewLine & vbNewLine & ex.Message, myMsgBoxType.Critical)
                successFlag = False
                ecuOnline = False

            End Try

            ' Try reading until we find the packet we want
            ' This packet has too much info to bother with sync
            ' Then eventually we end up dumping the buffer if there are
            ' no more packets with the desired header
            ' Eventually there is a timeout that will get us out as well
            If successFlag Then
                Try
                    receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
                    successFlag = True
                Catch ex As Exception
                    receiveBytes = rxBuffer
                    Debug.Print("Tracer: No Data  TimeOut " & ethernetTimeOutValue)
                    successFlag = False
                End Try
            Else
                receiveBytes = rxBuffer
            End If

            If successFlag = True Then
                ' Only bytes 4 to 7 are used. Every other realTimeData field keeps its value from
                ' the last full real-time read.
                If receiveBytes.Length = 12 Then
                    With realTimeData
                        .lookupLoad1 = receiveBytes(4)
                        .lookupLoad2 = receiveBytes(5)
                        .lookupRpm1 = receiveBytes(6)
                        .lookupRpm2 = receiveBytes(7)
                    End With
                Else

                    If receiveBytes.Length > 12 Then
                        Debug.Print("tracer data buffer too big")
                        successFlag = True
                    Else
                        successFlag = False
                    End If

                End If
            End If
        End If
        Return successFlag
    End Function

    Private Sub CalUserData()

        Dim channel As Integer

        With realTimeData
            ' Converts all eight user channels, each with its own calibration range from
            ' engineData.
            For channel = 0 To 7
                .userAnalog(channel).userValue = EcuUnitsToUserAnalog(CShort(.userAnalog(channel).userRaw),
                                         engineData.analogChannelCalRange(channel))
            Next
        End With

    End Sub

    Public Sub decodeOtherStuff()

        With realTimeData
            ' Scales a 10-bit reading to 0 to 5. Example: 1023 becomes 5.0 and 512 about 2.50.
            .systemBusVoltage.cal = CSng(.systemBusVoltage.raw * 5.0 / 1023.0)
            ' Example: a raw value of 500 gives 500 * 0.1501 - 49.89 = 25.16.
            .systemTemperature.cal = CSng((.systemTemperature.raw * 0.1501 - 49.89))

            ' A systemTempType of 0 converts the result as value * 9 / 5 + 32.2. Example: 25.16
            ' becomes about 77.49.
            If engineData.systemTempType = 0 Then
                .systemTemperature.cal = CSng(((.systemTemperature.cal * 9.0F /
                                             5.0F) + 32.2))

            End If

        End With

    End Sub

    Public Sub DecodeUserOutputs()


        ' Output 0 counts as on when any bit of outputStatus is set. Only index 0 is updated.
        If realTimeData.outputStatus > 0 Then
            realTimeData.userOutput(0) = True
        Else
            realTimeData.userOutput(0) = False
        End If

    End Sub
    '
    Public Function unSignedIntConversion(ByVal highByte As Byte,
                                          ByVal lowByte As Byte) As UShort

        Dim unSignedResult As UShort

        ' Example: 0x12 and 0x34 give 18 * 256 + 52 = 4660. The multiplication is done in Integer,
        ' so it cannot overflow a byte.
        unSignedResult = CUShort(highByte * 256 + lowByte)

        Return unSignedResult

    End Function

    Public Function SignedIntConversion(ByVal highByte As Byte,
                                        ByVal lowByte As Byte) As Integer

        Dim unsignedResult As UShort
        Dim signedResult As Short

        ' The pair is first read as unsigned, then mapped to two's complement below.
        unsignedResult = CUShort(highByte * 256 + lowByte)

        ' Values above 32767 wrap to negative. Example: 0xFF and 0xFE give 65534 - 65536 = -2, and
        ' 0x80 and 0x00 give -32768.
        If unsignedResult > 32767 Then
            signedResult = CShort(unsignedResult - 65536)
        Else
            signedResult = CShort(unsignedResult)
        End If

        Return signedResult

    End Function

    Public Function SignedCharConversion(ByVal unsignedByte As Byte) As Short

        Dim signedResult As Short

        ' Example: 200 becomes 200 - 256 = -56, while 100 stays 100.
        If (unsignedByte > 127) Then
            signedResult = CShort(unsignedByte - 256)
        Else
            signedResult = CShort(unsignedByte)
        End If

        Return signedResult

    End Function

    '
    '
    Public Function WriteSwappedArrayAction(ByVal action As Byte) As Boolean

        ' Sends command '5' with a single action byte. Offline it returns True without sending;
        ' online it returns True only for a "ZZ" reply.
        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim rxMessage() As Byte

        If ecuOnline Then

            ' Every writer that changes settings raises dataChangedFlag. In the code shown, only
            ' SaveEcuData clears it.
            dataChangedFlag = True
            messageLength = 20

            ' An upper bound of messageLength + 6 gives 27 bytes. Only the header and byte 6 are
            ' set, and the remaining bytes stay zero.
            ReDim txMessage(messageLength + 6)

            txMessage(0) = CByte(Asc("P"))
            txMessage(1) = CByte(Asc("E"))
            txMessage(2) = CByte(Asc("5"))
            txMessage(3) = &H7C   '| trailer byte
            txMessage(4) = HighByteUI(messageLength)
            txMessage(5) = LowByteUI(messageLength)
            txMessage(6) = action

            rxMessage = SendUdpData(txMessage)

            WriteSwappedArrayAction = CheckForOK(rxMessage)


        Else
            ' Offline, the call reports success, so edits made without a connection are not shown
            ' as write failures.
            WriteSwappedArrayAction = True
        End If

    End Function

    '
    Public Function WritePrimarySecondaryArrays(ByVal writePrimaryFlag As Boolean,
                                                ByVal index As Integer) As Boolean

        ' Sends table 1 (ignitionSwapped) as the primary or the secondary copy. Its result is True
        ' offline or when the reply is "ZZ", and False only when the reply is missing or wrong.
        Dim offset As Integer
        Dim errorFlag As Boolean
        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim cycleCount As Integer
        Dim rpmCount As Integer
        Dim loadCount As Integer

        Dim rxMessage() As Byte

        ' An offset of 0 selects the primary copy and 4 the secondary one, so byte 6 holds 1 for
        ' the primary map and 5 for the secondary.
        If writePrimaryFlag Then
            offset = 0
        Else
            offset = 4
        End If

        errorFlag = True
        If ecuOnline Then

            dataChangedFlag = True

            ' 13 * 50 + 4 = 654, so the buffer holds 661 bytes, with table bytes starting at byte
            ' 7.
            messageLength = CUShort((13 * 50) + 4)
            ReDim txMessage(messageLength + 6)

            txMessage(0) = CByte(Asc("P"))
            txMessage(1) = CByte(Asc("E"))
            txMessage(2) = CByte(Asc("$"))
            txMessage(3) = &H7C   '| trailer byte
            txMessage(4) = HighByteUI(messageLength)
            txMessage(5) = LowByteUI(messageLength)
            txMessage(6) = CByte(index + offset)

            cycleCount = 7
            With arrayData
                Select Case index
                    Case 1
                        ' Load is the outer loop and rpm the inner one. This is the same order
                        ' ReadSwappedArrays uses to unpack the table.
                        For loadCount = 0 To .loadPoints
                            For rpmCount = 0 To .rpmPoints
                                txMessage(cycleCount) =
                                CByte(.ignitionSwapped(rpmCount, loadCount))
                                cycleCount = cycleCount + 1
                            Next
                        Next
                    Case Else
                        MsgBox("errorL WritePrimarySecondaryArrays " & index)
                End Select
            End With

            rxMessage = SendUdpData(txMessage)

            ' Despite its name, errorFlag carries the success result.
            If CheckForOK(rxMessage) = False Then errorFlag = False

        End If
        WritePrimarySecondaryArrays = errorFlag

    End Function

    ''' <summary>
    ''' Reads the ignition table copy that is not currently active into ignitionSwapped. It needs
    ''' usingSecondaryTablesFlag, which decodeRealTime sets. The result is False offline or when the
    ''' reply is not exactly 654 bytes.
    ''' </summary>
    Public Function ReadSwappedArrays() As Boolean

        Dim i As Integer
        Dim j As Integer

        Dim primarySecondaryOffset As Integer
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim buffer(7) As Byte
        Dim retFlag As Boolean = True
        Dim index As Integer

        ' This mapping is the reverse of WritePrimarySecondaryArrays, where 0 means primary. While
        ' the secondary tables are active it therefore requests the primary copy, and otherwise
        ' the secondary one.
        If usingSecondaryTablesFlag Then
            primarySecondaryOffset = 0
        Else
            primarySecondaryOffset = 4
        End If

        index = 1
        buffer(0) = Asc("P")
        buffer(1) = Asc("E")
        ' Command 0x12 with a payload length of 1 and the table selector in byte 6. Byte 7 is left
        ' at zero.
        buffer(2) = &H12
        buffer(3) = &H7C   '| trailer byte
        buffer(4) = &H0
        buffer(5) = &H1
        buffer(6) = CByte(index + primarySecondaryOffset)
        If ecuOnline Then

            sendingUdpClient.Send(buffer, buffer.Length)
            Try
                receiveBytes =
                    receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = rxBuffer
            End Try

            ' 4 header bytes plus 650 table bytes.
            If receiveBytes.Length = 654 Then
                With arrayData
                    Select Case index
                        Case 1
                            For j = 0 To .loadPoints
                                For i = 0 To .rpmPoints
                                    ' The cell for rpm column i and load row j sits at 4 + j *
                                    ' (rpmPoints + 1) + i, so each load row is contiguous.
                                    .ignitionSwapped(i, j) =
                                    receiveBytes(4 + j * (.rpmPoints + 1) + i)
                                Next
                            Next
                        Case Else
                            MsgBox("readSwappedArrays " & index & " invalid", MsgBoxStyle.Critical)
                    End Select

                End With
            Else
                retFlag = False

            End If
        Else
            retFlag = False
        End If

        ReadSwappedArrays = retFlag

    End Function


    ''' <summary>
    ''' Requests command 14 and copies 652 payload bytes into engineData.extraArray. That array
    ''' holds the ignition map cell colours, the info string and the encoded password. The result is
    ''' True only for a 656-byte reply.
    ''' </summary>
    Public Function ReadExtraArray() As Boolean
        Dim i As Integer
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim buffer(4) As Byte
        Dim successFlag As Boolean

        successFlag = False
        buffer(0) = Asc("P")
        buffer(1) = Asc("E")
        buffer(2) = Asc(Chr(14))
        buffer(3) = &H7C   '| trailer byte
        buffer(4) = &H0   'checkSum

        If ecuOnline Then

            sendingUdpClient.Send(buffer, buffer.Length)
            If frmDebug.Visible Then frmDebug.displaySendBlock("Extra", buffer)
            'read from port
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
                If frmDebug.Visible Then frmDebug.displayReceiveBlock("Extra", receiveBytes)
            Catch ex As Exception
                receiveBytes = rxBuffer
            End Try

            ' 4 header bytes plus the 652 bytes numbered 0 to 651.
            If (receiveBytes.Length = 656) Then


                With engineData
                    For i = 0 To 651
                        .extraArray(i) = receiveBytes(i + 4)
                    Next
                End With
                successFlag = True
            End If
            ' decodeExtraArray runs whatever the reply length was. After a rejected reply it
            ' decodes the bytes extraArray already held.
            Call decodeExtraArray()
        End If

        ReadExtraArray = successFlag

    End Function

    ''' <summary>
    ''' Packs the ignition cell colours, the info string and the password into extraArray so that
    ''' WriteExtraArray can send any byte range of it. Each colour takes a 2-bit marker index, and
    ''' each byte packs one 2 x 2 block of cells.
    ''' </summary>
    Public Sub encodeExtraArray()


        Dim stop1 As Integer
        Dim stop2 As Integer
        Dim j As Integer
        Dim interlaceCount As Integer
        Dim interlaceIndex As Integer
        Dim tmp As Byte

        stop1 = UBound(arrayData.ignition.backgroundColor, 1)
        stop2 = UBound(arrayData.ignition.backgroundColor, 2)

        tmp = encodeColorIndex(arrayData.ignition.backgroundColor(0, 0), IGNITION_TYPE)
        ' The colour blocks start at this base. For example, with both upper bounds 3 the base is
        ' 2 * 2 = 4, and four blocks follow at 4 to 7.
        interlaceIndex = (stop2 \ 2 + 1) * (stop1 \ 2 + 1)

        For j = 0 To stop1 Step 2
            For interlaceCount = 0 To stop2 Step 2
                ' Bits 0 and 1 hold cell (j, k), bits 2 and 3 cell (j+1, k), bits 4 and 5 cell (j,
                ' k+1), and bits 6 and 7 cell (j+1, k+1). Missing neighbours at an odd edge are
                ' left as zero bits.
                tmp = encodeColorIndex(arrayData.ignition.backgroundColor(j, interlaceCount), IGNITION_TYPE)
                If (j + 1 <= stop1) Then tmp = CByte(tmp +
                                                     encodeColorIndex(arrayData.ignition.backgroundColor(j + 1,
                                                     interlaceCount), IGNITION_TYPE) * 4)

                If (interlaceCount + 1 <= stop2) Then
                    tmp = CByte(tmp +
                                encodeColorIndex(arrayData.ignition.backgroundColor(j,
                                                 interlaceCount + 1), IGNITION_TYPE) * 16)
                    If (j + 1 <= stop1) Then tmp = CByte(tmp +
                                                         encodeColorIndex(arrayData.ignition.backgroundColor(j +
                                                         1, interlaceCount + 1), IGNITION_TYPE) * 64)

                End If
                ' Packed blocks are written from the base decodeExtraArray reads them at, with
                ' the second dimension advancing fastest.
                engineData.extraArray(interlaceIndex) = tmp
                interlaceIndex = interlaceIndex + 1
            Next
        Next
        ' 0x1FB is 507, and the 128 bytes copied below fill 507 to 634. The password block at
        ' 0x27B, which is 635, follows directly.
        interlaceIndex = &H1FB
        arrayData.infoString = ConvertToDisplayableString(arrayData.infoString)
        ' UTF-16 uses two bytes per character, so the 128 copied bytes hold the first 64
        ' characters.
        arrayData.infoStringArray = System.Text.Encoding.Unicode.GetBytes(arrayData.infoString)

        For interlaceCount = 0 To 127
            engineData.extraArray(interlaceIndex) = arrayData.infoStringArray(interlaceCount)
            interlaceIndex = interlaceIndex + 1
        Next
        '
        'encrypt password
        interlaceIndex = &H27B
        For interlaceCount = 0 To 15
            ' XOR with myArray is its own inverse, so decodeExtraArray gets back the original
            ' bytes with the same operation.
            engineData.extraArray(interlaceIndex) = CByte(arrayData.passwordArray(interlaceCount) Xor myArray(interlaceCount))
            interlaceIndex = interlaceIndex + 1
        Next

    End Sub

    ''' <summary>
    ''' Unpacks extraArray into cell colours, the info string and, while online, the password. It is
    ''' the exact inverse of the layout encodeExtraArray writes.
    ''' </summary>
    Public Sub decodeExtraArray()

        Dim stop1 As Integer = UBound(arrayData.ignition.backgroundColor, 1)
        Dim stop2 As Integer = UBound(arrayData.ignition.backgroundColor, 2)
        Dim arrayBase As Integer
        Dim interlaceCount As Integer
        Dim j As Integer
        Dim interlaceindex As Integer
        Dim txt As String

        arrayBase = (stop2 \ 2 + 1) * (stop1 \ 2 + 1)
        For interlaceCount = 0 To stop2
            For j = 0 To stop1
                ' Example: with both upper bounds 3 the base is 4, and cell j = 3, k = 2 reads
                ' byte 4 + 2 \ 2 + (3 \ 2) * 2 = 7.
                interlaceindex = arrayBase + interlaceCount \ 2 + (j \ 2) * (stop2 \ 2 + 1)
                arrayData.ignition.backgroundColor(j, interlaceCount) = decodeColorIndex(engineData.extraArray(interlaceindex), interlaceCount, j, IGNITION_TYPE)
            Next
        Next
        '
        '
        interlaceindex = &H1FB
        For interlaceCount = 0 To 127
            arrayData.infoStringArray(interlaceCount) = engineData.extraArray(interlaceCount + interlaceindex)
        Next

        ' A first byte of 0xFF is treated as an empty store and replaced by 64 spaces, which is
        ' the 128-byte region's length in characters.
        If (arrayData.infoStringArray(0) = &HFF) Then
            txt = New String(" "c, 64)
        Else
            txt = System.Text.Encoding.Unicode.GetString(arrayData.infoStringArray)
        End If
        arrayData.infoString = ConvertToDisplayableString(txt)

        ' The password is decoded only while online. An offline call keeps the passwordArray
        ' already in memory.
        If ecuOnline Then
            'encrypt password
            interlaceindex = &H27B
            For interlaceCount = 0 To 15
                arrayData.passwordArray(interlaceCount) = CByte(engineData.extraArray(interlaceCount + interlaceindex) Xor myArray(interlaceCount))
            Next
        End If

    End Sub

    '
    Public Function encodeColorIndex(ByVal value As Color, ByVal arrayIndex As Integer) As Byte
        ' Maps a colour to its 2-bit marker index for the given table type. When several markers
        ' match, the last one wins; no match, or an unknown type, gives 0.
        Dim i As Integer
        Dim result As Byte

        result = 0

        Select Case arrayIndex
            Case FUEL_TYPE ' 1
                For i = 0 To 3
                    If value = FuelArrayMarkerColor(i) Then result = CByte(i)
                Next
            Case IGNITION_TYPE ' 2
                For i = 0 To 3
                    If value = IgnitionArrayMarkerColor(i) Then result = CByte(i)
                Next
            Case LAMBDA_DESIRED_TYPE ' 3
                For i = 0 To 3
                    If value = DesiredLambdaArrayMarkerColor(i) Then result = CByte(i)
                Next
            Case Else
                Debug.Print("encodeColorIndex Error")
        End Select

        encodeColorIndex = result

    End Function

    ''' <summary>
    ''' Extracts one cell's 2-bit index from a packed byte and returns that table's marker colour.
    ''' decodeExtraArray passes the second array index as row and the first as col.
    ''' </summary>
    Public Function decodeColorIndex(ByVal value As Byte, ByVal row As Integer, ByVal col As Integer, ByVal arrayIndex As Integer) As Color
        Dim rowBit As Byte
        Dim colBit As Byte

        Dim lookup As Byte
        Dim result As Color

        ' row - (row \ 2) * 2 is row mod 2. Example: row 5 gives 1.
        rowBit = CByte(row - (row \ 2) * 2)
        colBit = CByte(col - (col \ 2) * 2)

        ' The masks 3, 12, 48 and 192 select bit pairs 0-1, 2-3, 4-5 and 6-7, and dividing by 4,
        ' 16 or 64 moves the pair down. Example: value 0xB4 with both bits 1 gives (180 And 192) /
        ' 64 = 2.
        If ((rowBit = 0) And
        (colBit = 0)) Then lookup = value And 3
        If ((rowBit = 0) And
        (colBit = 1)) Then lookup = CByte((value And 12) / 4)
        If ((rowBit = 1) And
        (colBit = 0)) Then lookup = CByte((value And 48) / 16)
        If ((rowBit = 1) And
        (colBit = 1)) Then lookup = CByte((value And 192) / 64)

        Select Case arrayIndex
            Case FUEL_TYPE
                result = FuelArrayMarkerColor(lookup)
            Case IGNITION_TYPE
                result = IgnitionArrayMarkerColor(lookup)
            Case LAMBDA_DESIRED_TYPE
                result = DesiredLambdaArrayMarkerColor(lookup)
            Case Else
                Debug.Print("DecodeColorIndex error ")
        End Select

        Return result

    End Function
    '
    Public Function ReadIgnitionArray() As Boolean
        ' Reads the main ignition map into both raw bytes and calibrated angles. The result is
        ' True only for a 654-byte reply. Cells use the same row-major layout as
        ' ReadSwappedArrays.
        Dim i As Integer
        Dim j As Integer

        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim buffer(4) As Byte

        Dim successFlag As Boolean

        successFlag = False
        buffer(0) = Asc("P")
        buffer(1) = Asc("E")
        buffer(2) = CByte(5)
        buffer(3) = &H7C   '| trailer byte
        buffer(4) = &H0   'checkSum
        If ecuOnline Then

            sendingUdpClient.Send(buffer, buffer.Length)

            Try
                receiveBytes =
                    receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = rxBuffer
            End Try

            ' 4 header bytes plus 650 map bytes.
            If receiveBytes.Length = 654 Then
                With arrayData
                    For j = 0 To .loadPoints
                        For i = 0 To .rpmPoints
                            .ignition.raw(i, j) =
                            receiveBytes(4 + j * (.rpmPoints + 1) + i)
                            ' The raw byte is kept beside the calibrated value, because
                            ' WriteIgnitionArray sends raw values back.
                            .ignition.cal(i, j) = EcuUnitsToIgnitionAngle(CByte(.ignition.raw(i, j)))
                        Next
                    Next
                    successFlag = True
                End With
            End If

        End If

        ReadIgnitionArray = successFlag

    End Function

    ''' <summary>
    ''' Reads the hello reply and classifies it: 1 for an ECU, 2 for a bootloader, 3 for another
    ''' board, 0 for no reply or a wrong length. For statuses 1 and 2 it records the unit's address
    ''' and MAC, and for status 1 the hardware id.
    ''' </summary>
    Public Function DecodeHello() As Byte

        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte

        Dim status As Byte = 0

        Try
            receiveBytes =
                receivingUdpClient.Receive(myIpEndPoint)
            If frmDebug.Visible Then frmDebug.displayReceiveBlock("Hello", receiveBytes)
        Catch ex As Exception
            ' A timeout leaves a one-byte placeholder, which fails the 16-byte check and gives
            ' status 0.
            rxBuffer(0) = 0
            receiveBytes = rxBuffer
        End Try

        If receiveBytes.Length = 16 Then
            ' The reply identifies itself in bytes 4 and 5: "E1" for an ECU and "B1" for a
            ' bootloader.
            If receiveBytes(4) = Asc("E") And receiveBytes(5) = Asc("1") Then
                status = 1
            Else
                If receiveBytes(4) = Asc("B") And receiveBytes(5) = Asc("1") Then
                    status = 2
                Else
                    status = 3
                End If
            End If
            If status = 1 Or status = 2 Then

                destIpAddress =
                    CStr(receiveBytes(6)) & "." & CStr(receiveBytes(7)) & "." & CStr(receiveBytes(8)) & "." & CStr(receiveBytes(9))
                destMacAddress =
                                      CStr(receiveBytes(10)) & "." &
                                      CStr(receiveBytes(11)) & "." &
                                      CStr(receiveBytes(12)) & "." &
                                      CStr(receiveBytes(13)) & "." &
                                      CStr(receiveBytes(14)) & "." &
                                      CStr(receiveBytes(15))
                ' The MAC is also kept in Hex1 form with dashes, and without dashes below, for
                ' display and lookup elsewhere.
                myMacAddress = Hex1(receiveBytes(10)) & "-" &
                                Hex1(receiveBytes(11)) & "-" &
                                Hex1(receiveBytes(12)) & "-" &
                                Hex1(receiveBytes(13)) & "-" &
                                Hex1(receiveBytes(14)) & "-" &
                                Hex1(receiveBytes(15))

                myMacAddressNoDashes = Hex1(receiveBytes(10)) &
                     Hex1(receiveBytes(11)) &
                     Hex1(receiveBytes(12)) &
                     Hex1(receiveBytes(13)) &
                     Hex1(receiveBytes(14)) &
                     Hex1(receiveBytes(15))
            Else
                ' An unrecognised board (status 3) resets the addresses the same way as a bad
                ' length does.
                destIpAddress = "0.0.0.0"
                destMacAddress = "00.00.00.00.00.00"
                Debug.Print("Invalid Status")
                myMacAddress = destMacAddress
                myMacAddressNoDashes = "--"

            End If
        Else

            destIpAddress = "0.0.0.0"
            destMacAddress = "00.00.00.00.00.00"
            Debug.Print("Invalid Length")
            myMacAddress = destMacAddress
            myMacAddressNoDashes = "--"


        End If
        ' Only a confirmed ECU sets hardwareId from byte 3. Every other status sets 0xFF.
        If status = 1 Then
            hardwareId = receiveBytes(3) ' bits 0... 4 set defines hardware
        Else
            hardwareId = &HFF
        End If
        '
        Return status

    End Function


    ''' <summary>
    ''' Asks the ECU for its own address and the address it sees for the PC, both in one 12-byte
    ''' reply. If their first two numbers differ, it explains the mismatch and marks the ECU
    ''' offline. Any other reply length changes nothing.
    ''' </summary>
    Public Sub verifyIpConnection()
        Dim destinationIp As String
        ' This local hides the module-level myIpAddress that FindTheEcu sets, so that shared value
        ' is not changed here.
        Dim myIpAddress As String
        Dim buffer(4) As Byte
        Dim receiveBytes() As Byte

        buffer(0) = Asc("P")
        buffer(1) = Asc("E")
        buffer(2) = Asc("v")
        buffer(3) = &H7B   '{ trailer byte
        buffer(4) = &H0   'checkSum

        clearInputBuffer()

        receiveBytes = SendUdpData(buffer)

        If receiveBytes.Length = 12 Then
            If ((receiveBytes(4) = receiveBytes(8)) And (receiveBytes(5) = receiveBytes(9))) Then
                'all good
            Else
                destinationIp = CStr(receiveBytes(4)) & "." & CStr(receiveBytes(5)) & "." & CStr(receiveBytes(6)) & "." & CStr(receiveBytes(7))
                myIpAddress = CStr(receiveBytes(8)) & "." & CStr(receiveBytes(9)) & "." & CStr(receiveBytes(10)) & "." & CStr(receiveBytes(11))
                Dim tmp As String = "Ethernet connection error! " & vbNewLine
                tmp = tmp & "ECU found at IP Address " & destinationIp & vbNewLine
                tmp = tmp & "but" & vbNewLine
                tmp = tmp & "PC-IP Address " & myIpAddress & vbNewLine
                tmp = tmp & "The first two numbers of the IP address and the PC-IP address must agree."
                tmp = tmp & vbNewLine & vbNewLine
                tmp = tmp & "If your connection is direct (PC <-> ECU) try a fixed IP address of 169.254.112.100" & vbNewLine & vbNewLine
                tmp = tmp & "If your connection is networked (PC <-> Router <-> ECU) do not used a fixed IP address" & vbNewLine & vbNewLine


                frmMain.myMsgBox(tmp, myMsgBoxType.Critical)
                ecuOnline = False
            End If
        End If

    End Sub
    '
    Private Function checkIp(ByVal str1 As Object, ByVal str2 As Object) As Boolean
        '
        Dim i1 As Integer
        ' checkIp returns False for empty or dotless input. Otherwise it compares the first two
        ' dot-separated fields after converting each through CByte, so "010" and "10" count as
        ' equal.
        Dim i2 As Integer
        Dim status As Boolean
        Dim num1 As String
        Dim num2 As String
        status = True


        If ((str1 = "") Or (str2 = "")) Then
            status = False
        Else
            i1 = InStr(CStr(str1), ".")
            i2 = InStr(CStr(str2), ".")


            If ((i1 = 0) Or (i2 = 0)) Then
                status = False
            Else
                ' Mid from position 1 with length i1 includes the dot itself. CByte still converts
                ' that text to a number.
                num1 = CStr(CByte(Mid(CStr(str1), 1, i1)))
                num2 = CStr(CByte(Mid(CStr(str2), 1, i2)))

                If num1 <> num2 Then
                    status = False
                Else
                    Dim i3 As Integer
                    Dim i4 As Integer

                    i3 = InStr(i1 + 1, CStr(str1), ".")
                    i4 = InStr(i2 + 1, CStr(str2), ".")
                    num1 = CStr(CByte(Mid(CStr(str1), i1 + 1, i3 - i1 - 1)))
                    num2 = CStr(CByte(Mid(CStr(str2), i2 + 1, i4 - i2 - 1)))

                    If num1 <> num2 Then
                        status = False
                    End If
                End If

            End If
        End If
        Return status

    End Function

    ''' <summary>
    ''' Re-encodes extraArray from the current colours, info string and password, then sends bytes
    ''' minIndex to maxindex with command 0x17. The range bounds travel in bytes 6 to 9, ahead of
    ''' the data.
    ''' </summary>
    Public Function WriteExtraArray(ByVal minIndex As Integer, ByVal maxindex As Integer) As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim rxMessage() As Byte
        encodeExtraArray()

        If ecuOnline Then

            dataChangedFlag = True

            ' Example: the info string range 0x1FB to 0x27A is 128 bytes, so messageLength is 132.
            messageLength = CUShort(maxindex - minIndex + 1 + 4)
            WriteExtraArray = False

            ' The buffer holds messageLength + 7 bytes, which is 10 header bytes, the range and
            ' one spare zero byte at the end.
            ReDim txMessage(messageLength + 6)

            txMessage(0) = CByte(Asc("P"))
            txMessage(1) = CByte(Asc("E"))
            txMessage(2) = CByte(Asc(Chr(&H17)))
            txMessage(3) = &H7C   '| trailer byte
            txMessage(4) = HighByteUI(messageLength)
            txMessage(5) = LowByteUI(messageLength)
            txMessage(6) = HighByteUI(CUShort(minIndex))
            txMessage(7) = LowByteUI(CUShort(minIndex))
            txMessage(8) = HighByteUI(CUShort(maxindex))
            txMessage(9) = LowByteUI(CUShort(maxindex))
            j = 10
            For i = minIndex To maxindex
                txMessage(j) = engineData.extraArray(i)
                j = j + 1
            Next

            rxMessage = SendUdpData(txMessage)

            WriteExtraArray = CheckForOK(rxMessage)

        Else
            WriteExtraArray = True
        End If

    End Function

    Public Function WriteIgnitionArray(ByVal minRow As Integer, ByVal maxRow As Integer, ByVal minCol As Integer, ByVal maxCol As Integer) As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim cycleCount As Integer
        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim rxMessage() As Byte

        If ecuOnline Then
            dataChangedFlag = True

            ' Example: rows 2 to 3 and columns 0 to 4 give 10 cells and a messageLength of 14. The
            ' buffer then holds exactly 6 + 4 + 10 = 20 bytes.
            messageLength = CUShort(((maxRow - minRow + 1) * (maxCol - minCol + 1)) + 4)
            ReDim txMessage(messageLength + 5)
            WriteIgnitionArray = False

            txMessage(0) = CByte(Asc("P"))
            txMessage(1) = CByte(Asc("E"))
            txMessage(2) = CByte(21)

            txMessage(3) = &H7C   '| trailer byte
            txMessage(4) = HighByteUI(messageLength)
            txMessage(5) = LowByteUI(messageLength)

            txMessage(6) = CByte(minRow)
            txMessage(7) = CByte(maxRow)
            txMessage(8) = CByte(minCol)
            txMessage(9) = CByte(maxCol)
            cycleCount = 10
            For i = minRow To maxRow
                For j = minCol To maxCol
                    ' The first index of raw is the rpm column and the second the load row,
                    ' matching ReadIgnitionArray.
                    txMessage(cycleCount) = CByte(arrayData.ignition.raw(j, i))
                    cycleCount = cycleCount + 1
                Next
            Next

            rxMessage = SendUdpData(txMessage)

            WriteIgnitionArray = CheckForOK(rxMessage)
        Else
            WriteIgnitionArray = True
        End If

    End Function


    ''' <summary>
    ''' A positive acknowledgement is a reply of exactly 6 bytes with "ZZ" in bytes 4 and 5. The
    ''' buffer is only read, not changed.
    ''' </summary>
    Public Function CheckForOK(ByRef buffer() As Byte) As Boolean
        Dim ret As Boolean = False

        If buffer.Length = 6 Then
            If (buffer(4) = Asc("Z") And buffer(5) = Asc("Z")) Then
                ret = True
            End If
        End If

        Return ret

    End Function

    ''' <summary>
    ''' Sends a frame and returns the single reply. It returns a one-byte array on timeout or when
    ''' sending is not allowed, so callers can always test Length. The timeout is raised for this
    ''' call only and then restored.
    ''' </summary>
    Public Function SendUdpData(ByRef sendBuffer() As Byte, Optional ByVal waitTimeout As Integer = -1) As Byte()
        Dim rxFail(0) As Byte
        Dim returnBuffer() As Byte
        If (waitTimeout = -1) Then
            ' The shared timeout is raised to at least 500, so later restores also use at least
            ' 500.
            If ethernetTimeOutValue < 500 Then ethernetTimeOutValue = 500
            waitTimeout = ethernetTimeOutValue
        End If

        ' overRideEcuOnlineFlag lets the erase and reset commands go out before the ECU has been
        ' marked online.
        If ecuOnline Or overRideEcuOnlineFlag Then
            sendingUdpClient.Send(sendBuffer, sendBuffer.Length)
            If frmDebug.Visible Then frmDebug.displaySendBlock("SendUdpData", sendBuffer)

            receivingUdpClient.Client.ReceiveTimeout = waitTimeout
            Try
                returnBuffer = receivingUdpClient.Receive(myIpEndPoint)
                If frmDebug.Visible Then frmDebug.displayReceiveBlock("SendUpdData", returnBuffer)
            Catch ex As Exception
                returnBuffer = rxFail
            End Try
            ' The shared timeout is restored even when the caller passed its own waitTimeout.
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
        Else
            returnBuffer = rxFail

        End If

        Return returnBuffer
    End Function

    ''' <summary>
    ''' Serializes the general engine setup into a 350-byte payload with command 0x1E. Fixed offsets
    ''' are counted from byte 6, and bytes for retired fields are sent as zero. The result is True
    ''' offline, or online only for a "ZZ" reply.
    ''' </summary>
    Public Function WriteSetupBlock() As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim index As Integer
        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim rxMessage() As Byte

        If ecuOnline = False Then
            WriteSetupBlock = True
            Exit Function
        End If

        dataChangedFlag = True

        ' The buffer holds 357 bytes. Positions that are never assigned, such as offsets 99 to
        ' 102, stay zero.
        messageLength = CUShort(100 * 3 + 50)
        ReDim txMessage(messageLength + 6)

        txMessage(0) = CByte(Asc("P"))
        txMessage(1) = CByte(Asc("E"))
        txMessage(2) = CByte(Asc(Chr(&H1E)))
        txMessage(3) = &H7C   '| trailer byte
        txMessage(4) = HighByteUI(messageLength)
        txMessage(5) = LowByteUI(messageLength)
        '
        index = 6
        '
        With engineData
            ' ReadOther reads many of these same fields at the same offsets counted from byte 5,
            ' so the reply data sits one byte earlier than this frame's.
            txMessage(index + 0) = .systemTempType
            txMessage(index + 1) = .systemPressureType
            txMessage(index + 2) = .canBusRate
            txMessage(index + 3) = .loadType
            txMessage(index + 4) = .numberOfTachPulsesType
            txMessage(index + 5) = .numberOfCylindersType
            txMessage(index + 6) = .mapSensorType
            txMessage(index + 7) = .tpsSensorType
            txMessage(index + 8) = .airTempSensorType
            txMessage(index + 9) = .waterTempSensorType
            txMessage(index + 10) = .triggerWheelType
            txMessage(index + 11) = .triggerSensorType
            txMessage(index + 12) = .syncPulsesType
            txMessage(index + 13) = .syncSensorType
            txMessage(index + 14) = 0 'OLD waterTemperatureSensorChannel
            txMessage(index + 15) = 0 'OLD airTemperatureSensorChannel
            txMessage(index + 16) = .ignitionType
            txMessage(index + 17) = 0 'OLD Trigger Filter Type
            txMessage(index + 18) = 0 'trigger reference angle
            txMessage(index + 19) = .smartCoilEnable
            txMessage(index + 20) = .everyOtherRevOpenTimeEnable
            txMessage(index + 21) = HighByteUI(.everOtherRevOpenTime)
            txMessage(index + 22) = LowByteUI(.everOtherRevOpenTime)
            txMessage(index + 23) = 0 'OLD daughterBoardId
            txMessage(index + 24) = HighByteUI(.tpsSensorMaxVolts)
            txMessage(index + 25) = LowByteUI(.tpsSensorMaxVolts)
            txMessage(index + 26) = HighByteUI(.tpsSensorMinVolts)
            txMessage(index + 27) = LowByteUI(.tpsSensorMinVolts)
            txMessage(index + 28) = HighByteUI(.fuelPumpPrimeTime)
            txMessage(index + 29) = LowByteUI(.fuelPumpPrimeTime)
            txMessage(index + 30) = .relayType
            txMessage(index + 31) = HighByteSI(.fanOnTemp)
            txMessage(index + 32) = LowbyteSI(.fanOnTemp)
            txMessage(index + 33) = HighByteSI(.fanOffTemp)
            txMessage(index + 34) = LowbyteSI(.fanOffTemp)

            txMessage(index + 35) = .syncTooth
            txMessage(index + 36) = .infoLightEnable
            txMessage(index + 37) = 0 'OLD (GP output) Only on second processor
            txMessage(index + 38) = .twoStepRevLimitArmChannel
            txMessage(index + 39) = .twoStepRevLimitEnable
            txMessage(index + 40) = .twoStepRevLimitInvertFlag
            txMessage(index + 41) = HighByteUI(.twoStepRevLimitRpm)
            txMessage(index + 42) = LowByteUI(.twoStepRevLimitRpm)
            txMessage(index + 43) = HighByteUI(.twoStepRevLimitDeadband)
            txMessage(index + 44) = LowByteUI(.twoStepRevLimitDeadband)
            txMessage(index + 45) = .ignitionEnable
            txMessage(index + 46) = .ignitionCompAirEnable
            txMessage(index + 47) = .ignitionCompWaterEnable
            txMessage(index + 48) = .ignitionCompStartingEnable
            Debug.Print("writeSetupB: airComp " & .ignitionCompAirEnable)
            Debug.Print("writeSetupB: waterComp " & .ignitionCompWaterEnable)
            txMessage(index + 49) = 0  'OLD baroSensorLowerCal
            txMessage(index + 50) = HighByteUI(.primaryRevLimitRpm)
            txMessage(index + 51) = LowByteUI(.primaryRevLimitRpm)
            txMessage(index + 52) = 0 'OLD baroSensorType
            txMessage(index + 53) = 0 'OLD knockSensorThreshold
            txMessage(index + 54) = 0 'OLD rpmWindowPercent
            txMessage(index + 55) = .triggerFilterType
            txMessage(index + 56) = 0 'OLD   startingIgnitionFireOnToothEdgeFlag
            txMessage(index + 57) = 0 'OLD underdriveTimeCounts
            txMessage(index + 58) = .missingToothSensitivityType
            txMessage(index + 59) = 0 'OLD triggerValidThreshold
            txMessage(index + 60) = 0 'OLD debug
            txMessage(index + 61) = 0 'OLD debug
            txMessage(index + 62) = 0 'OLD debug
            txMessage(index + 63) = HighByteSI(.rpmOnValue)
            txMessage(index + 64) = LowbyteSI(.rpmOnValue)
            txMessage(index + 65) = HighByteSI(.rpmOffValue)
            txMessage(index + 66) = LowbyteSI(.rpmOffValue)
            txMessage(index + 67) = 0 'OLD utilityDisc
            txMessage(index + 68) = 0 'OLD utilityP2Debug
            txMessage(index + 69) = HighByteSI(.startingIgnitionAngle)
            txMessage(index + 70) = LowbyteSI(.startingIgnitionAngle)
            txMessage(index + 71) = HighByteUI(.pulse2SyncDelta)
            txMessage(index + 72) = LowByteUI(.pulse2SyncDelta)
            txMessage(index + 73) = HighByteUI(.pulse2SyncPercent)
            txMessage(index + 74) = LowByteUI(.pulse2SyncPercent)
            txMessage(index + 75) = .pulse2syncChannel
            txMessage(index + 76) = HighByteUI(.pulse2SyncRpm)
            txMessage(index + 77) = LowByteUI(.pulse2SyncRpm)
            txMessage(index + 78) = .run2SyncEnable
            txMessage(index + 79) = 0 'OLD selectProcessor
            txMessage(index + 80) = .tachDutyFlag
            txMessage(index + 81) = 0 'OLD I2C Present
            txMessage(index + 82) = 0 'OLD rxOnlyDebug
            txMessage(index + 83) = 0 'OLD usedTimeCalibration
            txMessage(index + 84) = 0 'OLD masterSlaveEnable
            txMessage(index + 85) = 0 'OLD slave1Address
            txMessage(index + 86) = 0 'OLD slave2Address
            txMessage(index + 87) = 0 'OLD slave3Address
            txMessage(index + 88) = 0 'OLD masterFollowMeByte
            txMessage(index + 89) = 0 'OLD slave1FollowMeByte
            txMessage(index + 90) = 0 'OLD slave2FollowMeByte
            txMessage(index + 91) = 0 'OLD slave3FollowMeByte
            txMessage(index + 92) = 0 'OLD slave1ValidPacketCounter
            txMessage(index + 93) = 0 'OLD slave2ValidPacketCounter
            txMessage(index + 94) = 0 'OLD slave3ValidPacketCounter
            txMessage(index + 95) = 0 'OLD slave1InvalidPacketCounter
            txMessage(index + 96) = 0 'OLD slave2InvalidPacketCounter
            txMessage(index + 97) = .random2SyncEnable
            txMessage(index + 98) = 0 'OLD board ID
            txMessage(index + 103) = .cylinderOrder(0)
            txMessage(index + 104) = .cylinderOrder(1)
            txMessage(index + 105) = .cylinderOrder(2)
            txMessage(index + 106) = .cylinderOrder(3)
            '
            txMessage(index + 107) = 0
            txMessage(index + 108) = 0
            txMessage(index + 109) = 0
            txMessage(index + 110) = 0
            txMessage(index + 111) = 0
            txMessage(index + 112) = 0
            txMessage(index + 113) = 0
            txMessage(index + 114) = 0
            txMessage(index + 115) = 0
            txMessage(index + 116) = 0
            txMessage(index + 117) = 0
            txMessage(index + 118) = 0
            txMessage(index + 119) = 0
            '
            txMessage(index + 120) = .pulse2SyncMinFlag
            txMessage(index + 121) = 0
            txMessage(index + 122) = 0
            txMessage(index + 123) = 0
            txMessage(index + 124) = 0
            txMessage(index + 125) = 0
            txMessage(index + 126) = 0
            txMessage(index + 127) = 0
            txMessage(index + 128) = 0
            '
            txMessage(index + 129) = HighByteUI(.startingIgnitionRpm)
            txMessage(index + 130) = LowByteUI(.startingIgnitionRpm)
            txMessage(index + 131) = 0
            txMessage(index + 132) = 0
            txMessage(index + 133) = 0
            txMessage(index + 134) = 0
            txMessage(index + 135) = 0
            txMessage(index + 136) = 0
            txMessage(index + 137) = 0
            txMessage(index + 138) = 0
            txMessage(index + 139) = 0
            txMessage(index + 140) = 0
            txMessage(index + 141) = 0
            txMessage(index + 142) = .triggerPolarityType
            txMessage(index + 143) = .triggerPeakType
            txMessage(index + 144) = .syncPolarityType
            txMessage(index + 145) = .syncPeakType
            txMessage(index + 146) = HighByteUI(.primaryRevLimitDeadband)
            txMessage(index + 147) = LowByteUI(.primaryRevLimitDeadband)
            txMessage(index + 148) = 0 'primarySoftRevLimitType
            txMessage(index + 149) = 0 'primarySoftLimitDegreesPerStep
            txMessage(index + 150) = .primaryRevLimitEnable
            txMessage(index + 151) = 0 'rotaryNumberOfCylinders
            txMessage(index + 152) = .dataAcqStartCondition
            txMessage(index + 153) = HighByteSI(.airTempLowerBounds)
            txMessage(index + 154) = LowbyteSI(.airTempLowerBounds)
            txMessage(index + 155) = HighByteSI(.airTempUpperBounds)
            txMessage(index + 156) = LowbyteSI(.airTempUpperBounds)
            txMessage(index + 157) = HighByteSI(.waterTempLowerBounds)
            txMessage(index + 158) = LowbyteSI(.waterTempLowerBounds)
            txMessage(index + 159) = HighByteSI(.waterTempUpperBounds)
            txMessage(index + 160) = LowbyteSI(.waterTempUpperBounds)
            txMessage(index + 161) = HighByteSI(.tpsSensorLowerBounds)
            txMessage(index + 162) = LowbyteSI(.tpsSensorLowerBounds)
            txMessage(index + 163) = HighByteSI(.tpsSensorUpperBounds)
            txMessage(index + 164) = LowbyteSI(.tpsSensorUpperBounds)
            txMessage(index + 165) = HighByteSI(.mapSensorLowerBounds)
            txMessage(index + 166) = LowbyteSI(.mapSensorLowerBounds)
            txMessage(index + 167) = HighByteSI(.mapSensorUpperBounds)
            txMessage(index + 168) = LowbyteSI(.mapSensorUpperBounds)
            txMessage(index + 169) = 0
            txMessage(index + 170) = 0
            txMessage(index + 171) = 0
            txMessage(index + 172) = 0
            txMessage(index + 173) = 0
            txMessage(index + 174) = 0
            txMessage(index + 175) = 0
            txMessage(index + 176) = 0
            txMessage(index + 177) = 0
            txMessage(index + 178) = .stagedEnable
            txMessage(index + 179) = .stagedLoadIndex
            txMessage(index + 180) = .stagedRpmIndex
            txMessage(index + 181) = 0
            txMessage(index + 182) = 0
            txMessage(index + 183) = 0
            txMessage(index + 184) = 0
            txMessage(index + 185) = 0
            txMessage(index + 186) = 0
            txMessage(index + 187) = 0
            txMessage(index + 188) = 0
            txMessage(index + 189) = .engineType
            txMessage(index + 190) = .dataAcqSaveList(8)

            txMessage(index + 191) = .modelConfig

            '
            i = 192
            ' Four rows of three unsigned words fill offsets 192 to 215, which are buffer bytes
            ' 198 to 221.
            For j = 0 To 3
                For k = 0 To 2
                    txMessage(index + i) = HighByteUI(.tempSensorResistance(j, k))
                    txMessage(index + i + 1) = LowByteUI(.tempSensorResistance(j, k))
                    i = i + 2
                Next
            Next

            ' index becomes 6 + 216 = 222, and the following fields are numbered from there.
            index = index + i
            txMessage(index) = .user1TempSensorType
            txMessage(index + 1) = .user2TempSensorType
            txMessage(index + 2) = .userTempEnable
            txMessage(index + 3) = .dataAcqSaveList(9)
            txMessage(index + 4) = .dataAcqSaveList(10)
            txMessage(index + 5) = .dataAcqSaveList(11)
            txMessage(index + 6) = HighByteSI(.mapSensorUpperCal)
            txMessage(index + 7) = LowbyteSI(.mapSensorUpperCal)
            txMessage(index + 8) = HighByteSI(.mapSensorLowerCal)
            txMessage(index + 9) = LowbyteSI(.mapSensorLowerCal)

            txMessage(index + 10) = 0 'baroSensorCal
            txMessage(index + 11) = 0 'boostType
            txMessage(index + 12) = 0 'bypassOldNewRatio
            txMessage(index + 13) = 0 'mapslopeFlag
            txMessage(index + 14) = HighByteSI(.ignitionAngleMax)
            txMessage(index + 15) = LowbyteSI(.ignitionAngleMax)
            txMessage(index + 16) = HighByteSI(.ignitionAngleMin)
            txMessage(index + 17) = LowbyteSI(.ignitionAngleMin)
            txMessage(index + 18) = 0 'fastInterruptType
            txMessage(index + 19) = 0 'selectAfcChannel
            txMessage(index + 20) = 0 ' selectRomVersion

            txMessage(index + 21) = .cylinderTooth(0)
            txMessage(index + 22) = .cylinderTooth(1)
            txMessage(index + 23) = .cylinderTooth(2)
            txMessage(index + 24) = .cylinderTooth(3)
            txMessage(index + 25) = .cylinderTooth(4)
            txMessage(index + 26) = .cylinderTooth(5)
            txMessage(index + 27) = .cylinderTooth(6)
            txMessage(index + 28) = .cylinderTooth(7)
            txMessage(index + 29) = .cylinderOffsetAngle(0)
            txMessage(index + 30) = .cylinderOffsetAngle(1)
            txMessage(index + 31) = .cylinderOffsetAngle(2)
            txMessage(index + 32) = .cylinderOffsetAngle(3)
            txMessage(index + 33) = .cylinderOffsetAngle(4)
            txMessage(index + 34) = .cylinderOffsetAngle(5)
            txMessage(index + 35) = .cylinderOffsetAngle(6)
            txMessage(index + 36) = .cylinderOffsetAngle(7)

            '  data Acq

            txMessage(index + 37) = 0 ' spare as array requires 2bytes
            txMessage(index + 38) = .analogChannelFilter(0)
            txMessage(index + 39) = .analogChannelFilter(1)
            txMessage(index + 40) = .analogChannelFilter(2)
            txMessage(index + 41) = .analogChannelFilter(3)

            txMessage(index + 42) = .analogChannelFilter(4)
            txMessage(index + 43) = .analogChannelFilter(5)
            txMessage(index + 44) = .analogChannelFilter(6)
            txMessage(index + 45) = .analogChannelFilter(7)

            txMessage(index + 46) = .airTempFilterType
            txMessage(index + 47) = .waterTempFilterType
            txMessage(index + 48) = .mapFilterType
            txMessage(index + 49) = .tpsFilterType

            txMessage(index + 50) = 0 'digitalOutputCheckEnable
            txMessage(index + 51) = .lambda1FilterType

            ' From here index is an absolute buffer position, 296, rather than an offset from the
            ' header.
            index = 296
            '    end of the left over stuff



            '
            txMessage(index + 0) = .user(0).enable
            txMessage(index + 1) = .user(1).enable
            txMessage(index + 2) = .user(2).enable
            txMessage(index + 3) = 0 ' ECU .user(3).enable
            txMessage(index + 4) = 0 ' ECU .user(4).enable
            txMessage(index + 5) = 0 ' ECU .user(5).enable
            txMessage(index + 6) = 0 ' ECU .user(6).enable
            txMessage(index + 7) = 0 ' ECU .user(7).enable
            txMessage(index + 8) = 0 ' ECU .aim.enable
            txMessage(index + 9) = 0 ' ECU .scramble.enable
            txMessage(index + 10) = 0
            txMessage(index + 11) = 0

            ' index moves to 308 for the out-of-range values. The save list entries land at 324 to
            ' 328 and at 337 and 338, and the gaps stay zero.
            index = index + 12

            txMessage(index) = HighByteSI(.airTempSensorOutOfRangeValue)
            txMessage(index + 1) = LowbyteSI(.airTempSensorOutOfRangeValue)
            txMessage(index + 2) = HighByteSI(.waterTempSensorOutOfRangeValue)
            txMessage(index + 3) = LowbyteSI(.waterTempSensorOutOfRangeValue)
            txMessage(index + 4) = HighByteSI(.mapSensorOutOfRangeValue)
            txMessage(index + 5) = LowbyteSI(.mapSensorOutOfRangeValue)
            txMessage(index + 6) = HighByteSI(.tpsSensorOutOfRangeValue)
            txMessage(index + 7) = LowbyteSI(.tpsSensorOutOfRangeValue)

            txMessage(index + 16) = .dataAcqSaveList(15)
            txMessage(index + 17) = .dataAcqSaveList(16)
            txMessage(index + 18) = .dataAcqSaveList(17)
            txMessage(index + 19) = .dataAcqSaveList(18)
            txMessage(index + 20) = .dataAcqSaveList(19)

            txMessage(index + 29) = .dataAcqSaveList(20)
            txMessage(index + 30) = .dataAcqSaveList(21)

        End With

        ' The reply must be "ZZ". Any other reply, or a timeout, returns False.
        rxMessage = SendUdpData(txMessage)
        WriteSetupBlock = CheckForOK(rxMessage)


    End Function


    ''' <summary>
    ''' Decodes the 700-byte settings reply into engineData and arrayData by walking a running index
    ''' through fixed fields, then refreshes units and lambda labels on every form. The result is
    ''' True only for a 700-byte reply.
    ''' </summary>
    Public Function ReadOther() As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim index As Integer
        Dim successFlag As Boolean
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim txBuff(4) As Byte

        successFlag = False
        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = Asc(Chr(8))
        txBuff(3) = &H7C   '| trailer byte
        txBuff(4) = &H0   'checkSum

        If ecuOnline Then

            sendingUdpClient.Send(txBuff, txBuff.Length)
            '1st attempt
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = rxBuffer
            End Try

            ' Fields start at byte 5. Example: systemTempType is at 5, and WriteSetupBlock sends
            ' it at 6.
            index = 5
            If receiveBytes.Length = 700 Then
                With engineData
                    .systemTempType = receiveBytes(index + 0)
                    .systemPressureType = receiveBytes(index + 1)
                    .canBusRate = receiveBytes(index + 2)
                    .loadType = receiveBytes(index + 3)
                    .numberOfTachPulsesType = receiveBytes(index + 4)
                    .numberOfCylindersType = receiveBytes(index + 5)
                    .mapSensorType = receiveBytes(index + 6)
                    .tpsSensorType = receiveBytes(index + 7)
                    .airTempSensorType = receiveBytes(index + 8)
                    .waterTempSensorType = receiveBytes(index + 9)
                    .triggerWheelType = receiveBytes(index + 10)
                    .triggerSensorType = receiveBytes(index + 11)
                    .syncPulsesType = receiveBytes(index + 12)
                    .syncSensorType = receiveBytes(index + 13)
                    .waterTempSensorChannel = receiveBytes(index + 14)
                    .airTempSensorChannel = receiveBytes(index + 15)
                    .ignitionType = receiveBytes(index + 16)
                    .triggerFilterType = receiveBytes(index + 17)
                    ' These two fields are forced to 0 instead of being read. startingIgnitionRpm
                    ' is filled later by readStarting, which GetEcuData runs after this function.
                    .triggerReferenceAngle = 0
                    ' boardID and daughterBoardID are module-level values. They come from
                    ' positions that WriteSetupBlock sends back as zero.
                    boardID = receiveBytes(index + 18)
                    .missingToothSensitivityType = receiveBytes(index + 19)
                    .everyOtherRevOpenTimeEnable = receiveBytes(index + 20)
                    .everOtherRevOpenTime = CUShort(receiveBytes(index + 21) * 256 + receiveBytes(index + 22))
                    daughterBoardID = receiveBytes(index + 23)
                    .tpsSensorMaxVolts = CUShort(receiveBytes(index + 24) * 256 + receiveBytes(index + 25))
                    .tpsSensorMinVolts = CUShort(receiveBytes(index + 26) * 256 + receiveBytes(index + 27))
                    .relayType = receiveBytes(index + 28)
                    .fanOnTemp = CShort(SignedIntConversion(receiveBytes(index + 29),
                                                           receiveBytes(index + 30)))
                    .fanOffTemp = CShort(SignedIntConversion(receiveBytes(index + 31),
                                                            receiveBytes(index + 32)))
                    '33 oil pressure sensor types - new
                    .oilPressureSensorType = receiveBytes(index + 34)
                    .syncTooth = receiveBytes(index + 35)

                    '36 oil temp sensor channel - new
                    .oilTempSensorChannel = receiveBytes(index + 37)
                    .oilTempSensorType = receiveBytes(index + 38)
                    .oilPressureSensorChannel = receiveBytes(index + 39)
                    .fuelPressureSensorType = receiveBytes(index + 40)
                    .fuelPressureSensorChannel = receiveBytes(index + 41)

                    .fuelPumpPrimeTime = CUShort(receiveBytes(index + 42) * 256 + receiveBytes(index + 43))
                    .ignitionEnable = receiveBytes(index + 45)
                    .ignitionCompStartingEnable = receiveBytes(index + 48)
                    .primaryRevLimitRpm = CUShort(receiveBytes(index + 50) * 256 + receiveBytes(index + 51))
                    .startingIgnitionRpm = 0
                    .tachDutyFlag = receiveBytes(index + 56)

                    ' index becomes 62, and the sync fields follow from 64.
                    index = index + 57
                    .run2SyncEnable = receiveBytes(index + 2)
                    .pulse2SyncRpm = CUShort(receiveBytes(index + 3) * 256 + receiveBytes(index + 4))
                    .pulse2SyncDelta = CUShort(receiveBytes(index + 5) * 256 + receiveBytes(index + 6))
                    .pulse2SyncPercent = CUShort(receiveBytes(index + 7) * 256 + receiveBytes(index + 8))
                    .pulse2syncChannel = receiveBytes(index + 9)
                    .pulse2SyncMinFlag = receiveBytes(index + 10)

                    .airTempSensorOutOfRangeValue = CShort(SignedIntConversion(receiveBytes(index + 11),
                                                                              receiveBytes(index + 12)))
                    .waterTempSensorOutOfRangeValue = CShort(SignedIntConversion(receiveBytes(index + 13),
                                                                                receiveBytes(index + 14)))
                    .mapSensorOutOfRangeValue = CShort(SignedIntConversion(receiveBytes(index + 15),
                                                                          receiveBytes(index + 16)))


                    .cylinderOrder(0) = receiveBytes(index + 17)
                    .cylinderOrder(1) = receiveBytes(index + 18)
                    .cylinderOrder(2) = receiveBytes(index + 19)
                    .cylinderOrder(3) = receiveBytes(index + 20)

                    .tpsSensorOutOfRangeValue = CShort(SignedIntConversion(receiveBytes(index + 21),
                                                                          receiveBytes(index + 22)))
                    .digitalInputType(0) = receiveBytes(index + 23)
                    .digitalInputType(1) = receiveBytes(index + 24)
                    ' canBusRate is read again here, replacing the value taken at byte 7.
                    .canBusRate = receiveBytes(index + 25)
                    .rpmOnValue = CShort(SignedIntConversion(receiveBytes(index + 26),
                                                            receiveBytes(index + 27)))
                    .rpmOffValue = CShort(SignedIntConversion(receiveBytes(index + 28),
                                                             receiveBytes(index + 29)))

                    ' index becomes 92, where the two-step limiter fields start.
                    index = index + 30

                    .twoStepRevLimitEnable = receiveBytes(index)
                    .twoStepRevLimitArmChannel = receiveBytes(index + 1)
                    .twoStepRevLimitInvertFlag = receiveBytes(index + 2)

                    .twoStepRevLimitRpm = CUShort(receiveBytes(index + 3) * 256 + receiveBytes(index + 4))
                    .twoStepRevLimitDeadband = CUShort(receiveBytes(index + 5) * 256 + receiveBytes(index + 6))

                    ' index becomes 102. The unsigned extra words then fill 102 to 117 and the
                    ' signed ones 118 to 133.
                    index = index + 10

                    For j = 0 To 7
                        .UIextraS(j) = CUShort(receiveBytes(index) * 256 + receiveBytes(index + 1))
                        index = index + 2
                    Next

                    For j = 0 To 7
                        .SIextraS(j) = CShort(SignedIntConversion(receiveBytes(index),
                                                receiveBytes(index + 1)))
                        index = index + 2
                    Next

                    .analogChannelFilter(0) = receiveBytes(index + 0)
                    .analogChannelFilter(1) = receiveBytes(index + 1)
                    .analogChannelFilter(2) = receiveBytes(index + 2)
                    index = index + 3

                    .airTempFilterType = receiveBytes(index + 0)
                    .waterTempFilterType = receiveBytes(index + 1)
                    .mapFilterType = receiveBytes(index + 2)
                    .tpsFilterType = receiveBytes(index + 3)
                    .digitalOutputTestLightFlag(0) = receiveBytes(index + 4)
                    .cylinderCompIgnitionType = receiveBytes(index + 5)


                    ' index becomes 143. The eight input words fill 143 to 158 and the 8 x 8 value
                    ' grid fills 159 to 286.
                    index = index + 6
                    '    end of the left over stuff

                    For i = 0 To 7
                        .cylinderCompIgnitionInputArray(i) = CShort(SignedIntConversion(receiveBytes(index),
                                                                                         receiveBytes(index + 1)))
                        index = index + 2
                    Next

                    For i = 0 To 7
                        For j = 0 To 7
                            .cylinderCompIgnitionValueArray(i, j) = CShort(SignedIntConversion(receiveBytes(index),
                                                                          receiveBytes(index + 1)))
                            index = index + 2
                        Next
                    Next
                    ' Skips 7 bytes after the 8x8 value grid before the digital output fields.
                    index = index + 7

                    .digitalOutputType(0) = receiveBytes(index)
                    .digitalOutputValues(0) = CShort(SignedIntConversion(receiveBytes(index + 1),
                                                                          receiveBytes(index + 2)))
                    .digitalOutputValues(1) = CShort(SignedIntConversion(receiveBytes(index + 3),
                                                                              receiveBytes(index + 4)))
                    ' The load axis starts at 299. Its length, and the rpm axis length, come from
                    ' UBound, so the arrays must match the ECU's reply.
                    index = index + 5

                    With arrayData
                        For i = 0 To UBound(.loadArray)
                            .loadArray(i) = CUShort(receiveBytes(index) * 256 + receiveBytes(index + 1))
                            index = index + 2
                        Next
                        For i = 0 To UBound(.rpmArray)
                            .rpmArray(i) = CUShort(receiveBytes(index) * 256 + receiveBytes(index + 1))
                            index = index + 2
                        Next
                    End With

                    With engineData

                        .fastInterruptType = receiveBytes(index + 0)
                        .fastInterruptDelayTimeIndex = receiveBytes(index + 1)
                        .fastInterruptCutTimeIndex = receiveBytes(index + 2)
                        .fastInterruptResetTimeIndex = receiveBytes(index + 3)

                        .triggerPolarityType = receiveBytes(index + 4)
                        .triggerPeakType = receiveBytes(index + 5)
                        .syncPolarityType = receiveBytes(index + 6)
                        .syncPeakType = receiveBytes(index + 7)
                        .primaryRevLimitDeadband = CUShort(receiveBytes(index + 8) * 256 + receiveBytes(index + 9))
                        .primaryRevLimitEnable = receiveBytes(index + 12)
                        .dataAcqStartCondition = receiveBytes(index + 14)

                        .airTempLowerBounds = CShort(SignedIntConversion(receiveBytes(index + 15),
                                                              receiveBytes(index + 16)))
                        .airTempUpperBounds = CShort(SignedIntConversion(receiveBytes(index + 17),
                                                              receiveBytes(index + 18)))
                        .waterTempLowerBounds = CShort(SignedIntConversion(receiveBytes(index + 19),
                                                              receiveBytes(index + 20)))
                        .waterTempUpperBounds = CShort(SignedIntConversion(receiveBytes(index + 21),
                                                              receiveBytes(index + 22)))
                        .tpsSensorLowerBounds = CShort(SignedIntConversion(receiveBytes(index + 23),
                                                              receiveBytes(index + 24)))
                        .tpsSensorUpperBounds = CShort(SignedIntConversion(receiveBytes(index + 25),
                                                              receiveBytes(index + 26)))

                        .mapSensorLowerBounds = CShort(SignedIntConversion(receiveBytes(index + 27),
                                                              receiveBytes(index + 28)))
                        .mapSensorUpperBounds = CShort(SignedIntConversion(receiveBytes(index + 29),
                                                              receiveBytes(index + 30)))
                        .mapSensorUpperCal = CShort(SignedIntConversion(receiveBytes(index + 31),
                                                   receiveBytes(index + 32)))
                        .mapSensorLowerCal = CShort(SignedIntConversion(receiveBytes(index + 33),
                                               receiveBytes(index + 34)))


                        index = index + 40

                        .digitalInputDirection = receiveBytes(index + 1)

                        .engineType = receiveBytes(index + 2)

                        index = index + 3
                        ' Only two rows of tempSensorResistance are read here. WriteSetupBlock
                        ' sends four rows and WriteSensorBlock three.
                        For j = 0 To 1
                            For k = 0 To 2
                                .tempSensorResistance(j, k) = CUShort(receiveBytes(index) * 256 + receiveBytes(index + 1))
                                index = index + 2
                            Next
                        Next

                        For k = 0 To 3
                            .analogCutType(k) = receiveBytes(index)
                            .analogCutChannel(k) = receiveBytes(index + 1)
                            .analogCutPoints(k, 0) = CShort(SignedIntConversion(receiveBytes(index + 2), receiveBytes(index + 3)))
                            .analogCutPoints(k, 1) = CShort(SignedIntConversion(receiveBytes(index + 4), receiveBytes(index + 5)))
                            index = index + 6
                        Next

                        .cylinderCompIgnitionEnable = receiveBytes(index)

                        .ignitionAngleMax = CShort(SignedIntConversion(receiveBytes(index + 1),
                                               receiveBytes(index + 2)))

                        .ignitionAngleMin = CShort(SignedIntConversion(receiveBytes(index + 3),
                                               receiveBytes(index + 4)))

                        .cylinderTooth(0) = receiveBytes(index + 8)
                        .cylinderTooth(1) = receiveBytes(index + 9)
                        .cylinderTooth(2) = receiveBytes(index + 10)
                        .cylinderTooth(3) = receiveBytes(index + 11)
                        .cylinderTooth(4) = receiveBytes(index + 12)
                        .cylinderTooth(5) = receiveBytes(index + 13)
                        .cylinderTooth(6) = receiveBytes(index + 14)
                        .cylinderTooth(7) = receiveBytes(index + 15)
                        .cylinderOffsetAngle(0) = receiveBytes(index + 16)
                        .cylinderOffsetAngle(1) = receiveBytes(index + 17)
                        .cylinderOffsetAngle(2) = receiveBytes(index + 18)
                        .cylinderOffsetAngle(3) = receiveBytes(index + 19)
                        .cylinderOffsetAngle(4) = receiveBytes(index + 20)
                        .cylinderOffsetAngle(5) = receiveBytes(index + 21)
                        .cylinderOffsetAngle(6) = receiveBytes(index + 22)
                        .cylinderOffsetAngle(7) = receiveBytes(index + 23)

                        index = index + 24

                        .digitalInputFixedAdvance(0) = CShort(SignedIntConversion(receiveBytes(index),
                                                receiveBytes(index + 1)))
                        .digitalInputFixedAdvance(1) = CShort(SignedIntConversion(receiveBytes(index + 2),
                                        receiveBytes(index + 3)))

                        .infoLightEnable = receiveBytes(index + 4)
                        .smartCoilEnable = receiveBytes(index + 6)
                        index = index + 7

                        .lambdaSensorChannel = receiveBytes(index + 0)
                        .lambdaSensorType = receiveBytes(index + 1)
                        .lambdaDisplayType = receiveBytes(index + 2)
                        .lambdaStochRatio = CUShort(SignedIntConversion(receiveBytes(index + 3), receiveBytes(index + 4)))
                        .lambda1Cal_0V = CShort(SignedIntConversion(receiveBytes(index + 5), receiveBytes(index + 6)))
                        .lambda1Cal_5V = CShort(SignedIntConversion(receiveBytes(index + 7), receiveBytes(index + 8)))

                        Debug.Print("readOther " & .lambdaSensorType & " " & .lambdaSensorChannel)
                        ' SetupUnits and the form refresh run after the lambda and pressure
                        ' settings are read, so displayed units follow the new values.
                        Call SetupUnits()
                        Call updateAllFormsWithLambdaUnits()

                    End With

                End With

                ' Success is reported only after every field has been decoded from a 700-byte
                ' reply.
                successFlag = True
            End If

        End If

        ReadOther = successFlag

    End Function

    ''' <summary>
    ''' Sends the diagnostic output overrides, nine payload bytes, with command '.' and waits up to
    ''' three seconds for a "ZZ" reply. It sends directly rather than through SendUdpData.
    ''' </summary>
    Public Function WriteDiagnosticOutputs() As Boolean
        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim rxMessage() As Byte
        Dim dummyRx(0) As Byte


        If ecuOnline Then

            ' messageLength is 13, and the upper bound messageLength + 5 gives 19 bytes. Fields
            ' fill 6 to 14 and the rest stay zero.
            messageLength = CUShort(0 + 8 + 5)
            ReDim txMessage(messageLength + 5)
            WriteDiagnosticOutputs = False

            txMessage(0) = CByte(Asc("P"))
            txMessage(1) = CByte(Asc("E"))
            txMessage(2) = CByte(Asc("."))

            txMessage(3) = &H7C   '| trailer byte
            txMessage(4) = HighByteUI(messageLength)
            txMessage(5) = LowByteUI(messageLength)

            txMessage(6) = diagnosticFireCoil
            txMessage(7) = diagnosticFireDigital
            txMessage(8) = diagnosticDisableCoil
            txMessage(9) = diagnosticFixedAdvanceEnable
            txMessage(10) = HighByteSI(diagnosticFixedAdvance)
            txMessage(11) = LowbyteSI(diagnosticFixedAdvance)
            txMessage(12) = HighByteUI(diagnosticDigitalOutputOnTime)
            txMessage(13) = LowByteUI(diagnosticDigitalOutputOnTime)
            txMessage(14) = diagnosticFireDigitalOverride

            sendingUdpClient.Send(txMessage, txMessage.Length)

            ' The three-second wait covers this reply only. The normal timeout is restored after
            ' the check.
            receivingUdpClient.Client.ReceiveTimeout = 3000
            Try
                rxMessage = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                rxMessage = dummyRx
            End Try

            WriteDiagnosticOutputs = CheckForOK(rxMessage)
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
        Else
            WriteDiagnosticOutputs = True
        End If

    End Function

    ''' <summary>
    ''' Sends the stop command '/' with an empty payload and returns True only for "ZZ". Unlike the
    ''' writers, it returns False when offline.
    ''' </summary>
    Public Function StopEngine() As Boolean

        Dim buffer(5) As Byte
        Dim rxBuffer() As Byte

        StopEngine = False
        buffer(0) = Asc("P")
        buffer(1) = Asc("E")
        buffer(2) = Asc("/")
        buffer(3) = &H7C   '| trailer byte
        buffer(4) = &H0
        buffer(5) = &H0

        If ecuOnline Then
            rxBuffer = SendUdpData(buffer)
            StopEngine = CheckForOK(rxBuffer)
        End If
    End Function

    ''' <summary>
    ''' Decodes channel names, scale and offset floats, digital input and output names, and
    ''' calibration points from a 400-byte reply. The result is True only for that length.
    ''' </summary>
    Public Function ReadUserData() As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim successFlag As Boolean
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim txBuff(4) As Byte
        Dim receiveIndex As Integer
        Dim count As Integer

        successFlag = False
        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = CByte(&H13)
        txBuff(3) = &H7C   '| trailer byte
        txBuff(4) = &H0   'checkSum

        If ecuOnline Then

            sendingUdpClient.Send(txBuff, txBuff.Length)

            '1st attempt
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = rxBuffer
            End Try

            If receiveBytes.Length = 400 Then
                ' The index is advanced once more before the loop, so fields start at byte 6.
                receiveIndex = 5
                With engineData
                    receiveIndex = receiveIndex + 1
                    ' Each analog channel takes 16 bytes: an 8-byte name, a 4-byte scale and a
                    ' 4-byte offset. The eight channels fill 6 to 133.
                    For i = 0 To 7
                        For j = 0 To 7
                            .analogChannelName(i).nameArray(j) = receiveBytes(receiveIndex)
                            receiveIndex = receiveIndex + 1
                        Next

                        For j = 0 To 3
                            .analogChannelScale(i).calArray(j) = receiveBytes(receiveIndex)
                            receiveIndex = receiveIndex + 1
                        Next
                        For j = 0 To 3
                            .analogChannelOffset(i).calArray(j) = receiveBytes(receiveIndex)
                            receiveIndex = receiveIndex + 1
                        Next

                    Next
                    ' Floats and names are converted only after all raw bytes have been copied
                    ' into their arrays.
                    For i = 0 To 7
                        .analogChannelScale(i).calValue = ByteArrayToSingle(.analogChannelScale(i).calArray)
                        .analogChannelOffset(i).calValue = ByteArrayToSingle(.analogChannelOffset(i).calArray)
                        .analogChannelName(i).nameString = ByteArrayToString(.analogChannelName(i).nameArray)
                    Next

                    For count = 0 To UBound(.digitalInputName)
                        For j = 0 To 7
                            .digitalInputName(count).nameArray(j) = receiveBytes(receiveIndex)
                            receiveIndex = receiveIndex + 1
                        Next
                        .digitalInputName(count).nameString = ByteArrayToString(.digitalInputName(count).nameArray)
                    Next

                    For count = 0 To UBound(.digitalOutputName)
                        For j = 0 To 7
                            .digitalOutputName(count).nameArray(j) = receiveBytes(receiveIndex)
                            receiveIndex = receiveIndex + 1
                        Next
                        .digitalOutputName(count).nameString = ByteArrayToString(.digitalOutputName(count).nameArray)
                    Next

                    ' Each calibration entry takes 9 bytes: the range byte and four signed words.
                    For i = 0 To UBound(.analogChannelCalRange)
                        .analogChannelCalRange(i) = receiveBytes(receiveIndex)
                        .analogChannelCalVoltage1(i) =
                    CShort(SignedIntConversion(receiveBytes(receiveIndex + 1), receiveBytes(receiveIndex + 2)))
                        .analogChannelCalVoltage2(i) =
                    CShort(SignedIntConversion(receiveBytes(receiveIndex + 3), receiveBytes(receiveIndex + 4)))
                        .analogChannelCalValue1(i) =
                    CShort(SignedIntConversion(receiveBytes(receiveIndex + 5), receiveBytes(receiveIndex + 6)))
                        .analogChannelCalValue2(i) =
                    CShort(SignedIntConversion(receiveBytes(receiveIndex + 7), receiveBytes(receiveIndex + 8)))
                        receiveIndex = receiveIndex + 9

                    Next
                    '
                    successFlag = True
                End With

            End If
        End If
        ReadUserData = successFlag

    End Function

    ''' <summary>
    ''' Serializes names, scale and offset floats, and calibration points into a 400-byte payload
    ''' with command '&amp;'. The payload ends with a 0xAA marker. Names and floats are re-encoded
    ''' from their string and Single values first.
    ''' </summary>
    Public Function WriteUserData() As Boolean
        Dim i As Integer
        Dim cycleCount As Integer
        Dim count As Integer

        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim rxMessage() As Byte

        If ecuOnline Then

            dataChangedFlag = True
            ' The buffer holds 407 bytes, and any position not written stays zero.
            messageLength = 400

            ReDim txMessage(messageLength + 6)

            txMessage(0) = CByte(Asc("P"))
            txMessage(1) = CByte(Asc("E"))
            txMessage(2) = CByte(Asc("&"))
            txMessage(3) = &H7C   '| trailer byte
            txMessage(4) = HighByteUI(messageLength)
            txMessage(5) = LowByteUI(messageLength)

            With engineData
                cycleCount = 6
                For count = 0 To 7
                    ' StringToByteArray refreshes nameArray from nameString, so the bytes sent
                    ' reflect the current text.
                    .analogChannelName(count).nameArray = StringToByteArray(.analogChannelName(count).nameString)
                    For i = 0 To 7
                        txMessage(cycleCount) = .analogChannelName(count).nameArray(i)
                        cycleCount = cycleCount + 1
                    Next

                    ' Each Single becomes four bytes through SingleToByteArray.
                    .analogChannelScale(count).calArray = SingleToByteArray(.analogChannelScale(count).calValue)
                    .analogChannelOffset(count).calArray = SingleToByteArray(.analogChannelOffset(count).calValue)

                    For i = 0 To 3
                        txMessage(cycleCount) = .analogChannelScale(count).calArray(i)
                        cycleCount = cycleCount + 1
                    Next
                    For i = 0 To 3
                        txMessage(cycleCount) = .analogChannelOffset(count).calArray(i)
                        cycleCount = cycleCount + 1
                    Next

                Next
                ' One byte is skipped between the analog channel block and the digital input
                ' names.
                cycleCount = cycleCount + 1

                For count = 0 To UBound(.digitalInputName)
                    .digitalInputName(count).nameArray = StringToByteArray(.digitalInputName(count).nameString)
                    For i = 0 To 7
                        txMessage(cycleCount) = .digitalInputName(count).nameArray(i)
                        cycleCount = cycleCount + 1
                    Next
                Next

                For count = 0 To UBound(.digitalOutputName)
                    .digitalOutputName(count).nameArray = StringToByteArray(.digitalOutputName(count).nameString)
                    For i = 0 To 7
                        txMessage(cycleCount) = .digitalOutputName(count).nameArray(i)
                        cycleCount = cycleCount + 1
                    Next
                Next

                'end of user Name
                '
                'voltage and cal range
                For count = 0 To UBound(.analogChannelCalRange)
                    txMessage(cycleCount) = .analogChannelCalRange(count)
                    txMessage(cycleCount + 1) = HighByteSI(.analogChannelCalVoltage1(count))
                    txMessage(cycleCount + 2) = LowbyteSI(.analogChannelCalVoltage1(count))
                    txMessage(cycleCount + 3) = HighByteSI(.analogChannelCalVoltage2(count))
                    txMessage(cycleCount + 4) = LowbyteSI(.analogChannelCalVoltage2(count))
                    txMessage(cycleCount + 5) = HighByteSI(.analogChannelCalValue1(count))
                    txMessage(cycleCount + 6) = LowbyteSI(.analogChannelCalValue1(count))
                    txMessage(cycleCount + 7) = HighByteSI(.analogChannelCalValue2(count))
                    txMessage(cycleCount + 8) = LowbyteSI(.analogChannelCalValue2(count))
                    cycleCount = cycleCount + 9
                Next
            End With
            ' The 0xAA byte is placed directly after the last calibration entry.
            txMessage(cycleCount) = &HAA

            rxMessage = SendUdpData(txMessage)

            WriteUserData = CheckForOK(rxMessage)
        Else
            WriteUserData = True
        End If

    End Function

    '
    Public Function WriteAnalogArrays() As Boolean
        ' Sends the analog cut settings, six bytes per entry, with command 32. ReadOther reads the
        ' same layout.
        Dim i As Integer
        Dim cycleCount As Integer
        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim rxMessage() As Byte

        If ecuOnline Then

            dataChangedFlag = True
            ' 7 * 50 = 350 payload bytes. Only 6 bytes per analog cut entry are used.
            messageLength = 7 * 50

            ReDim txMessage(messageLength + 6)

            txMessage(0) = CByte(Asc("P"))
            txMessage(1) = CByte(Asc("E"))
            txMessage(2) = CByte(Asc(Chr(32)))
            txMessage(3) = &H7C   '| trailer byte
            txMessage(4) = HighByteUI(messageLength)
            txMessage(5) = LowByteUI(messageLength)

            cycleCount = 6
            With engineData
                For i = 0 To UBound(.analogCutType)
                    txMessage(cycleCount) = .analogCutType(i)
                    txMessage(cycleCount + 1) = .analogCutChannel(i)
                    txMessage(cycleCount + 2) = HighByteSI(.analogCutPoints(i, 0))
                    txMessage(cycleCount + 3) = LowbyteSI(.analogCutPoints(i, 0))
                    txMessage(cycleCount + 4) = HighByteSI(.analogCutPoints(i, 1))
                    txMessage(cycleCount + 5) = LowbyteSI(.analogCutPoints(i, 1))
                    cycleCount = cycleCount + 6
                Next
            End With

            rxMessage = SendUdpData(txMessage)
            WriteAnalogArrays = CheckForOK(rxMessage)
        Else
            WriteAnalogArrays = True
        End If

    End Function


    ''' <summary>
    ''' Sends the digital input and output and fast-interrupt settings at fixed positions in a
    ''' 100-byte payload with command '!'.
    ''' </summary>
    Public Function WriteDigitalArrays() As Boolean
        Dim cycleCount As Integer
        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim rxMessage() As Byte

        If ecuOnline Then

            dataChangedFlag = True
            messageLength = 100

            ReDim txMessage(messageLength + 6)

            txMessage(0) = CByte(Asc("P"))
            txMessage(1) = CByte(Asc("E"))
            txMessage(2) = CByte(Asc("!"))
            txMessage(3) = &H7C   '| trailer byte
            txMessage(4) = HighByteUI(messageLength)
            txMessage(5) = LowByteUI(messageLength)

            cycleCount = 6

            txMessage(cycleCount) = engineData.digitalInputType(0)
            txMessage(cycleCount + 1) = engineData.digitalInputType(1)
            txMessage(cycleCount + 2) = engineData.digitalInputDirection
            txMessage(cycleCount + 3) = HighByteSI(engineData.digitalInputFixedAdvance(0))
            txMessage(cycleCount + 4) = LowbyteSI(engineData.digitalInputFixedAdvance(0))
            txMessage(cycleCount + 5) = HighByteSI(engineData.digitalInputFixedAdvance(1))
            txMessage(cycleCount + 6) = LowbyteSI(engineData.digitalInputFixedAdvance(1))

            ' Input settings fill 6 to 12. The fast-interrupt bytes start at 16 after a gap of
            ' zeros.
            cycleCount = cycleCount + 10

            txMessage(cycleCount) = engineData.fastInterruptType
            txMessage(cycleCount + 1) = engineData.fastInterruptDelayTimeIndex
            txMessage(cycleCount + 2) = engineData.fastInterruptCutTimeIndex
            txMessage(cycleCount + 3) = engineData.fastInterruptResetTimeIndex

            ' The digital output fields start at 36.
            cycleCount = cycleCount + 20

            txMessage(cycleCount) = engineData.digitalOutputType(0)
            txMessage(cycleCount + 1) = HighByteSI(engineData.digitalOutputValues(0))
            txMessage(cycleCount + 2) = LowbyteSI(engineData.digitalOutputValues(0))
            txMessage(cycleCount + 3) = HighByteSI(engineData.digitalOutputValues(1))
            txMessage(cycleCount + 4) = LowbyteSI(engineData.digitalOutputValues(1))

            rxMessage = SendUdpData(txMessage)

            WriteDigitalArrays = CheckForOK(rxMessage)
        Else
            WriteDigitalArrays = True
        End If

    End Function

    ''' <summary>
    ''' Stops trigger diagnostics with command 'x' and, from a 50-byte reply, stores the capture
    ''' count and a sample time. It returns True on every online path, including a wrong reply
    ''' length.
    ''' </summary>
    Public Function StopDiagnostics() As Boolean

        Dim buffer(5) As Byte
        Dim rxBuffer() As Byte

        If ecuOnline = False Then
            StopDiagnostics = True
            Exit Function
        End If

        StopDiagnostics = False
        buffer(0) = Asc("P")
        buffer(1) = Asc("E")
        buffer(2) = Asc("x")
        buffer(3) = &H7C   '| trailer byte
        buffer(4) = &H0
        buffer(5) = &H0

        rxBuffer = SendUdpData(buffer)

        If rxBuffer.Length = 50 Then

            StopDiagnostics = True
            Dim tmp1 As Long
            Dim tmp3 As Byte
            ' Bytes 7 and 8 form an unsigned count.
            tmp1 = rxBuffer(7) * 256 + rxBuffer(8)
            tmp3 = rxBuffer(15)
            ' The count from bytes 16 and 17 is where unWrapDiagnosticsArray rotates the capture
            ' buffer.
            triggerDiagnosticeTmpCount = rxBuffer(16) * 256 + rxBuffer(17)

            ' Example: a count of 999 gives (1000 / 1000000) * 1152 * 1000 = 1152.
            triggerDiagnosticsSampleTime = CSng(((tmp1 + 1) / 1000000) * 1152 * 1000)
            StopDiagnostics = True
        Else
            StopDiagnostics = True

        End If

    End Function

    ''' <summary>
    ''' Starts trigger diagnostics with four parameter bytes under command 'y'. The result is True
    ''' only for a "ZZ" reply.
    ''' </summary>
    Public Function StartDiagnostics(ByVal validRpmRate As Byte, ByVal zeroRpmRate As Byte, ByVal triggerType As Byte, ByVal capturePulseWidthFlag As Boolean) As Boolean

        Dim buffer(9) As Byte
        Dim rxBuffer() As Byte

        If ecuOnline = False Then
            StartDiagnostics = True
            Exit Function
        End If

        StartDiagnostics = False
        buffer(0) = Asc("P")
        buffer(1) = Asc("E")
        buffer(2) = Asc("y")
        buffer(3) = &H7C   '| trailer byte
        buffer(4) = &H0
        buffer(5) = &H4
        buffer(6) = validRpmRate
        buffer(7) = zeroRpmRate
        buffer(8) = triggerType
        ' CByte(True) is 255 and CByte(False) is 0.
        buffer(9) = CByte(capturePulseWidthFlag)

        rxBuffer = SendUdpData(buffer)
        StartDiagnostics = CheckForOK(rxBuffer)

    End Function

    ''' <summary>
    ''' Fetches one 512-byte block of the P1 capture into triggerDiagnosticsTmpArrayP1 at block *
    ''' 512. The result is True only for a 560-byte reply.
    ''' </summary>
    Public Function GetDiagnosticsP1(ByVal block As Byte, ByVal counter As Byte) As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim tmp As Integer
        Dim buffer(6) As Byte
        Dim rxBuffer() As Byte
        Dim tmpFlag As Boolean

        If ecuOnline = False Then
            GetDiagnosticsP1 = True
            Exit Function
        End If

        tmpFlag = False
        buffer(0) = Asc("P")
        buffer(1) = Asc("E")
        buffer(2) = Asc("{")
        buffer(3) = counter
        buffer(4) = &H0
        buffer(5) = &H1
        buffer(6) = block

        rxBuffer = SendUdpData(buffer)
        i = 4
        ' Bytes 4 and 5 hold a count. Block data follows from byte 6 to 517.
        If rxBuffer.Length = 560 Then
            tmpFlag = True
            triggerDiagnosticsCount = CInt(rxBuffer(i + 0) * 256 + rxBuffer(i + 1))

            j = 0
            ' Example: block 3 fills positions 1536 to 2047.
            tmp = block * 512
            For i = tmp To tmp + 511
                triggerDiagnosticsTmpArrayP1(i) = rxBuffer(4 + j + 2)
                j = j + 1
            Next
        End If
        GetDiagnosticsP1 = tmpFlag

    End Function

    ''' <summary>
    ''' Same exchange as GetDiagnosticsP1 but with command 'z' and triggerDiagnosticsTmpArray as the
    ''' target. Blocks 0 to 17 fill its 9216 bytes.
    ''' </summary>
    Public Function GetDiagnostics(ByVal block As Byte, ByVal counter As Byte) As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim tmp As Integer
        Dim buffer(6) As Byte
        Dim rxBuffer() As Byte
        Dim tmpFlag As Boolean

        If ecuOnline = False Then
            GetDiagnostics = True
            Exit Function
        End If

        tmpFlag = False
        buffer(0) = Asc("P")
        buffer(1) = Asc("E")
        buffer(2) = Asc("z")
        buffer(3) = counter
        buffer(4) = &H0
        buffer(5) = &H1
        buffer(6) = block

        rxBuffer = SendUdpData(buffer)
        i = 4
        If rxBuffer.Length = 560 Then
            tmpFlag = True
            triggerDiagnosticsCount = CInt(rxBuffer(i + 0) * 256 + rxBuffer(i + 1))

            j = 0
            tmp = block * 512
            For i = tmp To tmp + 511
                triggerDiagnosticsTmpArray(i) = rxBuffer(4 + j + 2)
                j = j + 1
            Next
        End If
        GetDiagnostics = tmpFlag

    End Function


    ''' <summary>
    ''' Rotates the capture so the oldest entry comes first. The entry at triggerDiagnosticeTmpCount
    ''' moves to position 0.
    ''' </summary>
    Public Sub unWrapDiagnosticsArray()
        Dim tmpArray(9215) As Byte

        Dim i As Integer
        Dim j As Integer
        For i = 0 To 9215
            tmpArray(i) = triggerDiagnosticsTmpArray(i)
        Next
        j = 0
        ' Example: with a count of 1000, bytes 1000 to 9207 move to 0 to 8207, then bytes 0 to 999
        ' move to 8208 to 9207. Positions 9208 to 9215 are not rewritten.
        For i = triggerDiagnosticeTmpCount To 9207
            triggerDiagnosticsTmpArray(j) = tmpArray(i)
            j = j + 1
        Next
        For i = 0 To triggerDiagnosticeTmpCount - 1
            triggerDiagnosticsTmpArray(j) = tmpArray(i)
            j = j + 1
        Next
    End Sub

    ''' <summary>
    ''' Splits the interleaved capture into one array per signal. Each 8-byte record holds crank,
    ''' cam, coil, status, battery and tooth bytes, then a big-endian rpm word.
    ''' </summary>
    Public Sub fixDiagnosticsArray()
        Dim i As Integer
        Dim j As Integer

        j = 0
        ' Steps of 8 from 0 to 9208 give 1152 records, and the last one reads up to byte 9215.
        For i = 0 To 9208 Step 8
            triggerDiagnosticsArrayCrank(j) = triggerDiagnosticsTmpArray(i)
            triggerDiagnosticsArrayCam(j) = triggerDiagnosticsTmpArray(i + 1)
            triggerDiagnosticsArrayCoil(j) = triggerDiagnosticsTmpArray(i + 2)
            triggerDiagnosticsArrayStatus(j) = triggerDiagnosticsTmpArray(i + 3)
            triggerDiagnosticArrayBattery(j) = triggerDiagnosticsTmpArray(i + 4)
            triggerDiagnosticsArrayTooth(j) = triggerDiagnosticsTmpArray(i + 5)
            triggerDiagnosticArrayRpm(j) = CUShort(triggerDiagnosticsTmpArray(i + 6) * 256 +
                    triggerDiagnosticsTmpArray(i + 7))

            j = j + 1
        Next
    End Sub

    '
    Public Function WriteTableArrays() As Boolean
        ' Sends the load axis and then the rpm axis as unsigned words in a 300-byte payload with
        ' command '"'. ReadOther reads them in the same order.
        Dim i As Integer
        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim rxMessage() As Byte

        If ecuOnline Then

            dataChangedFlag = True
            ' The axis lengths come from UBound, and their total must fit within 300 bytes.
            messageLength = 300

            ReDim txMessage(messageLength + 6)

            txMessage(0) = CByte(Asc("P"))
            txMessage(1) = CByte(Asc("E"))
            txMessage(2) = CByte(Asc(""""))
            txMessage(3) = &H7C   '| trailer byte
            txMessage(4) = HighByteUI(messageLength)
            txMessage(5) = LowByteUI(messageLength)
            Dim ipCounter As Integer
            ipCounter = 6
            With arrayData
                For i = 0 To UBound(.loadArray)
                    txMessage(ipCounter) = HighByteUI(.loadArray(i))
                    txMessage(ipCounter + 1) = LowByteUI(.loadArray(i))
                    ipCounter = ipCounter + 2
                Next
                For i = 0 To UBound(.rpmArray)
                    txMessage(ipCounter) = HighByteUI(.rpmArray(i))
                    txMessage(ipCounter + 1) = LowByteUI(.rpmArray(i))
                    ipCounter = ipCounter + 2
                Next

            End With

            rxMessage = SendUdpData(txMessage)
            WriteTableArrays = CheckForOK(rxMessage)

        Else
            WriteTableArrays = True
        End If


    End Function


    ''' <summary>
    ''' Reads the data acquisition directory from a 306-byte reply.
    ''' </summary>
    Public Function ReadDataAcqDirectory() As Boolean
        Dim successFlag As Boolean
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim txBuff(4) As Byte
        Dim receiveByteCount As Integer
        Dim dataCount As Integer

        successFlag = False
        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = CByte(Asc(Chr(&HA0)))
        txBuff(3) = &H7C   '| trailer byte
        txBuff(4) = &H0   'checkSum

        If ecuOnline Then

            sendingUdpClient.Send(txBuff, txBuff.Length)

            '1st attempt
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = rxBuffer
            End Try

            ' The loop steps 0 to 256 by 2, so it reads 129 words from bytes 4 to 261.
            If receiveBytes.Length = 306 Then
                dataCount = 0
                With arrayData
                    For receiveByteCount = 0 To 256 Step 2
                        dataAcquisitionDirectory(dataCount) = CUShort(receiveBytes(4 + receiveByteCount) * 256 +
                        receiveBytes(5 + receiveByteCount))
                        dataCount = dataCount + 1
                    Next

                End With
                successFlag = True
            End If

        End If
        ReadDataAcqDirectory = successFlag

    End Function
    '
    Public Function ReadDataAcqHeader() As Boolean
        ' Reads one 256-byte header page from a 264-byte reply into dataAcquisitionPage.
        Dim i As Integer
        Dim successFlag As Boolean
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim txBuff(7) As Byte
        Dim dataCount As Integer

        successFlag = False
        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = CByte(Asc(Chr(&HA6)))
        ' This request puts 0 in byte 3 instead of a trailer, and a payload length of 2 in bytes 4
        ' and 5.
        txBuff(3) = &H0
        txBuff(4) = &H0
        txBuff(5) = &H2
        txBuff(6) = &H0   'checkSum
        txBuff(7) = &H0   'checkSum

        If ecuOnline Then

            sendingUdpClient.Send(txBuff, txBuff.Length)

            '1st attempt
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = rxBuffer
            End Try

            If receiveBytes.Length = 264 Then
                dataCount = 0
                For i = 0 To 255
                    dataAcquisitionPage(dataCount) = receiveBytes(4 + i)
                    dataCount = dataCount + 1
                Next
                successFlag = True
            End If

        End If
        ReadDataAcqHeader = successFlag

    End Function
    ''' <summary>
    ''' Reads 512 bytes of file list. It splits them into 128 entries of a start page word and an
    ''' end page word.
    ''' </summary>
    Public Function readDataAcqFileList() As Boolean
        Dim i As Integer
        Dim successFlag As Boolean
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim txBuff(7) As Byte
        Dim listCounter As Integer

        successFlag = False
        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = CByte(Asc(Chr(&HA7)))
        txBuff(3) = &H0
        txBuff(4) = &H0
        txBuff(5) = &H2
        txBuff(6) = &H0   'checkSum
        txBuff(7) = &H0   'checkSum

        If ecuOnline Then

            sendingUdpClient.Send(txBuff, txBuff.Length)

            '1st attempt
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = rxBuffer
            End Try
            If receiveBytes.Length = 516 Then
                successFlag = True
                For i = 0 To 511
                    dataAcqFileList(i) = receiveBytes(4 + i)
                Next
                listCounter = 0
                ' Each entry is 4 bytes. Example: entry 2 uses bytes 8 to 11 of the list.
                For i = 0 To 127
                    dataAcqStartPage(i) = CUShort(dataAcqFileList(listCounter) * 256 + dataAcqFileList(listCounter + 1))
                    dataAcqEndPage(i) = CUShort(dataAcqFileList(listCounter + 2) * 256 + dataAcqFileList(listCounter + 3))
                    listCounter = listCounter + 4
                Next

            End If

        End If
        readDataAcqFileList = successFlag

    End Function
    '
    Public Function ReadDataAcqPage(ByVal page As Integer, ByVal sync As Byte) As Boolean
        ' Reads one 256-byte data page. The page number is split into a sub-sector word and a
        ' sub-sub-sector byte, the inverse of how decodeRealTime builds dataAcqPage.
        Dim i As Integer
        Dim successFlag As Boolean
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim txBuff(9) As Byte
        Dim receiveByteCount As Integer
        Dim dataCount As Integer
        Dim subSector As UShort
        Dim subSubSector As UShort

        successFlag = False
        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = CByte(Asc(Chr(&HA1)))
        txBuff(3) = sync
        txBuff(4) = &H0
        txBuff(5) = &H4
        ' Example: page 37 gives a sub-sector of 37 \ 16 = 2 and a sub-sub-sector of 37 - 32 = 5.
        subSector = CUShort(page \ 16)
        txBuff(6) = HighByteUI(subSector)
        txBuff(7) = LowByteUI(subSector)
        subSubSector = CUShort(page - subSector * 16)
        ' The high byte is fixed at zero because the remainder is always below 16.
        txBuff(8) = &H0
        txBuff(9) = LowByteUI(subSubSector)

        If ecuOnline Then

            sendingUdpClient.Send(txBuff, txBuff.Length)

            '1st attempt
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = rxBuffer
            End Try

            If receiveBytes.Length = 264 Then
                dataCount = 0
                receiveByteCount = 0
                For i = 0 To 255
                    dataAcquisitionPage(dataCount) = receiveBytes(4 + receiveByteCount)
                    dataCount = dataCount + 1
                    receiveByteCount = receiveByteCount + 1
                Next
                successFlag = True
            End If

        End If
        ReadDataAcqPage = successFlag


    End Function


    ''' <summary>
    ''' Requests a data acquisition erase. Any 6-byte reply counts as success, whatever its content.
    ''' </summary>
    Public Function DataAcqErase() As Boolean
        Dim rxBuffer() As Byte
        Dim txBuff(5) As Byte

        If ecuOnline Then
            DataAcqErase = False
            txBuff(0) = Asc("P")
            txBuff(1) = Asc("E")
            txBuff(2) = CByte(Asc(Chr(&HA2)))
            txBuff(3) = &H7C   '| trailer byte
            txBuff(4) = &H0   'checkSum
            txBuff(5) = &H0   'checkSum

            ' SendUdpData returns one byte on timeout, which fails the length test below.
            rxBuffer = SendUdpData(txBuff)

            ' Anything other than good buffer here is failure?
            If rxBuffer.Length = &H6 Then
                DataAcqErase = True
            End If
        Else
            DataAcqErase = True
        End If


    End Function
    ''' <summary>
    ''' Same flow as DataAcqErase with command 165. Again, any 6-byte reply counts as success.
    ''' </summary>
    Public Function DataAcqBulkErase() As Boolean
        Dim rxBuffer() As Byte
        Dim txBuff(5) As Byte

        If ecuOnline Then
            DataAcqBulkErase = False
            txBuff(0) = Asc("P")
            txBuff(1) = Asc("E")
            txBuff(2) = CByte(Asc(Chr(165)))
            txBuff(3) = &H7C   '| trailer byte
            txBuff(4) = &H0   'checkSum
            txBuff(5) = &H0   'checkSum

            ' Only the reply length is checked.
            rxBuffer = SendUdpData(txBuff)

            ' Anything other than good buffer here is failure?
            If rxBuffer.Length = &H6 Then
                DataAcqBulkErase = True
            End If
        Else
            DataAcqBulkErase = True
        End If


    End Function
    ''' <summary>
    ''' Sends command 164 to start or stop data acquisition.
    ''' </summary>
    Public Function DataAcqStartStop() As Boolean
        Dim rxBuffer() As Byte
        Dim txBuff(5) As Byte

        If ecuOnline Then
            DataAcqStartStop = False
            txBuff(0) = Asc("P")
            txBuff(1) = Asc("E")
            txBuff(2) = CByte(164)
            txBuff(3) = &H7C   '| trailer byte
            txBuff(4) = &H0   'checkSum
            txBuff(5) = &H0   'checkSum

            If ecuOnline Then

                rxBuffer = SendUdpData(txBuff)

                DataAcqStartStop = CheckForOK(rxBuffer)

            End If

            DataAcqStartStop = True
        End If

    End Function
    ''' <summary>
    ''' Reads the storage status and event bytes. The status value is set to 255 first, so it stays
    ''' 255 unless a 6-byte reply arrives.
    ''' </summary>
    Public Function DataAcqStatus() As Boolean

        Dim rxBuffer() As Byte
        Dim txBuff(5) As Byte
        Dim status As Byte

        status = 255
        ' Byte 4 of the reply becomes the status and byte 5 the event.
        dataAcquisitionSfmStatus = 255
        If ecuOnline Then
            status = 0

            txBuff(0) = Asc("P")
            txBuff(1) = Asc("E")
            txBuff(2) = CByte(163)
            txBuff(3) = &H7C   '| trailer byte
            txBuff(4) = &H0   'checkSum
            txBuff(5) = &H0   'checkSum

            rxBuffer = SendUdpData(txBuff)

            If rxBuffer.Length = 6 Then


                dataAcquisitionEvent = rxBuffer(5)
                dataAcquisitionSfmStatus = rxBuffer(4)
                status = 255

            End If
        End If
        ' CBool gives True for 255 and False for 0. So the result is True offline or after a
        ' 6-byte reply, and False online without one.
        Return CBool(status)
    End Function

    ''' <summary>
    ''' Sends a reset request, with flag in byte 6, through command 48.
    ''' </summary>
    Public Function ResetEventCounters(flag As Byte) As Boolean
        Dim rxBuffer() As Byte
        Dim txBuff(6) As Byte


        ResetEventCounters = False
        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = CByte(Asc(Chr(48)))
        txBuff(3) = &H7C   '| trailer byte
        txBuff(4) = &H0   '
        txBuff(5) = &H1   '
        txBuff(6) = flag   '

        If ecuOnline Then
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
            rxBuffer = SendUdpData(txBuff)

            ' Flag 6 expects a different reply: at least 6 bytes, a nonzero byte 4 and "U" in byte
            ' 5. Every other flag needs "ZZ".
            If flag = &H6 Then
                If rxBuffer.Length >= 6 AndAlso (rxBuffer(4) > 0 And rxBuffer(5) = Asc("U")) Then
                    ResetEventCounters = True
                Else
                    ResetEventCounters = False
                End If
            Else
                ResetEventCounters = CheckForOK(rxBuffer)
            End If
        End If
    End Function

    ''' <summary>
    ''' Decodes event counters from a 200-byte reply: byte-sized recent counts, then word-sized
    ''' totals, then single fields at fixed positions.
    ''' </summary>
    Public Function ReadEventCounters() As Boolean
        Dim i As Integer
        Dim successFlag As Boolean
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim txBuff(4) As Byte
        Dim index As Integer

        successFlag = False
        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = CByte(Asc(Chr(49)))
        txBuff(3) = &H7C   '| trailer byte
        txBuff(4) = &H0   'checkSum

        If ecuOnline Then
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
            sendingUdpClient.Send(txBuff, txBuff.Length)

            '1st attempt
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = rxBuffer
            End Try
            ' Recent counts fill 5 to 46 and totals fill 47 to 134.
            index = 5
            If receiveBytes.Length = 200 Then
                With engineData
                    For i = 0 To 9
                        .digitalOutputOverCurrentCounter(i) = receiveBytes(index)
                        index = index + 1
                    Next
                    For i = 0 To 7
                        .injectorOverCurrentCounter(i) = receiveBytes(index)
                        index = index + 1
                    Next
                    For i = 0 To 7
                        .coilOverCurrentCounter(i) = receiveBytes(index)
                        index = index + 1
                    Next
                    For i = 0 To 15
                        .sensorOutOfRangeCounters(i) = receiveBytes(index)
                        index = index + 1
                    Next
                    '
                    For i = 0 To 9
                        .digitalOutputOverCurrentCounterTotal(i) = CUShort(receiveBytes(index) * 256 + receiveBytes(index + 1))
                        index = index + 2
                    Next
                    For i = 0 To 7
                        .injectorOverCurrentCounterTotal(i) = CUShort(receiveBytes(index) * 256 + receiveBytes(index + 1))
                        index = index + 2
                    Next
                    For i = 0 To 7
                        .coilOverCurrentCounterTotal(i) = CUShort(receiveBytes(index) * 256 + receiveBytes(index + 1))
                        index = index + 2
                    Next
                    For i = 0 To 15
                        .sensorOutOfRangeCountersTotal(i) = CUShort(receiveBytes(index) * 256 + receiveBytes(index + 1))
                        index = index + 2

                    Next
                    For i = 0 To 1
                        .coilInjectorClippedCounterTotal(i) = CUShort(receiveBytes(index) * 256 + receiveBytes(index + 1))
                        index = index + 2

                    Next
                    ' The position jumps to 147, so bytes 135 to 146 are skipped.
                    index = 147
                    .powerOnCounter = CUShort(receiveBytes(index) * 256 + receiveBytes(index + 1))
                    .runningCounter(0) = receiveBytes(149)
                    .runningCounter(1) = receiveBytes(150)
                    .runningCounter(2) = receiveBytes(151)
                    .runningCounter(3) = receiveBytes(152)
                    .runningCounter(4) = receiveBytes(153)
                    .runningCounter(5) = receiveBytes(154)
                    .runningCounter(6) = receiveBytes(155)
                    .runningCounter(7) = receiveBytes(156)

                    .stuckInjectorCounter = CUShort(receiveBytes(157) * 256 + receiveBytes(158))


                    .coilInjectorClippedCounter(0) = receiveBytes(159)
                    .coilInjectorClippedCounter(1) = receiveBytes(160)

                    .allReadyOnInjectorCounter = CUShort(receiveBytes(161) * 256 + receiveBytes(162))

                    .allReadyOnCoilCounter = CUShort(receiveBytes(163) * 256 + receiveBytes(164))
                    .stuckCoilCounter = CUShort(receiveBytes(165) * 256 + receiveBytes(166))


                End With
                successFlag = True
            End If

        End If
        ReadEventCounters = successFlag

    End Function

    ''' <summary>
    ''' Reads hardware id and firmware versions from a 64-byte reply and builds display strings. By
    ''' default it sends even when ecuOnline is False, which FindTheEcu needs before the unit is
    ''' marked online.
    ''' </summary>
    Public Function ReadVersion(Optional ByVal overRideOnlineFlag = True) As Boolean
        Dim successFlag As Boolean
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim txBuff(4) As Byte

        successFlag = False
        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = CByte(Asc(Chr(&H11)))
        txBuff(3) = &H7C   '| trailer byte
        txBuff(4) = &H0   'checkSum
        '
        If (ecuOnline Or overRideOnlineFlag = True) Then

            ' The request goes out unless the caller passes False and the unit is offline.
            sendingUdpClient.Send(txBuff, txBuff.Length)

            '1st attempt
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = rxBuffer
            End Try

            If receiveBytes.Length = 64 Then
                hardwareId = receiveBytes(5)

                p1VersionMajor = receiveBytes(6)
                p1VersionMinor = receiveBytes(7)
                p1VersionBuild = receiveBytes(8)
                p2VersionMajor = receiveBytes(9)
                p2VersionMinor = receiveBytes(10)
                p2VersionBuild = receiveBytes(11)
                p2VersionBuildSub = receiveBytes(12)
                p1VersionBuildSub = receiveBytes(13)
                p1BootVersionMajor = receiveBytes(14)
                p1BootVersionMinor = receiveBytes(15)
                p1BootVersionBuild = receiveBytes(16)
                If p1VersionBuildSub = 0 Then
                    p1VersionString = CStr(p1VersionMajor) & "." & padZeros(p1VersionMinor, 2) & "." & padZeros(p1VersionBuild, 2)
                Else
                    p1VersionString = CStr(p1VersionMajor) & "." & padZeros(p1VersionMinor, 2) & "." & padZeros(p1VersionBuild, 2) & "." & padZeros(p1VersionBuildSub, 2)
                End If
                If p2VersionBuildSub = 0 Then
                    p2VersionString = CStr(p2VersionMajor) & "." & padZeros(p2VersionMinor, 2) & "." & padZeros(p2VersionBuild, 2)
                Else
                    p2VersionString = CStr(p2VersionMajor) & "." & padZeros(p2VersionMinor, 2) & "." & padZeros(p2VersionBuild, 2) & "." & padZeros(p2VersionBuildSub, 2)
                End If
                p1BootVersionString = CStr(p1BootVersionMajor) & "." & padZeros(p1BootVersionMinor, 2) & "." & padZeros(p1BootVersionBuild, 2)
                successFlag = True
            Else
                ' A failed read zeroes the version fields and sets hardwareId to 0xFF. The boot
                ' version fields keep their previous values.
                hardwareId = &HFF
                p1VersionMajor = &H0
                p1VersionMinor = &H0
                p1VersionBuild = &H0
                p2VersionMajor = &H0
                p2VersionMinor = &H0
                p2VersionBuild = &H0
                p2VersionBuildSub = &H0
                p1VersionBuildSub = &H0
                p1VersionString = "0.00.00.00"
                p2VersionString = "0.00.00.00"
            End If
        End If
        ReadVersion = successFlag

    End Function

    ''' <summary>
    ''' Formats num as an integer and pads it with leading zeros to length. Longer text is never
    ''' cut, so 5 gives "05" and 255 stays "255".
    ''' </summary>
    Public Function padZeros(ByVal num As Byte, ByVal length As Integer) As String
        Dim tmp As String
        Dim j As Integer
        tmp = Format(num, "F0")
        For j = Len(tmp) + 1 To length
            tmp = "0" & tmp
        Next
        Return tmp
    End Function
    ''' <summary>
    ''' Reads one compensation table: an enable byte, a temperature axis, a load axis and a grid of
    ''' signed words. The result is False for a wrong reply length or an index past the comp array.
    ''' </summary>
    Public Function ReadCompA(ByVal index As Byte) As Boolean

        Dim i As Integer
        Dim j As Integer

        Dim IndexCounter As Integer
        Dim successFlag As Boolean
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim txBuff(6) As Byte

        successFlag = False
        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = CByte(Asc("?"))
        txBuff(3) = &H7C   '| trailer byte
        txBuff(4) = &H0   'checkSum
        txBuff(5) = &H1   'checkSum
        txBuff(6) = index


        If ecuOnline Then

            sendingUdpClient.Send(txBuff, txBuff.Length)

            '1st attempt
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = rxBuffer
            End Try

            ' Byte 4 is the enable flag. The words follow from byte 5.
            If receiveBytes.Length = 100 Then
                With engineData

                    If index <= UBound(.comp) Then
                        With .comp(index)
                            Select Case index
                                Case 0
                                    engineData.ignitionCompAirEnable = receiveBytes(4)
                                Case 1
                                    engineData.ignitionCompWaterEnable = receiveBytes(4)
                            End Select
                            Debug.Print("readCompA: enable " & (receiveBytes(4)))
                            IndexCounter = 5
                            ' Axis and grid sizes come from UBound, so the arrays must fit the
                            ' 100-byte reply.
                            For i = 0 To UBound(.tempArray)
                                .tempArray(i) = CShort(SignedIntConversion(receiveBytes(IndexCounter),
                                                                            receiveBytes(IndexCounter + 1)))
                                IndexCounter = IndexCounter + 2
                            Next
                            For j = 0 To UBound(.loadArray)
                                .loadArray(j) = CShort(SignedIntConversion(receiveBytes(IndexCounter),
                                                                            receiveBytes(IndexCounter + 1)))
                                IndexCounter = IndexCounter + 2
                            Next

                            For i = 0 To UBound(.array, 1)
                                For j = 0 To UBound(.array, 2)
                                    .array(i, j) = CShort(SignedIntConversion(receiveBytes(IndexCounter),
                                                                        receiveBytes(IndexCounter + 1)))
                                    IndexCounter = IndexCounter + 2
                                Next
                            Next
                        End With
                        successFlag = True
                    End If
                End With
            End If

        End If
        ReadCompA = successFlag

    End Function

    ''' <summary>
    ''' Sends the cylinder compensation enable, type, input axis and 8 x 8 value grid with command
    ''' 'S'. The result is True offline or for "ZZ".
    ''' </summary>
    Public Function WriteCylinderComp()
        Dim i As Integer
        Dim j As Integer
        Dim cycleCount As Integer
        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim rxMessage() As Byte

        If ecuOnline Then

            dataChangedFlag = True
            ' The data uses 2 + 16 + 128 = 146 of the 150 payload bytes.
            messageLength = 150

            ReDim txMessage(messageLength + 6)

            txMessage(0) = CByte(Asc("P"))
            txMessage(1) = CByte(Asc("E"))
            txMessage(2) = CByte(Asc("S"))
            txMessage(3) = &H7C   '| trailer byte
            txMessage(4) = HighByteUI(messageLength)
            txMessage(5) = LowByteUI(messageLength)

            cycleCount = 6
            With engineData
                txMessage(cycleCount) = engineData.cylinderCompIgnitionEnable
                txMessage(cycleCount + 1) = .cylinderCompIgnitionType

                cycleCount = cycleCount + 2
                For i = 0 To UBound(.cylinderCompIgnitionInputArray)
                    txMessage(cycleCount) = HighByteSI(.cylinderCompIgnitionInputArray(i))
                    txMessage(cycleCount + 1) = LowbyteSI(.cylinderCompIgnitionInputArray(i))
                    cycleCount = cycleCount + 2
                Next

                For i = 0 To UBound(.cylinderCompIgnitionValueArray, 1)
                    For j = 0 To UBound(.cylinderCompIgnitionValueArray, 2)
                        txMessage(cycleCount) = HighByteSI(.cylinderCompIgnitionValueArray(i, j))
                        txMessage(cycleCount + 1) = LowbyteSI(.cylinderCompIgnitionValueArray(i, j))
                        cycleCount = cycleCount + 2
                    Next
                Next

            End With

            rxMessage = SendUdpData(txMessage)
            WriteCylinderComp = CheckForOK(rxMessage)

        Else
            WriteCylinderComp = True
        End If


    End Function


    ''' <summary>
    ''' Sends one compensation table in the same layout ReadCompA decodes, with the table index in
    ''' byte 6 and its enable byte in byte 7.
    ''' </summary>
    Public Function WriteCompA(ByVal index As Byte) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim cycleCount As Integer
        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim rxMessage() As Byte

        If ecuOnline Then

            dataChangedFlag = True
            messageLength = 100
            ReDim txMessage(messageLength + 6)

            txMessage(0) = CByte(Asc("P"))
            txMessage(1) = CByte(Asc("E"))
            txMessage(2) = CByte(Asc("+"))
            txMessage(3) = &H7C   '| trailer byte
            txMessage(4) = HighByteUI(messageLength)
            txMessage(5) = LowByteUI(messageLength)
            txMessage(6) = index
            cycleCount = 7
            ' The enable byte is filled only for index 0 or 1. Any other index sends 0 there.
            With engineData.comp(index)
                Select Case index
                    Case 0
                        txMessage(cycleCount) = engineData.ignitionCompAirEnable
                    Case 1
                        txMessage(cycleCount) = engineData.ignitionCompWaterEnable
                End Select
                Debug.Print("wrtieCompA Enable " & txMessage(cycleCount))
                cycleCount = cycleCount + 1
                For i = 0 To UBound(.tempArray)
                    txMessage(cycleCount) = HighByteSI(.tempArray(i))
                    txMessage(cycleCount + 1) = LowbyteSI(.tempArray(i))
                    cycleCount = cycleCount + 2
                Next
                For i = 0 To UBound(.loadArray)
                    txMessage(cycleCount) = HighByteSI(.loadArray(i))
                    txMessage(cycleCount + 1) = LowbyteSI(.loadArray(i))
                    cycleCount = cycleCount + 2
                Next

                For i = 0 To UBound(.array, 1)
                    For j = 0 To UBound(.array, 2)
                        txMessage(cycleCount) = HighByteSI(.array(i, j))
                        txMessage(cycleCount + 1) = LowbyteSI(.array(i, j))
                        cycleCount = cycleCount + 2
                    Next
                Next
            End With

            rxMessage = SendUdpData(txMessage)

            WriteCompA = CheckForOK(rxMessage)

        Else
            WriteCompA = True
        End If

    End Function

    ''' <summary>
    ''' Reads eight unsigned and eight signed extra words from bytes 4 to 35. Success depends only
    ''' on Receive returning, not on the reply length.
    ''' </summary>
    Public Function ReadExtraData() As Boolean

        Dim successFlag As Boolean
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim txBuff(4) As Byte
        Dim i As Integer
        Dim j As Integer
        successFlag = False

        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = Asc(Chr(11))
        txBuff(3) = &H7B   '{ trailer byte
        txBuff(4) = &H0   'checkSum

        If ecuOnline Then

            sendingUdpClient.Send(txBuff, txBuff.Length)
            '1st attempt
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
                successFlag = True
            Catch ex As Exception
                receiveBytes = rxBuffer
                successFlag = False
            End Try
            i = 4

            If successFlag Then
                For j = 0 To 7
                    realTimeData.UIextraD(j) = CUShort(receiveBytes(i) * 256 + receiveBytes(i + 1))
                    i = i + 2
                Next
                For j = 0 To 7
                    realTimeData.SIextraD(j) = CShort(SignedIntConversion(receiveBytes(i),
                                                             receiveBytes(i + 1)))
                    i = i + 2
                Next
            End If
        End If

        ReadExtraData = successFlag

    End Function

    ''' <summary>
    ''' Sends eight unsigned and then eight signed extra words with command ','.
    ''' </summary>
    Public Function WriteExtra() As Boolean
        Dim j As Integer
        Dim cycleCount As Integer
        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim rxMessage() As Byte

        If ecuOnline Then

            dataChangedFlag = True
            ' 32 data bytes fill the start of a 50-byte payload.
            messageLength = 50

            ReDim txMessage(messageLength + 6)

            txMessage(0) = CByte(Asc("P"))
            txMessage(1) = CByte(Asc("E"))
            txMessage(2) = CByte(Asc(","))
            txMessage(3) = &H7C   '| trailer byte
            txMessage(4) = HighByteUI(messageLength)
            txMessage(5) = LowByteUI(messageLength)

            cycleCount = 6
            For j = 0 To UBound(engineData.UIextraS)
                txMessage(cycleCount) = HighByteUI(engineData.UIextraS(j))
                txMessage(cycleCount + 1) = LowByteUI(engineData.UIextraS(j))
                cycleCount = cycleCount + 2
            Next
            For j = 0 To UBound(engineData.SIextraS)
                txMessage(cycleCount) = HighByteSI(engineData.SIextraS(j))
                txMessage(cycleCount + 1) = LowbyteSI(engineData.SIextraS(j))
                cycleCount = cycleCount + 2
            Next

            rxMessage = SendUdpData(txMessage)

            WriteExtra = CheckForOK(rxMessage)

        Else
            WriteExtra = True
        End If

    End Function


    ''' <summary>
    ''' Sends temperatureArray as signed words with a selector index in byte 6, under command '4'.
    ''' </summary>
    Public Function WriteTemperatureArray(ByVal index As Byte) As Boolean
        Dim i As Integer
        Dim cycleCount As Integer
        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim rxMessage() As Byte

        If ecuOnline Then

            dataChangedFlag = True
            messageLength = 600

            ReDim txMessage(messageLength + 6)

            txMessage(0) = CByte(Asc("P"))
            txMessage(1) = CByte(Asc("E"))
            txMessage(2) = CByte(Asc("4"))
            txMessage(3) = &H7C   '| trailer byte
            txMessage(4) = HighByteUI(messageLength)
            txMessage(5) = LowByteUI(messageLength)
            txMessage(6) = index

            ' Words start at byte 7, and the array must fit within the 600-byte payload.
            cycleCount = 7
            For i = 0 To UBound(temperatureArray)
                txMessage(cycleCount) = HighByteSI(temperatureArray(i))
                txMessage(cycleCount + 1) = LowbyteSI(temperatureArray(i))
                cycleCount = cycleCount + 2
            Next

            rxMessage = SendUdpData(txMessage)
            WriteTemperatureArray = CheckForOK(rxMessage)
        Else
            WriteTemperatureArray = True
        End If


    End Function

    ''' <summary>
    ''' Sends one user input entry: enable, type and channel bytes, then type and channel word
    ''' pairs, then an 8-byte name.
    ''' </summary>
    Public Function WriteUserArrays(ByVal index As Byte) As Boolean
        Dim j As Integer
        Dim k As Integer
        Dim cycleCount As Integer
        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim rxMessage() As Byte

        If ecuOnline Then

            dataChangedFlag = True
            messageLength = 100

            ReDim txMessage(messageLength + 6)

            txMessage(0) = CByte(Asc("P"))
            txMessage(1) = CByte(Asc("E"))
            txMessage(2) = CByte(Asc("Q"))
            txMessage(3) = &H7C   '| trailer byte
            txMessage(4) = HighByteUI(messageLength)
            txMessage(5) = LowByteUI(messageLength)

            With engineData
                txMessage(6) = index   'userIndex
                With .user(index)
                    txMessage(7) = .enable
                    txMessage(8) = .type
                    txMessage(9) = .channel

                    cycleCount = 10
                    ' Each pair takes 4 bytes, type first and channel second.
                    k = UBound(.typeArray)
                    For j = 0 To k
                        txMessage(cycleCount) = HighByteSI(.typeArray(j))
                        txMessage(cycleCount + 1) = LowbyteSI(.typeArray(j))
                        txMessage(cycleCount + 2) = HighByteSI(.channelArray(j))
                        txMessage(cycleCount + 3) = LowbyteSI(.channelArray(j))
                        cycleCount = cycleCount + 4
                    Next
                    ' The name follows the last pair directly.
                    For j = 0 To 7
                        txMessage(cycleCount + j) = .nameArray(j)
                    Next

                    rxMessage = SendUdpData(txMessage)
                    WriteUserArrays = CheckForOK(rxMessage)
                End With


            End With

        Else
            WriteUserArrays = True
        End If


    End Function
    '
    Public Function ReadUserArrays(ByVal index As Byte) As Boolean
        ' Reads one user input entry from a 200-byte reply. Each entry holds a type word and
        ' then a channel word, as WriteUserArrays sends them. The result is True only when the
        ' reply length and index both pass, and every other path returns the default False.
        Dim j As Integer
        Dim k As Integer
        Dim cycleCount As Integer
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim txBuff(6) As Byte


        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = CByte(Asc("@"))
        txBuff(3) = &H7C   '| trailer byte
        txBuff(4) = &H0   'checkSum
        txBuff(5) = &H1
        txBuff(6) = index

        If ecuOnline Then

            sendingUdpClient.Send(txBuff, txBuff.Length)

            '1st attempt
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = rxBuffer
            End Try

            If receiveBytes.Length = 200 Then
                With engineData
                    If index <= UBound(.user) Then
                        With .user(index)
                            .enable = receiveBytes(4)
                            .type = receiveBytes(5)
                            .channel = receiveBytes(6)

                            cycleCount = 7
                            j = UBound(.channelArray)
                            For k = 0 To j
                                ' The channel word comes from bytes 2 and 3 of each 4-byte pair
                                ' and the type from bytes 0 and 1, matching WriteUserArrays.
                                .channelArray(k) = CShort(SignedIntConversion(receiveBytes(cycleCount + 2),
                                                                            receiveBytes(cycleCount + 3)))
                                .typeArray(k) = CShort(SignedIntConversion(receiveBytes(cycleCount),
                                                                            receiveBytes(cycleCount + 1)))


                                cycleCount = cycleCount + 4

                            Next
                            For k = 0 To 7
                                .nameArray(k) = receiveBytes(k + cycleCount)
                            Next
                            .nameString = ByteArrayToString(.nameArray)

                            ReadUserArrays = True

                        End With
                    End If
                End With


            End If
        End If
    End Function

    ''' <summary>
    ''' Sends the fuel and ignition slider values as two signed words with command 'U'. Unlike the
    ''' settings writers, it does not raise dataChangedFlag.
    ''' </summary>
    Public Function WriteSliderComp() As Boolean

        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim rxMessage() As Byte

        If ecuOnline Then
            '
            messageLength = 2 * 2

            ReDim txMessage(messageLength + 6)

            txMessage(0) = CByte(Asc("P"))
            txMessage(1) = CByte(Asc("E"))
            txMessage(2) = CByte(Asc("U"))
            txMessage(3) = &H7C   '| trailer byte
            txMessage(4) = HighByteUI(messageLength)
            txMessage(5) = LowByteUI(messageLength)
            With engineData
                txMessage(6) = HighByteSI(sliderFuelComp)
                txMessage(7) = LowbyteSI(sliderFuelComp)
                txMessage(8) = HighByteSI(sliderIgnitionComp)
                txMessage(9) = LowbyteSI(sliderIgnitionComp)
            End With

            rxMessage = SendUdpData(txMessage)
            WriteSliderComp = CheckForOK(rxMessage)

        Else
            WriteSliderComp = True
        End If

    End Function
    ''' <summary>
    ''' Sends the starting ignition settings in the first 8 of 16 payload bytes with command 'V'.
    ''' The rest are zero.
    ''' </summary>
    Public Function writeStarting() As Boolean

        Dim txMessage() As Byte
        Dim cycleCount As Integer
        Dim messageLength As UShort
        Dim rxMessage() As Byte

        If ecuOnline Then

            dataChangedFlag = True
            messageLength = 16

            ReDim txMessage(messageLength + 6)

            txMessage(0) = CByte(Asc("P"))
            txMessage(1) = CByte(Asc("E"))
            txMessage(2) = CByte(Asc("V"))
            txMessage(3) = &H7C   '| trailer byte
            txMessage(4) = HighByteUI(messageLength)
            txMessage(5) = LowByteUI(messageLength)

            cycleCount = 6
            With engineData
                txMessage(cycleCount) = .ignitionCompStartingEnable
                txMessage(cycleCount + 1) = HighByteUI(.startingIgnitionRpm)
                txMessage(cycleCount + 2) = LowByteUI(.startingIgnitionRpm)
                txMessage(cycleCount + 3) = HighByteSI(.startingIgnitionAngle)
                txMessage(cycleCount + 4) = LowbyteSI(.startingIgnitionAngle)
                txMessage(cycleCount + 5) = HighByteUI(.startingIgnitionCycles)
                txMessage(cycleCount + 6) = LowByteUI(.startingIgnitionCycles)
                ' The flag is narrowed to one byte with CByte.
                txMessage(cycleCount + 7) = CByte(.startingIgnitionFireOnToothEdgeFlag)

                txMessage(cycleCount + 8) = &H0
                txMessage(cycleCount + 9) = &H0
                txMessage(cycleCount + 10) = &H0
                txMessage(cycleCount + 11) = &H0
                txMessage(cycleCount + 12) = &H0
                txMessage(cycleCount + 13) = &H0
                txMessage(cycleCount + 14) = &H0
                txMessage(cycleCount + 15) = &H0

            End With

            rxMessage = SendUdpData(txMessage)
            writeStarting = CheckForOK(rxMessage)

        Else
            writeStarting = True
        End If

    End Function

    ''' <summary>
    ''' Reads the starting ignition settings from a 16-byte reply, fields from byte 5. It fills
    ''' startingIgnitionRpm, which ReadOther sets to 0.
    ''' </summary>
    Public Function readStarting() As Boolean

        Dim i As Integer
        Dim successFlag As Boolean
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim txBuff(5) As Byte

        successFlag = False
        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = CByte(Asc("E"))
        txBuff(3) = &H7C   '| trailer byte
        txBuff(4) = &H0   'checkSum
        txBuff(5) = &H0   'checkSum
        '
        If ecuOnline Then

            sendingUdpClient.Send(txBuff, txBuff.Length)

            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = rxBuffer
            End Try
            '
            '
            i = 5
            If receiveBytes.Length = 16 Then
                successFlag = True
                With engineData
                    .ignitionCompStartingEnable = receiveBytes(i)
                    .startingIgnitionRpm = CUShort(receiveBytes(i + 1) * 256 + receiveBytes(i + 2))
                    .startingIgnitionAngle =
                        CShort(SignedIntConversion(receiveBytes(i + 3), receiveBytes(i + 4)))
                    .startingIgnitionCycles = CUShort(receiveBytes(i + 5) * 256 + receiveBytes(i + 6))
                    .startingIgnitionFireOnToothEdgeFlag = receiveBytes(i + 7)
                End With
            End If
        End If

        readStarting = successFlag

    End Function

    ''' <summary>
    ''' Sends the charge time table with command '\': five rpm words, five voltage words, then 25
    ''' value bytes.
    ''' </summary>
    Public Function WriteChargeTime() As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim cycleCount As Integer
        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim rxMessage() As Byte

        If ecuOnline Then

            dataChangedFlag = True
            messageLength = 20 * 5

            ReDim txMessage(messageLength + 6)

            txMessage(0) = CByte(Asc("P"))
            txMessage(1) = CByte(Asc("E"))
            txMessage(2) = CByte(Asc("\"))
            txMessage(3) = &H7C   '| trailer byte
            txMessage(4) = HighByteUI(messageLength)
            txMessage(5) = LowByteUI(messageLength)
            cycleCount = 6
            With engineData
                txMessage(cycleCount) = HighByteUI(.chargeTimeRpmArray(0))
                txMessage(cycleCount + 1) = LowByteUI(.chargeTimeRpmArray(0))
                txMessage(cycleCount + 2) = HighByteUI(.chargeTimeRpmArray(1))
                txMessage(cycleCount + 3) = LowByteUI(.chargeTimeRpmArray(1))
                txMessage(cycleCount + 4) = HighByteUI(.chargeTimeRpmArray(2))
                txMessage(cycleCount + 5) = LowByteUI(.chargeTimeRpmArray(2))
                txMessage(cycleCount + 6) = HighByteUI(.chargeTimeRpmArray(3))
                txMessage(cycleCount + 7) = LowByteUI(.chargeTimeRpmArray(3))
                txMessage(cycleCount + 8) = HighByteUI(.chargeTimeRpmArray(4))
                txMessage(cycleCount + 9) = LowByteUI(.chargeTimeRpmArray(4))

                txMessage(cycleCount + 10) = HighByteUI(.chargeTimeVoltArray(0))
                txMessage(cycleCount + 11) = LowByteUI(.chargeTimeVoltArray(0))
                txMessage(cycleCount + 12) = HighByteUI(.chargeTimeVoltArray(1))
                txMessage(cycleCount + 13) = LowByteUI(.chargeTimeVoltArray(1))
                txMessage(cycleCount + 14) = HighByteUI(.chargeTimeVoltArray(2))
                txMessage(cycleCount + 15) = LowByteUI(.chargeTimeVoltArray(2))
                txMessage(cycleCount + 16) = HighByteUI(.chargeTimeVoltArray(3))
                txMessage(cycleCount + 17) = LowByteUI(.chargeTimeVoltArray(3))
                txMessage(cycleCount + 18) = HighByteUI(.chargeTimeVoltArray(4))
                txMessage(cycleCount + 19) = LowByteUI(.chargeTimeVoltArray(4))

                ' The 5 x 5 grid starts at byte 26, with the first index as the outer loop.
                cycleCount = cycleCount + 20
                For i = 0 To 4
                    For j = 0 To 4
                        txMessage(cycleCount) = (.chargeTimeValueArray(i, j))
                        cycleCount = cycleCount + 1
                    Next
                Next

                rxMessage = SendUdpData(txMessage)
                WriteChargeTime = CheckForOK(rxMessage)
            End With

        Else
            WriteChargeTime = True
        End If

    End Function
    ''' <summary>
    ''' Decodes the charge time table from a 100-byte reply in the same order WriteChargeTime sends
    ''' it.
    ''' </summary>
    Public Function ReadChargeTime() As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim cycleCount As Integer
        Dim successFlag As Boolean
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim txBuff(5) As Byte


        successFlag = False
        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = CByte(Asc("M"))
        txBuff(3) = &H7C   '| trailer byte
        txBuff(4) = &H0   'checkSum
        txBuff(5) = &H0   'checkSum
        '
        If ecuOnline Then

            sendingUdpClient.Send(txBuff, txBuff.Length)

            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = rxBuffer
            End Try
            i = 5
            If receiveBytes.Length = 100 Then
                successFlag = True
                With engineData
                    .chargeTimeRpmArray(0) = CUShort(receiveBytes(i) * 256 + receiveBytes(i + 1))
                    .chargeTimeRpmArray(1) = CUShort(receiveBytes(i + 2) * 256 + receiveBytes(i + 3))
                    .chargeTimeRpmArray(2) = CUShort(receiveBytes(i + 4) * 256 + receiveBytes(i + 5))
                    .chargeTimeRpmArray(3) = CUShort(receiveBytes(i + 6) * 256 + receiveBytes(i + 7))
                    .chargeTimeRpmArray(4) = CUShort(receiveBytes(i + 8) * 256 + receiveBytes(i + 9))

                    .chargeTimeVoltArray(0) = CUShort(receiveBytes(i + 10) * 256 + receiveBytes(i + 11))
                    .chargeTimeVoltArray(1) = CUShort(receiveBytes(i + 12) * 256 + receiveBytes(i + 13))
                    .chargeTimeVoltArray(2) = CUShort(receiveBytes(i + 14) * 256 + receiveBytes(i + 15))
                    .chargeTimeVoltArray(3) = CUShort(receiveBytes(i + 16) * 256 + receiveBytes(i + 17))
                    .chargeTimeVoltArray(4) = CUShort(receiveBytes(i + 18) * 256 + receiveBytes(i + 19))


                    ' cycleCount is taken from i before i is reused as the loop counter, so the
                    ' grid starts at 25.
                    cycleCount = i + 20
                    For i = 0 To 4
                        For j = 0 To 4
                            .chargeTimeValueArray(i, j) = (receiveBytes(cycleCount))
                            cycleCount = cycleCount + 1
                        Next
                    Next

                End With
            End If
        End If

        ReadChargeTime = successFlag


    End Function
    '
    Public Function WriteDigitalInputComp() As Boolean

        ' Sends the fuel and ignition digital input compensation, each as three setting bytes and
        ' seven signed words, with command ']'.
        Dim i As Integer
        Dim cycleCount As Integer
        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim rxMessage() As Byte

        If ecuOnline Then

            dataChangedFlag = True
            messageLength = 100

            ReDim txMessage(messageLength + 6)

            txMessage(0) = CByte(Asc("P"))
            txMessage(1) = CByte(Asc("E"))
            txMessage(2) = CByte(Asc("]"))
            txMessage(3) = &H7C   '| trailer byte
            txMessage(4) = HighByteUI(messageLength)
            txMessage(5) = LowByteUI(messageLength)
            cycleCount = 6
            With engineData
                txMessage(cycleCount) = .digitalInputFuelCompEnable
                txMessage(cycleCount + 1) = .digitalInputFuelCompFilter
                txMessage(cycleCount + 2) = .digitalInputFuelCompInvertFlag
                cycleCount = cycleCount + 3
                For i = 0 To 6
                    txMessage(cycleCount) = HighByteSI(.digitalInputFuelComp(i))
                    txMessage(cycleCount + 1) = LowbyteSI(.digitalInputFuelComp(i))
                    cycleCount = cycleCount + 2
                Next

                txMessage(cycleCount) = .digitalInputIgnCompEnable
                txMessage(cycleCount + 1) = .digitalInputIgnCompFilter
                txMessage(cycleCount + 2) = .digitalInputIgnCompInvertFlag
                cycleCount = cycleCount + 3

                For i = 0 To 6
                    txMessage(cycleCount) = HighByteSI(.digitalInputIgnComp(i))
                    txMessage(cycleCount + 1) = LowbyteSI(.digitalInputIgnComp(i))
                    cycleCount = cycleCount + 2
                Next

                rxMessage = SendUdpData(txMessage)
                WriteDigitalInputComp = CheckForOK(rxMessage)

            End With

        Else
            WriteDigitalInputComp = True
        End If

    End Function
    '
    Public Function ReadDigitalInputComp() As Boolean

        ' Decodes the same layout WriteDigitalInputComp sends from a 60-byte reply, starting at
        ' byte 5.
        Dim i As Integer
        Dim cycleCount As Integer
        Dim successFlag As Boolean
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim txBuff(5) As Byte


        successFlag = False
        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = CByte(Asc("N"))
        txBuff(3) = &H7C   '| trailer byte
        txBuff(4) = &H0   'checkSum
        txBuff(5) = &H0   'checkSum
        '
        If ecuOnline Then

            sendingUdpClient.Send(txBuff, txBuff.Length)

            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = rxBuffer
            End Try
            i = 5
            If receiveBytes.Length = 60 Then
                successFlag = True
                With engineData
                    .digitalInputFuelCompEnable = receiveBytes(i)
                    .digitalInputFuelCompFilter = receiveBytes(i + 1)
                    .digitalInputFuelCompInvertFlag = receiveBytes(i + 2)

                    cycleCount = i + 3
                    For i = 0 To 6
                        .digitalInputFuelComp(i) =
                            CShort(SignedIntConversion(receiveBytes(cycleCount),
                                                                  receiveBytes(cycleCount + 1)))
                        cycleCount = cycleCount + 2
                    Next

                    ' i is reset to the position after the fuel words, 22, before being reused as
                    ' a loop counter again.
                    i = cycleCount
                    .digitalInputIgnCompEnable = receiveBytes(i)
                    .digitalInputIgnCompFilter = receiveBytes(i + 1)
                    .digitalInputIgnCompInvertFlag = receiveBytes(i + 2)
                    cycleCount = i + 3
                    For i = 0 To 6
                        .digitalInputIgnComp(i) =
                           CShort(SignedIntConversion(receiveBytes(cycleCount),
                                                                 receiveBytes(cycleCount + 1)))
                        cycleCount = cycleCount + 2
                    Next

                End With
            End If

        End If
        ReadDigitalInputComp = successFlag

    End Function
    '
    Public Function ReadDiagnostic() As Boolean
        ' Asks for a hardware diagnostic dump and shows storage, FRAM, MAC and P2 status bytes in
        ' a dialog. It runs without checking ecuOnline.
        Dim i As Integer
        Dim successFlag As Boolean
        Dim rxBuffer(0) As Byte
        Dim receiveBytes() As Byte
        Dim txBuff(4) As Byte

        successFlag = False
        txBuff(0) = Asc("P")
        txBuff(1) = Asc("E")
        txBuff(2) = CByte(132)
        txBuff(3) = &H7B   '{ trailer byte
        txBuff(4) = &H0   'checkSum

        ' Queued datagrams are drained so the dump shown is the reply to this request.
        Call clearInputBuffer()
        receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
        sendingUdpClient.Send(txBuff, txBuff.Length)

        '1st attempt
        Try
            receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            successFlag = True
        Catch ex As Exception
            receiveBytes = rxBuffer
            successFlag = False
            MsgBox(ex.Message)

        End Try
        ' No length check is made. The fields are read from bytes 4 to 19.
        i = 4
        If successFlag Then
            Dim stg As String = ""
            stg = stg & "sfm: manuf " & hex1(receiveBytes(i)) & vbNewLine
            stg = stg & "sfm: type  " & hex1(receiveBytes(i + 1)) & vbNewLine
            stg = stg & "sfm: capacity  " & hex1(receiveBytes(i + 2)) & vbNewLine
            stg = stg & "sfm: device  " & hex1(receiveBytes(i + 3)) & vbNewLine
            stg = stg & "dataAcq: event  " & hex1(receiveBytes(i + 4)) & vbNewLine
            stg = stg & "dataAcq: online " & hex1(receiveBytes(i + 5)) & vbNewLine
            stg = stg & vbNewLine
            stg = stg & "fram: density  " & hex1(receiveBytes(i + 6)) & vbNewLine
            stg = stg & "fram: manuf  " & hex1(receiveBytes(i + 7)) & vbNewLine
            stg = stg & "fram: valid  " & hex1(receiveBytes(i + 8)) & vbNewLine
            stg = stg & vbNewLine
            stg = stg & "Mac: " & hex1(receiveBytes(i + 9)) & ":" & hex1(receiveBytes(i + 10)) & ":" &
                hex1(receiveBytes(i + 11)) & ":" & hex1(receiveBytes(i + 12)) & ":" & hex1(receiveBytes(i + 13)) & ":" &
                hex1(receiveBytes(i + 14)) & vbNewLine
            stg = stg & vbNewLine
            stg = stg & "P2 Ack Fail " & hex1(receiveBytes(i + 15))

            frmMain.myMsgBox(stg, myMsgBoxType.Ok)
        End If

        ReadDiagnostic = successFlag

    End Function


    ''' <summary>
    ''' Serializes sensor settings into a 100-byte payload with command '%', fields counted from
    ''' byte 6. The result is True offline or for "ZZ".
    ''' </summary>
    Public Function WriteSensorBlock() As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim index As Integer
        Dim txMessage() As Byte
        Dim messageLength As UShort
        Dim rxMessage() As Byte


        If ecuOnline = False Then
            WriteSensorBlock = True
            Exit Function
        End If

        dataChangedFlag = True

        messageLength = CUShort(1 * 50 + 50)
        ReDim txMessage(messageLength + 6)

        txMessage(0) = CByte(Asc("P"))
        txMessage(1) = CByte(Asc("E"))
        txMessage(2) = CByte(Asc("%"))
        txMessage(3) = &H7C   '| trailer byte
        txMessage(4) = HighByteUI(messageLength)
        txMessage(5) = LowByteUI(messageLength)

        index = 6

        With engineData
            txMessage(index + 0) = .systemTempType
            txMessage(index + 1) = .systemPressureType
            txMessage(index + 2) = HighByteUI(.lambdaStochRatio)
            txMessage(index + 3) = LowByteUI(.lambdaStochRatio)
            txMessage(index + 4) = .lambdaDisplayType


            txMessage(index + 5) = 0  'engineData.waterTempSensorChannel
            txMessage(index + 6) = 0  'triggerHysterisisSelect
            txMessage(index + 7) = 0
            txMessage(index + 8) = 0
            txMessage(index + 9) = 0

            txMessage(index + 10) = .lambdaSensorChannel
            txMessage(index + 11) = .lambdaSensorType
            txMessage(index + 12) = HighByteSI(.lambda1Cal_0V)
            txMessage(index + 13) = LowbyteSI(.lambda1Cal_0V)
            txMessage(index + 14) = HighByteSI(.lambda1Cal_5V)
            txMessage(index + 15) = LowbyteSI(.lambda1Cal_5V)

            ' Offset 16 is never assigned and stays zero.
            txMessage(index + 17) = 0  'engineData.oilPressureSensorType
            txMessage(index + 18) = 0  'engineData.oilPressureSensorChannel
            txMessage(index + 19) = 0  'engineData.oilPressureSensorChannel
            Debug.Print("writeSensorBlock " & .lambdaSensorType & " " & .lambdaSensorChannel)

            txMessage(index + 20) = .airTempSensorType
            txMessage(index + 21) = .airTempFilterType
            txMessage(index + 22) = HighByteSI(.airTempLowerBounds)
            txMessage(index + 23) = LowbyteSI(.airTempLowerBounds)
            txMessage(index + 24) = HighByteSI(.airTempUpperBounds)
            txMessage(index + 25) = LowbyteSI(.airTempUpperBounds)
            txMessage(index + 26) = HighByteSI(.airTempSensorOutOfRangeValue)
            txMessage(index + 27) = LowbyteSI(.airTempSensorOutOfRangeValue)
            txMessage(index + 28) = .airTempSensorChannel

            txMessage(index + 29) = 0  'engineData.fanOnTemp (old IGpro function)


            txMessage(index + 30) = .waterTempSensorType
            txMessage(index + 31) = .waterTempFilterType
            txMessage(index + 32) = HighByteSI(.waterTempLowerBounds)
            txMessage(index + 33) = LowbyteSI(.waterTempLowerBounds)
            txMessage(index + 34) = HighByteSI(.waterTempUpperBounds)
            txMessage(index + 35) = LowbyteSI(.waterTempUpperBounds)
            txMessage(index + 36) = HighByteSI(.waterTempSensorOutOfRangeValue)
            txMessage(index + 37) = LowbyteSI(.waterTempSensorOutOfRangeValue)
            txMessage(index + 38) = .waterTempSensorChannel
            txMessage(index + 39) = 0  'engineData.everOtherRevOpenTime

            txMessage(index + 40) = .tpsSensorType
            txMessage(index + 41) = .tpsFilterType
            txMessage(index + 42) = HighByteUI(.tpsSensorMaxVolts)
            txMessage(index + 43) = LowByteUI(.tpsSensorMaxVolts)
            txMessage(index + 44) = HighByteUI(.tpsSensorMinVolts)
            txMessage(index + 45) = LowByteUI(.tpsSensorMinVolts)
            txMessage(index + 46) = HighByteSI(.tpsSensorLowerBounds)
            txMessage(index + 47) = LowbyteSI(.tpsSensorLowerBounds)
            txMessage(index + 48) = HighByteSI(.tpsSensorUpperBounds)
            txMessage(index + 49) = LowbyteSI(.tpsSensorUpperBounds)
            txMessage(index + 50) = HighByteSI(.tpsSensorOutOfRangeValue)
            txMessage(index + 51) = LowbyteSI(.tpsSensorOutOfRangeValue)
            txMessage(index + 52) = 0  'IPW deflt
            txMessage(index + 53) = 0  'IPW deflt
            txMessage(index + 54) = 0  'IPW deflt

            txMessage(index + 55) = .mapSensorType
            txMessage(index + 56) = .mapFilterType
            txMessage(index + 57) = HighByteSI(.mapSensorUpperCal)
            txMessage(index + 58) = LowbyteSI(.mapSensorUpperCal)
            txMessage(index + 59) = HighByteSI(.mapSensorLowerCal)
            txMessage(index + 60) = LowbyteSI(.mapSensorLowerCal)
            txMessage(index + 61) = HighByteSI(.mapSensorLowerBounds)
            txMessage(index + 62) = LowbyteSI(.mapSensorLowerBounds)
            txMessage(index + 63) = HighByteSI(.mapSensorUpperBounds)
            txMessage(index + 64) = LowbyteSI(.mapSensorUpperBounds)
            txMessage(index + 65) = HighByteSI(.mapSensorOutOfRangeValue)
            txMessage(index + 66) = LowbyteSI(.mapSensorOutOfRangeValue)
            txMessage(index + 67) = 0   '.fuelCompEnable
            txMessage(index + 68) = 0    'oilTempSensorChannel
            txMessage(index + 69) = 0

            txMessage(index + 70) = .oilPressureSensorType
            txMessage(index + 71) = .oilPressureSensorChannel
            txMessage(index + 72) = .oilTempSensorChannel
            txMessage(index + 73) = .oilTempSensorType
            txMessage(index + 74) = .fuelPressureSensorType
            txMessage(index + 75) = .fuelPressureSensorChannel
            txMessage(index + 76) = 0 'knock
            txMessage(index + 77) = 0 'knock
            ' Only three rows of tempSensorResistance are sent here, at offsets 78 to 95.
            i = 78
            For j = 0 To 2
                For k = 0 To 2
                    txMessage(index + i) = HighByteUI(.tempSensorResistance(j, k))
                    txMessage(index + i + 1) = LowByteUI(.tempSensorResistance(j, k))
                    i = i + 2
                Next
            Next

            rxMessage = SendUdpData(txMessage)

            WriteSensorBlock = CheckForOK(rxMessage)


        End With

    End Function

End Module
