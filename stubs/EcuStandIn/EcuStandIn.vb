' Stand-in for the engine-control unit (ECU). It answers the program's UDP requests on a loopback
' address of its own (default 127.0.0.2, port 54323) and replies to the sender's port 54322, so the
' program in src/ can be run and tested without the hardware. Every layout here is written from the
' program's own code (src/frmEthernet.vb, src/frmLoad.vb and the decoders they feed), not from any
' description of the real unit. It keeps real state: blocks the program writes are stored as bytes
' and the matching reads answer from them.
'
' Run: mono stubs/EcuStandIn/bin/Debug/net48/EcuStandIn.exe [address]
Module EcuStandIn

    Private unitIp As System.Net.IPAddress
    Private ReadOnly mac() As Byte = {&H2, &H0, &H0, &HEC, &H0, &H2}

    Private bootMode As Boolean         ' P1 bootloader ("B1" hello) after erase-boot 'B'
    Private p2BootMode As Boolean       ' second processor bootloader ("B2")
    Private flashErased As Boolean      ' firmware erased by 'e'; the next reboot comes up on defaults

    Sub Main(args() As String)
        unitIp = System.Net.IPAddress.Parse(If(args.Length > 0, args(0), "127.0.0.2"))
        Dim sock As New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork,
                                                  System.Net.Sockets.SocketType.Dgram,
                                                  System.Net.Sockets.ProtocolType.Udp)
        ' The program binds 0.0.0.0:54323 and 0.0.0.0:54322 itself, so the port must be shared.
        sock.SetSocketOption(System.Net.Sockets.SocketOptionLevel.Socket,
                             System.Net.Sockets.SocketOptionName.ReuseAddress, True)
        sock.EnableBroadcast = True
        sock.Bind(New System.Net.IPEndPoint(unitIp, 54323))
        ResetDefaults()
        Console.WriteLine("ECU stand-in listening on " & unitIp.ToString & ":54323, replies to port 54322")

        Dim buf(65535) As Byte
        While True
            Dim remote As System.Net.EndPoint = New System.Net.IPEndPoint(System.Net.IPAddress.Any, 0)
            Dim n As Integer
            Try
                n = sock.ReceiveFrom(buf, remote)
            Catch ex As System.Net.Sockets.SocketException
                Continue While
            End Try
            Dim req(n - 1) As Byte
            Array.Copy(buf, req, n)
            Dim src As System.Net.IPAddress = CType(remote, System.Net.IPEndPoint).Address
            Dim reply() As Byte = Nothing
            If n >= 5 AndAlso req(0) = &H50 AndAlso req(1) = &H45 Then reply = Handle(req, src)
            Dim c As Integer = If(n > 2, req(2), 0)
            Console.WriteLine(Format(Now, "HH:mm:ss.fff") & "  cmd 0x" & Hex(c).PadLeft(2, "0"c) &
                              If(c >= 32 And c < 127, " '" & ChrW(c) & "'", "    ") &
                              "  len " & n & "  -> " & If(reply Is Nothing, "no reply", reply.Length & " bytes"))
            If reply IsNot Nothing Then sock.SendTo(reply, New System.Net.IPEndPoint(src, 54322))
        End While
    End Sub

    ''' <summary>Builds the one reply a request gets, or Nothing where the program expects none.</summary>
    Private Function Handle(req() As Byte, src As System.Net.IPAddress) As Byte()
        Dim cmd As Integer = req(2)
        Dim b3 As Byte = req(3)
        Dim n As Integer = req.Length
        Dim r() As Byte
        LogCatchUp()

        ' The bootloader only knows the loader commands.
        If bootMode AndAlso Array.IndexOf(New Integer() {&H68, &H42, &H65, &H77, &H57, &H52}, cmd) < 0 Then Return Nothing

        Select Case cmd
            Case &H68 ' 'h' hello, 16 bytes (frmEthernet.DecodeHello, frmLoad.FindEcu)
                r = Rep(cmd, 0, 16)
                r(4) = If(bootMode, Asc("B"), Asc("E"))
                r(5) = Asc("1")
                Array.Copy(unitIp.GetAddressBytes, 0, r, 6, 4)
                Array.Copy(mac, 0, r, 10, 6)
                Return r
            Case &H11 ' version, 64 bytes (ReadVersion): P1 3.5.8 sub 0, P2 all 255 = single processor
                r = Rep(cmd, b3, 64)
                r(5) = 0
                r(6) = 3 : r(7) = 5 : r(8) = 8
                r(9) = 255 : r(10) = 255 : r(11) = 255 : r(12) = 255
                r(13) = 0
                r(14) = 1 : r(15) = 0 : r(16) = 0
                Return r
            Case &H76 ' 'v' verify IP, 12 bytes (verifyIpConnection)
                r = Rep(cmd, b3, 12)
                Array.Copy(unitIp.GetAddressBytes, 0, r, 4, 4)
                Array.Copy(src.GetAddressBytes, 0, r, 8, 4)
                Return r

            ' ---- reads answered from stored images
            Case 5 : Return FromImage(Img("ign"), cmd, b3)
            Case 8 : Return FromImage(Img("other"), cmd, b3)
            Case &H12 ' swapped map, selector at [6]; a selector never written reads the live map
                Dim key As String = "swap" & If(n > 6, req(6), 0)
                Return FromImage(If(cfg.ContainsKey(key), cfg(key), Img("ign")), cmd, b3)
            Case &HE : Return FromImage(Img("extra"), cmd, b3)
            Case &H13 : Return FromImage(Img("userData"), cmd, b3)
            Case &H40 ' '@' user arrays idx 0-2
                Dim key As String = "user" & If(n > 6, req(6), 0)
                Return FromImage(If(cfg.ContainsKey(key), cfg(key), New Byte(199) {}), cmd, b3)
            Case &H3F ' '?' comp A idx 0-3
                Dim key As String = "compA" & If(n > 6, req(6), 0)
                Return FromImage(If(cfg.ContainsKey(key), cfg(key), New Byte(99) {}), cmd, b3)
            Case &H45 : Return FromImage(Img("start"), cmd, b3)
            Case &H4D : Return FromImage(Img("charge"), cmd, b3)
            Case &H4E : Return FromImage(Img("digComp"), cmd, b3)

            ' ---- live data
            Case 10 : Return RealTime(b3)
            Case &H46 ' 'F' tracer, 12 bytes
                Dim e As Eng = EngineAt(Clock())
                r = Rep(cmd, b3, 12)
                r(4) = CByte(e.l1) : r(5) = CByte(e.l2) : r(6) = CByte(e.r1) : r(7) = CByte(e.r2)
                Return r
            Case &H31 : Return EventCounters(b3)
            Case &HB ' read extra, 36 bytes: UIextraD(0..7), SIextraD(0..7); nothing is fed into them
                Return Rep(cmd, b3, 36)
            Case &H84 ' read diagnostic, 20 bytes (ReadDiagnostic)
                r = Rep(cmd, b3, 20)
                r(4) = &H20 : r(5) = &H20 : r(6) = &H17 : r(7) = 1
                r(8) = CByte(If(logging, 3, 2)) : r(9) = 1
                r(10) = 3 : r(11) = &HC2 : r(12) = 1
                Array.Copy(mac, 0, r, 13, 6)
                Return r

            ' ---- block writes: store, answer OK
            Case 21, 23, 30, 32, 33, 34, 36, 37, 38, 43, 44, 46, 52, 53, 81, 85, 86, 92, 93
                ApplyWrite(cmd, Payload(req))
                If writesSinceSave < 4095 Then writesSinceSave += 1
                Return Ok(cmd, b3)
            Case &H53 ' 'S': cylinder comp write (157 B, 7C); the 5-byte 7B form is the reboot fix, no reply
                If n < 8 Then Return Nothing
                ApplyWrite(cmd, Payload(req))
                If writesSinceSave < 4095 Then writesSinceSave += 1
                Return Ok(cmd, b3)

            ' ---- save, resets, reboot
            Case &H32 ' '2' save: 6 bytes, [4..5] = writes since the last save (below 4096 = success)
                saved = CloneImages(cfg)
                r = Rep(cmd, b3, 6)
                PutU(r, 4, writesSinceSave)
                writesSinceSave = 0
                Return r
            Case &H2A ' '*' reset EEPROM: back to defaults
                ResetDefaults()
                Return Ok(cmd, b3)
            Case &H30 ' '0' event counter resets, flag at [6]
                Dim flag As Integer = If(n > 6, req(6), 0)
                ResetCounters(flag)
                If flag = 6 Then
                    r = Rep(cmd, b3, 6)
                    r(4) = 1 : r(5) = Asc("U")
                    Return r
                End If
                Return Ok(cmd, b3)
            Case &H52 ' 'R' reboot: no reply; unsaved changes are lost
                Reboot()
                Return Nothing
            Case &H2F ' '/' stop engine: the engine stalls for 5 s, then runs again
                stoppedUntil = Clock() + 5
                Return Ok(cmd, b3)

            ' ---- trigger diagnostics (capture)
            Case &H79 ' 'y' start: [6] valid rate, [7] zero rate, [8] trigger type, [9] pulse width flag
                StartCapture(If(n > 6, req(6), 0), If(n > 7, req(7), 0))
                Return Ok(cmd, b3)
            Case &H7A, &H7B ' 'z' / '{' get block [6] = 0..17, 560 bytes
                r = Rep(cmd, b3, 560)
                Dim block As Integer = If(n > 6, req(6), 0)
                If capture Is Nothing Then StartCapture(0, 0)
                PutU(r, 4, 1152)
                If block <= 17 Then Array.Copy(capture, block * 512, r, 6, 512)
                Return r
            Case &H78 ' 'x' stop, 50 bytes: [7-8] sample time - 1 (us), [16-17] ring position
                r = Rep(cmd, b3, 50)
                PutU(r, 7, captureMicros - 1)
                PutU(r, 16, 0)
                Return r

            ' ---- data logging
            Case &HA0 ' directory, 306 bytes: [4..261] 129 words (write page, then run start pages)
                r = Rep(cmd, b3, 306)
                PutU(r, 4, curPage)
                For i As Integer = 0 To 127
                    PutU(r, 6 + 2 * i, runStart(i))
                Next
                Return r
            Case &HA7 ' file list, 516 bytes: 128 x {start, end}
                r = Rep(cmd, b3, 516)
                For i As Integer = 0 To 127
                    PutU(r, 4 + 4 * i, runStart(i))
                    PutU(r, 6 + 4 * i, runEnd(i))
                Next
                Return r
            Case &HA1 ' page, [6-7] sub-sector, [9] sub-sub-sector; 264 bytes with 256 data bytes
                Dim page As Integer = If(n > 9, (req(6) * 256 + req(7)) * 16 + req(9), 0)
                r = Rep(cmd, b3, 264)
                Array.Copy(ReadPage(page), 0, r, 4, 256)
                Return r
            Case &HA6 ' header page (never sent by the program): the current 48-byte header, rest 0xFF
                r = Rep(cmd, b3, 264)
                For i As Integer = 4 To 259
                    r(i) = &HFF
                Next
                Array.Copy(LogHeader(lastRun), 0, r, 4, 48)
                Return r
            Case &HA2, &HA5 ' erase all / bulk erase: any 6-byte reply
                EraseLog()
                Return Ok(cmd, b3)
            Case &HA3 ' status: [4] storage status, [5] log event
                r = Rep(cmd, b3, 6)
                r(4) = 0 : r(5) = CByte(If(logging, 3, 2))
                Return r
            Case &HA4 ' manual start/stop
                If logging Then StopLog() Else StartLog()
                Return Ok(cmd, b3)

            ' ---- firmware loader, processor 1 (frmLoad.EraseFlash to WriteFlashSetup)
            Case &H42 ' 'B' erase boot sector: no reply, the unit drops into its bootloader
                bootMode = True
                Return Nothing
            Case &H65 ' 'e': 5-byte 7D form = P1 erase (echo checked), 6-byte 7C form = P2 erase
                r = Rep(cmd, b3, 6)
                If n = 5 Then
                    flashErased = True
                    r(4) = &HC0
                End If
                Return r
            Case &H77 ' 'w' write-flash setup
                r = Rep(cmd, b3, 6)
                r(4) = &HC0 : r(5) = 1
                Return r
            Case &H57 ' 'W' flash record
                r = Rep(cmd, b3, 6)
                r(4) = &HC0
                Return r

            ' ---- firmware loader, processor 2 (frmLoad.SendP2Hello to SendLoadRecord)
            Case &H6E ' 'n' P2 hello
                r = Rep(cmd, b3, 6)
                r(4) = If(p2BootMode, Asc("B"), Asc("E")) : r(5) = Asc("2")
                Return r
            Case &H62 ' 'b' P2 erase boot sector
                p2BootMode = True
                r = Rep(cmd, b3, 6)
                r(4) = Asc("B")
                Return r
            Case &H72 ' 'r' P2 load setup
                r = Rep(cmd, b3, 6)
                r(4) = 1
                Return r
            Case &H71 ' 'q' P2 record; the final one (address 0 or length 0) gets no reply and ends the load
                If n < 10 OrElse (req(6) = 0 And req(7) = 0) OrElse (req(8) = 0 And req(9) = 0) Then
                    p2BootMode = False
                    Return Nothing
                End If
                r = Rep(cmd, b3, 6)
                r(4) = &HC0
                Return r
        End Select
        Return Nothing
    End Function

    Private Sub Reboot()
        If logging Then StopLog()
        If flashErased Then
            ResetDefaults()
        Else
            cfg = CloneImages(saved)
        End If
        flashErased = False
        bootMode = False
        p2BootMode = False
        writesSinceSave = 0
        stoppedUntil = -1
        capture = Nothing
        timeCounter = 0
        powerOnCounter += 1
    End Sub

    Private Function Rep(cmd As Integer, b3 As Byte, length As Integer) As Byte()
        Dim r(length - 1) As Byte
        r(0) = &H50 : r(1) = &H45 : r(2) = CByte(cmd) : r(3) = b3
        Return r
    End Function

    ''' <summary>The 6-byte OK reply: P E cmd b3 'Z' 'Z'.</summary>
    Private Function Ok(cmd As Integer, b3 As Byte) As Byte()
        Dim r() As Byte = Rep(cmd, b3, 6)
        r(4) = &H5A : r(5) = &H5A
        Return r
    End Function

    Private Function FromImage(image() As Byte, cmd As Integer, b3 As Byte) As Byte()
        Dim r() As Byte = CType(image.Clone, Byte())
        r(0) = &H50 : r(1) = &H45 : r(2) = CByte(cmd) : r(3) = b3
        Return r
    End Function

    ''' <summary>payload[k] = request[6+k], zero-padded so short requests never index past the end.</summary>
    Private Function Payload(req() As Byte) As Byte()
        Dim p(Math.Max(req.Length - 6, 0) + 1023) As Byte
        If req.Length > 6 Then Array.Copy(req, 6, p, 0, req.Length - 6)
        Return p
    End Function

    Public Sub PutU(r() As Byte, offset As Integer, value As Integer)
        r(offset) = CByte((value >> 8) And &HFF)
        r(offset + 1) = CByte(value And &HFF)
    End Sub

    Public Function GetU(r() As Byte, offset As Integer) As Integer
        Return r(offset) * 256 + r(offset + 1)
    End Function

End Module
