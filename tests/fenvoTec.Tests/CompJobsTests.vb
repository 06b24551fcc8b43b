Imports System.Reflection

''' <summary>
''' Tuning compensation, output and input windows, Info Light and Extra: each edit goes through the
''' window's own handler, is sent to the stand-in, and must come back the same after Engine >
''' Quick Find ECU. Every test puts the unit and the window back as it found them.
''' </summary>
<Collection("Program")>
Public Class CompJobsTests
    Public Sub New()
        Program.Start()
        ' The edits below are sent only while online; the search at start-up can miss the unit.
        If Not Ui(Function() ecuOnline) Then QuickFind()
    End Sub

    ''' <summary>A private control field of a window.</summary>
    Private Shared Function Field(Of T)(f As Object, name As String) As T
        ' Only non-public instance members declared on the window's own runtime type are searched;
        ' a private field inherited from a base class would not be found here.
        Const flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim fi As FieldInfo = f.GetType().GetField(name, flags)
        ' When no field has the name, the member is looked up as a property. If neither exists,
        ' GetProperty returns Nothing and the GetValue call throws NullReferenceException.
        If fi Is Nothing Then Return DirectCast(f.GetType().GetProperty(name, flags).GetValue(f), T) ' WithEvents
        ' DirectCast does no conversion: if the member holds a different type than T, this throws
        ' InvalidCastException instead of converting.
        Return DirectCast(fi.GetValue(f), T)
    End Function

    ''' <summary>Clicks a grid cell, types the text and presses the key (Enter or Escape).</summary>
    Private Shared Sub TypeCell(g As DataGridView, col As Integer, row As Integer, text As String, Optional key As Keys = Keys.Enter)
        ' The cell is made current and the sole selection before editing, so the grid's own commit
        ' code sees exactly this one cell as the edited one.
        g.CurrentCell = g(col, row)
        g.ClearSelection()
        g(col, row).Selected = True
        ' BeginEdit(True) selects the cell's existing text. EditingControl exists only while the
        ' cell is in edit mode, so it must be reached after this call; a cell that cannot enter
        ' edit mode leaves it Nothing.
        g.BeginEdit(True)
        g.EditingControl.Text = text
        ' The key goes to the grid's ProcessDialogKey rather than to the editing box, so Enter
        ' commits and Escape cancels through the grid's own handling.
        CallProtected(g, "ProcessDialogKey", key)
    End Sub

    ''' <summary>
    ''' Opens the window from its menu, makes the edits, closes it (a box left with the focus
    ''' would send again when the "ECU Found!" box takes it), overwrites the edited values in
    ''' memory, runs Quick Find ECU and opens the window again.
    ''' </summary>
    Private Shared Sub EditAndReadBack(menu As ToolStripItem, f As Form, edits As Action, clobber As Action)
        ' Each step is its own Ui call, so every step finishes before the next begins: the window
        ' opens, then takes the edits, then closes.
        Ui(Sub() menu.PerformClick())
        Ui(edits)
        Ui(Sub() f.Close())
        ' Zeroing the edited values in memory after the window has closed means the asserts can
        ' only pass if the values came back from the unit during the search, not from what the
        ' window left behind.
        Ui(clobber)
        QuickFind()
        ' Opening the window a second time makes it load the values just read back, so the caller
        ' can check the controls as well as engineData.
        Ui(Sub() menu.PerformClick())
    End Sub

    <Fact>
    Public Sub AirTempCompTableAxesAndEnableReadBack()
        ' The current comp 0 table and air enable are kept so the Finally block can send them back
        ' to the unit.
        Dim saved As compType = Nothing, enable As Byte
        Ui(Sub()
               saved = engineData.comp(0)
               saved.array = CType(saved.array.Clone(), Short(,))
               saved.loadArray = CType(saved.loadArray.Clone(), Short())
               saved.tempArray = CType(saved.tempArray.Clone(), Short())
               enable = engineData.ignitionCompAirEnable
               ' Setup Sensors: an air sensor input, without which the enable stays locked.
               engineData.airTempSensorChannel = 1
               ' Sent to the unit before the edits, so the Quick Find read-back returns the sensor
               ' channel the enable depends on, not the old one.
               frmEthernet.WriteSensorBlock()
           End Sub)
        ' The asserts after the second menu click read this same f, so they rely on the menu
        ' showing this one window object both times.
        Dim f As frmCompA = Ui(Function() main.frmCompArray(0))
        Try
            EditAndReadBack(main.menuAIcomp, f,
                Sub()
                    Field(Of CheckBox)(f, "compEnable").Checked = True
                    ' The DataGridView indexer takes column then row, while the table is indexed
                    ' row then column: cell (2, 1) here becomes comp(0).array(1, 2) in the
                    ' asserts.
                    TypeCell(Field(Of MyOtherDataGridView)(f, "grid"), 2, 1, "5.5")
                    TypeCell(Field(Of MyOtherDataGridView)(f, "loadGrid"), 0, 1, "65")
                    ' Text that is no number keeps the stored top breakpoint.
                    TypeCell(Field(Of MyOtherDataGridView)(f, "loadGrid"), 0, 0, "abc")
                    ' The temperature axis runs along a row, so column 3 of row 0 is tempArray(3);
                    ' the load axis runs down a column, so row 1 is loadArray(1).
                    TypeCell(Field(Of MyOtherDataGridView)(f, "tempGrid"), 3, 0, "90")
                End Sub,
                Sub()
                    ' Each value edited above is set to 0 here, including loadArray(0) that the
                    ' "abc" entry must have left alone, so the read-back must restore every one of
                    ' them.
                    engineData.ignitionCompAirEnable = 0
                    engineData.comp(0).array(1, 2) = 0
                    engineData.comp(0).loadArray(1) = 0
                    engineData.comp(0).loadArray(0) = 0
                    engineData.comp(0).tempArray(3) = 0
                End Sub)
            Assert.Equal(1, Ui(Function() engineData.ignitionCompAirEnable))
            Assert.Equal(AngleToEcuUnits(5.5), Ui(Function() engineData.comp(0).array(1, 2)))
            Assert.Equal(PercentToEcuUnits(65), Ui(Function() engineData.comp(0).loadArray(1)))
            ' After the clobber, loadArray(0) only gets back its saved value if the unit still
            ' holds the old breakpoint, which proves "abc" was never sent as a number.
            Assert.Equal(saved.loadArray(0), Ui(Function() engineData.comp(0).loadArray(0)))
            Assert.Equal(TemperatureToEcuUnits(90), Ui(Function() engineData.comp(0).tempArray(3)))
            ' The cell text is compared as the string the window writes when it reloads, one
            ' decimal place for 5.5 degrees.
            Assert.Equal("5.5", Ui(Function() Field(Of MyOtherDataGridView)(f, "grid")(2, 1).Value))
            ' The coolant menu must show its own window, frmCompArray(1), with its own title
            ' rather than bringing back the air window; "" stands in when it is not visible so a
            ' failure shows what was seen.
            Ui(Sub() main.menuCIcomp.PerformClick())
            Assert.Equal("Coolant Temp Compensation - Ignition", Ui(Function() If(main.frmCompArray(1).Visible, main.frmCompArray(1).Text, "")))
        Finally
            ' The saved table and enable are written back to the unit before the sensor channel is
            ' cleared and written, and both comp windows are closed for the next test.
            Ui(Sub()
                   engineData.comp(0) = saved
                   engineData.ignitionCompAirEnable = enable
                   frmEthernet.WriteCompA(0)
                   engineData.airTempSensorChannel = 0
                   frmEthernet.WriteSensorBlock()
                   f.Close()
                   main.frmCompArray(1).Close()
               End Sub)
        End Try
    End Sub

    ''' <summary>Fails if ReadOther fills the grid transposed against WriteCylinderComp.</summary>
    <Fact>
    Public Sub CylinderCompTableTypeAndEnableReadBack()
        ' Copies of the arrays are taken, so the Finally block restores these snapshots and not
        ' arrays the edits have changed.
        Dim values(,) As Short = Ui(Function() CType(engineData.cylinderCompIgnitionValueArray.Clone(), Short(,)))
        Dim inputs() As Short = Ui(Function() CType(engineData.cylinderCompIgnitionInputArray.Clone(), Short()))
        Dim enable As Byte = Ui(Function() engineData.cylinderCompIgnitionEnable)
        Dim type As Byte = Ui(Function() engineData.cylinderCompIgnitionType)
        Dim f As frmCylinderIgnition = Ui(Function() Forms.frmCylinderIgnition)
        Try
            EditAndReadBack(main.MenuCylinderComp, f,
                Sub()
                    Field(Of MyComboBox)(f, "typeCombo").SelectedIndex = CYLINDER_COMP_IGNITION_TYPE_TPS
                    Field(Of CheckBox)(f, "enableCheckBox").Checked = True
                    ' Column 1, row 3 of the grid is value cell (3, 1) of the array, by the same
                    ' column-then-row rule of the grid indexer.
                    TypeCell(Field(Of MyOtherDataGridView)(f, "grid"), 1, 3, "2.5")
                End Sub,
                Sub()
                    engineData.cylinderCompIgnitionEnable = 0
                    engineData.cylinderCompIgnitionType = 0
                    engineData.cylinderCompIgnitionValueArray(3, 1) = 0
                End Sub)
            Assert.Equal(1, Ui(Function() engineData.cylinderCompIgnitionEnable))
            Assert.Equal(CYLINDER_COMP_IGNITION_TYPE_TPS, Ui(Function() CInt(engineData.cylinderCompIgnitionType)))
            Assert.Equal(AngleToEcuUnits(2.5), Ui(Function() engineData.cylinderCompIgnitionValueArray(3, 1)))
            ' The mirror cell (1, 3) must stay 0. A reader that swaps rows and columns would put
            ' the 2.5 degrees there and leave (3, 1) at the clobbered 0, so both asserts guard
            ' against a transposed read.
            Assert.Equal(0, Ui(Function() engineData.cylinderCompIgnitionValueArray(1, 3)))
            Assert.Equal("2.5", Ui(Function() Field(Of MyOtherDataGridView)(f, "grid")(1, 3).Value))
        Finally
            Ui(Sub()
                   engineData.cylinderCompIgnitionValueArray = values
                   engineData.cylinderCompIgnitionInputArray = inputs
                   engineData.cylinderCompIgnitionEnable = enable
                   engineData.cylinderCompIgnitionType = type
                   frmEthernet.WriteCylinderComp()
                   f.Close()
               End Sub)
        End Try
    End Sub

    ''' <summary>Fails if ReadOther takes input point 0 from the type byte.</summary>
    <Fact>
    Public Sub CylinderCompAxisReadBack()
        Dim f As frmCylinderIgnition = Ui(Function() Forms.frmCylinderIgnition)
        ' Only input point 0 is saved, because this test edits nothing else.
        Dim input As Short = Ui(Function() engineData.cylinderCompIgnitionInputArray(0))
        Try
            EditAndReadBack(main.MenuCylinderComp, f,
                Sub() TypeCell(Field(Of MyOtherDataGridView)(f, "axisGrid"), 0, 0, "300"),
                Sub() engineData.cylinderCompIgnitionInputArray(0) = 0)
            Assert.Equal(300, Ui(Function() engineData.cylinderCompIgnitionInputArray(0)))
            Assert.Equal("300", Ui(Function() Field(Of MyOtherDataGridView)(f, "axisGrid")(0, 0).Value))
        Finally
            Ui(Sub()
                   engineData.cylinderCompIgnitionInputArray(0) = input
                   frmEthernet.WriteCylinderComp()
                   f.Close()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub EscapeLeavesTheGridCellUntouched()
        Dim f As frmCylinderIgnition = Ui(Function() Forms.frmCylinderIgnition)
        Try
            ' The stored value is read before the window opens, so the asserts can show that
            ' Escape left both the array and the cell display as they were.
            Dim before As Short = Ui(Function() engineData.cylinderCompIgnitionValueArray(2, 0))
            Ui(Sub()
                   main.MenuCylinderComp.PerformClick()
                   ' The window is opened and the cell typed in one Ui call. Escape cancels the
                   ' edit, so nothing is sent and there is nothing to read back or restore.
                   TypeCell(Field(Of MyOtherDataGridView)(f, "grid"), 0, 2, "7", Keys.Escape)
               End Sub)
            Assert.Equal(before, Ui(Function() engineData.cylinderCompIgnitionValueArray(2, 0)))
            ' The untouched cell must show the stored value converted to degrees with one decimal
            ' place, the format the window uses for this grid.
            Assert.Equal(EcuUnitsToAngle(before).ToString("F1"), Ui(Function() Field(Of MyOtherDataGridView)(f, "grid")(0, 2).Value))
        Finally
            Ui(Sub() f.Close())
        End Try
    End Sub

    <Fact>
    Public Sub StartingCompEditsReadBack()
        Dim f As frmStart = Ui(Function() Forms.frmStart)
        Dim enable As Byte, rpm, cycles As UShort, angle As Short
        Ui(Sub()
               ' Enable, rpm, cycles and angle are kept so writeStarting in the Finally block can
               ' put the unit's starting block back as it was.
               enable = engineData.ignitionCompStartingEnable
               rpm = engineData.startingIgnitionRpm : cycles = engineData.startingIgnitionCycles : angle = engineData.startingIgnitionAngle
           End Sub)
        Try
            EditAndReadBack(main.menuStartingComp, f,
                Sub()
                    Field(Of CheckBox)(f, "ignEnable").Checked = True
                    Dim boxes() As MyTextBox = Field(Of MyTextBox())(f, "ignText")
                    ' The boxes map in this order: box 0 is rpm, box 1 is the angle in degrees,
                    ' box 2 is the number of cycles, as the asserts below check.
                    TypeInto(boxes(0), "500")
                    TypeInto(boxes(1), "12.5")
                    TypeInto(boxes(2), "8")
                End Sub,
                Sub()
                    engineData.ignitionCompStartingEnable = 0
                    engineData.startingIgnitionRpm = 0
                    engineData.startingIgnitionAngle = 0
                    engineData.startingIgnitionCycles = 0
                End Sub)
            Assert.Equal(1, Ui(Function() engineData.ignitionCompStartingEnable))
            Assert.Equal(500, Ui(Function() engineData.startingIgnitionRpm))
            Assert.Equal(AngleToEcuUnits(12.5), Ui(Function() engineData.startingIgnitionAngle))
            Assert.Equal(8, Ui(Function() engineData.startingIgnitionCycles))
            Assert.Equal("12.5", Ui(Function() Field(Of MyTextBox())(f, "ignText")(1).Text))
        Finally
            Ui(Sub()
                   engineData.ignitionCompStartingEnable = enable
                   engineData.startingIgnitionRpm = rpm : engineData.startingIgnitionCycles = cycles : engineData.startingIgnitionAngle = angle
                   frmEthernet.writeStarting()
                   f.Close()
               End Sub)
        End Try
    End Sub

    ''' <summary>Fails if ReadUserArrays swaps the type and channel words WriteUserArrays sends.</summary>
    <Fact>
    Public Sub UserCompTableAxisAndEnableReadBack()
        ' The channel and type arrays are replaced with copies before the edits, so changes to the
        ' table cells do not reach the saved values.
        Dim saved As userType = Nothing
        Ui(Sub()
               saved = engineData.user(0)
               saved.channelArray = CType(saved.channelArray.Clone(), Short())
               saved.typeArray = CType(saved.typeArray.Clone(), Short())
           End Sub)
        Dim f As frmUser = Ui(Function() main.frmUserArray(0))
        Try
            EditAndReadBack(main.menuUserComp1, f,
                Sub()
                    Field(Of CheckBox)(f, "enableCheckBox").Checked = True
                    Field(Of MyComboBox)(f, "channelCombo").SelectedIndex = USER_CHANNEL_RPM
                    ' Column 16 of the channel grid is channelArray(16) and column 5 of the type
                    ' grid is typeArray(5). The two edits sit at different indices in different
                    ' arrays, so a reader that swaps the two kinds of words moves both values away
                    ' and both asserts fail.
                    TypeCell(Field(Of MyOtherDataGridView)(f, "channelGrid"), 16, 0, "8000")
                    TypeCell(Field(Of MyOtherDataGridView)(f, "typeGrid"), 5, 0, "4.5")
                End Sub,
                Sub()
                    engineData.user(0).enable = 0
                    engineData.user(0).channel = 0
                    engineData.user(0).channelArray(16) = 0
                    engineData.user(0).typeArray(5) = 0
                End Sub)
            Assert.Equal(1, Ui(Function() engineData.user(0).enable))
            Assert.Equal(USER_CHANNEL_RPM, Ui(Function() CInt(engineData.user(0).channel)))
            Assert.Equal(8000, Ui(Function() engineData.user(0).channelArray(16)))
            Assert.Equal(AngleToEcuUnits(4.5), Ui(Function() engineData.user(0).typeArray(5)))
            Assert.Equal("8000", Ui(Function() Field(Of MyOtherDataGridView)(f, "channelGrid")(16, 0).Value))
            ' The type chosen, Cut Ignition Percent, is kept when the window is activated again.
            EditAndReadBack(main.menuUserComp1, f,
                Sub() Field(Of MyComboBox)(f, "typeCombo").SelectedIndex = USER_TYPE_CUT_IGNITION_PERCENT,
                Sub() engineData.user(0).type = 0)
            ' The second pass reopens the window after the first one, so the type chosen in the
            ' combo has to survive the window being activated again as well as the round trip
            ' through the unit.
            Assert.Equal(CInt(USER_TYPE_CUT_IGNITION_PERCENT), Ui(Function() CInt(engineData.user(0).type)))
        Finally
            ' setupMenus is called after user(0) is restored and written back, and before the
            ' window is closed.
            Ui(Sub()
                   engineData.user(0) = saved
                   frmEthernet.WriteUserArrays(0)
                   main.setupMenus()
                   f.Close()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub RelayOutputControlReadBack()
        Dim f As frmRelay = Ui(Function() Forms.frmRelay)
        Dim type As Byte, rpmOn, rpmOff As Short
        Ui(Sub()
               ' Only the relay type and the two rpm values are saved; all of them live in the
               ' setup block that WriteSetupBlock sends in the Finally block.
               type = engineData.relayType : rpmOn = engineData.rpmOnValue : rpmOff = engineData.rpmOffValue
           End Sub)
        Try
            EditAndReadBack(main.menuRelayOutputs, f,
                Sub()
                    Field(Of MyComboBox)(f, "typeCombo").SelectedIndex = RELAY_TYPE_RPM
                    Dim boxes() As MyTextBox = Field(Of MyTextBox())(f, "valueText")
                    ' Boxes 2 and 3 are the rpm on and off points; boxes 0 and 1 are not used by
                    ' this test.
                    TypeInto(boxes(2), "6500")
                    TypeInto(boxes(3), "6000")
                End Sub,
                Sub()
                    engineData.relayType = 0 : engineData.rpmOnValue = 0 : engineData.rpmOffValue = 0
                End Sub)
            Assert.Equal(RELAY_TYPE_RPM, Ui(Function() CInt(engineData.relayType)))
            Assert.Equal(6500, Ui(Function() engineData.rpmOnValue))
            Assert.Equal(6000, Ui(Function() engineData.rpmOffValue))
            Assert.Equal("6500", Ui(Function() Field(Of MyTextBox())(f, "valueText")(2).Text))
        Finally
            Ui(Sub()
                   engineData.relayType = type : engineData.rpmOnValue = rpmOn : engineData.rpmOffValue = rpmOff
                   frmEthernet.WriteSetupBlock()
                   f.Close()
               End Sub)
        End Try
    End Sub

    ''' <summary>Runs a digital-block test and writes the block back as it was.</summary>
    Private Shared Sub WithDigitalBlock(f As Form, test As Action)
        ' Every field the digital block carries is copied before the test, so any test run through
        ' here can change any of them and still leave the unit as it found it.
        Dim inputType() As Byte = Nothing, direction As Byte, advance() As Short = Nothing
        Dim outputType() As Byte = Nothing, outputValues() As Short = Nothing
        Ui(Sub()
               inputType = CType(engineData.digitalInputType.Clone(), Byte())
               direction = engineData.digitalInputDirection
               advance = CType(engineData.digitalInputFixedAdvance.Clone(), Short())
               outputType = CType(engineData.digitalOutputType.Clone(), Byte())
               outputValues = CType(engineData.digitalOutputValues.Clone(), Short())
           End Sub)
        Try
            ' The test runs on the calling thread and makes its own Ui calls; the restore below
            ' runs even when an assert inside it fails.
            test()
        Finally
            Ui(Sub()
                   ' The original arrays are put back and written in a single WriteDigitalArrays,
                   ' then the window the test used is closed.
                   engineData.digitalInputType = inputType : engineData.digitalInputDirection = direction
                   engineData.digitalInputFixedAdvance = advance
                   engineData.digitalOutputType = outputType : engineData.digitalOutputValues = outputValues
                   frmEthernet.WriteDigitalArrays()
                   f.Close()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub SwitchInputsReadBack()
        Dim f As frmDigitalInput = Ui(Function() Forms.frmDigitalInput)
        WithDigitalBlock(f,
            Sub()
                EditAndReadBack(main.MenuDigitalInputs, f,
                    Sub()
                        Field(Of MyComboBox())(f, "Combo")(0).SelectedIndex = DIGITAL_INPUT_TYPE_FIXED_ADVANCE
                        ' Direction is one byte holding one bit per input: ticking box 1 sets bit
                        ' 1, so the value read back is 2, as the assert below expects.
                        Field(Of CheckBox())(f, "directionCheck")(1).Checked = True
                        TypeInto(Field(Of MyTextBox())(f, "fixedAdvanceText")(0), "12.5")
                    End Sub,
                    Sub()
                        engineData.digitalInputType(0) = 0 : engineData.digitalInputDirection = 0
                        engineData.digitalInputFixedAdvance(0) = 0
                    End Sub)
                Assert.Equal(DIGITAL_INPUT_TYPE_FIXED_ADVANCE, Ui(Function() CInt(engineData.digitalInputType(0))))
                Assert.Equal(2, Ui(Function() engineData.digitalInputDirection))
                Assert.Equal(AngleToEcuUnits(12.5), Ui(Function() engineData.digitalInputFixedAdvance(0)))
                Assert.True(Ui(Function() Field(Of CheckBox())(f, "directionCheck")(1).Checked))
            End Sub)
    End Sub

    ''' <summary>A switch whose port is reserved (type 200) shows "Not Available".</summary>
    <Fact>
    Public Sub SwitchInputsShowAReservedPortAsNotAvailable()
        Dim f As frmDigitalInput = Ui(Function() Forms.frmDigitalInput)
        WithDigitalBlock(f,
            Sub()
                Ui(Sub()
                       ' Type 200 is set in memory only and never sent; the window has to show it
                       ' as "Not Available" when it loads, and WithDigitalBlock later writes the
                       ' original block back.
                       engineData.digitalInputType(0) = 200
                       main.MenuDigitalInputs.PerformClick()
                   End Sub)
                Assert.Equal("Not Available", Ui(Function() Field(Of MyComboBox())(f, "Combo")(0).Text))
            End Sub)
    End Sub

    <Fact>
    Public Sub OnOffOutputControlReadBack()
        Dim f As frmOutput = Ui(Function() Forms.frmOutput)
        WithDigitalBlock(f,
            Sub()
                EditAndReadBack(main.menuOnOff, f,
                    Sub()
                        ' Output 0 uses value 0 as its on point and value 1 as its off point,
                        ' filled from boxes 0 and 1.
                        Field(Of MyComboBox)(f, "myCombo").SelectedIndex = DIGITAL_OUTPUT_TYPE_RPM
                        Dim boxes() As MyTextBox = Field(Of MyTextBox())(f, "TextBox1")
                        TypeInto(boxes(0), "3000")
                        TypeInto(boxes(1), "2500")
                    End Sub,
                    Sub()
                        engineData.digitalOutputType(0) = 0 : engineData.digitalOutputValues(0) = 0 : engineData.digitalOutputValues(1) = 0
                    End Sub)
                Assert.Equal(DIGITAL_OUTPUT_TYPE_RPM, Ui(Function() CInt(engineData.digitalOutputType(0))))
                Assert.Equal(3000, Ui(Function() engineData.digitalOutputValues(0)))
                Assert.Equal(2500, Ui(Function() engineData.digitalOutputValues(1)))
                Assert.Equal("3000", Ui(Function() Field(Of MyTextBox())(f, "TextBox1")(0).Text))
                Assert.False(Ui(Function() Field(Of Label)(f, "infoLabel").Visible)) ' it would hide the On label
            End Sub)
    End Sub

    ''' <summary>A temperature threshold below zero is stored signed, sent to the unit and read back.</summary>
    <Fact>
    Public Sub OnOffOutputNegativeTemperatureReadBack()
        Dim f As frmOutput = Ui(Function() Forms.frmOutput)
        WithDigitalBlock(f,
            Sub()
                EditAndReadBack(main.menuOnOff, f,
                    Sub()
                        Field(Of MyComboBox)(f, "myCombo").SelectedIndex = DIGITAL_OUTPUT_TYPE_AIR
                        TypeInto(Field(Of MyTextBox())(f, "TextBox1")(0), "-10")
                    End Sub,
                    Sub() engineData.digitalOutputValues(0) = 0)
                ' This check proves -10 degrees really gives a negative raw value, so the
                ' read-back below tests a signed number and not a small positive one.
                Assert.InRange(TemperatureToEcuUnits(-10), Short.MinValue, -1S)
                Assert.Equal(TemperatureToEcuUnits(-10), Ui(Function() engineData.digitalOutputValues(0)))
                Assert.Equal("-10", Ui(Function() Field(Of MyTextBox())(f, "TextBox1")(0).Text))
            End Sub)
    End Sub

    <Fact>
    Public Sub UserInputsCutIgnitionReadBack()
        Dim f As frmAnalog1 = Ui(Function() Forms.frmAnalog1)
        Dim type() As Byte = Ui(Function() CType(engineData.analogCutType.Clone(), Byte()))
        Dim channel() As Byte = Ui(Function() CType(engineData.analogCutChannel.Clone(), Byte()))
        Dim points(,) As Short = Ui(Function() CType(engineData.analogCutPoints.Clone(), Short(,)))
        Try
            EditAndReadBack(main.menuUserCut, f,
                Sub()
                    ' Choosing channel 5 for cut 0 sets the channel to 5 and the cut type to 1
                    ' together, as the first two asserts check.
                    Field(Of MyComboBox())(f, "myChannelCombo")(0).SelectedIndex = 5
                    Dim boxes(,) As MyTextBox = Field(Of MyTextBox(,))(f, "myText")
                    TypeInto(boxes(0, 0), "1.5")
                    TypeInto(boxes(0, 1), "3.5")
                End Sub,
                Sub()
                    engineData.analogCutType(0) = 0 : engineData.analogCutChannel(0) = 0
                    engineData.analogCutPoints(0, 0) = 0 : engineData.analogCutPoints(0, 1) = 0
                End Sub)
            Assert.Equal(1, Ui(Function() engineData.analogCutType(0)))
            Assert.Equal(5, Ui(Function() engineData.analogCutChannel(0)))
            ' Both sides go through CInt so Assert.Equal compares two Integers; the converted
            ' volts are compared with the raw points read back.
            Assert.Equal(CInt(VoltsToEcuUnits(1.5, 5)), Ui(Function() CInt(engineData.analogCutPoints(0, 0))))
            Assert.Equal(CInt(VoltsToEcuUnits(3.5, 5)), Ui(Function() CInt(engineData.analogCutPoints(0, 1))))
            ' The box shows volts with two decimal places, so 1.5 comes back as "1.50".
            Assert.Equal("1.50", Ui(Function() Field(Of MyTextBox(,))(f, "myText")(0, 0).Text))
        Finally
            Ui(Sub()
                   engineData.analogCutType = type : engineData.analogCutChannel = channel : engineData.analogCutPoints = points
                   frmEthernet.WriteAnalogArrays()
                   f.Close()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub SwitchInputsModifyIgnitionReadBack()
        Dim f As frmDigitalInputModify = Ui(Function() Forms.frmDigitalInputModify)
        Dim enable, filter, invert As Byte
        Dim comp() As Short = Ui(Function() CType(engineData.digitalInputIgnComp.Clone(), Short()))
        Ui(Sub()
               enable = engineData.digitalInputIgnCompEnable : filter = engineData.digitalInputIgnCompFilter
               invert = engineData.digitalInputIgnCompInvertFlag
           End Sub)
        Try
            EditAndReadBack(main.menuUserDigitalInputs, f,
                Sub()
                    Field(Of CheckBox)(f, "ignEnable").Checked = True
                    ' Invert flag bit 0 comes from box 0, so the value read back is 1; filter
                    ' index 2 is stored as 2 unchanged.
                    Field(Of CheckBox())(f, "ignInvertCheckBox")(0).Checked = True
                    Field(Of MyComboBox)(f, "ignFilter").SelectedIndex = 2
                    TypeInto(Field(Of MyTextBox())(f, "ignText")(1), "-3.5")
                End Sub,
                Sub()
                    engineData.digitalInputIgnCompEnable = 0 : engineData.digitalInputIgnCompFilter = 0
                    engineData.digitalInputIgnCompInvertFlag = 0 : engineData.digitalInputIgnComp(1) = 0
                End Sub)
            Assert.Equal(1, Ui(Function() engineData.digitalInputIgnCompEnable))
            Assert.Equal(2, Ui(Function() engineData.digitalInputIgnCompFilter))
            Assert.Equal(1, Ui(Function() engineData.digitalInputIgnCompInvertFlag))
            Assert.Equal(AngleToEcuUnits(-3.5), Ui(Function() engineData.digitalInputIgnComp(1)))
            Assert.Equal("-3.5", Ui(Function() Field(Of MyTextBox())(f, "ignText")(1).Text))
        Finally
            Ui(Sub()
                   engineData.digitalInputIgnCompEnable = enable : engineData.digitalInputIgnCompFilter = filter
                   engineData.digitalInputIgnCompInvertFlag = invert : engineData.digitalInputIgnComp = comp
                   frmEthernet.WriteDigitalInputComp()
                   f.Close()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub InfoLightConfigReadBack()
        Dim f As frmLight = Ui(Function() Forms.frmLight)
        Dim light As Byte = Ui(Function() engineData.infoLightEnable)
        Try
            EditAndReadBack(main.menuSetupLight, f,
                Sub() Field(Of CheckBox())(f, "codeCheckBox")(1).Checked = True,
                Sub() engineData.infoLightEnable = 0)
            ' Box 1 sets bit 1 (value 2) of infoLightEnable. Only that bit is checked, because the
            ' other bits keep whatever the unit held, even though the clobber zeroed the whole
            ' byte.
            Assert.Equal(2, Ui(Function() engineData.infoLightEnable And 2))
            Assert.True(Ui(Function() Field(Of CheckBox())(f, "codeCheckBox")(1).Checked))
        Finally
            Ui(Sub()
                   engineData.infoLightEnable = light
                   frmEthernet.WriteSetupBlock()
                   f.Close()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub ExtraWordsReadBack()
        Dim f As frmExtra = Ui(Function() Forms.frmExtra)
        Dim ui0 As UShort = Ui(Function() engineData.UIextraS(0))
        Dim si0 As Short = Ui(Function() engineData.SIextraS(0))
        Try
            EditAndReadBack(main.menuExtra, f,
                Sub()
                    Dim boxes() As MyTextBox = Field(Of MyTextBox())(f, "setText")
                    TypeInto(boxes(0), "1234")
                    ' Box 8 is the first signed word, SIextraS(0). As 16 bits, -567 is 0xFDC9,
                    ' which reads as 64969 if taken as unsigned, so getting -567 back checks the
                    ' sign on both sides.
                    TypeInto(boxes(8), "-567")
                End Sub,
                Sub()
                    engineData.UIextraS(0) = 0 : engineData.SIextraS(0) = 0
                End Sub)
            Assert.Equal(1234, Ui(Function() CInt(engineData.UIextraS(0))))
            Assert.Equal(-567, Ui(Function() CInt(engineData.SIextraS(0))))
            Assert.Equal("-567", Ui(Function() Field(Of MyTextBox())(f, "setText")(8).Text))
        Finally
            Ui(Sub()
                   engineData.UIextraS(0) = ui0 : engineData.SIextraS(0) = si0
                   frmEthernet.WriteExtra()
                   f.Close()
               End Sub)
        End Try
    End Sub
End Class
