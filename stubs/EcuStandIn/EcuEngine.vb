' Simulated engine of the ECU stand-in: slow sine waves on the clock drive rpm, throttle, MAP,
' temperatures, lambda and battery. The real-time packet, the tracer, the data log and the trigger
' capture are all built from the same values, in the layouts the program decodes.
Module EcuEngine

    Public Structure Eng
        Public rpm, tps, map, air, water, lam, batt, ign As Integer   ' ECU units (see RealTime)
        Public l1, l2, r1, r2 As Integer                               ' lookup cells: load 0-25, rpm 0-24
    End Structure

    Private ReadOnly watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
    Public stoppedUntil As Double = -1
    Public timeCounter As Integer
    Private lastRpm As Integer

    Public Function Clock() As Double
        Return watch.Elapsed.TotalSeconds
    End Function

    ''' <summary>Engine state at time t (seconds since start), with lookup cells from the stored axes.</summary>
    Public Function EngineAt(t As Double) As Eng
        Dim e As Eng
        Dim w As Double = 2 * Math.PI * t
        If t >= stoppedUntil Then
            e.rpm = CInt(3000 + 2200 * Math.Sin(w / 30))           ' 800..5200 rpm
            e.tps = CInt(250 + 200 * Math.Sin(w / 30 + 0.3))       ' 5..45 % in tenths
            e.map = CInt(300 + e.tps * 1.6)                        ' 3..10 psi in hundredths
            e.lam = CInt(1000 + 60 * Math.Sin(w / 7))              ' 0.94..1.06 in thousandths
            e.batt = CInt(1390 + 30 * Math.Sin(w / 13))            ' 13.6..14.2 V in hundredths
        Else
            e.map = 1470
            e.lam = 1000
            e.batt = 1250
        End If
        e.air = CInt(750 + 60 * Math.Sin(w / 120))                 ' 69..81 F in tenths
        e.water = CInt(1750 + 150 * Math.Sin(w / 300))             ' 160..190 F in tenths

        Dim other() As Byte = cfg("other")
        Axis(other, 299, 26, If(other(8) = 1, e.map, e.tps), e.l1, e.l2)   ' loadType 1 = MAP, else TPS
        ' Table rows run from the highest load down, the first lookup row above the second
        ' (SetupLoadLabels, frmGrid.updateCursorDot).
        Dim lower As Integer = e.l1
        e.l1 = 25 - e.l2 : e.l2 = 25 - lower
        Axis(other, 351, 25, e.rpm, e.r1, e.r2)
        e.ign = (cfg("ign")(4 + e.l1 * 25 + e.r1) - 40) * 5        ' cell (raw-40)/2 deg, in tenths
        Return e
    End Function

    Private Sub Axis(img() As Byte, offset As Integer, count As Integer, value As Integer, ByRef a As Integer, ByRef b As Integer)
        a = 0
        For i As Integer = 1 To count - 1
            If GetU(img, offset + 2 * i) <= value Then a = i
        Next
        b = Math.Min(a + 1, count - 1)
    End Sub

    Private Function Counts(value As Double) As Integer
        Return CInt(Math.Max(0, Math.Min(1023, value))) * 64
    End Function

    ''' <summary>Real-time packet, 600 bytes (decodeRealTime). Status bytes are healthy.</summary>
    Public Function RealTime(b3 As Byte) As Byte()
        Dim e As Eng = EngineAt(Clock())
        Dim r(599) As Byte
        r(0) = &H50 : r(1) = &H45 : r(2) = 10 : r(3) = b3
        PutU(r, 4, e.rpm)
        PutU(r, 6, e.air)
        PutU(r, 8, e.water)
        PutU(r, 10, e.tps)
        PutU(r, 12, e.map)
        PutU(r, 14, e.lam)
        PutU(r, 17, e.ign)
        PutU(r, 19, e.batt)
        PutU(r, 27, e.lam)
        r(29) = CByte(If(logging, 3, 2))                           ' data logging: 2 idle, 3 logging
        r(48) = &H3                                                ' systemStatus1: running, co-processor ok
        r(49) = CByte(e.l1) : r(50) = CByte(e.l2) : r(51) = CByte(e.r1) : r(52) = CByte(e.r2)
        r(53) = &H5                                                ' p2SystemStatus: configuration and state valid
        r(57) = 1                                                  ' digital outputs enabled
        PutU(r, 60, e.tps * 5)                                     ' TPS volts in mV
        PutU(r, 64, Counts(e.map * 1023 / 1500))
        PutU(r, 66, Counts(e.tps * 1.023))
        PutU(r, 68, Counts(1023 - e.air / 3))
        PutU(r, 70, Counts(1023 - e.water / 3))
        PutU(r, 72, Counts(e.batt * 1023 / 2200))
        PutU(r, 94, Counts((35 + 49.89) / 0.1501))                 ' board temperature 35 C
        r(121) = 1                                                 ' storage device
        timeCounter = CInt(Math.Floor(Clock() * 800)) And &HFFFF   ' 800 Hz timer (frmRealTimePlot divides by 800)
        PutU(r, 126, timeCounter)
        r(173) = CByte(NumberOfCoils())
        PutU(r, 174, 300)                                          ' charge time 3.00 ms
        r(177) = CByte(wrapFlag)
        r(178) = CByte(lastRun)
        PutU(r, 228, (e.ign \ 5 + 40) * 100)                       ' base angle, ECU units x 100 (frmFactors)
        PutU(r, 345, e.rpm - lastRpm)
        lastRpm = e.rpm
        PutU(r, 506, curPage \ 16)
        r(508) = CByte(curPage Mod 16)
        Return r
    End Function

    Private Function NumberOfCoils() As Integer
        Dim cylinders() As Integer = {1, 2, 3, 4, 5, 6, 8}
        Return cylinders(Math.Min(CInt(cfg("other")(10)), 6))
    End Function

    ' ---------------------------------------------------------------- trigger capture
    Public capture() As Byte                 ' 1152 records x 8: crank, cam, coil, status, battery, tooth, rpm
    Public captureMicros As Integer = 100    ' sample period; 'x' reports it as [7-8] + 1

    ''' <summary>
    ''' Records 1152 samples of the simulated trigger wheel at the current rpm, as
    ''' fixDiagnosticsArray and LoadGraphicsData (frmTriggerDiagnostics.vb) read them.
    ''' </summary>
    Public Sub StartCapture(validRate As Integer, zeroRate As Integer)
        Dim e As Eng = EngineAt(Clock())
        Dim other() As Byte = cfg("other")
        Dim teethTab() As Integer = {2, 3, 4, 8, 12, 12, 24, 24, 24, 30, 32, 36, 36, 12, 60}
        Dim missTab() As Integer = {0, 0, 0, 0, 0, 1, 0, 1, 2, 2, 2, 1, 2, 0, 2}
        Dim wheel As Integer = Math.Min(CInt(other(15)), 14)
        Dim teeth As Integer = teethTab(wheel)
        Dim coils As Integer = NumberOfCoils()
        Dim rate As Integer = Math.Min(If(e.rpm > 0, validRate, zeroRate), 2)
        captureMicros = 100 << rate
        Dim battByte As Byte = CByte(Math.Max(0, Math.Min(255, (e.batt - 31) * 51 \ 440)))
        Dim degPerSample As Double = e.rpm * 0.006 * captureMicros / 1000   ' rpm * 360 deg / 60000 ms
        Dim dwellDeg As Double = e.rpm * 0.006 * 3.0                       ' 3 ms coil charge
        Dim advance As Double = e.ign / 10.0
        capture = New Byte(9215) {}
        For i As Integer = 0 To 1151
            Dim cyc As Double = (i * degPerSample + 100) Mod 720
            Dim spacing As Double = 360.0 / teeth
            Dim tooth As Integer = CInt(Math.Floor((cyc Mod 360) / spacing))
            Dim f As Double = ((cyc Mod 360) - tooth * spacing) / spacing
            Dim present As Boolean = e.rpm > 0 And tooth < teeth - missTab(wheel)
            Dim crank As Double = 119
            Dim cam As Double = 119
            Dim status As Integer = 0
            Dim coilBits As Integer = 0
            If present And f < 0.3 Then crank = 119 - 90 * Math.Sin(2 * Math.PI * f / 0.3)
            If present And f < 0.15 Then status = status Or 4
            If e.rpm > 0 And other(18) > 0 And cyc >= 30 And cyc < 45 Then
                cam = 119 - 80 * Math.Sin(2 * Math.PI * (cyc - 30) / 15)
                If cyc < 37.5 Then status = status Or 1
            End If
            For c As Integer = 0 To Math.Min(coils, 8) - 1
                Dim fire As Double = ((c * 720.0 / coils - advance) Mod 720 + 720) Mod 720
                Dim before As Double = ((fire - cyc) Mod 720 + 720) Mod 720
                If e.rpm > 0 And before > 0 And before <= dwellDeg Then coilBits = coilBits Or (1 << c)
            Next
            Dim k As Integer = i * 8
            capture(k) = CByte(Math.Round(crank))
            capture(k + 1) = CByte(Math.Round(cam))
            capture(k + 2) = CByte(coilBits)
            capture(k + 3) = CByte(status)
            capture(k + 4) = battByte
            capture(k + 5) = CByte(If(e.rpm > 0, tooth + 1, 0))
            PutU(capture, k + 6, e.rpm)
        Next
    End Sub

    ' ---------------------------------------------------------------- data logging
    ' 32767 pages of 256 bytes, 4 records of 64 bytes each, 50 records a second
    ' (frmDataAcqSetup.vb: loadPlotData, decodeData, getTheFile). Unwritten pages read as 0xFF.
    Private Const MAX_PAGE As Integer = 32767
    Public logging As Boolean
    Public curPage As Integer
    Private curRec As Integer
    Public wrapFlag As Integer
    Public lastRun As Integer                        ' run number 1-128 of the last closed run, 0 = none
    Public runStart(127), runEnd(127) As Integer     ' start = end means an empty slot
    Private ReadOnly pages As New Dictionary(Of Integer, Byte())
    Private runSlot As Integer
    Private logT0 As Double
    Private logSamples As Long

    ''' <summary>A wrapped run is read with page numbers from 32767 up, so those fold back.</summary>
    Public Function ReadPage(page As Integer) As Byte()
        Dim p() As Byte = Nothing
        If pages.TryGetValue(page Mod MAX_PAGE, p) Then Return p
        Return ErasedPage()
    End Function

    Private Function ErasedPage() As Byte()
        Dim p(255) As Byte
        For i As Integer = 0 To 255
            p(i) = &HFF
        Next
        Return p
    End Function

    Public Sub StartLog()
        If curRec <> 0 Then NextPage()
        runSlot = lastRun Mod 128
        runStart(runSlot) = curPage
        runEnd(runSlot) = curPage
        logT0 = Clock()
        logSamples = 0
        logging = True
        LogCatchUp()
    End Sub

    Public Sub StopLog()
        LogCatchUp()
        If curRec <> 0 Then NextPage()
        runEnd(runSlot) = curPage
        lastRun = runSlot + 1
        logging = False
    End Sub

    Public Sub EraseLog()
        logging = False
        pages.Clear()
        Array.Clear(runStart, 0, 128)
        Array.Clear(runEnd, 0, 128)
        curPage = 0
        curRec = 0
        wrapFlag = 0
        lastRun = 0
    End Sub

    Private Sub NextPage()
        curRec = 0
        curPage += 1
        If curPage >= MAX_PAGE Then
            curPage = 0
            wrapFlag = 1
        End If
    End Sub

    ''' <summary>Writes every 20 ms sample that has fallen due since the last call.</summary>
    Public Sub LogCatchUp()
        If Not logging Then Return
        Dim due As Long = CLng(Math.Floor((Clock() - logT0) / 0.02)) + 1
        If due - logSamples > 200000 Then logSamples = due - 200000
        While logSamples < due
            Dim t As Double = logT0 + logSamples * 0.02
            Dim e As Eng = EngineAt(t)
            If curRec = 0 Then pages(curPage) = ErasedPage()
            Dim page() As Byte = pages(curPage)
            Dim o As Integer = curRec * 64
            PutU(page, o, CInt(CLng(Math.Round(t * 750000)) And &HFFFF))   ' timer, 750 kHz ticks
            PutU(page, o + 2, e.rpm)
            PutU(page, o + 4, e.air)
            PutU(page, o + 6, e.water)
            PutU(page, o + 8, e.tps)
            PutU(page, o + 10, e.map)
            PutU(page, o + 12, e.batt)
            PutU(page, o + 14, e.ign)
            For k As Integer = 16 To 61
                page(o + k) = 0
            Next
            PutU(page, o + 28, e.lam)
            ' Bytes 62-63 carry the 48-byte run header, two bytes per record, repeated.
            Dim hdr() As Byte = LogHeader(runSlot + 1)
            Dim h As Integer = CInt((logSamples Mod 24) * 2)
            page(o + 62) = hdr(h)
            page(o + 63) = hdr(h + 1)
            logSamples += 1
            curRec += 1
            If curRec = 4 Then NextPage()
        End While
    End Sub

    ''' <summary>Run header as decodeHeader (frmDataAcqSetup.vb) reads it: AA 55 ... 55 AA.</summary>
    Public Function LogHeader(run As Integer) As Byte()
        Dim o() As Byte = cfg("other")
        Dim h(47) As Byte
        h(0) = &HAA : h(1) = &H55
        h(2) = CByte(run And &HFF)
        h(3) = o(20) : h(4) = o(19) : h(5) = o(11) : h(6) = o(12)        ' air/water channel, MAP/TPS type
        h(7) = o(44) : h(8) = o(46) : h(9) = o(511) : h(11) = o(42)      ' oil/fuel pressure, lambda, oil temp channels
        h(12) = cfg("compA0")(4) : h(13) = cfg("compA1")(4)
        h(19) = o(294) : h(20) = o(85) : h(21) = o(86)
        h(22) = o(6) : h(23) = o(5) : h(25) = o(513) : h(26) = o(514) : h(27) = o(515)
        For i As Integer = 0 To 2
            h(28 + i) = cfg("user" & i)(4)
            h(31 + i) = cfg("user" & i)(5)
        Next
        h(46) = &H55 : h(47) = &HAA
        Return h
    End Function

End Module
