' Declares the program-wide shared state for an engine-controller tool: release and file-format
' version numbers, two fixed network ports, named integer codes for sensor types, channels,
' states, windows and commands, bit masks for status and cut words, and public fields for
' settings, connection status, 3D view state and colors. Because it is a Module, every member is
' Shared and can be reached by its bare name from anywhere in the project, so there is one copy
' per process and any code may read or overwrite a field. No field has an initializer, so each
' starts at its type's default (False, 0, Nothing or the default Color) until other code assigns
' it. Most constant groups are plain ordinals, so a value's meaning depends on which group it is
' compared against, and several bit masks reuse the same value in different status words.
Option Strict On
Option Explicit On


Partial Module frmGlobal

    ' Release version
    Public Const versionMajor As Integer = 3
    Public Const versionMinor As Integer = 5
    Public Const versionBuild As Integer = 8
    Public Const versionBuildSub As Integer = 0

    ''' <summary>
    ''' One fixed port per direction, 54323 for sending and 54322 for receiving; both lie in the
    ''' dynamic port range 49152–65535, and because they differ the two directions never share a
    ''' number.
    ''' </summary>
    Public Const UDP_SENDING_PORT As Integer = 54323
    Public Const UDP_RECEIVING_PORT As Integer = 54322

    Public singleProcessorFlag As Boolean
    Public plotFontSize As Byte

    Public Const ECU_TEXT_IG As String = "BELLETO-IG2 Ignition Only ECU"
    Public helpFileExists As Boolean

    ''' <summary>
    ''' Is meant to hold one of the FILE_LOAD_TYPE_* codes just below; as a Byte it can hold 0–255,
    ''' but only 0 and 1 are named, and 0 (ETC) is also its value before anything is assigned.
    ''' </summary>
    Public FileLoadType As Byte
    Public Const FILE_LOAD_TYPE_ETC As Integer = 0
    Public Const FILE_LOAD_TYPE_VVC As Integer = 1

    ''' <summary>
    ''' A five-decimal constant, not Math.PI, so mixing the two in one conversion pair shifts
    ''' results slightly: 180 degrees turned into radians with PI and back with Math.PI gives about
    ''' 179.99985.
    ''' </summary>
    Public Const PI As Double = 3.14159

    ''' <summary>
    ''' The saved data file format carries its own major/minor pair, 6.0, kept apart from the
    ''' release version above so either can change without touching the other.
    ''' </summary>
    Public Const PED_FILE_VERSION_MAJOR As Integer = 6
    Public Const PED_FILE_VERSION_MINOR As Integer = 0

    ''' <summary>
    ''' Takes the ETC_PROCESSOR_MODE_* codes below. All four values (1, 2, 99, 255) fit in a Byte,
    ''' and the field's starting value 0 matches none of them, so until it is assigned it reads as
    ''' no named mode at all.
    ''' </summary>
    Public etcProcessorMode As Byte
    Public Const ETC_PROCESSOR_MODE_WAITING_FOR_RESPONSE As Integer = 99
    Public Const ETC_PROCESSOR_MODE_BOOTLOADER As Integer = 1
    Public Const ETC_PROCESSOR_MODE_OK As Integer = 2
    Public Const ETC_PROCESSOR_MODE_UNKNOWN As Integer = 255

    ''' <summary>
    ''' The command codes run 100–107 with no gaps, while the ETC_INPUT_* codes below stay within
    ''' 0–33, so the two sets never overlap and one number is enough to tell a command from an input
    ''' index.
    ''' </summary>
    Public Const ETC_COMMAND_ERASE_BOOT_SECTOR As Integer = 100
    Public Const ETC_COMMAND_ERASE_FLASH As Integer = 101
    Public Const ETC_COMMAND_WRITE_FLASH_SETUP As Integer = 102
    Public Const ETC_COMMAND_WRITE_FLASH As Integer = 103
    Public Const ETC_COMMAND_REBOOT As Integer = 104
    Public Const ETC_COMMAND_STATUS As Integer = 105
    Public Const ETC_COMMAND_STATUS_RESPONSE As Integer = 106
    Public Const ETC_COMMAND_HELL0 As Integer = 107


    ''' <summary>
    ''' Input indices run 0–20, then jump to the 30–33 actions, leaving 21–29 unnamed. The TPS, PPS
    ''' and desired entries come in _0/_1 or _1/_2 pairs on consecutive numbers, even first: for
    ''' example TPS_A1 is 2 and 3, and PPS_DESIRED is 14 and 15.
    ''' </summary>
    Public Const ETC_INPUT_CONFIG_1 As Integer = 0
    Public Const ETC_INPUT_CONFIG_2 As Integer = 1
    Public Const ETC_INPUT_TPS_A1_0 As Integer = 2
    Public Const ETC_INPUT_TPS_A1_1 As Integer = 3
    Public Const ETC_INPUT_TPS_B1_0 As Integer = 4
    Public Const ETC_INPUT_TPS_B1_1 As Integer = 5
    Public Const ETC_INPUT_TPS_A2_0 As Integer = 6
    Public Const ETC_INPUT_TPS_A2_1 As Integer = 7
    Public Const ETC_INPUT_TPS_B2_0 As Integer = 8
    Public Const ETC_INPUT_TPS_B2_1 As Integer = 9
    Public Const ETC_INPUT_PPS_A_0 As Integer = 10
    Public Const ETC_INPUT_PPS_A_1 As Integer = 11
    Public Const ETC_INPUT_PPS_B_0 As Integer = 12
    Public Const ETC_INPUT_PPS_B_1 As Integer = 13
    Public Const ETC_INPUT_PPS_DESIRED_1 As Integer = 14
    Public Const ETC_INPUT_PPS_DESIRED_2 As Integer = 15
    Public Const ETC_INPUT_TPS_PRI_DESIRED_1 As Integer = 16
    Public Const ETC_INPUT_TPS_PRI_DESIRED_2 As Integer = 17
    Public Const ETC_INPUT_TPS_SEC_DESIRED_1 As Integer = 18
    Public Const ETC_INPUT_TPS_SEC_DESIRED_2 As Integer = 19
    Public Const ETC_INPUT_CONFIG_3 As Integer = 20

    ''' <summary>
    ''' Checksum verification and error clearing sit at 30 and 31, right after the gap, and are
    ''' followed by the on/off pair at 32 and 33.
    ''' </summary>
    Public Const ETC_INPUT_VERIFY_CHECKSUM As Integer = 30
    Public Const ETC_INPUT_CLEAR_ERRORS As Integer = 31

    ''' <summary>
    ''' Error checking is a two-code on/off pair rather than one code with a value, so ON (32) and
    ''' OFF (33) stay adjacent.
    ''' </summary>
    Public Const ETC_INPUT_ERROR_CHECK_ON As Integer = 32
    Public Const ETC_INPUT_ERROR_CHECK_OFF As Integer = 33


    ''' <summary>
    ''' A single-bit mask, 2^5 = &amp;H20. The same value appears as LAMBDA1_BIT,
    ''' SYSTEM_STATUS_MIN_OPEN_TIME and SYSTEM_STATUS_P2_CHARGE_TIME_CLIP_BIT, so its meaning comes
    ''' only from the status word it is tested against.
    ''' </summary>
    Public Const CAN_ERROR_BIT As Integer = 32

    ' global variables
    Public Const IAC_STATE_DISABLED As Integer = 0
    ''' <summary>
    ''' The IAC states run 0–10 with no gaps, and DISABLED is 0, which is also the value any unset
    ''' numeric field holds.
    ''' </summary>
    Public Const IAC_STATE_MANUAL As Integer = 1
    Public Const IAC_STATE_START As Integer = 2
    Public Const IAC_STATE_PARK As Integer = 3
    Public Const IAC_STATE_RPM_CONTROL As Integer = 4
    Public Const IAC_STATE_HOME As Integer = 5
    Public Const IAC_STATE_RPM_IN_RANGE As Integer = 6
    Public Const IAC_STATE_START_DELAY As Integer = 7
    Public Const IAC_STATE_PARK_TO_CONTROL As Integer = 8
    Public Const IAC_STATE_START_TO_CONTROL As Integer = 9
    Public Const IAC_STATE_BUMP As Integer = 10

    Public superUserFlag As Boolean
    Public experimentalUserFlag As Boolean
    Public uavUserFlag As Boolean
    Public launchControlEnableFlag As Boolean
    Public tractionControlEnableFlag As Boolean
    Public pwmClosedLoopEnableFlag As Boolean
    Public antiLagControlEnableFlag As Boolean
    Public etcEnablFlag As Boolean
    Public oilInjectionEnableFlag As Boolean

    Public speedoEnableFlag As Boolean

    ' system mode
    Public monitorModeFlag As Byte
    ''' <summary>
    ''' monitorModeFlag above is a Byte, not a Boolean, despite its name. It takes these five codes,
    ''' 0–4, and its starting value 0 selects the first of them.
    ''' </summary>
    Public Const MONITOR_MODE_PE As Integer = 0
    Public Const MONITOR_MODE_TORTEVIK As Integer = 1
    Public Const MONITOR_MODE_FENMEDOR As Integer = 2
    Public Const MONITOR_MODE_PRIVOTRO As Integer = 3
    Public Const MONITOR_MODE_TELNOVO_SRF As Integer = 4

    ' daughter board ID
    Public daughterBoardID As Byte

    Public ignitionOnlyFlag As Boolean

    ' temperature sensor type
    Public Const TEMP_SENSOR_TYPE_USER As Integer = 0
    ''' <summary>
    ''' USER is 0 and the fixed calibration curves take 1–9, two per maker. A field that was never
    ''' set therefore selects the user curve.
    ''' </summary>
    Public Const TEMP_SENSOR_TYPE_GM_1 As Integer = 1
    Public Const TEMP_SENSOR_TYPE_GM_2 As Integer = 2
    Public Const TEMP_SENSOR_TYPE_GM_3 As Integer = 3
    Public Const TEMP_SENSOR_TYPE_HONDA_1 As Integer = 4
    Public Const TEMP_SENSOR_TYPE_HONDA_2 As Integer = 5
    Public Const TEMP_SENSOR_TYPE_YAMAHA_1 As Integer = 6
    Public Const TEMP_SENSOR_TYPE_YAMAHA_2 As Integer = 7
    Public Const TEMP_SENSOR_TYPE_KAWASAKI_1 As Integer = 8
    Public Const TEMP_SENSOR_TYPE_KAWASAKI_2 As Integer = 9

    ' lambda sensor type
    Public Const LAMBDA_SENSOR_TYPE_PE_BT As Integer = 0
    ''' <summary>
    ''' Three lambda sensor choices, 0–2. The user-defined type is last here, unlike the temperature
    ''' sensor group, where USER is 0.
    ''' </summary>
    Public Const LAMBDA_SENSOR_TYPE_PE As Integer = 1
    Public Const LAMBDA_SENSOR_TYPE_USER As Integer = 2

    ' lambda channel settings
    Public Const LAMBDA_CHANNEL_NONE As Integer = 0
    ''' <summary>
    ''' A numbered channel's value equals its number (CHANNEL_2 is 2). CAN follows at 4, and NONE is
    ''' 0, the default.
    ''' </summary>
    Public Const LAMBDA_CHANNEL_1 As Integer = 1
    Public Const LAMBDA_CHANNEL_2 As Integer = 2
    Public Const LAMBDA_CHANNEL_3 As Integer = 3
    Public Const LAMBDA_CHANNEL_CAN As Integer = 4

    ' PRESSURE sensor type
    Public Const PRESSURE_SENSOR_TYPE_100 As Integer = 0
    ''' <summary>
    ''' The number in each name is a sensor rating, not the constant's value:
    ''' PRESSURE_SENSOR_TYPE_200 is 3. Comparisons must use the constant, never the rating.
    ''' </summary>
    Public Const PRESSURE_SENSOR_TYPE_125 As Integer = 1
    Public Const PRESSURE_SENSOR_TYPE_150 As Integer = 2
    Public Const PRESSURE_SENSOR_TYPE_200 As Integer = 3

    ' syn sensor type
    Public Const SYNC_SENSOR_NOT_USED As Integer = 0
    ''' <summary>
    ''' Sync sensor codes run 0–4, with NOT_USED at 0. The trigger sensor group below has only two
    ''' codes and no "not used" entry, so a trigger field at 0 means two-wire.
    ''' </summary>
    Public Const SYNC_SENSOR_TWO_WIRE As Integer = 1
    Public Const SYNC_SENSOR_HALL As Integer = 2
    Public Const SYNC_SENSOR_OPPOSITE As Integer = 3
    Public Const SYNC_SENSOR_PULSE_2_SYNC As Integer = 4

    ' trigger sensor type
    Public Const TRIGGER_SENSOR_TWO_WIRE As Integer = 0
    Public Const TRIGGER_SENSOR_HALL As Integer = 1

    ' thermistor calibration index
    Public Const AIR_TEMP_SENSOR_ARRAY_NUMBER As Integer = 0
    ''' <summary>
    ''' Row indices 0–3 for the thermistor calibration data, in the order air, water, oil, user 2.
    ''' </summary>
    Public Const WATER_TEMP_SENSOR_ARRAY_NUMBER As Integer = 1
    Public Const OIL_TEMP_SENSOR_ARRAY_NUMBER As Integer = 2
    Public Const USER_2_TEMP_SENSOR_ARRAY_NUMBER As Integer = 3
    ''' <summary>
    ''' Sits beside the *_ARRAY_NUMBER codes 0–3 above. Its starting value 0 is the air-temperature
    ''' entry.
    ''' </summary>
    Public thermistorCalIndex As Byte

    ' pulse 2 sync channel config
    Public Const PULSE_2_SYNC_CHANNEL_MAP As Integer = 0

    ' Distance Type defines
    Public Const DISTANCE_TYPE_IN As Integer = 0
    ''' <summary>
    ''' Each unit choice here and in the next three groups is a 0/1 pair. A field left at 0
    ''' therefore selects inches, Fahrenheit, psi and lambda display respectively.
    ''' </summary>
    Public Const DISTANCE_TYPE_CM As Integer = 1

    ' Temperature Type defines
    Public Const TEMPERATURE_TYPE_F As Integer = 0
    Public Const TEMPERATURE_TYPE_C As Integer = 1

    ' Pressure Type defines
    Public Const PRESSURE_TYPE_PSI As Integer = 0
    Public Const PRESSURE_TYPE_KPA As Integer = 1

    ' ignition factors display AFR or Lambda
    Public Const DISPLAY_LAMBDA As Integer = 0
    Public Const DISPLAY_AFR As Integer = 1

    ' relay types
    Public Const RELAY_TYPE_NONE As Integer = 0
    ''' <summary>
    ''' Relay function codes 0–4, with NONE at 0 so an unset relay does nothing named.
    ''' </summary>
    Public Const RELAY_TYPE_FAN As Integer = 1
    Public Const RELAY_TYPE_FUEL_PUMP As Integer = 2
    Public Const RELAY_TYPE_RPM As Integer = 3
    Public Const RELAY_TYPE_INFO_LIGHT As Integer = 4

    ' ach sensor sources
    ' temperature sensor source
    Public Const TEMP_SENSOR_CHANNEL_NONE As Integer = 0
    ''' <summary>
    ''' Temperature source is off at 0, otherwise the channel number (1 or 2).
    ''' </summary>
    Public Const TEMP_SENSOR_CHANNEL_1 As Integer = 1
    Public Const TEMP_SENSOR_CHANNEL_2 As Integer = 2

    ' baro source
    Public Const BAROMETER_CHANNEL_NONE As Integer = 0
    ''' <summary>
    ''' The input channels follow fixed offsets: ANALOG_n is n + 1 and DIGITAL_n is n + 9. For
    ''' example, ANALOG_5 is 6 and DIGITAL_3 is 12, and MAP sits at 1 between NONE and the analog
    ''' block.
    ''' </summary>
    Public Const BAROMETER_CHANNEL_MAP As Integer = 1
    Public Const BAROMETER_CHANNEL_ANALOG_1 As Integer = 2
    Public Const BAROMETER_CHANNEL_ANALOG_2 As Integer = 3
    Public Const BAROMETER_CHANNEL_ANALOG_3 As Integer = 4
    Public Const BAROMETER_CHANNEL_ANALOG_4 As Integer = 5
    Public Const BAROMETER_CHANNEL_ANALOG_5 As Integer = 6
    Public Const BAROMETER_CHANNEL_ANALOG_6 As Integer = 7
    Public Const BAROMETER_CHANNEL_ANALOG_7 As Integer = 8
    Public Const BAROMETER_CHANNEL_ANALOG_8 As Integer = 9
    Public Const BAROMETER_CHANNEL_DIGITAL_1 As Integer = 10
    Public Const BAROMETER_CHANNEL_DIGITAL_2 As Integer = 11
    Public Const BAROMETER_CHANNEL_DIGITAL_3 As Integer = 12
    Public Const BAROMETER_CHANNEL_DIGITAL_4 As Integer = 13
    Public Const BAROMETER_CHANNEL_DIGITAL_5 As Integer = 14
    Public Const BAROMETER_CHANNEL_DIGITAL_6 As Integer = 15
    Public Const BAROMETER_CHANNEL_DIGITAL_7 As Integer = 16


    ' unit strings
    Public Const UNIT_TIME_SEC As String = " s"
    ''' <summary>
    ''' Each unit text begins with a space, so it can be appended straight after a formatted number:
    ''' "12.5" &amp; UNIT_TIME_MSEC gives "12.5 ms".
    ''' </summary>
    Public Const UNIT_TIME_MSEC As String = " ms"
    Public Const UNIT_PECENT As String = " %"
    Public Const UNIT_PERCENT_PER_TIME As String = " %/s"

    ' analog channel range
    Public Const ANALOG_CHANNEL_RANGE_4 As Integer = 0
    ''' <summary>
    ''' Index k stands for a full-scale range of 2^(k+2), and the _PM variant of the same range is k
    ''' + 11. For example, 256 = 2^8 gives k = 6, and ANALOG_CHANNEL_RANGE_256_PM is 17.
    ''' </summary>
    Public Const ANALOG_CHANNEL_RANGE_8 As Integer = 1
    Public Const ANALOG_CHANNEL_RANGE_16 As Integer = 2
    Public Const ANALOG_CHANNEL_RANGE_32 As Integer = 3
    Public Const ANALOG_CHANNEL_RANGE_64 As Integer = 4
    Public Const ANALOG_CHANNEL_RANGE_128 As Integer = 5
    Public Const ANALOG_CHANNEL_RANGE_256 As Integer = 6
    Public Const ANALOG_CHANNEL_RANGE_512 As Integer = 7
    Public Const ANALOG_CHANNEL_RANGE_1024 As Integer = 8
    Public Const ANALOG_CHANNEL_RANGE_2048 As Integer = 9
    Public Const ANALOG_CHANNEL_RANGE_4096 As Integer = 10
    Public Const ANALOG_CHANNEL_RANGE_4_PM As Integer = 11
    Public Const ANALOG_CHANNEL_RANGE_8_PM As Integer = 12
    Public Const ANALOG_CHANNEL_RANGE_16_PM As Integer = 13
    Public Const ANALOG_CHANNEL_RANGE_32_PM As Integer = 14
    Public Const ANALOG_CHANNEL_RANGE_64_PM As Integer = 15
    Public Const ANALOG_CHANNEL_RANGE_128_PM As Integer = 16
    Public Const ANALOG_CHANNEL_RANGE_256_PM As Integer = 17
    Public Const ANALOG_CHANNEL_RANGE_512_PM As Integer = 18
    Public Const ANALOG_CHANNEL_RANGE_1024_PM As Integer = 19
    Public Const ANALOG_CHANNEL_RANGE_2048_PM As Integer = 20
    Public Const ANALOG_CHANNEL_RANGE_4096_PM As Integer = 21

    ' engine types
    Public Const ENGINE_TYPE_EVEN As Integer = 0
    ''' <summary>
    ''' Three engine layouts, 0–2, with EVEN as the default 0.
    ''' </summary>
    Public Const ENGINE_TYPE_ODD As Integer = 1
    Public Const ENGINE_TYPE_TWO_STROKE As Integer = 2

    ' analog cuts type defines
    Public Const ANALOG_CUT_TYPE_OFF As Integer = 0
    ''' <summary>
    ''' The combined type, 3, equals IGNITION Or FUEL_PUMP (1 Or 2). The value therefore reads
    ''' correctly both as an ordinal and when its two low bits are tested one at a time.
    ''' </summary>
    Public Const ANALOG_CUT_TYPE_IGNITION As Integer = 1
    Public Const ANALOG_CUT_TYPE_FUEL_PUMP As Integer = 2
    Public Const ANALOG_CUT_TYPE_IGNITION_AND_FUEL_PUMP As Integer = 3

    ' analog cut channel
    Public Const ANALOG_CUT_CHANNEL_NONE As Integer = 0
    ''' <summary>
    ''' The three analog inputs follow the four named sensors, so ANALOG_n is n + 4 (ANALOG_3 is 7).
    ''' </summary>
    Public Const ANALOG_CUT_CHANNEL_AIR_TEMP As Integer = 1
    Public Const ANALOG_CUT_CHANNEL_WATER_TEMP As Integer = 2
    Public Const ANALOG_CUT_CHANNEL_OIL_PRESSURE As Integer = 3
    Public Const ANALOG_CUT_CHANNEL_FUEL_PRESSURE As Integer = 4
    Public Const ANALOG_CUT_CHANNEL_ANALOG_1 As Integer = 5
    Public Const ANALOG_CUT_CHANNEL_ANALOG_2 As Integer = 6
    Public Const ANALOG_CUT_CHANNEL_ANALOG_3 As Integer = 7

    ''' <summary>
    ''' Each sensor has a high/low index pair, high on the even index: sensor k takes 2k (high) and
    ''' 2k + 1 (low), so WATER_TEMP is 2 and 3.
    ''' </summary>
    Public Const AIR_TEMP_HIGH_INDEX As Integer = 0
    Public Const AIR_TEMP_LOW_INDEX As Integer = 1
    Public Const WATER_TEMP_HIGH_INDEX As Integer = 2
    Public Const WATER_TEMP_LOW_INDEX As Integer = 3
    Public Const TPS_HIGH_INDEX As Integer = 4
    Public Const TPS_LOW_INDEX As Integer = 5
    Public Const MAP_HIGH_INDEX As Integer = 6
    Public Const MAP_LOW_INDEX As Integer = 7
    Public Const LAMBDA1_HIGH_INDEX As Integer = 8
    Public Const LAMBDA1_LOW_INDEX As Integer = 9

    ''' <summary>
    ''' Distinct powers of two, so they can be combined with Or: air and MAP out of range gives 1 Or
    ''' 8 = 9. The bit cannot be worked out from the index pairs above: 2^(index \ 2) gives the
    ''' first four, but LAMBDA1_HIGH_INDEX 8 would give 16, while LAMBDA1_BIT is 32, leaving 16
    ''' unused.
    ''' </summary>
    Public Const AIR_TEMP_BIT As Integer = 1
    Public Const WATER_TEMP_BIT As Integer = 2
    Public Const TPS_BIT As Integer = 4
    Public Const MAP_BIT As Integer = 8
    Public Const LAMBDA1_BIT As Integer = 32

    Public Const INFO_LIGHT_COIL_OC As Integer = 0
    ''' <summary>
    ''' For the four range lights, the value equals the matching sensor's HIGH_INDEX \ 2 + 1:
    ''' TPS_HIGH_INDEX 4 gives 3. The coil light takes 0.
    ''' </summary>
    Public Const INFO_LIGHT_AIR_RANGE As Integer = 1
    Public Const INFO_LIGHT_WATER_RANGE As Integer = 2
    Public Const INFO_LIGHT_TPS_RANGE As Integer = 3
    Public Const INFO_LIGHT_MAP_RANGE As Integer = 4

    Public Const READ_ALL_DATA As Integer = 0
    ''' <summary>
    ''' The READ_* codes and the FILE_TYPE_* codes below use the same values 0–3 for the same
    ''' content, all data first, then fuel, ignition and desired lambda tables.
    ''' </summary>
    Public Const READ_FUEL_TABLE_ONLY As Integer = 1
    Public Const READ_IGNITION_TABLE_ONLY As Integer = 2
    Public Const READ_DESIRED_LAMBDA_TABLE_ONLY As Integer = 3

    Public Const FILE_TYPE_ALL_DATA As Integer = 0
    Public Const FILE_TYPE_FUEL_TABLE_ONLY As Integer = 1
    Public Const FILE_TYPE_IGNITION_TABLE_ONLY As Integer = 2
    Public Const FILE_TYPE_DESIRED_LAMBDA_TABLE_ONLY As Integer = 3

    ' comp factors
    Public Const AIR_TEMP_COMP_IGNITION As Integer = 0
    ''' <summary>
    ''' Two compensation slots, 0 for air and 1 for water, in the same air-then-water order used by
    ''' the index pairs above.
    ''' </summary>
    Public Const WATER_TEMP_COMP_IGNITION As Integer = 1

    ' pw setup types
    Public Const PW_SETUP_ENGINE As Integer = 0

    ' vvc setup types
    Public Const VVC_LOAD_TYPE_TPS As Integer = 0
    ''' <summary>
    ''' The VVC load source is a 0/1 choice, with TPS as the default 0.
    ''' </summary>
    Public Const VVC_LOAD_TYPE_MAP As Integer = 1


    ' Data Acquisition Global Variables
    Public timer3Count As Integer
    ''' <summary>
    ''' Fixed header size of 47 for the data acquisition stream. The counters and Singles below
    ''' track time and tick counts alongside it.
    ''' </summary>
    Public Const DATA_ACQ_HEADER_LENGTH As Integer = 47
    ''' <summary>
    ''' These time and tick values are Single, which holds whole numbers exactly only up to
    ''' 16,777,216. Past that, adding 1 no longer changes the stored value.
    ''' </summary>
    Public dataAcquisitionTime As Single
    Public dataAcquisitionTcnt As Single
    Public dataAcquisitionTcntOld As Single

    Public dataAcqData As dataAcqDataType
    Public dataAcqHeader As dataAcqHeaderType
    Public dataAcqFileLength As Integer

    Public ethernetTimeOutValue As Integer


    ' Data File Strings
    Public Const FUEL_TABLE_TITLE_STRING As String = "Fuel Table (ms)"
    Public Const IGNITION_TABLE_TITLE_STRING As String = "Ignition Table (deg)"
    Public Const DESIRED_LAMBDA_TABLE_TITLE_STRING As String = "Desired Lambda Table"
    Public Const DESIRED_LAMBDA_AFR_STRING As String = "Units AFR"
    Public Const DESIRED_LAMBDA_LAMBDA_STRING As String = "Units Lambda"

    ' Load type strings
    Public Const LOAD_TYPE_MAP_PSI_STRING As String = "MAP Psi"
    ''' <summary>
    ''' The two MAP labels differ only in the unit word, matching the PRESSURE_TYPE_PSI/KPA choice
    ''' above. Each label is written exactly as spelled here.
    ''' </summary>
    Public Const LOAD_TYPE_MAP_KPA_STRING As String = "MAP Kpa"
    Public Const LOAD_TYPE_TPS_STRING As String = "TPS Percent"
    Public Const LOAD_TYPE_MAF_STRING As String = "MAF LOAD g/rev"


    ' comm port defines
    Public Const PORT_LOCAL As Integer = 2      ' means serial is active/ok
    Public Const PORT_NETWORK As Integer = 1    ' means ethernet is active/ok
    ''' <summary>
    ''' Zero, the default, means no port has been set up. The two active codes are not in
    ''' serial-then-network order: network is 1 and serial is 2.
    ''' </summary>
    Public Const PORT_NOT_DEFINED As Integer = 0

    ' board id defines
    Public boardId As Byte
    ''' <summary>
    ''' Board IDs do not track the revision number in one formula. REV_3 to REV_11 are revision − 2
    ''' (REV_7 is 5), REV_2 is out of order at 10, and REV_12 to REV_15 are revision − 1 (REV_14 is
    ''' 13). FAILURE is 0, so an unset boardId reads as a failure.
    ''' </summary>
    Public Const BOARD_ID_FAILURE As Integer = 0
    Public Const BOARD_ID_REV_3 As Integer = 1
    Public Const BOARD_ID_REV_4 As Integer = 2
    Public Const BOARD_ID_REV_5 As Integer = 3
    Public Const BOARD_ID_REV_2 As Integer = 10
    Public Const BOARD_ID_REV_6 As Integer = 4
    Public Const BOARD_ID_REV_7 As Integer = 5
    Public Const BOARD_ID_REV_8 As Integer = 6
    Public Const BOARD_ID_REV_9 As Integer = 7
    Public Const BOARD_ID_REV_10 As Integer = 8
    Public Const BOARD_ID_REV_11 As Integer = 9
    Public Const BOARD_ID_REV_12 As Integer = 11
    Public Const BOARD_ID_REV_13 As Integer = 12
    Public Const BOARD_ID_REV_14 As Integer = 13
    Public Const BOARD_ID_REV_15 As Integer = 14

    ' model config defines
    Public Const MODEL_CONFIG_NOT_SPECIFIED As Integer = 0
    ''' <summary>
    ''' Model codes 0–5, with NOT_SPECIFIED as the default 0.
    ''' </summary>
    Public Const MODEL_CONFIG_YFZ450 As Integer = 1
    Public Const MODEL_CONFIG_KFX450 As Integer = 2
    Public Const MODEL_CONFIG_LTR450 As Integer = 3
    Public Const MODEL_CONFIG_DS450 As Integer = 4
    Public Const MODEL_CONFIG_YFM700R As Integer = 5

    ' hardware model ID defines
    Public hardwareId As Byte
    ''' <summary>
    ''' The hardware IDs are 0–5, then 15, 16 and 255, leaving 6–14 and 17–254 unnamed. All of them
    ''' fit the Byte field hardwareId, and OFFLINE takes the Byte maximum.
    ''' </summary>
    Public Const HARDWARE_ID_STANDARD As Integer = 0    ' 2 cyl cbr600rr and yfz450, 4+4 and 6+2
    Public Const HARDWARE_ID_ONE_CYLINDER_SPECIAL As Integer = 1   ' kfx 50 ccr, xr650r
    Public Const HARDWARE_ID_ONE_CYLINDER As Integer = 2
    Public Const HARDWARE_ID_TWO_CYLINDER As Integer = 3
    Public Const HARDWARE_ID_TWO_CYLINDER_SPECIAL As Integer = 4 ' dyna with yfz
    Public Const HARDWARE_ID_SMART_COIL As Integer = 5 ' 2 cyl cbr600rr and yfz450 4+4 and 6+2 with smart coil
    Public Const HARDWARE_ID_SPECIAL As Integer = 15 ' cbr1000rr
    Public Const HARDWARE_ID_UAV As Integer = 16 ' uav motors
    Public Const HARDWARE_ID_OFFLINE As Integer = 255

    ' program parameters
    Public smartAddFlag As Boolean      ' allows smart coil.

    ' ethernet IP port
    Public myIpPort As Byte

    ' diagnostic parameters
    Public diagnosticDigitalOutputOnTime As UInt16
    ''' <summary>
    ''' The on-time above is a UInt16 (0–65535), while the fixed advance is a signed Short (−32768
    ''' to 32767), so negative advance values can be stored. The enable, disable and fire settings
    ''' that follow are Bytes rather than Booleans.
    ''' </summary>
    Public diagnosticFixedAdvance As Short
    Public diagnosticFixedAdvanceEnable As Byte
    Public diagnosticDisableInjector As Byte
    Public diagnosticDisableCoil As Byte
    Public diagnosticFireInjector As Byte
    Public diagnosticFireCoil As Byte
    Public diagnosticFireDigital As Byte
    Public diagnosticFireDigitalOverride As Byte

    ' factor forms parameters
    Public overrideCheckStatusFlag As Boolean

    ''' <summary>
    ''' Color is a structure, so each of these label and data colors starts as the default Color
    ''' value until assigned.
    ''' </summary>
    Public foreColorLabel As Color
    Public backColorLabel As Color
    Public foreColorData As Color
    Public backColorData As Color
    Public foreColorDataError As Color
    Public backColorDataError As Color
    Public foreColorDataWarning As Color
    Public backColorDataWarning As Color
    Public foreColorDataInfo As Color
    Public backColorDataInfo As Color

    ''' <summary>
    ''' Window numbers below run 0–96 with no gaps or repeats, so this count of 97 is one more than
    ''' the highest number. A new window would take 97, and this count would then become 98.
    ''' </summary>
    Public Const NUMBER_OF_WINDOWS As Integer = 97

    ''' <summary>
    ''' Each window has one fixed slot number. The main window takes 0, and windowWithFocus further
    ''' down is an Integer wide enough for any of them.
    ''' </summary>
    Public Const frmMainWindowNumber As Integer = 0
    Public Const frmFuelWindowNumber As Integer = 1
    Public Const frmIgnitionWindowNumber As Integer = 2
    Public Const frmDataWindowNumber As Integer = 3
    Public Const frmSetupWindowNumber As Integer = 4
    Public Const frm3dFuelPlotWindowNumber As Integer = 5
    Public Const frm3dIgnitionPlotWindowNumber As Integer = 6
    Public Const frmOutputDiagnosticsWindowNumber As Integer = 7
    Public Const frmTriggerDiagnosticsWindowNumber As Integer = 8
    Public Const frmCompWindowNumber As Integer = 9
    Public Const frmAccelWindowNumber As Integer = 10
    Public Const frmCylinderIgnitionWindowNumber As Integer = 11
    Public Const frmLightWindowNumber As Integer = 12
    Public Const frmDigitalInputWindowNumber As Integer = 13
    Public Const frmDigitalOutputWindowNumber As Integer = 14
    Public Const frmTablesWindowNumber As Integer = 15
    Public Const frmFuelFactorsWindowNumber As Integer = 16
    Public Const frmIgnitionFactorsWindowNumber As Integer = 17
    Public Const frmStatusWindowNumber As Integer = 18
    Public Const frmDesiredLambdaWindowNumber As Integer = 19
    Public Const frmSystemColorsWindowNumber As Integer = 20
    Public Const frmDataAcqSetupWindowNumber As Integer = 21
    Public Const frmInputDiagnosticsWindowNumber As Integer = 22
    Public Const frmIacWindowNumber As Integer = 23
    Public Const frmYfzWindowNumber As Integer = 24
    Public Const frmLambdaWindowNumber As Integer = 25
    Public Const frmRealTimePlotWindowNumber As Integer = 26
    Public Const frmLambdaArrayWindowNumber As Integer = 27
    Public Const frm3dLambdaDesiredWindowNumber As Integer = 28
    Public Const frm3dLambdaCorrectionWindowNumber As Integer = 29
    Public Const frmSccaWindowNumber As Integer = 30
    Public Const frmBrowserHelpFileWindowNumber As Integer = 31
    Public Const frmSensorWindowNUmber As Integer = 32
    Public Const frmDataUserWindowNumber As Integer = 33
    ''' <summary>
    ''' A separate number from frmDataAcqSetupWindowNumber (21); the two similar names denote two
    ''' different slots.
    ''' </summary>
    Public Const frmDataAcquisitionSetupWindowNumber As Integer = 34
    Public Const frmPeakAndHoldWindowNumber As Integer = 35
    Public Const frmBasicWindowNumber As Integer = 36
    ''' <summary>
    ''' The eight PWM windows are consecutive, so PWM n is 37 + n (PWM 5 is 42).
    ''' </summary>
    Public Const frmPwm0WindowNumber As Integer = 37
    Public Const frmPwm1WindowNumber As Integer = 38
    Public Const frmPwm2WindowNumber As Integer = 39
    Public Const frmPwm3WindowNumber As Integer = 40
    Public Const frmPwm4WindowNumber As Integer = 41
    Public Const frmPwm5WindowNumber As Integer = 42
    Public Const frmPwm6WindowNumber As Integer = 43
    Public Const frmPwm7WindowNumber As Integer = 44
    Public Const frmNotesWindowNumber As Integer = 45
    Public Const frmCompA0WindowNumber As Integer = 46
    Public Const frmCompA1WindowNumber As Integer = 47
    Public Const frmFuelAngleWindowNumber As Integer = 48
    Public Const frmRelayControlWindowNumber As Integer = 49
    Public Const frmPlotWindowNumber As Integer = 50
    Public Const frmBrowserWireDiagramWindowNumber As Integer = 51
    Public Const frmAnalog1WindowNumber As Integer = 52
    Public Const frmTractionControlWindowNumber As Integer = 53
    Public Const frmSecondaryTablesWindowNumber As Integer = 54
    Public Const frmExtraWindowNumber As Integer = 55
    Public Const frm2dGraphWindowNumber As Integer = 56
    Public Const frm3dGraphWindowNumber As Integer = 57
    Public Const frmEthernetSetupWindowNumber As Integer = 58
    Public Const frmCompMapWindowNumber As Integer = 59

    ''' <summary>
    ''' User windows 0–7 are consecutive from 60, so user n is 60 + n.
    ''' </summary>
    Public Const frmUser0WindowNumber As Integer = 60
    Public Const frmUser1WindowNumber As Integer = 61
    Public Const frmUser2WindowNumber As Integer = 62
    Public Const frmUser3WindowNumber As Integer = 63
    Public Const frmUser4WindowNumber As Integer = 64
    Public Const frmUser5WindowNumber As Integer = 65
    Public Const frmUser6WindowNumber As Integer = 66
    Public Const frmUser7WindowNumber As Integer = 67
    Public Const frmCylinderFuelWindowNumber As Integer = 68
    Public Const frmDigitalNamesWindowNumber As Integer = 69
    Public Const frmStatus1WindowNumber As Integer = 70
    Public Const frmDataExpanderWindowNumber As Integer = 71
    ''' <summary>
    ''' The display windows follow the same pattern: display n is 72 + n.
    ''' </summary>
    Public Const frmDisplay0WindowNumber As Integer = 72
    Public Const frmDisplay1WindowNumber As Integer = 73
    Public Const frmDisplay2WindowNumber As Integer = 74
    Public Const frmSliderWindowNumber As Integer = 75
    Public Const frmStartWindowNumber As Integer = 76

    Public Const frmEtcWindowNumber As Integer = 77
    Public Const frmCanBusWindowNumber As Integer = 78
    Public Const frmLaunchControlWindowNumber As Integer = 79
    Public Const frmUavWindowNumber As Integer = 80
    Public Const frmSpeedLimitWindowNumber As Integer = 81
    Public Const frmChargeTimeWindowNumber As Integer = 82

    Public Const frmCompB0WindowNumber As Integer = 83
    Public Const frmCompB1WindowNumber As Integer = 84

    Public Const frmKnockwindowNumber As Integer = 85
    Public Const frmAntiLagControlWindowNumber As Integer = 86

    Public Const frmDigitalInputModifyWindowNumber As Integer = 87

    Public Const frmTelnovoWindowNumber As Integer = 88
    Public Const frmOilInjectionWindowNumber As Integer = 89
    Public Const frmSpeedoWindowNumber As Integer = 90

    ''' <summary>
    ''' The H-bridge windows are consecutive, so bridge n is 91 + n, ending at 94 before VVC and
    ''' pinout take 95 and 96.
    ''' </summary>
    Public Const frmHbridge0WindowNumber As Integer = 91
    Public Const frmHbridge1WindowNumber As Integer = 92
    Public Const frmHbridge2WindowNumber As Integer = 93
    Public Const frmHbridge3WindowNumber As Integer = 94

    Public Const frmVvcWindowNumber As Integer = 95
    Public Const frmPinoutWindowNumber As Integer = 96

    ''' <summary>
    ''' Codes are listed row-count first, but the number of column choices shrinks as rows grow (6,
    ''' 6, 4, 3, 2, 2), so the code cannot be computed as (rows − 1) × 6 + (cols − 1) past row 3.
    ''' The formula gives 12 for 3x1, which matches, but 18 for 4x1, which is really 16.
    ''' </summary>
    Public Const DISPLAY_SIZE_1x1 As Integer = 0
    Public Const DISPLAY_SIZE_1x2 As Integer = 1
    Public Const DISPLAY_SIZE_1x3 As Integer = 2
    Public Const DISPLAY_SIZE_1x4 As Integer = 3
    Public Const DISPLAY_SIZE_1x5 As Integer = 4
    Public Const DISPLAY_SIZE_1x6 As Integer = 5
    Public Const DISPLAY_SIZE_2x1 As Integer = 6
    Public Const DISPLAY_SIZE_2x2 As Integer = 7
    Public Const DISPLAY_SIZE_2x3 As Integer = 8
    Public Const DISPLAY_SIZE_2x4 As Integer = 9
    Public Const DISPLAY_SIZE_2x5 As Integer = 10
    Public Const DISPLAY_SIZE_2x6 As Integer = 11
    Public Const DISPLAY_SIZE_3x1 As Integer = 12
    Public Const DISPLAY_SIZE_3x2 As Integer = 13
    Public Const DISPLAY_SIZE_3x3 As Integer = 14
    Public Const DISPLAY_SIZE_3x4 As Integer = 15
    Public Const DISPLAY_SIZE_4x1 As Integer = 16
    Public Const DISPLAY_SIZE_4x2 As Integer = 17
    Public Const DISPLAY_SIZE_4x3 As Integer = 18
    Public Const DISPLAY_SIZE_5x1 As Integer = 19
    Public Const DISPLAY_SIZE_5x2 As Integer = 20
    Public Const DISPLAY_SIZE_6x1 As Integer = 21
    Public Const DISPLAY_SIZE_6x2 As Integer = 22

    ''' <summary>
    ''' Channel choices for a display cell run 0–26, with NOTHING at 0 so an unset cell shows
    ''' nothing.
    ''' </summary>
    Public Const DISPLAY_NAME_NOTHING As Integer = 0
    Public Const DISPLAY_NAME_RPM As Integer = 1
    Public Const DISPLAY_NAME_RPM_RATE As Integer = 2
    Public Const DISPLAY_NAME_IGNITION As Integer = 3
    Public Const DISPLAY_NAME_TPS As Integer = 4
    Public Const DISPLAY_NAME_TPS_RATE As Integer = 5
    Public Const DISPLAY_NAME_MAP As Integer = 6
    Public Const DISPLAY_NAME_MAP_RATE As Integer = 7
    Public Const DISPLAY_NAME_AIR As Integer = 8
    Public Const DISPLAY_NAME_WATER As Integer = 9
    Public Const DISPLAY_NAME_BATTERY As Integer = 10
    Public Const DISPLAY_NAME_LAMBDA As Integer = 11
    Public Const DISPLAY_NAME_OIL_PRESSURE As Integer = 12
    Public Const DISPLAY_NAME_OIL_TEMP As Integer = 13
    Public Const DISPLAY_NAME_FUEL_PRESSURE As Integer = 14
    Public Const DISPLAY_NAME_IGN_FACTOR_AIR As Integer = 15
    Public Const DISPLAY_NAME_IGN_FACTOR_WATER As Integer = 16
    Public Const DISPLAY_NAME_IGN_FACTOR_USER_1 As Integer = 17
    Public Const DISPLAY_NAME_IGN_FACTOR_USER_2 As Integer = 18
    Public Const DISPLAY_NAME_IGN_FACTOR_USER_3 As Integer = 19
    Public Const DISPLAY_NAME_TOTAL_IGN_CUT_PERCENT As Integer = 20
    Public Const DISPLAY_NAME_USER_1_IGN_CUT_PERCENT As Integer = 21
    Public Const DISPLAY_NAME_USER_2_IGN_CUT_PERCENT As Integer = 22
    Public Const DISPLAY_NAME_USER_3_IGN_CUT_PERCENT As Integer = 23
    Public Const DISPLAY_NAME_ANALOG_1_V As Integer = 24
    Public Const DISPLAY_NAME_ANALOG_2_V As Integer = 25
    Public Const DISPLAY_NAME_ANALOG_3_V As Integer = 26
    ''' <summary>
    ''' The last value in use, inclusive: it equals DISPLAY_NAME_ANALOG_3_V. By contrast,
    ''' LINE_INDEX_NAME_LAST further down is one past its last entry.
    ''' </summary>
    Public Const DISPLAY_NAME_LAST As Integer = 26


    ' sliders
    Public sliderFuelComp As Short
    ''' <summary>
    ''' Both slider offsets are signed Shorts, so they can hold negative as well as positive
    ''' adjustments.
    ''' </summary>
    Public sliderIgnitionComp As Short

    ' map 3d and cylinder forms variables
    Public mapCompWindowFocusFlag As Byte
    ''' <summary>
    ''' The five view kinds are numbered 1–5, one for each group of zoom and rotation fields in the
    ''' 3D plot section. The value 0 is left unused.
    ''' </summary>
    Public Const FUEL_TYPE As Integer = 1
    Public Const IGNITION_TYPE As Integer = 2
    Public Const LAMBDA_DESIRED_TYPE As Integer = 3
    Public Const LAMBDA_CORRECTION_TYPE As Integer = 4
    Public Const GRAPH_TYPE As Integer = 5

    ''' <summary>
    ''' Arithmetic operation choices 1–4. The value 0 matches no operation.
    ''' </summary>
    Public Const AddIndex As Integer = 1
    Public Const SubtractIndex As Integer = 2
    Public Const MultiplyIndex As Integer = 3
    Public Const DivideIndex As Integer = 4

    Public useFuelOrIgnitionArrayFlag As Boolean
    ' allows us to suppress the main form paint event 
    Public OverridePaintFlag As Boolean

    ' This variable will tell us which window has focus
    Public windowWithFocus As Integer

    Public overrideDisposeFlag As Boolean

    ' directory parameters
    Public startUpDirectory As String
    ''' <summary>
    ''' Every directory and file name string starts as Nothing. Concatenating with &amp; accepts
    ''' Nothing, but calling a String method on one before it is assigned throws
    ''' NullReferenceException.
    ''' </summary>
    Public iniDirectory As String
    Public directoryForCsv As String
    Public directoryForPed As String
    Public directoryForPeb As String
    Public directoryForPeDiag As String
    Public directoryForPeDisp As String
    Public tuneDirectory As String
    Public dataDirectory As String

    ' data acquistion file names
    Public dataAcqfileBase As String
    ''' <summary>
    ''' All four naming options start False until set.
    ''' </summary>
    Public dataAcqFileRunNumFlag As Boolean
    Public dataAcqFileDateFlag As Boolean
    Public dataAcqFileTimeFlag As Boolean
    Public dataAcqFileSizeFlag As Boolean

    ' file parameters
    Public currentSaveFilename As String

    ' update firmware filename
    Public firmwareUpdateFileName As String
    Public etcFirmwareUpdateFileName As String
    Public vvcFirmwareUpdateFileName As String

    Public displaySplashScreenFlag As Boolean
    Public displayOfflineScreenFlag As Boolean
    Public mainWindowLabel As String
    Public msgBoxTitle As String
    Public dataWindowLabel As String
    Public setupWindowLabel As String

    Public ethernetOkFlag As Boolean
    ''' <summary>
    ''' Each of these status values has a second field of the same type holding an earlier value, as
    ''' do dataChangedFlag and configErrorString, so the current and previous states can be
    ''' compared.
    ''' </summary>
    Public ecuOnline As Boolean
    Public ecuOnlineOld As Boolean
    Public ecuUpdateCodeFlag As Boolean

    ' create a global that allows us to override the online status
    Public overRideEcuOnlineFlag As Boolean
    Public passwordValidFlag As Boolean

    ''' <summary>
    ''' Both sample rates are Bytes, limited to 0–255.
    ''' </summary>
    Public zeroRpmSampleRate As Byte
    Public validRpmSampleRate As Byte


    ' trigger diagnostics globals
    Public triggerDiagnosticsSampleTime As Single
    ''' <summary>
    ''' The working count is a Long (64-bit), while the reported count is an Integer. Storing a
    ''' tally above 2,147,483,647 back into the Integer raises OverflowException.
    ''' </summary>
    Public triggerDiagnosticsCount As Integer
    Public triggerDiagnosticeTmpCount As Long

    ' compensation facors array
    Public compFactors As FactorsDataType

    ' system status defines
    Public Const SYSTEM_STATUS_BOOT_BIT As Integer = &H1
    ''' <summary>
    ''' Status flags take bits 0–5 (&amp;H1 to &amp;H20), so boot plus fuel clip reads as &amp;H11.
    ''' </summary>
    Public Const SYSTEM_STATUS_P2_FOUND_BIT As Integer = &H2
    Public Const SYSTEM_STATUS_ARRAY_SWAP_BIT As Integer = &H4
    Public Const SYSTEM_STATUS_SECONDARY_ARRAY_BIT As Integer = &H8
    Public Const SYSTEM_STATUS_FUEL_CLIP_BIT As Integer = &H10
    Public Const SYSTEM_STATUS_MIN_OPEN_TIME As Integer = &H20

    ''' <summary>
    ''' Has the same value, &amp;H2, as SYSTEM_STATUS_P2_FOUND_BIT, so it has to be tested against
    ''' the configuration status, not the system status.
    ''' </summary>
    Public Const CONFIG_STATUS_CYLINDER_ORDER As Integer = &H2

    ' p2 system status
    Public Const SYSTEM_STATUS_P2_CHARGE_TIME_CLIP_BIT As Integer = &H20
    ''' <summary>
    ''' &amp;H20 here matches SYSTEM_STATUS_MIN_OPEN_TIME above, and &amp;H80 is the top bit of a
    ''' byte. These bits belong to the p2 status word, so testing them against the main status would
    ''' give wrong answers.
    ''' </summary>
    Public Const SYSTEM_STATUS_P2_OVERCURRENT As Integer = &H80

    ' p2 system status system status 2
    Public Const P2_SYSTEM_STATUS_VALID_CONFIG_BIT As Integer = &H1
    ''' <summary>
    ''' All four validity bits set reads as &amp;HF. Any lower value means at least one check is
    ''' unset.
    ''' </summary>
    Public Const P2_SYSTEM_STATUS_VALID_COMMAND_BIT As Integer = &H2
    Public Const P2_SYSTEM_STATUS_VALID_STATE_BIT As Integer = &H4
    Public Const P2_SYSTEM_STATUS_VALID_CRANK_BIT As Integer = &H8

    ' ignition cut mask
    Public Const REV_LIMIT_PRIMARY_BIT As Integer = &H1
    ''' <summary>
    ''' Cut reasons are single bits from &amp;H1 to &amp;H2000, with &amp;H4000 unnamed, then
    ''' &amp;H8000 and &amp;H10000. A mask needs more than 16 bits to hold TPS_CAL_BIT. For example,
    ''' a primary rev limit plus launch control gives &amp;H1 Or &amp;H20 = &amp;H21.
    ''' </summary>
    Public Const REV_LIMIT_SECONDARY_BIT As Integer = &H2
    Public Const DIGITAL_INPUTS_BIT As Integer = &H4
    Public Const DECEL_BIT As Integer = &H8
    Public Const MONITOR_BIT As Integer = &H10
    Public Const LAUNCH_CONTROL_BIT As Integer = &H20
    Public Const STOP_ENGINE_BIT As Integer = &H40
    Public Const FLOOD_CLEAR_BIT As Integer = &H80
    Public Const REV_LIMIT_BOOST_BIT As Integer = &H100

    Public Const ANALOG_CUT_1_BIT As Integer = &H200
    Public Const ANALOG_CUT_2_BIT As Integer = &H400
    Public Const ANALOG_CUT_3_BIT As Integer = &H800
    Public Const ANALOG_CUT_4_BIT As Integer = &H1000
    Public Const MODEL_CUT_BIT As Integer = &H2000

    ''' <summary>
    ''' Without a type suffix, &amp;H8000 is an Integer literal equal to +32768, not a negative
    ''' Short. Assigning it to a Short therefore raises OverflowException, while Integer masks take
    ''' it unchanged.
    ''' </summary>
    Public Const SPEED_LIMIT_BIT As Integer = &H8000
    Public Const TPS_CAL_BIT As Integer = &H10000

    ' fuel cut mask
    Public Const EVERY_OTHER_REV_BIT As Integer = &H1

    ' p2 error defines
    Public Const FRAM_OK_BIT As Integer = &H2
    ''' <summary>
    ''' Error bits use &amp;H2, &amp;H4, &amp;H8, &amp;H40 and &amp;H80, leaving &amp;H1, &amp;H10
    ''' and &amp;H20 unnamed in this word.
    ''' </summary>
    Public Const WRONG_FIRMWARE_BIT As Integer = &H4
    Public Const STACK_OVERRUN_BIT As Integer = &H8
    Public Const IGNITION_CLIPPED_HIGH_BIT As Integer = &H40
    Public Const IGNITION_CLIPPED_LOW_BIT As Integer = &H80

    ''' <summary>
    ''' This group and the one below both span &amp;H1–&amp;H80 and reuse the same values, so each
    ''' applies to its own status byte. The same &amp;H5 means water temp plus accel here, but
    ''' sensor 1 low plus load range below.
    ''' </summary>
    Public Const LAMBDA_CONTROL_WATER_TEMP_BIT As Integer = &H1
    Public Const LAMBDA_CONTROL_TPS_RATE_BIT As Integer = &H2
    Public Const LAMBDA_CONTROL_ACCEL_BIT As Integer = &H4
    Public Const LAMBDA_CONTROL_STARTUP_BIT As Integer = &H8
    Public Const LAMBDA_CONTROL_CRANKING_BIT As Integer = &H10
    Public Const LAMBDA_CONTROL_FUEL_DISABLE_BIT As Integer = &H20
    Public Const LAMBDA_CONTROL_USER_BIT As Integer = &H40
    Public Const LAMBDA_CONTROL_DIGITAL_INPUT_BIT As Integer = &H80

    ''' <summary>
    ''' The second lambda control byte: sensor 1 takes bits 0–1, the load and RPM range bits 2–3,
    ''' sensor 2 bits 4–5, and the ignition and delay conditions bits 6–7.
    ''' </summary>
    Public Const LAMBDA_CONTROL_SENSOR1_LOW_BIT As Integer = &H1
    Public Const LAMBDA_CONTROL_SENSOR1_HIGH_BIT As Integer = &H2
    Public Const LAMBDA_CONTROL_LOAD_RANGE_BIT As Integer = &H4
    Public Const LAMBDA_CONTROL_RPM_RANGE_BIT As Integer = &H8
    Public Const LAMBDA_CONTROL_SENSOR2_LOW_BIT As Integer = &H10
    Public Const LAMBDA_CONTROL_SENSOR2_HIGH_BIT As Integer = &H20
    Public Const LAMBDA_CONTROL_IGNITION_BIT As Integer = &H40
    Public Const LAMBDA_CONTROL_DELAY_TIME_BIT As Integer = &H80

    ''' <summary>
    ''' A count kept as a Single stays exact only up to 16,777,216. Beyond that, adding 1 leaves the
    ''' stored value unchanged.
    ''' </summary>
    Public frameMissedCount As Single

    Public dataChangedFlag As Boolean
    Public dataChangedFlagOld As Boolean

    ''' <summary>
    ''' The file number and list count are Bytes (0–255), and dataAcquisitionEvent takes the
    ''' DATA_ACQ_EVENT_* codes below.
    ''' </summary>
    Public dataAcquisitionFileNumber As Byte
    Public dataAcquisitionListCount As Byte
    Public dataAcquisitionSfmStatus As Byte
    Public dataAcquisitionSfmDevice As Byte
    Public dataAcquisitionEvent As Byte
    Public dataAcquisitionTimeOld As Single
    Public dataAcquisitionChannelsChangedFlag As Boolean
    Public dataAcquisitionHeaderCounter As Integer
    Public dataAcquisitionHeaderState As Byte
    Public manualStartEnableFlag As Boolean
    Public manualStartFlag As Boolean
    ''' <summary>
    ''' Event codes run 0–10 with no gaps. Since NOT_AVALIBLE is 0, the Byte field
    ''' dataAcquisitionEvent reads as that state until assigned.
    ''' </summary>
    Public Const DATA_ACQ_EVENT_NOT_AVALIBLE As Integer = 0
    Public Const DATA_ACQ_EVENT_INIT As Integer = 1
    Public Const DATA_ACQ_EVENT_ARMED As Integer = 2
    Public Const DATA_ACQ_EVENT_RUNNING As Integer = 3
    Public Const DATA_ACQ_EVENT_STOP As Integer = 4
    Public Const DATA_ACQ_EVENT_ERROR As Integer = 5
    Public Const DATA_ACQ_EVENT_OFF As Integer = 6
    Public Const DATA_ACQ_EVENT_WAIT_FOR_SUB_SECTOR_ERASE As Integer = 7
    Public Const DATA_ACQ_EVENT_WAIT_FOR_ERASE As Integer = 8
    Public Const DATA_ACQ_EVENT_WRITE_MARKER As Integer = 9
    Public Const DATA_ACQ_EVENT_FORMAT As Integer = 10

    ''' <summary>
    ''' Line slots 0–31. Entries 0–19 are named after channels, and 20–31 carry only their number.
    ''' </summary>
    Public Const LINE_INDEX_RPM As Integer = 0
    Public Const LINE_INDEX_AIR As Integer = 1
    Public Const LINE_INDEX_WATER As Integer = 2
    Public Const LINE_INDEX_TPS As Integer = 3
    Public Const LINE_INDEX_MAP As Integer = 4
    Public Const LINE_INDEX_BATTERY As Integer = 5
    Public Const LINE_INDEX_IGNITION As Integer = 6
    Public Const LINE_INDEX_AIR_TEMP_COMP As Integer = 7
    Public Const LINE_INDEX_WATER_TEMP_COMP As Integer = 8
    Public Const LINE_INDEX_USER_1 As Integer = 9
    Public Const LINE_INDEX_USER_2 As Integer = 10
    Public Const LINE_INDEX_USER_3 As Integer = 11
    Public Const LINE_INDEX_SWITCH_1 As Integer = 12
    Public Const LINE_INDEX_SWITCH_2 As Integer = 13
    Public Const LINE_INDEX_RELAY As Integer = 14
    Public Const LINE_INDEX_LAMBDA As Integer = 15
    Public Const LINE_INDEX_OIL_TEMP As Integer = 16
    Public Const LINE_INDEX_OIL_PRESSURE As Integer = 17
    Public Const LINE_INDEX_FUEL_PRESSURE As Integer = 18
    Public Const LINE_INDEX_CRANK_ERROR_COUNT As Integer = 19
    Public Const LINE_INDEX_20 As Integer = 20
    Public Const LINE_INDEX_21 As Integer = 21
    Public Const LINE_INDEX_22 As Integer = 22
    Public Const LINE_INDEX_23 As Integer = 23
    Public Const LINE_INDEX_24 As Integer = 24
    Public Const LINE_INDEX_25 As Integer = 25
    Public Const LINE_INDEX_26 As Integer = 26
    Public Const LINE_INDEX_27 As Integer = 27
    Public Const LINE_INDEX_28 As Integer = 28
    Public Const LINE_INDEX_29 As Integer = 29
    Public Const LINE_INDEX_30 As Integer = 30
    Public Const LINE_INDEX_31 As Integer = 31
    ''' <summary>
    ''' 32 is one past LINE_INDEX_31, so it works as a count or exclusive bound. DISPLAY_NAME_LAST,
    ''' in contrast, is the last valid value itself.
    ''' </summary>
    Public Const LINE_INDEX_NAME_LAST As Integer = 32

    ' 3D Plot Global Variables
    Public showGridLinesFlag As Boolean
    Public showFloatingCursorFlag As Boolean
    ''' <summary>
    ''' 30000 fits in a Short or any wider type.
    ''' </summary>
    Public Const MAX_RPM As Integer = 30000

    ''' <summary>
    ''' Each 3D view keeps its own zoom, frame zoom, three rotation angles and marker flag, so
    ''' switching tables does not reset another table's view. The Singles all start at 0 until
    ''' assigned.
    ''' </summary>
    Public zoomAxisFuel As Single
    Public zoomFrameFuel As Single
    Public xRotationAngleFuel As Single
    Public yRotationAngleFuel As Single
    Public zRotationAngleFuel As Single
    Public showMarkerFlagFuel As Boolean

    Public zoomAxisIgnition As Single
    Public zoomFrameIgnition As Single
    Public xRotationAngleIgnition As Single
    Public yRotationAngleIgnition As Single
    Public zRotationAngleIgnition As Single
    Public showMarkerFlagIgnition As Boolean

    Public zoomAxisLambdaDesired As Single
    Public zoomFrameLambdaDesired As Single
    Public xRotationAngleLambdaDesired As Single
    Public yRotationAngleLambdaDesired As Single
    Public zRotationAngleLambdaDesired As Single
    Public showMarkerFlagLambdaDesired As Boolean

    Public zoomAxisLambdaCorrection As Single
    Public zoomFrameLambdaCorrection As Single
    Public xRotationAngleLambdaCorrection As Single
    Public yRotationAngleLambdaCorrection As Single
    Public zRotationAngleLambdaCorrection As Single
    Public showMarkerFlagLambdaCorrection As Boolean

    ''' <summary>
    ''' The graph view has the same zoom and rotation fields as the four table views, but no marker
    ''' flag.
    ''' </summary>
    Public zoomAxisGraph As Single
    Public zoomFrameGraph As Single
    Public xRotationAngleGraph As Single
    Public yRotationAngleGraph As Single
    Public zRotationAngleGraph As Single

    ' code version globals
    Public p1VersionMajor As Byte
    ''' <summary>
    ''' Each version part is a Byte, so every component's major, minor, build and sub-build number
    ''' is limited to 0–255.
    ''' </summary>
    Public p1VersionMinor As Byte
    Public p1VersionBuild As Byte
    Public p1VersionBuildSub As Byte
    Public p2VersionMajor As Byte
    Public p2VersionMinor As Byte
    Public p2VersionBuild As Byte
    Public p2VersionBuildSub As Byte

    ''' <summary>
    ''' The boot version has only three parts: there is no BuildSub field for it.
    ''' </summary>
    Public p1BootVersionMajor As Byte
    Public p1BootVersionMinor As Byte
    Public p1BootVersionBuild As Byte

    Public etcVersionMajor As Byte
    Public etcVersionMinor As Byte
    Public etcVersionBuild As Byte
    Public etcVersionBuildSub As Byte

    Public vvcVersionMajor As Byte
    Public vvcVersionMinor As Byte
    Public vvcVersionBuild As Byte
    Public vvcVersionBuildSub As Byte

    ''' <summary>
    ''' One text per component, starting as Nothing like the other strings.
    ''' </summary>
    Public p1VersionString As String
    Public p2VersionString As String
    Public p1BootVersionString As String
    Public etcVersionString As String
    Public vvcVersionString As String

    ''' <summary>
    ''' Boot-load and found flags exist for the main controller and for the etc and vvc components,
    ''' and all start False.
    ''' </summary>
    Public bootLoadModeFlag As Boolean
    Public etcBootLoadModeFlag As Boolean
    Public etcFoundFlag As Boolean
    Public vvcBootLoadModeFlag As Boolean
    Public vvcFoundFlag As Boolean
    Public incorrectVersionModeFlag As Boolean

    ''' <summary>
    ''' Two forms of the MAC address are kept, one with dashes and one without, alongside the IP
    ''' text.
    ''' </summary>
    Public myMacAddressNoDashes As String
    Public myMacAddress As String
    Public myIpAddress As String

    Public tachImageIndex As Short

    Public useHelpFileFlag As Boolean

    ' window parameters
    Public frmFuelFactorsIndex As Short
    Public frmIgnitionFactorsIndex As Short

    ' color defaults globals
    Public FuelFormsBackGroundColor As Color
    ''' <summary>
    ''' The three tracer enables start False, so tracers stay off until a setting turns them on.
    ''' </summary>
    Public IgnitionFormsBackGroundColor As Color
    Public FuelTracerColor As Color
    Public IgnitionTracerColor As Color
    Public DesiredLambdaTracerColor As Color
    Public FuelTracerEnable As Boolean
    Public IgnitionTracerEnable As Boolean
    Public DesiredLambdaTracerEnable As Boolean
    Public fuelGradient As myGradientStruct
    Public ignitionGradient As myGradientStruct
    Public desiredLambdaGradient As myGradientStruct

    ' error codes global
    Public configErrorString As String
    ''' <summary>
    ''' Starts as Nothing, the same as configErrorString, so the two read as equal until one is
    ''' assigned.
    ''' </summary>
    Public configErrorStringOld As String
    ' secondary tables allowed
    Public usingSecondaryTablesFlag As Boolean

    ''' <summary>
    ''' The only named swap action, 1. The value 0 matches none.
    ''' </summary>
    Public Const SWAPPED_ARRAY_ACTION_SWAP As Integer = 1

    Public numberOfCoilsAndInjectors As Integer

    ''' <summary>
    ''' A Byte counter: with default integer checks, incrementing it past 255 raises
    ''' OverflowException rather than wrapping to 0.
    ''' </summary>
    Public realTimeDataCounter As Byte
    Public waitingOnRealTimeDataFlag As Boolean

    ' basic mode global variables
    Public basicModeFlag As Boolean

    ' password globals
    Public getPasswordText As String

    ' select error test globals
    Public okToCheckForErrorsFlag As Boolean

    ' undo and rework buttons counters
    Public undoFuelArrayCounter As Byte
    ''' <summary>
    ''' These undo counters are also Bytes, so they have the same 0–255 limit and raise
    ''' OverflowException on increment past 255 under default checks.
    ''' </summary>
    Public undoIgnitionArrayCounter As Byte
    Public undoLambdaArrayCounter As Byte

    ' fuel and ignition status messages
    Public fuelStatusString As String
    Public fuelStatusBackColor As Color
    Public fuelStatusForeColor As Color
    Public fuelStatusDisplayFlag As Boolean
    ''' <summary>
    ''' Starts False, like every Boolean flag in this module.
    ''' </summary>
    Public configFileErrorFlag As Boolean

    ' global winapi constants
    Public Const WM_SETREDRAW As Integer = &HB

End Module
