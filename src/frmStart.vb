' Edits the engine's starting-compensation ignition settings held in engineData: an enable flag, a
' fire-at-TDC-tooth flag, and the starting RPM, ignition angle and number of revs. The Load event
' builds every control in code, and SetupWindow later restores the window from saveWindow, copies
' engineData into the controls and lays out the frame. setupFlag is the shared guard: while it is
' True, resize and edit handlers do nothing, so filling the controls from engineData never writes
' back. A user edit updates one engineData field, and a real change is sent through writeStarting
' before the text boxes are reloaded.
Imports System.Math

Public Class frmStart
    ''' <summary>
    ''' Index into saveWindow; the same number is stored in windowWithFocus while this form is
    ''' active.
    ''' </summary>
    Dim windowNumber As Integer

    ''' <summary>
    ''' Starts True so that events raised while controls are being built or filled are ignored until
    ''' setup finishes.
    ''' </summary>
    Dim setupFlag As Boolean = True

    Dim axisForeColor As Color
    Dim axisBackColor As Color

    Const START_COMP_STATE_DISABLED As Integer = 0
    Const START_COMP_STATE_START As Integer = 1
    Const START_COMP_STATE_DELAY As Integer = 2

    Const START_COMP_STATE_DECAY As Integer = 3
    Const START_COMP_STATE_DONE As Integer = 4

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Starting Compensation"

        windowNumber = 76

        Me.DoubleBuffered = True

    End Sub
    Sub frmActivated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated

        windowWithFocus = 76

    End Sub
    Sub frmDeactivate(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Deactivate

        windowWithFocus = 0

    End Sub

    Sub frmFormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        ' Only a user close clears the open flag; other close reasons leave it as it was, while
        ' the window state is saved in every case.
        If e.CloseReason = CloseReason.UserClosing Then saveWindow(windowNumber).open = False
        saveWindow(windowNumber).windowState = CInt(Me.WindowState)

        ' With overrideDisposeFlag set, the close is cancelled and the form is hidden instead, so
        ' the same instance and its controls survive for the next SetupWindow.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True

        ' Saved position and the fixed 250x210 client size are applied only in Normal state; the
        ' saved minimized or maximized state is applied after.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Point(250, 210)
        End If

        Me.WindowState = CType(saveWindow(windowNumber).windowState, System.Windows.Forms.FormWindowState)
        Me.Visible = True

        ' Raised around setupFrame so the CheckedChanged and LostFocus handlers triggered by
        ' loadData skip their writes.
        setupFlag = True

        setupFrame()

        setupFlag = False

        ' Called after setupFlag is cleared because moveForm does nothing while it is set.
        moveForm()
        clearAllGrids()


    End Sub

    Public Sub SaveFormPosition()

        ' Bounds are recorded only in Normal state so a minimized or maximized size never
        ' overwrites the restorable position.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    Private Sub frmStart_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        setupFlag = True

        setupForm()

        setupFlag = False

    End Sub

    Sub updateDisplay()
    End Sub
    Sub updateUnits()

    End Sub
    Private Sub moveForm()

        If setupFlag = True Then Exit Sub

        ' Insets the frame inside the client area, e.g. a 250x210 client gives a 230x185 frame at
        ' (10,15), leaving a 10 pixel margin on the right and bottom.
        ignFrame.Location = New Point(10, 15)
        ignFrame.Size = New Point(Me.ClientSize.Width - 20, Me.ClientSize.Height - 25)

    End Sub
    Private Sub setupFrame()

        updateUnits()
        loadData()
    End Sub
    ''' <summary>
    ''' Copies engineData into the controls: nonzero flags check their boxes, and the angle is
    ''' converted from ECU units with EcuUnitsToAngle; each box shows myValue in its own myFormat.
    ''' </summary>
    Public Sub loadData()

        If engineData.ignitionCompStartingEnable > 0 Then
            ignEnable.Checked = True
        Else
            ignEnable.Checked = False
        End If
        If engineData.startingIgnitionFireOnToothEdgeFlag > 0 Then
            ignFireOnToothEdgeEnable.Checked = True
        Else
            ignFireOnToothEdgeEnable.Checked = False
        End If
        With ignText(0)
            .myValue = engineData.startingIgnitionRpm
            .Text = .myValue.ToString(.myFormat)
        End With
        With ignText(1)
            .myValue = EcuUnitsToAngle(engineData.startingIgnitionAngle)
            .Text = .myValue.ToString(.myFormat)
        End With

        With ignText(2)
            .myValue = engineData.startingIgnitionCycles
            .Text = .myValue.ToString(.myFormat)
        End With

    End Sub
    Private Sub clearAllGrids()

    End Sub
    Private ignFrame As MyFrameBox
    Private ignEnable As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Three boxes and labels indexed 0 to 2 (RPM, angle, revs); the index is also stored in each
    ''' box's Tag so the shared LostFocus handler knows which field changed.
    ''' </summary>
    Private ignText(2) As MyTextBox
    Private ignLabel(2) As System.Windows.Forms.Label

    Private Sub setupForm()

        ignFrame = New MyFrameBox : Me.Controls.Add(ignFrame)
        ignFrame.Text = "Ignition"


        ignEnable = New System.Windows.Forms.CheckBox
        ignFrame.Controls.Add(ignEnable)

        With ignEnable
            .AutoSize = True
            .Text = "Enable"
        End With
        AddHandler ignEnable.CheckedChanged, AddressOf ignEnableCheckChanged

        ignFireOnToothEdgeEnable = New System.Windows.Forms.CheckBox
        ignFrame.Controls.Add(ignFireOnToothEdgeEnable)

        With ignFireOnToothEdgeEnable
            .Text = "Charge/Fire Coil at TDC Tooth"
            .AutoSize = True
        End With
        AddHandler ignFireOnToothEdgeEnable.CheckedChanged, AddressOf ignFireOnToothEdgeEnableCheckChanged


        Dim z As Integer

        For z = 0 To UBound(ignText)
            ignText(z) = New MyTextBox : ignFrame.Controls.Add(ignText(z))
            With ignText(z)
                .Tag = z
                .Width = 75
                .TextAlign = HorizontalAlignment.Center
                .Font = New System.Drawing.Font("Arial", CSng(fontSize8), System.Drawing.FontStyle.Regular)
            End With
            AddHandler ignText(z).LostFocus, AddressOf ignTextLostFocus

            ignLabel(z) = New System.Windows.Forms.Label : ignFrame.Controls.Add(ignLabel(z))
            With ignLabel(z)

                .AutoSize = True
                .Font = New System.Drawing.Font("Arial", CSng(fontSize8), System.Drawing.FontStyle.Regular)
            End With
        Next
        ' myMinValue and myMaxValue give the allowed range per box: RPM 0 to 30000, angle -20 to
        ' 20 with one decimal, revs 0 to 100.
        ignLabel(0).Text = "Starting RPM"
        With ignText(0)
            .myFormat = "F0"
            .myMinValue = 0
            .myMaxValue = 30000
        End With

        ignLabel(1).Text = "Ignition Angle (DBTDC)"
        With ignText(1)
            .myFormat = "F1"
            .myMinValue = -20
            .myMaxValue = 20
        End With

        ignLabel(2).Text = "Number of Revs"
        With ignText(2)
            .myFormat = "F0"
            .myMinValue = 0
            .myMaxValue = 100
        End With


        ' Rows stack downward, each placed from the Bottom of the one above; each text box sits at
        ' x 140 and is raised by LabelToTextBoxOffset to line up with its label.
        ignEnable.Location = New Point(10, 20)
        ignFireOnToothEdgeEnable.Location = New Point(10, ignEnable.Bottom + 10)
        ignLabel(0).Location = New Point(10, ignFireOnToothEdgeEnable.Bottom + 10)
        ignLabel(1).Location = New Point(10, ignLabel(0).Bottom + 15)
        ignLabel(2).Location = New Point(10, ignLabel(1).Bottom + 15)

        ignText(0).Location = New Point(140, ignLabel(0).Top - LabelToTextBoxOffset)
        ignText(1).Location = New Point(140, ignLabel(1).Top - LabelToTextBoxOffset)
        ignText(2).Location = New Point(140, ignLabel(2).Top - LabelToTextBoxOffset)

    End Sub


    Private Sub frmStart_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize

        If setupFlag = True Then Exit Sub
        moveForm()

    End Sub
    Private Sub frm_ResizeEnd(sender As Object, e As EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()
    End Sub

    Private ignFireOnToothEdgeEnable As System.Windows.Forms.CheckBox
    Private Sub ignTextLostFocus(ByVal sender As System.Object, ByVal e As EventArgs)

        Dim myBox As MyTextBox
        Dim index As Integer
        Dim tmpSingle As Single
        Dim tmpEcuInt As Short
        Dim tmpEcuWord As UInt16
        Dim writeFlag As Boolean = False

        If setupFlag = True Then Exit Sub

        myBox = CType(sender, MyTextBox)

        ' Tag was set to the array index in setupForm, so it selects which engineData field this
        ' box edits.
        index = CInt(myBox.Tag)

        tmpSingle = Convert.ToSingle(ignText(index).SingleValue)

        Select Case index

            Case 0
                ' CUShort rounds to the nearest whole number, e.g. 1500.6 gives 1501, so only
                ' whole RPM values are stored.
                tmpEcuWord = CUShort(tmpSingle)
                If engineData.startingIgnitionRpm <> tmpEcuWord Then
                    engineData.startingIgnitionRpm = tmpEcuWord
                    writeFlag = True
                End If

            Case 1
                ' The angle shown in degrees is converted back to ECU units before comparison, so
                ' a change smaller than one ECU unit leaves writeFlag False.
                tmpEcuInt = AngleToEcuUnits(tmpSingle)
                If engineData.startingIgnitionAngle <> tmpEcuInt Then
                    engineData.startingIgnitionAngle = tmpEcuInt
                    writeFlag = True
                End If
            Case 2
                tmpEcuWord = CUShort(tmpSingle)
                If engineData.startingIgnitionCycles <> tmpEcuWord Then
                    engineData.startingIgnitionCycles = tmpEcuWord
                    writeFlag = True
                End If
            Case Else
                MsgBox("unknown")

        End Select

        ' Writes only on a real change, then reloads so each box shows the value as stored,
        ' rounded or converted, rather than what was typed.
        If writeFlag = True Then
            writeStarting()
            loadData()
        End If
    End Sub
    Private Sub ignEnableCheckChanged(ByVal sender As Object, ByVal e As EventArgs)

        Dim tmpByte As Byte

        If setupFlag = True Then Exit Sub

        If ignEnable.Checked Then
            tmpByte = 1
        Else
            tmpByte = 0
        End If

        ' The stored byte is compared first so that rechecking the same state sends nothing.
        If tmpByte <> engineData.ignitionCompStartingEnable Then
            engineData.ignitionCompStartingEnable = tmpByte
            writeStarting()
        End If


        ' Keeps the ignition enables on frmSetup in step when that form is open.
        If frmSetup.Visible Then frmSetup.setupIgnitionEnables()

    End Sub
    Private Sub ignFireOnToothEdgeEnableCheckChanged(ByVal sender As Object, ByVal e As EventArgs)

        Dim tmpByte As Byte

        If setupFlag = False Then

            If ignFireOnToothEdgeEnable.Checked Then
                tmpByte = 1
            Else
                tmpByte = 0
            End If

            If tmpByte <> engineData.startingIgnitionFireOnToothEdgeFlag Then
                engineData.startingIgnitionFireOnToothEdgeFlag = tmpByte
                writeStarting()
            End If

        End If

        ' Runs even while setupFlag is set, so a change made by loadData still updates which
        ' controls are enabled.
        updateEnables()

    End Sub
    ''' <summary>
    ''' A nonzero fire-at-tooth flag disables the ignition angle label and box; clearing the flag
    ''' enables them again.
    ''' </summary>
    Private Sub updateEnables()

        If engineData.startingIgnitionFireOnToothEdgeFlag > 0 Then
            ignLabel(1).Enabled = False
            ignText(1).Enabled = False
        Else
            ignLabel(1).Enabled = True
            ignText(1).Enabled = True
        End If

    End Sub

End Class
