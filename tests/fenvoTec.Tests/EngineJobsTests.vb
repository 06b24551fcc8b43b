''' <summary>
''' The Engine menu jobs, run through the program's own handlers against the ECU stand-in. Each
''' change is checked on the screen and read back from the unit with Engine > Quick Find ECU.
''' </summary>
<Collection("Program")>
Public Class EngineJobsTests
    Public Sub New()
        Program.Start()
    End Sub

    ''' <summary>The user selects the cells (column, row), types text into the first and ends the edit.</summary>
    Private Shared Sub EditCells(grid As DataGridView, text As String, ParamArray cells() As Point)
        ' The first cell becomes the current cell so that BeginEdit opens the editor on it. The
        ' rest are then added to the selection, so the program's end-of-edit handling sees every
        ' listed cell as selected and can apply the text to all of them.
        grid.CurrentCell = grid(cells(0).X, cells(0).Y)
        For Each c As Point In cells
            grid(c.X, c.Y).Selected = True
        Next
        ' Passing True selects the editor's existing text, and EditingControl is only non-null
        ' once BeginEdit has opened an editor. EndEdit then commits, which fires the grid's own
        ' validation and end-edit handling.
        grid.BeginEdit(True)
        grid.EditingControl.Text = text
        grid.EndEdit()
    End Sub

    <Fact>
    Public Sub FindEcuGoesOnlineLoadsTheDataAndRestoresTheWindows()
        ' This is the value the unit holds, kept so the reload can be told apart from the PC copy
        ' that is spoilt next.
        Dim unitRpm As UShort = Ui(Function() engineData.primaryRevLimitRpm)
        Ui(Sub()
               ' Setting 1234 in the PC copy means only a real reload can restore the unit's
               ' value. Hiding setup while marking window slot 4 open lets the test see Find ECU
               ' bring that window back.
               engineData.primaryRevLimitRpm = 1234
               Forms.frmSetup.Visible = False
               saveWindow(4).open = True
           End Sub)
        ' Messages gathers the program's message boxes, and each assertion checks the whole list,
        ' so it must start empty.
        Messages.Clear()
        Ui(Sub() main.MenuFindEcu.PerformClick())
        Try
            Assert.Equal({"ECU Found!" & vbNewLine & "IP Address " & UnitAddress & vbNewLine}, Messages.ToArray())
            Assert.True(Ui(Function() ecuOnline))
            Assert.Contains("Online", Ui(Function() main.StatusBarLabel1.Text))
            ' The value must no longer be 1234, which shows Find ECU read the data back from the
            ' unit.
            Assert.Equal(unitRpm, Ui(Function() engineData.primaryRevLimitRpm))
            Assert.True(Ui(Function() Forms.frmSetup.Visible))
        Finally
            ' The restored setup window is closed in Finally, so later tests start without it
            ' open.
            Ui(Sub() Forms.frmSetup.Close())
        End Try
    End Sub

    <Fact>
    Public Sub QuickFindAndFindEcuWithTheUnitStoppedSayNotFoundAndGoOffline()
        Messages.Clear()
        Try
            Ui(Sub()
                   StopStandIn()
                   main.menuFindEcuQuick.PerformClick()
               End Sub)
            Assert.Equal({"ECU not Found!"}, Messages.ToArray())
            Assert.False(Ui(Function() ecuOnline))
            Assert.Contains("Offline", Ui(Function() main.StatusBarLabel1.Text))
            Messages.Clear()
            ' The full Find ECU first asks to search, which Quick Find does not.
            Ui(Sub() main.MenuFindEcu.PerformClick())
            ' Over loopback the unit's absence can also show as a refused send first.
            Assert.Equal("Search for ECU?", Messages.First())
            Assert.Equal("ECU not Found!", Messages.Last())
            Assert.Contains("Offline", Ui(Function() main.StatusBarLabel1.Text))
        Finally
            Ui(Sub()
                   StartStandIn()
                   main.MenuFindEcu.PerformClick()
               End Sub)
        End Try
        Assert.True(Ui(Function() ecuOnline))
        ' The status text is polled rather than read once, because it can update after the click
        ' returns.
        Assert.True(WaitFor(Function() main.StatusBarLabel1.Text.Contains("Online")))
    End Sub

    <Fact>
    Public Sub StopEngineStallsTheEngine()
        Assert.True(WaitFor(Function() realTimeData.rpm.cal > 0))
        Ui(Sub() main.MenuStopEngine.PerformClick())
        ' The RPM must reach zero within the shorter limit and then rise again within the longer
        ' one, so the stall is brief and later tests find the engine running.
        Assert.True(WaitFor(Function() realTimeData.rpm.cal = 0, 3))
        Assert.True(WaitFor(Function() realTimeData.rpm.cal > 0, 10))
    End Sub

    <Fact>
    Public Sub CanBusSpeedIsWrittenAndTheCanWindowRestoredWithIt()
        Try
            Ui(Sub()
                   ' Index 3 on the main combo and "500 kbit/sec" in the window are expected to
                   ' match after Quick Find. Marking the CAN window's slot open makes Quick Find
                   ' reopen that window.
                   main.canBusCombo.SelectedIndex = 3
                   saveWindow(frmCanBusWindowNumber).open = True
               End Sub)
            QuickFind()
            ' The CAN window holds exactly one MyComboBox, and Single enforces that.
            Dim rate As MyComboBox = Ui(Function() All(Of MyComboBox)(Forms.frmCanBus).Single())
            Assert.True(Ui(Function() Forms.frmCanBus.Visible))
            Assert.Equal("500 kbit/sec", Ui(Function() rate.Text))
            Assert.Equal("500 kbit/sec", Ui(Function() main.canBusCombo.Text))

            ' The rate is changed in the window this time. Reading back 2 and seeing "250
            ' kbit/sec" on the main combo shows both combos use the same index order.
            Ui(Sub() rate.SelectedIndex = 2)
            QuickFind()
            Assert.Equal(2, Ui(Function() engineData.canBusRate))
            Assert.Equal("250 kbit/sec", Ui(Function() main.canBusCombo.Text))
        Finally
            Ui(Sub()
                   ' Closing the window must also clear its saved-open flag, which is asserted
                   ' after the Finally.
                   Forms.frmCanBus.Close()
                   main.canBusCombo.SelectedIndex = 0
               End Sub)
        End Try
        Assert.False(Ui(Function() saveWindow(frmCanBusWindowNumber).open Or Forms.frmCanBus.Visible))
    End Sub

    <Fact>
    Public Sub SetupEngineChangesOnEveryTabAreWrittenAndReadBack()
        Ui(Sub() main.MenuSetup.PerformClick())
        Dim f As frmSetup = Ui(Function() Forms.frmSetup)
        ' Controls are found by caption or position, not by name. The trailing spaces in "Starting
        ' " and "Cylinder " are part of the captions, and "tooth 1" is the first text box in the
        ' TDC frame.
        Dim starting As CheckBox = Ui(Function() All(Of CheckBox)(f.EnableTab).Single(Function(c) c.Text = "Starting "))
        Dim cylinder As CheckBox = Ui(Function() All(Of CheckBox)(f.EnableTab).Single(Function(c) c.Text = "Cylinder "))
        Dim tooth1 As MyTextBox = Ui(Function() All(Of MyTextBox)(f.tdcFrame).First())
        Dim revFrame As MyFrameBox = Ui(Function() All(Of MyFrameBox)(f.RevLimitTab).Single(Function(c) c.Text.StartsWith("Primary")))
        Dim revRpm As MyTextBox = Ui(Function() All(Of MyTextBox)(revFrame).First())
        Dim revEnable As CheckBox = Ui(Function() All(Of CheckBox)(revFrame).Single())
        ' The old texts are kept so Finally can type them back through the same handlers, which
        ' also writes them to the unit.
        Dim old() As String = Ui(Function() {f.syncToothText.Text, f.IgnRangeTextMax.Text, tooth1.Text, revRpm.Text})
        Try
            Ui(Sub()
                   ' Every change goes through a control, so the form's own handlers are what
                   ' write it to the unit.
                   f.TriggerFilterCombo.SelectedIndex = 2
                   TypeInto(f.syncToothText, "2")
                   TypeInto(f.IgnRangeTextMax, "60")
                   starting.Checked = True
                   cylinder.Checked = True
                   TypeInto(tooth1, "16")
                   TypeInto(revRpm, "7000")
                   revEnable.Checked = True
               End Sub)
            Ui(Sub()
                   ' The PC copy is spoilt, so what follows can only come from the unit.
                   engineData.triggerFilterType = 0 : engineData.syncTooth = 0 : engineData.ignitionAngleMax = 0
                   engineData.ignitionCompStartingEnable = 0 : engineData.cylinderCompIgnitionEnable = 0 : engineData.cylinderTooth(0) = 0
                   engineData.primaryRevLimitRpm = 0 : engineData.primaryRevLimitEnable = 0
               End Sub)
            ' Quick Find reloads everything from the unit over the spoilt PC copy.
            QuickFind()
            Ui(Sub()
                   Assert.Equal(2, engineData.triggerFilterType)
                   Assert.Equal(2, engineData.syncTooth)
                   ' The maximum angle is stored in ECU units and converted back to 60 degrees for
                   ' the check.
                   Assert.Equal(60, EcuUnitsToAngle(engineData.ignitionAngleMax))
                   Assert.Equal(1, engineData.ignitionCompStartingEnable)
                   Assert.Equal(1, engineData.cylinderCompIgnitionEnable)
                   Assert.Equal(16, engineData.cylinderTooth(0))
                   Assert.Equal(7000, engineData.primaryRevLimitRpm)
                   Assert.Equal(1, engineData.primaryRevLimitEnable)
                   ' The screen must show the reloaded values too, with trigger filter index 2
                   ' shown as "level 2".
                   Assert.Equal({"level 2", "2", "60", "16", "7000"}, {f.TriggerFilterCombo.Text, f.syncToothText.Text, f.IgnRangeTextMax.Text, tooth1.Text, revRpm.Text})
                   Assert.True(starting.Checked And cylinder.Checked And revEnable.Checked)
               End Sub)
        Finally
            Ui(Sub()
                   ' Restoring through the controls in Finally undoes the changes both on screen
                   ' and in the unit.
                   f.TriggerFilterCombo.SelectedIndex = 0
                   TypeInto(f.syncToothText, old(0))
                   TypeInto(f.IgnRangeTextMax, old(1))
                   starting.Checked = False
                   cylinder.Checked = False
                   TypeInto(tooth1, old(2))
                   TypeInto(revRpm, old(3))
                   revEnable.Checked = False
                   f.Close()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub DefineCylinderPairingWritesThePairs()
        Ui(Sub() main.MenuSetup.PerformClick())
        Dim f As frmSetup = Ui(Function() Forms.frmSetup)
        ' The ignition type and a clone of the pairing bytes are kept so that Finally can put them
        ' back.
        Dim oldType As Integer = Ui(Function() f.IgnitionTypeCombo.SelectedIndex)
        Dim oldPairs() As Byte = Ui(Function() CType(engineData.cylinderOrder.Clone(), Byte()))
        Try
            Ui(Sub()
                   f.SetupTabControl.SelectedTab = f.tdcTab
                   ' Wasted spark is selected on the TDC tab before the "Define Cylinder Pairing"
                   ' button is pressed.
                   f.IgnitionTypeCombo.SelectedIndex = IGNITION_SYSTEM_TYPE_WASTED_SPARK
               End Sub)
            ' OpenDialog runs the click and returns the modal pairing form once it is shown.
            Dim pairing As frmCylinderPairing = OpenDialog(Of frmCylinderPairing)(
                Sub() All(Of Button)(f.tdcFrame).Single(Function(b) b.Text = "Define Cylinder Pairing").PerformClick())
            Ui(Sub()
                   ' Pairing #1 is the top row of boxes: cylinders 1 and 4.
                   Dim row1 = pairing.Controls.OfType(Of CheckBox).Where(Function(c) c.Visible).GroupBy(Function(c) c.Top).OrderBy(Function(g) g.Key).First().OrderBy(Function(c) c.Left).ToList()
                   row1(0).Checked = True
                   row1(3).Checked = True
                   ' Closing the dialog is what writes the pairing. WaitDialogClosed then lets the
                   ' modal loop end before the data is touched.
                   pairing.Close()
               End Sub)
            WaitDialogClosed()
            ' Zeroing the PC byte means the 9 can only come from the unit.
            Ui(Sub() engineData.cylinderOrder(0) = 0)
            QuickFind()
            ' 9 is 1 + 8, that is bits 0 and 3, matching the first and fourth boxes that were
            ' ticked.
            Assert.Equal(9, Ui(Function() engineData.cylinderOrder(0)))
        Finally
            Ui(Sub()
                   ' Only the PC copy of the pairing is restored here. The ignition type goes back
                   ' through its combo.
                   oldPairs.CopyTo(engineData.cylinderOrder, 0)
                   f.IgnitionTypeCombo.SelectedIndex = oldType
                   f.Close()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub CoilChargeConfigureOpensTheChargeTimeWindow()
        Ui(Sub()
               main.MenuSetup.PerformClick()
               Forms.frmSetup.SetupTabControl.SelectedTab = Forms.frmSetup.IgnitionTab
               Forms.frmSetup.ChargeTimeButton.PerformClick()
           End Sub)
        Try
            ' Opening the charge-time window from setup must both show it and mark its
            ' saved-window slot open.
            Assert.True(Ui(Function() Forms.frmChargeTime.Visible And saveWindow(frmChargeTimeWindowNumber).open))
        Finally
            Ui(Sub()
                   Forms.frmChargeTime.Close()
                   Forms.frmSetup.Close()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub ChargeTimeTableAxesInterpolateAndAutoFillAreWritten()
        Ui(Sub() main.menuChargeTime.PerformClick())
        Dim f As frmChargeTime = Ui(Function() Forms.frmChargeTime)
        Dim grids As List(Of MyOtherDataGridView) = Ui(Function() All(Of MyOtherDataGridView)(f))
        ' The three grids are told apart by shape: the volt axis has one column, the RPM axis one
        ' row, and the table is 5 by 5.
        Dim volts As MyOtherDataGridView = grids.Single(Function(g) g.ColumnCount = 1)
        Dim rpm As MyOtherDataGridView = grids.Single(Function(g) g.RowCount = 1)
        Dim table As MyOtherDataGridView = grids.Single(Function(g) g.RowCount = 5 And g.ColumnCount = 5)
        ' Clones of the three arrays are kept for Finally, which writes them back to the unit
        ' directly.
        Dim old(,) As Byte = Ui(Function() CType(engineData.chargeTimeValueArray.Clone(), Byte(,)))
        Dim oldRpm() As UShort = Ui(Function() CType(engineData.chargeTimeRpmArray.Clone(), UShort()))
        Dim oldVolts() As UShort = Ui(Function() CType(engineData.chargeTimeVoltArray.Clone(), UShort()))
        Try
            Ui(Sub()
                   ' Two cells are selected and given "2.5", and both must show "2.50" afterwards.
                   EditCells(table, "2.5", New Point(0, 0), New Point(1, 0))
                   ' Row index 1 gets 1 at its first cell and 3 at its last, the end points for
                   ' the interpolation.
                   EditCells(table, "1", New Point(0, 1))
                   EditCells(table, "3", New Point(4, 1))
                   ' Interpolate Row across row 2 (index 1).
                   table.ClearSelection()
                   For col = 0 To 4
                       table(col, 1).Selected = True
                   Next
                   ' The grid never gets real focus in the test, so its focus handling is invoked
                   ' directly before the menu command acts.
                   CallProtected(table, "OnGotFocus", EventArgs.Empty)
                   ' Interpolating 1 to 3 over five cells gives 1, 1.5, 2, 2.5 and 3, as checked
                   ' below.
                   f.menuInterpR.PerformClick()
                   EditCells(rpm, "1500", New Point(1, 0))
                   ' Auto fill the volt axis from Max 15 down to Min 9.
                   Dim boxes = All(Of MyTextBox)(f)
                   TypeInto(boxes(0), "15")
                   TypeInto(boxes(1), "9")
                   All(Of Button)(f).Single(Function(b) b.Text = "Volt").PerformClick()
               End Sub)
            Ui(Sub()
                   ' ReDim without Preserve zeroes the whole PC table, and the two axis cells are
                   ' zeroed too.
                   ReDim engineData.chargeTimeValueArray(4, 4)
                   engineData.chargeTimeRpmArray(1) = 0
                   engineData.chargeTimeVoltArray(0) = 0
               End Sub)
            QuickFind()
            Ui(Sub()
                   ' Cells are shown with two decimals after the reload.
                   Assert.Equal({"2.50", "2.50", "1.00", "1.50", "2.00", "2.50", "3.00"},
                                {table(0, 0).Value, table(1, 0).Value, table(0, 1).Value, table(1, 1).Value, table(2, 1).Value, table(3, 1).Value, table(4, 1).Value})
                   ' One raw table cell is also checked, to show the bytes themselves came back
                   ' from the unit.
                   Assert.Equal(50, engineData.chargeTimeValueArray(0, 1))
                   Assert.Equal(1500, engineData.chargeTimeRpmArray(1))
                   ' Auto fill from 15 down to 9 in five steps gives 15, 13.5, 12, 10.5 and 9.
                   ' These are stored as 1500 to 900, so the second cell shows "13.5".
                   Assert.Equal({1500, 1350, 1200, 1050, 900}, engineData.chargeTimeVoltArray.Select(Function(v) CInt(v)).ToArray())
                   Assert.Equal("13.5", volts(0, 1).Value)
                   Assert.Equal("1500", rpm(1, 0).Value)
               End Sub)
        Finally
            Ui(Sub()
                   engineData.chargeTimeValueArray = old
                   engineData.chargeTimeRpmArray = oldRpm
                   engineData.chargeTimeVoltArray = oldVolts
                   ' The arrays were restored around the controls, so they are written to the unit
                   ' explicitly.
                   frmEthernet.WriteChargeTime()
                   f.Close()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub SetupSensorsAndThermistorCalibrationAreWrittenAndReadBack()
        Ui(Sub() main.MenuSetupSensors.PerformClick())
        Dim f As frmSensor = Ui(Function() Forms.frmSensor)
        ' Controls are picked by their position inside each frame, so the layout order matters.
        Dim tpsClosed As MyTextBox = Ui(Function() All(Of MyTextBox)(f.tpsFrame).First())
        Dim tempUnit As MyComboBox = Ui(Function() All(Of MyComboBox)(f.unitFrame)(1))
        Dim airCombos As List(Of MyComboBox) = Ui(Function() All(Of MyComboBox)(f.airFrame))
        Dim oilTempType As MyComboBox = Ui(Function() All(Of MyComboBox)(f.oilTempFrame)(1))
        Dim calibrate As Button = Ui(Function() All(Of Button)(f.airFrame).Single())
        Dim oldTps As String = Ui(Function() tpsClosed.Text)
        Try
            Ui(Sub()
                   TypeInto(tpsClosed, "0.4")
                   ' Unit index 1 is shown as degrees C, air channel 1 as "Temperature Sensor #1",
                   ' air type 0 as "User Defined" and oil type 2 as "GM #2", as checked after the
                   ' reload.
                   tempUnit.SelectedIndex = 1
                   airCombos(0).SelectedIndex = 1
                   airCombos(1).SelectedIndex = 0
                   oilTempType.SelectedIndex = 2
               End Sub)
            ' The calibrate button must be usable once the air sensor type is User Defined.
            Assert.True(Ui(Function() calibrate.Visible And calibrate.Enabled))
            Dim dialog As frmSensor1 = OpenDialog(Of frmSensor1)(Sub() calibrate.PerformClick())
            Ui(Sub()
                   Dim points = All(Of MyTextBox)(dialog)
                   ' The three resistance points end up in the first row of tempSensorResistance.
                   TypeInto(points(0), "10000")
                   TypeInto(points(1), "4000")
                   TypeInto(points(2), "400")
                   All(Of Button)(dialog).Single(Function(b) b.Text = "Calibrate").PerformClick()
               End Sub)
            WaitDialogClosed()
            ' The program can be used again.
            Assert.True(Ui(Function() calibrate.CanSelect))
            Ui(Sub()
                   ' Each field is set to a value different from the one expected, so only the
                   ' unit's copy can pass the checks.
                   engineData.tpsSensorMinVolts = 0 : engineData.systemTempType = 0
                   engineData.airTempSensorChannel = 0 : engineData.airTempSensorType = 1
                   engineData.tempSensorResistance(0, 0) = 0 : engineData.oilTempSensorType = 1
               End Sub)
            QuickFind()
            Ui(Sub()
                   Assert.Equal({"0.40", "Temperature - " & myDegChar & "C", "Temperature Sensor #1", "User Defined", "GM #2"},
                                {tpsClosed.Text, tempUnit.Text, airCombos(0).Text, airCombos(1).Text, oilTempType.Text})
                   Assert.Equal({10000US, 4000US, 400US}, {engineData.tempSensorResistance(0, 0), engineData.tempSensorResistance(0, 1), engineData.tempSensorResistance(0, 2)})
                   ' A visible label in the air frame must show the middle point, 4000 Ohms.
                   Assert.Contains(All(Of Label)(f.airFrame), Function(l) l.Visible And l.Text.EndsWith("~ 4000 Ohms"))
               End Sub)
        Finally
            Ui(Sub()
                   ' Finally puts the settings back in the reverse order of the changes, then
                   ' closes the form.
                   airCombos(1).SelectedIndex = 1
                   airCombos(0).SelectedIndex = 0
                   oilTempType.SelectedIndex = 1
                   tempUnit.SelectedIndex = 0
                   TypeInto(tpsClosed, oldTps)
                   f.Close()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub LambdaTypeWithAFixedCalibrationWritesThatCalibration()
        Ui(Sub() main.MenuSetupSensors.PerformClick())
        Dim f As frmSensor = Ui(Function() Forms.frmSensor)
        ' The two combos are taken from the frame whose caption starts with "Wideband": the first
        ' is the sensor, the second the type.
        Dim combos As List(Of MyComboBox) = Ui(Function() All(Of MyComboBox)(All(Of MyFrameBox)(f).Single(Function(c) c.Text.StartsWith("Wideband"))))
        Try
            Ui(Sub()
                   combos(0).SelectedIndex = 1                 ' Sensor #1
                   combos(1).SelectedIndex = 1                 ' PE Wideband, 0.68 to 1.36
                   engineData.lambda1Cal_0V = 0 : engineData.lambda1Cal_5V = 0
                   ' ReadOther alone is used to reload, so the fixed calibration must already be
                   ' in the unit's block that it reads.
                   frmEthernet.ReadOther()
               End Sub)
            ' Both sides are compared as Integer, so the converted volts and the stored values
            ' have the same type.
            Assert.Equal({CInt(VoltsToEcuUnits(0.68, 5)), CInt(VoltsToEcuUnits(1.36, 5))},
                         Ui(Function() {CInt(engineData.lambda1Cal_0V), CInt(engineData.lambda1Cal_5V)}))
        Finally
            Ui(Sub()
                   combos(1).SelectedIndex = 0
                   combos(0).SelectedIndex = 0
                   f.Close()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub SetupUserDataAndInputCalibrationAreWrittenAndReadBack()
        ' The item reports not visible, yet clicking it still has to open the form.
        Assert.False(Ui(Function() main.menuSetupUserSensors.Visible))
        Ui(Sub() main.menuSetupUserSensors.PerformClick())
        Dim f As frmSetupUserData = Ui(Function() Forms.frmSetupUserData)
        Assert.True(Ui(Function() f.Visible))
        ' The caption includes a trailing space.
        Dim input1 As MyFrameBox = Ui(Function() All(Of MyFrameBox)(f).Single(Function(b) b.Text = "Analog Input #1 "))
        Dim name1 As MyStringBox = Ui(Function() All(Of MyStringBox)(input1).Single())
        Dim filter1 As MyComboBox = Ui(Function() All(Of MyComboBox)(input1).Single())
        Dim oldName As String = Ui(Function() name1.Text)
        ' The byte range is widened to Short so all five values fit in one array. It is narrowed
        ' back with CByte in Finally.
        Dim oldCal() As Short = Ui(Function() {CShort(engineData.analogChannelCalRange(0)), engineData.analogChannelCalVoltage1(0), engineData.analogChannelCalValue1(0), engineData.analogChannelCalVoltage2(0), engineData.analogChannelCalValue2(0)})
        Try
            Ui(Sub()
                   TypeInto(name1, "Boost")
                   filter1.SelectedIndex = 2
               End Sub)
            Dim dialog As frmSetupUserData1 = OpenDialog(Of frmSetupUserData1)(Sub() All(Of Button)(input1).Single().PerformClick())
            Ui(Sub()
                   ' Range index 2 is shown as "0 to 16" after the reload.
                   All(Of MyComboBox)(dialog).Single().SelectedIndex = 2
                   Dim points = All(Of MyTextBox)(dialog)
                   ' The two points are 0.5 V for 2 and 4.5 V for 14.
                   TypeInto(points(0), "0.5")
                   TypeInto(points(1), "2")
                   TypeInto(points(2), "4.5")
                   TypeInto(points(3), "14")
                   All(Of Button)(dialog).Single(Function(b) b.Text = "Done").PerformClick()
               End Sub)
            WaitDialogClosed()
            Ui(Sub()
                   engineData.analogChannelFilter(0) = 0
                   engineData.analogChannelCalRange(0) = 0
                   engineData.analogChannelCalValue2(0) = 0
               End Sub)
            QuickFind()
            Ui(Sub()
                   Assert.Equal({"Boost", "0 to 16"}, {name1.Text, analogChannelRangeArray(engineData.analogChannelCalRange(0))})
                   Assert.Equal(2, engineData.analogChannelFilter(0))
                   ' The Single values are compared exactly, so the conversions must return
                   ' exactly what was typed.
                   Assert.Equal({0.5F, 2.0F, 4.5F, 14.0F}, {EcuUnitsToVolts(engineData.analogChannelCalVoltage1(0)), EcuUnitsToUserAnalog(engineData.analogChannelCalValue1(0), 2),
                                                         EcuUnitsToVolts(engineData.analogChannelCalVoltage2(0)), EcuUnitsToUserAnalog(engineData.analogChannelCalValue2(0), 2)})
               End Sub)
        Finally
            Ui(Sub()
                   TypeInto(name1, oldName)
                   filter1.SelectedIndex = 0
                   engineData.analogChannelCalRange(0) = CByte(oldCal(0))
                   engineData.analogChannelCalVoltage1(0) = oldCal(1)
                   engineData.analogChannelCalValue1(0) = oldCal(2)
                   engineData.analogChannelCalVoltage2(0) = oldCal(3)
                   engineData.analogChannelCalValue2(0) = oldCal(4)
                   ' The calibration was restored directly in engineData, so it is written back to
                   ' the unit here.
                   frmEthernet.WriteUserData()
                   f.Close()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub SetupDigitalNamesAreWrittenAndReadBack()
        Ui(Sub() main.menuDigitalNames.PerformClick())
        Dim f As frmDigitalNames = Ui(Function() Forms.frmDigitalNames)
        Dim boxes As List(Of MyStringBox) = Ui(Function() All(Of MyStringBox)(f))
        ' Box 0 maps to digital input 0, box 7 to output 0 and box 1 to input 1, as the assertions
        ' show.
        Dim old() As String = Ui(Function() {boxes(0).Text, boxes(7).Text})
        Try
            Messages.Clear()
            Ui(Sub()
                   TypeInto(boxes(0), "Clutch")
                   ' "Fan Relay1" has ten characters and is cut to eight, giving "Fan Rela".
                   TypeInto(boxes(7), "Fan Relay1")
                   ' A name of only spaces is refused with exactly one message, and the box keeps
                   ' its "DI #2" name.
                   TypeInto(boxes(1), "  ")
               End Sub)
            Assert.Equal("Please Enter at least 1 character!", Messages.Single())
            Ui(Sub()
                   engineData.digitalInputName(0).nameString = ""
                   engineData.digitalOutputName(0).nameString = ""
               End Sub)
            QuickFind()
            Ui(Sub()
                   ' Input names are stored padded on the left to eight characters: "Clutch" has
                   ' six, so it is stored as "  Clutch". The screen shows the names trimmed.
                   Assert.Equal({"  Clutch", "Fan Rela", "DI #2"}, {engineData.digitalInputName(0).nameString, engineData.digitalOutputName(0).nameString, Trim(engineData.digitalInputName(1).nameString)})
                   Assert.Equal({"Clutch", "Fan Rela", "DI #2"}, {boxes(0).Text, boxes(7).Text, boxes(1).Text})
               End Sub)
        Finally
            Ui(Sub()
                   TypeInto(boxes(0), old(0))
                   TypeInto(boxes(7), old(1))
                   f.Close()
               End Sub)
        End Try
    End Sub

    ''' <summary>Opens Engine > Setup Tables (modal) and returns its load and RPM grids.</summary>
    Private Shared Function OpenTables() As List(Of MyOtherDataGridView)
        ' The grids come back in control order: index 0 is the load axis, with type flag 0, and
        ' index 1 is the RPM axis, with type flag 3.
        Dim f As frmTables = OpenDialog(Of frmTables)(Sub() main.MenuSetupTables.PerformClick())
        Return Ui(Function() All(Of MyOtherDataGridView)(f))
    End Function

    Private Shared Sub CloseTables(button As String)
        ' The button is found by its caption, and the wait lets the modal loop finish before the
        ' test reads data.
        Ui(Sub() All(Of Button)(Forms.frmTables).Single(Function(b) b.Text = button).PerformClick())
        WaitDialogClosed()
    End Sub

    <Fact>
    Public Sub SetupTablesAppliesNewAxesAndResamplesOrLeavesThemAlone()
        Dim grids As List(Of MyOtherDataGridView) = OpenTables()
        Assert.Equal({0, 3}, grids.Select(Function(g) g.MyTypeFlag).ToArray())
        Assert.Equal("1300", Ui(Function() grids(1)(4, 0).Value))
        ' Axis cell 4 goes from 1300 to 1400 rpm.
        Ui(Sub() EditCells(grids(1), "1400", New Point(4, 0)))
        CloseTables("Apply the changes")
        Try
            Ui(Sub()
                   ' Both the axis value and one table cell are zeroed in the PC copy, so the
                   ' reload must supply them.
                   arrayData.rpmArray(4) = 0
                   arrayData.ignition.raw(4, 0) = 0
               End Sub)
            QuickFind()
            ' 1400 rpm lies between 1300 (13.5 deg) and 1625 (15.5 deg) of the old axis.
            Assert.Equal(1400, Ui(Function() arrayData.rpmArray(4)))
            ' 13.5 + (100 / 325) × 2 ≈ 14.1 degrees, stored as 68 where 1300 rpm gave 67. Rows 0
            ' and 25 both hold 68, so the whole column was resampled, not one cell.
            Assert.Equal({68, 68}, Ui(Function() {CInt(arrayData.ignition.raw(4, 0)), CInt(arrayData.ignition.raw(4, 25))}))

            grids = OpenTables()
            Assert.Equal("1400", Ui(Function() grids(1)(4, 0).Value))
            Ui(Sub() EditCells(grids(1), "1500", New Point(4, 0)))
            ' Without applying, the unit keeps 1400 and the angle 68.
            CloseTables("Do NOT apply the changes")
            QuickFind()
            Assert.Equal(1400, Ui(Function() arrayData.rpmArray(4)))
            Assert.Equal(68, Ui(Function() arrayData.ignition.raw(4, 0)))
        Finally
            grids = OpenTables()
            Assert.Equal("1400", Ui(Function() grids(1)(4, 0).Value))
            ' Applying 1300 again resamples the column back to 67 for the next test.
            Ui(Sub() EditCells(grids(1), "1300", New Point(4, 0)))
            CloseTables("Apply the changes")
        End Try
        Assert.Equal(67, Ui(Function() arrayData.ignition.raw(4, 0)))
    End Sub

    <Fact>
    Public Sub NonNumericOrOutOfOrderLoadBreakpointKeepsTheStoredValue()
        Dim grids As List(Of MyOtherDataGridView) = OpenTables()
        Try
            Messages.Clear()
            ' "-" is not a number. No message is shown and the cell reverts to the stored "20.0".
            Ui(Sub() EditCells(grids(0), "-", New Point(5, 0)))
            Assert.Empty(Messages)
            Assert.Equal("20.0", Ui(Function() grids(0)(5, 0).Value))
            ' 90 breaks the increasing order of the load axis, so one message is shown and the
            ' cell still reverts.
            Ui(Sub() EditCells(grids(0), "90", New Point(5, 0)))
            Assert.Equal({"Values must be increasing"}, Messages)
            Assert.Equal("20.0", Ui(Function() grids(0)(5, 0).Value))
        Finally
            CloseTables("Do NOT apply the changes")
        End Try
        ' With MAP as the load, the fallback is the stored pressure.
        Ui(Sub() engineData.loadType = LOAD_TYPE_MAP)
        grids = OpenTables()
        Try
            ' The value shown for MAP is kept, because the reverted cell must match it.
            Dim shown As Object = Ui(Function() grids(0)(5, 0).Value)
            Messages.Clear()
            Ui(Sub() EditCells(grids(0), "-", New Point(5, 0)))
            Assert.Empty(Messages)
            Assert.Equal(shown, Ui(Function() grids(0)(5, 0).Value))
        Finally
            CloseTables("Do NOT apply the changes")
            ' The load type is set back in Finally, so later tests see TPS again.
            Ui(Sub() engineData.loadType = LOAD_TYPE_TPS)
        End Try
    End Sub

    <Fact>
    Public Sub OutOfRangeRevLimitIsClampedToTheMaximum()
        Ui(Sub()
               main.MenuSetup.PerformClick()
               Forms.frmSetup.SetupTabControl.SelectedTab = Forms.frmSetup.RevLimitTab
           End Sub)
        Dim revRpm As MyTextBox = Ui(Function() All(Of MyTextBox)(All(Of MyFrameBox)(Forms.frmSetup.RevLimitTab).Single(Function(c) c.Text.StartsWith("Primary"))).First())
        Dim old As String = Ui(Function() revRpm.Text)
        Try
            ' 45000 is above the allowed range and is shown as 30000 as soon as it is typed.
            Ui(Sub() TypeInto(revRpm, "45000"))
            Assert.Equal("30000", Ui(Function() revRpm.Text))
            Ui(Sub() engineData.primaryRevLimitRpm = 0)
            QuickFind()
            ' The unit also holds 30000, so the clamped value is what gets written.
            Assert.Equal(30000, Ui(Function() engineData.primaryRevLimitRpm))
        Finally
            Ui(Sub()
                   TypeInto(revRpm, old)
                   Forms.frmSetup.Close()
               End Sub)
        End Try
    End Sub
End Class
