' Displays the acquired time series from frmGlobal.dataAcqData as up to 33 selectable lines. They
' appear in a zoomable main plot above a small overview of the whole record, with two cursors
' whose values fill a table of labels to the left. SetupWindow drives the load path: loadData
' copies and rounds the samples into myAxis, computeAxis lays out the plot areas and calls
' scaleData for each enabled line to turn data into screen coordinates, and the Paint handler
' draws from those cached coordinates. All view state lives in myAxis (the visible index window
' indexMin..indexMax, the cursor indexes and the per-line ranges), and most handlers follow a
' change to it with computeAxis and then Refresh. pickFont must run before setupFrame builds the
' controls, and setupFlag holds off layout and painting until the Load handler has finished.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.IO

Public Class frmPlot
#Region "constants"
    ''' <summary>
    ''' Codes that ProcessCmdKey passes to zoom to pick a zoom action.
    ''' </summary>
    Private Const ZOOM_PREVIOUS As Integer = 3
    Private Const ZOOM_RESET As Integer = 2
    Private Const ZOOM_IN As Integer = 1
    Private Const ZOOM_OUT As Integer = 0
#End Region
#Region "variables"

    ''' <summary>
    ''' Four column headings across the top of the value table: parameter, cursor A, cursor B and
    ''' unit. Their widths and positions set the x position of every column in the rows below.
    ''' </summary>
    Private headerLabel(3) As Label
    ''' <summary>
    ''' Blue strip to the right of the table whose bottom and height computeAxis uses to place the
    ''' plot; footerLabel(0) inside it shows the A-to-B interval.
    ''' </summary>
    Private footerFrame As MyFrameBox
    Private footerLabel(2) As Label
    Private infoLabel As Label

    ''' <summary>
    ''' Row under the headings that shows the time at cursor A and cursor B, laid out in the same
    ''' four columns.
    ''' </summary>
    Private timeLable(3) As Label

    ''' <summary>
    ''' One row of controls per channel, indexes 0 to 32, matching myAxis.lines and
    ''' frmGlobal.dataAcqData.y. Each check box's Tag holds its index so myCheck_CheckChanged can
    ''' find its line.
    ''' </summary>
    Private myCheck(32) As CheckBox
    Private unitLabel(32) As Label
    Private c1Label(32) As Label
    Private c2Label(32) As Label

    ''' <summary>
    ''' Slot in frmGlobal.saveWindow for this form's bounds and state; the Activated handler also
    ''' writes this same number to windowWithFocus.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True until the Load handler returns; while it is set, moveForm, the resize and paint
    ''' handlers and the grid and floating-cursor menu handlers do nothing.
    ''' </summary>
    Private setupFlag As Boolean = True

    ''' <summary>
    ''' Holds all plot state: data arrays, cached screen coordinates, the visible window
    ''' indexMin..indexMax, the two cursors and the overview plot's geometry and coordinates.
    ''' </summary>
    Private myAxis As axisType


    ''' <summary>
    ''' Set when a left press lands within 10 pixels of a cursor in the main plot, so MouseMove
    ''' drags that cursor until MouseUp.
    ''' </summary>
    Private mouseDownFlag As Boolean
    ''' <summary>
    ''' Set when a left press misses both cursors; MouseMove then pans relative to panStartIndex,
    ''' the sample index under the press point.
    ''' </summary>
    Private panFlag As Boolean
    Private panStartIndex As Integer

    ''' <summary>
    ''' When set, scaleData maps the main plot's lines onto the shared range yMinMatch..yMaxMatch
    ''' built by computeMatchScale instead of each line's own range.
    ''' </summary>
    Private matchScaleFlag As Boolean

    Private yMaxMatch As Single
    Private yMinMatch As Single

    ''' <summary>
    ''' One-shot request from the Rescale Data menu: the next computeAxis takes each line's range
    ''' from the visible samples only, then clears the flag.
    ''' </summary>
    Private rescaleDataFlag As Boolean

    ''' <summary>
    ''' Column widths and row height of the value table, set by pickFont for the small or large
    ''' font. OFFSET is the sum of the four widths, so the footer and plot begin right of the table.
    ''' </summary>
    Private C0_WIDTH As Integer
    Private UNIT_WIDTH As Integer
    Private C1_WIDTH As Integer
    Private C2_WIDTH As Integer
    Private C_HEIGHT As Integer
    Private OFFSET As Integer


    ''' <summary>
    ''' 1 selects the large layout in pickFont and any other value the small one. It is written back
    ''' to frmGlobal.plotFontSize when the form closes.
    ''' </summary>
    Private fontSize As Byte
    Private myFontSize As Single

    ''' <summary>
    ''' Cleared by SetupWindow and set by the first check box change, so DrawGraph and DrawCursor
    ''' paint nothing until a channel is toggled.
    ''' </summary>
    Private okToDrawAxisFlag As Boolean

#End Region
    ''' <summary>
    ''' Running y offset below row 0, used by updateLabel while moveForm stacks the visible rows.
    ''' </summary>
    Private labelPos As Integer
    ''' <summary>
    ''' Floating value boxes: while a cursor is pressed, cursorLabel holds that cursor's value for
    ''' each enabled line, stacked next to cursorSelectX, cursorSelectY; DrawCursor paints the boxes
    ''' whose Tag is 1.
    ''' </summary>
    Private cursorSelectFlag As Boolean
    Private cursorSelectX As Single
    Private cursorSelectY As Single
    Private cursorSelectIndex As Byte
    Private cursorLabel(32) As Label
    ''' <summary>
    ''' The order matters: pickFont fills the widths and OFFSET that setupFrame uses to size every
    ''' control. myAxis also gets a placeholder line and two cursors, so code that reads lines(0) or
    ''' cursor(0..1) before loadData finds an element there.
    ''' </summary>
    Public Sub New()

        ' 'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        Me.Text = "Plot"
        windowNumber = 50
        Me.DoubleBuffered = True

        BackColor = Color.Black
        ForeColor = Color.White
        DoubleBuffered = True
        MinimizeBox = True
        ' Together with DoubleBuffered, this paints everything in the paint message with no
        ' separate background erase, so the Refresh calls issued on every drag or pan move do not
        ' flicker.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)

        fontSize = frmGlobal.plotFontSize
        pickFont()

        With myAxis
            ReDim .lines(0)
            ReDim .cursor(1)

        End With

        menuMatchScale.Visible = False
        setupFrame()
    End Sub
#Region "Form Actions"
    ''' <summary>
    ''' Records this window's number as the focused window; Deactivate sets it back to 0.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 50
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub
    ''' <summary>
    ''' Saves the font choice, the window state and which channels were checked to frmGlobal, so a
    ''' later SetupWindow and initPlots can restore them.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Dim i As Integer
        frmGlobal.plotFontSize = fontSize

        ' Only a close by the user marks this window closed in saveWindow; closes for other
        ' reasons leave the open entry as it was.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = WindowState

        For i = 0 To UBound(myCheck)
            frmGlobal.lineShowFlag(i) = myCheck(i).Checked
            If frmGlobal.lineShowFlag(i) Then
                Debug.Print("Index " & i & " active")
            End If
        Next

        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so the
        ' same instance and its controls stay available to be shown again.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False

        End If
    End Sub
    ''' <summary>
    ''' Shows the form for a new data set. It restores the saved bounds, clears every check box,
    ''' relabels the rows from dataAcqData, then runs loadData, computeAxis, updateValues, moveForm
    ''' and zoomReset in that order. loadData must come first because the others index the arrays it
    ''' sizes.
    ''' </summary>
    Public Sub SetupWindow(ByVal name As String)
        frmGlobal.saveWindow(windowNumber).open = True
        ' Bounds are applied only while the form is Normal, and before the saved WindowState,
        ' which may then maximize or minimize it.
        If WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.Width = frmGlobal.saveWindow(windowNumber).width
            Me.Height = frmGlobal.saveWindow(windowNumber).height
        End If

        WindowState = frmGlobal.saveWindow(windowNumber).windowState

        Me.Visible = True

        Me.Text = name

        menuGridLines.Checked = frmGlobal.showGridLinesFlag
        menuFloatingCursor.Checked = frmGlobal.showFloatingCursorFlag

        Dim flag As Boolean = False

        Dim i As Integer
        ' Unchecking a box that was checked raises myCheck_CheckChanged, which sets
        ' okToDrawAxisFlag and recomputes against the old data; the flag is cleared again just
        ' below.
        For i = 0 To UBound(myCheck)
            myCheck(i).Checked = False
        Next

        okToDrawAxisFlag = False
        For i = 0 To UBound(myCheck)
            myCheck(i).Text = frmGlobal.dataAcqData.y(i).text
            unitLabel(i).Text = frmGlobal.dataAcqData.y(i).unit
        Next

        loadData()
        computeAxis()
        updateValues()
        moveForm()
        zoomReset()

    End Sub
    ''' <summary>
    ''' Rechecks the channels that frmFormClosing saved as shown. Each change raises
    ''' myCheck_CheckChanged, which indexes myAxis.lines up to 32 and rescales, so loadData must
    ''' already have sized those arrays.
    ''' </summary>
    Public Sub initPlots()
        Dim i As Integer
        For i = 0 To UBound(myCheck)
            myCheck(i).Checked = frmGlobal.lineShowFlag(i)
        Next

    End Sub
    ''' <summary>
    ''' Stores bounds only in Normal state, so a maximized or minimized window does not overwrite
    ''' the last normal bounds. ResizeEnd calls it once a move or resize ends.
    ''' </summary>
    Public Sub SaveFormPosition()
        If WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height


        End If

    End Sub
    ''' <summary>
    ''' setupFlag stays set across setupForm and is cleared only afterwards, enabling moveForm,
    ''' resize handling and painting from then on.
    ''' </summary>
    Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setupFlag = True
        setupForm()
        setupFlag = False
    End Sub


#End Region
#Region "Form Set up subroutines"
    ''' <summary>
    ''' Lays out the value table. The headings sit side by side from x=10 with the time row under
    ''' them and row 0 under that. Every other visible row is stacked below in the fixed order of
    ''' the updateLabel calls, and the footer spans the plot width. Hidden rows take no space, so
    ''' the table closes up over the channels loadData hid.
    ''' </summary>
    Private Sub moveForm()
        Dim rowGap As Single = 2

        If setupFlag Then Return

        headerLabel(0).Location = New Point(10, 0)
        headerLabel(1).Location = New Point(headerLabel(0).Right, 0)
        headerLabel(2).Location = New Point(headerLabel(1).Right, 0)
        headerLabel(3).Location = New Point(headerLabel(2).Right, 0)
        timeLable(0).Location = New Point(headerLabel(0).Left, headerLabel(0).Bottom + rowGap)
        timeLable(1).Location = New Point(headerLabel(1).Left, headerLabel(0).Bottom + rowGap)
        timeLable(2).Location = New Point(headerLabel(2).Left, headerLabel(0).Bottom + rowGap)
        timeLable(3).Location = New Point(headerLabel(3).Left, headerLabel(0).Bottom + rowGap)

        c1Label(0).Location = New Point(headerLabel(1).Left, timeLable(0).Bottom + rowGap)
        c2Label(0).Location = New Point(headerLabel(2).Left, timeLable(0).Bottom + rowGap)
        unitLabel(0).Location = New Point(headerLabel(3).Left, timeLable(0).Bottom + rowGap)
        myCheck(0).Location = New Point(headerLabel(0).Left, timeLable(0).Bottom + rowGap)
        ' infoLabel goes one row below row 0 when row 0 is visible, otherwise at row 0's place.
        ' With the small font c1Label is 17 high, so labelh is 20 and a visible row 0 puts
        ' infoLabel 20 pixels lower.
        Dim labelh As Single
        Dim visibleCount As Integer
        If myCheck(0).Visible Then
            visibleCount = 1
        Else
            visibleCount = 0
        End If

        labelh = c1Label(0).Height + 3
        infoLabel.Location = New Point(myCheck(0).Left, myCheck(0).Top + labelh * visibleCount)
        infoLabel.Text = "right click for more options"
        ' labelPos restarts at 0 so each moveForm call stacks the rows afresh from row 0.
        labelPos = 0

        ' Rows are placed in the order of these calls, not by index, so this list sets the
        ' on-screen order of the channels; channels 20 to 32 are not positioned here.
        updateLabel(15)
        updateLabel(3)
        updateLabel(2)
        updateLabel(1)

        updateLabel(18)
        updateLabel(17)
        updateLabel(16)
        updateLabel(4)
        updateLabel(5)
        updateLabel(6)
        updateLabel(8)
        updateLabel(7)
        updateLabel(9)
        updateLabel(10)
        updateLabel(11)
        updateLabel(12)
        updateLabel(13)
        updateLabel(14)


        updateLabel(19)

        ' The footer starts at OFFSET, right of the table. Its 20-pixel height and its bottom are
        ' what computeAxis uses to size and place the plot.
        footerFrame.Location = New Point(OFFSET, 0)
        footerFrame.Width = ClientSize.Width - OFFSET
        footerFrame.Height = 20

        ' Centres the interval text in the frame; a 600-pixel frame and a 120-pixel label put it
        ' at x = 240.
        footerLabel(0).Location = New Point(((footerFrame.Width - footerLabel(0).Width) / 2), 2)
        footerFrame.BackColor = Color.Blue
        footerLabel(1).Visible = False
        footerLabel(2).Visible = False

    End Sub
    ''' <summary>
    ''' Places one channel row under the previous visible row by advancing labelPos by a row height
    ''' plus 3 pixels. A hidden row leaves labelPos unchanged, so the next visible row moves up into
    ''' its place.
    ''' </summary>
    Private Sub updateLabel(ByVal index As Integer)
        If myCheck(index).Visible Then
            labelPos += c1Label(0).Height + 3
            myCheck(index).Location = New Point(myCheck(0).Left, myCheck(0).Top + labelPos)
            unitLabel(index).Location = New Point(unitLabel(0).Left, myCheck(0).Top + labelPos)
            c1Label(index).Location = New Point(c1Label(0).Left, myCheck(0).Top + labelPos)
            c2Label(index).Location = New Point(c2Label(0).Left, myCheck(0).Top + labelPos)
            ' The row covers infoLabel where they meet, as on Windows; Mono draws the later
            ' infoLabel on top otherwise.
            myCheck(index).BringToFront()
            c1Label(index).BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Creates every label and check box in code and adds it to the form, sized from the widths
    ''' pickFont set. It runs from the constructor before any data is loaded, so it reads only
    ''' channel text and units from dataAcqData and colours from frmGlobal.
    ''' </summary>
    Private Sub setupFrame()
        Dim i As Integer

        For i = 0 To UBound(headerLabel)
            headerLabel(i) = New Label
            Me.Controls.Add(headerLabel(i))
            With headerLabel(i)
                .Height = C_HEIGHT * 2
                .BackColor = Color.Blue
                .TextAlign = ContentAlignment.MiddleCenter
                .Font = New System.Drawing.Font("Arial", myFontSize, FontStyle.Regular)
            End With
        Next

        ' Headings are two rows tall (C_HEIGHT * 2), so the two-line Cursor A and Cursor B titles
        ' fit. Only the parameter column is left-aligned.
        headerLabel(0).TextAlign = ContentAlignment.MiddleLeft
        headerLabel(0).Width = C0_WIDTH
        headerLabel(1).Width = C1_WIDTH
        headerLabel(2).Width = C2_WIDTH
        headerLabel(3).Width = UNIT_WIDTH
        headerLabel(0).Text = "Parameter"
        headerLabel(1).Text = "Cursor" & vbCrLf & "A"
        headerLabel(2).Text = "Cursor" & vbCrLf & "B"
        headerLabel(3).Text = "Unit"

        ' Controls
        For i = 0 To UBound(c1Label)
            ' The Tag holds the row index, which myCheck_CheckChanged reads back. The handler is
            ' attached here, before any data exists, and the loop bound is c1Label's, which has
            ' the same 33 entries as myCheck.
            myCheck(i) = New CheckBox
            With myCheck(i)
                .Padding = New Padding(10, 0, 0, 0)
                .Tag = i
                .Checked = False
                AddHandler .CheckedChanged, AddressOf myCheck_CheckChanged
                .Font = New System.Drawing.Font("Arial", myFontSize, FontStyle.Regular)
            End With
            c1Label(i) = New Label
            c2Label(i) = New Label
            unitLabel(i) = New Label
            Me.Controls.Add(myCheck(i))
            Me.Controls.Add(unitLabel(i))
            Me.Controls.Add(c1Label(i))
            Me.Controls.Add(c2Label(i))

        Next
        ' Second pass sizes and styles the row controls; the value columns take the cursor A and B
        ' colours, so each value sits in its cursor's colour.
        For i = 0 To UBound(myCheck)

            With myCheck(i)
                .Width = C0_WIDTH
                .Height = C_HEIGHT
                .BackColor = Color.Blue
                .TextAlign = ContentAlignment.MiddleLeft
                .Font = New System.Drawing.Font("Arial", myFontSize, FontStyle.Regular)

            End With

            With c1Label(i)
                .Width = C1_WIDTH
                .Height = C_HEIGHT
                .TextAlign = ContentAlignment.MiddleCenter
                .AutoSize = False
                .BackColor = frmGlobal.cursorColor(0)
                .ForeColor = Color.Black
                .Font = New System.Drawing.Font("Arial", myFontSize, FontStyle.Regular)

            End With
            With c2Label(i)
                .Width = C2_WIDTH
                .Height = C_HEIGHT
                .TextAlign = ContentAlignment.MiddleCenter
                .AutoSize = False
                .BackColor = frmGlobal.cursorColor(1)
                .ForeColor = Color.Black
                .Font = New System.Drawing.Font("Arial", myFontSize, FontStyle.Regular)

            End With

            With unitLabel(i)
                .Width = UNIT_WIDTH
                .Height = C_HEIGHT
                .TextAlign = ContentAlignment.MiddleCenter
                .AutoSize = False
                .BackColor = Color.Blue
                .Font = New System.Drawing.Font("Arial", myFontSize, FontStyle.Regular)

            End With

        Next

        For i = 0 To UBound(myCheck)
            myCheck(i).Text = frmGlobal.dataAcqData.y(i).text
            unitLabel(i).Text = frmGlobal.dataAcqData.y(i).unit

        Next
        ' footerFrame is the parent of footerLabel 0 to 2, so their locations are relative to the
        ' frame, not the form.
        footerFrame = New MyFrameBox
        Me.Controls.Add(footerFrame)

        For i = 0 To UBound(footerLabel)
            footerLabel(i) = New Label
            footerFrame.Controls.Add(footerLabel(i))
            With footerLabel(i)
                .AutoSize = True
                .Font = New System.Drawing.Font("Arial", myFontSize, FontStyle.Regular)

            End With
        Next

        infoLabel = New Label
        Me.Controls.Add(infoLabel)
        With infoLabel
            .AutoSize = True
            .Font = New System.Drawing.Font("Arial", myFontSize, FontStyle.Regular)

        End With


        ' Only the shortcut text shown in the menu is set here; the + and - keys themselves are
        ' handled in ProcessCmdKey.
        menuZoomIn.ShortcutKeyDisplayString = " + "
        menuZoomOut.ShortcutKeyDisplayString = " - "

        For i = 0 To UBound(timeLable)
            timeLable(i) = New Label
            Me.Controls.Add(timeLable(i))
            With timeLable(i)
                .AutoSize = False
                .BackColor = Color.Blue
                .ForeColor = Color.White
                .Height = C_HEIGHT

                .Font = New System.Drawing.Font("Arial", myFontSize, FontStyle.Regular)
            End With
        Next

        timeLable(0).Width = C0_WIDTH
        timeLable(1).Width = C1_WIDTH
        timeLable(2).Width = C2_WIDTH
        timeLable(3).Width = UNIT_WIDTH
        timeLable(0).TextAlign = ContentAlignment.MiddleLeft
        timeLable(1).TextAlign = ContentAlignment.MiddleCenter
        timeLable(2).TextAlign = ContentAlignment.MiddleCenter
        timeLable(3).TextAlign = ContentAlignment.MiddleCenter
        ' The time cells take the cursor colours, matching the value columns and the cursor lines
        ' DrawCursor draws.
        timeLable(1).BackColor = frmGlobal.cursorColor(0)
        timeLable(2).BackColor = frmGlobal.cursorColor(1)
        timeLable(1).ForeColor = Color.Black
        timeLable(2).ForeColor = Color.Black
        timeLable(0).Text = "Time"
        timeLable(3).Text = "sec"

        ' Floating boxes start hidden with Tag 0. updateCursorLabels sets Tag 1 on the boxes in
        ' use, and DrawCursor paints those itself from their text, colour and bounds.
        For i = 0 To UBound(cursorLabel)
            cursorLabel(i) = New Label()
            Me.Controls.Add(cursorLabel(i))
            With cursorLabel(i)
                .AutoSize = False
                cursorLabel(i).Text = ""
                .Width = C1_WIDTH
                .Height = 16
                .TextAlign = ContentAlignment.MiddleCenter
                .ForeColor = Color.Black
                .Tag = 0
                .Visible = False
            End With
        Next


    End Sub
#End Region

#Region "Scale and Setup"

    ''' <summary>
    ''' Widens a range that is narrow next to its values, so a nearly flat trace is not stretched
    ''' across the full height. flag1 is the range as a fraction of yMax. flag2 is the range as a
    ''' fraction of yMin, computed only when the line's stored yMin is positive. When both are under
    ''' 0.5 the range grows by four times itself on each side: 99..101 gives range 2 and flags near
    ''' 0.02, so the bounds become 91..109.
    ''' </summary>
    Private Sub fixMaxMin(ByVal index As Integer, ByRef yMin As Single, ByRef yMax As Single)
        Dim range As Single
        ' prevents flat lines
        Dim flag1 As Single = 1 ' If yMax > 0, is ratio of range/yMax
        Dim flag2 As Single = 1 ' If yMin > 0, is ratio of range/yMin
        With myAxis
            With .lines(index)
                range = yMax - yMin
                If yMax > 0 Then
                    flag1 = range / yMax
                End If
                If .yMin > 0 Then
                    flag2 = range / yMin
                End If

                If flag2 < 0.5 And flag1 < 0.5 Then
                    yMax += range * 4
                    yMin -= range * 4
                End If
            End With ' lines
        End With

    End Sub

#Region "ScaleData"
    ''' <summary>
    ''' Turns one line's data into screen coordinates for both plots. It clamps the visible window,
    ''' maps time linearly across the plot width and maps y from the chosen range into the plot
    ''' height (y grows downward, so myTop is the bottom edge). It then maps the whole record for
    ''' the overview. DrawGraph, DrawCursor, findCursorIndex and the mouse code read the results.
    ''' </summary>
    Private Sub scaleData(ByVal index As Integer)
        ' Scales Data and updates screen coordinates.
        'input arguments: 
        'index - which y array is being scaled
        Dim myTop As Single
        Dim myLeft As Single
        Dim areaHeight As Single
        Dim areaWidth As Single
        Dim timeMax As Single
        Dim timeMin As Single
        Dim yMax As Single
        Dim yMin As Single


        With myAxis
            myLeft = .left
            myTop = .top + .height
            areaWidth = .width
            areaHeight = .height

            ' Clamps both ends of the window into the time array, so pans and zooms that overshoot
            ' cannot index past it.
            If .indexMax > UBound(.time) Then .indexMax = UBound(.time)
            If .indexMax < LBound(.time) Then .indexMax = LBound(.time)

            If .indexMin < LBound(.time) Then .indexMin = LBound(.time)
            If .indexMin > UBound(.time) Then
                .indexMin = UBound(.time)
            End If
            ' If indexMin is > then indexMax we reset both values
            If .indexMin >= .indexMax Then
                .indexMin = 0
                .indexMax = UBound(.time)
            End If

            ' Once indexMin is below indexMax, timeMax - timeMin is not zero as long as the times
            ' increase. With times 0..10 s, left 300 and width 500, a sample at t=2 maps to x =
            ' 300 + 500*2/10 = 400.
            .timeMin = .time(.indexMin)
            .timeMax = .time(.indexMax)

            ' Only the visible slice of timeScreenData is rewritten on each call.
            For i As Integer = .indexMin To .indexMax
                .timeScreenData(i) = myLeft + (areaWidth * (.time(i) - .timeMin) / (.timeMax - .timeMin))
            Next

            With .lines(index)
                ' Rescale Data takes the range from the visible samples only, so a quiet stretch
                ' that has been zoomed into fills the height. Otherwise the range spans every
                ' sample.
                If rescaleDataFlag Then
                    .yMin = .yData(myAxis.indexMin)
                    .yMax = .yData(myAxis.indexMin)
                    Debug.Print("in min.max " & .yMin & " " & .yMax)
                    For i As Integer = myAxis.indexMin To myAxis.indexMax
                        If .yData(i) > .yMax Then .yMax = .yData(i)
                        If .yData(i) < .yMin Then .yMin = .yData(i)
                    Next
                Else
                    If matchScaleFlag = False Then
                        .yMin = .yData(0)
                        .yMax = .yData(0)
                        For i As Integer = 1 To UBound(.yData)
                            If .yData(i) > .yMax Then .yMax = .yData(i)
                            If .yData(i) < .yMin Then .yMin = .yData(i)
                        Next
                    Else
                        yMin = yMinMatch
                        yMax = yMaxMatch
                    End If
                End If
                ' Catch error where yMax = yMin
                If .yMin = .yMax Then
                    .yMin -= 1
                    .yMax += 1
                End If
                ' The main plot uses the shared match range when it is set and the line's own
                ' range otherwise; fixMaxMin may then widen either one.
                If matchScaleFlag Then
                    yMin = yMinMatch
                    yMax = yMaxMatch
                Else
                    yMin = .yMin
                    yMax = .yMax
                End If

                Call fixMaxMin(index, yMin, yMax)

                For i As Integer = 0 To UBound(.yData)
                    ' Every sample is mapped, not just the visible ones. With top 60 and height
                    ' 400 (myTop 460) and range 0..100, a value of 25 lands at y = 460 -
                    ' 400*25/100 = 360.
                    .yScreenData(i) = myTop - (areaHeight * (.yData(i) - yMin) / (yMax - yMin))
                Next
            End With
        End With
        'now the full plot
        With myAxis
            ' The overview always covers the whole record, with time measured from 0 rather than
            ' from the first sample up to the last sample.
            myLeft = .fullPlot.left
            myTop = .fullPlot.top + .fullPlot.height
            areaWidth = .fullPlot.width
            areaHeight = .fullPlot.height
            timeMin = 0
            timeMax = .time(UBound(.time))

            ' updates the time base axis
            For i As Integer = 0 To UBound(.time)
                .fullPlot.timeScreen(i) = myLeft + (areaWidth * (.time(i) - timeMin) / (timeMax - timeMin))
            Next

            With .lines(index)
                ' The overview range is always the line's full data range and ignores Rescale
                ' Data. With matchScaleFlag set, yMin and yMax keep the values left by the
                ' main-plot step above.
                If matchScaleFlag = False Then
                    yMin = .yData(0)
                    yMax = .yData(0)
                    For i As Integer = 1 To UBound(.yData)
                        If .yData(i) > yMax Then yMax = .yData(i)
                        If .yData(i) < yMin Then yMin = .yData(i)
                    Next
                    ' Catch error in which yMax = yMin
                    If yMin = yMax Then
                        yMin -= 1
                        yMax += 1
                    End If
                Else
                End If
                Call fixMaxMin(index, yMin, yMax)

                For i As Integer = 0 To UBound(.yData)
                    ' yScreen is indexed by sample and line, so every line's overview trace is
                    ' kept at once.
                    myAxis.fullPlot.yScreen(i, index) = myTop - (areaHeight * (.yData(i) - yMin) / (yMax - yMin))
                Next
            End With
        End With
    End Sub
#End Region
#Region "Compute Axis"
    ''' <summary>
    ''' Recomputes plot geometry from the client size and the font layout, then rescales every
    ''' enabled line. The main plot gets 90% of the height left under the footer and the overview
    ''' the rest, 10 pixels lower. With a client height of 600 and a footer of 20, graphHeight is
    ''' 540, the main plot 486 and the overview 54.
    ''' </summary>
    Private Sub computeAxis()
        Dim graphHeight As Single
        Dim plotHeight1 As Single
        Dim plotHeight2 As Single
        Dim i As Integer

        With myAxis
            .borderColor = Color.White
            .thickness = 0.1
            .left = OFFSET + 10
            ' Leaves one row height between the footer and the plot, which is where DrawCursor
            ' draws the cursor time captions.
            .top = footerFrame.Bottom + C_HEIGHT
            .width = ClientSize.Width - .left - 20
            graphHeight = ClientSize.Height - footerFrame.Height - 40
            plotHeight1 = graphHeight * 0.9
            plotHeight2 = graphHeight - plotHeight1
            .height = plotHeight1

            .fullPlot.top = .top + .height + 10
            .fullPlot.left = .left
            .fullPlot.height = plotHeight2
            .fullPlot.width = .width

            With .grid
                .enable = frmGlobal.showGridLinesFlag
                .xNum = 10
                .yNum = 5
                .foreColor = Color.Gray
                .thickness = 0.1
            End With

            ' The shared range is built from the lines' stored yMin and yMax, which are the values
            ' from the previous scaleData pass, before the lines are rescaled.
            If matchScaleFlag = True Then Call computeMatchScale()


            i = 0
            For n As Integer = 0 To UBound(.lines)
                If .lines(n).enable Then
                    scaleData(n)
                    i += 1
                End If
            Next

            ' Rescale Data applies for one pass only; the next computeAxis goes back to
            ' full-record ranges.
            rescaleDataFlag = False
        End With

    End Sub
    ''' <summary>
    ''' Copies the current acquisition from frmGlobal.dataAcqData into myAxis, replacing any earlier
    ''' data. It sizes every per-sample array to the record length, rounds each channel by its
    ''' format string, turns every line off and places the cursors at a quarter and three quarters
    ''' of the record. It also shows or hides each channel's row by whether the channel is defined,
    ''' which moveForm then uses to stack the rows.
    ''' </summary>
    Public Sub loadData()
        Dim numDataPts As Integer
        Dim digits As Integer

        With myAxis
            '   load time data
            ReDim .lines(32)

            ' numDataPts is the last index, not the count. Every per-sample array gets the same
            ' upper bound, so one index addresses time, data and screen coordinates together.
            numDataPts = UBound(frmGlobal.dataAcqData.time)
            ReDim .time(numDataPts)
            ReDim .timeScreenData(numDataPts)
            ' Set others
            For i As Integer = 0 To UBound(.lines)

                ReDim .lines(i).yData(numDataPts)
                ReDim .lines(i).yScreenData(numDataPts)

            Next

            For i As Integer = 0 To numDataPts

                .time(i) = frmGlobal.dataAcqData.time(i)
            Next

            .timeFormat = "F2"


            ' Load y data
            For i As Integer = 0 To UBound(.lines)
                ' Formats other than F0, F1 and F2 keep the raw value. CInt rounds to nearest with
                ' ties to even, so under F1 a value of 2.36 becomes CInt(23.6) = 24, then 2.4.
                digits = 100 ' no formatting then
                If frmGlobal.dataAcqData.y(i).format = "F0" Then digits = 0
                If frmGlobal.dataAcqData.y(i).format = "F1" Then digits = 1
                If frmGlobal.dataAcqData.y(i).format = "F2" Then digits = 2

                For j As Integer = 0 To numDataPts
                    Select Case digits
                        Case 0
                            .lines(i).yData(j) = CInt(frmGlobal.dataAcqData.y(i).data(j))
                        Case 1
                            .lines(i).yData(j) = CInt(frmGlobal.dataAcqData.y(i).data(j) * 10) / 10
                        Case 2
                            .lines(i).yData(j) = CInt(frmGlobal.dataAcqData.y(i).data(j) * 100) / 100

                        Case Else
                            .lines(i).yData(j) = (frmGlobal.dataAcqData.y(i).data(j))
                    End Select
                Next
                ' defined comes from the channel's enable setting and decides whether its row is
                ' shown. enable starts false for every line, so nothing is plotted until a box is
                ' checked.
                .lines(i).defined = frmGlobal.dataAcqData.y(i).enable
                .lines(i).format = frmGlobal.dataAcqData.y(i).format
                .lines(i).enable = False
                .lines(i).foreColor = frmGlobal.lineColor(i)
                .lines(i).thickness = 1
                .lines(i).rescaleFlag = frmGlobal.lineRescaleFlag(i)
            Next

            With myAxis
                ' With numDataPts 1000, cursor A starts at index 250 and cursor B at 750.
                .cursor(0).index = numDataPts / 4
                .cursor(0).color = frmGlobal.cursorColor(0)
                .cursor(0).thickness = 3
                .cursor(1).index = numDataPts * 3 / 4
                .cursor(1).color = frmGlobal.cursorColor(1)
                .cursor(1).thickness = 3
                For i As Integer = 0 To UBound(.lines)
                    ' An undefined channel gets a disabled, hidden row; a defined one takes its
                    ' line colour as the check box background.
                    myCheck(i).Enabled = .lines(i).defined
                    If myCheck(i).Enabled Then
                        myCheck(i).BackColor = .lines(i).foreColor
                        myCheck(i).ForeColor = Color.Black
                        unitLabel(i).ForeColor = Color.White
                        myCheck(i).Visible = True

                        unitLabel(i).Visible = True
                        c1Label(i).Visible = True
                        c2Label(i).Visible = True

                    Else
                        myCheck(i).Visible = False
                        unitLabel(i).Visible = False
                        c1Label(i).Visible = False
                        c2Label(i).Visible = False
                    End If
                Next
            End With

            With myAxis.fullPlot
                ' The overview arrays are sized last; scaleData fills them for each enabled line.
                ReDim .timeScreen(numDataPts)
                ReDim .yScreen(numDataPts, 32)
            End With
        End With
    End Sub ' loadData()
#End Region
#End Region

#Region "Setup form"
    Private Sub setupForm()

    End Sub
#End Region

#Region "Form Utilitites"

    ''' <summary>
    ''' Maps a pixel x to the last sample whose screen x is at or left of it. It scans the whole
    ''' overview record or only the visible window, and returns 0 when x is left of every sample
    ''' scanned. With main-plot samples at x 400, 410 and 420, a press at 415 returns the sample at
    ''' 410.
    ''' </summary>
    Private Function findCursorIndex(ByVal x As Single, ByVal fullPlotFlag As Boolean) As Integer
        Dim myIndex As Integer = 0

        With myAxis
            If fullPlotFlag = True Then
                For i As Integer = 0 To UBound(.fullPlot.timeScreen)
                    If .fullPlot.timeScreen(i) <= x Then
                        myIndex = i
                    End If
                Next
            Else
                For i As Integer = .indexMin To .indexMax
                    If .timeScreenData(i) <= x Then
                        myIndex = i
                    End If
                Next
            End If
        End With
        Return myIndex
    End Function
#End Region
#Region "Handle Non-Menu Mouse Functions"
#Region "Mouse Actions"
    ''' <summary>
    ''' A left press below the overview's top edge starts a pan of the overview. In the main plot, a
    ''' press within 10 pixels of cursor A (checked first) or cursor B selects that cursor for
    ''' dragging, and anything else starts a pan. Every left press turns on the floating boxes and
    ''' redraws; any other button ends a drag or pan.
    ''' </summary>
    Private Sub frmPlot_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim x1 As Single
        Dim x2 As Single

        Dim fullPlotFlag As Boolean

        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            If e.Y > myAxis.fullPlot.top Then
                fullPlotFlag = True
                myAxis.cursorSelectedIndex = -1
            Else
                x1 = myAxis.timeScreenData(myAxis.cursor(0).index)
                x2 = myAxis.timeScreenData(myAxis.cursor(1).index)
                fullPlotFlag = False
                ' Cursor A wins when both cursors are within reach: cursors at x 400 and 405 with
                ' a press at 403 select A.
                If Math.Abs(x1 - e.X) < 10 Then
                    myAxis.cursorSelectedIndex = 0
                ElseIf Math.Abs(x2 - e.X) < 10 Then
                    myAxis.cursorSelectedIndex = 1
                Else
                    myAxis.cursorSelectedIndex = -1
                End If
            End If

            If myAxis.cursorSelectedIndex >= 0 Then     'Cursor Selected
                If fullPlotFlag Then
                Else

                    ' The cursor jumps to the sample at or left of the press point.
                    myAxis.cursor(myAxis.cursorSelectedIndex).timeScreen = e.X
                    myAxis.cursor(myAxis.cursorSelectedIndex).index = findCursorIndex(e.X, False)
                    Debug.Print("E " & e.X & " " & e.Y & " " & myAxis.cursorSelectedIndex)
                    cursorSelectX = e.X

                    cursorSelectY = e.Y
                    cursorSelectIndex = myAxis.cursorSelectedIndex
                End If

                mouseDownFlag = True
            Else

                panFlag = True
                If e.Y > myAxis.fullPlot.top Then
                    ' panStartIndex is taken in the coordinates of the plot that was pressed,
                    ' because pan compares it against findCursorIndex on that same plot.
                    panStartIndex = findCursorIndex(e.X, True)
                Else
                    panStartIndex = findCursorIndex(e.X, False)
                End If
            End If
            cursorSelectFlag = True

            Call updateCursorLabels()

            Refresh()
        Else
            'right mouse button here

            mouseDownFlag = False
            panFlag = False
        End If
    End Sub
    Private Sub frmPlot_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
    End Sub
    ''' <summary>
    ''' While a cursor is held it follows the pointer sample by sample and the floating boxes
    ''' update; while panning, pan shifts the window. Both redraw on every move event.
    ''' </summary>
    Private Sub frmPlot_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If mouseDownFlag Then
            myAxis.cursor(myAxis.cursorSelectedIndex).timeScreen = e.X
            myAxis.cursor(myAxis.cursorSelectedIndex).index = findCursorIndex(e.X, False)
            cursorSelectX = e.X

            cursorSelectIndex = myAxis.cursorSelectedIndex
            Call updateCursorLabels()


            Refresh()
        End If

        If panFlag = True Then
            pan(e.X, e.Y)
        End If
    End Sub
    ''' <summary>
    ''' Shifts the visible window by the number of samples the pointer has moved since
    ''' panStartIndex. In the overview the window moves with the pointer and panStartIndex advances
    ''' with it. In the main plot the window moves against the pointer, so the data follows the
    ''' drag, and a shift that would pass either end of the record is refused.
    ''' </summary>
    Private Sub pan(ByVal pos As Integer, ByVal vertPos As Integer)
        Dim flag As Boolean
        Dim index As Integer
        Dim deltaIndex As Integer
        If vertPos > myAxis.fullPlot.top Then
            myAxis.cursorSelectedIndex = -1
            index = findCursorIndex(pos, True)
            deltaIndex = index - panStartIndex
            flag = True
            If deltaIndex <> 0 Then
                With myAxis
                    ' An overview shift is accepted only if the window stays strictly inside the
                    ' record; with a last index of 1000, indexMin must stay above 0 and indexMax
                    ' below 1000.
                    If .indexMin + deltaIndex > 0 And .indexMax + deltaIndex < UBound(.lines(0).yData) Then
                        .indexMin += deltaIndex
                        .indexMax += deltaIndex
                        panStartIndex += deltaIndex
                    End If
                End With
            End If
        Else
            index = findCursorIndex(pos, False)
            deltaIndex = index - panStartIndex
            flag = True
            If deltaIndex <> 0 Then

                With myAxis
                    ' With a window of 100..300 and the pointer moved 20 samples right, the window
                    ' becomes 80..280, unless indexMin would go below 0 or indexMax past the last
                    ' sample.
                    If (.indexMin - deltaIndex) < 0 Then flag = False
                    If (.indexMax - deltaIndex) > UBound(.time) Then flag = False
                    If flag Then
                        .indexMin -= deltaIndex
                        .indexMax -= deltaIndex
                    End If
                End With

            End If
        End If

        computeAxis()

        Refresh()
    End Sub
    ''' <summary>
    ''' Ends any drag or pan and hides every floating box, clearing its Tag so DrawCursor stops
    ''' painting it.
    ''' </summary>
    Private Sub frmPlot_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        mouseDownFlag = False
        If panFlag Then  ' pan finished
        End If

        panFlag = False

        cursorSelectFlag = False
        For i As Integer = 0 To UBound(cursorLabel)
            cursorLabel(i).Visible = False
            cursorLabel(i).Tag = 0
        Next

    End Sub
    ''' <summary>
    ''' Draws only after Load has finished. DrawGraph draws the axes and traces, then DrawCursor
    ''' draws the cursors on top and refreshes the value table.
    ''' </summary>
    Private Sub frmPlot_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If setupFlag = True Then Exit Sub
        Call DrawGraph(e.Graphics)
        Call DrawCursor(e.Graphics)
    End Sub
#End Region
#Region "Form2 Resize Handlers"
    Private Sub frm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Handles shrinking of window
        If setupFlag = True Then Return
        ' Layout is redone before computeAxis, which reads the footer's new bottom and height.
        Call moveForm()
        Call computeAxis()
        Refresh()

    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        Call SaveFormPosition()
    End Sub
#End Region 'Form 2 Resize Handlers
#End Region 'Mouse Handlers
#Region "Draw Plot"
    ''' <summary>
    ''' Paints the main plot's optional grid, its border and the enabled traces from the cached
    ''' screen coordinates. It then paints the overview traces and a rectangle on the overview
    ''' marking the visible window. Nothing is recomputed here, so computeAxis must have run since
    ''' the last change to data, size or window. The pens are created up front and released in
    ''' Finally, also on the early exits.
    ''' </summary>
    Private Sub DrawGraph(ByVal e As Graphics)

        Dim myDeltaX As Single
        Dim x As Single
        Dim myY1 As Single
        Dim myY2 As Single

        Dim myRect As Rectangle
        Dim myPen As New Pen(myAxis.borderColor, myAxis.thickness)
        Dim myDataPen As New Pen(myAxis.lines(0).foreColor, myAxis.lines(0).thickness)
        Dim myGridPen As New Pen(myAxis.grid.foreColor, myAxis.grid.thickness)
        Dim selectBrush As New SolidBrush(myAxis.lines(0).foreColor)

        Try
        If setupFlag = True Then Exit Sub

        If okToDrawAxisFlag = False Then Exit Sub

        With myAxis
            myRect.X = .left
            myRect.Y = .top - 2
            myRect.Width = .width
            myRect.Height = .height + 4

            If .grid.enable Then
                With .grid
                    ' vertical lines
                    myDeltaX = myAxis.width / .xNum
                    x = myAxis.left
                    myY1 = myAxis.top
                    myY2 = myAxis.top + myAxis.height
                    For myX As Integer = 0 To .xNum
                        e.DrawLine(myGridPen, x, myY1, x, myY2)
                        x += myDeltaX
                    Next
                    ' horizontal lines
                    myY1 = myAxis.top
                    myDeltaX = myAxis.height / .yNum
                    x = myAxis.left
                    myY2 = myAxis.left + myAxis.width  ' temp value
                    For myY As Integer = 0 To .yNum
                        e.DrawLine(myGridPen, x, myY1, myY2, myY1)
                        myY1 += myDeltaX
                    Next
                End With
            End If

            e.DrawRectangle(myPen, myRect)
            For index As Integer = 0 To UBound(.lines)
                'Draw relative line
                If .lines(index).defined = False Then Continue For
                If .lines(index).enable = False Then Continue For

                ' Each line gets a new pen in its own colour and thickness. The previous pen is
                ' disposed first, so one data pen is alive at a time, and Finally disposes the
                ' last one.
                myDataPen.Dispose()
                myDataPen = New Pen(.lines(index).foreColor, .lines(index).thickness)
                With .lines(index)
                    ' Segments join consecutive samples inside indexMin..indexMax, so the main
                    ' plot shows only the visible window.
                    For i As Integer = myAxis.indexMin To myAxis.indexMax - 1

                        e.DrawLine(myDataPen, myAxis.timeScreenData(i), .yScreenData(i), myAxis.timeScreenData(i + 1), .yScreenData(i + 1))
                    Next
                    If (frmGlobal.lineShowLimitsFlag(index)) Then
                        myDataPen.DashStyle = Drawing2D.DashStyle.Dot
                    End If

                End With
            Next
            ' draws fullPlot
            myRect.X = .fullPlot.left
            myRect.Y = .fullPlot.top - 2
            myRect.Width = .fullPlot.width
            myRect.Height = .fullPlot.height + 4

            For i As Integer = 0 To UBound(.lines)
                If .lines(i).defined = False Then Continue For
                If .lines(i).enable = False Then Continue For

                myDataPen.Dispose()
                myDataPen = New Pen(.lines(i).foreColor, .lines(i).thickness)
                With myAxis.fullPlot
                    ' The overview draws every sample of each enabled line, whatever the window.
                    For n As Integer = 0 To UBound(.timeScreen) - 1

                        e.DrawLine(myDataPen, .timeScreen(n), myAxis.fullPlot.yScreen(n, i), .timeScreen(n + 1), myAxis.fullPlot.yScreen(n + 1, i))
                    Next
                End With
            Next

            With myAxis
                ' The window rectangle runs from indexMin to indexMax on the overview's time
                ' scale, so a window over the middle half of the record covers the middle half of
                ' the overview.
                myRect.X = .fullPlot.timeScreen(.indexMin)
                myRect.Y = myAxis.fullPlot.top - 2
                myRect.Width = .fullPlot.timeScreen(.indexMax) - .fullPlot.timeScreen(.indexMin)
                myRect.Height = myAxis.fullPlot.height + 4

                e.DrawRectangle(myPen, myRect)
            End With

        End With
        Finally
            myPen.Dispose()
            myDataPen.Dispose()
            myGridPen.Dispose()
            selectBrush.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Draws cursors A and B as vertical lines in the main plot with a time caption, and in the
    ''' overview. It then paints the floating value boxes when that option is on, and finally
    ''' refreshes the value table through updateValues.
    ''' </summary>
    Private Sub DrawCursor(ByVal e As Graphics)
        'draws the cursor
        Dim myPen1 As New Pen(myAxis.cursor(0).color, myAxis.cursor(0).thickness)
        Dim myPen2 As New Pen(myAxis.cursor(1).color, myAxis.cursor(1).thickness)

        Dim sizef As SizeF
        Dim myString As String

        Try
        If okToDrawAxisFlag = False Then Exit Sub

        With myAxis
            Dim index As Integer

            Dim x As Single
            Dim y1 As Single
            Dim y2 As Single

            ' draws half plot cursors
            ' draws cursor A
            index = .cursor(0).index
            ' A cursor exactly at indexMin or indexMax counts as outside, so neither its main-plot
            ' line nor its caption is drawn.
            If index > .indexMin And index < .indexMax Then
                x = .timeScreenData(index)
                .cursor(0).timeScreen = x
                y1 = myAxis.top
                y2 = myAxis.top + myAxis.height
                e.DrawLine(myPen1, x, y1, x, y2)
                myString = "(A: " & myAxis.time(index).ToString("F2") & ")"
                sizef = e.MeasureString(myString, headerLabel(0).Font)
                ' The caption is centred on the cursor line and drawn just above the plot's top
                ' edge, in the row computeAxis leaves there.
                e.DrawString(myString, headerLabel(0).Font, Brushes.White, x - sizef.Width / 2, y1 - sizef.Height - 2)
            End If
            'draws full plot cursor 

            x = .fullPlot.timeScreen(index)
            .cursor(0).timeScreen = x
            y1 = myAxis.fullPlot.top
            y2 = y1 + .fullPlot.height
            e.DrawLine(myPen1, x, y1, x, y2)


            'cursor B
            index = .cursor(1).index
            If index > .indexMin And index < .indexMax Then
                x = .timeScreenData(index)
                .cursor(1).timeScreen = x
                y1 = myAxis.top
                y2 = myAxis.top + myAxis.height
                e.DrawLine(myPen2, x, y1, x, y2)
                myString = "(B: " & myAxis.time(index).ToString("F2") & ")"
                sizef = e.MeasureString(myString, headerLabel(0).Font)
                e.DrawString(myString, headerLabel(0).Font, Brushes.White, x - sizef.Width / 2, y1 - sizef.Height - 2)
            End If
            ' draws full plot cursor
            x = .fullPlot.timeScreen(index)
            .cursor(1).timeScreen = x
            y1 = myAxis.fullPlot.top
            y2 = y1 + .fullPlot.height
            e.DrawLine(myPen2, x, y1, x, y2)
            Dim xoffset As Single
            ' Floating boxes are painted straight from each label's bounds, text and colour rather
            ' than shown as controls. Only boxes with Tag 1 are painted; with three enabled lines
            ' that is boxes 0 to 2.
            If frmGlobal.showFloatingCursorFlag Then
                For i As Integer = 0 To UBound(cursorLabel)
                    If cursorLabel(i).Tag = 1 Then
                        myString = cursorLabel(i).Text
                        sizef = e.MeasureString(myString, cursorLabel(0).Font)
                        ' Centres the text in its box; a 40-pixel box and 24-pixel text give an
                        ' offset of 8.
                        xoffset = (cursorLabel(0).Width - sizef.Width) / 2
                        Dim cbrush As New SolidBrush(cursorLabel(i).BackColor)
                        e.FillRectangle(cbrush, cursorLabel(i).Left, cursorLabel(i).Top, cursorLabel(i).Width, cursorLabel(i).Height)
                        e.DrawString(cursorLabel(i).Text, cursorLabel(i).Font, Brushes.Black, cursorLabel(i).Left + xoffset, cursorLabel(i).Top)
                        cbrush.Dispose()
                    End If
                Next
            End If


            'updates values to the right of the plot
            Call updateValues()

        End With ' myAxis
        Finally
            myPen1.Dispose()
            myPen2.Dispose()
        End Try
    End Sub

#End Region
#Region "Handle Menu Functions"
#Region "Zoom Actions"
    Private Sub menuZoomIn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuZoomIn.Click
        Call zoomIn()
    End Sub
    ''' <summary>
    ''' Zooms to the span between the cursors plus a tenth of that span on each side, whichever
    ''' cursor is on the left. Cursors at 200 and 700 give deltaIndex 50 and a window of 150..750.
    ''' scaleData clamps a window that runs past either end, and equal cursors give an empty window
    ''' that it turns into the full record.
    ''' </summary>
    Private Sub zoomIn()
        Dim deltaIndex As Integer
        With myAxis
            If .cursor(0).index < .cursor(1).index Then
                deltaIndex = (.cursor(1).index - .cursor(0).index) / 10
                .indexMin = .cursor(0).index - deltaIndex
                .indexMax = .cursor(1).index + deltaIndex
            Else
                deltaIndex = (.cursor(0).index - .cursor(1).index) / 10
                .indexMin = .cursor(1).index - deltaIndex
                .indexMax = .cursor(0).index + deltaIndex

            End If
            Call computeAxis()
            Refresh()
        End With
    End Sub
    Private Sub zoomOut()
        Dim numDataPts As Integer
        Dim deltaPts As Integer
        'widen the view by 1/10th of all data points on each side
        With myAxis
            numDataPts = UBound(.time)

            ' With a last index of 1000, deltaPts is 100, so a window of 150..750 becomes 50..850.
            deltaPts = numDataPts / 10

            .indexMin -= deltaPts
            If .indexMin < 0 Then .indexMin = 0
            .indexMax += deltaPts
            If .indexMax > numDataPts Then _
               .indexMax = numDataPts

            computeAxis()

            Refresh()

        End With
    End Sub
    ''' <summary>
    ''' Shows the whole record; SetupWindow calls it last, so each new data set opens fully zoomed
    ''' out.
    ''' </summary>
    Private Sub zoomReset()
        With myAxis
            .indexMin = 0
            .indexMax = UBound(.time)
            computeAxis()
            Refresh()
        End With
    End Sub
    Private Sub menuZoomOut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuZoomOut.Click
        zoomOut()
    End Sub
#End Region '  zoom
#Region "Update Labels and Values"
    ''' <summary>
    ''' Fills the table from the cursor positions. The time row gets each cursor's time to two
    ''' decimals, each channel gets its value at each cursor in its own format string, and the
    ''' footer gets B minus A, which is negative when B is left of A.
    ''' </summary>
    Private Sub updateValues()
        Dim yPos As Integer
        Dim time1 As Single
        Dim time2 As Single
        With myAxis
            time1 = .time(.cursor(0).index)
            time2 = .time(.cursor(1).index)
            timeLable(1).Text = time1.ToString("F2")
            timeLable(2).Text = time2.ToString("F2")
            For i As Integer = 0 To UBound(myAxis.lines)
                yPos = .cursor(0).index
                ' The value shown is the rounded yData from loadData, not the raw acquisition
                ' value.
                c1Label(i).Text = myAxis.lines(i).yData(yPos).ToString(myAxis.lines(i).format)
                yPos = .cursor(1).index
                c2Label(i).Text = myAxis.lines(i).yData(yPos).ToString(myAxis.lines(i).format)
            Next
            footerLabel(0).Text = "Interval " & (time2 - time1).ToString(.timeFormat) & " (sec)"

        End With
        Me.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Builds the floating boxes for the held cursor. Enabled lines fill cursorLabel from 0 upward
    ''' with that line's A or B value, its colour and Tag 1, and the remaining boxes get Tag 0. Box
    ''' j therefore belongs to the j-th enabled line, not to channel j, and all boxes are cleared
    ''' when no cursor is held.
    ''' </summary>
    Private Sub updateCursorLabels()
        Dim i As Integer
        Dim j As Integer
        If cursorSelectFlag = True Then
            j = 0
            For i = 0 To UBound(myAxis.lines)
                If myAxis.lines(i).enable = True Then
                    If cursorSelectIndex = 0 Then
                        cursorLabel(j).Text = c1Label(i).Text
                        cursorLabel(j).BackColor = myAxis.lines(i).foreColor
                    Else
                        cursorLabel(j).Text = c2Label(i).Text
                        cursorLabel(j).BackColor = myAxis.lines(i).foreColor
                    End If
                    cursorLabel(j).Tag = 1
                    j += 1
                End If
            Next
            For i = j To UBound(cursorLabel)
                cursorLabel(i).Visible = False
                cursorLabel(i).Tag = 0
            Next
        Else ' if cursor not selected
            For i = 0 To UBound(cursorLabel)
                cursorLabel(i).Visible = False
                cursorLabel(i).Text = ""
                cursorLabel(i).Tag = 0
            Next
        End If
        ' Positions are set even for unused boxes, each one chained below the previous box's
        ' bottom, starting 10 pixels right of the press point.
        cursorLabel(0).Location = New Point(cursorSelectX + 10, cursorSelectY)
        For i = 1 To UBound(cursorLabel)
            cursorLabel(i).Location = New Point(cursorSelectX + 10, cursorLabel(i - 1).Bottom)
        Next i


    End Sub
#End Region
    ''' <summary>
    ''' Showing or hiding a line rescales and redraws. The first change sets okToDrawAxisFlag, which
    ''' lets DrawGraph and DrawCursor paint until SetupWindow clears it again.
    ''' </summary>
    Private Sub myCheck_CheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer = CType(sender.Tag, Integer)
        myAxis.lines(index).enable = myCheck(index).Checked
        okToDrawAxisFlag = True

        computeAxis()
        Refresh()
    End Sub

#Region "Keyboard Actions"
    ''' <summary>
    ''' Runs the zoom routine that matches the code it is given.
    ''' </summary>
    Private Sub zoom(ByVal state As Object)
        Select Case state

            Case ZOOM_IN
                zoomIn()
            Case ZOOM_OUT
                zoomOut()
            Case ZOOM_RESET
                zoomReset()
        End Select

    End Sub

    ''' <summary>
    ''' Handles plot keys before the controls see them: left and right arrows move the selected
    ''' cursor one sample, Tab switches between A and B, + and - zoom, and R resets. The base method
    ''' still runs for every key afterwards.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        Dim arrowFlag As Boolean
        Dim arrowIndex As Integer
        ' Masking with Keys.KeyCode drops Shift, Ctrl and Alt, so Shift+Right moves the cursor
        ' just as Right does.
        Select Case keyData And Keys.KeyCode
            Case Keys.Left
                arrowFlag = True
                arrowIndex = -1
            Case Keys.Right
                arrowFlag = True
                arrowIndex = 1
            Case Keys.OemMinus, Keys.Subtract     'zoom out
                zoom(ZOOM_OUT)
            Case Keys.Oemplus, Keys.Add     'zoom in
                zoom(ZOOM_IN)
            Case Keys.R     ' reset
                zoom(ZOOM_RESET)
            Case Keys.A     'For a
            Case Keys.P  ' P
                zoom(ZOOM_PREVIOUS)

            ' Tab selects A unless A is already selected, in which case it selects B. arrowIndex 0
            ' leaves the cursor in place but still clamps it and repaints.
            Case Keys.Tab    ' Tab
                arrowFlag = True
                If myAxis.cursorSelectedIndex = 0 Then
                    myAxis.cursorSelectedIndex = 1
                Else
                    myAxis.cursorSelectedIndex = 0
                End If
                arrowIndex = 0
        End Select

        If arrowFlag = True Then

            With myAxis
                ' After a release, cursorSelectedIndex keeps its last value, so the arrows move
                ' the cursor last grabbed. After a press that missed both cursors it is -1, and
                ' the arrows do nothing until Tab.
                If .cursorSelectedIndex > -1 Then
                    .cursor(.cursorSelectedIndex).index += arrowIndex
                    ' The index is clamped to the record, so Right at the last sample leaves the
                    ' cursor there.
                    If .cursor(.cursorSelectedIndex).index > UBound(.time) Then .cursor(.cursorSelectedIndex).index = UBound(.time)
                    If .cursor(.cursorSelectedIndex).index < LBound(.time) Then .cursor(.cursorSelectedIndex).index = LBound(.time)
                End If

                ' A repaint is enough here: DrawCursor reads the new index, and its call to
                ' updateValues refreshes the table.
                Refresh()

            End With

        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
#End Region
    Private Sub menuZoomReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuZoomReset.Click
        Call zoomReset()
    End Sub

#Region "Advanced Plot Actions"
    Private Sub menuAdvanced_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuAdvanced.Click
        Call advancedSetup()
    End Sub
#Region "Advanced Plot Actions"
    ''' <summary>
    ''' Shows frmAdvanced modally, then reloads line colours, rescale flags and cursor colours from
    ''' frmGlobal so the dialog's changes show, and disposes the dialog.
    ''' </summary>
    Private Sub advancedSetup()
        frmAdvanced.ShowDialog()
        Call updatePlotColors()
        frmAdvanced.Dispose()
    End Sub
#End Region
#End Region

#Region "Match Scale"
    ''' <summary>
    ''' Puts every enabled line on one shared y range, then rescales and redraws.
    ''' </summary>
    Private Sub menuMatchScale_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuMatchScale.Click
        matchScaleFlag = True
        Call computeMatchScale()
        Call computeAxis()
        Refresh()
    End Sub
    ''' <summary>
    ''' Takes the union of the enabled lines' stored ranges, starting from -10000 and 10000; lines
    ''' spanning 0..5 and -2..3 give -2..5. Equal bounds are pushed 1 apart, as in scaleData.
    ''' </summary>
    Private Sub computeMatchScale()
        yMaxMatch = -10000
        yMinMatch = 10000
        With myAxis
            For i As Integer = 0 To UBound(.lines)
                If .lines(i).enable Then
                    If .lines(i).yMax > yMaxMatch Then yMaxMatch = .lines(i).yMax
                    If .lines(i).yMin < yMinMatch Then _
                         yMinMatch = .lines(i).yMin
                End If
            Next

            ' Catch error where yMax = yMin
            If yMaxMatch = yMinMatch Then
                yMaxMatch += 1
                yMinMatch -= 1
            End If
        End With
    End Sub
#End Region 'match scale

#Region "Export Data"
    Private Sub menuExportData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuExportData.Click
        Call exportData()

    End Sub
    ''' <summary>
    ''' Writes the full acquisition from frmGlobal.dataAcqData as CSV, not the rounded or zoomed
    ''' plot data. The header is Time (sec) followed by each channel's text and unit, then each
    ''' sample gets a row with its time to two decimals and each value in its channel's format. A
    ''' channel is included when enabled, or always when superUserFlag is set; header and rows use
    ''' the same test, so the columns line up.
    ''' </summary>
    Private Sub exportData()
        Dim record As String
        Dim dataFile As SaveFileDialog = New SaveFileDialog

        dataFile.InitialDirectory = frmGlobal.dataDirectory
        dataFile.Filter = "csv Files (*.csv)|*.csv|All Files (*.*)|*.*"
        dataFile.AddExtension = True

        If (dataFile.ShowDialog(Me) = DialogResult.OK) Then

            Dim filePath As String = dataFile.FileName
            ' The chosen folder becomes the next default, stored with a trailing backslash.
            frmGlobal.dataDirectory = System.IO.Path.GetDirectoryName(filePath) & "\"

            Dim sw As StreamWriter = New StreamWriter(filePath)
            Using sw
                record = "Time (sec)"
                With frmGlobal.dataAcqData
                    For j As Integer = 0 To UBound(.y)
                        With .y(j)
                            If .enable = True Or frmGlobal.superUserFlag = True Then
                                record &= "," & .text & " " & .unit
                            End If
                        End With
                    Next
                    sw.WriteLine(record)

                    ' The row count follows channel 0's data length, and time is read at the same
                    ' index.
                    For i As Integer = 0 To UBound(.y(0).data)

                        record = .time(i).ToString("F2")
                        For j As Integer = 0 To UBound(.y)
                            With .y(j)
                                If .enable = True Or frmGlobal.superUserFlag = True Then
                                    record &= "," & .data(i).ToString(.format)
                                End If
                            End With
                        Next
                        sw.WriteLine(record)

                    Next
                End With
            End Using

            sw.Close()

        End If
    End Sub


#End Region  ' export data


#Region "Grid Lines"
    ''' <summary>
    ''' Toggles only the global flag and the menu check; the change shows on the next repaint, such
    ''' as a cursor press.
    ''' </summary>
    Private Sub menuFloatingCursor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuFloatingCursor.Click
        If setupFlag = True Then Exit Sub
        frmGlobal.showFloatingCursorFlag = Not frmGlobal.showFloatingCursorFlag

        menuFloatingCursor.Checked = frmGlobal.showFloatingCursorFlag
    End Sub

    ''' <summary>
    ''' computeAxis must run because it is where the grid setting is copied into myAxis.
    ''' </summary>
    Private Sub menuGridLines_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGridLines.Click
        If setupFlag = True Then Exit Sub
        frmGlobal.showGridLinesFlag = Not frmGlobal.showGridLinesFlag

        menuGridLines.Checked = frmGlobal.showGridLinesFlag

        computeAxis()
        Refresh()
    End Sub
#End Region

#Region "Cursor and RescaleData"
    ''' <summary>
    ''' Moves both cursors inside the current window, a tenth of its width in from each end: a
    ''' window of 100..600 gives shift 50, cursor A at 150 and B at 550.
    ''' </summary>
    Private Sub menuCursorReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuCursorReset.Click
        Dim shift As Integer
        With myAxis
            shift = (.indexMax - .indexMin) / 10
            .cursor(0).index = .indexMin + shift
            .cursor(1).index = .indexMax - shift
        End With


        computeAxis()

        Refresh()

    End Sub
    ''' <summary>
    ''' Sets the one-shot flag that computeAxis consumes, so the y ranges fit the visible samples.
    ''' </summary>
    Private Sub menuReScaleData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuReScaleData.Click
        rescaleDataFlag = True

        computeAxis()

        Refresh()

    End Sub

#End Region

#Region "Reset Plot Colors"
    ''' <summary>
    ''' Restores the default colours in frmGlobal, then pulls them into the plot.
    ''' </summary>
    Private Sub menuResetColors_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuResetColors.Click
        frmGlobal.resetPlotColors()
        Call updatePlotColors()
    End Sub
    ''' <summary>
    ''' Copies each line's colour and rescale flag, and both cursor colours, from frmGlobal into
    ''' myAxis and the row and time controls, then recomputes and repaints.
    ''' </summary>
    Private Sub updatePlotColors()
        With myAxis
            For i As Integer = 0 To UBound(.lines)
                .lines(i).foreColor = frmGlobal.lineColor(i)
                .lines(i).rescaleFlag = frmGlobal.lineRescaleFlag(i)
                myCheck(i).BackColor = frmGlobal.lineColor(i)
            Next
            .cursor(0).color = frmGlobal.cursorColor(0)
            .cursor(1).color = frmGlobal.cursorColor(1)
            timeLable(1).BackColor = frmGlobal.cursorColor(0)
            timeLable(2).BackColor = frmGlobal.cursorColor(1)

            computeAxis()
            Me.Refresh()
        End With
    End Sub
#End Region
#Region "Font Size"
#Region "Small Font Size"
    ''' <summary>
    ''' Switching the font size redoes the layout in order: pickFont sets the sizes, updateFonts
    ''' applies them, moveForm repositions the table and computeAxis resizes the plot for the new
    ''' OFFSET.
    ''' </summary>
    Private Sub menuFontSmall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFontSmall.Click
        menuFontLarge.Checked = False
        menuFontSmall.Checked = True
        fontSize = 0
        pickFont()
        updateFonts()
        moveForm()
        Call computeAxis()
        Me.Refresh()
    End Sub
#End Region
#Region "Large Label Size"
    ''' <summary>
    ''' Same sequence as the small-font handler, with fontSize 1.
    ''' </summary>
    Private Sub menuFontLarge_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuFontLarge.Click

        menuFontLarge.Checked = True
        menuFontSmall.Checked = False
        fontSize = 1

        pickFont()
        updateFonts()
        moveForm()
        computeAxis()
        Refresh()
    End Sub
#End Region

#End Region
    ''' <summary>
    ''' Sets the font size, column widths, row height and OFFSET for the chosen size and syncs the
    ''' two menu checks. The small layout gives OFFSET 110+45+40+40 = 235 and the large one
    ''' 140+56+50+50 = 296, which is where the footer and plot begin.
    ''' </summary>
    Private Sub pickFont()
        Debug.Print("PickFont")
        If fontSize <> 1 Then
            ' small
            myFontSize = frmGlobal.fontSize8
            C0_WIDTH = 110
            UNIT_WIDTH = 45
            C1_WIDTH = 40
            C2_WIDTH = 40
            C_HEIGHT = 17
            OFFSET = C0_WIDTH + UNIT_WIDTH + C1_WIDTH + C2_WIDTH
            menuFontLarge.Checked = False
            menuFontSmall.Checked = True
        Else
            'large font
            myFontSize = frmGlobal.fontSize10
            C0_WIDTH = 140
            UNIT_WIDTH = 56
            C1_WIDTH = 50
            C2_WIDTH = 50
            C_HEIGHT = 21

            OFFSET = C0_WIDTH + UNIT_WIDTH + C1_WIDTH + C2_WIDTH
            menuFontLarge.Checked = True
            menuFontSmall.Checked = False
        End If


    End Sub
    ''' <summary>
    ''' Re-applies the fonts and sizes from pickFont to the controls setupFrame already created,
    ''' without creating new controls.
    ''' </summary>
    Private Sub updateFonts()
        Dim i As Integer
        For i = 0 To UBound(headerLabel)
            With headerLabel(i)
                .Height = C_HEIGHT * 2
                .Font = New System.Drawing.Font("Arial", myFontSize, FontStyle.Regular)
            End With
        Next

        headerLabel(0).Width = C0_WIDTH
        headerLabel(1).Width = C1_WIDTH
        headerLabel(2).Width = C2_WIDTH
        headerLabel(3).Width = UNIT_WIDTH

        For i = 0 To UBound(c1Label)
            With myCheck(i)
                .Font = New System.Drawing.Font("Arial", myFontSize, FontStyle.Regular)
            End With
        Next

        For i = 0 To UBound(myCheck)

            With myCheck(i)
                .Width = C0_WIDTH
                .Height = C_HEIGHT
                .Font = New System.Drawing.Font("Arial", myFontSize, FontStyle.Regular)

            End With

            With c1Label(i)
                .Width = C1_WIDTH
                .Height = C_HEIGHT

                .Font = New System.Drawing.Font("Arial", myFontSize, FontStyle.Regular)

            End With
            With c2Label(i)
                .Width = C2_WIDTH
                .Height = C_HEIGHT
                .Font = New System.Drawing.Font("Arial", myFontSize, FontStyle.Regular)

            End With

            With unitLabel(i)
                .Width = UNIT_WIDTH
                .Height = C_HEIGHT
                .Font = New System.Drawing.Font("Arial", myFontSize, FontStyle.Regular)

            End With

        Next
        For i = 0 To UBound(footerLabel)
            With footerLabel(i)
                .Font = New System.Drawing.Font("Arial", myFontSize, FontStyle.Regular)

            End With
        Next

        With infoLabel
            .Font = New System.Drawing.Font("Arial", myFontSize, FontStyle.Regular)

        End With

        For i = 0 To UBound(timeLable)
            With timeLable(i)
                .Height = C_HEIGHT

                .Font = New System.Drawing.Font("Arial", myFontSize, FontStyle.Regular)
            End With
        Next

        timeLable(0).Width = C0_WIDTH
        timeLable(1).Width = C1_WIDTH
        timeLable(2).Width = C2_WIDTH
        timeLable(3).Width = UNIT_WIDTH

    End Sub
#End Region  ' Menu options
End Class
