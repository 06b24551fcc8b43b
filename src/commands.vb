Option Strict On
Option Explicit On

''' <summary>
''' Every value here lies in 0 to 255, so each fits in one byte.
''' </summary>
Module commands

  ''' <summary>
  ''' Byte.MinValue widens to Integer with no cast even under Option Strict, giving 0.
  ''' cINPUT_COMMAND_NONE is also 0, so a zero byte matches both "no error" and "no command" by
  ''' value.
  ''' </summary>
  Public Const cINPUT_ERROR_NONE As Integer = System.Byte.MinValue  '0
  ''' <summary>
  ''' Sync and status values reuse numbers that are also command codes (69 and 165), so a byte can
  ''' be told apart only by where it is read, not by its value.
  ''' </summary>
  Public Const cINPUT_SYNC_1 As Integer = 80
  Public Const cINPUT_SYNC_2 As Integer = 69
  ''' <summary>
  ''' Byte.MaxValue widens to 255, the largest value one byte can hold. No other constant in this
  ''' module uses 255, so this error status can be recognised by value alone.
  ''' </summary>
  Public Const cINPUT_STATUS_ERROR As Integer = System.Byte.MaxValue '255
  Public Const cINPUT_STATUS_OK As Integer = 165 'yes, it's acknowledged and accepted
  ''' <summary>
  ''' No other constant here uses 90, so, unlike cINPUT_STATUS_OK at 165, this value can be
  ''' recognised without knowing where in the exchange it was read.
  ''' </summary>
  Public Const cINPUT_COMMAND_OK As Integer = 90

  ''' <summary>
  ''' This shares 0 with cINPUT_ERROR_NONE, so a caller comparing against either name gets the same
  ''' result.
  ''' </summary>
  Public Const cINPUT_COMMAND_NONE As Integer = 0
  Public Const cINPUT_COMMAND_HELLO As Integer = 104
  Public Const cINPUT_COMMAND_VERIFY_IP As Integer = 118
  Public Const cINPUT_COMMAND_ERASE_BOOTSECTOR As Integer = 66
  Public Const cINPUT_COMMAND_REBOOT As Integer = 82
  ''' <summary>
  ''' 83 is also the value of cINPUT_COMMAND_WRITE_CYLINDER_COMP. A received 83 therefore matches
  ''' both names, and only the surrounding exchange can tell which one was meant.
  ''' </summary>
  Public Const cINPUT_COMMAND_REBOOT_FIX As Integer = 83
  Public Const cINPUT_COMMAND_RESET_EEPROM As Integer = 42

  'read commands
  Public Const cINPUT_COMMAND_READ_IGNITION_ARRAY As Integer = 5
  Public Const cINPUT_COMMAND_READ_ANALOG As Integer = 7
  Public Const cINPUT_COMMAND_READ_OTHER As Integer = 8
  Public Const cINPUT_COMMAND_READ_OTHER_TWO As Integer = 9
  Public Const cINPUT_COMMAND_READ_REAL_TIME As Integer = 10
  Public Const cINPUT_COMMAND_READ_EXTRA As Integer = 11
  Public Const cINPUT_COMMAND_READ_FACTORS As Integer = 13
  Public Const cINPUT_COMMAND_READ_EXTRA_ARRAY As Integer = 14
  Public Const cINPUT_COMMAND_READ_VERSION As Integer = 17
  Public Const cINPUT_COMMAND_READ_SWAPPED_ARRAYS As Integer = 18
  Public Const cINPUT_COMMAND_READ_USER_DATA As Integer = 19
  Public Const cINPUT_COMMAND_READ_BASIC_MODE As Integer = 61
  Public Const cINPUT_COMMAND_READ_PWM As Integer = 62
  Public Const cINPUT_COMMAND_READ_COMP_A As Integer = 63
  Public Const cINPUT_COMMAND_READ_USER_ARRAYS As Integer = 64
  ''' <summary>
  ''' This is the command code that shares 69 with cINPUT_SYNC_2.
  ''' </summary>
  Public Const cINPUT_COMMAND_READ_STARTING As Integer = 69
  Public Const cINPUT_COMMAND_READ_TRACER As Integer = 70
  Public Const cINPUT_COMMAND_READ_CHARGE_TIME As Integer = 77
  Public Const cINPUT_COMMAND_READ_DIGITAL_INPUT_COMP As Integer = 78


  'write commands
  Public Const cINPUT_COMMAND_WRITE_IGNITION_ARRAY As Integer = 21
  Public Const cINPUT_COMMAND_WRITE_EXTRA_ARRAY As Integer = 23
  Public Const cINPUT_COMMAND_WRITE_SETUP_BLOCK As Integer = 30
  Public Const cINPUT_COMMAND_WRITE_COMP_BLOCK As Integer = 31
  Public Const cINPUT_COMMAND_WRITE_ANALOG_BLOCK As Integer = 32
  Public Const cINPUT_COMMAND_WRITE_DIGITAL_BLOCK As Integer = 33
  Public Const cINPUT_COMMAND_WRITE_TABLE_BLOCK As Integer = 34
  Public Const cINPUT_COMMAND_WRITE_SWAPPED_ARRAYS As Integer = 36
  Public Const cINPUT_COMMAND_WRITE_SENSOR_BLOCK As Integer = 37
  Public Const cINPUT_COMMAND_WRITE_USER_DATA As Integer = 38
  Public Const cINPUT_COMMAND_WRITE_COMP_A As Integer = 43
  Public Const cINPUT_COMMAND_WRITE_EXTRA As Integer = 44
  Public Const cINPUT_COMMAND_WRITE_USER_ARRAYS As Integer = 81
  ''' <summary>
  ''' This shares 83 with cINPUT_COMMAND_REBOOT_FIX, so a Select Case over received bytes cannot
  ''' tell the two apart by value.
  ''' </summary>
  Public Const cINPUT_COMMAND_WRITE_CYLINDER_COMP As Integer = 83
  Public Const cINPUT_COMMAND_WRITE_SLIDER_COMP As Integer = 85
  Public Const cINPUT_COMMAND_WRITE_STARTING As Integer = 86
  Public Const cINPUT_COMMAND_WRITE_CHARGE_TIME As Integer = 92
  Public Const cINPUT_COMMAND_WRITE_DIGITAL_INPUT_COMP As Integer = 93

  ''' <summary>
  ''' 132 is listed apart from the read group, yet it is far above the highest code there (78).
  ''' </summary>
  Public Const cINPUT_COMMAND_READ_DIAGNOSTIC As Integer = 132


  'flash commands
  Public Const cINPUT_COMMAND_FIRE_DIAGNOSTICS As Integer = 46
  Public Const cINPUT_COMMAND_STOP_ENGINE As Integer = 47
  Public Const cINPUT_COMMAND_RESET_EVENT_COUNTERS As Integer = 48
  Public Const cINPUT_COMMAND_READ_EVENT_COUNTERS As Integer = 49
  Public Const cINPUT_COMMAND_SAVE_DATA As Integer = 50

  Public Const cINPUT_COMMAND_WRITE_TEMPERATURE_ARRAY As Integer = 52

  Public Const cINPUT_COMMAND_SWAPPED_ARRAYS_ACTION As Integer = 53

  Public Const cINPUT_COMMAND_PRIME_ENGINE As Integer = 54


  Public Const cINPUT_COMMAND_TEST As Integer = 100

  'Data acquisition commands
  Public Const cINPUT_COMMAND_DATA_ACQ_READ_DIR As Integer = 160
  ''' <summary>
  ''' The data acquisition codes run consecutively from 160 to 167, one value per command. Inside
  ''' that run, 165 is the code that collides with cINPUT_STATUS_OK.
  ''' </summary>
  Public Const cINPUT_COMMAND_DATA_ACQ_READ_PAGE As Integer = 161
  Public Const cINPUT_COMMAND_DATA_ACQ_ERASE As Integer = 162
  Public Const cINPUT_COMMAND_DATA_ACQ_STATUS As Integer = 163
  Public Const cINPUT_COMMAND_DATA_ACQ_START_STOP As Integer = 164
  Public Const cINPUT_COMMAND_DATA_ACQ_BULK_ERASE As Integer = 165
  Public Const cINPUT_COMMAND_DATA_ACQ_READ_HEADER As Integer = 166
  Public Const cINPUT_COMMAND_DATA_ACQ_READ_FILE_LIST As Integer = 167
  ''''''''''''''''''''''''' Processor 2 commands ''''''''''''''''''''''''''''''
  Public Const cINPUT_COMMAND_P2_HELLO As Integer = 110
  Public Const cINPUT_COMMAND_P2_REBOOT As Integer = 112
  Public Const cINPUT_COMMAND_P2_LOAD_RECORD As Integer = 113
  Public Const cINPUT_COMMAND_P2_LOAD_SETUP As Integer = 114
  ''' <summary>
  ''' The processor 2 codes are not in numeric order. Erase flash (101) and erase boot sector (98)
  ''' lie below the 110 to 114 run used for hello, reboot and loading.
  ''' </summary>
  Public Const cINPUT_COMMAND_P2_ERASE_FLASH As Integer = 101
  Public Const cINPUT_COMMAND_P2_ERASE_BOOT_SECTOR As Integer = 98
  Public Const cINPUT_COMMAND_P2_STOP_DIAGNOSTICS As Integer = 120
  Public Const cINPUT_COMMAND_P2_START_DIAGNOSTICS As Integer = 121
  Public Const cINPUT_COMMAND_P2_GET_DIAGNOSTICS_DATA As Integer = 122
  ''' <summary>
  ''' 123 continues the 120 to 122 diagnostics run, but this constant belongs to processor 1, not
  ''' processor 2.
  ''' </summary>
  Public Const cINPUT_COMMAND_P1_GET_DIAGNOSTICS_DATA As Integer = 123

End Module

''' <summary>
''' The signed 16-bit entries allow -32768 to 32767, and all three arrays are Nothing until
''' allocated.
''' </summary>
Public Structure compType
  ''' <summary>
  ''' Arrays are reference types, so copying a compType copies only the three array references. Two
  ''' copies then share and mutate the same elements.
  ''' </summary>
  Dim array(,) As Int16
  ''' <summary>
  ''' loadArray and tempArray are one-dimensional, unlike the two-dimensional array above them, and
  ''' each is allocated on its own.
  ''' </summary>
  Dim loadArray() As Int16
  Dim tempArray() As Int16
End Structure
