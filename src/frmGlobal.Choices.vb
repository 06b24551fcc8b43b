' Holds the shared settings of the frmGlobal module: numeric option codes with their display
' labels, buffers for tables, trigger diagnostics and data acquisition, plot state, and a few
' shared form and network objects. Many option groups follow one pattern: a run of integer fields
' numbered from 0, next to a string array whose positions match those numbers, so a code can be
' used directly as an index into its label list. Every field is Public and none is Const, so any
' code can read or reassign them. Fields declared without an As clause are Object-typed, so using
' them in arithmetic or comparisons relies on late binding. All initializers run in textual order
' the first time any frmGlobal member is accessed, and that first access also builds five plot
' forms and performs a DNS lookup.
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices

Partial Module frmGlobal
    '******************************************************************************
    'General Constants
    '******************************************************************************
    ' Strings to open files
    Public HELP_FILE_NAME_PDF = "belleto_IG2_Manual.pdf"
    ''' <summary>
    ''' Like most fields here, these file names have no As clause, so each is an Object holding a
    ''' boxed String that any code can replace at run time.
    ''' </summary>
    Public HELP_FILE_WIRE_DIAGRAM = "belleto_IG2_WireDiagram.pdf"

    ''' <summary>
    ''' Computed once during module initialization by joining the literal 3, dots, and the results
    ''' of two frmEthernet.padZeros calls. The &amp; operator turns the integer 3 into text. Every
    ''' name built from this value below changes whenever these arguments change.
    ''' </summary>
    Public versionString As String = 3 & "." & frmEthernet.padZeros(5, 2) & "." & frmEthernet.padZeros(8, 2)
    ''' <summary>
    ''' The version string sits between a fixed prefix and the ".cfg" extension, so a new version
    ''' gives a different configuration file name. This line has to stay below versionString:
    ''' initializers run in textual order, and placed earlier it would read versionString while it
    ''' is still Nothing, which &amp; treats as empty text.
    ''' </summary>
    Public CFG_FILE_NAME = "fenvoTec" & "." & versionString & ".cfg"

    'Sets font size for engine data and settings data
    Public fontSize8 = 8.0!
    ''' <summary>
    ''' The ! type character makes each literal a Single, which is then boxed into an Object field,
    ''' so any use that needs a numeric type converts it through late binding.
    ''' </summary>
    Public fontSize9 = 9.0!
    Public fontSize10 = 10.0!
    Public fontSize12 = 12.0!
    Public LabelToTextBoxOffset = 4

    ''' <summary>
    ''' Bounds for the smaller tables; both axes share the value 12, while the full-size tables
    ''' below use different bounds for each axis.
    ''' </summary>
    Public SMALL_TABLE_RPM_INDEX_MAX = 12
    Public SMALL_TABLE_LOAD_INDEX_MAX = 12

    ''' <summary>
    ''' These equal the top indexes of the first two dimensions of the undo and lambda arrays at the
    ''' end of the file. Those arrays are sized with the literals 24 and 25, not with these fields,
    ''' so changing one of them does not change the other.
    ''' </summary>
    Public RPM_INDEX_MAX = 24
    Public LOAD_INDEX_MAX = 25

    ''' <summary>
    ''' The initializer list has sixteen elements, so the array has indexes 0 to 15. Adding or
    ''' removing a literal changes its length.
    ''' </summary>
    Public myArray() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    ''' <summary>
    ''' Chr converts the code through the system's current ANSI code page, so the glyph shown
    ''' depends on that setting. myDegChar must be initialized before systemTemperatureTypeArray
    ''' further down, which puts it into its labels.
    ''' </summary>
    Public myDegChar = Chr(&HB0)
    Public myOhmsChar = Chr(&HEA)

    ''' <summary>
    ''' One shared instance of each of these types serves the whole program, so every reader and
    ''' writer of frmGlobal sees the same data.
    ''' </summary>
    Public arrayData As arrayDataType
    Public realTimeData As RealTimeDataType
    Public realTimeLambda As realTimeLambdaType
    Public engineData As engineDataType

    'Max RPM Array to load Max RPM and set on form load monitor form
    Public maxRpmArray() As UInt16 = {3000, 6000, 9000, 12000, 15000, 18000, 21000, 24000}
    ''' <summary>
    ''' The tach pulse labels are text and are not in numeric order ("3" is at index 5 and "2.5" at
    ''' index 7), so the selected index is a position, not a pulse count. For maxRpmArray just
    ''' above, index k holds 3000 × (k + 1), from 3000 at index 0 to 24000 at index 7.
    ''' </summary>
    Public numberOfTachPulsesArray() As String = {"1", "2", "4", "6", "8", "3", "5", "2.5"}

    ''' <summary>
    ''' loadControlArray has labels for codes 0 to 2 only (None, MAP, TPS). The MAF code 3 has no
    ''' entry in it.
    ''' </summary>
    Public LOAD_TYPE_NONE = 0
    Public LOAD_TYPE_MAP = 1
    Public LOAD_TYPE_TPS = 2
    Public LOAD_TYPE_MAF = 3
    Public loadControlArray() As String = {"None", "MAP", "TPS"}

    ''' <summary>
    ''' Three frame codes, with no label list in this file.
    ''' </summary>
    Public REFERENCE_FRAME_ERROR = 0
    Public REFERENCE_FRAME_REVOLUTION = 1
    Public REFERENCE_FRAME_CYCLE = 2

    ''' <summary>
    ''' Each value matches the digits at the end of its name. Values 8 to 11 have no field here.
    ''' </summary>
    Public DAUGHTER_BOARD_ID_SP_000 = 0
    Public DAUGHTER_BOARD_ID_IG_001 = 1
    Public DAUGHTER_BOARD_ID_SP_002 = 2
    Public DAUGHTER_BOARD_ID_IG_003 = 3
    Public DAUGHTER_BOARD_ID_SP_004 = 4
    Public DAUGHTER_BOARD_ID_SP_005 = 5
    Public DAUGHTER_BOARD_ID_SP_006 = 6
    Public DAUGHTER_BOARD_ID_SP_007 = 7
    Public DAUGHTER_BOARD_ID_SP_012 = 12
    Public DAUGHTER_BOARD_ID_SP_013 = 13
    Public DAUGHTER_BOARD_ID_SP_014 = 14
    Public DAUGHTER_BOARD_ID_SP_015 = 15
    Public DAUGHTER_BOARD_ID_SP_016 = 16

    ''' <summary>
    ''' Two priming modes, numbered 0 and 1.
    ''' </summary>
    Public PRIMING_FUEL_TYPE_FIRST_RPM = 0
    Public PRIMING_FUEL_TYPE_POWER_ON = 1

    Public missingToothSensitivityArray() As String = {"High Level", "Normal Level", "Low Level 1", "Low Level 2"}
    ''' <summary>
    ''' The values match the positions in missingToothSensitivityArray above, so code 0 shows "High
    ''' Level" and code 3 shows "Low Level 2".
    ''' </summary>
    Public MISSING_TOOTH_SENSITIVITY_HIGH = 0
    Public MISSING_TOOTH_SENSITIVITY_NORMAL = 1
    Public MISSING_TOOTH_SENSITIVITY_LOW_1 = 2
    Public MISSING_TOOTH_SENSITIVITY_LOW_2 = 3

    ''' <summary>
    ''' Two choices, with "Not Used" at index 0.
    ''' </summary>
    Public tpsSensorArray() As String = {"Not Used", "voltage based TPS"}

    ''' <summary>
    ''' Index 0 is "User Defined" and the rest are preset curves. No code fields go with this list,
    ''' so the list position is the only identifier for each choice.
    ''' </summary>
    Public tempSensorArray() As String = {"User Defined", "GM #1", "GM #2", "GM #3", "Honda #1", "Honda #2", "Yamaha #1", "Yamaha #2", "Kawasaki #1", "Kawasaki #2"}

    ''' <summary>
    ''' The lambda channel list puts "Not Used" at index 0, and sensors 1 to 3 follow at the
    ''' matching indexes.
    ''' </summary>
    Public lambdaTypeArray() As String = {"PE Wideband with Bluetooth", "PE Wideband", "Other Wideband"}
    Public lambdaChannelArray() As String = {"Not Used", "Sensor #1", "Sensor #2", "Sensor #3", "PE CAN Wideband"}

    ''' <summary>
    ''' Four pressure ranges, listed in increasing order from index 0 to 3.
    ''' </summary>
    Public pressureSensorTypeArray() As String = {"Range 0-100 psi", "Range 0-125", "Range 0-150 psi", "Range 0-200 psi"}

    ''' <summary>
    ''' The sync list puts "Sensor Not Used" at index 0, so the sensor kinds move up one position
    ''' compared with the trigger list: a VR sensor is 0 in triggerSensorTypeArray but 1 in
    ''' syncSensorTypeArray.
    ''' </summary>
    Public triggerSensorTypeArray() As String = {"VR (2-wire) Sensor", "Hall Effect Sensor"}
    Public syncSensorTypeArray() As String = {"Sensor Not Used", "VR (2-wire) Sensor", "Hall Effect Sensor", "Opposite Trigger Edge", "Pulse-2-Sync"}

    ''' <summary>
    ''' Index 0 is "Manual"; for n from 1 to 7, index n names Digital Input #n.
    ''' </summary>
    Public uavFuelResetArray() As String = {"Manual", "Digital Input #1", "Digital Input #2", "Digital Input #3", "Digital Input #4", "Digital Input #5", "Digital Input #6", "Digital Input #7"}

    ''' <summary>
    ''' Thirteen labels. For n from 1 to 8, "Analog #n" sits at index n + 4.
    ''' </summary>
    Public uavTempArray() As String = {"Not Defined", "Air ", "Coolant", "Thermistor #1", "Thermistor #2", "Analog #1", "Analog #2", "Analog #3", "Analog #4", "Analog #5", "Analog #6", "Analog #7", "Analog #8"}
    ''' <summary>
    ''' These codes are positions in numberOfCylindersArray, not cylinder counts. There is no
    ''' 7-cylinder entry, so from code 6 onward the code and the count differ: CYLINDER_TYPE_8 is 6,
    ''' and numberOfCylindersArray(6) is 8.
    ''' </summary>
    Public CYLINDER_TYPE_1 = 0
    Public CYLINDER_TYPE_2 = 1
    Public CYLINDER_TYPE_3 = 2
    Public CYLINDER_TYPE_4 = 3
    Public CYLINDER_TYPE_5 = 4
    Public CYLINDER_TYPE_6 = 5
    Public CYLINDER_TYPE_8 = 6
    ''' <summary>
    ''' Converts a cylinder code to its cylinder count; codes 0 to 5 give counts 1 to 6.
    ''' </summary>
    Public numberOfCylindersArray() As UInt16 = {1, 2, 3, 4, 5, 6, 8}

    ''' <summary>
    ''' A single choice, so only index 0 is valid.
    ''' </summary>
    Public pulse2SyncChannelArray() As String = {"MAP"}

    ''' <summary>
    ''' Codes 0 to 14 match the order of triggerWheelTypeArray below; for example,
    ''' CRANK_WHEEL_TYPE_36_1 is 11, and index 11 of that array is "36-1 Wheel". Adding a wheel in
    ''' the middle means renumbering every code after it and inserting the label at the same
    ''' position.
    ''' </summary>
    Public CRANK_WHEEL_TYPE_2_0 = 0
    Public CRANK_WHEEL_TYPE_3_0 = 1
    Public CRANK_WHEEL_TYPE_4_0 = 2
    Public CRANK_WHEEL_TYPE_8_0 = 3
    Public CRANK_WHEEL_TYPE_12_0 = 4
    Public CRANK_WHEEL_TYPE_12_1 = 5
    Public CRANK_WHEEL_TYPE_24_0 = 6
    Public CRANK_WHEEL_TYPE_24_1 = 7
    Public CRANK_WHEEL_TYPE_24_2 = 8
    Public CRANK_WHEEL_TYPE_30_2 = 9
    Public CRANK_WHEEL_TYPE_32_2 = 10
    Public CRANK_WHEEL_TYPE_36_1 = 11
    Public CRANK_WHEEL_TYPE_36_2 = 12
    Public CRANK_WHEEL_TYPE_HONDA_K = 13
    Public CRANK_WHEEL_TYPE_60_2 = 14
    Public triggerWheelTypeArray() As String = {"2-0 Wheel", "3-0 Wheel", "4-0 Wheel", "8-0 Wheel", "12-0 Wheel", "12-1 Wheel", "24-0 Wheel", "24-1 Wheel", "24-2 Wheel", "30-2 Wheel", "32-2 Wheel", "36-1 Wheel", "36-2 Wheel", "Honda K", "60-2 Wheel"}
    ''' <summary>
    ''' The cam codes index syncPulsesArray: 0 is the single pulse and 1 is the Honda Y pattern.
    ''' </summary>
    Public CAM_WHEEL_TYPE_1 = 0
    Public CAM_WHEEL_TYPE_HONDA_Y = 1
    Public syncPulsesArray() As String = {"1 Pulse per rev", "Honda Y Sync (F4i/RR)"}

    ''' <summary>
    ''' The values match the positions in injectionTypeArray; for example,
    ''' FUEL_SYSTEM_TYPE_SEQUENTIAL is 3, which shows "Sequential".
    ''' </summary>
    Public FUEL_SYSTEM_TYPE_NONE = 0
    Public FUEL_SYSTEM_TYPE_SEMI_SEQUENTIAL = 1
    Public FUEL_SYSTEM_TYPE_THROTTLE_BODY = 2
    Public FUEL_SYSTEM_TYPE_SEQUENTIAL = 3
    Public FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL = 4
    Public injectionTypeArray() As String = {"No Fuel", "Semi Sequential", "Throttle Body", "Sequential", "Random Sequential"}

    ''' <summary>
    ''' Eight ranges in 4 ms steps: index k covers 0 to 4 × (k + 1) ms, so index 2 is "0 to 12 ms".
    ''' The first two labels start with a space so that every label has the same width.
    ''' </summary>
    Public openTimeRangeArray() As String = {" 0 to 4 ms", " 0 to 8 ms", "0 to 12 ms", "0 to 16 ms", "0 to 20 ms", "0 to 24 ms", "0 to 28 ms", "0 to 32 ms"}

    ''' <summary>
    ''' Codes 0 to 3 match the positions in ignitionTypeArray.
    ''' </summary>
    Public IGNITION_SYSTEM_TYPE_NONE = 0
    Public IGNITION_SYSTEM_TYPE_DISTRIBUTOR = 1
    Public IGNITION_SYSTEM_TYPE_WASTED_SPARK = 2
    Public IGNITION_SYSTEM_TYPE_SEQUENTIAL = 3
    Public ignitionTypeArray() As String = {"No Ignition", "Distributor", "Wasted Spark", "Sequential"}

    ''' <summary>
    ''' Each of these unit lists has two entries, with the inch, °F and psi choice at index 0 and
    ''' the metric choice at index 1. The temperature labels are built from myDegChar when the
    ''' module initializes.
    ''' </summary>
    Public systemDistanceTypeArray() As String = {"Distance - inch (mph)", "Distance - cm (km/h"}
    Public systemTemperatureTypeArray() As String = {"Temperature - " & myDegChar & "F", "Temperature - " & myDegChar & "C"}
    Public systemPressureTypeArray() As String = {"Pressure - psi", "Pressure - kPa"}

    ''' <summary>
    ''' Index 0 shows lambda and index 1 shows air-fuel ratio.
    ''' </summary>
    Public lambdaDisplayTypeArray() As String = {"Display Lambda", "Display Air Fuel Ratio"}

    'Digital Input #1 Item
    Public DIGITAL_INPUT_TYPE_OFF = 0
    ''' <summary>
    ''' Codes 0 to 4 index digitalInputTypeArray. DIGITAL_INPUT_TYPE_NOT_USABLE (200) is outside
    ''' that list's range, so check a value against it before using the value as an index.
    ''' </summary>
    Public DIGITAL_INPUT_TYPE_CUT_IGNITION = 1
    Public DIGITAL_INPUT_TYPE_SHIFT_CUT = 2
    Public DIGITAL_INPUT_TYPE_FIXED_ADVANCE = 3
    Public DIGITAL_INPUT_TYPE_SECONDARY_TABLE = 4
    Public DIGITAL_INPUT_TYPE_NOT_USABLE = 200
    Public digitalInputTypeArray() As String = {"Off", "Cut Ignition", "Shift Cut", "Fixed Ignition Advance", "Secondary Tables"}

    'Info Light Item
    Public relayTypeArray() As String = {"Not Used", "Cooling Fan / Water Pump", "Fuel Pump", "RPM", "Info Light"}

    'Filter type  - might not be used yet
    Public filterTypeArray() As String = {"Off", "level 1", "level 2", "level 3", "level 4", "level 5", "level 6", "level 7",
                                                     "level 8", "level 9", "level 10", "level 11", "level 12", "level 13", "level 14", "level 15"}

    'Analog input type
    Public analogInputTypeArray() As String = {"Off", "Fuel Percent", "Ignition Degrees"}

    'Charge Method type
    Public chargeMethodTypeArray() As String = {"Time (ms)", "Duty Cycle (%)"}

    'sensor channel for temperature
    Public sensorChannelArray() As String = {"Not Used", "Sensor #1", "Sensor #2", "Sensor #3"}
    ''' <summary>
    ''' The temperature channel list has three entries, while sensorChannelArray above has four;
    ''' both use "Not Used" at 0 and the first sensor at 1.
    ''' </summary>
    Public tempSensorChannelArray() As String = {"Not Used", "Temperature Sensor #1", "Temperature Sensor #2"}

    'sensor channel array for MAP and Baro
    Public baroChannelArray() As String = {"No Barometer", "Analog Map Channel", "Analog Input #1", "Analog Input #2", "Analog Input #3", "Analog Input #4", "Analog Input #5", "Analog Input #6", "Analog Input #7", "Analog Input #8", "Frequency Based Digital Input #1", "Frequency Based Digital Input #2", "Frequency Based Digital Input #3", "Frequency Based Digital Input #4", "Frequency Based Digital Input #5", "Frequency Based Digital Input #6", "Frequency Based Digital Input #7"}
    ''' <summary>
    ''' The MAP and barometer label lists have identical contents, so each MAP_SENSOR_TYPE code
    ''' below gives the same label in both. For example, MAP_SENSOR_TYPE_2_ATM is 3, which is the "2
    ''' Atm" entry. Changing one list without the other would make them differ.
    ''' </summary>
    Public mapSensorArray() As String = {"Not Used", "User Defined", "1 Atm - GM Sensor 16137039", "2 Atm - GM Sensor 16009886", "3 Atm - GM Sensor 16040749", "Yamaha #1", "Yamaha #2", "Kawasaki #1"}
    Public baroSensorArray() As String = {"Not Used", "User Defined", "1 Atm - GM Sensor 16137039", "2 Atm - GM Sensor 16009886", "3 Atm - GM Sensor 16040749", "Yamaha #1", "Yamaha #2", "Kawasaki #1"}
    Public MAP_SENSOR_TYPE_NONE = 0
    Public MAP_SENSOR_TYPE_USER_DEFINED = 1
    Public MAP_SENSOR_TYPE_1_ATM = 2
    Public MAP_SENSOR_TYPE_2_ATM = 3
    Public MAP_SENSOR_TYPE_3_ATM = 4
    Public MAP_SENSOR_TYPE_YAMAHA_1 = 5
    Public MAP_SENSOR_TYPE_YAHAHA_2 = 6
    Public MAP_SENSOR_TYPE_KAWASAKI_1 = 7

    ''' <summary>
    ''' The three MAF sensor codes just below match these positions, with "User Defined" at 0.
    ''' </summary>
    Public mafSensorTypeArray() As String = {"User Defined", "Ford Mustang", "EcoTec"}
    Public MAF_SENSOR_TYPE_USER_DEFINED = 0
    Public MAF_SENSOR_TYPE_MUSTANG = 1
    Public MAF_SENSOR_TYPE_ECOTEC = 2

    Public mafSensorChannelArray() As String = {"Not Used",
                                                 "Analog Input #1", "Analog Input #2", "Analog Input #3", "Analog Input #4", "Analog Input #5", "Analog Input #6", "Analog Input #7",
                                                 "Digital Input #1", "Digital Input #2", "Digital Input #3", "Digital Input #4", "Digital Input #5", "Digital Input #6", "Digital Input #7"}
    ''' <summary>
    ''' These codes follow mafSensorChannelArray: ANALOG_n equals n and DIGITAL_n equals n + 7, so
    ''' MAF_CHANNEL_DIGITAL_3 is 10.
    ''' </summary>
    Public MAF_CHANNEL_NONE = 0
    Public MAF_CHANNEL_ANALOG_1 = 1
    Public MAF_CHANNEL_ANALOG_2 = 2
    Public MAF_CHANNEL_ANALOG_3 = 3
    Public MAF_CHANNEL_ANALOG_4 = 4
    Public MAF_CHANNEL_ANALOG_5 = 5
    Public MAF_CHANNEL_ANALOG_6 = 6
    Public MAF_CHANNEL_ANALOG_7 = 7
    Public MAF_CHANNEL_DIGITAL_1 = 8
    Public MAF_CHANNEL_DIGITAL_2 = 9
    Public MAF_CHANNEL_DIGITAL_3 = 10
    Public MAF_CHANNEL_DIGITAL_4 = 11
    Public MAF_CHANNEL_DIGITAL_5 = 12
    Public MAF_CHANNEL_DIGITAL_6 = 13
    Public MAF_CHANNEL_DIGITAL_7 = 14

    ''' <summary>
    ''' Positions 0 to 10 are unsigned ranges from 0 up to 4 × 2^k. Positions 11 to 21 are signed
    ''' ranges with the same sizes, so index 11 + k covers ±4 × 2^k. For example, index 3 is "0 to
    ''' 32" and index 14 is "-32 to 32".
    ''' </summary>
    Public analogChannelRangeArray() As String = {"0 to 4", "0 to 8", "0 to 16", "0 to 32", "0 to 64", "0 to 128", "0 to 256", "0 to 512", "0 to 1024", "0 to 2048", "0 to 4096",
                                                            "-4 to 4", "-8 to 8", "-16 to 16", "-32 to 32", "-64 to 64", "-128 to 128", "-256 to 256", "-512 to 512", "-1024 to 1024", "-2048 to 2048", "-4096 to 4096"}
    ''' <summary>
    ''' This list, and the three label lists that follow, have no matching code fields in this file;
    ''' their positions are the only identifiers.
    ''' </summary>
    Public triggerFilterTypeArray() As String = {"Off", "level 1", "level 2", "level 3"}
    Public engineTypeArray() As String = {"Even Fire", "Odd Fire", "Two Stroke"}
    Public analogCutTypeArray() As String = {"Off", "Cut Ignition", "Cut Fuel Pump", "Cut Ignition / Fuel Pump"}
    Public analogCutChannelArray() As String = {"None", "Air Temp", "Coolant Temp", "Oil Pressure", "Fuel Pressure", "Analog Input #1", "Analog Input #2", "Analog Input #3"}


    ''' <summary>
    ''' Codes 0 to 14 match the positions in this list. The labels "Switch Input #1" and "#2" go
    ''' with the DIGITAL_INPUT_1 and DIGITAL_INPUT_2 codes, and "Coolant Temp" goes with WATER.
    ''' </summary>
    Public digitalOutputTypeArray() As String = {"Off", "Air Temp", "Coolant Temp", "RPM", "MAP", "TPS", "Oil Pressure", "Fuel Pressure",
                                                          "Switch Input #1", "Switch Input #2", "Always On", "Battery Voltage", "Analog Input #1", "Analog Input #2", "Analog Input #3"}
    Public DIGITAL_OUTPUT_TYPE_OFF = 0
    Public DIGITAL_OUTPUT_TYPE_AIR = 1
    Public DIGITAL_OUTPUT_TYPE_WATER = 2
    Public DIGITAL_OUTPUT_TYPE_RPM = 3
    Public DIGITAL_OUTPUT_TYPE_MAP = 4
    Public DIGITAL_OUTPUT_TYPE_TPS = 5
    Public DIGITAL_OUTPUT_TYPE_OIL_PRESSURE = 6
    Public DIGITAL_OUTPUT_TYPE_FUEL_PRESSURE = 7
    Public DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_1 = 8
    Public DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_2 = 9
    Public DIGITAL_OUTPUT_TYPE_ALWAYS_ON = 10
    Public DIGITAL_OUTPUT_TYPE_BATTERY_VOLTAGE = 11
    Public DIGITAL_OUTPUT_TYPE_ANALOG_1 = 12
    Public DIGITAL_OUTPUT_TYPE_ANALOG_2 = 13
    Public DIGITAL_OUTPUT_TYPE_ANALOG_3 = 14

    Public ANALOG_INPUT_TYPE_OFF = 0
    Public ANALOG_INPUT_TYPE_IGNITION = 1

    'PWM Input Type
    Public pwmTypeArray() As String = {"RPM", "TPS", "MAP", "Air Temp", "Coolant Temp", "Battery Voltage",
                                       "Analog Input #1", "Analog Input #2", "Analog Input #3", "Analog Input #4",
                                       "Analog Input #5", "Analog Input #6", "Analog Input #7", "Analog Input #8",
                                       "Analog Input #5 - Thermistor", "Analog Input #7 - Thermistor",
                                       "Frequency #1", "Frequency #2", "Frequency #3", "Frequency #4",
                                       "Time", "TC Ignition Comp", "IAC Position", "Barometer"}
    ''' <summary>
    ''' Codes 0 to 23 match the positions in pwmTypeArray. USER_1_TEMP (14) and USER_2_TEMP (15) are
    ''' the thermistor entries on analog inputs #5 and #7.
    ''' </summary>
    Public PWM_TYPE_RPM = 0
    Public PWM_TYPE_TPS = 1
    Public PWM_TYPE_MAP = 2
    Public PWM_TYPE_AIR_TEMP = 3
    Public PWM_TYPE_WATER_TEMP = 4
    Public PWM_TYPE_BATTERY_VOLT = 5
    Public PWM_TYPE_ANALOG_1 = 6
    Public PWM_TYPE_ANALOG_2 = 7
    Public PWM_TYPE_ANALOG_3 = 8
    Public PWM_TYPE_ANALOG_4 = 9
    Public PWM_TYPE_ANALOG_5 = 10
    Public PWM_TYPE_ANALOG_6 = 11
    Public PWM_TYPE_ANALOG_7 = 12
    Public PWM_TYPE_ANALOG_8 = 13
    Public PWM_TYPE_USER_1_TEMP = 14
    Public PWM_TYPE_USER_2_TEMP = 15
    Public PWM_TYPE_FREQ_1 = 16
    Public PWM_TYPE_FREQ_2 = 17
    Public PWM_TYPE_FREQ_3 = 18
    Public PWM_TYPE_FREQ_4 = 19
    Public PWM_TYPE_TIME = 20
    Public PWM_TYPE_TRACTION_CONTROL_IGNITION = 21
    Public PWM_TYPE_IAC = 22
    Public PWM_TYPE_BAROMETER = 23
    Public pwmClosedLoopTypeArray() As String = {"Analog Input #1", "Analog Input #2", "Analog Input #3", "Analog Input #4",
                                       "Analog Input #5", "Analog Input #6", "Analog Input #7", "Analog Input #8",
                                       "User Input #1", "User Input #2", "User Input #3", "User Input #4",
                                       "User Input #5", "User Input #6", "User Input #7", "User Input #8",
                                       "TPS", "MAP", "Coolant Temp", "Air Temp", "RPM"}
    ''' <summary>
    ''' This list has no "none" code: ANALOG_1 starts at 0, USER_n equals n + 7, and TPS through RPM
    ''' fill 16 to 20.
    ''' </summary>
    Public PWM_CLOSED_LOOP_TYPE_ANALOG_1 = 0
    Public PWM_CLOSED_LOOP_TYPE_ANALOG_2 = 1
    Public PWM_CLOSED_LOOP_TYPE_ANALOG_3 = 2
    Public PWM_CLOSED_LOOP_TYPE_ANALOG_4 = 3
    Public PWM_CLOSED_LOOP_TYPE_ANALOG_5 = 4
    Public PWM_CLOSED_LOOP_TYPE_ANALOG_6 = 5
    Public PWM_CLOSED_LOOP_TYPE_ANALOG_7 = 6
    Public PWM_CLOSED_LOOP_TYPE_ANALOG_8 = 7
    Public PWM_CLOSED_LOOP_TYPE_USER_1 = 8
    Public PWM_CLOSED_LOOP_TYPE_USER_2 = 9
    Public PWM_CLOSED_LOOP_TYPE_USER_3 = 10
    Public PWM_CLOSED_LOOP_TYPE_USER_4 = 11
    Public PWM_CLOSED_LOOP_TYPE_USER_5 = 12
    Public PWM_CLOSED_LOOP_TYPE_USER_6 = 13
    Public PWM_CLOSED_LOOP_TYPE_USER_7 = 14
    Public PWM_CLOSED_LOOP_TYPE_USER_8 = 15
    Public PWM_CLOSED_LOOP_TYPE_TPS = 16
    Public PWM_CLOSED_LOOP_TYPE_MAP = 17
    Public PWM_CLOSED_LOOP_TYPE_WATER = 18
    Public PWM_CLOSED_LOOP_TYPE_AIR = 19
    Public PWM_CLOSED_LOOP_TYPE_RPM = 20

    ''' <summary>
    ''' "Ignore" takes position 0, so for the sources the two lists share (RPM through Frequency
    ''' #4), each arm code is one more than the PWM_TYPE code: RPM is 0 there and 1 here, and
    ''' Frequency #4 is 19 there and 20 here. Digital inputs 1 to 7 take positions 21 to 27, and
    ''' this list has no Time, traction control, IAC or barometer entries.
    ''' </summary>
    Public pwmArmStartTypeArray() As String = {"Ignore", "RPM", "TPS", "MAP", "Air Temp", "Coolant Temp", "Battery Voltage",
                                       "Analog Input #1", "Analog Input #2", "Analog Input #3", "Analog Input #4",
                                       "Analog Input #5", "Analog Input #6", "Analog Input #7", "Analog Input #8",
                                       "Analog Input #5 - Thermistor", "Analog Input #7 - Thermistor",
                                       "Frequency #1", "Frequency #2", "Frequency #3", "Frequency #4",
                                       "Digital Input #1", "Digital Input #2", "Digital Input #3", "Digital Input #4",
                                       "Digital Input #5", "Digital Input #6", "Digital Input #7"}
    ''' <summary>
    ''' Code 0 is named ALWAYS, while its label in pwmArmStartTypeArray reads "Ignore".
    ''' </summary>
    Public PWM_ARM_START_TYPE_ALWAYS = 0
    Public PWM_ARM_START_TYPE_RPM = 1
    Public PWM_ARM_START_TYPE_TPS = 2
    Public PWM_ARM_START_TYPE_MAP = 3
    Public PWM_ARM_START_TYPE_AIR = 4
    Public PWM_ARM_START_TYPE_WATER = 5
    Public PWM_ARM_START_TYPE_BAT = 6
    Public PWM_ARM_START_TYPE_ANALOG_1 = 7
    Public PWM_ARM_START_TYPE_ANALOG_2 = 8
    Public PWM_ARM_START_TYPE_ANALOG_3 = 9
    Public PWM_ARM_START_TYPE_ANALOG_4 = 10
    Public PWM_ARM_START_TYPE_ANALOG_5 = 11
    Public PWM_ARM_START_TYPE_ANALOG_6 = 12
    Public PWM_ARM_START_TYPE_ANALOG_7 = 13
    Public PWM_ARM_START_TYPE_ANALOG_8 = 14
    Public PWM_ARM_START_TYPE_USER_TEMP_1 = 15
    Public PWM_ARM_START_TYPE_USER_TEMP_2 = 16
    Public PWM_ARM_START_TYPE_FREQ_1 = 17
    Public PWM_ARM_START_TYPE_FREQ_2 = 18
    Public PWM_ARM_START_TYPE_FREQ_3 = 19
    Public PWM_ARM_START_TYPE_FREQ_4 = 20
    Public PWM_ARM_START_TYPE_DIGITAL_IN_1 = 21
    Public PWM_ARM_START_TYPE_DIGITAL_IN_2 = 22
    Public PWM_ARM_START_TYPE_DIGITAL_IN_3 = 23
    Public PWM_ARM_START_TYPE_DIGITAL_IN_4 = 24
    Public PWM_ARM_START_TYPE_DIGITAL_IN_5 = 25
    Public PWM_ARM_START_TYPE_DIGITAL_IN_6 = 26
    Public PWM_ARM_START_TYPE_DIGITAL_IN_7 = 27

    ''' <summary>
    ''' Four PWM state codes, 0 to 3, with no label list.
    ''' </summary>
    Public PWM_STATE_OFF = 0
    Public PWM_STATE_ARMED = 1
    Public PWM_STATE_START = 2
    Public PWM_STATE_ON = 3

    Public pwmDirectionArray() As String = {"Increases Value", "Decreases Value"}

    ''' <summary>
    ''' The H-bridge codes match the positions in hbridgeTypeArray, with "Not Used" at 0.
    ''' </summary>
    Public HBRIDGE_TYPE_OFF = 0
    Public HBRIDGE_TYPE_RPM = 1
    Public HBRIDGE_TYPE_TPS = 2
    Public HBRIDGE_TYPE_MAP = 3
    Public hbridgeTypeArray() As String = {"Not Used", "RPM", "TPS", "MAP"}

    ''' <summary>
    ''' The comparison codes match the two entries of hbridgeLogicArray.
    ''' </summary>
    Public HBRIDGE_LOGIC_GREATER = 0
    Public HBRIDGE_LOGIC_LESS = 1
    Public hbridgeLogicArray() As String = {"Greater Than", "Less Than"}

    ''' <summary>
    ''' For outputs 1 to 8, the code is the PWM output number minus 1. STEPPER (8) is labelled "Four
    ''' Wire Stepper", STAR (9) is labelled "Five Wire Stepper", and NOT_USED is the last code, 11,
    ''' rather than 0.
    ''' </summary>
    Public IAC_TYPE_PWM_0 = 0
    Public IAC_TYPE_PWM_1 = 1
    Public IAC_TYPE_PWM_2 = 2
    Public IAC_TYPE_PWM_3 = 3
    Public IAC_TYPE_PWM_4 = 4
    Public IAC_TYPE_PWM_5 = 5
    Public IAC_TYPE_PWM_6 = 6
    Public IAC_TYPE_PWM_7 = 7
    Public IAC_TYPE_STEPPER = 8
    Public IAC_TYPE_STAR = 9
    Public IAC_TYPE_THREE_WIRE = 10
    Public IAC_TYPE_NOT_USED = 11

    Public iacOutputTypeArray() As String = {"PWM Digital Output #1", "PWM Digital Output #2", "PWM Digital Output #3", "PWM Digital Output #4", "PWM Digital Output #5", "PWM Digital Output #6", "PWM Digital Output #7", "PWM Digital Output #8", "Four Wire Stepper", "Five Wire Stepper", "Three Wire PWM", "Not Used"}

    ''' <summary>
    ''' DECREASE is 0 and INCREASE is 1, which matches iacDirectionTypeArray, where the decrease
    ''' label comes first.
    ''' </summary>
    Public IAC_SPEED_INCREASE = 1
    Public IAC_SPEED_DECREASE = 0
    Public iacDirectionTypeArray() As String = {"Decreases Idle Speed", "Increases Idle Speed"}

    ''' <summary>
    ''' Coolant is 0 and air is 1; USER_n equals n + 1, which matches iacTempTypeArray.
    ''' </summary>
    Public IAC_TEMP_TYPE_WATER = 0
    Public IAC_TEMP_TYPE_AIR = 1
    Public IAC_TEMP_TYPE_USER_1 = 2
    Public IAC_TEMP_TYPE_USER_2 = 3
    Public IAC_TEMP_TYPE_USER_3 = 4
    Public IAC_TEMP_TYPE_USER_4 = 5
    Public IAC_TEMP_TYPE_USER_5 = 6
    Public IAC_TEMP_TYPE_USER_6 = 7
    Public IAC_TEMP_TYPE_USER_7 = 8
    Public IAC_TEMP_TYPE_USER_8 = 9
    Public iacTempTypeArray() As String = {"Coolant Temp", "Air Temp", "User Input #1", "User Input #2", "User Input #3", "User Input #4",
                                                       "User Input #5", "User Input #6", "User Input #7", "User Input #8"}
    ''' <summary>
    ''' The load codes match the positions in iacLoadTypeArray; MAF is 2.
    ''' </summary>
    Public IAC_LOAD_TYPE_TPS = 0
    Public IAC_LOAD_TYPE_MAP = 1
    Public IAC_LOAD_TYPE_MAF = 2
    Public iacLoadTypeArray() As String = {"TPS", "MAP", "MAF Load"}

    ''' <summary>
    ''' The two mode codes index iacModeTypeArray.
    ''' </summary>
    Public IAC_MODE_MANUAL = 0
    Public IAC_MODE_RPM_CONTROL = 1
    Public iacModeTypeArray() As String = {"Manual", "RPM Control"}

    ''' <summary>
    ''' Power codes 0 to 2 match iacPowerLevelArray: always on, then off 0.1 s or 1.0 s after a
    ''' move.
    ''' </summary>
    Public IAC_POWER_LEVEL_ON = 0
    Public IAC_POWER_LEVEL_OFF_AFTER_100_MS = 1
    Public IAC_POWER_LEVEL_OFF_AFTER_1000_MS = 2
    Public iacPowerLevelArray() As String = {"Always On", "Off 0.1 sec after move", "Off 1.0 sec after move"}

    ''' <summary>
    ''' The rate halves with each code: code k gives 400 / 2^k steps per second, so code 3 gives 50.
    ''' Labels below 100 start with a space so they line up.
    ''' </summary>
    Public IAC_STEP_RATE_400 = 0
    Public IAC_STEP_RATE_200 = 1
    Public IAC_STEP_RATE_100 = 2
    Public IAC_STEP_RATE_050 = 3
    Public IAC_STEP_RATE_025 = 4
    Public iacStepRateArray() As String = {"400 steps/sec", "200 steps/sec", "100 steps/sec", " 50 steps/sec", " 25 steps/sec"}

    ''' <summary>
    ''' DIGITAL_IN_n equals n, ANALOG_n equals n + 7, and FREQ_n equals n + 15, which matches the
    ''' positions in iacDisableChannelArray; 0 means none.
    ''' </summary>
    Public IAC_DISABLE_CHANNEL_NONE = 0
    Public IAC_DISABLE_CHANNEL_DIGITAL_IN_1 = 1
    Public IAC_DISABLE_CHANNEL_DIGITAL_IN_2 = 2
    Public IAC_DISABLE_CHANNEL_DIGITAL_IN_3 = 3
    Public IAC_DISABLE_CHANNEL_DIGITAL_IN_4 = 4
    Public IAC_DISABLE_CHANNEL_DIGITAL_IN_5 = 5
    Public IAC_DISABLE_CHANNEL_DIGITAL_IN_6 = 6
    Public IAC_DISABLE_CHANNEL_DIGITAL_IN_7 = 7
    Public IAC_DISABLE_CHANNEL_ANALOG_1 = 8
    Public IAC_DISABLE_CHANNEL_ANALOG_2 = 9
    Public IAC_DISABLE_CHANNEL_ANALOG_3 = 10
    Public IAC_DISABLE_CHANNEL_ANALOG_4 = 11
    Public IAC_DISABLE_CHANNEL_ANALOG_5 = 12
    Public IAC_DISABLE_CHANNEL_ANALOG_6 = 13
    Public IAC_DISABLE_CHANNEL_ANALOG_7 = 14
    Public IAC_DISABLE_CHANNEL_ANALOG_8 = 15
    Public IAC_DISABLE_CHANNEL_FREQ_1 = 16
    Public IAC_DISABLE_CHANNEL_FREQ_2 = 17
    Public IAC_DISABLE_CHANNEL_FREQ_3 = 18
    Public IAC_DISABLE_CHANNEL_FREQ_4 = 19
    Public iacDisableChannelArray() As String = {"Not Used", "Digital Input #1", "Digital Input #2", "Digital Input #3", "Digital Input #4", "Digital Input #5", "Digital Input #6", "Digital Input #7",
                                                                "Analog #1", "Analog #2", "Analog #3", "Analog #4", "Analog #5", "Analog #6", "Analog #7", "Analog #8",
                                                                "Frequency 1", "Frequency 2", "Frequency 3", "Frequency 4"}

    ''' <summary>
    ''' The three range extender codes match iacRangeExtenderArray, with Off at 0.
    ''' </summary>
    Public IAC_RANGE_ENTENDER_OFF = 0
    Public IAC_RANGE_ENTENDER_LOW = 1
    Public IAC_RANGE_ENTENDER_HIGH = 2
    Public iacRangeExtenderArray() As String = {"Off", "Low", "High"}


    ''' <summary>
    ''' The layout matches the disable channels, without the frequency entries: 0 is none, digital
    ''' inputs are 1 to 7, and analog inputs are 8 to 15.
    ''' </summary>
    Public IAC_BUMP_INPUT_NONE = 0
    Public IAC_BUMP_INPUT_DIGITAL_1 = 1
    Public IAC_BUMP_INPUT_DIGITAL_2 = 2
    Public IAC_BUMP_INPUT_DIGITAL_3 = 3
    Public IAC_BUMP_INPUT_DIGITAL_4 = 4
    Public IAC_BUMP_INPUT_DIGITAL_5 = 5
    Public IAC_BUMP_INPUT_DIGITAL_6 = 6
    Public IAC_BUMP_INPUT_DIGITAL_7 = 7
    Public IAC_BUMP_INPUT_ANALOG_1 = 8
    Public IAC_BUMP_INPUT_ANALOG_2 = 9
    Public IAC_BUMP_INPUT_ANALOG_3 = 10
    Public IAC_BUMP_INPUT_ANALOG_4 = 11
    Public IAC_BUMP_INPUT_ANALOG_5 = 12
    Public IAC_BUMP_INPUT_ANALOG_6 = 13
    Public IAC_BUMP_INPUT_ANALOG_7 = 14
    Public IAC_BUMP_INPUT_ANALOG_8 = 15
    Public IacBumpInputArray() As String = {"Not Used", "Digital Input #1", "Digital Input #2", "Digital Input #3", "Digital Input #4", "Digital Input #5", "Digital Input #6", "Digital Input #7", "Analog Input #1", "Analog Input #2", "Analog Input #3", "Analog Input #4", "Analog Input #5", "Analog Input #6", "Analog Input #7", "Analog Input #8"}

    ''' <summary>
    ''' Unlike the bump inputs, code 0 here selects Digital Output #1: DIGITAL_n equals n − 1, and
    ''' NONE is the last code, 10. Do not treat zero as "unused" for this group.
    ''' </summary>
    Public IAC_BUMP_OUTPUT_DIGITAL_1 = 0
    Public IAC_BUMP_OUTPUT_DIGITAL_2 = 1
    Public IAC_BUMP_OUTPUT_DIGITAL_3 = 2
    Public IAC_BUMP_OUTPUT_DIGITAL_4 = 3
    Public IAC_BUMP_OUTPUT_DIGITAL_5 = 4
    Public IAC_BUMP_OUTPUT_DIGITAL_6 = 5
    Public IAC_BUMP_OUTPUT_DIGITAL_7 = 6
    Public IAC_BUMP_OUTPUT_DIGITAL_8 = 7
    Public IAC_BUMP_OUTPUT_DIGITAL_9 = 8
    Public IAC_BUMP_OUTPUT_DIGITAL_10 = 9
    Public IAC_BUMP_OUTPUT_NONE = 10
    Public IacBumpOutputArray() As String = {"Digital Output #1", "Digital Output #2", "Digital Output #3", "Digital Output #4", "Digital Output #5", "Digital Output #6", "Digital Output #7", "Digital Output #8", "Digital Output #9", "Digital Output #10", "Not Used"}

    ''' <summary>
    ''' Coolant is 0 and air is 1; USER_n equals n + 1 and is labelled "Analog Input #n" in
    ''' startingTempTypeArray.
    ''' </summary>
    Public STARTING_TEMP_TYPE_WATER = 0
    Public STARTING_TEMP_TYPE_AIR = 1
    Public STARTING_TEMP_TYPE_USER_1 = 2
    Public STARTING_TEMP_TYPE_USER_2 = 3
    Public STARTING_TEMP_TYPE_USER_3 = 4
    Public STARTING_TEMP_TYPE_USER_4 = 5
    Public STARTING_TEMP_TYPE_USER_5 = 6
    Public STARTING_TEMP_TYPE_USER_6 = 7
    Public STARTING_TEMP_TYPE_USER_7 = 8
    Public STARTING_TEMP_TYPE_USER_8 = 9
    Public startingTempTypeArray() As String = {"Coolant Temp", "Air Temp", "Analog Input #1", "Analog Input #2", "Analog Input #3", "Analog Input #4",
                                                       "Analog Input #5", "Analog Input #6", "Analog Input #7", "Analog Input #8"}

    ''' <summary>
    ''' Same numbering and labels as the starting temperature group above.
    ''' </summary>
    Public ACCEL_TEMP_TYPE_WATER = 0
    Public ACCEL_TEMP_TYPE_AIR = 1
    Public ACCEL_TEMP_TYPE_USER_1 = 2
    Public ACCEL_TEMP_TYPE_USER_2 = 3
    Public ACCEL_TEMP_TYPE_USER_3 = 4
    Public ACCEL_TEMP_TYPE_USER_4 = 5
    Public ACCEL_TEMP_TYPE_USER_5 = 6
    Public ACCEL_TEMP_TYPE_USER_6 = 7
    Public ACCEL_TEMP_TYPE_USER_7 = 8
    Public ACCEL_TEMP_TYPE_USER_8 = 9
    Public accelTempTypeArray() As String = {"Coolant Temp", "Air Temp", "Analog Input #1", "Analog Input #2", "Analog Input #3", "Analog Input #4",
                                                       "Analog Input #5", "Analog Input #6", "Analog Input #7", "Analog Input #8"}

    ''' <summary>
    ''' TPS is 0 and MAP is 1, matching accelTypeArray.
    ''' </summary>
    Public ACCEL_TYPE_TPS = 0
    Public ACCEL_TYPE_MAP = 1
    Public accelTypeArray() As String = {"TPS", "MAP"}

    ''' <summary>
    ''' NONE comes first here, so each source is one higher than in the starting and accel
    ''' temperature groups: coolant is 1 instead of 0, and USER_n equals n + 2.
    ''' </summary>
    Public LAMBDA_TEMP_TYPE_NONE = 0
    Public LAMBDA_TEMP_TYPE_WATER = 1
    Public LAMBDA_TEMP_TYPE_AIR = 2
    Public LAMBDA_TEMP_TYPE_USER_1 = 3
    Public LAMBDA_TEMP_TYPE_USER_2 = 4
    Public LAMBDA_TEMP_TYPE_USER_3 = 5
    Public LAMBDA_TEMP_TYPE_USER_4 = 6
    Public LAMBDA_TEMP_TYPE_USER_5 = 7
    Public LAMBDA_TEMP_TYPE_USER_6 = 8
    Public LAMBDA_TEMP_TYPE_USER_7 = 9
    Public LAMBDA_TEMP_TYPE_USER_8 = 10
    Public lambdaTempTypeArray() As String = {"Not Used", "Coolant Temp", "Air Temp", "Analog Input #1", "Analog Input #2", "Analog Input #3", "Analog Input #4",
                                                       "Analog Input #5", "Analog Input #6", "Analog Input #7", "Analog Input #8"}

    ''' <summary>
    ''' Same layout as the bump outputs: DIGITAL_n equals n − 1, and NONE (10) is last.
    ''' </summary>
    Public OIL_INJECTION_OUTPUT_DIGITAL_1 = 0
    Public OIL_INJECTION_OUTPUT_DIGITAL_2 = 1
    Public OIL_INJECTION_OUTPUT_DIGITAL_3 = 2
    Public OIL_INJECTION_OUTPUT_DIGITAL_4 = 3
    Public OIL_INJECTION_OUTPUT_DIGITAL_5 = 4
    Public OIL_INJECTION_OUTPUT_DIGITAL_6 = 5
    Public OIL_INJECTION_OUTPUT_DIGITAL_7 = 6
    Public OIL_INJECTION_OUTPUT_DIGITAL_8 = 7
    Public OIL_INJECTION_OUTPUT_DIGITAL_9 = 8
    Public OIL_INJECTION_OUTPUT_DIGITAL_10 = 9
    Public OIL_INJECTION_OUTPUT_NONE = 10
    Public OilInjectionOutputArray() As String = {"Digital Output #1", "Digital Output #2", "Digital Output #3", "Digital Output #4", "Digital Output #5", "Digital Output #6", "Digital Output #7", "Digital Output #8", "Digital Output #9", "Digital Output #10", "Not Used"}

    ''' <summary>
    ''' Again, code 0 selects Digital Output #1, and NONE (10) is the last position in
    ''' speedoOutputArray.
    ''' </summary>
    Public SPEEDO_OUTPUT_DIGITAL_1 = 0
    Public SPEEDO_OUTPUT_DIGITAL_2 = 1
    Public SPEEDO_OUTPUT_DIGITAL_3 = 2
    Public SPEEDO_OUTPUT_DIGITAL_4 = 3
    Public SPEEDO_OUTPUT_DIGITAL_5 = 4
    Public SPEEDO_OUTPUT_DIGITAL_6 = 5
    Public SPEEDO_OUTPUT_DIGITAL_7 = 6
    Public SPEEDO_OUTPUT_DIGITAL_8 = 7
    Public SPEEDO_OUTPUT_DIGITAL_9 = 8
    Public SPEEDO_OUTPUT_DIGITAL_10 = 9
    Public SPEEDO_OUTPUT_NONE = 10
    Public speedoOutputArray() As String = {"Digital Output #1", "Digital Output #2", "Digital Output #3", "Digital Output #4", "Digital Output #5", "Digital Output #6", "Digital Output #7", "Digital Output #8", "Digital Output #9", "Digital Output #10", "Not Used"}

    ''' <summary>
    ''' The SPEEDO_CHANNEL codes 0 to 4 below match these positions, with 0 as "Not Used".
    ''' </summary>
    Public speedoFrequencyTypeArray() As String = {"Not Used", "Digital Input #1", "Digital Input #2", "Digital Input #3", "Digital Input #4"}

    Public SPEEDO_CHANNEL_OFF = 0
    Public SPEEDO_CHANNEL_1 = 1
    Public SPEEDO_CHANNEL_2 = 2
    Public SPEEDO_CHANNEL_3 = 3
    Public SPEEDO_CHANNEL_4 = 4

    ''' <summary>
    ''' The two user input types index userInputTypeArray.
    ''' </summary>
    Public USER_TYPE_MODIFY_IGNITION = 0
    Public USER_TYPE_CUT_IGNITION_PERCENT = 1
    Public userInputTypeArray() As String = {"Modify Ignition", "Cut Ignition Percent"}

    ''' <summary>
    ''' These two lists have the same contents but are separate arrays, so editing one does not
    ''' change the other. USER_CHANNEL codes 0 to 5 below match both.
    ''' </summary>
    Public userInputChannelArray() As String = {"Not Defined", "TPS", "MAP", "RPM", "Oil Pressure", "Fuel Pressure"}
    Public userInputChannelArrayShort() As String = {"Not Defined", "TPS", "MAP", "RPM", "Oil Pressure", "Fuel Pressure"}

    Public USER_CHANNEL_NONE = 0
    Public USER_CHANNEL_TPS = 1
    Public USER_CHANNEL_MAP = 2
    Public USER_CHANNEL_RPM = 3
    Public USER_CHANNEL_OIL_PRESSURE = 4
    Public USER_CHANNEL_FUEL_PRESSURE = 5

    ''' <summary>
    ''' The label at index i starts with the code i + 11, so index 0 is "11 - …" and index 4 is "15
    ''' - …".
    ''' </summary>
    Public infoLightArray() As String = {"11 - Coil Over Current", "12 - Air Temperature Out of Range", "13 - Coolant Temperature Out of Range",
                                                   "14 - TPS Out of Range", "15 - MAP Out of Range"}

    ''' <summary>
    ''' The state values 1, 2 and 4 are separate single bits, so they can be combined with Or and
    ''' tested with And without overlapping. The channel codes that follow have digital input n at n
    ''' − 1 and analog input n at n + 6, then TPS 15, MAP 16, MAF 17 and RPM 18, matching
    ''' lcChannelArray.
    ''' </summary>
    Public LC_STATE_ARMED = 1
    Public LC_STATE_START = 2
    Public LC_STATE_RUNNING = 4
    Public LC_CHANNEL_DIGITAL_INPUT_1 = 0
    Public LC_CHANNEL_DIGITAL_INPUT_2 = 1
    Public LC_CHANNEL_DIGITAL_INPUT_3 = 2
    Public LC_CHANNEL_DIGITAL_INPUT_4 = 3
    Public LC_CHANNEL_DIGITAL_INPUT_5 = 4
    Public LC_CHANNEL_DIGITAL_INPUT_6 = 5
    Public LC_CHANNEL_DIGITAL_INPUT_7 = 6
    Public LC_CHANNEL_ANALOG_1 = 7
    Public LC_CHANNEL_ANALOG_2 = 8
    Public LC_CHANNEL_ANALOG_3 = 9
    Public LC_CHANNEL_ANALOG_4 = 10
    Public LC_CHANNEL_ANALOG_5 = 11
    Public LC_CHANNEL_ANALOG_6 = 12
    Public LC_CHANNEL_ANALOG_7 = 13
    Public LC_CHANNEL_ANALOG_8 = 14
    Public LC_CHANNEL_TPS = 15
    Public LC_CHANNEL_MAP = 16
    Public LC_CHANNEL_MAF = 17
    Public LC_CHANNEL_RPM = 18
    Public lcChannelArray() As String = {"Digital Input #1", "Digital Input #2", "Digital Input #3", "Digital Input #4", "Digital Input #5", "Digital Input #6", "Digital Input #7",
                                         "Analog Input #1", "Analog Input #2", "Analog Input #3", "Analog Input #4", "Analog Input #5", "Analog Input #6", "Analog Input #7", "Analog Input #8",
                                         "TPS", "MAP", "MAF Load", "RPM"}
    ''' <summary>
    ''' Cut types 0 to 2 match lcTypeArray.
    ''' </summary>
    Public LC_TYPE_IGNITION = 0
    Public LC_TYPE_FUEL = 1
    Public LC_TYPE_FUEL_IGNITION = 2
    Public lcTypeArray() As String = {"Cut Ignition", "Cut Fuel", "Cut Fuel and Ignition"}

    ''' <summary>
    ''' Same single-bit state values as the LC group above.
    ''' </summary>
    Public AL_STATE_ARMED = 1
    Public AL_STATE_START = 2
    Public AL_STATE_RUNNING = 4
    ''' <summary>
    ''' NOT_USED is 0; USER_1 (3) and USER_2 (4) are the thermistor entries on inputs #5 and #7 in
    ''' alTempTypeArray.
    ''' </summary>
    Public AL_TEMP_NOT_USED = 0
    Public AL_TEMP_TYPE_WATER = 1
    Public AL_TEMP_TYPE_AIR = 2
    Public AL_TEMP_TYPE_USER_1 = 3
    Public AL_TEMP_TYPE_USER_2 = 4
    Public alTempTypeArray() As String = {"Not Used", "Coolant Temp", "Air Temp", "User Input #5 - Thermistor", "User Input #7 - Thermistor"}

    ''' <summary>
    ''' The TC_CHANNEL codes 0 to 4 below match these positions, with 0 as "Not Used".
    ''' </summary>
    Public tcFrequencyTypeArray() As String = {"Not Used", "Digital Input #1", "Digital Input #2", "Digital Input #3", "Digital Input #4"}
    Public TC_CHANNEL_OFF = 0
    Public TC_CHANNEL_1 = 1
    Public TC_CHANNEL_2 = 2
    Public TC_CHANNEL_3 = 3
    Public TC_CHANNEL_4 = 4
    Public tcTypeArray() As String = {"Driven Wheel Speed Rate of Change", "Driven Wheel Speed vs Non-Driven Wheel Speed"}
    ''' <summary>
    ''' RATE (0) is the driven-wheel rate of change, and SLIP (1) compares driven and non-driven
    ''' wheel speeds, as listed in tcTypeArray.
    ''' </summary>
    Public TC_TYPE_RATE = 0
    Public TC_TYPE_SLIP = 1

    ''' <summary>
    ''' Only the armed state has a code in this group.
    ''' </summary>
    Public TC_STATE_ARMED = 1

    Public tcDesiredTypeArray() As String = {"RPM", "TPS", "MAP", "Driven Wheel Speed", "Non-Drivern Wheel Speed",
                                             "Analog Input #1", "Analog Input #2", "Analog Input #3", "Analog Input #4",
                                             "Analog Input #5", "Analog Input#6", "Analog Input #7", "Analog Input #8"}
    ''' <summary>
    ''' Codes 0 to 12 follow tcDesiredTypeArray; ANALOG_n equals n + 4.
    ''' </summary>
    Public TC_DESIRED_TYPE_RPM = 0
    Public TC_DESIRED_TYPE_TPS = 1
    Public TC_DESIRED_TYPE_MAP = 2
    Public TC_DESIRED_TYPE_DRIVEN_WHEEL = 3
    Public TC_DESIRED_TYPE_NON_DRIVEN_WHEEL = 4
    Public TC_DESIRED_TYPE_ANALOG_1 = 5
    Public TC_DESIRED_TYPE_ANALOG_2 = 6
    Public TC_DESIRED_TYPE_ANALOG_3 = 7
    Public TC_DESIRED_TYPE_ANALOG_4 = 8
    Public TC_DESIRED_TYPE_ANALOG_5 = 9
    Public TC_DESIRED_TYPE_ANALOG_6 = 10
    Public TC_DESIRED_TYPE_ANALOG_7 = 11
    Public TC_DESIRED_TYPE_ANALOG_8 = 12

    ''' <summary>
    ''' The same numbering as the first fifteen LC channel codes: digital input n at n − 1, and
    ''' analog input n at n + 6.
    ''' </summary>
    Public SL_CHANNEL_DIGITAL_INPUT_1 = 0
    Public SL_CHANNEL_DIGITAL_INPUT_2 = 1
    Public SL_CHANNEL_DIGITAL_INPUT_3 = 2
    Public SL_CHANNEL_DIGITAL_INPUT_4 = 3
    Public SL_CHANNEL_DIGITAL_INPUT_5 = 4
    Public SL_CHANNEL_DIGITAL_INPUT_6 = 5
    Public SL_CHANNEL_DIGITAL_INPUT_7 = 6
    Public SL_CHANNEL_ANALOG_1 = 7
    Public SL_CHANNEL_ANALOG_2 = 8
    Public SL_CHANNEL_ANALOG_3 = 9
    Public SL_CHANNEL_ANALOG_4 = 10
    Public SL_CHANNEL_ANALOG_5 = 11
    Public SL_CHANNEL_ANALOG_6 = 12
    Public SL_CHANNEL_ANALOG_7 = 13
    Public SL_CHANNEL_ANALOG_8 = 14
    Public slChannelArray() As String = {"Digital Input #1", "Digital Input #2", "Digital Input #3", "Digital Input #4", "Digital Input #5", "Digital Input #6", "Digital Input #7",
                                         "Analog Input #1", "Analog Input #2", "Analog Input #3", "Analog Input #4", "Analog Input #5", "Analog Input #6", "Analog Input #7", "Analog Input #8"}
    ''' <summary>
    ''' Types 0 to 4 match slTypeArray; the two percent-cut options are 3 and 4.
    ''' </summary>
    Public SL_TYPE_IGNITION = 0
    Public SL_TYPE_FUEL = 1
    Public SL_TYPE_FUEL_IGNITION = 2
    Public SL_TYPE_IGNITION_CUT = 3
    Public SL_TYPE_IGNITION_CUT_FUEL = 4
    Public slTypeArray() As String = {"Cut Ignition", "Cut Fuel", "Cut Fuel and Ignition", "Ignition Percent Cut", "Ignition Percent Cut and Fuel Cut"}
    Public slFrequencyTypeArray() As String = {"Not Defined", "Digital Input #1", "Digital Input #2", "Digital Input #3", "Digital Input #4"}
    ''' <summary>
    ''' This second SL channel group indexes slFrequencyTypeArray, not slChannelArray. SL_CHANNEL_1
    ''' has the same value as SL_CHANNEL_DIGITAL_INPUT_2, so what a stored value means depends on
    ''' which list it belongs to.
    ''' </summary>
    Public SL_CHANNEL_NOT_DEFINED = 0
    Public SL_CHANNEL_1 = 1
    Public SL_CHANNEL_2 = 2
    Public SL_CHANNEL_3 = 3
    Public SL_CHANNEL_4 = 4


    Public etcSensorTypeArray() As String = {"Not Defined", "Analog", "PWM"}
    ''' <summary>
    ''' The sensor codes match etcSensorTypeArray, with "Not Defined" at 0.
    ''' </summary>
    Public ETC_SENSOR_TYPE_NOT_DEFINED = 0
    Public ETC_SENSOR_TYPE_ANALOG = 1
    Public ETC_SENSOR_TYPE_PWM = 2
    Public etcPriSecTypeArray() As String = {"Not Used", "Digital Input #1", "Digital Input #2", "Digital Input #3", "Digital Input #4",
                                             "Digital Input #5", "Digital Input #6", "Digital Input #7"}


    ''' <summary>
    ''' Channel n equals n and names Digital Input #n in etcPriSecTypeArray; 0 means not used.
    ''' </summary>
    Public ETC_PRI_SEC_CHANNEL_NOT_DEFINED = 0
    Public ETC_PRI_SEC_CHANNEL_1 = 1
    Public ETC_PRI_SEC_CHANNEL_2 = 2
    Public ETC_PRI_SEC_CHANNEL_3 = 3
    Public ETC_PRI_SEC_CHANNEL_4 = 4
    Public ETC_PRI_SEC_CHANNEL_5 = 5
    Public ETC_PRI_SEC_CHANNEL_6 = 6
    Public ETC_PRI_SEC_CHANNEL_7 = 7

    ''' <summary>
    ''' The bus rate doubles with each code from 1 to 4 (125, 250, 500 and 1000 kbit/s), and 0 turns
    ''' it off.
    ''' </summary>
    Public CAN_BUS_RATE_OFF = 0
    Public CAN_BUS_RATE_125_K = 1
    Public CAN_BUS_RATE_250_K = 2
    Public CAN_BUS_RATE_500_K = 3
    Public CAN_BUS_RATE_1000_K = 4
    Public canBusRateArray() As String = {"Off", "125 kbit/sec", "250 kbit/sec", "500 kbit/sec", "1000 kbit/sec"}
    Public canBusChannelArray() As String = {"Not Definded", "User #1", "User #2", "User #3", "User #4", "User #5", "User #6", "User #7", "User #8"}

    ''' <summary>
    ''' USER_n equals n, which matches the positions in canBusChannelArray; 0 means none.
    ''' </summary>
    Public CAN_BUS_CHANNAL_NONE = 0
    Public CAN_BUS_CHANNAL_USER_1 = 1
    Public CAN_BUS_CHANNAL_USER_2 = 2
    Public CAN_BUS_CHANNAL_USER_3 = 3
    Public CAN_BUS_CHANNAL_USER_4 = 4
    Public CAN_BUS_CHANNAL_USER_5 = 5
    Public CAN_BUS_CHANNAL_USER_6 = 6
    Public CAN_BUS_CHANNAL_USER_7 = 7
    Public CAN_BUS_CHANNAL_USER_8 = 8

    ''' <summary>
    ''' Each feature is identified by its position, from "Setup Engine" at 0 to "CAN Bus" at 16. A
    ''' new feature added after index 16 leaves the existing positions unchanged.
    ''' </summary>
    Public passwordFeatureArray() As String = {"Setup Engine", "Setup Sensors", "User Data", "Diagnostics", "Fuel Table", "Ignition Table", "O2 Closed Loop",
                                               "Compensations", "Digital Outputs", "IAC", "User Inputs", "Digital Inputs",
                                               "Display - Engine Data", "Display - 3D/2D Plots", "Display - Real Time Plots",
                                               "Data Acquisition", "CAN Bus",
                                               "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}

    ''' <summary>
    ''' CLOSED_LOOP (1) is labelled "TPS Control" in etcModeArray.
    ''' </summary>
    Public etcModeArray() As String = {"Manual", "TPS Control"}
    Public ETC_MODE_MANUAL = 0
    Public ETC_MODE_CLOSED_LOOP = 1

    ''' <summary>
    ''' Two load sources, TPS at 0 and MAP at 1, with no code fields.
    ''' </summary>
    Public vvcLoadTypeArray() As String = {"TPS", "MAP"}

    ''' <summary>
    ''' The fuel and ignition cylinder compensation groups use the same order: RPM 0, TPS 1, MAP 2.
    ''' </summary>
    Public CYLINDER_COMP_FUEL_TYPE_RPM = 0
    Public CYLINDER_COMP_FUEL_TYPE_TPS = 1
    Public CYLINDER_COMP_FUEL_TYPE_MAP = 2
    Public cylinderCompFuelTypeArray() As String = {"RPM", "TPS", "MAP"}

    ''' <summary>
    ''' These codes index cylinderCompIgnitionTypeArray just below.
    ''' </summary>
    Public CYLINDER_COMP_IGNITION_TYPE_RPM = 0
    Public CYLINDER_COMP_IGNITION_TYPE_TPS = 1
    Public CYLINDER_COMP_IGNITION_TYPE_MAP = 2
    Public cylinderCompIgnitionTypeArray() As String = {"RPM", "TPS", "MAP"}
    '**************************************************************************
    'Data Acquisistion Format
    '**************************************************************************
    'dataAcqDirectory 8 Ram Pages (16 bytes each)
    'dataAcqFileList  32 Ram Pages (16 bytes each)
    'dataAcqPage      One Ram Page (16 bytes)
    'dataAcqStartPage Creates a double plage (2 bytes, 16 bytes each)
    'dataAcqEndPage   Creates a double plage (2 bytes, 16 bytes each)

    Public dataAcqDirectory(16) As Byte
    ''' <summary>
    ''' VB array declarations give the upper index, not the length, so dataAcqDirectory holds 17
    ''' bytes (0 to 16), this list holds 512, dataAcqPage holds 256, and each page array holds 128
    ''' UInt16 values.
    ''' </summary>
    Public dataAcqFileList(511) As Byte
    Public dataAcqPage(255) As Byte
    Public dataAcqStartPage(127) As UInt16
    Public dataAcqEndPage(127) As UInt16

    ''' <summary>
    ''' The four start conditions match the codes below, with "Not Used" at 0.
    ''' </summary>
    Public dataAcqStartConditionArray() As String = {"Not Used", "Engine Running", "Switch #1", "Switch #2"}
    Public DATA_ACQ_START_CONDITION_NOT_USED = 0
    Public DATA_ACQ_START_CONDITION_RUNNING = 1
    Public DATA_ACQ_START_CONDITION_SWITCH_1 = 2
    Public DATA_ACQ_START_CONDITION_SWITCH_2 = 3

    '*************************************************************************
    'Ethernet Constants
    '*************************************************************************
    Public ethernetTimeOutArray() As String = {" 0.5 sec", " 1.0 sec", " 2.0 sec", " 3.0 sec", " 4.0 sec", " 5.0 sec", " 6.0 sec", " 7.0 sec", " 8.0 sec", " 9.0 sec", "10.0 sec"}

    'THis array is to show model configuration
    Public modelConfigArray() As String = {"Not Specified", "YFZ450", "KFX450R", "LTR450", "DS450", "YFM700R"}

    ''' <summary>
    ''' Each marker color array has upper bound 3, so it holds four Color values, all Color.Empty
    ''' until assigned.
    ''' </summary>
    Public FuelArrayMarkerColor(3) As Color
    Public IgnitionArrayMarkerColor(3) As Color
    Public DesiredLambdaArrayMarkerColor(3) As Color

    ''' <summary>
    ''' Font sizes are stored as text, so numeric use requires parsing the selected entry.
    ''' </summary>
    Public displayFontArray() As String = {"10", "12", "16", "20", "28", "36", "48", "72"}
    ''' <summary>
    ''' Each "R X C" label is grouped by its first number; index 6 is "2 X 1" and index 22 is "6 X
    ''' 2". No listed combination has a product above 12.
    ''' </summary>
    Public displaySizeArray() As String = {"1 X 1", "1 X 2", "1 X 3", "1 X 4", "1 X 5", "1 X 6",
                                         "2 X 1", "2 X 2", "2 X 3", "2 X 4", "2 X 5", "2 X 6",
                                         "3 X 1", "3 X 2", "3 X 3", "3 X 4",
                                         "4 X 1", "4 X 2", "4 X 3",
                                         "5 X 1", "5 X 2",
                                         "6 X 1", "6 X 2"}

    ''' <summary>
    ''' These three arrays, and the second dimension of myDisplayNames, all have upper bound 2, so
    ''' each gives three slots, indexed 0 to 2.
    ''' </summary>
    Public myDisplaySize(2) As Byte
    Public myDisplayFont(2) As Byte
    Public myDisplayIncludeDigital(2) As Boolean
    ''' <summary>
    ''' The bounds give first indexes 0 to 26 and second indexes 0 to 2, which is 27 × 3 bytes.
    ''' </summary>
    Public myDisplayNames(26, 2) As Byte    'There are 26 user names

    'These values are used to add or subtract from a column, and then fomat numbers on the screen and send to IG2
    ' Column 1 * Column 2 = answer    Column 2 is in columns 3 and 4
    'Columns 2, 3, and 4 are combined. Column 4 is only the following: 5, .5, .25, .1, 1.0
    Public AddSubFactor(10) As Single
    ''' <summary>
    ''' Both factor arrays, and afrMultFactor below, have upper bound 10, so each holds eleven
    ''' Single values that start at zero.
    ''' </summary>
    Public MultDivideFactor(10) As Single

    'This is used to display lambda on screen.  values are multiplied and rounded for screen
    Public afrMultFactor(10) As Single

    '**************************************************************************
    'Screen Location
    '**************************************************************************
    Public saveWindow(97) As windowType        'Used for tile def

    '*******************************************************************************
    '3D plot window Items
    '******************************************************************************
    Public frm3DFuelPlot As New frm3dPlot(1)
    ''' <summary>
    ''' All five plot forms, including frm3DFuelPlot just above, are created during module
    ''' initialization with the arguments 1 to 5. This means they exist before anything uses them,
    ''' and every user shares the same five instances.
    ''' </summary>
    Public frm3DIgnitionPlot As New frm3dPlot(2)
    Public frm3DLambdaDesired As New frm3dPlot(3)
    Public frm3DLambdaCorrection As New frm3dPlot(4)
    Public frm3dGraph As New frm3dPlot(5)

    ''' <summary>
    ''' Upper bound 9216 gives 9217 bytes; the P1 array has the same size.
    ''' </summary>
    Public triggerDiagnosticsTmpArray(9216) As Byte
    Public triggerDiagnosticsTmpArrayP1(9216) As Byte

    ''' <summary>
    ''' These per-sample arrays all have indexes 0 to 1400, so entries with the same index belong
    ''' together.
    ''' </summary>
    Public triggerDiagnosticsArrayCrank(1400) As Byte
    Public triggerDiagnosticsArrayCam(1400) As Byte
    Public triggerDiagnosticsArrayCoil(1400) As Byte
    Public triggerDiagnosticsArrayStatus(1400) As Byte
    Public triggerDiagnosticsArrayTooth(1400) As Byte
    ''' <summary>
    ''' The RPM samples are UInt16, which can hold values up to 65535, whereas the Byte arrays
    ''' around it stop at 255.
    ''' </summary>
    Public triggerDiagnosticArrayRpm(1400) As UInt16
    Public triggerDiagnosticArrayBattery(1400) As Byte

    ''' <summary>
    ''' 1 and 2 are separate bits, so both clip conditions can be set in one value and tested with
    ''' And.
    ''' </summary>
    Public OTHER_OPEN_TIME_CLIP_BIT = 1
    Public OTHER_CHARGE_TIME_CLIP_BIT = 2

    '**************************************************************************
    'Data Acquisistion Format
    '**************************************************************************
    'dataAcqDirectory 8 Ram Pages (16 bytes each)
    'dataAcqFileList  32 Ram Pages (16 bytes each)
    'dataAcqPage      One Ram Page (16 bytes)
    'dataAcqStartPage Creates a double plage (2 bytes, 16 bytes each)
    'dataAcqEndPage   Creates a double plage (2 bytes, 16 bytes each)

    Public dataAcquisitionDirectory(128) As UInt16   '2048
    ''' <summary>
    ''' From their upper bounds, the directory, including dataAcquisitionDirectory just above, holds
    ''' 129 UInt16 values, the page holds 257 bytes, and each file start and end array holds 101
    ''' UInt16 values.
    ''' </summary>
    Public dataAcquisitionPage(256) As Byte          '1 Ram page of 16
    Public dataAcquisitionFileStart(100) As UInt16   '50 Files of 16 on 2 pages (50x16 = 800 bytes)
    Public dataAcquisitionFileEnd(100) As UInt16     'Hold start and end page

    ''' <summary>
    ''' Header states move through the values 0 to 2: searching, loading, done.
    ''' </summary>
    Public DATA_ACQ_HEADER_STATE_SEARCHING = 0
    Public DATA_ACQ_HEADER_STATE_LOADING = 1
    Public DATA_ACQ_HEADER_STATE_DONE = 2

    ''' <summary>
    ''' The line arrays all have indexes 0 to 32, so the same index refers to one plotted line in
    ''' each of them; cursorColor holds two colors.
    ''' </summary>
    Public lineColor(32) As Color
    Public lineRescaleFlag(32) As Boolean
    Public lineShowLimitsFlag(32) As Boolean
    Public lineShowFlag(32) As Boolean
    Public cursorColor(1) As Color

    ''' <summary>
    ''' The online and offline colors come from SystemColors, so they follow the Windows color
    ''' scheme; the disabled color is a fixed LightGray.
    ''' </summary>
    Public ONLINE_COLOR As Color = SystemColors.ScrollBar
    Public OFFLINE_COLOR As Color = SystemColors.AppWorkspace
    Public DISABLE_COLOR As Color = Color.LightGray

    'These are real time plots
    Public realTimePlotChannel(4) As Int16
    ''' <summary>
    ''' The plot channel, maximum and minimum arrays, including realTimePlotChannel just above, each
    ''' hold five entries, indexed 0 to 4.
    ''' </summary>
    Public realTimePlotMax(4) As Single
    Public realTimePlotMin(4) As Single
    ''' <summary>
    ''' With indexes 0 to 255, any Byte value is a valid index; the entries are signed Int16 values.
    ''' </summary>
    Public temperatureArray(255) As Int16

    ''' <summary>
    ''' Only one gradient type code is defined here.
    ''' </summary>
    Public GRADIENT_TYPE_MAGNITUDE = 0

    ''' <summary>
    ''' The three tracer kinds are numbered 0 to 2.
    ''' </summary>
    Public TRACER_TYPE_REAL_TIME = 0
    Public TRACER_TYPE_AFR = 1
    Public TRACER_TYPE_DRIVE_2_TUNE = 2

    ''' <summary>
    ''' The local host name is resolved through DNS once, during module initialization, and never
    ''' refreshed. If the lookup throws, the module's type initializer fails, and every later access
    ''' to frmGlobal raises TypeInitializationException.
    ''' </summary>
    Public myIPHost As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName)

    ' Declare global constants for fuel and ignition table sizes in drive2tune varibles
    Public undoFuelArrayFlag(9) As Boolean
    ''' <summary>
    ''' Each undo array holds 25 × 26 × 10 bytes. The third index, 0 to 9, pairs with the ten
    ''' entries of the matching flag array, including undoFuelArrayFlag just above.
    ''' </summary>
    Public undoFuelArray(24, 25, 9) As Byte
    Public undoIgnitionArrayFlag(9) As Boolean
    Public undoIgnitionArray(24, 25, 9) As Byte
    Public undoLambdaArrayFlag(9) As Boolean
    Public undoLambdaArray(24, 25, 9) As Byte


    ''' <summary>
    ''' These four arrays share the 25 × 26 shape of the undo tables, so the same row and column
    ''' index refers to the same cell in each; the count array is Int64.
    ''' </summary>
    Public lambdaArray(24, 25) As Single
    Public lambdaArrayTotal(24, 25) As Single
    Public lambdaArrayCounts(24, 25) As Int64
    Public lambdaArrayFactor(24, 25) As Single

End Module
