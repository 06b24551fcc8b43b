' Holds one snapshot of live readings as public fields. The rpm, tps, map, air and water channels,
' along with others, use RealTimeDataSubType, which pairs a raw and a calibrated value with a
' format, label, unit and cell. Status bytes, flags and counters sit directly in the structure.
' Assigning an instance copies its fields, but the arrays inside stay shared references and are
' Nothing in a new instance.
Option Strict On
Option Explicit On

Public Structure RealTimeDataType
  Public rpm As RealTimeDataSubType
  Public rpmRateOfChange As Single
  Public tps As RealTimeDataSubType
  Public tpsVolts As Single
  Public tpsRateOfChange As Single
  Public map As RealTimeDataSubType
  Public mapRateOfChange As Single
  Public air As RealTimeDataSubType
  Public water As RealTimeDataSubType
  Public battery As RealTimeDataSubType
  Public ignition As RealTimeDataSubType

  ''' <summary>
  ''' UserRealTimeType adds userValue and userRaw to the raw and calibrated pair, but it has no cell
  ''' or unit.
  ''' </summary>
  Public userAnalog() As UserRealTimeType
  Public lambda As RealTimeDataSubType
  Public extra As RealTimeDataSubType


  ''' <summary>
  ''' Like every array field here, these start as Nothing and must be sized before anything is
  ''' indexed.
  ''' </summary>
  Public userOutput() As Boolean
  Public userInput() As Boolean


  Public systemStatus1 As Byte
  Public systemStatus2 As Byte
  Public p2SystemStatus As Byte
  Public p2CrankStatus As Byte
  Public p2InjectorStatus As Byte
  Public p2CoilStatus As Byte
  Public p2ConfigStatus1 As Byte
  Public p2ConfigStatus2 As Byte
  Public p2ConfigStatus3 As Byte
  ''' <summary>
  ''' Each field ending in Old is a second byte that sits beside the same-named status byte above
  ''' it.
  ''' </summary>
  Public p2ConfigStatus1Old As Byte
  Public p2ConfigStatus2Old As Byte
  Public p2ConfigStatus3Old As Byte
  Public outputStatus As Byte
  Public inputStatus As Byte
  Public inputStatusOld As Byte
  Public otherStatus As Byte
  Public digitalInput() As Byte


  Public ignitionDisable As Integer
  Public ignitionDisableUserInputs As Byte

  ''' <summary>
  ''' These three use RealTimeUserSubType, which has no numBytes or unit.
  ''' </summary>
  Public digitalOutputCurrent As RealTimeUserSubType
  Public systemBusVoltage As RealTimeUserSubType
  Public systemTemperature As RealTimeUserSubType


  Public oilPressure As RealTimeDataSubType
  Public oilTemperature As RealTimeDataSubType
  Public fuelPressure As RealTimeDataSubType
  Public digitalOutputEnableFlag As Byte
  Public digitalOutputEnableFlagOld As Byte
  Public sensorHighStatus As Byte
  Public sensorHighStatusLatched As Byte
  Public sensorLowStatus As Byte
  Public sensorLowStatusLatched As Byte

  Public lookupLoad1 As Byte
  Public lookupLoad2 As Byte
  Public lookupRpm1 As Byte
  Public lookupRpm2 As Byte
  Public crankErrorCount As Byte
  ''' <summary>
  ''' These UInt16 counters hold only 0..65535.
  ''' </summary>
  Public timeCounter As UInt16
  Public totalCrankErrors As UInt16

  Public dataAcqPage As Int32
  Public dataAcqSubSector As UInt16
  Public dataAcqSubSubSector As UInt16


  Public primarySoftRevLimitFlag As Byte
  Public secondarySoftRevLimitFlag As Byte
  Public UIextraD() As UInt16
  Public SIextraD() As Int16


  'charge time
  Public numberOfCoils As Byte
  Public chargeTime As UInt16
  Public startingCompTime As Single
  Public startingCompState As Byte
  Public startingCompTemp As Single
  Public startingCompPercentBeforeStart As Single
  Public startingCompPercentAfterStart As Single
  Public startingCompDelayTime As Single
  Public startingCompDecayTime As Single
  Public startingCompPrimingPulse As Single


  'sensors
  Public fireOnToothEdgeFlag As Byte
  Public fuelPumpOnFlag As Byte
  Public fuelPumpDelayFalg As Byte
  Public fuelPumpDisable1 As Byte
  Public fuelPumpDisable2 As Byte

  Public dataAcqWrapFlag As Byte

  'hardware
  Public pulse2SyncFlag As Byte
  Public random2SyncFlag As Byte

  'ignition cut turned into percent from uC
  Public userInputIgnitionCutPercent() As Byte
  Public ignitionCutPercent As Byte

  'tracer
  Public sfmSubSubSector As Single
  Public sfmSubSector As Single

  Public dataAcqFileIndex As Byte
  Public dataAcqEvent As Byte
End Structure


''' <summary>
''' Each reading keeps raw and calibrated Singles, with numBytes, format, label and unit carried
''' next to the value.
''' </summary>
Public Structure RealTimeDataSubType
  Public numBytes As Byte
  Public raw As Single
  Public cal As Single
  Public format As String
  Public label As String
  Public cell As cellType
  Public unit As String
End Structure

Public Structure UserRealTimeType
  Public label As String
  Public raw As Single
  Public cal As Single
  Public format As String
  Public userValue As Single
  Public userRaw As Single
End Structure
