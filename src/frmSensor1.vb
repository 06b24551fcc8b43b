' Lets the user enter three thermistor resistances at 0, 20 and 80 °C for the sensor selected by
' thermistorCalIndex, then rebuilds that sensor's temperature table. On Load the controls are
' built on the first showing only; on later showings only loadData runs, and the title follows
' thermistorCalIndex. loadData fills the boxes from engineData and keeps the raw values in
' resistanceSave. Calibrate writes the entries into engineData and calls ComputeTemperatureArray.
' If that succeeds, the setup block and the temperature array are written and the form closes. If
' it fails, the saved values are put back and the form stays open.
Imports System.Windows.Forms

Public Class frmSensor1

    Private infoText As Label

    ''' <summary>
    ''' Index 0–2 is the calibration point (0, 20, 80 °C) and is also the second index into
    ''' tempSensorResistance.
    ''' </summary>
    Dim myText(2) As MyTextBox
    Dim myLabel(2) As Label
    Dim myButton(1) As Button
    ''' <summary>
    ''' Raw ECU-unit values captured by loadData, used to roll engineData back when
    ''' ComputeTemperatureArray fails.
    ''' </summary>
    Dim resistanceSave(2) As UShort

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub setupFrame()

        ClientSize = New Point(350, 200)

        infoText = New Label
        Controls.Add(infoText)
        With infoText
            .AutoSize = True
            .Text = "Thermistor calibration requires three resistance/temperature points." & vbCrLf & vbCrLf & _
                " Please enter the calibration points and click calibrate." & vbCrLf
            .Location = New Point(10, 10)
        End With

        For index = 0 To UBound(myButton)
            myButton(index) = New Button
            Controls.Add(myButton(index))
            With myButton(index)
                .Width = 75
            End With
        Next
        myButton(0).Text = "Calibrate"
        myButton(1).Text = "Cancel"

        myButton(0).Location = New Point(20, ClientSize.Height - myButton(0).Height - 10)
        myButton(1).Location = New Point(ClientSize.Width - 20 - myButton(1).Width, ClientSize.Height - myButton(0).Height - 10)

        AddHandler myButton(0).Click, AddressOf myDoneButtonClick
        AddHandler myButton(1).Click, AddressOf myCancelButtonClick

        For index = 0 To UBound(myText)
            myText(index) = New MyTextBox
            Controls.Add(myText(index))
            With myText(index)
                .Width = 100
                .TextAlign = HorizontalAlignment.Center
                .myMinValue = 0
                ' Entries are limited to 0..116000 and shown without decimals ("F0").
                .myMaxValue = 116000
                .myFormat = "F0"
            End With

            myLabel(index) = New Label
            Controls.Add(myLabel(index))
            With myLabel(index)
                .AutoSize = True
            End With
        Next

        myLabel(0).Text = " Resistance at  0" & myDegChar & "C (32" & myDegChar & "F)"
        myLabel(1).Text = " Resistance at 20" & myDegChar & "C (68" & myDegChar & "F)"
        myLabel(2).Text = " Resistance at 80" & myDegChar & "C (176" & myDegChar & "F)"

        ' Labels stack 15 px apart below the info text, and every box shares one x taken from
        ' label 0's right edge, raised 2 px to line up with its label.
        myLabel(0).Location = New Point(10, infoText.Bottom + 15)
        For index = 1 To UBound(myLabel)
            myLabel(index).Location = New Point(10, myLabel(index - 1).Bottom + 15)
        Next
        For index = 0 To UBound(myText)
            myText(index).Location = New Point(myLabel(0).Right + 30, myLabel(index).Top - 2)
        Next

        loadData()

    End Sub

    Private Sub loadData()

        For index = 0 To 2
            ' The box shows the converted resistance, while resistanceSave keeps the untouched ECU
            ' value so a rollback restores it exactly.
            myText(index).Text = EcuUnitsToTempResistance(engineData.tempSensorResistance(thermistorCalIndex, index))
            resistanceSave(index) = engineData.tempSensorResistance(thermistorCalIndex, index)
        Next

    End Sub

    Private Sub myDoneButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim retVal As Boolean

        For index = 0 To 2
            ' The new values go into engineData before the computation, so the failure branch
            ' below must restore them from resistanceSave.
            engineData.tempSensorResistance(thermistorCalIndex, index) = TempResistanceToEcuUnits(myText(index).SingleValue)
        Next

        retVal = ComputeTemperatureArray(engineData.airTempSensorType, thermistorCalIndex)
        If retVal Then
            ' Nothing is written unless the computation succeeded; the setup block is written
            ' before the temperature array.
            WriteSetupBlock()
            WriteTemperatureArray(thermistorCalIndex)
        Else
            For index = 0 To 2
                engineData.tempSensorResistance(thermistorCalIndex, index) = resistanceSave(index)
            Next index
        End If

        ' On failure the boxes still show the user's entries while engineData again holds the
        ' previous values.
        If retVal Then Close()

    End Sub

    Private Sub myCancelButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Close()

    End Sub

    Private Sub frmSensor1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Closed rather than disposed, as Mono ends ShowDialog only on a close; shown again, the
        ' form keeps its controls and reloads the values.
        If infoText Is Nothing Then setupFrame() Else loadData()

        ' Indexes 0–3 each select a title; any other value leaves the title unchanged.
        Select Case thermistorCalIndex
            Case 0
                Text = "Air Temperature - Calibration"
            Case 1
                Text = "Coolant Temperature - Calibration"
            Case 2
                Text = "Oil Temp - Thermistor Calibration"
            Case 3
                Text = "Analog Input #7 - Thermistor Calibration"
        End Select

    End Sub

End Class
