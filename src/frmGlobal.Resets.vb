' Fills module-level settings with their default values and converts between the integer units
' stored by the ECU and the values a user types or sees. The reset routines take no arguments and
' return nothing; each one only writes shared arrays and fields (plot colours, display layouts,
' gradient settings, plot channels, saved window geometry, 3D view parameters) that other code
' reads. The conversion functions work in pairs that undo each other: frequency is scaled by 5,
' volts by 1000, ignition angle by 2 with an offset of 40, and user analog values by a
' power-of-two factor chosen from a range code. Rounding and clamping make each round trip exact
' only to the resolution of the stored unit.
Imports System.Math
Imports System.Environment
Imports Microsoft.VisualBasic.FileIO

Imports System.Drawing.Printing
Imports System.Runtime.InteropServices


Partial Module frmGlobal

#Region "set color for strip charts"

    Public Sub resetPlotColors()
        Dim colorNumber As Integer
        '   set the primary colors array
        lineColor(0) = Color.Aqua
        lineColor(1) = Color.Fuchsia
        lineColor(2) = Color.Yellow
        lineColor(3) = Color.Lime
        lineColor(4) = Color.BlueViolet
        lineColor(5) = Color.Plum
        lineColor(6) = Color.Firebrick
        lineColor(7) = Color.Teal
        lineColor(8) = Color.Silver
        lineColor(9) = Color.Green
        lineColor(10) = Color.Red
        lineColor(11) = Color.Crimson
        ' repeat the primary colors for the other lines
        lineColor(12) = lineColor(0)
        lineColor(13) = lineColor(1)
        lineColor(14) = lineColor(2)
        lineColor(15) = lineColor(3)
        lineColor(16) = lineColor(4)
        lineColor(17) = lineColor(5)
        lineColor(18) = lineColor(6)
        lineColor(19) = lineColor(7)
        lineColor(20) = lineColor(8)
        lineColor(21) = lineColor(9)
        lineColor(22) = lineColor(10)
        lineColor(23) = lineColor(11)
        lineColor(24) = lineColor(12)
        lineColor(25) = lineColor(13)
        lineColor(26) = lineColor(14)
        lineColor(27) = lineColor(15)
        lineColor(28) = lineColor(16)
        lineColor(29) = lineColor(17)
        lineColor(30) = lineColor(18)
        lineColor(31) = lineColor(19)
        lineColor(32) = lineColor(20)


        'set the cursor color
        cursorColor(0) = Color.LimeGreen
        cursorColor(1) = Color.Yellow


        ' set flags
        For colorNumber = 0 To UBound(lineRescaleFlag)
            lineRescaleFlag(colorNumber) = False
            lineShowLimitsFlag(colorNumber) = True
            lineShowFlag(colorNumber) = False
        Next colorNumber

    End Sub

#End Region

#Region "setupLabels for the main window and other labels"

    ''' <summary>
    ''' Builds the message-box title and the main window caption. The caption embeds versionString,
    ''' so that field must be set before this runs.
    ''' </summary>
    Public Sub setupLables()
        Dim label0 As String
        Dim flag As Boolean

        'set the main form label
        msgBoxTitle = "BELLETO-TalsaNo"
        '' Set flags for main types of functions.
        flag = True
        mainWindowLabel = "BELLETO-TalsaNo by Northwind Controls, Ltd  (Version: " & versionString & ")"

    End Sub

#End Region

#Region "reset the display windows"

    ''' <summary>
    ''' Rebuilds the layout of three display windows. myDisplayNames is indexed (slot, display), and
    ''' each entry holds the channel number shown in that slot. The routine also sets the
    ''' colour-gradient defaults for the fuel, ignition and desired-lambda tables.
    ''' </summary>
    Public Sub resetTheDisplays()

        ' sets the number of displays to 3
        Dim counter As Integer


        ' set Dislay 0
        myDisplayFont(0) = 1
        myDisplayIncludeDigital(0) = True
        myDisplaySize(0) = 8
        myDisplayNames(0, 0) = 1
        myDisplayNames(1, 0) = 4
        myDisplayNames(2, 0) = 8
        myDisplayNames(3, 0) = 10
        myDisplayNames(4, 0) = 3
        myDisplayNames(5, 0) = 9
        myDisplayNames(6, 0) = 15
        myDisplayNames(7, 0) = 16
        myDisplayNames(8, 0) = 17
        myDisplayNames(9, 0) = 18
        myDisplayNames(10, 0) = 19

        ' initialize size
        myDisplayFont(1) = 3
        myDisplayIncludeDigital(1) = False
        myDisplaySize(1) = 12
        ' set Dislay 1
        myDisplayNames(0, 1) = 1
        myDisplayNames(1, 1) = 4
        myDisplayNames(2, 1) = 11

        ' The loop starts at 3, right after the three explicit slots. Starting lower would
        ' overwrite them.
        For counter = 3 To UBound(myDisplayNames, 1)
            myDisplayNames(counter, 1) = counter
        Next counter

        myDisplayFont(2) = 1
        myDisplayIncludeDigital(2) = False
        myDisplaySize(2) = 7
        ' Display 2 sets four slots explicitly, so its identity fill starts at slot 4.
        myDisplayNames(0, 2) = 1
        myDisplayNames(1, 2) = 4
        myDisplayNames(2, 2) = 6
        myDisplayNames(3, 2) = 3

        For counter = 4 To UBound(myDisplayNames, 1)
            myDisplayNames(counter, 2) = counter
        Next counter

        ' All three gradients share the same lambda bounds, averaging count, gradient type and
        ' tracer type, and all start disabled. They differ only in number format and in the
        ' min/max range used for their magnitude scale.
        fuelGradient.format = "F2"
        fuelGradient.gradientType = GRADIENT_TYPE_MAGNITUDE
        fuelGradient.gradientEnable = False
        fuelGradient.tracerEnable = False
        fuelGradient.tracerType = TRACER_TYPE_REAL_TIME
        fuelGradient.minValue = 2
        fuelGradient.maxValue = 8
        fuelGradient.minLambdaValue = 13.7
        fuelGradient.maxLambdaValue = 15.7
        fuelGradient.numAverages = 5

        ignitionGradient.format = "F1"
        ignitionGradient.gradientType = GRADIENT_TYPE_MAGNITUDE
        ignitionGradient.gradientEnable = False
        ignitionGradient.tracerEnable = False
        ignitionGradient.tracerType = TRACER_TYPE_REAL_TIME
        ignitionGradient.minValue = 0
        ignitionGradient.maxValue = 35
        ignitionGradient.minLambdaValue = 13.7
        ignitionGradient.maxLambdaValue = 15.7
        ignitionGradient.numAverages = 5

        desiredLambdaGradient.format = "F2"
        desiredLambdaGradient.gradientType = GRADIENT_TYPE_MAGNITUDE
        desiredLambdaGradient.gradientEnable = False
        desiredLambdaGradient.tracerEnable = False
        desiredLambdaGradient.tracerType = TRACER_TYPE_REAL_TIME
        desiredLambdaGradient.minValue = 1.0
        desiredLambdaGradient.maxValue = 1.3
        desiredLambdaGradient.minLambdaValue = 13.7
        desiredLambdaGradient.maxLambdaValue = 15.7
        desiredLambdaGradient.numAverages = 5

    End Sub

#End Region

#Region "Reset the defaults."

    ''' <summary>
    ''' Resets the table-form indexes and turns off every tracer and gradient. It touches only the
    ''' enable flags, so the format and range values set by resetTheDisplays stay as they are.
    ''' </summary>
    Public Sub resetConfig()
        frmFuelFactorsIndex = 0
        frmIgnitionFactorsIndex = 0
        FuelTracerEnable = False
        IgnitionTracerEnable = False
        DesiredLambdaTracerEnable = False
        ' Both the standalone tracer flags above and the enable fields inside each gradient
        ' structure are cleared, so neither copy is left enabled.
        fuelGradient.tracerEnable = False
        fuelGradient.gradientEnable = False
        ignitionGradient.tracerEnable = False
        ignitionGradient.gradientEnable = False
        desiredLambdaGradient.tracerEnable = False
        desiredLambdaGradient.gradientEnable = False
        ' The splash and offline screens are switched back on as part of the defaults.
        displaySplashScreenFlag = True
        displayOfflineScreenFlag = True

    End Sub

#End Region

#Region "reset the Realtime plot "

    ''' <summary>
    ''' Points the four real-time plot traces at fixed channel numbers, each with a vertical range
    ''' of min to max.
    ''' </summary>
    Public Sub ResetRealTimePlot()

        'set the real time plot channel to four defaults
        realTimePlotChannel(0) = 1   ' RPM
        realTimePlotMax(0) = 3000.0
        realTimePlotMin(0) = 0.0
        realTimePlotChannel(1) = 2   ' map KPA
        realTimePlotMax(1) = 100.0
        realTimePlotMin(1) = 0.0
        realTimePlotChannel(2) = 7    ' lambda Correction
        realTimePlotMax(2) = 6.0
        realTimePlotMin(2) = -1.0
        realTimePlotChannel(3) = 0    ' Analog Accel.
        realTimePlotMax(3) = 5.0
        realTimePlotMin(3) = 0.0
    End Sub

#End Region

#Region "reset window positions "
    ''' <summary>
    ''' Writes default top, left, width and height values into saveWindow for every known window,
    ''' closes all of them, opens three, and resets the 3D-view zoom and rotation values. Both
    ''' numeric indexes and named window-number fields are used, so any entry whose named index
    ''' equals a number written elsewhere takes whichever value is written last.
    ''' </summary>
    Public Sub ResetWindowPositions()
        Debug.Print("resetWindowPositions")
        Dim width, height As Integer
        Dim top, left As Integer
        Dim counter As Integer

        ' The origin comes from the full screen bounds, but the size comes from the working area,
        ' which leaves out the taskbar. The 20-pixel inset on each side explains the minus 40.
        top = Screen.PrimaryScreen.Bounds.Top + 20
        left = Screen.PrimaryScreen.Bounds.Left + 20
        width = Screen.PrimaryScreen.WorkingArea.Width - 40
        height = Screen.PrimaryScreen.WorkingArea.Height - 40
        ' height2 is half of what is left after 350 pixels are set aside. With a working-area
        ' height of 1080, for example, height is 1040 and height2 is CInt(690 / 2) = 345.
        Dim height2 As Integer = CInt((height - 350) / 2)

        ' The main form Window.
        saveWindow(0).top = top
        saveWindow(0).left = left
        saveWindow(0).width = width
        saveWindow(0).height = height

        ' Several windows are sized relative to the main window. Width minus 500 leaves room for
        ' the windows placed at width minus 450 and width minus 490.
        saveWindow(3).top = 0
        saveWindow(3).left = 0
        saveWindow(3).width = width - 500
        saveWindow(3).height = 105

        saveWindow(frmDisplay0WindowNumber).top = 0
        saveWindow(frmDisplay0WindowNumber).left = 0
        saveWindow(frmDisplay0WindowNumber).width = width - 500
        saveWindow(frmDisplay0WindowNumber).height = 140
        ' Window 2 starts at 150, just below the 140-pixel display-0 window that starts at 0.
        saveWindow(2).top = 150
        saveWindow(2).left = 0
        saveWindow(2).width = width - 500
        saveWindow(2).height = height2

        saveWindow(6).top = 110
        saveWindow(6).left = width - 450
        saveWindow(6).width = 300
        saveWindow(6).height = 300

        saveWindow(17).top = 0
        saveWindow(17).left = width - 490
        saveWindow(17).width = 440
        saveWindow(17).height = 250

        saveWindow(10).top = 20
        saveWindow(10).left = 20
        saveWindow(10).width = 300
        saveWindow(10).height = 200

        'Set 3d-graph window
        saveWindow(frm3dGraphWindowNumber).top = 0
        saveWindow(frm3dGraphWindowNumber).left = 0
        saveWindow(frm3dGraphWindowNumber).width = 400
        saveWindow(frm3dGraphWindowNumber).height = 400

        'fuel angle window
        saveWindow(frmFuelAngleWindowNumber).top = 100
        saveWindow(frmFuelAngleWindowNumber).left = 10
        saveWindow(frmFuelAngleWindowNumber).width = 800
        saveWindow(frmFuelAngleWindowNumber).height = 150

        ' 2d graph window
        saveWindow(frm2dGraphWindowNumber).top = 200
        saveWindow(frm2dGraphWindowNumber).left = 0
        saveWindow(frm2dGraphWindowNumber).width = 800
        saveWindow(frm2dGraphWindowNumber).height = 150

        saveWindow(4).top = 10
        saveWindow(4).left = 10
        saveWindow(4).width = 708
        saveWindow(4).height = 266

        ' These values replace the ones set for window 6 further up, so window 6 ends at 0,0 with
        ' a size of 400 by 400.
        saveWindow(6).top = 0
        saveWindow(6).left = 0
        saveWindow(6).width = 400
        saveWindow(6).height = 400

        saveWindow(7).top = 10
        saveWindow(7).left = 10
        saveWindow(7).width = 400
        saveWindow(7).height = 400

        saveWindow(8).top = 10
        saveWindow(8).left = 10
        saveWindow(8).width = 800
        saveWindow(8).height = 367

        saveWindow(9).top = 10
        saveWindow(9).left = 10
        saveWindow(9).width = 800
        saveWindow(9).height = 365

        saveWindow(11).top = 10
        saveWindow(11).left = 10
        saveWindow(11).width = 435
        saveWindow(11).height = 411

        'cylinder fuel window 
        saveWindow(frmCylinderFuelWindowNumber).top = 10
        saveWindow(frmCylinderFuelWindowNumber).left = 10
        saveWindow(frmCylinderFuelWindowNumber).width = 435
        saveWindow(frmCylinderFuelWindowNumber).height = 411

        'input conditioning window
        saveWindow(frmAnalog1WindowNumber).top = 10
        saveWindow(frmAnalog1WindowNumber).left = 10
        saveWindow(frmAnalog1WindowNumber).width = 656
        saveWindow(frmAnalog1WindowNumber).height = 205

        saveWindow(13).top = 10
        saveWindow(13).left = 10
        saveWindow(13).width = 435
        saveWindow(13).height = 411

        saveWindow(14).top = 10
        saveWindow(14).left = 10
        saveWindow(14).width = 435
        saveWindow(14).height = 411

        'digital names window
        saveWindow(frmDigitalNamesWindowNumber).top = 10
        saveWindow(frmDigitalNamesWindowNumber).left = 10
        saveWindow(frmDigitalNamesWindowNumber).width = 435
        saveWindow(frmDigitalNamesWindowNumber).height = 411

        'plot window
        saveWindow(frmPlotWindowNumber).top = 10
        saveWindow(frmPlotWindowNumber).left = 10
        saveWindow(frmPlotWindowNumber).height = 600
        saveWindow(frmPlotWindowNumber).width = 600

        saveWindow(20).top = 10
        saveWindow(20).left = 10
        saveWindow(20).width = 300
        saveWindow(20).height = 500

        saveWindow(21).top = 10
        saveWindow(21).left = 10
        saveWindow(21).width = 300
        saveWindow(21).height = 300

        saveWindow(22).top = 10
        saveWindow(22).left = 10
        saveWindow(22).width = 640
        saveWindow(22).height = 550

        saveWindow(23).top = 10
        saveWindow(23).left = 10
        saveWindow(23).width = 640
        saveWindow(23).height = 450

        'knock window
        saveWindow(frmKnockwindowNumber).top = 10
        saveWindow(frmKnockwindowNumber).left = 10
        saveWindow(frmKnockwindowNumber).width = 640
        saveWindow(frmKnockwindowNumber).height = 450

        'start window
        saveWindow(frmStartWindowNumber).top = 10
        saveWindow(frmStartWindowNumber).left = 10
        saveWindow(frmStartWindowNumber).width = 640
        saveWindow(frmStartWindowNumber).height = 450

        saveWindow(24).top = 10
        saveWindow(24).left = 10
        saveWindow(24).width = 260
        saveWindow(24).height = 200

        saveWindow(25).top = 10
        saveWindow(25).left = 10
        saveWindow(25).width = 260
        saveWindow(25).height = 200

        saveWindow(26).top = 10
        saveWindow(26).left = 10
        saveWindow(26).width = 800
        saveWindow(26).height = 600

        saveWindow(27).top = 10
        saveWindow(27).left = 10
        saveWindow(27).width = 600
        saveWindow(27).height = 600

        saveWindow(28).top = 0
        saveWindow(28).left = 0
        saveWindow(28).width = 400
        saveWindow(28).height = 400

        saveWindow(29).top = 0
        saveWindow(29).left = 0
        saveWindow(29).width = 400
        saveWindow(29).height = 400

        saveWindow(31).top = 20
        saveWindow(31).left = 20
        saveWindow(31).width = 600
        saveWindow(31).height = 600


        'browser Window
        saveWindow(frmBrowserWireDiagramWindowNumber).top = 30
        saveWindow(frmBrowserWireDiagramWindowNumber).left = 30
        saveWindow(frmBrowserWireDiagramWindowNumber).width = 600
        saveWindow(frmBrowserWireDiagramWindowNumber).height = 600

        saveWindow(32).top = 100
        saveWindow(32).left = 100
        saveWindow(32).width = 800
        saveWindow(32).height = 425

        saveWindow(33).top = 50
        saveWindow(33).left = 50
        saveWindow(33).width = 1000
        saveWindow(33).height = frmKnockwindowNumber

        ' DAQSetup
        saveWindow(frmDataAcquisitionSetupWindowNumber).top = 10
        saveWindow(frmDataAcquisitionSetupWindowNumber).left = 10
        saveWindow(frmDataAcquisitionSetupWindowNumber).width = 600
        saveWindow(frmDataAcquisitionSetupWindowNumber).height = 600

        ' PEAK&HOLD
        saveWindow(frmPeakAndHoldWindowNumber).top = 100
        saveWindow(frmPeakAndHoldWindowNumber).left = 100
        saveWindow(frmPeakAndHoldWindowNumber).width = 900
        saveWindow(frmPeakAndHoldWindowNumber).height = 400

        ' BASIC  
        saveWindow(frmBasicWindowNumber).top = 100
        saveWindow(frmBasicWindowNumber).left = 100
        saveWindow(frmBasicWindowNumber).width = 600
        saveWindow(frmBasicWindowNumber).height = 600

        ' traction control window
        saveWindow(frmTractionControlWindowNumber).top = 10
        saveWindow(frmTractionControlWindowNumber).left = 10
        saveWindow(frmTractionControlWindowNumber).width = 600
        saveWindow(frmTractionControlWindowNumber).height = 600


        ' ETC window
        saveWindow(frmEtcWindowNumber).top = 10
        saveWindow(frmEtcWindowNumber).left = 10
        saveWindow(frmEtcWindowNumber).width = 600
        saveWindow(frmEtcWindowNumber).height = 600

        ' secondary tables window
        saveWindow(frmSecondaryTablesWindowNumber).top = 10
        saveWindow(frmSecondaryTablesWindowNumber).left = 10
        saveWindow(frmSecondaryTablesWindowNumber).width = 200
        saveWindow(frmSecondaryTablesWindowNumber).height = 400

        ' extra window
        saveWindow(frmExtraWindowNumber).top = 10
        saveWindow(frmExtraWindowNumber).left = 10
        saveWindow(frmExtraWindowNumber).width = 200
        saveWindow(frmExtraWindowNumber).height = 400

        ' PWM windows.
        For counter = frmPwm0WindowNumber To frmPwm7WindowNumber
            saveWindow(counter).top = 100 + (counter - frmPwm0WindowNumber) * 10
            saveWindow(counter).left = 100 + (counter - frmPwm0WindowNumber) * 10
            saveWindow(counter).width = 610
            saveWindow(counter).height = 395
        Next counter

        ' hbridge windows
        For counter = frmHbridge0WindowNumber To frmHbridge3WindowNumber
            saveWindow(counter).top = 100 + (counter - frmHbridge0WindowNumber) * 10
            saveWindow(counter).left = 100 + (counter - frmHbridge0WindowNumber) * 10
            saveWindow(counter).width = 610
            saveWindow(counter).height = 395
        Next counter


        ' comparator windows.
        For counter = frmCompA0WindowNumber To frmCompA1WindowNumber
            saveWindow(counter).top = 100 + (counter - frmCompA0WindowNumber) * 10
            saveWindow(counter).left = 100 + (counter - frmCompA0WindowNumber) * 10
            saveWindow(counter).width = 610
            saveWindow(counter).height = 395
        Next counter

        For counter = frmCompB0WindowNumber To frmCompB1WindowNumber
            saveWindow(counter).top = 100 + (counter - frmCompB0WindowNumber) * 10
            saveWindow(counter).left = 100 + (counter - frmCompB0WindowNumber) * 10
            saveWindow(counter).width = 610
            saveWindow(counter).height = 395
        Next counter

        ' User Windows
        For counter = frmUser0WindowNumber To frmUser7WindowNumber
            saveWindow(counter).top = 100 + (counter - frmUser0WindowNumber) * 10
            saveWindow(counter).left = 100 + (counter - frmUser0WindowNumber) * 10
            saveWindow(counter).width = 900
            saveWindow(counter).height = 400
        Next counter

        'notes window
        saveWindow(frmNotesWindowNumber).top = 100
        saveWindow(frmNotesWindowNumber).left = 10
        saveWindow(frmNotesWindowNumber).width = 400
        saveWindow(frmNotesWindowNumber).height = 100

        saveWindow(18).top = 10
        saveWindow(18).left = 10
        saveWindow(18).width = 815
        saveWindow(18).height = 725

        'status window
        saveWindow(frmStatus1WindowNumber).top = 10
        saveWindow(frmStatus1WindowNumber).left = 10
        saveWindow(frmStatus1WindowNumber).width = 330
        saveWindow(frmStatus1WindowNumber).height = 390

        'can bus Window
        saveWindow(frmCanBusWindowNumber).top = 10
        saveWindow(frmCanBusWindowNumber).left = 10
        saveWindow(frmCanBusWindowNumber).width = 600
        saveWindow(frmCanBusWindowNumber).height = 540

        'data expander Window
        saveWindow(frmDataExpanderWindowNumber).top = 20
        saveWindow(frmDataExpanderWindowNumber).left = 20
        saveWindow(frmDataExpanderWindowNumber).width = 600
        saveWindow(frmDataExpanderWindowNumber).height = 600

        'default ethernet Settings.
        saveWindow(frmEthernetSetupWindowNumber).top = 100
        saveWindow(frmEthernetSetupWindowNumber).left = 100
        saveWindow(frmEthernetSetupWindowNumber).width = 300
        saveWindow(frmEthernetSetupWindowNumber).height = 300

        'relay window
        saveWindow(frmRelayControlWindowNumber).top = 10
        saveWindow(frmRelayControlWindowNumber).left = 10
        saveWindow(frmRelayControlWindowNumber).width = 300
        saveWindow(frmRelayControlWindowNumber).height = 300

        'pinout window
        saveWindow(frmPinoutWindowNumber).top = 10
        saveWindow(frmPinoutWindowNumber).left = 10
        saveWindow(frmPinoutWindowNumber).width = 600
        saveWindow(frmPinoutWindowNumber).height = 500

        'comp map window
        saveWindow(frmCompMapWindowNumber).top = 100
        saveWindow(frmCompMapWindowNumber).left = 100
        saveWindow(frmCompMapWindowNumber).width = 800
        saveWindow(frmCompMapWindowNumber).height = 350

        saveWindow(12).top = 100
        saveWindow(12).left = 100
        saveWindow(12).width = 800
        saveWindow(12).height = 350

        'display 1 window
        saveWindow(frmDisplay1WindowNumber).top = 110
        saveWindow(frmDisplay1WindowNumber).left = 110
        saveWindow(frmDisplay1WindowNumber).width = 600
        saveWindow(frmDisplay1WindowNumber).height = 350

        'display 2 window
        saveWindow(frmDisplay2WindowNumber).top = 120
        saveWindow(frmDisplay2WindowNumber).left = 120
        saveWindow(frmDisplay2WindowNumber).width = 600
        saveWindow(frmDisplay2WindowNumber).height = 350

        'slider window
        saveWindow(frmSliderWindowNumber).top = 20
        saveWindow(frmSliderWindowNumber).left = 20
        saveWindow(frmSliderWindowNumber).width = 600
        saveWindow(frmSliderWindowNumber).height = 300

        saveWindow(15).top = 100
        saveWindow(15).left = 100
        saveWindow(15).width = 800
        saveWindow(15).height = 400



        'uavo standard
        saveWindow(frmUavWindowNumber).top = 100
        saveWindow(frmUavWindowNumber).left = 100

        ' Speelimit
        saveWindow(frmSpeedLimitWindowNumber).top = 100
        saveWindow(frmSpeedLimitWindowNumber).left = 100

        'charge time
        saveWindow(frmChargeTimeWindowNumber).top = 100
        saveWindow(frmChargeTimeWindowNumber).left = 100

        ' Anti-Lag Control
        saveWindow(frmAntiLagControlWindowNumber).top = 130
        saveWindow(frmAntiLagControlWindowNumber).left = 130

        'launch control window
        saveWindow(frmLaunchControlWindowNumber).top = 120
        saveWindow(frmLaunchControlWindowNumber).left = 120

        'digital input
        saveWindow(frmDigitalInputModifyWindowNumber).top = 130
        saveWindow(frmDigitalInputModifyWindowNumber).left = 130
        saveWindow(frmDigitalInputModifyWindowNumber).height = 200
        saveWindow(frmDigitalInputModifyWindowNumber).width = 200


        'scca window
        saveWindow(frmSccaWindowNumber).top = 100
        saveWindow(frmSccaWindowNumber).left = 100
        saveWindow(frmSccaWindowNumber).height = 300
        saveWindow(frmSccaWindowNumber).width = 300


        'oil injection window
        saveWindow(frmOilInjectionWindowNumber).top = 100
        saveWindow(frmOilInjectionWindowNumber).left = 100
        saveWindow(frmOilInjectionWindowNumber).height = 300
        saveWindow(frmOilInjectionWindowNumber).width = 300


        'speedo window
        saveWindow(frmSpeedoWindowNumber).top = 100
        saveWindow(frmSpeedoWindowNumber).left = 100
        saveWindow(frmSpeedoWindowNumber).height = 300
        saveWindow(frmSpeedoWindowNumber).width = 300


        'vvc window
        saveWindow(frmVvcWindowNumber).top = 100
        saveWindow(frmVvcWindowNumber).left = 100
        saveWindow(frmVvcWindowNumber).height = 300
        saveWindow(frmVvcWindowNumber).width = 300

        ' close all the windows.
        For counter = 0 To frmPinoutWindowNumber
            With saveWindow(counter)
                .open = False
                .windowState = FormWindowState.Normal
            End With
        Next counter

        ' ECU HISTOGRAM
        saveWindow(frmDisplay0WindowNumber).open = True

        saveWindow(17).open = True

        'display1
        saveWindow(2).open = True

        ' Every 3D view (fuel, ignition, lambda correction, desired lambda and the generic graph)
        ' gets the same axis and frame zoom.
        zoomAxisFuel = CSng(0.7)
        zoomFrameFuel = CSng(0.6)
        zoomAxisIgnition = CSng(0.7)
        zoomFrameIgnition = CSng(0.6)
        zoomAxisLambdaCorrection = CSng(0.7)
        zoomFrameLambdaCorrection = CSng(0.6)
        zoomAxisLambdaDesired = CSng(0.7)
        zoomFrameLambdaDesired = CSng(0.6)
        zoomAxisGraph = CSng(0.7)
        zoomFrameGraph = CSng(0.6)

        ' All five views also share one starting rotation about each of the three axes.
        xRotationAngleFuel = 4.10152
        yRotationAngleFuel = 0.0
        zRotationAngleFuel = -0.34906554
        xRotationAngleIgnition = 4.10152
        yRotationAngleIgnition = 0.0
        zRotationAngleIgnition = -0.34906554
        xRotationAngleLambdaCorrection = 4.10152
        yRotationAngleLambdaCorrection = 0.0
        zRotationAngleLambdaCorrection = -0.34906554
        xRotationAngleLambdaDesired = 4.10152
        yRotationAngleLambdaDesired = 0.0
        zRotationAngleLambdaDesired = -0.34906554
        xRotationAngleGraph = 4.10152
        yRotationAngleGraph = 0.0
        zRotationAngleGraph = -0.34906554

    End Sub

#End Region

#Region "Reset System Colors"

    ''' <summary>
    ''' Gives the fuel, ignition and desired-lambda tables the same four marker colours (indexes
    ''' 0–3) and the same tracer colour. Only the fuel and ignition forms get a background colour,
    ''' the standard system control colour.
    ''' </summary>
    Public Sub ResetSystemColors()

        'set default color values  Fuel
        FuelArrayMarkerColor(0) = Color.Aquamarine
        IgnitionArrayMarkerColor(0) = Color.Aquamarine
        DesiredLambdaArrayMarkerColor(0) = Color.Aquamarine

        FuelArrayMarkerColor(1) = Color.Yellow
        IgnitionArrayMarkerColor(1) = Color.Yellow
        DesiredLambdaArrayMarkerColor(1) = Color.Yellow

        FuelArrayMarkerColor(2) = Color.Fuchsia
        IgnitionArrayMarkerColor(2) = Color.Fuchsia
        DesiredLambdaArrayMarkerColor(2) = Color.Fuchsia

        FuelArrayMarkerColor(3) = Color.Lime
        IgnitionArrayMarkerColor(3) = Color.Lime
        DesiredLambdaArrayMarkerColor(3) = Color.Lime

        FuelTracerColor = Color.Violet
        IgnitionTracerColor = Color.Violet
        DesiredLambdaTracerColor = Color.Violet


        FuelFormsBackGroundColor = System.Drawing.SystemColors.Control


        IgnitionFormsBackGroundColor = System.Drawing.SystemColors.Control

    End Sub

#End Region

#Region "convert from ECU units to frequency "

    ''' <summary>
    ''' Decodes a stored frequency by dividing by 5, so one unit equals 0.2. For example, 1000 gives
    ''' 200. Negative inputs are treated as 0 rather than returning a negative frequency.
    ''' </summary>
    Public Function EcuUnitsToFrequency(ByVal ecuUnits As Short) As Single

        Dim freq As Single
        If (ecuUnits < 0) Then
            freq = CSng(0)
        Else
            freq = CSng(ecuUnits / 5.0)
        End If
        EcuUnitsToFrequency = freq

    End Function

#End Region

#Region "convert from frequency to ecu units"

    ''' <summary>
    ''' Inverse of EcuUnitsToFrequency. The input is clamped to 0–6000 before scaling by 5, so the
    ''' result is at most 30000 and always fits a Short.
    ''' </summary>
    Public Function frequencyToEcuUnits(ByVal freq As Single) As Short

        Dim ecuUnits As Short
        If (freq > 6000) Then
            freq = 6000
        End If
        If (freq < 0) Then
            freq = 0
        End If
        ' CShort rounds half-way values to the nearest even number. For example, 123.5 becomes
        ' 617.5 and is stored as 618, while 123.4 becomes 617.
        ecuUnits = CShort(freq * 5)
        frequencyToEcuUnits = ecuUnits

    End Function

#End Region

#Region "convert from ECU units to Volts "

    ''' <summary>
    ''' Stored voltages are in thousandths of a volt. For example, 2500 gives 2.5 and -100 gives
    ''' -0.1, since there is no clamp on this side.
    ''' </summary>
    Public Function EcuUnitsToVolts(ByVal EcuUnits As Short) As Single

        EcuUnitsToVolts = CSng(EcuUnits / 1000.0)

    End Function

#End Region

#Region "Convert from Volts to Ecu Units"

    ''' <summary>
    ''' Clamps the voltage to 0 through maxValue, which defaults to 5, and stores it in thousandths.
    ''' For example, 6.2 V with the default limit gives 5000. Because the result is a UShort, a
    ''' maxValue above 65.535 makes CUShort throw an OverflowException whenever the clamp applies.
    ''' </summary>
    Public Function VoltsToEcuUnits(ByVal volts As Single, Optional ByVal maxValue As Single = 5) As UShort

        Dim EcuUnits As UShort
        If volts < 0 Then
            EcuUnits = 0
        Else
            If volts > maxValue Then
                EcuUnits = CUShort(maxValue * 1000)
            Else
                EcuUnits = CUShort(volts * 1000)
            End If
        End If
        VoltsToEcuUnits = EcuUnits

    End Function

#End Region

#Region "convert from the user scaled analog values into ECU values"

    ''' <summary>
    ''' Multiplies the user value by the power-of-two factor for its range code and clamps the
    ''' product to -16384 through 16383.
    ''' </summary>
    Public Function UserAnalogToEcuUnits(ByVal x As Single, ByVal range As Byte) As Short
        Dim temp As Single
        Dim answer As Short

        ' For every defined range code, userAnalogFactor times userAnalogRange equals 16384, so
        ' the clamp is reached right at the range limit. For example, code 0 has factor 4096 and
        ' range 4, so 2.5 becomes 10240, while 5.0 gives 20480 and is clamped to 16383.
        Dim factor As Single = userAnalogFactor(range)

        temp = x * factor
        If (temp > 16383) Then
            temp = 16383
        End If
        If (temp < -16384) Then
            temp = -16384
        End If
        ' The clamp keeps the value well inside Short, so CShort cannot overflow here. It still
        ' rounds fractions to the nearest even number on a tie.
        answer = CShort(temp)

        UserAnalogToEcuUnits = answer

    End Function

#End Region

#Region "Convert entered value into a analog scaled number for storage."

    ''' <summary>
    ''' Inverse of UserAnalogToEcuUnits. It divides by the same factor. The divisor is never zero
    ''' because unknown codes fall back to 1. For example, 10240 with code 0 gives 2.5.
    ''' </summary>
    Public Function EcuUnitsToUserAnalog(ByVal x As Short, ByVal range As Byte) As Single
        Dim temp As Single
        Dim factor As Single

        factor = userAnalogFactor(range)

        temp = x / factor
        Return temp

    End Function

#End Region

#Region "user analog Factor"

    ''' <summary>
    ''' Codes 11–21 repeat the factors of codes 0–10. The factor halves with each step, from 4096
    ''' down to 4, which is 4096 divided by 2 to the power (code mod 11). Any other code, including
    ''' 22 and above, gives 1.
    ''' </summary>
    Public Function userAnalogFactor(ByVal range As Byte) As Short

        Dim temp As Short

        Select Case range
            Case 0, 11 : temp = 4096
            Case 1, 12 : temp = 2048
            Case 2, 13 : temp = 1024
            Case 3, 14 : temp = 512
            Case 4, 15 : temp = 256
            Case 5, 16 : temp = 128
            Case 6, 17 : temp = 64
            Case 7, 18 : temp = 32
            Case 8, 19 : temp = 16
            Case 9, 20 : temp = 8
            Case 10, 21 : temp = 4
            Case Else : temp = 1
        End Select
        userAnalogFactor = temp

    End Function

#End Region

#Region "user analog rage "

    ''' <summary>
    ''' Paired with userAnalogFactor. Codes 0–10, and again 11–21, double from 4 up to 4096, so a
    ''' larger range means a smaller factor and coarser steps. Unknown codes give 1.
    ''' </summary>
    Public Function userAnalogRange(ByVal range As Byte) As Single

        Dim temp As Single

        Select Case range
            Case 0, 11 : temp = 4
            Case 1, 12 : temp = 8
            Case 2, 13 : temp = 16
            Case 3, 14 : temp = 32
            Case 4, 15 : temp = 64
            Case 5, 16 : temp = 128
            Case 6, 17 : temp = 256
            Case 7, 18 : temp = 512
            Case 8, 19 : temp = 1024
            Case 9, 20 : temp = 2048
            Case 10, 21 : temp = 4096
            Case Else : temp = 1
        End Select
        userAnalogRange = temp

    End Function

#End Region

#Region "convert from ECU units to Ignition Timing "

    ''' <summary>
    ''' Stores an angle in half-degree steps with an offset of 40, after clamping to -20 through
    ''' 100. So -20 maps to 0, 0 maps to 40, and 100 maps to 240, which keeps the result inside a
    ''' Byte.
    ''' </summary>
    Public Function IgnitionAngleToEcuUnits(ByVal angle As Single) As Byte

        Dim localAngle As Single
        Dim EcuUnits As Byte

        localAngle = angle
        If localAngle < -20 Then
            localAngle = -20
        End If
        If localAngle > 100 Then
            localAngle = 100
        End If

        ' CByte rounds ties to the nearest even number. For example, 10.25 degrees gives 60.5,
        ' which is stored as 60, the same as 10.0 degrees.
        EcuUnits = CByte(localAngle * 2 + 40)

        IgnitionAngleToEcuUnits = EcuUnits

    End Function

#End Region

#Region "convert from ECU units to Ignition angle"

    ''' <summary>
    ''' Undoes IgnitionAngleToEcuUnits. For example, 70 gives (70 − 40) / 2 = 15 degrees.
    ''' </summary>
    Public Function EcuUnitsToIgnitionAngle(ByVal angle As Byte) As Single

        Dim localAngle As Single

        ' The Byte is widened to Integer in the subtraction, so inputs below 40 give negative
        ' angles instead of wrapping. For example, 0 gives -20, and 255 gives 107.5.
        localAngle = angle - 40

        EcuUnitsToIgnitionAngle = CSng(localAngle / 2)

    End Function

#End Region

End Module
