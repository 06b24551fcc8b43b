''' <summary>
''' Tool window whose slider sets a live ignition compensation from −30.0 to +30.0 degrees, in
''' tenths. Each slider move stores the value in sliderIgnitionComp and sends it with
''' WriteSliderComp. The two Apply buttons add the offset to the ignition table, either across the
''' whole table or only over the cells bounded by the realTimeData lookup indexes. They then write
''' that region, refresh a visible grid and set the slider back to zero. Controls are built on the
''' first SetupWindow call, and setupFlag keeps the resize and close handlers away from controls
''' that do not exist yet. The window's bounds and state are kept in saveWindow(75), and closing
''' always resets the compensation.
''' </summary>
Public Class frmSlider

    ''' <summary>
    ''' The same value 75 is written to windowWithFocus on activation.
    ''' </summary>
    Private windowNumber As Integer                         'Save window structure index

    ''' <summary>
    ''' True until SetupFrame has created the controls.
    ''' </summary>
    Private setupFlag As Boolean = True

    Private myTrackBar As System.Windows.Forms.TrackBar
    Private myTrackBarLabel As System.Windows.Forms.Label
    Private myLabel As System.Windows.Forms.Label
    Private myButton As Button

    Private scaleButton(1) As Button
    Private scaleFrame As MyFrameBox

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        windowNumber = 75

        'set up the window title
        Text = "Tuning Slider"
        ' Both globals are only assigned here; nothing is sent until the slider is set up.
        sliderFuelComp = 1000
        sliderIgnitionComp = 0

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        windowWithFocus = 75

    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate

        windowWithFocus = 0

    End Sub

    Public Sub resetData()

        ' Assigning 0 raises ValueChanged only if the value was nonzero, so the explicit reset and
        ' send also cover the case where it is already zero.
        myTrackBar.Value = 0
        sliderIgnitionComp = 0
        WriteSliderComp()

    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Closing always clears the live compensation, so the offset does not outlast the window.
        ' Mono also raises this for a child never shown (no trackbar yet) when the main window closes.
        If Not setupFlag Then resetData()

        ' Only a user close clears the open flag; other close reasons, such as the application
        ' exiting, leave it as it was.
        If e.CloseReason = CloseReason.UserClosing Then saveWindow(windowNumber).open = False
        saveWindow(windowNumber).windowState = WindowState

        ' When overrideDisposeFlag is set the close is cancelled and the form is hidden, so the
        ' form and its controls survive.
        If overrideDisposeFlag Then
            e.Cancel = True
            Visible = False

            'if the program is closing, the FormClosing event will cause the program to hang
            'until this window is closed.

        End If

    End Sub

    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True
        ' Saved bounds are applied only in Normal state, before the saved window state is
        ' restored.
        If WindowState = FormWindowState.Normal Then
            Top = saveWindow(windowNumber).top
            Left = saveWindow(windowNumber).left
            Width = saveWindow(windowNumber).width
            Height = saveWindow(windowNumber).height
        End If

        WindowState = saveWindow(windowNumber).windowState

        Visible = True

        If setupFlag Then SetupFrame()

    End Sub

    Public Sub SaveFormPosition()

        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Top
            saveWindow(windowNumber).left = Left
            saveWindow(windowNumber).width = Width
            saveWindow(windowNumber).height = Height
        End If

    End Sub

    Private Sub frmSlider_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        ' Resize can fire before the controls exist, for example from the Width and Height
        ' assignments in SetupWindow.
        If setupFlag Then Exit Sub

        moveFrame()

    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd

        SaveFormPosition()

        Refresh()

    End Sub

    Private Sub SetupFrame()

        Font = New Font("Arial", fontSize8)
        Visible = True

        myTrackBar = New System.Windows.Forms.TrackBar
        Controls.Add(myTrackBar)
        With myTrackBar
            .Orientation = Orientation.Horizontal
            .TickStyle = TickStyle.Both
            ' This runs while the default 0..10 range is still in effect; the value is set again
            ' after Minimum and Maximum change.
            .Value = 0
            .Tag = 0
            .SmallChange = 1
            .LargeChange = 10
            .Font = New Font("Arial", fontSize10)
        End With
        myTrackBarLabel = New System.Windows.Forms.Label
        Controls.Add(myTrackBarLabel)
        With myTrackBarLabel
            .AutoSize = True
            .Font = New Font("Arial", fontSize10)
        End With
        AddHandler myTrackBar.ValueChanged, AddressOf myTrackBarValueChanged

        myLabel = New System.Windows.Forms.Label
        Controls.Add(myLabel)
        With myLabel
            .AutoSize = True
            .Font = New Font("Arial", fontSize8)
        End With

        myButton = New Button
        Controls.Add(myButton)
        With myButton
            .Font = New Font("Arial", fontSize8)
            .Text = "Reset"
            AddHandler .Click, AddressOf myButtonClick
        End With

        ' The range is in tenths of a degree, so SmallChange 1 = 0.1°, LargeChange 10 = 1.0°, and
        ' ticks fall every 1.0°.
        myTrackBar.Minimum = -300
        myTrackBar.Maximum = 300
        myTrackBar.Value = 0
        myTrackBar.TickFrequency = 10

        scaleFrame = New MyFrameBox
        Controls.Add(scaleFrame)
        With scaleFrame
            .Font = New Font("Arial", fontSize8)
            .Text = "Apply To"
        End With

        For index = 0 To UBound(scaleButton)
            scaleButton(index) = New Button
            scaleFrame.Controls.Add(scaleButton(index))
            With scaleButton(index)
                .Font = New Font("Arial", fontSize8)
                .Tag = index
                AddHandler scaleButton(index).Click, AddressOf scaleButtonClick
            End With
        Next

        scaleButton(0).Text = "Red Block"
        scaleButton(1).Text = "Full Table"

        ' Cleared before updateForm so that its first call sends the zero compensation with
        ' WriteSliderComp.
        setupFlag = False

        updateForm()
        moveFrame()


    End Sub

    Private Sub moveFrame()

        Dim space As Single = ClientSize.Width
        Dim tableHeight As Integer

        scaleFrame.Width = 100
        scaleFrame.Height = 100
        scaleFrame.Location = New Point(space - scaleFrame.Width - 10, 10)

        ' The scale buttons are children of scaleFrame, so these locations are in the frame's
        ' coordinates; they sit ¾ of a button height above and below the slider top.
        tableHeight = scaleButton(0).Height * 0.75

        myTrackBar.Width = space - 20 - scaleFrame.Width                    'slider
        myTrackBarLabel.Location = New Point(space / 2 - myTrackBarLabel.Width / 2, 20)
        myTrackBar.Location = New Point(10, myTrackBarLabel.Bottom + 10)

        myButton.Location = New Point(10, myTrackBar.Bottom + 20)           'Reset button
        myLabel.Location = New Point(myButton.Right + 10, myTrackBar.Bottom + 20)

        scaleButton(0).Location = New Point(10, myTrackBar.Top - tableHeight)
        scaleButton(1).Location = New Point(10, myTrackBar.Top + tableHeight)

    End Sub

    Private Sub updateForm()

        sliderIgnitionComp = myTrackBar.Value
        ' Example: a slider value of 25 shows "Ignition Compensation: 2.5°".
        myTrackBarLabel.Text = "Ignition Compensation: " & (myTrackBar.Value / 10).ToString("F1") & myDegChar & " "

        If Not setupFlag Then WriteSliderComp()

    End Sub

    Private Sub myTrackBarValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myIndex As String = CType(sender, TrackBar).Tag
        updateForm()

    End Sub

    Private Sub myButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        myTrackBar.Value = 0

    End Sub

    Private Sub scaleButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Select Case CType(sender, Button).Tag
            Case 0                                                          'red block
                applyIgnitionFactor(True)
            Case 1
                applyIgnitionFactor(False)
            Case Else
                MsgBox("Error")
        End Select

    End Sub

    Private Sub applyIgnitionFactor(ByVal redBlockFlag As Boolean)

        Dim retVal As Boolean
        ' The slider works in tenths, so a value of 25 adds 2.5 to each affected cell.
        Dim ignitionComp As Single = myTrackBar.Value / 10
        Dim col1, col2, row1, row2 As Integer
        Dim value As Single

        Debug.Print("value " & myTrackBar.Value & " " & arrayData.ignition.cal(0, 0))

        ' Dimension 1 of cal is taken as rows (lookupRpm) and dimension 2 as columns (lookupLoad).
        ' If a first bound exceeds its second, the loops below run zero times.
        If Not redBlockFlag Then
            col1 = LBound(arrayData.ignition.cal, 2)
            col2 = UBound(arrayData.ignition.cal, 2)
            row1 = LBound(arrayData.ignition.cal, 1)
            row2 = UBound(arrayData.ignition.cal, 1)
        Else
            col1 = realTimeData.lookupLoad1
            col2 = realTimeData.lookupLoad2
            row1 = realTimeData.lookupRpm1
            row2 = realTimeData.lookupRpm2
        End If

        For row = row1 To row2
            For col = col1 To col2
                value = arrayData.ignition.cal(row, col) + ignitionComp
                ' AdjustIgnitionArray names its parameters col and row, but it uses them as the
                ' first and second index of both arrays. Passing (row, col) therefore writes back
                ' to the same cell read on the line above.
                AdjustIgnitionArray(value, row, col)
            Next
        Next

        ' Only the adjusted rectangle is sent, with the same bounds the loops used.
        retVal = WriteIgnitionArray(col1, col2, row1, row2)
        If frmMain.frmIgnitionGrid.Visible Then frmMain.frmIgnitionGrid.LoadData()

        ' If the slider was nonzero, zeroing it raises ValueChanged, which sends a zero
        ' compensation now that the offset is part of the table itself.
        myTrackBar.Value = 0


    End Sub

    Private Function AdjustIgnitionArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Single

        Dim newValue As Single
        Dim newEcu As Byte

        ' The round trip through the Byte ECU value rounds the angle, so cal holds exactly the
        ' angle that raw encodes.
        newEcu = IgnitionAngleToEcuUnits(value)
        newValue = EcuUnitsToIgnitionAngle(newEcu)
        arrayData.ignition.raw(col, row) = newEcu
        arrayData.ignition.cal(col, row) = newValue

        Return newValue

    End Function

End Class
