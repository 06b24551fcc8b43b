' Stored configuration of the ECU stand-in. Each read reply is kept as a whole image, and every write
' copies its payload bytes into the images at the offsets the program's read functions use
' (src/frmEthernet.vb). Where two blocks feed one byte, the last write wins.
Module EcuState

    Public cfg As Dictionary(Of String, Byte())       ' working images, keyed by name
    Public saved As Dictionary(Of String, Byte())     ' images as of the last save ('2'); a reboot returns to them
    Public writesSinceSave As Integer

    Public powerOnCounter As Integer = 1
    Public hourBase As Double                        ' the hour meter is clock - hourBase seconds
    Public userHourBase As Double

    ' {payload offset, ReadOther reply offset, length} triplets per write block, from the offsets
    ' the Write* functions of src/frmEthernet.vb fill and its ReadOther reads.
    Private ReadOnly SetupMap() As Integer = {0, 5, 2, 2, 7, 1, 3, 8, 3, 6, 11, 4, 10, 15, 4, 16, 21, 1, 55, 22, 1,
        58, 24, 1, 20, 25, 3, 24, 29, 4, 30, 33, 1, 31, 34, 4, 35, 40, 1, 28, 47, 2, 45, 50, 1, 48, 53, 1, 50, 55, 2,
        80, 61, 1, 78, 64, 1, 76, 65, 2, 71, 67, 4, 75, 71, 1, 120, 72, 1, 302, 73, 6, 103, 79, 4, 308, 83, 2, 2, 87, 1,
        63, 88, 4, 39, 92, 1, 38, 93, 1, 40, 94, 1, 41, 95, 4, 254, 134, 3, 262, 137, 4, 142, 405, 4, 146, 409, 2,
        150, 413, 1, 152, 415, 1, 153, 416, 16, 222, 432, 4, 189, 443, 1, 192, 444, 12, 230, 481, 4, 237, 488, 16,
        36, 508, 1, 19, 510, 1}
    Private ReadOnly SensorMap() As Integer = {0, 5, 2, 55, 11, 1, 40, 12, 1, 20, 13, 1, 30, 14, 1, 38, 19, 1, 28, 20, 1,
        42, 29, 4, 70, 39, 1, 72, 42, 1, 73, 43, 1, 71, 44, 1, 74, 45, 2, 26, 73, 2, 36, 75, 2, 65, 77, 2, 50, 83, 2,
        21, 137, 1, 31, 138, 1, 56, 139, 1, 41, 140, 1, 22, 416, 4, 32, 420, 4, 46, 424, 4, 61, 428, 4, 57, 432, 4,
        78, 444, 12, 10, 511, 2, 4, 513, 1, 2, 514, 2, 12, 516, 4}
    Private ReadOnly DigitalMap() As Integer = {0, 85, 2, 30, 294, 5, 10, 401, 4, 2, 442, 1, 3, 504, 4}
    Private ReadOnly AnalogMap() As Integer = {0, 456, 24}
    Private ReadOnly TableMap() As Integer = {0, 299, 102}
    ' ReadOther reads the cylinder type at 142, then the input and value words from 143.
    Private ReadOnly CylinderMap() As Integer = {2, 143, 144, 0, 480, 1, 1, 142, 1}
    Private ReadOnly ExtraWordsMap() As Integer = {0, 102, 32}

    Public Function Img(name As String) As Byte()
        Return cfg(name)
    End Function

    Public Function CloneImages(src As Dictionary(Of String, Byte())) As Dictionary(Of String, Byte())
        Dim d As New Dictionary(Of String, Byte())
        For Each kv In src
            d(kv.Key) = CType(kv.Value.Clone, Byte())
        Next
        Return d
    End Function

    Private Sub MapInto(p() As Byte, dst() As Byte, map() As Integer)
        For i As Integer = 0 To map.Length - 1 Step 3
            Array.Copy(p, map(i), dst, map(i + 1), map(i + 2))
        Next
    End Sub

    ''' <summary>Stores one write block (payload = request bytes from 6 on) into the read images.</summary>
    Public Sub ApplyWrite(cmd As Integer, p() As Byte)
        Dim other() As Byte = cfg("other")
        Select Case cmd
            Case 21 ' ignition map, [0..3] = load min/max, rpm min/max, cells load-major (WriteIgnitionArray)
                Dim k As Integer = 4
                For load As Integer = p(0) To p(1)
                    For rpm As Integer = p(2) To p(3)
                        If load <= 25 And rpm <= 24 And k < p.Length Then cfg("ign")(4 + load * 25 + rpm) = p(k)
                        k += 1
                    Next
                Next
            Case 36 ' '$' swapped map: [0] selector, 650 cells (WriteSwappedArrayAction)
                Dim key As String = "swap" & p(0)
                If Not cfg.ContainsKey(key) Then cfg(key) = New Byte(653) {}
                Array.Copy(p, 1, cfg(key), 4, 650)
            Case 23 ' extra array: [0-1] min, [2-3] max, then extra(min..max) (WriteExtraArray)
                Dim lo As Integer = GetU(p, 0)
                For i As Integer = lo To Math.Min(GetU(p, 2), 651)
                    cfg("extra")(4 + i) = p(4 + i - lo)
                Next
            Case 30 ' setup (WriteSetupBlock); also feeds the starting, comp A and user array enables
                MapInto(p, other, SetupMap)
                Dim st() As Byte = cfg("start")
                st(5) = p(48) : st(6) = p(129) : st(7) = p(130) : st(8) = p(69) : st(9) = p(70)
                cfg("compA0")(4) = p(46)
                cfg("compA1")(4) = p(47)
                For i As Integer = 0 To 2
                    cfg("user" & i)(4) = p(290 + i)
                Next
            Case 37 : MapInto(p, other, SensorMap)
            Case 33 : MapInto(p, other, DigitalMap)
            Case 32 : MapInto(p, other, AnalogMap)
            Case 34 : MapInto(p, other, TableMap)
            Case &H53 : MapInto(p, other, CylinderMap)
            Case 44 : MapInto(p, other, ExtraWordsMap)
            Case 43 ' '+' comp A: [0] idx, reply[4+m] = payload[1+m] (WriteCompA / ReadCompA)
                Array.Copy(p, 1, cfg("compA" & (p(0) And 3)), 4, 89)
            Case 81 ' 'Q' user arrays: [0] idx; kept in write order (WriteUserArrays / ReadUserArrays)
                If p(0) <= 2 Then Array.Copy(p, 1, cfg("user" & p(0)), 4, 79)
            Case 38 ' '&' user data: the write's gap byte at 128 has no place in the read (WriteUserData / ReadUserData)
                Array.Copy(p, 0, cfg("userData"), 6, 128)
                Array.Copy(p, 129, cfg("userData"), 134, 208)
            Case 86 ' 'V' starting (writeStarting / readStarting)
                Array.Copy(p, 0, cfg("start"), 5, 8)
                other(53) = p(0)
            Case 92 : Array.Copy(p, 0, cfg("charge"), 5, 45)  ' '\' charge time
            Case 93 : Array.Copy(p, 0, cfg("digComp"), 5, 34) ' ']' digital input comp
            Case 52 : Array.Copy(p, 0, cfg("temp" & (p(0) And 3)), 0, 600) ' '4' temperature table (write only)
            Case 85 : Array.Copy(p, 0, cfg("slider"), 0, 4)   ' 'U' slider comp (write only)
            Case 46 : Array.Copy(p, 0, cfg("diag"), 0, 13)    ' '.' diagnostic outputs (write only)
        End Select
    End Sub

    ''' <summary>
    ''' Factory state: the blocks the program itself would write from its InitData defaults
    ''' (src/frmGlobal.InitData.vb), pushed through ApplyWrite, plus an extra array of 0xFF (no
    ''' password, blank info string) but for the marker colours.
    ''' </summary>
    Public Sub ResetDefaults()
        cfg = New Dictionary(Of String, Byte())
        cfg("other") = New Byte(699) {}
        cfg("ign") = New Byte(653) {}
        cfg("extra") = New Byte(655) {}
        cfg("userData") = New Byte(399) {}
        cfg("start") = New Byte(15) {}
        cfg("charge") = New Byte(99) {}
        cfg("digComp") = New Byte(59) {}
        cfg("slider") = New Byte(3) {}
        cfg("diag") = New Byte(12) {}
        For i As Integer = 0 To 3
            cfg("compA" & i) = New Byte(99) {}
            cfg("temp" & i) = New Byte(599) {}
        Next
        For i As Integer = 0 To 2
            cfg("user" & i) = New Byte(199) {}
        Next
        ' The marker colours (extra 169-337) stay 0, marker #1 in every cell, as the program
        ' encodes its InitData colours (encodeExtraArray).
        For i As Integer = 4 To 655
            If i < 4 + 169 Or i > 4 + 337 Then cfg("extra")(i) = &HFF
        Next

        Dim p(1023) As Byte
        ' Ignition map: rpm rows 0-2 at raw 60 (10 deg), +3.6 per row to raw 110 (35 deg), same for every load.
        Dim adv As Single = 0
        Dim rowRaw(24) As Byte
        For r As Integer = 0 To 24
            If r > 2 And r < 17 Then adv = adv + 3.6F
            rowRaw(r) = CByte(60 + adv)
        Next
        p(0) = 0 : p(1) = 25 : p(2) = 0 : p(3) = 24
        For load As Integer = 0 To 25
            For r As Integer = 0 To 24
                p(4 + load * 25 + r) = rowRaw(r)
            Next
        Next
        ApplyWrite(21, p)
        ' Swapped set 5 (the only selector the program writes); other selectors read the live map.
        Dim q(1023) As Byte
        q(0) = 5
        Array.Copy(p, 4, q, 1, 650)
        ApplyWrite(36, q)

        ' Comp A tables 0-3: temperature -40..240 F, load 80..20 %, air/water percent grids.
        Dim airPct() As Integer = {1250, 1160, 1080, 1000, 931, 868, 810, 770}
        Dim waterPct() As Integer = {1600, 1500, 1400, 1300, 1200, 1100, 1000, 1000}
        For idx As Integer = 0 To 3
            p = New Byte(1023) {}
            p(0) = CByte(idx)
            p(1) = CByte(If(idx < 2, 1, 0))
            For i As Integer = 0 To 7
                PutU(p, 2 + 2 * i, -400 + 400 * i)
            Next
            For j As Integer = 0 To 3
                PutU(p, 18 + 2 * j, 800 - 200 * j)
            Next
            For i As Integer = 0 To 3
                For j As Integer = 0 To 7
                    PutU(p, 26 + 2 * (i * 8 + j), If(idx = 0, airPct(j), If(idx = 1, waterPct(j), 0)))
                Next
            Next
            ApplyWrite(43, p)
        Next

        ' User arrays 0-2: off, type words 0, channel words 1..17, name "User #n ".
        For idx As Integer = 0 To 2
            p = New Byte(1023) {}
            p(0) = CByte(idx)
            For j As Integer = 0 To 16
                PutU(p, 6 + 4 * j, j + 1)
            Next
            System.Text.Encoding.ASCII.GetBytes("User #" & (idx + 1) & " ").CopyTo(p, 72)
            ApplyWrite(81, p)
        Next

        ' User data: channel names, scale 1.0 / offset 0.0 (float32 LE), gap, input/output names,
        ' cal range 3 with 0-5 V = 0-5000, end mark 0xAA.
        p = New Byte(1023) {}
        For c As Integer = 0 To 7
            System.Text.Encoding.ASCII.GetBytes(("Anlg #" & (c + 1)).PadLeft(8)).CopyTo(p, 16 * c)
            BitConverter.GetBytes(1.0F).CopyTo(p, 16 * c + 8)
            p(265 + 9 * c) = 3
            PutU(p, 265 + 9 * c + 3, 5000)
            PutU(p, 265 + 9 * c + 7, 5000)
        Next
        For c As Integer = 0 To 6
            System.Text.Encoding.ASCII.GetBytes(("DI #" & (c + 1)).PadLeft(8)).CopyTo(p, 129 + 8 * c)
        Next
        For c As Integer = 0 To 9
            System.Text.Encoding.ASCII.GetBytes(("DO # " & (c + 1)).PadLeft(8)).CopyTo(p, 185 + 8 * c)
        Next
        p(337) = &HAA
        ApplyWrite(38, p)

        ' Sensor block: stoich 1470, GM #1 air/water/oil thermistors, TPS 0-5 V, bounds and fallbacks.
        p = New Byte(1023) {}
        PutU(p, 2, 1470)
        p(20) = 1 : PutU(p, 22, -300) : PutU(p, 24, 2500) : PutU(p, 26, 680)
        p(30) = 1 : PutU(p, 32, -300) : PutU(p, 34, 2500) : PutU(p, 36, 1800)
        p(40) = 1 : PutU(p, 42, 5000) : PutU(p, 48, 5000)
        PutU(p, 61, 100) : PutU(p, 63, 1800) : PutU(p, 65, 1470)
        p(73) = 1
        For j As Integer = 0 To 2
            PutU(p, 78 + 6 * j, 9256) : PutU(p, 80 + 6 * j, 3457) : PutU(p, 82 + 6 * j, 329)
        Next
        ApplyWrite(37, p)

        ' Digital and analog blocks: all off.
        ApplyWrite(33, New Byte(1023) {})
        ApplyWrite(32, New Byte(1023) {})

        ' Axes: load 0..100 % in 4 % steps (tenths), rpm 0..7800 in 325 rpm steps.
        p = New Byte(1023) {}
        For i As Integer = 0 To 25
            PutU(p, 2 * i, 40 * i)
        Next
        For i As Integer = 0 To 24
            PutU(p, 52 + 2 * i, 325 * i)
        Next
        ApplyWrite(34, p)

        ' Cylinder comp: off, type 0, inputs 0..3500, values 0.
        p = New Byte(1023) {}
        For i As Integer = 0 To 7
            PutU(p, 2 + 2 * i, 500 * i)
        Next
        ApplyWrite(&H53, p)

        ApplyWrite(44, New Byte(1023) {})

        ' Setup block: TPS load, 4 cylinders, 12-0 wheel, VR crank, VR cam sync, sequential ignition.
        p = New Byte(1023) {}
        p(3) = 2 : p(4) = 1 : p(5) = 3 : p(7) = 1 : p(8) = 1 : p(9) = 1 : p(10) = 4 : p(13) = 1 : p(16) = 3
        PutU(p, 21, 200) : PutU(p, 24, 5000) : PutU(p, 28, 600) : PutU(p, 31, 2200) : PutU(p, 33, 1800)
        p(35) = 1 : PutU(p, 41, 8000) : p(45) = 1 : p(46) = 1 : p(47) = 1 : PutU(p, 50, 7500) : p(58) = 1
        PutU(p, 63, 12000) : PutU(p, 65, 11900) : PutU(p, 69, 100) : PutU(p, 71, 4000) : PutU(p, 73, 20)
        PutU(p, 76, 1000) : PutU(p, 129, 400) : PutU(p, 146, 250)
        Dim bounds() As Integer = {-300, 2500, -300, 2500, 0, 5000, 100, 1800}
        For i As Integer = 0 To 7
            PutU(p, 153 + 2 * i, bounds(i))
        Next
        For j As Integer = 0 To 2
            PutU(p, 192 + 6 * j, 9256) : PutU(p, 194 + 6 * j, 3457) : PutU(p, 196 + 6 * j, 329)
        Next
        PutU(p, 230, 1000) : PutU(p, 232, -200)
        p(237) = 15 : p(238) = 21 : p(239) = 3 : p(240) = 9
        PutU(p, 302, 680) : PutU(p, 304, 1800) : PutU(p, 306, 1470)
        ApplyWrite(30, p)

        ' Starting: off, 400 rpm, 10 deg, 10 cycles.
        p = New Byte(1023) {}
        PutU(p, 1, 400) : PutU(p, 3, 100) : PutU(p, 5, 10)
        ApplyWrite(86, p)

        ' Charge time axes: rpm 0..4000, battery 16..8 V; grid 0.
        p = New Byte(1023) {}
        For i As Integer = 0 To 4
            PutU(p, 2 * i, 1000 * i)
            PutU(p, 10 + 2 * i, 1600 - 200 * i)
        Next
        ApplyWrite(92, p)

        ' Digital input comp: off, fuel 100 %, ignition 0 deg.
        p = New Byte(1023) {}
        For i As Integer = 0 To 6
            PutU(p, 3 + 2 * i, 1000)
        Next
        ApplyWrite(93, p)

        saved = CloneImages(cfg)
        writesSinceSave = 0
    End Sub

    ''' <summary>
    ''' Event counter resets ('0', flag). No faults are simulated, so the fault counters are always 0;
    ''' flag 4 restarts the user hour meter and flag 9 (erase FRAM) clears the hour meters and the
    ''' power-on count as well.
    ''' </summary>
    Public Sub ResetCounters(flag As Integer)
        If flag = 4 Or flag = 9 Then userHourBase = Clock()
        If flag = 9 Then
            hourBase = Clock()
            powerOnCounter = 0
        End If
    End Sub

    ''' <summary>Event counters, 200 bytes (ReadEventCounters): fault counters 0, power-on count, hour meters (LE seconds).</summary>
    Public Function EventCounters(b3 As Byte) As Byte()
        Dim r(199) As Byte
        r(0) = &H50 : r(1) = &H45 : r(2) = &H31 : r(3) = b3
        PutU(r, 147, powerOnCounter)
        BitConverter.GetBytes(CUInt(Clock() - hourBase)).CopyTo(r, 149)
        BitConverter.GetBytes(CUInt(Clock() - userHourBase)).CopyTo(r, 153)
        Return r
    End Function

End Module
