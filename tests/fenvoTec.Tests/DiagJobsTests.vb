''' <summary>
''' The Diagnostics and Help menu jobs, run through the program's own handlers against the ECU
''' stand-in. Modal dialogs are driven from the test while they are showing; file dialogs get the
''' file name a user would type. Jobs that reset or reboot the unit find it again afterwards.
''' </summary>
<Collection("Program")>
Public Class DiagJobsTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a fresh instance, and so its own folder named from a GUID in "N" form (32 hex
    ''' digits, no dashes). Dispose deletes the folder with everything written into it.
    ''' </summary>
    Private ReadOnly temp As String = TempFolder("diagjobs-" & Guid.NewGuid().ToString("N"))
    ''' <summary>What the next file dialog gets typed into it; Nothing presses Cancel.</summary>
    Private fileAnswer As String

    Public Sub New()
        ' Runs before every test, because xUnit constructs the class once per test.
        Program.Start()
        ' Clearing here means Assert.Empty, Single and exact-array checks on Messages see only
        ' what the current test raised.
        Messages.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clearing the hook and any unused queued answers keeps a leftover handler or "Yes" from
        ' answering a dialog in the next test.
        OnDialog = Nothing
        Answers.Clear()
        IO.Directory.Delete(temp, True)
    End Sub

    ''' <summary>Clicks an item that only the -s / -x switches (or nothing) show, with it shown.</summary>
    Private Shared Sub ClickShown(item As ToolStripItem)
        ' ToolStripItem.PerformClick raises Click only when the item is Available and Enabled. The
        ' item is shown for the click, then put back to its earlier state so later tests see the
        ' menu unchanged.
        Dim shown As Boolean = item.Available
        item.Available = True
        item.PerformClick()
        item.Available = shown
    End Sub

    ''' <summary>Types fileAnswer into a file dialog and presses Save/Open, or presses Cancel.</summary>
    Private Sub AnswerFileDialog(f As Form)
        ' Nothing means Cancel, which is how the firmware test browses without choosing a file.
        If fileAnswer Is Nothing Then
            f.Controls.OfType(Of Button).First(Function(b) b.Text = "Cancel").PerformClick()
        Else
            ' The exact-type check skips ComboBox subclasses, and DropDown style picks the
            ' editable box, so the typed name goes into the file-name field.
            f.Controls.OfType(Of ComboBox).First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileAnswer
            ' Matching either caption lets the same helper serve both save and open dialogs.
            f.Controls.OfType(Of Button).First(Function(b) b.Text = "Save" Or b.Text = "Open").PerformClick()
        End If
    End Sub

    ''' <summary>Opens a modal dialog the way open does, lets use work it, then closes it.</summary>
    Private Sub WithDialog(Of T As Form)(open As Action, use As Action(Of T))
        ' Starts as Nothing so the Finally block can tell whether OpenDialog ever returned a form.
        Dim dialog As T = Nothing
        ' Any other form shown while T is open, such as a file dialog raised from inside it, is
        ' answered through AnswerFileDialog. The T form itself is left for use to drive.
        OnDialog = Sub(f) If Not TypeOf f Is T Then AnswerFileDialog(f)
        Try
            dialog = OpenDialog(Of T)(open)
            use(dialog)
        Finally
            ' use may already have closed the dialog, as the password test does with Cancel, so
            ' Close runs only on a dialog that is still visible.
            Ui(Sub() If dialog IsNot Nothing AndAlso dialog.Visible Then dialog.Close())
            ' The hook is cleared only after the dialog has closed, so dialogs raised during
            ' closing are still answered.
            WaitDialogClosed()
            OnDialog = Nothing
        End Try
    End Sub

    Private Shared Function Graph() As graphType
        ' Reads the private instance field graphData of the default trigger-diagnostics form by
        ' reflection. Callers fetch it again after every menu action rather than reusing an older
        ' result, and always from inside Ui.
        Return DirectCast(GetType(frmTriggerDiagnostics).GetField("graphData", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Forms.frmTriggerDiagnostics), graphType)
    End Function

    <Fact>
    Public Sub OutputDiagnosticsFiresCoilsAndTheRelayOnlyWithTheEngineStopped()
        ' The default instance is fetched on the UI thread before the menu click, and its buttons
        ' are then watched as the job runs.
        Dim f As frmOutputDiagnostics = Ui(Function() Forms.frmOutputDiagnostics)
        Ui(Sub() main.MenuOutputDiagnostics.PerformClick())
        Try
            ' With the engine turning (rpm above 10) the coil buttons must be disabled; this is
            ' the lockout the test name describes.
            Assert.True(WaitFor(Function() realTimeData.rpm.cal > 10 And Not f.coilButton(0).Enabled))
            Ui(Sub() main.MenuStopEngine.PerformClick())
            Assert.True(WaitFor(Function() f.coilButton(0).Enabled))
            Ui(Sub() f.coilButton(1).PerformClick())
            ' Color and value are read in one Ui call so both come from the same moment, before
            ' the timer ends the firing. coilButton(1) gives coil number 2, one more than its
            ' index.
            Assert.Equal({Color.Lime, 2}, Ui(Function() New Object() {f.coilButton(1).BackColor, CInt(diagnosticFireCoil)}))
            ' The colour going back shows the firing finished on its own.
            Assert.True(WaitFor(Function() f.coilButton(1).BackColor <> Color.Lime))

            Ui(Sub()
                   f.repeatCheckBox.Checked = True
                   f.coilButton(0).PerformClick()
               End Sub)
            ' Clicking a coil with Repeat checked starts repeat mode; the second click on the same
            ' button below stops it.
            Assert.True(Ui(Function() f.repeatModeRunningFlag))
            Ui(Sub() f.coilButton(0).PerformClick())
            Assert.False(Ui(Function() f.repeatModeRunningFlag))

            Ui(Sub()
                   f.onTimeCombo.SelectedIndex = 2
                   f.digitalOutputbutton(0).PerformClick()
               End Sub)
            ' onTimeCombo index 2 gives an on-time of 300, and the clicked output turns Lime.
            Assert.Equal({Color.Lime, 300}, Ui(Function() New Object() {f.digitalOutputbutton(0).BackColor, CInt(diagnosticDigitalOutputOnTime)}))
            ' Once the engine runs again the outputs are locked out.
            Assert.True(WaitFor(Function() Not f.coilButton(0).Enabled And Not f.repeatCheckBox.Checked))
        Finally
            Ui(Sub()
                   ' The combo is returned to its first entry before closing, so the shared form
                   ' is not left at index 2.
                   f.onTimeCombo.SelectedIndex = 0
                   f.Close()
               End Sub)
        End Try
        ' Nothing in the whole sequence may have raised a message box.
        Assert.Empty(Messages)
    End Sub

    ''' <summary>A coil Disable click with the engine running sends no coil firing left from an earlier Fire click.</summary>
    <Fact>
    Public Sub OutputDiagnosticsCoilDisableWhileRunningFiresNoCoil()
        Dim f As frmOutputDiagnostics = Ui(Function() Forms.frmOutputDiagnostics)
        Ui(Sub() main.MenuOutputDiagnostics.PerformClick())
        Try
            Ui(Sub() main.MenuStopEngine.PerformClick())
            Assert.True(WaitFor(Function() f.coilButton(1).Enabled))
            Ui(Sub() f.coilButton(1).PerformClick())
            ' WaitFor is given 15 here instead of its default, leaving more room for the disable
            ' button to become enabled after the Fire click.
            Assert.True(WaitFor(Function() f.disableCoilButton(0).Enabled, 15))
            Ui(Sub() f.disableCoilButton(0).PerformClick())
            ' The Fire click above requested coil 2, yet after Disable the requested coil must
            ' read 0.
            Assert.Equal(0, Ui(Function() CInt(diagnosticFireCoil)))
            Ui(Sub() f.disableCoilButton(0).PerformClick()) ' the coil fires again
        Finally
            Ui(Sub() f.Close())
        End Try
    End Sub

    <Fact>
    Public Sub InputDiagnosticsShowsTheUnitsInputs()
        Ui(Sub() main.MenuInputDiagnostics.PerformClick())
        Try
            ' Single() fails on zero or several grids, so the form must hold exactly one status
            ' grid.
            Dim grid As statusGrid = Ui(Function() Forms.frmInputDiagnostics.Controls.OfType(Of statusGrid).Single())
            ' Single() also requires exactly one row captioned "Battery". Column 3 holds its
            ' reading with the unit, e.g. "13.8 (V)".
            Dim battery As String = Ui(Function() grid.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells(0).Value) = "Battery").Cells(3).Value.ToString())
            Assert.EndsWith(" (V)", battery)
            ' Stripping the unit leaves "13.8", which CSng turns into 13.8 for the 12 to 15 range
            ' check.
            Assert.InRange(CSng(battery.Replace(" (V)", "")), 12.0F, 15.0F)
        Finally
            Ui(Sub() Forms.frmInputDiagnostics.Close())
        End Try
    End Sub

    <Fact>
    Public Sub CrankCamCapturesFromTheUnitAndZoomsToTheCursors()
        Dim f As frmTriggerDiagnostics = Ui(Function() Forms.frmTriggerDiagnostics)
        Ui(Sub() main.MenuTriggerDiagnostics.PerformClick())
        Try
            Ui(Sub() f.menuGetQuick.PerformClick())
            Dim g As graphType = Ui(Function() Graph())
            ' After a quick capture the view spans the whole trace, so indexMax is the last index
            ' of xData's first dimension.
            Assert.Equal(UBound(g.xData, 1), g.indexMax)
            Assert.InRange(g.yRaw(g.cursorAIndex, 23), 700, 5300)
            ' In the VB Like pattern * matches any text, so any interval value between the prefix
            ' and "(ms)" passes.
            Assert.Contains(Ui(Function() f.Controls.OfType(Of Label).Select(Function(l) l.Text).ToList()), Function(t) t Like "Interval A->B: *(ms)")

            Ui(Sub() f.menuZoomIn.PerformClick())
            ' Graph is read again because the zoom replaces the index range.
            g = Ui(Function() Graph())
            Assert.InRange(g.indexMin, 0, g.cursorAIndex - 1)
            ' The zoom must show both cursors and reach past B by at most a tenth of the A–B span.
            ' With A = 100 and B = 200, indexMin must lie in 0..99 and indexMax in 201..210.
            Assert.InRange(g.indexMax, g.cursorBIndex + 1, (g.cursorBIndex - g.cursorAIndex) * 1.1 + g.cursorAIndex)
        Finally
            Ui(Sub() f.Close())
        End Try
        Assert.Empty(Messages)
    End Sub

    ''' <summary>A second click on an auto trigger menu item clears its check mark and disarms the trigger.</summary>
    <Fact>
    Public Sub CrankCamAutoTriggerClickedAgainDisarms()
        Dim f As frmTriggerDiagnostics = Ui(Function() Forms.frmTriggerDiagnostics)
        Ui(Sub() main.MenuTriggerDiagnostics.PerformClick())
        Try
            ' One call, so the main timer cannot fire the armed trigger between the clicks.
            Dim seen As Object() = Ui(Function() {f.menuAutoTrigger, f.menuAutoTrigger, f.menuAutoTriggerError, f.menuAutoTriggerError}.SelectMany(
                Function(item)
                    item.PerformClick()
                    ' Each click records the check mark and armed type, and SelectMany flattens
                    ' the four pairs into eight values.
                    Return New Object() {item.Checked, CInt(f.armedType)}
                End Function).ToArray())
            ' The plain auto trigger arms as 1 and the error trigger as 2; each second click
            ' returns to 0 and clears the check.
            Assert.Equal(New Object() {True, 1, False, 0, True, 2, False, 0}, seen)
        Finally
            Ui(Sub() f.Close())
        End Try
    End Sub

    <Fact>
    Public Sub CrankCamCaptureIsSavedReadBackAndExtracted()
        Dim f As frmTriggerDiagnostics = Ui(Function() Forms.frmTriggerDiagnostics)
        ' Both folder settings are kept so the Finally block can restore them after the save and
        ' extract jobs.
        Dim dirs() As String = Ui(Function() {directoryForPeDiag, directoryForCsv})
        Dim peDiag As String = IO.Path.Combine(temp, "capture.peDiag")
        ' Every form raised from here on is treated as a file dialog, since this test opens no
        ' modal form of its own type.
        OnDialog = AddressOf AnswerFileDialog
        Ui(Sub() main.MenuTriggerDiagnostics.PerformClick())
        Try
            Ui(Sub() f.menuGetQuick.PerformClick())
            fileAnswer = IO.Path.Combine(temp, "first.csv")
            Ui(Sub() f.menuExtract.PerformClick())
            fileAnswer = peDiag
            Ui(Sub() f.menuSaveData.PerformClick())
            ' A new capture replaces the trace; reading the file brings the saved one back.
            Ui(Sub() f.menuGetQuick.PerformClick())
            ' fileAnswer still holds peDiag, so the open dialog loads the file just saved.
            Ui(Sub() f.menuReadData.PerformClick())
            fileAnswer = IO.Path.Combine(temp, "read.csv")
            Ui(Sub() f.menuExtract.PerformClick())

            ' Saving reports only the file name, not its folder. Reading raises no message, so
            ' just the two extracts and the save appear.
            Assert.Equal({"Done!", "Data saved to: " & vbNewLine & "capture.peDiag", "Done!"}, Messages.ToArray())
            Dim first() As String = IO.File.ReadAllLines(IO.Path.Combine(temp, "first.csv"))
            Assert.Equal("Time (sec),Trigger (crank),Sync (cam),RPM", first(0))
            ' One header line plus one line per yRaw row, counting from 0. If UBound is 999, there
            ' are 1000 data lines and 1001 lines in all.
            Assert.Equal(Ui(Function() UBound(Graph().yRaw, 1)) + 2, first.Length)
            ' read.csv matching first.csv shows the file brought back the first capture, not the
            ' second one taken in between.
            Assert.Equal(first, IO.File.ReadAllLines(IO.Path.Combine(temp, "read.csv")))
            ' The saved file must begin with these four fixed byte values.
            Assert.Equal({80, 69, 3, 26}, IO.File.ReadAllBytes(peDiag).Take(4).Select(Function(b) CInt(b)))
        Finally
            Ui(Sub()
                   f.Close()
                   directoryForPeDiag = dirs(0)
                   directoryForCsv = dirs(1)
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub CrankCamSaveBeforeAnyCaptureWritesTheFlatTraceAndTheTune()
        ' A new form that is never shown has no capture, so the save writes what the form holds
        ' from construction. It is disposed rather than closed because it was never opened.
        Dim f As frmTriggerDiagnostics = Ui(Function() New frmTriggerDiagnostics())
        Dim directory As String = Ui(Function() directoryForPeDiag)
        fileAnswer = IO.Path.Combine(temp, "empty.peDiag")
        OnDialog = AddressOf AnswerFileDialog
        Try
            Ui(Sub() f.menuSaveData.PerformClick())
            Assert.Equal({"Data saved to: " & vbNewLine & "empty.peDiag"}, Messages.ToArray())
            ' Even with no capture the file passes 40000 bytes.
            Assert.True(New IO.FileInfo(fileAnswer).Length > 40000)
        Finally
            Ui(Sub()
                   f.Dispose()
                   directoryForPeDiag = directory
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub SystemStatusResetsTheCountersAndTheUserHourMeter()
        Dim f As frmStatus = Ui(Function() Forms.frmStatus)
        Ui(Sub() main.MenuStatus.PerformClick())
        Try
            Dim grid As statusGrid = Ui(Function() f.Controls.OfType(Of statusGrid).Single())
            ' Reads column 8 of a row as a duration; e.g. "00:00:05" gives 5 seconds.
            Dim meter = Function(row As Integer) TimeSpan.Parse(Ui(Function() CStr(grid(8, row).Value)))
            ' The empty check comes first because TimeSpan.Parse throws on "". AndAlso skips the
            ' parse until the cell is filled, and reaching 3 s makes the later reset visible.
            Assert.True(WaitFor(Function() CStr(grid(8, 2).Value) <> "" AndAlso meter(2).TotalSeconds >= 3))
            Ui(Sub() f.Button1.PerformClick())
            Ui(Sub() f.Button4.PerformClick())
            ' Row 3's meter falls below 2 s while row 2 keeps its 3 s or more, so only the user
            ' meter is reset.
            Assert.True(WaitFor(Function() meter(3).TotalSeconds < 2))
            Assert.True(meter(2).TotalSeconds >= 3)
            ' DataGridView indexing is (column, row); these six cells must all read "OK".
            Assert.Equal({"OK", "OK", "OK", "OK", "OK", "OK"}, Ui(Function() {grid(3, 1), grid(3, 2), grid(3, 3), grid(3, 4), grid(3, 6), grid(8, 4)}.Select(Function(c) CStr(c.Value)).ToArray()))
        Finally
            Ui(Sub() f.Close())
        End Try
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub SystemInformationShowsTheMetersAndResetsTheUserHourMeter()
        Dim f As frmStatus1 = Ui(Function() Forms.frmStatus1)
        Ui(Sub() ClickShown(main.menuStatus1))
        Try
            Assert.True(Ui(Function() f.Visible))
            Dim grid As statusGrid = Ui(Function() f.Controls.OfType(Of statusGrid).Single())
            ' Row 1, column 1 shows the power-on count as plain text.
            Assert.True(WaitFor(Function() CStr(grid(1, 1).Value) = engineData.powerOnCounter.ToString))
            Ui(Sub() f.Button1.PerformClick())
            ' Button1 resets the meter in row 3 back toward zero.
            Assert.True(WaitFor(Function() TimeSpan.Parse(CStr(grid(1, 3).Value)).TotalSeconds < 2))
        Finally
            Ui(Sub() f.Close())
        End Try
    End Sub

    <Fact>
    Public Sub GetHelpOffersTheHelpRoutes()
        ' The Get Help form is the dialog T; each button's failure raises a message box, and the
        ' hook answers any other form as a file dialog.
        WithDialog(Of frmGetHelp)(Sub() main.menuGetHelp.PerformClick(),
                                  Sub(d)
                                      For Each caption In {"User Manual", "Wiring Diagram", "Help Topics"}
                                          Ui(Sub() d.Controls.OfType(Of Button).Single(Function(b) b.Text = caption).PerformClick())
                                      Next
                                  End Sub)
        ' Messages arrive in click order, one per button.
        Assert.Equal(3, Messages.Count)
        Assert.StartsWith("Can't load Help File!", Messages(0))
        Assert.StartsWith("Can't load Wiring Diagram!", Messages(1))
        Assert.StartsWith("Help File Not Found!", Messages(2))
    End Sub

    <Fact>
    Public Sub ManualsThatDoNotShipEndInTheProgramsMessage()
        Ui(Sub()
               ' All three clicks run in one UI call. Here the CHM item gives "Help File Not
               ' Found!", the same message as the Help Topics button.
               ClickShown(main.menuHelpManual)
               ClickShown(main.menuHelpChm)
               ClickShown(main.menuWireDiagram)
           End Sub)
        Assert.Equal(3, Messages.Count)
        Assert.StartsWith("Can't load Help File!", Messages(0))
        Assert.StartsWith("Help File Not Found!", Messages(1))
        Assert.StartsWith("Can't load Wiring Diagram!", Messages(2))
    End Sub

    <Fact>
    Public Sub PinoutListsTheInputAndOutputNames()
        Ui(Sub() main.menuPinout.PerformClick())
        Try
            Dim grid As DataGridView = Ui(Function() Forms.frmPinout.Controls.OfType(Of DataGridView).Single())
            ' Channel index 0 is listed as "Analog Input 1". The name is compared after Trim, so
            ' padding in nameString does not matter.
            Assert.Equal({"Analog Input 1", Trim(engineData.analogChannelName(0).nameString)},
                         Ui(Function() {CStr(grid(0, 0).Value), CStr(grid(1, 0).Value)}))
        Finally
            Ui(Sub() Forms.frmPinout.Close())
        End Try
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionsAndSerialNumber()
        Dim text As String = ""
        WithDialog(Of frmAboutBox)(Sub() main.AboutToolStripMenuItem.PerformClick(),
                                   Sub(d) text = Ui(Function() d.Controls.OfType(Of Label).Single().Text))
        Assert.Contains("Program Version: " & versionString, text)
        Assert.Contains("Firmware: " & Ui(Function() p1VersionString), text)
        Assert.Contains("Serial Number: " & Ui(Function() myMacAddressNoDashes), text)
    End Sub

    <Fact>
    Public Sub SystemDiagnosticsListsTheLink()
        Ui(Sub() main.menuSystemInfo.PerformClick())
        Try
            Dim box As TextBox = Ui(Function() Forms.frmSystem.Controls.OfType(Of TextBox).Single())
            ' The form's single button fills the text box that the asserts read.
            Ui(Sub() Forms.frmSystem.Controls.OfType(Of Button).Single().PerformClick())
            Assert.Contains("ECU Online: Yes", Ui(Function() box.Text))
            Assert.Contains("ECU IP Address: " & UnitAddress, Ui(Function() box.Text))
            Assert.Contains("Firmware P1: " & Ui(Function() p1VersionString), Ui(Function() box.Text))
        Finally
            Ui(Sub() Forms.frmSystem.Close())
        End Try
    End Sub

    ''' <summary>A firmware file as frmLoad reads it: a 100-byte header, then records.</summary>
    Private Shared Function FirmwareImage() As Byte()
        ' Starts with a 100-byte header: "PE " padded with spaces, into which the processor codes
        ' are written.
        Dim image As New List(Of Byte)(Text.Encoding.ASCII.GetBytes("PE ".PadRight(100)))
        image(31) = Asc("V") : image(32) = Asc("3")            ' processor 1 code
        image(70) = Asc("N") : image(71) = Asc("A")            ' no processor 2 code
        For Each address As Integer In {&H1000, &H1010}
            ' address, word count, word count again (all low byte first), then the words
            image.AddRange({CByte(address And 255), CByte(address >> 8), 8, 0, 8, 0})
            ' 8 words are 16 bytes, so the record at &H1000 ends where the one at &H1010 begins.
            image.AddRange(Enumerable.Range(0, 16).Select(Function(i) CByte(i)))
        Next
        ' New Byte(11) holds 12 zero bytes, bringing the image to 100 + 2 × 22 + 12 = 156 bytes.
        image.AddRange(New Byte(11) {})                        ' address 0 ends the file
        Return image.ToArray()
    End Function

    <Fact>
    Public Sub UpdateFirmwareFlashesAFileAndBrowseWithoutAChoiceStaysIdle()
        Dim peb As String = IO.Path.Combine(temp, "update.peb")
        IO.File.WriteAllBytes(peb, FirmwareImage())
        Dim before As String = Ui(Function() firmwareUpdateFileName)
        Try
            WithDialog(Of frmLoad)(Sub() main.UpdateFirmware.PerformClick(),
                                   Sub(d)
                                       ' Nothing makes the browse dialog press Cancel.
                                       fileAnswer = Nothing
                                       Ui(Sub() d.BrowseButton.PerformClick())
                                       ' & "" turns a Nothing file name into "", so the compare
                                       ' also holds when no update file was set before.
                                       Assert.Equal({before & "", ""}, Ui(Function() {d.FileTextBox.Text, d.TextBox1.Text}))
                                       Assert.True(Ui(Function() ecuOnline))

                                       ' Answers the "All tuning data will be erased!" question
                                       ' with Yes, so the flash goes ahead.
                                       Answers.Enqueue("Yes")
                                       Ui(Sub()
                                              d.FileTextBox.Text = peb
                                              d.Button1.PerformClick()
                                          End Sub)
                                       ' Empty log lines are dropped before joining with "|", so
                                       ' only the progress steps are compared.
                                       Assert.Equal("Updating ECU Code|ECU Mode|Wait|.....................|Find Ecu|BootLoad Mode|Flash Erased|Write Flash Setup|.|Upload Success!",
                                                    String.Join("|", Ui(Function() d.TextBox1.Lines).Where(Function(l) l <> "")))
                                   End Sub)
            ' Flashing leaves the unit offline.
            Assert.False(Ui(Function() ecuOnline))
            Assert.StartsWith("All tuning data will be erased!", Messages.Single())
        Finally
            Ui(Sub() firmwareUpdateFileName = before)
            ' Runs in Finally so later tests find the unit again even after a failed assertion.
            QuickFind()
        End Try
    End Sub

    ''' <summary>Answering No to "Proceed with Update?" keeps unsaved changes marked, so a save is still offered later.</summary>
    <Fact>
    Public Sub UpdateFirmwareAnsweredNoKeepsTheChangesUnsaved()
        Dim peb As String = IO.Path.Combine(temp, "update.peb")
        IO.File.WriteAllBytes(peb, FirmwareImage())
        Dim before As String = Ui(Function() firmwareUpdateFileName)
        Dim changed As Boolean = Ui(Function() dataChangedFlag)
        Try
            ' Forced to True first, so a No that wrongly cleared it would show up.
            Ui(Sub() dataChangedFlag = True)
            Answers.Enqueue("No")
            WithDialog(Of frmLoad)(Sub() main.UpdateFirmware.PerformClick(),
                                   Sub(d) Ui(Sub()
                                                 d.FileTextBox.Text = peb
                                                 d.Button1.PerformClick()
                                             End Sub))
            Assert.StartsWith("All tuning data will be erased!", Messages.Single())
            Assert.True(Ui(Function() dataChangedFlag))
        Finally
            Ui(Sub()
                   firmwareUpdateFileName = before
                   dataChangedFlag = changed
               End Sub)
        End Try
    End Sub

    ''' <summary>Help > ECU Diagnostics/Reset: presses one button, returns the line it shows.</summary>
    Private Function ResetButton(pick As Func(Of frmReset, Button), ParamArray answers() As String) As String
        Dim shown As String = ""
        For Each a In answers
            ' Answers are queued before the dialog opens, so they are waiting when the job asks
            ' its question.
            Program.Answers.Enqueue(a)
        Next
        WithDialog(Of frmReset)(Sub() main.ResetEepromMenu.PerformClick(),
                                Sub(d)
                                    Ui(Sub()
                                           ' Some of the form's buttons are hidden, and
                                           ' Button.PerformClick does nothing on a hidden button,
                                           ' so the button is shown first.
                                           pick(d).Visible = True
                                           pick(d).PerformClick()
                                       End Sub)
                                    ' Read while the dialog is still open, before WithDialog
                                    ' closes it.
                                    shown = Ui(Function() d.dumpLabel.Text)
                                End Sub)
        Return shown
    End Function

    <Fact>
    Public Sub ResetEepromPutsTheUnitBackToFactorySettings()
        Dim factory As UShort = Ui(Function() engineData.primaryRevLimitRpm)
        Ui(Sub()
               ' Moves the limit 500 above its starting value and writes it to the unit, so the
               ' reset has something to undo. CUShort throws if the sum exceeds 65535.
               engineData.primaryRevLimitRpm = CUShort(factory + 500)
               frmEthernet.WriteSetupBlock()
           End Sub)
        Try
            Assert.Equal("Reset eeprom done!", ResetButton(Function(d) d.Button1, "Yes"))
            Assert.False(Ui(Function() ecuOnline))
        Finally
            QuickFind()
        End Try
        ' The value read at the start is taken as the factory value; e.g. starting at 7000, the
        ' unit holds 7500 until the reset brings back 7000.
        Assert.Equal(factory, Ui(Function() engineData.primaryRevLimitRpm))
    End Sub

    <Fact>
    Public Sub ResetInputsOutputsTurnsTheSwitchInputsOff()
        Ui(Sub()
               ' A non-off input type is written to the unit so the reset can be seen turning it
               ' off.
               engineData.digitalInputType(0) = 1
               frmEthernet.WriteDigitalArrays()
           End Sub)
        Assert.Equal("Digital Inputs, Digital Outputs and Analog Inputs Reset!", ResetButton(Function(d) d.Button2, "Yes"))
        QuickFind()
        ' Checked after QuickFind, once the unit is found again.
        Assert.Equal(DIGITAL_INPUT_TYPE_OFF, Ui(Function() engineData.digitalInputType(0)))
    End Sub

    <Fact>
    Public Sub DumpDataAcquisitionWritesEveryPageToItsTextFile()
        ' Plain concatenation, so iniDirectory must end with a separator.
        Dim dump As String = Ui(Function() iniDirectory) & "dataAcqDump.txt"
        Try
            ' No answers are queued for this job.
            Assert.Equal("Data Acquisition Dump - Done!" & vbCrLf & "File: " & dump, ResetButton(Function(d) d.Button3))
            Dim lines() As String = IO.File.ReadAllLines(dump)
            ' 32768 page lines, numbered 0 to 32767, follow nine other lines.
            Assert.Equal(8 + 1 + 32768, lines.Length)
            Assert.StartsWith(" 32767", lines.Last())
            ' Timer1 is enabled once the dump has returned.
            Assert.True(Ui(Function() main.Timer1.Enabled))
        Finally
            IO.File.Delete(dump)
        End Try
    End Sub

    <Fact>
    Public Sub RebootFromTheResetWindowRestartsTheUnit()
        Dim powerOns As Integer = Ui(Function() engineData.powerOnCounter)
        ' Rebooting leaves dumpLabel empty.
        Assert.Equal("", ResetButton(Function(d) d.Button4))
        Assert.False(Ui(Function() ecuOnline))
        QuickFind()
        ' Exactly one power-up is counted after the reboot.
        Assert.True(WaitFor(Function() engineData.powerOnCounter = powerOns + 1))
    End Sub

    <Fact>
    Public Sub FormatDataAcquisitionErasesTheLogAfterAsking()
        Assert.Equal("Please Open the Data Acquisition Window and wait for format", ResetButton(Function(d) d.Button5, "Yes"))
        ' The only message is the question that the queued Yes answered.
        Assert.Equal({"Are you sure you want to format? All data will be erased."}, Messages.ToArray())
        Assert.True(Ui(Function() frmEthernet.ReadDataAcqDirectory()))
        ' After the format the first directory entry reads 0.
        Assert.Equal(0, Ui(Function() dataAcquisitionDirectory(0)))
    End Sub

    <Fact>
    Public Sub ResetFramClearsThePowerOnCount()
        ' No answer is queued; the job's result arrives as a message.
        ResetButton(Function(d) d.Button6)
        Assert.Equal({"OK - Please cycle the power"}, Messages.ToArray())
        ' WaitFor is used because the count only drops to 0 once it is read back later.
        Assert.True(WaitFor(Function() engineData.powerOnCounter = 0))
    End Sub

    <Fact>
    Public Sub SpecialDiagnosticsShowsTheUnitsStorageReport()
        Ui(Sub() ClickShown(main.menuSpecialDiagnostics))
        ' The whole storage report arrives as a single message.
        Assert.StartsWith("sfm: manuf 20", Messages.Single())
        Assert.Contains("Mac: 02:00:00:EC:00:02", Messages.Single())
    End Sub

    <Fact>
    Public Sub ReBootEcuRestartsTheUnitAndFindsItAgain()
        Dim powerOns As Integer = Ui(Function() engineData.powerOnCounter)
        ' Yes answers the reboot question.
        Answers.Enqueue("Yes")
        Ui(Sub() main.menuReBoot.PerformClick())
        Assert.Equal({"ReBoot ECU? data not saved will be lost!", "Search for ECU?", "ECU Found!" & vbNewLine & "IP Address " & UnitAddress & vbNewLine}, Messages.ToArray())
        ' Unlike the reset-window reboot, this menu job finds the unit again itself, so no
        ' QuickFind is needed.
        Assert.True(Ui(Function() ecuOnline))
        Assert.True(WaitFor(Function() engineData.powerOnCounter = powerOns + 1))
    End Sub

    <Fact>
    Public Sub EthernetSetupTestsTheLink()
        Ui(Sub() ClickShown(main.menuEthernetSetup))
        Try
            Ui(Sub() Forms.frmEthernetSetup.Controls.OfType(Of Button).Single(Function(b) b.Text = "Test").PerformClick())
            ' The Test button raises exactly one message.
            Assert.Equal({"ECU found."}, Messages.ToArray())
            Assert.True(Ui(Function() ecuOnline))
        Finally
            Ui(Sub() Forms.frmEthernetSetup.Close())
        End Try
    End Sub

    <Fact>
    Public Sub TestOpensThePasswordDialogInSetModeAndCancels()
        WithDialog(Of frmPassword2)(Sub() ClickShown(main.menuTest),
                                    Sub(d)
                                        Assert.Equal("Password Protect ECU", Ui(Function() d.Text))
                                        ' Cancel closes the dialog itself, so WithDialog's Finally
                                        ' finds it hidden and skips Close.
                                        Ui(Sub() d.CancelButton.PerformClick())
                                        Assert.True(WaitFor(Function() Not d.Visible))
                                    End Sub)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub DebugTracesTheLinkAndClears()
        Ui(Sub() ClickShown(main.menuDebug))
        Dim f As frmDebug = Ui(Function() Forms.frmDebug)
        Try
            ' Produces link traffic for the debug window to trace.
            Ui(Sub() frmEthernet.ResetEventCounters(1))
            Dim trace() As String = Ui(Function() f.TextBox1.Lines)
            Assert.Equal("Debug Start", trace(0))
            ' The trace must hold this exact line of bytes.
            Assert.Contains(" 50  45  30  7C  00  01  01 ", trace)
            Ui(Sub() f.Button1.PerformClick())
            Assert.Equal("", Ui(Function() f.TextBox1.Text))
        Finally
            Ui(Sub() f.Close())
        End Try
    End Sub

    <Fact>
    Public Sub ResetStartupScreensShowsTheSplashAgain()
        Ui(Sub()
               ' Both flags are cleared first, so reading True afterwards shows the menu set them.
               displaySplashScreenFlag = False
               displayOfflineScreenFlag = False
               main.menuResetStartup.PerformClick()
           End Sub)
        Assert.True(Ui(Function() displaySplashScreenFlag And displayOfflineScreenFlag))
    End Sub

    <Fact>
    Public Sub PeViewerNotInstalledEndsInTheProgramsMessage()
        Ui(Sub() ClickShown(main.menuViewer))
        ' Exactly one message is raised, and it must not be the "already running" one.
        Assert.NotEqual("peViewer is already running!", Messages.Single())
    End Sub
End Class
