''' <summary>
''' In a Structure, Dim declares a Public field. A new value has enable False, data Nothing, and
''' text, format and unit Nothing rather than empty, so check them before use.
''' </summary>
Public Structure dataAcqSubType
    Dim enable As Boolean
    Dim data As Single()
    Dim text As String
    Dim format As String
    Dim unit As String
End Structure

''' <summary>
''' Several fields repeat names from engineDataType, but the types are not all the same. Assigning
''' across the two structures converts values, as with lambdaStochRatio.
''' </summary>
Public Structure dataAcqHeaderType
    Dim airTempSensorChannel As Byte
    Dim waterTempSensorChannel As Byte
    Dim mapSensorType As Byte
    Dim tpsSensorType As Byte
    Dim oilPressureSensorChannel As Byte
    Dim oilTemperatureSensorChannel As Byte
    Dim fuelPressureSensorChannel As Byte
    Dim ignitionEnableAirTempComp As Byte           '<Ignition Compensation> Enable On Air Temp
    Dim ignitionEnableWaterTempComp As Byte         '<Ignition Compensation> Enable On Coolant Temp
    'Display
    Dim systemPressureType As Byte        'system pressure type [kPA,psi...]
    Dim systemTemperatureType As Byte     'Temperature type [C,F]
    'sensor
    Dim lambdaSensorChannel As Byte     'lambda sensor channel
    ' digital outputs
    Dim digitalOutputType As Byte               '<Output Type>
    '<DIAGNOSTICS><INPUT><STATUS>
    Dim digitalInputType() As Byte              '<Input Type> Gets digital name
    ''' <summary>
    ''' These arrays and digitalInputType above are each Nothing until sized. Nothing here keeps
    ''' their lengths equal, so loop over each one by its own bounds.
    ''' </summary>
    Dim userInputEnable() As Byte               'Input Enable
    Dim userInputType() As Byte                 'Condition [active on (0)/active off (1)]
    'lambda
    Dim lambdaDisplayType As Byte        'Display Type [ Lambda, AFR ]
    ''' <summary>
    ''' This is Single here but UShort in engineDataType. Assigning it across drops the fraction:
    ''' CUShort(14.7) gives 15.
    ''' </summary>
    Dim lambdaStochRatio As Single          'stochimetric air-fuel ratio

End Structure

''' <summary>
''' A Structure copies by value, but raw, cal and backgroundColor are arrays. A copied
''' engineArrayType therefore shares the same arrays as its source, and writing a cell through one
''' copy shows in the other.
''' </summary>
Public Structure engineArrayType
    'Data MAPS
    Public raw(,) As UShort
    ''' <summary>
    ''' raw cells hold 0 to 65535 and cal cells are Single. Nothing here keeps raw, cal and
    ''' backgroundColor the same size, so code walking one array by another's bounds depends on them
    ''' being sized alike.
    ''' </summary>
    Public cal(,) As Single
    Public format As String
    ''' <summary>
    ''' Color is System.Drawing.Color, and Color.Empty is the default for an unset cell.
    ''' </summary>
    Public backgroundColor(,) As Color
End Structure

''' <summary>
''' The fields named digitalOutputType in dataAcqHeaderType and engineDataType are Byte values or
''' Byte arrays, not this structure.
''' </summary>
Public Structure digitalOutputType
    ''' <summary>
    ''' Short holds -32768 to 32767 and status defaults to False.
    ''' </summary>
    Dim onValue As Short
    Dim offValue As Short
    Dim type As Byte
    Dim status As Boolean
End Structure

''' <summary>
''' A new engineDataType has every numeric field at 0 and every array at Nothing. Loading code must
''' size each array before indexing it, or the access throws NullReferenceException. Copying the
''' structure copies the scalar fields, but both copies share the same arrays.
''' </summary>
Public Structure engineDataType
    Dim systemTempType As Byte      'system temperature type [C F]
    Dim systemPressureType As Byte      'system pressure type [kPa psi...]
    'Inputs
    'Pickup
    Dim loadType As Byte            'load type
    Dim numberOfTachPulsesType As Byte      'number of tach pulse type [1/2/4 pulses per tach out]
    Dim tachDutyFlag As Byte        '50/50 duty cycle flag
    'SensorNumberOfCylindersType
    Dim numberOfCylindersType As Byte
    ' sensors
    'mapSensor
    Dim mapSensorType As Byte
    ''' <summary>
    ''' The bounds and calibration values are Short, -32768 to 32767. The UShort fields below hold 0
    ''' to 65535, and no field here has a fraction.
    ''' </summary>
    Dim mapSensorLowerBounds As Short
    Dim mapSensorUpperBounds As Short
    Dim mapSensorLowerCal As Short
    Dim mapSensorUpperCal As Short
    Dim mapSensorOutOfRangeValue As Short                   'Fixed map value
    'tpsSensor
    Dim tpsSensorType As Byte
    Dim tpsSensorLowerBounds As Short
    Dim tpsSensorUpperBounds As Short
    ''' <summary>
    ''' These are UShort, unlike the Short bounds above, so a negative value cannot be stored in
    ''' either.
    ''' </summary>
    Dim tpsSensorMaxVolts As UShort
    Dim tpsSensorMinVolts As UShort
    Dim tpsSensorOutOfRangeValue As Short                   'Fixed tps value
    'airTempSensor
    Dim airTempSensorChannel As Byte
    Dim airTempSensorType As Byte
    Dim airTempLowerBounds As Short
    Dim airTempUpperBounds As Short
    Dim airTempSensorOutOfRangeValue As Short                   'Fixed airTemp value
    'waterTempSensor
    Dim waterTempSensorChannel As Byte
    Dim waterTempSensorType As Byte
    Dim waterTempLowerBounds As Short
    Dim waterTempUpperBounds As Short
    Dim waterTempSensorOutOfRangeValue As Short                       'Fixed water value
    ' oilPressureSensor
    Dim oilPressureSensorChannel As Byte
    Dim oilPressureSensorType As Byte
    ' oilTempSensor
    Dim oilTempSensorChannel As Byte
    Dim oilTempSensorType As Byte
    ' fuelPressureSensor
    Dim fuelPressureSensorChannel As Byte
    Dim fuelPressureSensorType As Byte
    'syncInput
    'triggerWheel
    Dim missingToothSensitivityType As Byte
    Dim triggerFilterType As Byte
    Dim triggerWheelType As Byte
    Dim triggerSensorType As Byte
    Dim triggerPolarityType As Byte
    Dim triggerPeakType As Byte
    'syncPulses
    Dim syncPulsesType As Byte
    Dim syncSensorType As Byte
    'syncTooth
    Dim syncTooth As Byte
    Dim syncPolarityType As Byte
    Dim syncPeakType As Byte
    'IgnitionType
    Dim ignitionType As Byte
    Dim smartCoilEnable As Byte                             'smart coil control enable/disable [disable/enable]
    Dim triggerReferenceAngle As Short                      'trigger reference angle
    'Staged
    Dim stagedEnable As Byte                                'Staged Enable
    Dim stagedLoadIndex As Byte                             'Determine the load to compare
    Dim stagedRpmIndex As Byte                              'Determine the rpm to compare
    'Every Other Rev Open Time
    Dim everyOtherRevOpenTimeEnable As Byte
    Dim everOtherRevOpenTime As UShort
    'Charge Time
    Dim chargeTimeArray() As UShort
    ''' <summary>
    ''' The three charge-time one-dimensional arrays are Nothing until sized. chargeTimeValueArray
    ''' is two-dimensional Byte, so each cell holds only 0 to 255.
    ''' </summary>
    Dim chargeTimeRpmArray() As UShort
    Dim chargeTimeVoltArray() As UShort
    ''' <summary>
    ''' Nothing here ties the dimensions of chargeTimeValueArray to the lengths of the rpm and volt
    ''' arrays.
    ''' </summary>
    Dim chargeTimeValueArray(,) As Byte
    'Primary Revolution Limit
    Dim primaryRevLimitEnable As Byte
    Dim primaryRevLimitRpm As UShort
    Dim primaryRevLimitDeadband As UShort
    'Two-Step
    Dim twoStepRevLimitEnable As Byte
    Dim twoStepRevLimitRpm As UShort
    Dim twoStepRevLimitDeadband As UShort
    Dim twoStepRevLimitArmChannel As Byte
    Dim twoStepRevLimitInvertFlag As Byte
    'Ignition
    'ignitionEnable
    Dim ignitionEnable As Byte
    'Ignition Compensation Enables
    Dim ignitionCompAirEnable As Byte
    Dim ignitionCompWaterEnable As Byte
    Dim ignitionCompStartingEnable As Byte
    'Barometer Ignition Compensation
    Dim baroIgnCompArray() As Short
    ''' <summary>
    ''' baroIgnCompPoints is a Byte count, 0 to 255, kept apart from baroIgnCompArray. Nothing here
    ''' keeps the count and the array length equal, so check both before indexing.
    ''' </summary>
    Dim baroIgnCompPoints As Byte
    'MAP Ignition Compensation
    Dim mapCompIgnitionArray() As Short
    Dim mapCompMapArray() As Short
    ''' <summary>
    ''' mapCompPoints is kept apart from mapCompIgnitionArray and mapCompMapArray in the same way,
    ''' and neither array's length is tied to it.
    ''' </summary>
    Dim mapCompPoints As Byte
    'FuelPump
    Dim fuelPumpPrimeTime As UShort
    'StartingIgnition
    Dim startingIgnitionFireOnToothEdgeFlag As Byte
    Dim startingIgnitionAngle As Short
    Dim startingIgnitionRpm As UShort
    Dim startingIgnitionCycles As UShort
    'CylinderCompIgnition
    Dim cylinderCompIgnitionEnable As Byte
    Dim cylinderCompIgnitionType As Byte
    Dim cylinderCompIgnitionInputArray() As Short
    Dim cylinderCompIgnitionValueArray(,) As Short
    'DigitalOutputs
    Dim digitalOutputTestLightFlag() As Byte
    Dim digitalOutputType() As Byte
    Dim digitalOutputValues() As Short
    'DigitalInputs  
    Dim digitalInputType() As Byte                  'input Type 
    Dim digitalInputDirection As Byte                           'input direction
    Dim digitalInputFixedAdvance() As Short                     'input fixed advance
    'FuelComp              
    '<DIGITAL INPUTS><Fuel/Ignition Comp>
    Dim digitalInputFuelCompEnable As Byte                      'enable
    Dim digitalInputFuelComp() As Short                         'fuel comp percent
    Dim digitalInputFuelCompFilter As Byte                      'filtertype
    Dim digitalInputFuelCompInvertFlag As Byte                  'invert switch
    'IgnComp              
    '<DIGITAL INPUTS><Fuel/Ignition Comp>
    Dim digitalInputIgnCompEnable As Byte                       'enable
    Dim digitalInputIgnComp() As Short                          'ign comp advance
    Dim digitalInputIgnCompFilter As Byte                       'filtertype
    Dim digitalInputIgnCompInvertFlag As Byte                   'invert switch
    'IgnCut        
    '<USER INPUT><IgnCut>
    Dim digitalInputIgnCutEnable As Byte                         'enable <USER INPUT><IgnitionCut>
    Dim digitalInputIgnCut() As Byte                            'ign cut
    Dim digitalInputIgnCutFilter As Byte                        'filtertype
    Dim digitalInputIgnCutInvertFlag As Byte                    'invert switch
    'Extra Array For Save Indexing
    Dim extraArray() As Byte
    ' Save array indexing for saving
    Dim dataAcqSaveList() As Byte
    'INJECTOR CHANNELS
    Dim stuckInjectorCounter As UShort
    ''' <summary>
    ''' A Byte counter tops out at 255 and a UShort counter or total at 65535. Adding 1 past these
    ''' throws OverflowException unless integer overflow checks are turned off.
    ''' </summary>
    Dim allReadyOnInjectorCounter As UShort
    ''' <summary>
    ''' The per-channel counter arrays and their Total arrays are sized separately, so a channel
    ''' index valid in one is not guaranteed valid in the other.
    ''' </summary>
    Dim injectorOverCurrentCounter() As Byte
    Dim injectorOverCurrentCounterTotal() As UShort
    'COIL CHANNELS
    Dim stuckCoilCounter As UShort
    Dim allReadyOnCoilCounter As UShort
    Dim coilOverCurrentCounter() As Byte
    Dim coilOverCurrentCounterTotal() As UShort
    'DIGITAL OUTPUT CHANNELS
    Dim digitalOutputOverCurrentCounter() As Byte
    Dim digitalOutputOverCurrentCounterTotal() As UShort
    'coilInjectorClipped
    Dim coilInjectorClippedCounter() As Byte
    Dim coilInjectorClippedCounterTotal() As UShort
    'sensorOutOfRange
    Dim sensorOutOfRangeCounters() As Byte
    Dim sensorOutOfRangeCountersTotal() As UShort
    'powerOn
    Dim powerOnCounter As UShort
    'running
    Dim runningCounter() As Byte
    'IAC
    Dim iacEnable As Byte
    Dim iacPolarity As Byte
    Dim iacType As Byte
    '<IacPosition><Regulation>
    Dim iacGainP As Short                                       'Motor Gain Proportional
    Dim iacGainI As Short                                       'Motor Gain Integral
    Dim iacGainD As Short                                       'Motor Gain Derivative
    Dim iacRpmDeadBand As Short                            '<IacRPM> Band RPM
    Dim iacMaxRpm As Short
    Dim iacMaxLoad As Short
    Dim iacRpmStart As Short
    '<IacPosition><Regulation>
    Dim iacMinPosition As Short                            'Minimum motor closed position
    Dim iacMaxPosition As Short                            'Maximum motor open position
    Dim iacControlTime As Byte                                  'Update Immediate Position
    Dim iacStepRateType As Byte                                    'iac Step Rate [50 - 240 Hz] - Flagged
    Dim iacPowerLevelType As Byte                                   'iac Power Level (100% - 25%)
    Dim iacRpmFilterType As Byte                                   'iac Filter Type [RPM, RPM Change]
    Dim iacLoadType As Byte         'iac load type [MAP, TPS, Speed density]
    Dim iacRangeExtender As Byte     'iac range extender
    ' Temperature type
    Dim iacTempType As Byte             'iac temp type
    '<IAC><Regulation>
    Dim iacLoadArray() As Short                                      'load array
    Dim iacTempArray() As Short                                      'temp compensation array
    ''' <summary>
    ''' iacParkArray is two-dimensional Byte, 0 to 255 per cell. The other iac arrays are
    ''' one-dimensional and each is sized on its own.
    ''' </summary>
    Dim iacParkArray(,) As Byte                                 'park position array
    Dim iacTargetRpmArray() As Short                                 'iac target
    Dim iacStartPositionArray() As Byte                             'iac start
    Dim iacMinPositionArray() As Byte                               'iac min position
    Dim iacMaxPositionArray() As Byte                               'iac max position
    Dim iacTargetPositionArray() As Byte                            'iac target start position
    Dim iacIgnCompArray() As Short                                  'iac Ignition Comp
    Dim iacIgnTargetErrorArray() As Short                            'iac Ignition Rpm Error
    Dim iacFuelCompArray() As Short                                  'iac Fuel Comp
    Dim iacFuelPositionArray() As Short                              'iac Fuel Linear Position
    Dim iacRpmBump() As Short                                       'iac RPM bump
    'Iac specific Enables
    Dim iacIgnCompEnable As Byte                                   'Enable Ign comp
    Dim iacFuelCompEnable As Byte                                   'Enable Fuel Comp
    Dim iacFuelCompRangeEnable As Byte                             'Enable Fuel position to rpm [Based on tps input]
    Dim iacTpsPercent As Short                                 'tps<% change> on start to inc/dec position
    'Timings
    Dim iacStartTime As UShort                                'Start Up Time
    Dim iacUpdateRate As UShort                               'Normal Update Rate
    Dim iacUpdateRateIncrease As UShort                               'Increase Update Rate
    Dim iacUpdateRateDecrease As UShort                               'Decrease Update Rate
    Dim iacUpdateRatePark As UShort                           'Park Update Rate
    Dim iacUpdateRateStart As UShort
    Dim iacDesiredPositionManual As Short                     'desired position<manual mode>
    Dim iacMode As Byte                               'iac mode 
    Dim iacTestMode As Byte                                   'iac test
    Dim iacDisableChannel As Byte                     'iac Disable Channel
    Dim iacDisableCondition As Byte                              'iac Disable Condition
    Dim iacDisableValue As Short                                    'iac Disable Value
    Dim iacFiveWireUserOtherPortsFlag As Byte       'shut down other 3 coils
    Dim iacAdaptiveEnable As Byte
    Dim iacAdaptiveLockout As Byte
    Dim iacAdaptiveMinTemp As Short
    Dim iacAdaptiveMaxTemp As Short
    Dim iacAdaptivePosition As Short
    Dim iacAdaptiveTime As UShort
    Dim iacAdaptiveMaxTime As UShort
    'Bump
    Dim iacBumpEnable As Byte                                    'Enable bump
    Dim iacBumpInputChannel As Byte                             'Bump Input Channel
    Dim iacBumpInputInvertFlag As Byte                  'Invert flag
    Dim iacBumpOutputInvertFlag As Byte                 'Invert flag
    Dim iacBumpOutputChannel As Byte                            'Bump Output Channel
    Dim iacBumpOutputOnWithInputFlag As Byte                  'turn output on with input flag
    Dim iacBumpOutputDuration As UShort                          'output duration
    Dim iacBumpPercentFuel As Short
    Dim iacBumpPosition As Byte
    'Desired Position
    Dim iacDesiredPositionStart As Short               'start
    Dim iacDesiredPositionPark As Short                'park
    'Constraints
    Dim iacDesiredPositionMin As Short                     'min
    Dim iacDesiredPositionMax As Short          'max
    Dim iacIdleRpm0 As Short
    Dim iacIdleRpm1 As Short                         'idle rpm 1

    Dim lcEnable As Byte                                                  '<LAUNCH CONTROL> Enable
    Dim lcType As Byte                                                   '<LAUNCH CONTROL> Type [ Rpm Array , Rpm Launch]
    Dim lcArmChannel As Byte                                      '<LAUNCH CONTROL> Arm Channel
    Dim lcArmInvertFlag As Byte                                     '<LAUNCH CONTROL> Invert Arm Channel
    Dim lcArmValue As Short                                         '<LAUNCH CONTROL> Value [ For Analog Channels ]
    Dim lcStartChannel As Byte                                    '<LAUNCH CONTROL> Start Channels
    Dim lcStartInvertFlag As Byte                                   '<LAUNCH CONTROL> Invert Start Channel
    Dim lcStartValue As Short                                       '<LAUNCH CONTROL> Value [ For Analog Channels ]
    Dim lcRevLimitRpmDeadBand As Short                             '<LAUNCH CONTROL> Revlimit dead band rpm
    ' Launch Control Array
    Dim lcRevLimitRpmArray() As Short                              '<LAUNCH CONTROL> RevLimit RPM ARRAY
    Dim lcTimeArray() As Short                                   '<LAUNCH CONTROL> TIME ARRAY
    Dim lcIgnitionCompArray() As Short                            '<LAUNCH CONTROL> Ignition Comp
    'AntiLag
    Dim alEnable As Byte                                '<ANTI LAG> Enable
    Dim alType As Byte                                   '<ANTI LAG> Type
    Dim alArmChannel As Byte                                      '<ANTI LAG> Arm Channel
    Dim alArmInvertFlag As Byte                                     '<ANTI LAG> Invert Arm Channel
    Dim alArmValue As Short                                         '<ANTI LAG> Arm Value [ For Analog Channels ]
    Dim alStartChannel As Byte                                    '<ANTI LAG> Start Channels
    Dim alStartInvertFlag As Byte                                   '<ANTI LAG> Invert Start Channel
    Dim alStartValue As Short                                       '<ANTI LAG> Value [ For Analog Channels ]
    Dim alRevLimitRpmDeadBand As Short                             '<ANTI LAG> Revlimit dead band rpm
    Dim alRevLimitRpm As Short                                    '<ANTI LAG> Revlimit rpm
    Dim alTempLimit As Short                                        '<ANTI LAG> Temp shut off
    Dim alTempType As Byte
    ' Anti Lag Array
    Dim alFuelCompArray() As Short                              '<ANTI LAG> Fuel compensation array
    Dim alIgnitionCompArray() As Short                            '<ANTI LAG> Ignition Comp
    Dim alLoadArray() As Short                               '<ANTI LAG> LOAD ARRAY
    'LAMBDA
    Dim lambdaSensorChannel As Byte    'wideband lambda sensor channel
    Dim lambdaDisplayType As Byte      'Display Type [ Lambda, AFR ]
    ''' <summary>
    ''' UShort holds 0 to 65535 with no fraction, while dataAcqHeaderType keeps this value as
    ''' Single.
    ''' </summary>
    Dim lambdaStochRatio As UShort          'stochimetric air-fuel ration
    Dim lambdaSensorType As Byte        'wideband sensor type
    Dim lambdaEnable As Byte            'wideband enable
    'WB O2 
    Dim lambda1Cal_0V As Short
    Dim lambda1Cal_5V As Short
    ' sensors<filter type>
    Dim airTempFilterType As Byte
    Dim waterTempFilterType As Byte
    Dim mapFilterType As Byte
    Dim tpsFilterType As Byte
    Dim lambda1FilterType As Byte
    ' userdata DIGITAL NAMES
    Dim digitalInputName() As analogNameType
    ''' <summary>
    ''' digitalInputName and digitalOutputName are Nothing until sized. Their lengths are not tied
    ''' to digitalInputType or digitalOutputType above.
    ''' </summary>
    Dim digitalOutputName() As analogNameType
    'analog channels <filter type>
    Dim analogChannelFilter() As Byte
    'analog channels<array>
    Dim analogChannelName() As analogNameType
    ''' <summary>
    ''' Each analog-channel setting is its own array. Nothing here keeps their lengths equal, so
    ''' reading one channel across all of them needs every array sized past that index.
    ''' </summary>
    Dim analogChannelCalVoltage1() As Short
    Dim analogChannelCalVoltage2() As Short
    Dim analogChannelCalValue1() As Short
    Dim analogChannelCalValue2() As Short
    Dim analogChannelCalRange() As Byte
    Dim analogChannelScale() As analogCalType
    Dim analogChannelOffset() As analogCalType
    ' fast interrupt
    Dim fastInterruptType As Byte
    Dim fastInterruptDelayTimeIndex As Byte
    Dim fastInterruptCutTimeIndex As Byte
    Dim fastInterruptResetTimeIndex As Byte
    ' user tables
    Dim user() As userType
    ' for loading purposes only [do not save]
    Dim engineType As Byte
    Dim modelConfig As Byte
    ''' <summary>
    ''' These four arrays are Nothing until sized, like every other array field in this structure.
    ''' </summary>
    Dim comp() As compType
    Dim pComp() As p_compType
    Dim UIextraS() As UShort
    Dim SIextraS() As Short
    ' userTempSensor()
    Dim userTempEnable As Byte
    Dim user1TempSensorType As Byte
    Dim user2TempSensorType As Byte
    ''' <summary>
    ''' tempSensorResistance is two-dimensional UShort, so each cell holds 0 to 65535 and no
    ''' negative values.
    ''' </summary>
    Dim tempSensorResistance(,) As UShort
    ' analog cut variables
    Dim analogCutType() As Byte
    Dim analogCutChannel() As Byte
    ''' <summary>
    ''' analogCutPoints is two-dimensional Short, sized separately from analogCutType and
    ''' analogCutChannel.
    ''' </summary>
    Dim analogCutPoints(,) As Short
    Dim ignitionAngleMax As Short
    Dim ignitionAngleMin As Short
    ' cylinder ignition compensation
    Dim cylinderTooth() As Byte
    Dim cylinderOffsetAngle() As Byte
    Dim cylinderOrder() As Byte
    ''' <summary>
    ''' With no As clause this field is Object. A number stored in it is boxed, and reading it back
    ''' as a number needs a conversion.
    ''' </summary>
    Dim referenceFrame
    Dim infoLightEnable As Byte
    Dim etcEnable() As Byte
    Dim etcTpsType() As Byte
    Dim etcPpsType() As Byte
    Dim etcPpsSetpointArray() As Short
    ''' <summary>
    ''' The three etc setpoint arrays and the etc per-channel settings are each Nothing until sized,
    ''' with no shared length.
    ''' </summary>
    Dim etcTpsPrimarySetpointArray() As Short
    Dim etcTpsSecondarySetpointArray() As Short
    Dim etcMode As Byte
    Dim etcOpenLoopVoltage() As Short
    Dim etcGainP() As Short
    Dim etcGainI() As Short
    ' Variable Valve Control
    Dim vvcLoadType As Byte '<vvc> type
    Dim vvcLoadArray() As Short                                      'load array
    Dim vvcRpmArray() As Short                                      'rpm array
    Dim accelBaseArray() As Short                                    '<Accel Decel Compensation> acceleration base fuel array
    ' Accel Decel Compensation fuel
    Dim accelRateArray() As Short                                    '<Accel Decel Compensation> acceleration rate fuel array
    Dim decelBaseArray() As Short                                    '<Accel Decel Compensation> deceleration base fuel array
    Dim decelRateArray() As Short                                    '<Accel Decel Compensation> deceleration rate fuel array
    Dim accelTimeArray() As Short                                    '<Accel Decel Compensation> acceleration time array
    Dim decelTimeArray() As Short                                    '<Accel Decel Compensation> deceleration time array
    Dim accelTimeRpmArray() As Short                               '<Accel Decel Compensation> acceleration time rpm array
    Dim accelLoadCompArray() As Short                                    '<Accel Decel Compensation> acceleration load comp array
    Dim decelLoadCompArray() As Short                                    '<Accel Decel Compensation> deceleration load comp array
    Dim accelLoadArray() As Short                                    '<Accel Decel Compensation> load array
    Dim accelTempCompArray() As Short                                    '<Accel Decel Compensation> acceleration temp comp array
    Dim decelTempCompArray() As Short                                    '<Accel Decel Compensation> deceleration temp comp array
    Dim accelTempArray() As Short                               '<Accel Decel Compensation> temp array
    Dim accelRpmCompArray() As Short                                    '<Accel Decel Compensation> acceleration rpm comp array
    Dim decelRpmCompArray() As Short                                    '<Accel Decel Compensation> deceleration rpm comp array
    Dim accelRpmArray() As Short                               '<Accel Decel Compensation> rpm array
    Dim accelType As Byte                               '<Accel Decel Compensation> Type [Rate / Base]
    Dim accelFilterType As Byte                '<Accel Decel Compensation> Filter Type
    Dim accelDecelTimePercent As Byte                 '<Accel Decel Compensation> Time Percent
    Dim accelTempType As Byte
    Dim accelMinLoad As Short
    Dim decelMinRpm As Short                      '<ACCEL DECEL><decel fuel cut entry rpm>
    ' Serial Can
    Dim canBusRate As Byte
    ' mass air flow
    Dim mafLowerBounds As UShort
    Dim mafUpperBounds As UShort
    Dim mafSensorChannel As Byte
    Dim mafSensorType As Byte
    Dim mafFilterType As Byte
    Dim mafSensorVoltageCal() As Short
    Dim mafSensorGramsPerSecCal() As Short
    Dim mafSensorOutOfRangeValue As Short
    ' user defined array
    Dim uavEnable As Byte                                        'user defined array enable
    Dim uavFuelFlowRate As UShort                           'fuel flow rate
    Dim uavFuelPressureRefFlag As Byte                        'fuel "get pressure function"<refrence flag>
    Dim uavFuelResetPort As Byte
    Dim uavFuelCorrectionMaxFactor As UShort
    Dim uavExhaustTemp1Channel As Byte               'exhaust temp 1 channel
    Dim uavExhaustTemp2Channel As Byte               'exhaust temp 2 channel
    Dim uavCylinderTemp1Channel As Byte                       'cylinder temp 1 channel
    Dim uavCylinderTemp2Channel As Byte                       'cylinder temp 2 channel
    ' camshaft synchronization
    Dim pulse2syncChannel As Byte
    Dim pulse2SyncDelta As UShort
    Dim pulse2SyncPercent As UShort
    Dim pulse2SyncRpm As UShort
    Dim pulse2SyncMinFlag As Byte
    Dim run2SyncEnable As Byte
    Dim random2SyncEnable As Byte
    'OIL Injection
    Dim oilInjectionEnable As Byte
    Dim oilInjectionChannel As Byte
    Dim oilInjectionPulseWidth As Short
    Dim oilInjectionRpmArray() As Short
    Dim oilInjectionPulseArray() As Short
    ' speedo
    Dim speedoEnable As Byte
    Dim speedoOutputChannel As Byte
    Dim speedoInputChannel As Byte
    Dim speedoFilterType As Byte
    Dim speedoPulsesPerMile As UShort
    Dim speedoPulsesPerRev As UShort
    Dim speedoDistancePerRev As UShort
    ' radiator fan
    Dim relayType As Byte
    Dim fanOnTemp As Short
    Dim fanOffTemp As Short
    Dim rpmOnValue As Short
    Dim rpmOffValue As Short
    ' data acquisition
    Dim dataAcqStartCondition As Byte
End Structure
