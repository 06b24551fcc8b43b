' Shows engine compensation factors as horizontal bars in one of two modes picked at construction:
' fuel (typeFlag True) or ignition (typeFlag False). The constructor sizes the per-row arrays and
' label arrays, and SetupFrame creates the labels. While setupFlag is still set, layout, loading,
' range changes and drawing skip their work. On each paint, DrawGraph calls LoadData, which copies
' factor values from frmGlobal.compFactors when the ECU is online and calls setupEnables to decide
' which rows show. LoadData then spaces the shown rows evenly, and DrawGraph draws each one as a
' bar scaled to the xMin..xMax range chosen in PlotCombo. Window bounds, state and the chosen
' range index persist through frmGlobal.saveWindow(windowNumber) and frmGlobal's factor index
' fields.
Imports System.Drawing.Drawing2D

Public Class frmFactors
    ''' <summary>
    ''' Layout geometry plus one slot per row in each data array; every array shares the upper bound
    ''' of the label arrays and is indexed by the F_ROW_ or I_ROW_ constants of the current mode.
    ''' </summary>
    Dim graphData As graphType
    ''' <summary>
    ''' Width 10 pens draw the bars and the min, center and max grid lines; PenGreen is for factor
    ''' rows and Pen1 for per-injector or per-cylinder rows.
    ''' </summary>
    Dim PenRed As New Pen(Color.Red, 10)
    Dim PenGreen As New Pen(Color.Green, 10)
    Dim Pen1 As New Pen(Color.Blue, 10)
    Dim PenBlue As New Pen(Color.Blue, 2)
    Dim PenBlack As New Pen(Color.Black, 1)
    ''' <summary>
    ''' Index into frmGlobal.saveWindow: 16 for fuel and 17 for ignition, the same numbers
    ''' frmActivated writes to windowWithFocus.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' Stays True until the constructor has created every label; MoveFrame, LoadData, DrawGraph and
    ''' the range handler skip their work while it is set, so events raised before SetupFrame never
    ''' touch Nothing labels.
    ''' </summary>
    Dim setupFlag As Boolean = True
    ''' <summary>
    ''' arrayIndex holds one of these two values, and every Select Case in the form branches on it.
    ''' </summary>
    Const FUEL_ARRAY_INDEX As Integer = 1
    Const IGNITION_ARRAY_INDEX As Integer = 2
    Dim arrayIndex As Integer
    ''' <summary>
    ''' One label per row in each array: myLabels holds the row name, myLabels1 the computed value
    ''' column and mylabels2 the raw value column.
    ''' </summary>
    Dim myLabels() As Label
    Dim myLabels1() As Label
    Dim mylabels2() As Label
    ''' <summary>
    ''' Entry 0 shows the computed ignition, 1 the base ignition and 2 the starting ignition; all
    ''' three stay empty in fuel mode.
    ''' </summary>
    Dim baseLabel(2) As Label
    ''' <summary>
    ''' Column headings: entry 0 sits over the computed value column and entry 1 over the raw value
    ''' column.
    ''' </summary>
    Dim unitLabels(1) As Label
    ''' <summary>
    ''' Pairs placed by MoveFrame, the even entry above the box and the odd one below it, at GridMin
    ''' (0, 1), GridCenter (2, 3) and GridMax (4, 5).
    ''' </summary>
    Dim rangeLabels(5) As Label
    ''' <summary>
    ''' Set to plus and minus the chosen range by the range handler.
    ''' </summary>
    Dim rangeMax As Single
    Dim rangeMin As Single
    Dim yTop As Single
    Dim yBottom As Single
    Dim xLeft As Single
    Dim xRight As Single
    ''' <summary>
    ''' Number format for the computed value column: "F2" in fuel mode and "F1" in ignition mode.
    ''' </summary>
    Public formatStr As String
    '
    '	Rows in ignition factors box
    '
    Const I_ROW_ACCEL As Integer = 0
    ''' <summary>
    ''' Ignition rows run from 0 to I_ROW_LAST, giving 17 slots; rows from I_ROW_COIL_1 on are
    ''' per-cylinder rows, drawn with Pen1 and given no computed value text.
    ''' </summary>
    Const I_ROW_AIR As Integer = 1
    Const I_ROW_WATER As Integer = 2
    Const I_ROW_MAP As Integer = 3
    Const I_ROW_USER_1 As Integer = 4
    Const I_ROW_USER_2 As Integer = 5
    Const I_ROW_USER_3 As Integer = 6
    Const I_ROW_DI As Integer = 7
    Const I_ROW_COIL_1 As Integer = 8
    Const I_ROW_COIL_2 As Integer = 9
    Const I_ROW_COIL_3 As Integer = 10
    Const I_ROW_COIL_4 As Integer = 11
    Const I_ROW_COIL_5 As Integer = 12
    Const I_ROW_COIL_6 As Integer = 13
    Const I_ROW_COIL_7 As Integer = 14
    Const I_ROW_COIL_8 As Integer = 15
    Const I_ROW_LAST As Integer = 16
    '
    '	Rows in fuel factors box
    '
    Const F_ROW_ACCEL As Integer = 0
    ''' <summary>
    ''' Fuel rows run from 0 to F_ROW_LAST, giving 29 slots; rows from F_ROW_INJECTOR_1 on are
    ''' per-injector rows and are treated like the ignition cylinder rows.
    ''' </summary>
    Const F_ROW_STARTING As Integer = 1
    Const F_ROW_AIR As Integer = 2
    Const F_ROW_WATER As Integer = 3
    Const F_ROW_BARO As Integer = 4
    Const F_ROW_MAP As Integer = 5
    Const F_ROW_USER_1 As Integer = 6
    Const F_ROW_USER_2 As Integer = 7
    Const F_ROW_USER_3 As Integer = 8
    Const F_ROW_USER_4 As Integer = 9
    Const F_ROW_USER_5 As Integer = 10
    Const F_ROW_USER_6 As Integer = 11
    Const F_ROW_USER_7 As Integer = 12
    Const F_ROW_USER_8 As Integer = 13
    Const F_ROW_STF_1 As Integer = 14
    Const F_ROW_STF_2 As Integer = 15
    Const F_ROW_LTF As Integer = 16
    Const F_ROW_DI As Integer = 17
    Const F_ROW_IAC As Integer = 18
    Const F_ROW_IAC_BUMP As Integer = 19
    Const F_ROW_INJECTOR_1 As Integer = 20
    Const F_ROW_INJECTOR_2 As Integer = 21
    Const F_ROW_INJECTOR_3 As Integer = 22
    Const F_ROW_INJECTOR_4 As Integer = 23
    Const F_ROW_INJECTOR_5 As Integer = 24
    Const F_ROW_INJECTOR_6 As Integer = 25
    Const F_ROW_INJECTOR_7 As Integer = 26
    Const F_ROW_INJECTOR_8 As Integer = 27
    Const F_ROW_LAST As Integer = 28


    ''' <summary>
    ''' The order matters: the arrays must be sized before SetupFrame loops over their bounds, and
    ''' setupFlag may be cleared only after every label exists.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        If (typeFlag = True) Then
            arrayIndex = FUEL_ARRAY_INDEX
            windowNumber = 16
            Me.Text = "Fuel Compensation Factors"
            ' The literal 28 equals F_ROW_LAST, so the fuel arrays have the same size as if the
            ' constant were used.
            ReDim graphData.dataY(28)
            ReDim graphData.dataX(28)
            ReDim graphData.dataCal(28)
            ReDim graphData.dataEnable(28)
            ReDim myLabels(28)
            ReDim myLabels1(28)
            ReDim mylabels2(28)
            formatStr = "F2"
        Else
            arrayIndex = IGNITION_ARRAY_INDEX
            windowNumber = 17
            Me.Text = "Ignition Compensation Factors"
            ReDim graphData.dataY(I_ROW_LAST)
            ReDim graphData.dataX(I_ROW_LAST)
            ReDim graphData.dataCal(I_ROW_LAST)
            ReDim graphData.dataEnable(I_ROW_LAST)
            ReDim myLabels(I_ROW_LAST)
            ReDim myLabels1(I_ROW_LAST)
            ReDim mylabels2(I_ROW_LAST)
            formatStr = "F1"
        End If
        ' Each Refresh repaints the whole graph, and double buffering avoids the flicker of
        ' drawing bars and lines straight to the screen.
        Me.DoubleBuffered = True
        Me.SuspendLayout()
        SetupFrame()
        setupFlag = False
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Reports this window's number to frmGlobal while it has focus; frmDeactivate sets the value
    ''' back to 0.
    ''' </summary>
    Private Sub frmActivated(sender As Object, e As EventArgs) Handles MyBase.Activated
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                frmGlobal.windowWithFocus = 16
            Case IGNITION_ARRAY_INDEX
                frmGlobal.windowWithFocus = 17
        End Select
    End Sub

    Private Sub frmDeactivate(sender As Object, e As EventArgs) Handles MyBase.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' A close by the user marks the window as not open, so it will not be restored; the window
    ''' state is saved for every close reason. When overrideDisposeFlag is set, the close is
    ''' cancelled and the form is only hidden, so the same instance can be shown again later.
    ''' </summary>
    Private Sub frmFormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If (e.CloseReason = CloseReason.UserClosing) Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        If (frmGlobal.overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    '
    '	Setup window when loading configuration
    '
    Public Sub SetupWindow()
        ' Restores the saved window from frmGlobal when a configuration loads; it runs after
        ' construction, so setupFlag is already False and the SelectedIndex assignments below run
        ' the range handler.
        Dim i As Integer
        frmGlobal.saveWindow(windowNumber).open = True
        ' Bounds are applied only in Normal state, and the saved state is applied afterwards, so a
        ' restored window comes back to its saved normal bounds.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.Width = frmGlobal.saveWindow(windowNumber).width
            Me.Height = frmGlobal.saveWindow(windowNumber).height
        End If
        Me.WindowState() = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                ' A saved fuel index above the item count falls back to 0, the plus or minus 5%
                ' range.
                If (frmGlobal.frmFuelFactorsIndex > PlotCombo.Items.Count) Then
                    frmGlobal.frmFuelFactorsIndex = 0
                End If
                PlotCombo.SelectedIndex = frmGlobal.frmFuelFactorsIndex
            Case IGNITION_ARRAY_INDEX
                PlotCombo.SelectedIndex = frmGlobal.frmIgnitionFactorsIndex
        End Select
        ' Fonts follow frmGlobal.fontSize8, and MoveFrame runs last because it positions labels
        ' from their auto-sized heights and widths, which change with the font.
        PlotCombo.Font = New System.Drawing.Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
        For i = 0 To UBound(myLabels)
            myLabels(i).Font = New System.Drawing.Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
            myLabels1(i).Font = New System.Drawing.Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
            mylabels2(i).Font = New System.Drawing.Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
        Next
        unitLabels(0).Font = New System.Drawing.Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
        unitLabels(1).Font = New System.Drawing.Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
        MoveFrame()
    End Sub
    '
    '	Save form position into the saveWindow() array
    '
    Public Sub SaveFormPosition()
        ' Only Normal-state bounds are stored, so a maximized or minimized size never overwrites
        ' the geometry the window restores to.
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    ''' <summary>
    ''' Layout is redone on every resize step, while the position is saved once in frm_ResizeEnd.
    ''' </summary>
    Private Sub frmFactors_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        MoveFrame()
        Me.Refresh()
    End Sub

    Private Sub frm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub
    '
    '	Move frame when form resize event occurs
    '
    Private Sub MoveFrame()
        ' Places the fixed controls and sizes the graph box from the client area; the row
        ' positions it writes are provisional, because LoadData overwrites dataY on the next paint
        ' to space only the enabled rows.
        Dim windowLeft As Single
        Dim windowTop As Single
        Dim height As Single
        Dim textTop As Single
        Dim factorTextLeft As Single
        Dim factorEnableRight As Single
        Dim i As Integer

        If (setupFlag = True) Then
            Return
        End If
        ' PlotLabel is hidden, and PlotCombo takes its place at the top left.
        PlotLabel.Location = New Point(10, 10)
        PlotLabel.Visible = False

        PlotCombo.Location = New Point(10, 10)
        PlotCombo.Width = 125
        '
        '	Setup base label
        '
        baseLabel(0).Location = New Point(PlotCombo.Right + 10, 10 + (baseLabel(0).Height / 2) + frmGlobal.LabelToTextBoxOffset)
        ' baseLabel(0) sits half a label height below the combo's top row and baseLabel(1) half a
        ' height above it, with baseLabel(2) to the right of baseLabel(0); for example, a height
        ' of 14 and an offset of 0 give tops of 17 and 3.
        baseLabel(1).Location = New Point(PlotCombo.Right + 10, 10 - (baseLabel(0).Height / 2) + frmGlobal.LabelToTextBoxOffset)
        baseLabel(2).Location = New Point(baseLabel(0).Right + 10, 10 - (baseLabel(0).Height / 2) + frmGlobal.LabelToTextBoxOffset)

        With graphData
            .windowTop = 50
            .windowLeft = 10
            ' The box leaves a 10 px left margin and 50 px at the top; for example, a 600 by 400
            ' client area gives a 540 by 330 box from x 10 to 550 and y 50 to 380.
            .windowHeight = Me.ClientRectangle.Height - 70
            .windowWidth = Me.ClientRectangle.Width - 60

            ' The box height is split into one more band than there are rows, but never less than
            ' one label height; for example, 330 px over the 17 ignition rows gives 330 / 18,
            ' about 18.3 px.
            height = CSng(.windowHeight / (UBound(myLabels) + 2))
            If (height < myLabels(0).Height) Then height = myLabels(0).Height
            windowLeft = .windowLeft + 2
            factorTextLeft = .windowLeft + 75
            ' With windowLeft 10, this puts the raw value column 5 px to the right of the box's
            ' right edge.
            factorEnableRight = .windowWidth + 15
            windowTop = .windowTop + 5

            unitLabels(0).Location = New Point(factorTextLeft, windowTop - 3)
            unitLabels(1).Location = New Point(factorEnableRight, windowTop - 3)
            For i = 0 To UBound(myLabels)
                .dataY(i) = windowTop + height * (i + 1)
            Next

            ' The bar scale starts 120 px into the box, leaving room for the name and computed
            ' value columns, and ends at the box's right edge; for example, a box from 10 to 550
            ' gives GridMin 130, GridMax 550 and GridCenter 340.
            .GridMin = .windowLeft + 120
            .GridMax = (.windowLeft + .windowWidth)
            .GridCenter = .GridMin + (.GridMax - .GridMin) / 2

            textTop = rangeLabels(0).Height
            ' Each range label is centered on its grid line, with the top label just above the box
            ' and the bottom label 1 px below it.
            rangeLabels(0).Location = New Point(.GridMin - (rangeLabels(0).Width / 2), .windowTop - textTop)
            rangeLabels(1).Location = New Point(.GridMin - (rangeLabels(1).Width / 2), .windowTop + .windowHeight + 1)

            rangeLabels(2).Location = New Point(.GridCenter - (rangeLabels(2).Width / 2), .windowTop - textTop)
            rangeLabels(3).Location = New Point(.GridCenter - (rangeLabels(3).Width / 2), .windowTop + .windowHeight + 1)

            rangeLabels(4).Location = New Point(.GridMax - (rangeLabels(4).Width / 2), .windowTop - textTop)
            rangeLabels(5).Location = New Point(.GridMax - (rangeLabels(5).Width / 2), .windowTop + .windowHeight + 1)

        End With

        Exit Sub

    End Sub
    '
    '	Setup frame when receiving menu event
    '
    Private Sub SetupFrame()
        ' Creates every dynamic label, adds it to Controls, and fills in the row names, range
        ' items and unit headings; each call adds a new set of labels, so it runs once, from the
        ' constructor.
        Dim i As Integer

        For i = 0 To UBound(unitLabels)
            unitLabels(i) = New Label
            unitLabels(i).AutoSize = True
            unitLabels(i).TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.Controls.Add(unitLabels(i))
        Next
        For i = 0 To UBound(myLabels)
            myLabels(i) = New Label
            myLabels(i).AutoSize = True
            myLabels(i).TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.Controls.Add(myLabels(i))
        Next
        For i = 0 To UBound(myLabels1)
            myLabels1(i) = New Label
            myLabels1(i).AutoSize = True
            myLabels1(i).TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.Controls.Add(myLabels1(i))
        Next
        For i = 0 To UBound(mylabels2)
            mylabels2(i) = New Label
            mylabels2(i).AutoSize = True
            mylabels2(i).TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.Controls.Add(mylabels2(i))
        Next

        For i = 0 To UBound(baseLabel)
            baseLabel(i) = New Label
            baseLabel(i).AutoSize = True
            baseLabel(i).TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.Controls.Add(baseLabel(i))
        Next
        For i = 0 To UBound(rangeLabels)
            rangeLabels(i) = New Label
            ' Anchor None keeps WinForms from moving these labels on resize; MoveFrame sets their
            ' positions itself.
            rangeLabels(i).Anchor = AnchorStyles.None
            rangeLabels(i).AutoSize = True
            Me.Controls.Add(rangeLabels(i))
        Next


        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                myLabels(F_ROW_ACCEL).Text = "Accel"
                myLabels(F_ROW_STARTING).Text = "Starting"
                myLabels(F_ROW_AIR).Text = "Air"
                myLabels(F_ROW_WATER).Text = "Coolant"
                myLabels(F_ROW_BARO).Text = "Barometer"
                myLabels(F_ROW_MAP).Text = "MAP"
                myLabels(F_ROW_USER_1).Text = "User #1"
                myLabels(F_ROW_USER_2).Text = "User #2"
                myLabels(F_ROW_USER_3).Text = "User #3"
                myLabels(F_ROW_USER_4).Text = "User #4"
                myLabels(F_ROW_USER_5).Text = "User #5"
                myLabels(F_ROW_USER_6).Text = "User #6"
                myLabels(F_ROW_USER_7).Text = "User #7"
                myLabels(F_ROW_USER_8).Text = "User #8"
                myLabels(F_ROW_STF_1).Text = "Lam - STF #1"
                myLabels(F_ROW_STF_2).Text = "Lam - STF #2"
                myLabels(F_ROW_LTF).Text = "Lam - LTF"
                myLabels(F_ROW_DI).Text = "Digital Input"
                myLabels(F_ROW_IAC).Text = "Idle"
                myLabels(F_ROW_IAC_BUMP).Text = "Idle Bump"
                myLabels(F_ROW_INJECTOR_1).Text = "Injector #1"
                myLabels(F_ROW_INJECTOR_2).Text = "Injector #2"
                myLabels(F_ROW_INJECTOR_3).Text = "Injector #3"
                myLabels(F_ROW_INJECTOR_4).Text = "Injector #4"
                myLabels(F_ROW_INJECTOR_5).Text = "Injector #5"
                myLabels(F_ROW_INJECTOR_6).Text = "Injector #6"
                myLabels(F_ROW_INJECTOR_7).Text = "Injector #7"
                myLabels(F_ROW_INJECTOR_8).Text = "Injector #8"
                ' The order of these items must match the index-to-range mapping in
                ' PlotCombo_SelectedIndexChanged.
                PlotCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
                PlotCombo.Items.Clear()
                PlotCombo.Items.Add("Range +\- 5%")
                PlotCombo.Items.Add("Range +\- 10%")
                PlotCombo.Items.Add("Range +\- 25%")
                PlotCombo.Items.Add("Range +\- 50%")
                PlotCombo.Items.Add("Range +\- 100%")
                PlotCombo.Items.Add("Range +\- 200%")
                PlotCombo.Items.Add("Range +\- 500%")
                ' In fuel mode the computed value column is headed in ms and the raw value column
                ' in percent.
                unitLabels(0).Text = "(ms)"
                unitLabels(1).Text = "(%)"
            Case IGNITION_ARRAY_INDEX
                ' The user rows and cylinder rows get their final names in setupEnables, which
                ' sets them again on every load.
                myLabels(I_ROW_AIR).Text = "Air"
                myLabels(I_ROW_WATER).Text = "Coolant"
                myLabels(I_ROW_MAP).Text = "MAP"
                myLabels(I_ROW_USER_1).Text = "User #1"
                myLabels(I_ROW_USER_2).Text = "User #2"
                myLabels(I_ROW_USER_3).Text = "User #3"
                myLabels(I_ROW_DI).Text = "Digital Input"
                PlotCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
                PlotCombo.Items.Clear()
                ' Four ignition ranges in degrees, mapped to 5, 10, 20 and 50 by the range
                ' handler.
                PlotCombo.Items.Add("Range +\- 5" & frmGlobal.myDegChar)
                PlotCombo.Items.Add("Range +\- 10" & frmGlobal.myDegChar)
                PlotCombo.Items.Add("Range +\- 20" & frmGlobal.myDegChar)
                PlotCombo.Items.Add("Range +\- 50" & frmGlobal.myDegChar)
                unitLabels(0).Text = "(" & frmGlobal.myDegChar & ")"
                unitLabels(1).Text = "(" & frmGlobal.myDegChar & ")"
        End Select

    End Sub

    ''' <summary>
    ''' Reloads the values and repaints; DrawGraph also calls LoadData, so the repaint reads the
    ''' data once more.
    ''' </summary>
    Public Sub UpdateGraph()
        LoadData()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Sets dataEnable per row, where 0 hides a row and any value above 0 shows it; LoadData calls
    ''' it before every layout pass, so enables follow the current engine settings.
    ''' </summary>
    Private Sub setupEnables()
        Dim i As Integer
        With graphData
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                Case IGNITION_ARRAY_INDEX
                    .dataEnable(I_ROW_AIR) = frmGlobal.engineData.ignitionCompAirEnable
                    .dataEnable(I_ROW_WATER) = frmGlobal.engineData.ignitionCompWaterEnable
                    ' A user row shows only when its enable is set and its channel is above
                    ' USER_CHANNEL_NONE, and the next line forces it off unless the user type is
                    ' USER_TYPE_MODIFY_IGNITION.
                    .dataEnable(I_ROW_USER_1) = frmGlobal.engineData.user(0).enable And (frmGlobal.engineData.user(0).channel > frmGlobal.USER_CHANNEL_NONE)
                    If (frmGlobal.engineData.user(0).type <> frmGlobal.USER_TYPE_MODIFY_IGNITION) Then graphData.dataEnable(I_ROW_USER_1) = 0
                    .dataEnable(I_ROW_USER_2) = frmGlobal.engineData.user(1).enable And (frmGlobal.engineData.user(1).channel > frmGlobal.USER_CHANNEL_NONE)
                    If (frmGlobal.engineData.user(1).type <> frmGlobal.USER_TYPE_MODIFY_IGNITION) Then graphData.dataEnable(I_ROW_USER_2) = 0
                    .dataEnable(I_ROW_USER_3) = frmGlobal.engineData.user(2).enable And (frmGlobal.engineData.user(2).channel > frmGlobal.USER_CHANNEL_NONE)
                    If (frmGlobal.engineData.user(2).type <> frmGlobal.USER_TYPE_MODIFY_IGNITION) Then graphData.dataEnable(I_ROW_USER_3) = 0
                    .dataEnable(I_ROW_DI) = frmGlobal.engineData.digitalInputIgnCompEnable

                    ' Cylinder row i + 1 shows only when i is below numberOfCoilsAndInjectors and
                    ' cylinder compensation is enabled; with distributor ignition and a
                    ' syncSensorType of 0, only cylinder 1 shows. For example, 4 coils without a
                    ' distributor turn on COIL_1 to COIL_4 and turn off COIL_5 to COIL_8.
                    frmGlobal.computeNumberOfCoilsAndInjectors()
                    For i = 0 To 7
                        If (frmGlobal.numberOfCoilsAndInjectors > i) Then
                            If (frmGlobal.engineData.cylinderCompIgnitionEnable > 0) Then
                                If ((frmGlobal.engineData.ignitionType = frmGlobal.IGNITION_SYSTEM_TYPE_DISTRIBUTOR) And (frmGlobal.engineData.syncSensorType = 0)) Then
                                    If (i = 0) Then
                                        graphData.dataEnable(I_ROW_COIL_1 + i) = 1
                                    Else
                                        graphData.dataEnable(I_ROW_COIL_1 + i) = 0
                                    End If
                                Else
                                    graphData.dataEnable(I_ROW_COIL_1 + i) = 1
                                End If
                            Else
                                graphData.dataEnable(I_ROW_COIL_1 + i) = 0
                            End If
                        Else
                            graphData.dataEnable(I_ROW_COIL_1 + i) = 0
                        End If
                    Next
                    ' User names are set again on each load, so a renamed user input shows up on
                    ' the next paint.
                    myLabels(I_ROW_USER_1).Text = "U1: " + Trim(frmGlobal.engineData.user(0).nameString)
                    myLabels(I_ROW_USER_2).Text = "U2: " + Trim(frmGlobal.engineData.user(1).nameString)
                    myLabels(I_ROW_USER_3).Text = "U3: " + Trim(frmGlobal.engineData.user(2).nameString)
                    myLabels(I_ROW_COIL_1).Text = "Cylinder #1"
                    myLabels(I_ROW_COIL_2).Text = "Cylinder #2"
                    myLabels(I_ROW_COIL_3).Text = "Cylinder #3"
                    myLabels(I_ROW_COIL_4).Text = "Cylinder #4"
                    myLabels(I_ROW_COIL_5).Text = "Cylinder #5"
                    myLabels(I_ROW_COIL_6).Text = "Cylinder #6"
                    myLabels(I_ROW_COIL_7).Text = "Cylinder #7"
                    myLabels(I_ROW_COIL_8).Text = "Cylinder #8"
            End Select
        End With
    End Sub
    '
    '	Load data into the graph
    '
    Private Sub LoadData()
        ' Fills dataX with the current factor values, updates the enables, spaces the enabled rows
        ' evenly and shows their labels, then sets the computed values and the base label text.
        Dim i As Integer
        Dim windowLeft As Single
        Dim factorTextLeft As Single
        Dim factorEnableRight As Single
        Dim count As Single
        Dim totalCount As Integer
        Dim angle As Single
        Dim baseAngle As Byte

        If (setupFlag = True) Then
            Return
        End If

        If (frmGlobal.ecuOnline = True) Then
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                Case IGNITION_ARRAY_INDEX
                    ' The ECU values are in tenths, so a raw 25 is shown as 2.5.
                    graphData.dataX(I_ROW_AIR) = frmGlobal.compFactors.airTempIgnitionComp / 10
                    graphData.dataX(I_ROW_WATER) = frmGlobal.compFactors.waterTempIgnitionComp / 10
                    graphData.dataX(I_ROW_MAP) = frmGlobal.compFactors.mapIgnitionComp / 10
                    graphData.dataX(I_ROW_USER_1) = frmGlobal.compFactors.userIgnitionComp(0) / 10
                    graphData.dataX(I_ROW_USER_2) = frmGlobal.compFactors.userIgnitionComp(1) / 10
                    graphData.dataX(I_ROW_USER_3) = frmGlobal.compFactors.userIgnitionComp(2) / 10
                    graphData.dataX(I_ROW_DI) = frmGlobal.compFactors.digitalInputIgnComp / 10
                    graphData.dataX(I_ROW_COIL_1) = frmGlobal.compFactors.cylinderCompIgnition(0) / 10
                    graphData.dataX(I_ROW_COIL_2) = frmGlobal.compFactors.cylinderCompIgnition(1) / 10
                    graphData.dataX(I_ROW_COIL_3) = frmGlobal.compFactors.cylinderCompIgnition(2) / 10
                    graphData.dataX(I_ROW_COIL_4) = frmGlobal.compFactors.cylinderCompIgnition(3) / 10
                    graphData.dataX(I_ROW_COIL_5) = frmGlobal.compFactors.cylinderCompIgnition(4) / 10
                    graphData.dataX(I_ROW_COIL_6) = frmGlobal.compFactors.cylinderCompIgnition(5) / 10
                    graphData.dataX(I_ROW_COIL_7) = frmGlobal.compFactors.cylinderCompIgnition(6) / 10
                    graphData.dataX(I_ROW_COIL_8) = frmGlobal.compFactors.cylinderCompIgnition(7) / 10
            End Select
        Else
            '
            '	If no data is present graph field to the middle
            '
            Select Case arrayIndex
                ' Offline, every row is set to the center of its scale (100 for fuel and 0 for
                ' ignition), so its bar ends on GridCenter.
                Case FUEL_ARRAY_INDEX
                    For i = 0 To UBound(graphData.dataX)
                        graphData.dataX(i) = 100
                    Next
                Case IGNITION_ARRAY_INDEX
                    For i = 0 To UBound(graphData.dataX)
                        graphData.dataX(i) = 0
                    Next
            End Select
        End If

        setupEnables()

        With graphData
            ' The first pass counts the enabled rows; the second places the k-th enabled row at
            ' windowTop + 5 + windowHeight * (k + 1) / (count + 1). For example, 3 rows in a 330
            ' px box with its top at 50 land at y 137.5, 220 and 302.5.
            totalCount = 0
            For i = 0 To UBound(.dataEnable)
                If (.dataEnable(i) > 0) Then totalCount = totalCount + 1
            Next
            count = totalCount
            totalCount = 0
            windowLeft = .windowLeft + 2
            factorTextLeft = .windowLeft + 80
            factorEnableRight = .windowWidth + 15
            For i = 0 To UBound(.dataEnable)
                If (.dataEnable(i) > 0) Then
                    .dataY(i) = .windowTop + 5 + (.windowHeight * (totalCount + 1) / (count + 1))
                    totalCount = totalCount + 1
                    ' Row labels sit 5 px above the bar's centerline, so the text lines up with
                    ' the 10 px bar.
                    myLabels(i).Location = New Point(windowLeft, .dataY(i) - 5)
                    myLabels(i).Visible = True
                    myLabels1(i).Location = New Point(factorTextLeft, .dataY(i) - 5)
                    myLabels1(i).Visible = True
                    mylabels2(i).Location = New Point(factorEnableRight, .dataY(i) - 5)
                    mylabels2(i).Visible = True
                Else
                    ' dataY 0 marks a hidden row. With nothing enabled, myLabels(0) stays shown for
                    ' the message below: hiding and showing it on every paint would paint again
                    ' without end (Mono paints at once when a control is shown).
                    .dataY(i) = 0
                    myLabels(i).Visible = (count < 1 And i = 0)
                    myLabels1(i).Visible = False
                    mylabels2(i).Visible = False
                End If
            Next
            ' With no enabled row, row 0's label becomes the placeholder; otherwise its row name
            ' is put back, because a previous empty load may have overwritten it.
            If (count < 1) Then
                myLabels(0).Text = "No Factors Defined"
                myLabels(0).Location = New Point(graphData.windowLeft + 2, graphData.windowTop + 20)
                myLabels(0).Visible = True
            Else
                Select Case arrayIndex
                    Case FUEL_ARRAY_INDEX
                        myLabels(0).Text = "Accel"
                    Case IGNITION_ARRAY_INDEX
                        myLabels(0).Text = "Air"
                End Select
            End If


            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                Case IGNITION_ARRAY_INDEX
                    ' Dividing by 100 and storing the result in a Byte rounds it, so a raw 2350
                    ' becomes 23.5 and then 24; a result outside 0 to 255 makes the conversion
                    ' throw.
                    baseAngle = frmGlobal.compFactors.ignitionAngleLookup / 100
                    angle = frmGlobal.EcuUnitsToIgnitionAngle(baseAngle)
                    With graphData
                        ' In ignition mode the computed value column shows the same values as the
                        ' raw value column.
                        For i = 0 To UBound(.dataCal)
                            .dataCal(i) = .dataX(i)
                        Next
                    End With
                    baseLabel(0).Text = "Computed Ignition " & Format(frmGlobal.realTimeData.ignition.cal, "F1")
                    baseLabel(1).Text = "Base Ignition " & Format(angle, "F1")
                    ' The starting angle is stored in tenths and is shown only while starting
                    ' compensation is enabled; otherwise the label is cleared.
                    If (frmGlobal.engineData.ignitionCompStartingEnable > 0) Then
                        baseLabel(2).Text = "Starting Ignition " & Format(frmGlobal.engineData.startingIgnitionAngle / 10, "F1")
                    Else
                        baseLabel(2).Text = ""
                    End If
            End Select

        End With
    End Sub

    ''' <summary>
    ''' Maps the combo index to a range and sets xMin and xMax, which DrawGraph scales the bars by.
    ''' It also sets the range label texts and stores the index in frmGlobal for SetupWindow. Fuel
    ''' scales center on 100, so index 2 gives 75 to 125; ignition scales center on 0, so index 1
    ''' gives -10 to 10.
    ''' </summary>
    Private Sub PlotCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PlotCombo.SelectedIndexChanged
        Dim range As Integer

        If (setupFlag = False) Then

            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    Select Case PlotCombo.SelectedIndex
                        Case 0
                            range = 5
                        Case 1
                            range = 10
                        Case 2
                            range = 25
                        Case 3
                            range = 50
                        Case 4
                            range = 100
                        Case 5
                            range = 200
                        Case 6
                            range = 500
                        ' Any other fuel index, such as -1 when nothing is selected, falls back to
                        ' the plus or minus 5% range.
                        Case Else
                            range = 5
                    End Select

                    rangeMax = range
                    rangeMin = -range
                    rangeLabels(0).Text = (100 - range).ToString("F0")
                    rangeLabels(1).Text = (100 - range).ToString("F0")
                    rangeLabels(2).Text = (100).ToString("F0")
                    rangeLabels(3).Text = (100).ToString("F0")
                    rangeLabels(4).Text = (100 + range).ToString("F0")
                    rangeLabels(5).Text = (100 + range).ToString("F0")

                    graphData.xMin = (100 - range)
                    graphData.xMax = (100 + range)
                    frmGlobal.frmFuelFactorsIndex = PlotCombo.SelectedIndex
                Case IGNITION_ARRAY_INDEX

                    ' This block has no Case Else, so an index outside 0 to 3 leaves range at 0;
                    ' xMin then equals xMax, which DrawGraph handles by drawing zero-length bars.
                    Select Case PlotCombo.SelectedIndex
                        Case 0
                            range = 5
                        Case 1
                            range = 10
                        Case 2
                            range = 20
                        Case 3
                            range = 50
                    End Select

                    rangeMax = range
                    rangeMin = -range
                    rangeLabels(0).Text = (-range).ToString("F0")
                    rangeLabels(1).Text = (-range).ToString("F0")
                    rangeLabels(2).Text = (0).ToString("F0")
                    rangeLabels(3).Text = (0).ToString("F0")
                    rangeLabels(4).Text = (range).ToString("F0")
                    rangeLabels(5).Text = (range).ToString("F0")

                    graphData.xMin = (-range)
                    graphData.xMax = (range)
                    frmGlobal.frmIgnitionFactorsIndex = PlotCombo.SelectedIndex

            End Select
        End If
        ' The repaint runs even while setupFlag is set, but DrawGraph skips its drawing then.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Calls LoadData first so the enables and row positions are current, then draws the box, the
    ''' three red scale lines, one bar per enabled row and the ten-division grid, and finally writes
    ''' the value column text.
    ''' </summary>
    Private Sub DrawGraph(ByVal e As System.Drawing.Graphics)
        Dim i As Integer
        Dim y As Single
        Dim x As Single
        Dim x1 As Single
        Dim lastIndex As Byte

        If (setupFlag = False) Then
            LoadData()
            With graphData
                e.DrawRectangle(PenBlack, .windowLeft, .windowTop, .windowWidth, .windowHeight)
                e.DrawLine(PenRed, .GridMin, .windowTop, .GridMin, .windowTop + .windowHeight)
                e.DrawLine(PenRed, .GridMax, .windowTop, .GridMax, .windowTop + .windowHeight)
                e.DrawLine(PenRed, .GridCenter, .windowTop, .GridCenter, .windowTop + .windowHeight)
                For i = 0 To UBound(.dataX)
                    If (.dataEnable(i) > 0) Then
                        x = .GridMin
                        If (.xMax = .xMin) Then
                            x1 = .GridMin
                        Else
                            ' Maps a value linearly onto the scale; for example, GridMin 130,
                            ' GridMax 550, range 75 to 125 and a value of 110 give 130 + 8.4 * 35
                            ' = 424. Values are not clamped, so a value outside the range draws
                            ' past the grid edge, or to the left of GridMin.
                            x1 = .GridMin + ((.GridMax - .GridMin) / (.xMax - .xMin)) * (.dataX(i) - .xMin)
                        End If
                        y = .dataY(i)
                        If (arrayIndex = FUEL_ARRAY_INDEX) Then
                            ' Per-injector rows are drawn in Pen1 (blue) and all other fuel rows
                            ' in green; the ignition branch splits its rows the same way at
                            ' I_ROW_COIL_1.
                            If (i >= F_ROW_INJECTOR_1) Then
                                e.DrawLine(Pen1, x, y, x1, y)
                            Else
                                e.DrawLine(PenGreen, x, y, x1, y)
                            End If
                        Else
                            If (i >= I_ROW_COIL_1) Then
                                e.DrawLine(Pen1, x, y, x1, y)
                            Else
                                e.DrawLine(PenGreen, x, y, x1, y)
                            End If
                        End If
                    End If
                Next
                '
                '	Draw Gridlines
                '
                x = (.GridMax - .GridMin) / 10
                ' Eleven lines cut the scale into ten equal steps; for example, a 420 px wide
                ' scale gets a line every 42 px.
                For i = 0 To 10
                    e.DrawLine(PenBlack, .GridMin + (x * i), .windowTop, .GridMin + (x * i), .windowTop + .windowHeight)
                Next
            End With
        End If

        ' Rows from the first per-injector or per-cylinder row on get an empty computed value;
        ' every row still shows its raw value in mylabels2.
        If (arrayIndex = FUEL_ARRAY_INDEX) Then
            lastIndex = F_ROW_INJECTOR_1
        Else
            lastIndex = I_ROW_COIL_1
        End If

        For i = 0 To UBound(graphData.dataCal)
            If (i < lastIndex) Then
                myLabels1(i).Text = graphData.dataCal(i).ToString(formatStr)
            Else
                myLabels1(i).Text = ""
            End If
            ' The raw value column always uses one decimal, whatever formatStr is.
            mylabels2(i).Text = graphData.dataX(i).ToString("F1")
        Next

    End Sub

    Private Sub reDrawGraph()
        Me.Refresh()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        DrawGraph(e.Graphics)
        ' The graph is drawn before the base OnPaint raises the Paint event, so any Paint handler
        ' draws on top of it.
        MyBase.OnPaint(e)
    End Sub

    ''' <summary>
    ''' graphData is a field of this value type, so the With graphData blocks write into the field
    ''' itself; copying it into a local first, or exposing it through a property, would send those
    ''' writes to a copy.
    ''' </summary>
    Private Structure graphType
        ''' <summary>
        ''' These four values are in client pixels and are set only by MoveFrame.
        ''' </summary>
        Dim windowLeft As Integer
        Dim windowTop As Integer
        Dim windowHeight As Integer
        Dim windowWidth As Integer
        ''' <summary>
        ''' The GridMin, GridMax and GridCenter fields are x positions in pixels of the scale's
        ''' start, end and center lines.
        ''' </summary>
        Dim GridMin As Single
        Dim GridMax As Single
        Dim GridCenter As Single
        Dim GridNum As Integer
        ''' <summary>
        ''' These arrays are indexed by row: dataY holds the bar's y, where 0 marks a hidden row;
        ''' dataX holds the raw value and dataCal the computed value; dataEnable is above 0 for a
        ''' shown row.
        ''' </summary>
        Dim dataY() As Single
        Dim dataX() As Single
        Dim dataCal() As Single
        Dim dataEnable() As Byte
        ''' <summary>
        ''' The value range set by the combo; DrawGraph treats xMin equal to xMax as a special case.
        ''' </summary>
        Dim xMin As Single
        Dim xMax As Single
    End Structure

End Class
