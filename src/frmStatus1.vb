' Shows a read-only two-column grid of machine status: a power-on count, two hour meters built
' from a byte array, and status flags from a status word, with two reset buttons above it. The
' constructor builds the grid in SetupFrame, which fills it once through UpdateValues. SetupWindow
' then restores bounds and state from the shared saveWindow slot for this form and shows it.
' Resize lays out the controls, ResizeEnd writes normal-state bounds back to the same slot, and
' closing records state and may only hide the form. When ecuOnline is false, UpdateValues writes
' defaults into realTimeData and fills in only the parameter labels.
Imports System.Drawing
Imports System.Windows.Forms
Public Class frmStatus1

    ''' <summary>
    ''' Index into the shared saveWindow table; frmActivated writes the same literal 70 to
    ''' windowWithFocus, so both must change together.
    ''' </summary>
    Private windowNumber As Integer
    Private setupFlag As Boolean
    Private grid As statusGrid = New statusGrid
    Private infoGrid As statusGrid
    ''' <summary>
    ''' The error colours mark failed status cells, and UpdateValues resets every cell below the
    ''' header to the grid colours on each call.
    ''' </summary>
    Public errorBackColor As Color
    Public errorForeColor As Color
    Public gridBackColor As Color
    Public gridForeColor As Color
    '
    '
    '
    Sub New()
        MyBase.New()
        '
        ' This call is required by Windows Form Designer.
        '
        InitializeComponent()
        '
        ' Add any initialization after the InitializeComponent() call
        '
        grid.Visible = True
        Me.Text = "System Information"
        Me.Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        windowNumber = 70
        setupFlag = True
        ' Must follow InitializeComponent, because SetupFrame sets the designer's buttons and adds
        ' the grid to Controls.
        SetupFrame()
        Me.DoubleBuffered = True

    End Sub

    Private Sub frmActivated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 70
    End Sub

    Private Sub frmDeactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' Cleared on deactivation, so windowWithFocus holds 70 only while this form is the active
        ' one.
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close marks the slot closed, but the window state is stored on every close
        ' so that SetupWindow can restore it.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        ' Cancelling keeps the form alive and hidden, so a later SetupWindow can show it again.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    '
    ' ROUTINE: SetupWindow
    '
    ' DESCRIPTION: This routine arranges the child windows like I want them.
    '
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' The bounds are applied only while the form is in the normal state, matching
        ' SaveFormPosition, which saves only normal-state bounds so that a maximized size never
        ' replaces them.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        Me.WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)
        Me.Visible = True
        setupFlag = False
        If Not passwordValidFlag Then
            Button2.Visible = True
        Else
            Button2.Visible = False
        End If
    End Sub
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    '
    ' ROUTINE: frmStatus_Resize
    '
    ' DESCRIPTION: When the form changes size, only let one control change
    '
    Private Sub frmStatus_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Fixed layout: two 150-wide buttons in a top row with a 20-pixel gap, and the grid
        ' filling the rest with 10-pixel margins; e.g. with a 600x400 client area and a 23-high
        ' Button1, the grid sits at y 43 and is 580 by 347.
        Button1.Width = 150
        Button1.Location = New System.Drawing.Point(10, 10)
        Button2.Width = 150
        Button2.Location = New System.Drawing.Point(Button1.Right + 20, 10)
        grid.Location = New System.Drawing.Point(10, Button1.Bottom + 10)
        grid.Width = ClientSize.Width - 20
        grid.Height = ClientSize.Height - grid.Top - 10
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ResizeEnd
        ' Bounds are saved once the resize ends rather than on every Resize event.
        SaveFormPosition()
        Me.Refresh()
    End Sub
    '
    ' ROUTINE: SetupFrame
    '
    ' DESCRIPTION: Setup this frame....
    '
    Private Sub SetupFrame()

        Dim formGraphics As Graphics
        Dim textSize As SizeF
        '
        ' DESCRIPTION: Creating the screen
        '
        ' Not the form's own Graphics, which would create the hidden window (see frmStatus).
        formGraphics = Graphics.FromImage(New Bitmap(1, 1))
        ' Setup Color
        errorBackColor = Color.Yellow
        errorForeColor = Color.Black

        gridBackColor = Color.LightBlue
        gridForeColor = Color.Black

        Button1.Text = "Reset User Hour Meter"
        Button2.Text = "Reset Adaptive Idle "
        Me.Controls.Add(grid)
        grid.ColumnCount = 2
        grid.ReadOnly = True
        grid.RowCount = 7
        grid.Visible = True
        ' Size the Columns
        textSize = formGraphics.MeasureString("  Total Digital Output Current   ", grid.Font)
        ' Both columns take the width of the same padded string measured in the grid's font.
        grid.Columns(0).Width = CInt(textSize.Width)
        textSize = formGraphics.MeasureString("  Total Digital Output Current   ", grid.Font)
        grid.Columns(1).Width = CInt(textSize.Width)

        ' Fills the grid once at construction; the public UpdateValues is the same call used for
        ' later refreshes.
        UpdateValues()
        formGraphics.Dispose()

    End Sub

    '
    ' ROUTINE: checkForNewRow
    '
    ' DESCRIPTION: The goal of this routine is to increase the number of rows if a new error comes in
    '
    Private Sub checkForNewRow(ByVal newRow As Integer)
        ' newRow is the next row index to be written; RowCount only grows here, e.g. with RowCount
        ' 7 and newRow 7 it becomes 8.
        If newRow >= grid.RowCount Then
            grid.RowCount = newRow + 1
        End If
    End Sub
    '   DESCRIPTION:--------------------------------------------------------------
    '   DESCRIPTION: Update window contents
    '   DESCRIPTION: --------------------------------------------------------------
    '
    Public Sub UpdateValues()
        Dim timeUnits As String
        Dim rowNumber, errorFound, column As Integer
        Dim runHH, runMM, runSS As Long
        Dim onHH, onMM, onSS As Long
        Dim powerOnCount, userHourHZCount As Long
        '
        ' connecting light
        '
        If ecuOnline = False Then
            ' Offline defaults in the shared realTimeData: bit 0 set and bit 2 clear in the status
            ' word.
            realTimeData.p2SystemStatus = &H1
            realTimeData.digitalOutputEnableFlag = 255
        End If
        For column = 0 To grid.ColumnCount - 1
            ' Starts at row 1 so the header row keeps its text while stale values and error
            ' colours are cleared.
            For rowNumber = 1 To grid.RowCount - 1
                grid(column, rowNumber).Value = ""
                grid(column, rowNumber).Style.BackColor = gridBackColor
                grid(column, rowNumber).Style.ForeColor = gridForeColor
            Next rowNumber
        Next column

        ' Parameter Column
        grid(0, 0).Value = "Parameter"
        grid(1, 0).Value = "Value"
        '
        '   DESCRIPTION: Update the Hour Meters
        '
        If ecuOnline Then
            grid(0, 1).Value = "Power On Events"
            grid(1, 1).Value = engineData.powerOnCounter.ToString("F0")
            Try
                ' Bytes 0 to 3 form a count with byte 0 least significant, e.g. {&H10, &HE, 0, 0}
                ' gives 3600; bytes 4 to 7 form the second count the same way, and any exception
                ' sets both to zero.
                powerOnCount = ((engineData.runningCounter(3) * &H100 + engineData.runningCounter(2)) * &H100 + engineData.runningCounter(1)) * &H100 + engineData.runningCounter(0)
                userHourHZCount = ((engineData.runningCounter(7) * &H100 + engineData.runningCounter(6)) * &H100 + engineData.runningCounter(5)) * &H100 + engineData.runningCounter(4)
            Catch
                powerOnCount = 0
                userHourHZCount = 0
            End Try
            ' Calculate hours, minutes, seconds
            runHH = powerOnCount \ 3600
            runMM = (powerOnCount - runHH * 3600) \ 60
            runSS = powerOnCount - runHH * 3600 - runMM * 60
            ' On Counter (OnCounter)
            onHH = userHourHZCount \ 3600
            onMM = (userHourHZCount - onHH * 3600) \ 60
            onSS = userHourHZCount - onHH * 3600 - onMM * 60

            grid(0, 2).Value = "Hour Meter HH:MM:SS"
            grid(1, 2).Value = Format(runHH, "00") & ":" & Format(runMM, "00") & ":" & Format(runSS, "00")
            grid(0, 3).Value = "User Hour Meter HH:MM:SS"
            grid(1, 3).Value = Format(onHH, "00") & ":" & Format(onMM, "00") & ":" & Format(onSS, "00")

            If engineData.systemTempType = 0 Then
                timeUnits = " " & myDegChar & "F"
            Else
                timeUnits = " " & myDegChar & "C"
            End If
            '
            '
            '
            rowNumber = 4
            errorFound = 0
            grid(0, rowNumber).Value = "System Information"
            If (realTimeData.p2SystemStatus And 1) = 0 Then
                grid(1, rowNumber).Value = "Invalid Configuration"
                grid(1, rowNumber).Style.BackColor = errorBackColor
                grid(1, rowNumber).Style.ForeColor = errorForeColor
                rowNumber += 1
                errorFound = 1
                checkForNewRow(rowNumber)
            End If
            If (realTimeData.p2SystemStatus And 4) = 0 Then
                grid(1, rowNumber).Value = "Invalid State"
                grid(1, rowNumber).Style.BackColor = errorBackColor
                grid(1, rowNumber).Style.ForeColor = errorForeColor
                rowNumber += 1
                errorFound = 1
                checkForNewRow(rowNumber)
            End If
            If errorFound = 0 Then
                grid(1, rowNumber).Value = "OK"
                grid(1, rowNumber).Style.BackColor = gridBackColor
                grid(1, rowNumber).Style.ForeColor = gridForeColor
                rowNumber += 1
                checkForNewRow(rowNumber)
            End If
            checkForNewRow(rowNumber)
        Else
            displayOffline()
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        frmEthernet.ResetEventCounters(4)
    End Sub
    Private Sub displayOffline()
        ' Fixes the grid at 13 rows whatever the online path grew it to, and labels rows 1 to 4
        ' and 6 to 9 while the values stay blank from the clearing loop.
        grid.RowCount = 13
        grid(0, 1).Value = "Power On Events"
        grid(0, 2).Value = "Hour Meter HH:MM:SS"
        grid(0, 3).Value = "User Hour Meter HH:MM:SS"
        grid(0, 4).Value = "System Information"
        grid(0, 6).Value = "Coil #1"
        grid(0, 7).Value = "Coil #2"
        grid(0, 8).Value = "Coil #3"
        grid(0, 9).Value = "Coil #4"

    End Sub
End Class
