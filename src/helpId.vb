''' <summary>
''' Defines named integer identifiers in the 10001 to 10139 range so that other code can refer to
''' help topics by name instead of by bare number. As Public constants in a Module, each one can be
''' used anywhere in the project without qualification, and its value is placed into the calling
''' code at compile time. Blank lines split the constants into groups that follow menu and chapter
''' order, not numeric order. No two constants in the list share a value, so looking up a value
''' leads back to exactly one name.
''' </summary>
Module helpId
    ''' <summary>
    ''' The values in this front-matter group are not contiguous: Warning is 10014 but sits beside
    ''' 10002 and 10003. A new entry's number therefore cannot be worked out from where it appears
    ''' in the list.
    ''' </summary>
    Public Const HELP_ID_LegalDisclaimer As Integer = 10002
    Public Const HELP_ID_UpdatesToTheManual As Integer = 10003
    Public Const HELP_ID_Warning As Integer = 10014

    ''' <summary>
    ''' EngineControlBasics has 10001, the lowest value in the module, yet it comes after the
    ''' front-matter group, which shows that listing order says nothing about the numbers.
    ''' </summary>
    Public Const HELP_ID_EngineControlBasics As Integer = 10001
    Public Const HELP_ID_AbbreviationsAndDefinitions As Integer = 10004
    Public Const HELP_ID_OverviewOfEngineManagement As Integer = 10005

    Public Const HELP_ID_EngineControlHardware As Integer = 10016
    ''' <summary>
    ''' 10134, 10138 and 10139 are far above this group's first value, 10016. Blank lines mark the
    ''' group boundaries, not number ranges.
    ''' </summary>
    Public Const HELP_ID_HardwreDiagram As Integer = 10134
    Public Const HELP_ID_EngineReferenceFrame As Integer = 10138
    Public Const HELP_ID_LoadCalculationMethods As Integer = 10139

    Public Const HELP_ID_FuelMetering As Integer = 10007
    Public Const HELP_ID_IgnitionControl As Integer = 10008
    Public Const HELP_ID_TableInterpolation As Integer = 10126

    Public Const HELP_ID_WiringTheEDGE As Integer = 10009

    ''' <summary>
    ''' This sub-group belongs under WiringTheEDGE (10009) only through the blank lines and the
    ''' names. Nothing in the values ties a child topic to its parent.
    ''' </summary>
    Public Const HELP_ID_ConnectingPowerToTheEDGE As Integer = 10019
    Public Const HELP_ID_ConnectingSensorsToTheEDGE As Integer = 10020

    Public Const HELP_ID_WiringDigitalInputs As Integer = 10026
    Public Const HELP_ID_ConnectingInjectors As Integer = 10023
    Public Const HELP_ID_ExampleWireDiagramsForInjectors As Integer = 10130
    Public Const HELP_ID_ConnectingIgnitionCoils As Integer = 10024
    Public Const HELP_ID_WiringExamplesForIgnitionCoils As Integer = 10132
    Public Const HELP_ID_ControllingAuxilaryDevicesWithDigitalOutputs As Integer = 10124
    Public Const HELP_ID_UsingAnIdleControlMotor As Integer = 10125
    Public Const HELP_ID_WiringExamplesForIdleControlMotors As Integer = 10133
    Public Const HELP_ID_UsingAnExternalTachometer As Integer = 10025
    Public Const HELP_ID_WiringAndUsingACANDevice As Integer = 10034

    Public Const HELP_ID_TuuningTheSystem As Integer = 10011
    Public Const HELP_ID_EstablishingCommunicationWithTheEDGE As Integer = 10018
    Public Const HELP_ID_EngineDataHeader As Integer = 10027
    Public Const HELP_ID_ChangingAndModifyingParameters As Integer = 10137

    Public Const HELP_ID_FileDropDownMenu As Integer = 10056
    Public Const HELP_ID_Open As Integer = 10057
    Public Const HELP_ID_OpenFuelTable As Integer = 10058
    Public Const HELP_ID_OpenIgnitionTable As Integer = 10059
    Public Const HELP_ID_Save As Integer = 10060
    Public Const HELP_ID_Export As Integer = 10061
    Public Const HELP_ID_Import As Integer = 10116

    Public Const HELP_ID_EngineDropDownMenu As Integer = 10062
    Public Const HELP_ID_FindECU As Integer = 10063
    Public Const HELP_ID_QuickFindECU As Integer = 10064
    ''' <summary>
    ''' SetupEngine1 (10117) and SetupEngine (10065) are separate constants with different values.
    ''' The trailing 1 alone does not show which number a caller needs, so check the value before
    ''' using either.
    ''' </summary>
    Public Const HELP_ID_SetupEngine1 As Integer = 10117
    Public Const HELP_ID_SetupEngine As Integer = 10065
    ''' <summary>
    ''' The five tab constants run consecutively from 10118 to 10122, directly after SetupEngine1 at
    ''' 10117.
    ''' </summary>
    Public Const HELP_ID_FuelTab As Integer = 10118
    Public Const HELP_ID_IgnitionTab As Integer = 10119
    Public Const HELP_ID_EnablesTab As Integer = 10120
    Public Const HELP_ID_DefineTDCTab As Integer = 10121
    Public Const HELP_ID_RevLimitTab As Integer = 10122
    Public Const HELP_ID_SetupSensors As Integer = 10066
    Public Const HELP_ID_SetupUserData As Integer = 10067
    Public Const HELP_ID_SetupDigitalNames As Integer = 10068
    Public Const HELP_ID_SetupTables As Integer = 10069
    Public Const HELP_ID_InfoLightConfig As Integer = 10070
    Public Const HELP_ID_StopEngine As Integer = 10071

    Public Const HELP_ID_DiagnosticsDropDownMenu As Integer = 10073
    Public Const HELP_ID_Output As Integer = 10077
    Public Const HELP_ID_Input As Integer = 10078
    Public Const HELP_ID_TriggerSync As Integer = 10079
    Public Const HELP_ID_Injector As Integer = 10080
    Public Const HELP_ID_SystemStatus As Integer = 10081

    ''' <summary>
    ''' The tuning values run consecutively from 10091 to 10106. OnOffControl and TableBasedPWM then
    ''' jump to 10127 and 10128.
    ''' </summary>
    Public Const HELP_ID_TuningDropDownMenu As Integer = 10074
    Public Const HELP_ID_FuelTable As Integer = 10091
    Public Const HELP_ID_FuelAngle As Integer = 10092
    Public Const HELP_ID_IgnitionTable As Integer = 10093
    Public Const HELP_ID_TargetLambdaTable As Integer = 10094
    Public Const HELP_ID_LongTermFactorTable As Integer = 10095
    Public Const HELP_ID_ClosedLoopLambdaControl As Integer = 10096
    Public Const HELP_ID_AirTempCompensationFuel As Integer = 10097
    Public Const HELP_ID_CoolantTempCompensationFuel As Integer = 10098
    Public Const HELP_ID_CylinderCompensationFuel As Integer = 10099
    Public Const HELP_ID_AirTempCompensationIgnition As Integer = 10100
    Public Const HELP_ID_CoolantTempCompensationIgnition As Integer = 10101
    Public Const HELP_ID_CylinderCompensationIgnition As Integer = 10102
    Public Const HELP_ID_MAPCompensation As Integer = 10103
    Public Const HELP_ID_BatteryBarometerCompensation As Integer = 10104
    Public Const HELP_ID_StartingAccelDecelCompensation As Integer = 10105
    Public Const HELP_ID_DigitalOutputs As Integer = 10106
    Public Const HELP_ID_OnOffControl As Integer = 10127
    Public Const HELP_ID_TableBasedPWM As Integer = 10128

    Public Const HELP_ID_IdleAirControl As Integer = 10107
    Public Const HELP_ID_UserInputsModifyFuelIgnition As Integer = 10108
    Public Const HELP_ID_UserInputsCutFuelIgnition As Integer = 10109
    Public Const HELP_ID_DigitalInputs As Integer = 10110
    Public Const HELP_ID_TractionControl As Integer = 10111
    Public Const HELP_ID_SecondaryTables As Integer = 10112
    Public Const HELP_ID_ECUNotes As Integer = 10113
    Public Const HELP_ID_SaveSettingsToECU As Integer = 10114
    Public Const HELP_ID_PasswordProtectECU As Integer = 10115

    Public Const HELP_ID_DisplayDropDownMenu As Integer = 10041
    ''' <summary>
    ''' EngineDataHeader1 (10042) differs from EngineDataHeader (10027) above, so the two names
    ''' point callers to different topic numbers.
    ''' </summary>
    Public Const HELP_ID_EngineDataHeader1 As Integer = 10042
    ''' <summary>
    ''' AdditionalDisplayScreens is 10040, one below the DisplayDropDownMenu value it follows.
    ''' </summary>
    Public Const HELP_ID_AdditionalDisplayScreens As Integer = 10040
    Public Const HELP_ID_3DFuelPlot As Integer = 10043
    Public Const HELP_ID_2DParameterPlot As Integer = 10047
    Public Const HELP_ID_3DParameterPlot As Integer = 10048
    Public Const HELP_ID_RealTimePlot As Integer = 10049
    Public Const HELP_ID_FuelCompensationFactors As Integer = 10050
    Public Const HELP_ID_IgnitionCompensationFactors As Integer = 10051
    Public Const HELP_ID_SystemColors As Integer = 10052
    Public Const HELP_ID_ResetWindowPosition As Integer = 10053
    Public Const HELP_ID_CloseAllWindows As Integer = 10054
    Public Const HELP_ID_CopyDisplayToClipboard As Integer = 10055

    Public Const HELP_ID_DataAcquisitionDropDownMenu As Integer = 10075
    Public Const HELP_ID_ChannelSelection As Integer = 10082
    Public Const HELP_ID_SetupAndControl As Integer = 10083

    ''' <summary>
    ''' The Help menu items run consecutively from 10084 to 10089, and EthernetSetup continues at
    ''' 10090 in its own group.
    ''' </summary>
    Public Const HELP_ID_HelpDropDownMenu As Integer = 10076
    Public Const HELP_ID_Manual As Integer = 10084
    Public Const HELP_ID_WireDiagram As Integer = 10085
    Public Const HELP_ID_About As Integer = 10086
    Public Const HELP_ID_SystemInfo As Integer = 10087
    Public Const HELP_ID_UpdateFirmware As Integer = 10088
    Public Const HELP_ID_ECUDiagnosticReset As Integer = 10089

    Public Const HELP_ID_EthernetSetup As Integer = 10090

    Public Const HELP_ID_MonitorHotkeys As Integer = 10017

    Public Const HELP_ID_InstallingTheHardware As Integer = 10010
    Public Const HELP_ID_TuningProcecdureAndStartingForTheFirstTime As Integer = 10012
    Public Const HELP_ID_TheEDGETechnicalSpecifications As Integer = 10013
    Public Const HELP_ID_TheEDGEWiringDiagram As Integer = 10039

    ''' <summary>
    ''' The compiler does not reject two constants that share a value, so a new entry must take a
    ''' number not already used above to keep lookups by value unambiguous.
    ''' </summary>
    Public Const HELP_ID_FrequentlyAskedQuestions As Integer = 10015

End Module
