' Handles data logging between the engine controller and the PC. The form lets the user pick the
' start condition, start or stop logging by hand, set how downloaded runs are named, and browse
' both the runs held on the controller and the .peLog files in dataDirectory. getDirectory reads
' the controller directory, sortDirectory compacts it and rotates it so the current run comes
' first, and createDirectory lists each run with a duration derived from its page span. getTheFile
' downloads a run page by page: writeBinaryFileData splits each page into 64-byte chunks and
' decodeData writes them, with a file header written once with zero counts and again with the
' final count. readPlotDataFromBinaryFile reads such a file back, decodeHeader sets up the traces
' and loadPlotData scales each record for frmPlot, while setupFlag holds off layout and change
' handlers until loadData has filled the controls.
Imports fenvoTec.frmGlobal
Imports System.IO


Public Class frmDataAcqSetup


    ''' <summary>
    ''' Written as the two version bytes after the 32-byte ID block; readPlotDataFromBinaryFile
    ''' refuses any file whose bytes differ from these.
    ''' </summary>
    Const PE_LOG_FILE_VERSION_MAJOR As int32 = 1
    Const PE_LOG_FILE_VERSION_MINOR As Int32 = 0
    ''' <summary>
    ''' The first 12 bytes of every .peLog file; writeBinaryFileHeader copies them in and the reader
    ''' compares them byte for byte.
    ''' </summary>
    Dim peLogFileArray() As Byte = {Asc("p"), Asc("e"), Asc("L"), Asc("o"), Asc("g"), Asc(" "), _
                                    Asc("F"), Asc("i"), Asc("l"), Asc("e"), Asc(" "), Asc("V")} '12 characters'

    Const BINARY_FILE_INFO = "peData File v1.0:,"

    ''' <summary>
    ''' Highest page number. Runs and downloads wrap past it, so a run from page 32000 to 500 counts
    ''' as 32767 - 32000 + 500 = 1267 pages.
    ''' </summary>
    Const DATA_ACQ_MAX_PAGE As Integer = 32767


    Const ONLINE_WIDTH As Integer = 895
    Const OFFLINE_WIDTH As Integer = 895

    Dim POINTS_PER_SAMPLE = 32
    ''' <summary>
    ''' getDirectory divides these two values to get seconds per page: 4 / 50 = 0.08.
    ''' </summary>
    Dim SAMPLES_PER_PAGE = 4.0
    Dim SAMPLE_RATE = 50.0


    ''' <summary>
    ''' Compacted run directory filled by sortDirectory. Slot i matches row i of ecuDirList, and
    ''' getFile and getSelectedFileFromEcu rely on that when they index these arrays by list row.
    ''' </summary>
    Dim startPage(128) As Single
    Dim endPage(128) As Single
    ''' <summary>
    ''' Duration of each run in seconds, computed by getDirectory from the page span.
    ''' </summary>
    Dim maxTimeArray(128) As Single
    ''' <summary>
    ''' Run number per slot, one more than the run's position in the controller directory; 0 marks
    ''' an empty slot, which createDirectory skips.
    ''' </summary>
    Dim fileIndex(128) As Byte

    ''' <summary>
    ''' Reversed copies used only while sortDirectory rotates the list.
    ''' </summary>
    Dim startPageSort(128) As Uint16
    Dim endPageSort(128) As Uint16
    Dim maxTimeArraySort(128) As Single
    Dim fileIndexSort(128) As Byte

    Dim windowNumber As Integer

    ''' <summary>
    ''' TRUE from construction until loadData finishes. While it is set, moveForm, the resize
    ''' handler, the start combo, the start button and the check box and lost-focus handlers return
    ''' at once, so events raised while controls are built or filled change no settings.
    ''' </summary>
    Dim setupFlag As Boolean = TRUE

    Dim myFrame(2) As MyFrameBox

    Dim myButton(5) As Button

    Dim startFrame As MyFrameBox
    Dim startCombo As MyComboBox
    Dim startButton As Button

    Dim statusFrame As MyFrameBox
    Dim statusLabel As Label

    ''' <summary>
    ''' Indices into myButton, also stored in each button's Tag and matched in myButtonClick;
    ''' setupForm puts 4 and 5 in the PC frame and the rest in the controller frame.
    ''' </summary>
    Dim BUTTON_INDEX_ECU_VIEW_LAST = 0
    Dim BUTTON_INDEX_ECU_VIEW = 1
    Dim BUTTON_INDEX_ECU_GET_SELECTED = 2
    Dim BUTTON_INDEX_ERASE = 3
    Dim BUTTON_INDEX_VIEW = 4
    Dim BUTTON_INDEX_ERASE_FILE = 5

    Dim timePerPage As Single
    Dim totalStorageMinutes As Single
    Dim cancelFlag As Boolean

    Dim myFileLengthInSec As Single
    Dim directoryForCsv As String

    Dim fileNameSave As String


    Dim myFileIndex As Int16
    Dim initTimeFlag As Boolean
    ''' <summary>
    ''' Set by decodeData when a chunk starts with eight zero bytes.
    ''' </summary>
    Dim timeForNextFileFlag As Boolean
    Dim dataAcquisitionSfmDevice As Byte = 0

    ''' <summary>
    ''' Set by decodeData on an all-zero chunk, TRUE unless the download began at page 0.
    ''' </summary>
    Dim myValidDataFlag As Boolean
    ''' <summary>
    ''' Start page of the current download, set in getTheFile and read by decodeData.
    ''' </summary>
    Dim myCurrentPage As Int32
    Dim headerData As Byte

    Dim ecuDirList As ListView
    Dim pcDirList As ListView
    Dim pcDirLocation As String

    Dim headerFlags(255) As Int16

    Dim infoText As TextBox
    Dim infoTextCounter As Integer = 0


    Dim storageLabel As Label

    ''' <summary>
    ''' Set to 1 while the controller reports logging; updateForm uses it to re-read the directory
    ''' once when logging stops.
    ''' </summary>
    Dim stateFlag As Byte

    Dim currentDirectoryFrame As MyFrameBox
    Dim currentDirectoryLabel As Label
    Dim currentDirectoryButton As Button

    ''' <summary>
    ''' Run count last returned by getDirectory; updateForm keeps the controller buttons disabled
    ''' while it is 0.
    ''' </summary>
    Dim currentNumberOfFiles As Integer


    ''' <summary>
    ''' Indices into fileNameCheck, which is also the order buildFileName appends the parts in.
    ''' </summary>
    Const FILE_NAME_NUMBER As Integer = 0
    Const FILE_NAME_TIME As Integer = 1
    Const FILE_NAME_DATE As Integer = 2
    Const FILE_NAME_LENGTH As Integer = 3

    Dim fileNameCheck(3) As CheckBox
    Dim fileNameText As TextBox
    Dim fileNameLabel(1) As Label


    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Font = New Font("Arial", fontSize8, FontStyle.Regular)

        Text = "Data Log"
        ' Index of this form's slot in saveWindow, and the value written to windowWithFocus when
        ' the form is activated.
        windowNumber = 21
        ' Add any initialization after the InitializeComponent() call.
        DoubleBuffered = True
        directoryForCsv = ""
        dataAcquisitionSfmDevice = 0
        infoTextCounter = 0

        ' setupFlag is still TRUE here, so resize events raised while setupForm adds controls do
        ' not reach moveForm.
        setupForm()
    End Sub

    Private Sub frmActivated(sender As Object, e As System.EventArgs) Handles MyBase.Activated
        windowWithFocus = 21
    End Sub


    Private Sub frmDeactivate(sender As Object, e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub


    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only a user close marks the window closed in saveWindow, but the window state is stored
        ' whatever the reason for closing.
        If e.CloseReason = CloseReason.UserClosing Then saveWindow(windowNumber).open = FALSE
        saveWindow(windowNumber).windowState = WindowState

        ' With overrideDisposeFlag set, closing only hides the form, so its controls and lists
        ' survive until the next SetupWindow call.
        If overrideDisposeFlag = TRUE Then
            e.Cancel = TRUE
            Visible = FALSE
        End If

    End Sub

    ''' <summary>
    ''' Shows the form at its saved position and state, reloads settings, lays out the controls,
    ''' enables the controller side only when online and refreshes both run lists. loadData must run
    ''' before moveForm because loadData clears the setupFlag that moveForm checks.
    ''' </summary>
    Sub SetupWindow()
        saveWindow(windowNumber).open = TRUE
        If WindowState = FormWindowState.Normal Then
            Top = saveWindow(windowNumber).top
            Left = saveWindow(windowNumber).left
            ' Size is applied only in the normal state; the saved state is restored on the next
            ' line.
            ClientSize = New Point(ONLINE_WIDTH, 450)
        End If
        WindowState = saveWindow(windowNumber).windowState
        Visible = TRUE

        loadData()

        moveForm()
        If ecuOnline = FALSE Then
            myFrame(0).Enabled = FALSE
            Width = OFFLINE_WIDTH

            myButton(BUTTON_INDEX_ECU_VIEW_LAST).Enabled = FALSE
            myButton(BUTTON_INDEX_ECU_VIEW).Enabled = FALSE
            myButton(BUTTON_INDEX_ECU_GET_SELECTED).Enabled = FALSE
            myButton(BUTTON_INDEX_ERASE).Enabled = FALSE
        Else
            myFrame(0).Enabled = TRUE
            Width = ONLINE_WIDTH

            myButton(BUTTON_INDEX_ECU_VIEW_LAST).Enabled = TRUE
            myButton(BUTTON_INDEX_ECU_VIEW).Enabled = TRUE
            myButton(BUTTON_INDEX_ERASE).Enabled = TRUE

            ' Get Selected starts disabled even online; updateForm enables it with the other
            ' controller buttons when the controller is idle and runs exist.
            myButton(BUTTON_INDEX_ECU_GET_SELECTED).Enabled = FALSE

        End If

        'set up data aq directory
        fixDirectory(dataDirectory)
        ' The trailing backslash added by fixDirectory matters because every path here is built by
        ' plain concatenation with dataDirectory.
        currentDirectoryLabel.Text = dataDirectory

        ' Reads the controller directory when online and always refreshes the PC list.
        getDirectory()

    End Sub

    Sub SaveFormPosition()
        ' Bounds are stored only in the normal state, so a maximized or minimized size never
        ' becomes the restore size.
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Top
            saveWindow(windowNumber).left = Left
            saveWindow(windowNumber).width = Width
            saveWindow(windowNumber).height = Height
        End If
    End Sub

    ''' <summary>
    ''' Places every control at absolute coordinates chained off the previous control's edges. The
    ''' start and directory frames go on top, the base name row below them, then from left to right
    ''' the PC frame, a column holding the name options and status, and the controller frame.
    ''' Nothing happens until setupFlag is cleared.
    ''' </summary>
    Private Sub moveForm()
        If setupFlag = TRUE Then Exit Sub


        startFrame.Location = New Point(10, 10)
        startFrame.Size = New Point(400, 50)

        startCombo.Location = New Point(10, 20)
        ' The button sits 2 pixels higher than the combo so their text lines up.
        startButton.Location = New Point(startCombo.Right + 10, startCombo.Top - 2)
        storageLabel.Location = New Point(startButton.Right + 10, startButton.Top)

        currentDirectoryFrame.Location = New Point(startFrame.Right + 10, startFrame.Top)
        currentDirectoryFrame.Size = New Point(460, startFrame.Height)
        currentDirectoryButton.Location = New Point(10, 20)
        currentDirectoryLabel.Location = New Point(currentDirectoryButton.Right + 5, currentDirectoryButton.Top + 5)

        fileNameText.Location = New Point(currentDirectoryFrame.Left, startFrame.Bottom + 10)
        fileNameText.Width = 100
        fileNameLabel(0).Location = New Point(fileNameText.Left - fileNameLabel(0).Width - 10, fileNameText.Top + LabelToTextBoxOffset)
        fileNameLabel(1).Location = New Point(fileNameText.Right + 10, fileNameLabel(0).Top)

        'data on pc'
        myFrame(1).Location = New Point(startFrame.Left, fileNameLabel(0).Bottom + 10)
        myFrame(1).Size = New Point(400, 330)

        myButton(BUTTON_INDEX_VIEW).Location = New Point(10, 20)
        myButton(BUTTON_INDEX_ERASE_FILE).Location = New Point(10, myButton(BUTTON_INDEX_VIEW).Bottom + 10)

        pcDirList.Location = New Point(myButton(BUTTON_INDEX_VIEW).Right + 10, 20)
        ' The list takes the frame width minus the button column; myButton(0)'s width serves both
        ' frames because every button is set to 100 wide.
        pcDirList.Size = New Point(myFrame(1).Width - myButton(0).Width - 30, 300)


        ' This uses the same Left that statusFrame is given at the end of this method.
        myFrame(2).Location = New Point(myFrame(1).Right + 10, fileNameLabel(0).Bottom + 10)
        myFrame(2).Width = 130
        myFrame(2).Height = 130


        'data on ecu
        myFrame(0).Location = New Point(myFrame(2).Right + 10, fileNameLabel(0).Bottom + 10)
        myFrame(0).Size = New Point(320, 330)


        myButton(BUTTON_INDEX_ECU_VIEW_LAST).Location = New Point(10, 20)
        myButton(BUTTON_INDEX_ECU_VIEW).Location = New Point(10, myButton(BUTTON_INDEX_ECU_VIEW_LAST).Bottom + 10)
        myButton(BUTTON_INDEX_ECU_GET_SELECTED).Location = New Point(10, myButton(BUTTON_INDEX_ECU_VIEW).Bottom + 10)
        myButton(BUTTON_INDEX_ERASE).Location = New Point(10, myButton(BUTTON_INDEX_ECU_GET_SELECTED).Bottom + 10)

      
        ecuDirList.Location = New Point(myButton(BUTTON_INDEX_ECU_VIEW_LAST).Right + 10, 20)
        ecuDirList.Size = New Point(myFrame(0).Width - myButton(0).Width - 30, 300)

        fileNameCheck(0).Location = New Point(10, 20)

        ' Each check box is placed 10 pixels below the one before it.
        For i = 1 To UBound(fileNameCheck)
            fileNameCheck(i).Location = New Point(fileNameCheck(i - 1).Left, fileNameCheck(i - 1).Bottom + 10)
        Next

        ' The status frame shares the middle column with frame 2 and sits below it.
        statusFrame.Location = New Point(myFrame(1).Right + 10, myFrame(2).Bottom + 10)
        statusFrame.Size = New Point(130, 50)
        statusLabel.Location = New Point(5, 17)
        statusLabel.Size = New Point(120, 25)
        statusLabel.TextAlign = ContentAlignment.MiddleCenter

        ' The debug text filled by updateForm stays hidden.
        infoText.Visible = FALSE

    End Sub

    ''' <summary>
    ''' Refreshes the status and storage labels from realTimeData. The debug text is built first.
    ''' dataAcqEvent then picks the status text and colour and whether the controller buttons may be
    ''' used. Last, the storage lines are derived from page counts.
    ''' </summary>
    Public Sub updateForm()
        Dim myString As String
        Dim labelBackColor As Color
        Dim enableButtonsFlag As Boolean

        myString = ""
        myString = myString & "page         " & realTimeData.dataAcqPage & vbCrLf
        myString = myString & "subSector    " & realTimeData.sfmSubSector & vbCrLf
        myString = myString & "subSubSector " & realTimeData.sfmSubSubSector & vbCrLf
        myString = myString & "WrapFlag     " & realTimeData.dataAcqWrapFlag & vbCrLf
        myString = myString & "FileIndex    " & realTimeData.dataAcqFileIndex & vbCrLf

        infoText.Text = myString

        myString = ""
        labelBackColor = Color.LimeGreen
        enableButtonsFlag = FALSE

        ' CASE WITH DATA_ACQ_EVENT
        Select Case realTimeData.dataAcqEvent
            ' Event 0 shows red, 3 means logging, and 2 (idle) and 6 (off) enable the buttons;
            ' other known codes change only the text, and unknown codes show "Wait".
            Case 0
                myString = "Not Avalible"
                labelBackColor = Color.Red

            Case 3
                stateFlag = 1
                myString = "Logging Data"

            Case 10
                myString = "Format"

            Case 1
                myString = "Init"

            Case 2
                myString = "Not Logging Data"
                labelBackColor = SystemColors.Control
                enableButtonsFlag = TRUE
                ' On the first idle report after logging has been seen, the directory is re-read
                ' once so the new run appears, and stateFlag is cleared so this does not repeat on
                ' every refresh.
                If stateFlag = 1 Then
                    stateFlag = 0
                    getDirectory()
                End If

            Case 4
                myString = "Stop"

            Case 5
                myString = "Error"


            Case 6
                myString = "Off"
                enableButtonsFlag = TRUE


            Case Else
                myString = "Wait"
        End Select

        ' With no runs listed the controller buttons stay disabled even when the controller is
        ' idle.
        If currentNumberOfFiles = 0 Then enableButtonsFlag = FALSE
        myButton(BUTTON_INDEX_ECU_VIEW_LAST).Enabled = enableButtonsFlag
        myButton(BUTTON_INDEX_ECU_VIEW).Enabled = enableButtonsFlag
        myButton(BUTTON_INDEX_ECU_GET_SELECTED).Enabled = enableButtonsFlag
        myButton(BUTTON_INDEX_ERASE).Enabled = enableButtonsFlag

        statusLabel.Text = myString
        statusLabel.BackColor = labelBackColor

        '-----------------------------------Storage Available Calculations

        Dim pointsPerSample As UInt16 = 64
        Dim sampleRate As Single = SAMPLE_RATE
        ' With 64 points per sample, 256 \ 64 = 4 samples per page. That makes timePerPage 4 / 50
        ' = 0.08 s and totalStorageMinutes 0.08 * 32768 / 60, about 43.7, shown as "44".
        Dim dataAcqMaxSaveConst As UInt16 = 256 \ pointsPerSample
        timePerPage = dataAcqMaxSaveConst / sampleRate
        totalStorageMinutes = timePerPage * (DATA_ACQ_MAX_PAGE + 1) / 60
        ' A dataAcquisitionSfmDevice value of 4 multiplies the capacity by 16, so 43.7 becomes
        ' about 699 minutes.
        If dataAcquisitionSfmDevice = 4 Then
            totalStorageMinutes *= 16
        End If

        Dim currentStorage As Single

        ' set up storage available message'
        If ecuOnline Or superUserFlag Then
            myString = "Storage Available " + totalStorageMinutes.ToString("F0") + " min" + vbCrLf

            ' Before a wrap the used time follows from the current page: page 7500 gives 7500 *
            ' 0.08 / 60 = 10.0 min. After a wrap only "Overwriting" is shown.
            If realTimeData.dataAcqWrapFlag = FALSE Then
                currentStorage = realTimeData.dataAcqPage * timePerPage / 60
                myString = myString + "Currently Stored " + currentStorage.ToString("F1") + " min "
            Else
                myString = myString + "Overwriting"
            End If
        Else
            myString = ""
        End If

        ' Event 0 replaces the storage text with "Hardware Error" when online and with nothing
        ' otherwise.
        If realTimeData.dataAcqEvent = 0 Then
            If ecuOnline Then
                myString = "Hardware Error"
            Else
                myString = ""
            End If
        End If


        storageLabel.Text = myString

    End Sub


    ''' <summary>
    ''' Copies the saved settings into the controls with setupFlag raised, so their change handlers
    ''' do not write them back. It then clears setupFlag, which also lets moveForm and the resize
    ''' layout run from then on.
    ''' </summary>
    Public Sub loadData()
        setupFlag = TRUE

        startCombo.SelectedIndex = engineData.dataAcqStartCondition

        'File Name
        fileNameText.Text = dataAcqfileBase

        fileNameCheck(0).Checked = dataAcqFileRunNumFlag
        fileNameCheck(2).Checked = dataAcqFileDateFlag
        fileNameCheck(3).Checked = dataAcqFileSizeFlag
        fileNameCheck(1).Checked = dataAcqFileTimeFlag

        ' Runs while setupFlag is still TRUE; updateExampleFileName has no flag check, so the
        ' example label is set anyway.
        updateExampleFileName()
        setupFlag = FALSE

    End Sub

    ''' <summary>
    ''' Creates every control once and wires up its handlers, but sets no positions; moveForm does
    ''' that later.
    ''' </summary>
    Private Sub setupForm()
        Dim j As Integer

        'frame
        For i = 0 To UBound(myFrame)
            myFrame(i) = New MyFrameBox
            Controls.Add(myFrame(i))
        Next
        myFrame(0).Text = "Runs Stored on the IG2 "
        myFrame(1).Text = "Files Stored on the PC "
        myFrame(2).Text = "File Name Additions"

        'button
        For i = 0 To UBound(myButton)
            myButton(i) = New Button

            ' Buttons 4 and 5 act on PC files and go into frame 1; the rest act on the controller
            ' and go into frame 0.
            Select Case i
                Case BUTTON_INDEX_ERASE_FILE, BUTTON_INDEX_VIEW
                    j = 1
                Case Else
                    j = 0
            End Select

            myFrame(j).Controls.Add(myButton(i))
            With (myButton(i))
                ' The Tag holds the button index that myButtonClick reads back.
                .Tag = i
                .TextAlign = ContentAlignment.MiddleCenter
                .Width = 100
                AddHandler .Click, AddressOf myButtonClick
            End With
        Next

        myButton(BUTTON_INDEX_ECU_VIEW_LAST).Text = "View Last"
        myButton(BUTTON_INDEX_ECU_VIEW).Text = "View Selected"
        myButton(BUTTON_INDEX_ECU_GET_SELECTED).Text = "Get Selected"
        myButton(BUTTON_INDEX_VIEW).Text = "View"
        myButton(BUTTON_INDEX_ERASE).Text = "Erase All"
        myButton(BUTTON_INDEX_ERASE_FILE).Text = "Erase"

        'start Frame 
        startFrame = New MyFrameBox
        Controls.Add(startFrame)
        With startFrame
            .Text = "Start Condition "
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
        End With

        statusFrame = New MyFrameBox
        Controls.Add(statusFrame)
        With statusFrame
            .Text = "Status"
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
        End With

        'start combo box
        startCombo = New MyComboBox
        startFrame.Controls.Add(startCombo)
        With startCombo
            .Items.Clear()
            ' The combo's item order must match the values stored in
            ' engineData.dataAcqStartCondition, because the selected index is used as that value.
            For i = 0 To UBound(dataAcqStartConditionArray)
                .Items.Add(dataAcqStartConditionArray(i))
            Next
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Width = 110
            AddHandler .SelectedIndexChanged, AddressOf startCombo_SelectedIndexChanged
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
        End With

        startButton = New Button
        startFrame.Controls.Add(startButton)
        With startButton
            .AutoSize = TRUE
            .Text = "Manual Start"
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            AddHandler .Click, AddressOf StartButtonClick
        End With

        storageLabel = New Label
        startFrame.Controls.Add(storageLabel)
        With storageLabel
            .AutoSize = TRUE
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
        End With

        Dim ecuDirListColumn0 = New ColumnHeader
        With ecuDirListColumn0
            .Text = "Run Number"
            .Width = 100
            .TextAlign = HorizontalAlignment.Center
        End With
        Dim ecuDirListColumn1 = New ColumnHeader
        With ecuDirListColumn1
            .Text = "Size (sec)"
            .Width = 86
            .TextAlign = HorizontalAlignment.Center
        End With
        Dim ecuDirListColumn2 As ColumnHeader
        Dim myWidth As Integer
        ' For normal users the page columns get zero width, so they exist but cannot be seen.
        If superUserFlag = TRUE Then
            myWidth = 80
        Else
            myWidth = 0
        End If
        ecuDirListColumn2 = New ColumnHeader
        With ecuDirListColumn2
            .Text = "Start Page"
            .Width = myWidth
            .TextAlign = HorizontalAlignment.Center
        End With
        Dim ecuDirListColumn3 As ColumnHeader
        ecuDirListColumn3 = New ColumnHeader
        With ecuDirListColumn3
            .Text = "End Page"
            .Width = myWidth
            .TextAlign = HorizontalAlignment.Center
        End With

        ecuDirList = New ListView
        myFrame(0).Controls.Add(ecuDirList)
        With ecuDirList
            .Items.Clear()
            .View = View.Details
            .GridLines = TRUE
            .FullRowSelect = TRUE
            ' Multi-select lets Get Selected download several runs in one click.
            .MultiSelect = TRUE
            .Columns.Add(ecuDirListColumn0)
            .Columns.Add(ecuDirListColumn1)
            .Columns.Add(ecuDirListColumn2)
            .Columns.Add(ecuDirListColumn3)
        End With

        currentDirectoryFrame = New MyFrameBox
        Controls.Add(currentDirectoryFrame)
        With currentDirectoryFrame
            .Text = "Data Log Directory  "
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
        End With

        currentDirectoryLabel = New Label
        currentDirectoryFrame.Controls.Add(currentDirectoryLabel)
        With currentDirectoryLabel
            .AutoSize = TRUE
            .Text = dataDirectory
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
        End With

        currentDirectoryButton = New Button
        currentDirectoryFrame.Controls.Add(currentDirectoryButton)
        With currentDirectoryButton
            .Text = "Change"
            AddHandler .Click, AddressOf currentDirectoryButton_Click
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .AutoSize = TRUE
        End With

        infoText = New TextBox
        Controls.Add(infoText)
        With infoText
            .Multiline = TRUE
            .Font = New Font("Courier New", 8, FontStyle.Regular)
            ' This Font replaces the one set on the line above.
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
        End With

        statusLabel = New Label
        statusFrame.Controls.Add(statusLabel)
        With statusLabel
            .TextAlign = ContentAlignment.TopCenter
            .Font = New Font("Arial", fontSize10, FontStyle.Regular)
        End With

        'pc stuff'
        pcDirList = New ListView
        myFrame(1).Controls.Add(pcDirList)
        pcDirListSetup()

        ' Each check box's Tag holds its index, and all four share one CheckedChanged handler.
        For i = 0 To UBound(fileNameCheck)
            fileNameCheck(i) = New CheckBox
            myFrame(2).Controls.Add(fileNameCheck(i))
            With fileNameCheck(i)
                .Tag = i
                .AutoSize = TRUE
                AddHandler .CheckedChanged, AddressOf fileNameCheck_CheckedChanged
            End With
        Next

        fileNameText = New TextBox
        Controls.Add(fileNameText)
        With fileNameText
            .Width = 100
            .Text = "Run"

            ' The base name is saved both on every key release and when the box loses focus.
            AddHandler .LostFocus, AddressOf fileNameText_lostFocus
            AddHandler .KeyUp, AddressOf fileNameText_keyUp
        End With

        fileNameCheck(FILE_NAME_NUMBER).Text = "Run Number"
        fileNameCheck(FILE_NAME_DATE).Text = "Current Date"
        fileNameCheck(FILE_NAME_LENGTH).Text = "Run Size (sec)"
        fileNameCheck(FILE_NAME_TIME).Text = "Current Time"

        For i = 0 To UBound(fileNameLabel)
            fileNameLabel(i) = New Label
            Controls.Add(fileNameLabel(i))
            With fileNameLabel(i)
                .AutoSize = TRUE
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            End With
        Next

        fileNameLabel(0).Text = "Base File Name:"


        ' Sets shared logging globals each time the form is built.
        manualStartEnableFlag = TRUE
        dataAcquisitionEvent = 2

    End Sub

    ''' <summary>
    ''' Clears pcDirList, columns included, and adds back the single name column. createOldDirectory
    ''' calls it before every refill, so the column is never doubled.
    ''' </summary>
    Private Sub pcDirListSetup()
        Dim pcDirListColumn0 = New ColumnHeader
        With pcDirListColumn0
            .Text = "File Name (*.peLog)"
            .Width = 300
            .TextAlign = HorizontalAlignment.Center
        End With
        With pcDirList
            .Clear()
            .View = View.Details
            .GridLines = TRUE
            .FullRowSelect = TRUE
            .MultiSelect = TRUE
            .Columns.Add(pcDirListColumn0)
        End With
    End Sub


    Private Sub frm_Resize(sender As Object, e As System.EventArgs) Handles MyBase.Resize
        If setupFlag = TRUE Then Exit Sub
        moveForm()
    End Sub


    Private Sub frm_ResizeEnd(sender As Object, e As System.EventArgs) Handles Me.ResizeEnd
        ' Saved in FRMGlobal
        SaveFormPosition()
    End Sub

    ''' <summary>
    ''' Handles a click on any of the six buttons, chosen by Tag. Each controller download path ends
    ''' with createOldDirectory so a new file appears in the PC list. The erase path re-reads the
    ''' controller directory instead.
    ''' </summary>
    Private Sub myButtonClick(sender As Object, e As EventArgs)
        ' Everything but start button

        Dim buttonTag As Integer = CType(sender, Button).Tag
        Dim answer As myMsgBoxAnswer
        Dim fileName As String
        Dim baseFileName As String
        Dim successFlag As Boolean

        fileName = ""
        baseFileName = ""
        successFlag = FALSE

        Select Case buttonTag
            ' Downloads row 0, the run sortDirectory put first, and opens it in frmPlot only when
            ' the download reported success.
            Case BUTTON_INDEX_ECU_VIEW_LAST
                successFlag = getLastFile(fileName)
                If successFlag = TRUE Then
                    successFlag = getPcFile(fileName)
                End If
                createOldDirectory()

            Case BUTTON_INDEX_ECU_GET_SELECTED
                ' Several selected runs are saved but not plotted.
                If ecuDirList.SelectedItems.Count > 0 Then
                    getSelectedFiles()
                    createOldDirectory()
                Else
                    frmMain.myMsgBox("Please select at least one file.", myMsgBoxType.Ok, FALSE)
                End If

            Case BUTTON_INDEX_ECU_VIEW
                successFlag = getSelectedFileFromEcu(fileName, baseFileName)
                ' The controller directory is read again after the download whether it succeeded
                ' or not.
                ReadDataAcqDirectory()
                If successFlag = TRUE Then
                    successFlag = getPcFile(fileName)
                End If
                createOldDirectory()

            Case BUTTON_INDEX_ERASE
                ' Erasing needs a Yes; the directory is re-read afterwards even when the user says
                ' No.
                answer = frmMain.myMsgBox("Erase All?", myMsgBoxType.YesNo, FALSE)
                If answer = myMsgBoxAnswer.Yes Then
                    If DataAcqErase() Then
                        frmMain.myMsgBox("Data Erased!", myMsgBoxType.Ok, FALSE)
                    Else
                        frmMain.myMsgBox("An Error has occured!", myMsgBoxType.Critical, FALSE)
                    End If
                End If
                getDirectory()

            Case BUTTON_INDEX_ERASE_FILE
                ' The PC list is rebuilt after deletion so removed files disappear.
                deleteSelectedFile()
                createOldDirectory()

            Case BUTTON_INDEX_VIEW
                ' Plots a file already on the PC; the PC list is not rebuilt on this path.
                successFlag = getSelectedFileFromPC(fileName, baseFileName)


        End Select


    End Sub

    ''' <summary>
    ''' Shows frmMsg modally, placed relative to frmMain, this form and the controller frame, and
    ''' returns its answer. On an exception only a debug line is printed and the function returns
    ''' its default value.
    ''' </summary>
    Private Function myMsgBox(myMessage As String, myType As myMsgBoxType) As myMsgBoxAnswer
        Try
            frmMsg.StartPosition = FormStartPosition.Manual
            frmMsg.Top = frmMain.Top + Top + myFrame(0).Top + 120
            frmMsg.Left = frmMain.Left + Left + myFrame(0).Left + 20
            frmMsg.myMessageString = myMessage
            frmMsg.myMessageType = myType
            frmMsg.ShowDialog(Me)
            myMsgBox = frmMsg.myMessageAnswer
            frmMsg.Dispose()
        Catch
            Debug.Print("myMsgbox Error")
        End Try

    End Function

    Private Function decodeFileHeader() As String
        Dim fileHeader As String = ""

        Return fileHeader

    End Function

    ''' <summary>
    ''' Returns the chosen path, or an empty string when the dialog is cancelled or no name is
    ''' given; the dialog does not warn about existing files.
    ''' </summary>
    Private Function getFileName() As String
        SaveFileDialog1.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"
        SaveFileDialog1.DefaultExt = ".csv"
        SaveFileDialog1.OverwritePrompt = FALSE
        SaveFileDialog1.FilterIndex = 1

        If SaveFileDialog1.ShowDialog(Me) = DialogResult.OK Then
            If SaveFileDialog1.FileName <> "" Then
                getFileName = SaveFileDialog1.FileName
            Else
                getFileName = ""
            End If
        Else
            getFileName = ""
        End If
    End Function

    Private Sub startCombo_SelectedIndexChanged(sender As Object, e As System.EventArgs)
        If setupFlag = TRUE Then Exit Sub
        ' The setup block is written only when the index really differs from engineData, so
        ' picking the same entry again sends nothing.
        If engineData.dataAcqStartCondition <> startCombo.SelectedIndex Then
            engineData.dataAcqStartCondition = startCombo.SelectedIndex
            WriteSetupBlock()
        End If
    End Sub


    Private Sub StartButtonClick(sender As Object, e As System.EventArgs)
        If setupFlag = TRUE Then Exit Sub

        ' The flag and button text are toggled before DataAcqStartStop runs, so that call already
        ' sees the new flag.
        If manualStartFlag = TRUE Then
            manualStartFlag = FALSE
            startButton.Text = "Manual Start"
        Else
            manualStartFlag = TRUE
            startButton.Text = "Manual Stop"
        End If
        DataAcqStartStop()
    End Sub

    ''' <summary>
    ''' Counts 2 for the page plus 2 for each set bit across all bytes of dataAcqSaveList: a single
    ''' byte of 5 (bits 0 and 2) gives 2 + 2 + 2 = 6.
    ''' </summary>
    Private Function computeChannels() As Uint16
        Dim bitMask As Byte
        '2 for page 
        computeChannels = 2
        For i = 0 To UBound(engineData.dataAcqSaveList)
            For j = 0 To 7
                bitMask = 2 ^ j
                If (engineData.dataAcqSaveList(i) And bitMask) Then computeChannels += 2
            Next
        Next
    End Function

    ''' <summary>
    ''' Pads to three digits: 7 gives "007", 42 gives "042" and 123 stays "123".
    ''' </summary>
    Private Function fixNumber(data As Integer) As String

        fixNumber = ""
        If data < 10 Then
            fixNumber = "00" + data.ToString("F0")
        Else
            If data < 100 Then
                fixNumber = "0" + data.ToString("F0")
            Else
                fixNumber = data.ToString("F0")
            End If
        End If

    End Function


    ''' <summary>
    ''' Reads the controller's raw directory and file list, compacts and rotates them with
    ''' sortDirectory, derives each run's duration and fills ecuDirList. When offline, or after an
    ''' error message, only the PC list is refreshed and numberOfFiles stays 0. The count from
    ''' sortDirectory is returned and kept in currentNumberOfFiles.
    ''' </summary>
    Function getDirectory() As Integer
        Dim dirStatus As Boolean
        Dim numberOfFiles As Integer
        Dim timeRange As Single
        Dim numberOfSamplesPerPage As Single

        If ecuOnline Then
            dirStatus = ReadDataAcqDirectory()
            If dirStatus Then
                dirStatus = readDataAcqFileList()
                If dirStatus Then
                    numberOfFiles = sortDirectory()
                    If numberOfFiles >= 0 Then
                        numberOfSamplesPerPage = SAMPLES_PER_PAGE / SAMPLE_RATE

                        For i = 0 To numberOfFiles
                            ' A start above the end means the run wrapped past the last page.
                            ' Start 32000 and end 500 give 1267 pages, or 101.36 s. Without a
                            ' wrap, start 100 and end 1350 give 1250 * 0.08 = 100 s.
                            If startPage(i) > endPage(i) Then
                                timeRange = DATA_ACQ_MAX_PAGE - startPage(i) + endPage(i)
                                maxTimeArray(i) = timeRange * numberOfSamplesPerPage
                            Else
                                maxTimeArray(i) = (endPage(i) - startPage(i)) * numberOfSamplesPerPage
                            End If

                        Next

                    End If
                    createDirectory(numberOfFiles)
                Else
                    frmMain.myMsgBox("getDirectory: Error 1", myMsgBoxType.Critical, FALSE)
                End If
            Else
                frmMain.myMsgBox("getDirectory: Error 2", myMsgBoxType.Critical, FALSE)
            End If
        End If
        createOldDirectory()
        currentNumberOfFiles = numberOfFiles
        getDirectory = numberOfFiles
    End Function

    ''' <summary>
    ''' Builds the displayed run order from dataAcqStartPage and dataAcqEndPage. Entries whose start
    ''' equals their end are dropped, and the rest are copied in order with run number i + 1. The
    ''' list is then reversed and rotated so the run matching realTimeData.dataAcqFileIndex comes
    ''' first. Valid runs 1, 2, 3 reverse to 3, 2, 1, and with current run 2 the result is 2, 1, 3;
    ''' if no run matches, the reversed order stays. Returns the number of valid runs.
    ''' </summary>
    Private Function sortDirectory() As Integer
        Dim startPageSortTemp(128) As Uint16
        Dim endPageSortTemp(128) As Uint16
        Dim fileIndexTemp(128) As Byte
        Dim fileIndexSelected As Integer
        Dim fileIndexNum As Integer
        Dim myIndex As Integer

        'compress array
        For i = 0 To UBound(startPage)
            startPage(i) = 0
            endPage(i) = 0
            fileIndex(i) = 0
        Next

        myIndex = 0
        For i = 0 To UBound(dataAcqStartPage)
            If dataAcqStartPage(i) <> dataAcqEndPage(i) Then

                startPage(myIndex) = dataAcqStartPage(i)
                endPage(myIndex) = dataAcqEndPage(i)
                ' Run numbers start at 1, leaving 0 free to mark an empty slot.
                fileIndex(myIndex) = i + 1
                myIndex += 1
            End If
        Next
        fileIndexNum = myIndex


        'get selecetd report index
        If fileIndexNum > 0 Then
            myIndex = fileIndexNum - 1
            For i = 0 To fileIndexNum
                startPageSort(i) = startPage(myIndex)
                endPageSort(i) = endPage(myIndex)
                fileIndexSort(i) = fileIndex(myIndex)
                myIndex -= 1
                ' Stepping below 0 moves to the last slot, which was cleared above.
                If myIndex < 0 Then myIndex = UBound(startPage)
            Next

            For i = 0 To fileIndexNum
                If fileIndexSort(i) = realTimeData.dataAcqFileIndex Then
                    fileIndexSelected = i
                End If
            Next

            'now sort
            myIndex = 0
            ' Copies from the selected position to the end and then the part before it, which
            ' rotates the list.
            For i = fileIndexSelected To fileIndexNum - 1
                startPageSortTemp(myIndex) = startPageSort(i)
                endPageSortTemp(myIndex) = endPageSort(i)
                fileIndexTemp(myIndex) = fileIndexSort(i)
                myIndex += 1
            Next

            For i = 0 To fileIndexSelected - 1
                startPageSortTemp(myIndex) = startPageSort(i)
                endPageSortTemp(myIndex) = endPageSort(i)
                fileIndexTemp(myIndex) = fileIndexSort(i)
                myIndex += 1
            Next

            For i = 0 To fileIndexNum
                startPage(i) = startPageSortTemp(i)
                endPage(i) = endPageSortTemp(i)
                fileIndex(i) = fileIndexTemp(i)
            Next


        End If
        sortDirectory = fileIndexNum
    End Function


    ''' <summary>
    ''' Fills ecuDirList with one row per slot from 0 to numFiles whose run number is not 0, showing
    ''' "Run n", the seconds rounded, and the start and end pages. A negative count shows a single
    ''' "No Files Found" row.
    ''' </summary>
    Private Sub createDirectory(numFiles As Integer)
        Dim items(3) As String
        Dim listTemp As ListViewItem

        If numFiles < 0 Then
            With ecuDirList
                .Items.Clear()
                items(0) = "No Files Found"
                items(1) = ""
                items(2) = ""
                items(3) = ""
                listTemp = New ListViewItem(items)
                .Items.Add(listTemp)
            End With

        Else
            With ecuDirList
                .Items.Clear()
                For i = 0 To numFiles
                    If fileIndex(i) <> 0 Then
                        items(0) = "Run " & fileIndex(i)
                        items(1) = maxTimeArray(i).ToString("F0")
                        items(2) = startPage(i)
                        items(3) = endPage(i)
                        listTemp = New ListViewItem(items)
                        .Items.Add(listTemp)
                    End If
                Next

            End With
        End If

    End Sub

    ''' <summary>
    ''' Downloads the run in list row index to a file in dataDirectory named by buildFileName. If
    ''' that file exists the user is asked first; declining skips the download and the result stays
    ''' FALSE. Exceptions are shown in a message box. Once the name is built, fileName receives the
    ''' full path either way.
    ''' </summary>
    Public Function getFile(ByRef fileName As String, index As Integer)
        Dim answer As myMsgBoxAnswer
        Dim startPageNumber As Uint16
        Dim endPageNumber As Uint16
        Dim myDirectory As String
        Dim myFileName As String
        Dim myFileNumber As Integer
        Dim timeLabel As String
        Dim transfertOk As Boolean

        ' Page bounds come from the slot with the same index as the list row.
        startPageNumber = startPage(index)
        endPageNumber = endPage(index)
        myDirectory = dataDirectory
        'get name
        Try
            answer = myMsgBoxAnswer.Yes
            timeLabel = ecuDirList.Items(index).SubItems(0).Text
            ' The run number comes from the row text: "Run 5" gives Mid from character 4, " 5",
            ' which converts to 5.
            myFileNumber = Mid(timeLabel, 4, timeLabel.Length)
            myFileName = buildFileName(myFileNumber, maxTimeArray(index))
            fileName = dataDirectory + myFileName
            ' Header collection restarts for each download, since decodeData rebuilds the header
            ' from this run's records.
            dataAcquisitionHeaderState = DATA_ACQ_HEADER_STATE_SEARCHING

            If FileExists(fileName) Then
                answer = frmMain.myMsgBox(fileName + " Already exists. " + vbCrLf + "Do you want to replace it?", myMsgBoxType.YesNo, FALSE)
            Else
                Debug.Print("Does Not Exist")
            End If

            'get file '

            If answer = myMsgBoxAnswer.Yes Then
                transfertOk = getTheFile(startPageNumber, endPageNumber, myDirectory, fileName)
            End If
            Debug.Print("FileName " + fileName)
        Catch ex As Exception
            frmMain.myMsgBox(ex.Message, myMsgBoxType.Critical, FALSE)
        End Try

        Return transfertOk

    End Function

    ''' <summary>
    ''' Row 0 is the run sortDirectory rotated to the top, the one matching the controller's current
    ''' file index.
    ''' </summary>
    Public Function getLastFile(ByRef FileName As Object) As Boolean
        Dim fileNameTemp As String
        fileNameTemp = FileName

        getLastFile = getFile(fileNameTemp, 0)
        FileName = fileNameTemp
    End Function

    ''' <summary>
    ''' Downloads each selected row in list order rather than selection order, then clears the
    ''' selection; per-file results are not combined.
    ''' </summary>
    Private Sub getSelectedFiles()
        Dim ecuDirListName As String
        Dim tempFlag As Boolean

        ecuDirListName = ""
        tempFlag = TRUE
        With ecuDirList
            For i = 0 To .Items.Count - 1
                For j = 0 To .SelectedItems.Count - 1
                    If i = .SelectedIndices(j) Then
                        tempFlag = getFile(ecuDirListName, i)

                    End If
                Next
            Next
            .SelectedItems.Clear()
        End With

    End Sub

    ''' <summary>
    ''' Downloads every listed row in turn.
    ''' </summary>
    Private Sub getAllFiles()
        Dim ecuDirListName As String
        Dim tempFlag As Boolean

        ecuDirListName = ""
        tempFlag = TRUE

        For i = 0 To ecuDirList.Items.Count - 1
            tempFlag = getFile(ecuDirListName, i)
        Next

    End Sub


    ''' <summary>
    ''' Downloads exactly one selected run. Its name is the row text plus " MM_dd_yyyy" for today
    ''' plus " (n sec).peLog", so a 100-second "Run 5" ends in " (100 sec).peLog". With no row or
    ''' several rows selected it only shows a message and returns FALSE.
    ''' </summary>
    Private Function getSelectedFileFromEcu(ByRef fileName As String, ByRef baseFileName As String) As Boolean
        Dim timeRange As Single

        cancelFlag = FALSE

        Dim startPageNumber As Uint16
        Dim endPageNumber As Uint16
        Dim myDirectory As String
        Dim myFileNumber As Integer
        Dim dateString As String
        Dim myFileLengthString As String

        dateString = " " + Trim(System.DateTime.Now.ToString("MM_dd_yyyy"))

        getSelectedFileFromEcu = FALSE

        'get name
        With ecuDirList
            Select Case .SelectedItems.Count
                Case 0
                    frmMain.myMsgBox("Please select a run!", myMsgBoxType.Ok, FALSE)

                Case 1
                    ' The selected row index doubles as the slot index into the page arrays.
                    myFileNumber = .SelectedIndices(0)
                    startPageNumber = startPage(myFileNumber)
                    endPageNumber = endPage(myFileNumber)
                    timeRange = maxTimeArray(myFileNumber)
                    myFileLengthString = " (" + timeRange.ToString("F0") + " sec)"

                    myDirectory = dataDirectory
                    baseFileName = .SelectedItems(0).Text
                    fileName = dataDirectory + baseFileName + dateString
                    fileName = fileName + myFileLengthString + ".peLog"

                    dataAcquisitionHeaderState = DATA_ACQ_HEADER_STATE_SEARCHING

                    getSelectedFileFromEcu = getTheFile(startPageNumber, endPageNumber, myDirectory, fileName)
                    .SelectedItems.Clear()

                Case Else
                    frmMain.myMsgBox("Please select a single run!", myMsgBoxType.Ok, FALSE)
            End Select
        End With

    End Function

    ''' <summary>
    ''' Reads a .peLog file into dataAcqData and opens frmPlot on it only when the read succeeds; an
    ''' empty name reads nothing.
    ''' </summary>
    Function getPcFile(fileName As String) As String
        Dim myFileLogFileDataRead As Boolean

        myFileLogFileDataRead = FALSE
        If fileName <> "" Then
            myFileLogFileDataRead = readPlotDataFromBinaryFile(fileName)
        End If
        If myFileLogFileDataRead = TRUE Then
            frmPlot.SetupWindow(fileName)
            frmPlot.initPlots()
        End If
        Return myFileLogFileDataRead
    End Function

    ''' <summary>
    ''' Opens exactly one selected PC file. The row text is the name without its extension, so
    ''' ".peLog" is appended.
    ''' </summary>
    Private Function getSelectedFileFromPC(ByRef fileName As String, ByRef baseFileName As String) As Boolean
        Dim myDirectory As String
        getSelectedFileFromPC = FALSE
        'get name
        With pcDirList
            Select Case .SelectedItems.Count
                Case 0
                    frmMain.myMsgBox("Please Select a Run!", myMsgBoxType.Ok, FALSE)

                Case 1
                    myDirectory = dataDirectory
                    baseFileName = .SelectedItems(0).Text
                    fileName = dataDirectory + baseFileName + ".peLog"
                    getSelectedFileFromPC = getPcFile(fileName)
                    .SelectedItems.Clear()

                Case Else
                    frmMain.myMsgBox("Please Select a single file!", myMsgBoxType.Ok, FALSE)

            End Select
        End With
    End Function

    ''' <summary>
    ''' Deletes each selected .peLog in dataDirectory, named by its row text plus the extension;
    ''' with nothing selected it only shows a message. The caller rebuilds the list afterwards.
    ''' </summary>
    Private Function deleteSelectedFile()
        Dim i As Integer
        Dim fileName As String
        Dim fileNameTemp As String
        Dim myDirectory As String
        deleteSelectedFile = FALSE

        With pcDirList
            Select Case .SelectedItems.Count
                Case 0
                    frmMain.myMsgBox("Please Select a File!", myMsgBoxType.Ok, FALSE)
                    Exit Function

                Case Else

            End Select

            myDirectory = dataDirectory
            For i = 0 To .SelectedItems.Count - 1
                fileName = .SelectedItems(i).Text
                fileNameTemp = dataDirectory + fileName + ".peLog"
                My.Computer.FileSystem.DeleteFile(fileNameTemp)
            Next
            .SelectedItems.Clear()
        End With
    End Function

    ''' <summary>
    ''' Copies controller pages from startPage up to, but not including, endPage into a new .peLog
    ''' file. A placeholder header is written first, then each page is read and split into records.
    ''' The loop stops at endPage, on a read failure, on a write error or when the progress window
    ''' is cancelled, and the header is then rewritten with the final record count. Returns FALSE
    ''' when cancelled.
    ''' </summary>
    Private Function getTheFile(startPage As Uint16, endPage As Uint16, targetDirectory As String, FileName As String) As Boolean
        Dim errorFlag As Boolean
        Dim sampleRate As Single = SAMPLE_RATE
        Dim startPageNumber As Uint16
        Dim fileLengthFlag As Boolean

        dataAcquisitionListCount = 21
        startPageNumber = startPage
        ' For a wrapped run the end is moved past the last page, so start 32700 and end 100 become
        ' end 32867. Since the end is below the start, the sum stays under 65535 and fits in
        ' UInt16.
        If startPage > endPage Then
            endPage += DATA_ACQ_MAX_PAGE

            fileLengthFlag = TRUE
        Else
            fileLengthFlag = TRUE
        End If

        ' Equal start and end mean an empty run, so no file is created.
        If (startPage <> endPage) Then


            If fileLengthFlag Then
                frmProgress.setupWindow(startPage, endPage, FileName)
                frmProgress.Visible = TRUE
                frmProgress.Tag = FALSE
                cancelFlag = FALSE

                'open file to save stuff'
                Dim pageCount As Integer
                Dim wrappedPage As UInt16

                ' FileMode.Create truncates an existing file, which getFile only reaches after the
                ' user has agreed to replace it.
                Dim bw As BinaryWriter = New BinaryWriter(File.Open(FileName, FileMode.Create))
                ' Writes a zero start and count and resets dataAcqData.nMax, which decodeData then
                ' raises for each written record.
                writeBinaryFileHeader(bw, TRUE)

                dataAcquisitionTime = 0
                dataAcquisitionTcnt = 0
                dataAcquisitionTcntOld = 0
                myCurrentPage = startPageNumber

                ' frmMain's timer is held off while pages are read and turned back on after the
                ' loop.
                frmMain.Timer1.Enabled = FALSE
                frmMain.Cursor = Cursors.WaitCursor

                errorFlag = FALSE
                pageCount = 0

                ' DoEvents lets the progress window and a cancel click be handled; it runs again
                ' after every page.
                Application.DoEvents()


                Do While errorFlag = FALSE And cancelFlag = FALSE
                    ' Page numbers at or past the last page map back from 0: page 32767 reads page
                    ' 0 and page 32800 reads page 33.
                    If startPageNumber >= DATA_ACQ_MAX_PAGE Then
                        wrappedPage = startPageNumber - DATA_ACQ_MAX_PAGE

                        fileLengthFlag = ReadDataAcqPage(wrappedPage, LowByteUI(pageCount))
                    Else
                        fileLengthFlag = ReadDataAcqPage(startPageNumber, LowByteUI(pageCount))
                    End If
                    If fileLengthFlag Then
                        errorFlag = writeBinaryFileData(bw)
                        If errorFlag Then errorFlag = TRUE

                        startPageNumber += 1
                        frmProgress.updateValue()


                        ' The end page itself is not read.
                        If startPageNumber = endPage Then errorFlag = TRUE
                        ' A TRUE Tag on frmProgress ends the loop as a cancel.
                        If frmProgress.Tag = TRUE Then
                            errorFlag = TRUE
                            cancelFlag = TRUE
                        End If

                    Else
                        ' A failed page read ends the loop, keeping the pages already written.
                        errorFlag = TRUE
                    End If
                    Application.DoEvents()
                Loop
                ' The writer is closed before the file is reopened for the header pass.
                bw.Close()
                frmMain.Cursor = Cursors.Default

                'update header

                bw = New BinaryWriter(File.Open(FileName, FileMode.Open))
                writeBinaryFileHeader(bw, FALSE)

                bw.Close()
                frmProgress.Visible = FALSE

            End If

            frmMain.Timer1.Enabled = TRUE
            Debug.Print("Append Tune File")
            ' Runs after every non-empty download, a cancelled one included.
            frmMain.SaveDataToFile(FileName, TRUE, FALSE)

        End If

        ' A cancel overrides the result with FALSE.
        If cancelFlag = TRUE Then
            fileLengthFlag = FALSE
            frmMain.myMsgBox("Cancel was pressed!", myMsgBoxType.Ok, FALSE)
        End If

        getTheFile = fileLengthFlag


    End Function


    ''' <summary>
    ''' getTheFile checks this flag between pages and clears it when a download starts.
    ''' </summary>
    Public Sub fileDownLoadCancel()
        cancelFlag = TRUE
    End Sub

    ''' <summary>
    ''' Rebuilds pcDirList from the .peLog files in dataDirectory, newest write time first, each
    ''' shown without its extension.
    ''' </summary>
    Public Sub createOldDirectory()
        Dim line As String
        Dim lowerLine As String
        Dim position As Integer
        Dim pcDirListItem As ListViewItem


        pcDirListSetup()

        Dim fileLists As New DirectoryInfo(dataDirectory)
        Dim arrFiles() As System.IO.FileInfo
        arrFiles = fileLists.GetFiles("*.peLog")

        For Each finfo As FileInfo In (From f As FileInfo In arrFiles Order By f.LastWriteTime).Reverse()
            ' Name, not ToString: Mono's ToString gives the whole path.
            line = finfo.Name
            lowerLine = line.ToLower()


            ' The match is case-insensitive, so ".PELOG" is stripped too. Position 0, a name that
            ' is only the extension, is not listed.
            position = lowerLine.IndexOf(".pelog")

            If position > 0 Then
                line = line.Substring(0, position)
                pcDirListItem = New ListViewItem(line)
                pcDirList.Items.Add(pcDirListItem)
            End If

        Next
    End Sub


    ''' <summary>
    ''' Lets the user pick a new data directory, which gets a trailing backslash before it is stored
    ''' in dataDirectory. The PC list is refreshed even when the dialog is cancelled.
    ''' </summary>
    Private Sub currentDirectoryButton_Click(sender As Object, e As System.EventArgs)
        Dim folderText As String

        'get file name
        FolderBrowserDialog1.SelectedPath = dataDirectory

        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            folderText = FolderBrowserDialog1.SelectedPath
            fixDirectory(folderText)

            currentDirectoryLabel.Text = folderText
            dataDirectory = currentDirectoryLabel.Text
        End If
        createOldDirectory()
    End Sub

    ''' <summary>
    ''' Trims spaces and appends a backslash when one is missing: "C:\Logs " becomes "C:\Logs\", and
    ''' a path already ending in "\" is kept.
    ''' </summary>
    Private Sub fixDirectory(ByRef dirName As String)
        Dim lastChar As String
        'trim
        dirName = Trim(dirName)

        'fix '\' at end
        lastChar = dirName

        ' GetChar is 1-based, so index Length is the last character.
        lastChar = GetChar(dirName, dirName.Length)

        If lastChar <> "\" Then dirName = dirName + "\"


    End Sub

    'Decode File---------------------------------------------------------------

    Public Function readPlotDataFromBinaryFile(fileName As String) As Boolean
        ' Reads a .peLog file in the layout written by writeBinaryFileHeader and decodeData. That
        ' layout is a 32-byte ID block, major and minor version bytes, a UInt16 header length, the
        ' header bytes, two UInt32 values, then fixed-length records. Returns TRUE only when the
        ' ID, the version and the header marker all match, and records are loaded only then. The
        ' reader is closed in Finally whatever the outcome.
        Dim newByte() As Byte
        Dim br As BinaryReader

        Dim myError As Boolean
        Dim MAJOR As Byte
        Dim MINOR As Byte
        Dim tempInfo(31) As Byte

        Dim recordLength As UInt32 = 0
        Dim numberOfRecords As UInt32 = 0
        Dim header(47) As Byte
        Dim headerLength As Uint16

 

        br = New BinaryReader(File.Open(fileName, FileMode.Open))
        Try

        'decode file

        '1)  Header
        recordLength = 0
        numberOfRecords = 0

        tempInfo = br.ReadBytes(32)
        ' dataAcqFileLength is a running count of bytes read, printed in hex once the records are
        ' known.
        dataAcqFileLength = 32
  

        '2)  File Type info in rec0
        myError = TRUE

        ' Any of the first 12 bytes differing from peLogFileArray fails the check, and a message
        ' appears for each differing byte.
        For i = 0 To UBound(peLogFileArray)
            If peLogFileArray(i) <> tempInfo(i) Then
                myError = FALSE
                frmMain.myMsgBox("Invalid peLog File: Type", myMsgBoxType.Critical, FALSE)
            End If
        Next
        If myError = TRUE Then
            MAJOR = br.ReadByte
            MINOR = br.ReadByte
            ' Any version other than 1.0 is refused.
            If MAJOR <> PE_LOG_FILE_VERSION_MAJOR Or MINOR <> PE_LOG_FILE_VERSION_MINOR Then
                myError = FALSE
                frmMain.myMsgBox("Invalid peLog File: version", myMsgBoxType.Critical, FALSE)
            End If
        End If

        dataAcqFileLength += 2
   
        'rec1
        ' 3) File info

        headerLength = br.ReadUInt16()
        ' The header bytes are read even after a failed check, and as many as were read are copied
        ' into dataAcqData.header.
        header = br.ReadBytes(headerLength)
        dataAcqFileLength += headerLength + 1
        For i = 0 To UBound(header)
            dataAcqData.header(i) = header(i)
        Next

        '   5)      Decode
        If myError = TRUE Then myError = decodeHeader()

        ' rec 2)

        If myError = TRUE Then
            'the file length
            recordLength = br.ReadUInt32
            ' The first UInt32 is taken as the record length. The writer stores 64 there, matching
            ' the 64-byte records decodeData writes.
            numberOfRecords = br.ReadUInt32

            newByte = New Byte(recordLength) {}

            ' Arrays are sized before the loop, one point per record.
            setupPlotData(numberOfRecords)

            dataAcqFileLength += (numberOfRecords * recordLength) + 8
            Debug.Print("FileLength " & Hex(dataAcqFileLength))
            For p = 0 To numberOfRecords - 1
                newByte = br.ReadBytes(recordLength)

                loadPlotData(newByte, p)
            Next
        Else
            MsgBox("invalid Header")
        End If

        Finally
            br.Close()
        End Try


        readPlotDataFromBinaryFile = myError
    End Function

    ''' <summary>
    ''' Checks that header bytes 0 and 1 are 170 and 85, then copies fixed header positions into
    ''' dataAcqHeader and sets each trace's name, unit and enable flag. RPM, battery, ignition and
    ''' crank error count are always enabled; the others follow their sensor or enable bytes. When
    ''' the marker is missing it returns FALSE and leaves the traces untouched.
    ''' </summary>
    Private Function decodeHeader() As Boolean
        Dim error1MSg As Boolean = TRUE

        With dataAcqData
            If (.header(0) = 170 And .header(1) = 85) Then

                'Page
                dataAcquisitionFileNumber = .header(2)

                ' Assign Parameters
                ' Parameter List Start-------------------------------------------
                dataAcqHeader.airTempSensorChannel = .header(3)
                dataAcqHeader.waterTempSensorChannel = .header(4)
                dataAcqHeader.mapSensorType = .header(5)
                dataAcqHeader.tpsSensorType = .header(6)
                dataAcqHeader.oilPressureSensorChannel = .header(7)
                dataAcqHeader.fuelPressureSensorChannel = .header(8)
                dataAcqHeader.lambdaSensorChannel = .header(9)
                ' Bytes 10, 14 to 18 and 24 are not copied here.
                dataAcqHeader.oilTemperatureSensorChannel = .header(11)
                dataAcqHeader.ignitionEnableAirTempComp = .header(12)
                dataAcqHeader.ignitionEnableWaterTempComp = .header(13)
                dataAcqHeader.digitalOutputType = .header(19)
                dataAcqHeader.digitalInputType(0) = .header(20)
                dataAcqHeader.digitalInputType(1) = .header(21)
                dataAcqHeader.systemPressureType = .header(22)
                dataAcqHeader.systemTemperatureType = .header(23)
                dataAcqHeader.lambdaDisplayType = .header(25) '1'
                ' The high byte comes first: 5 and 220 give 5 * 256 + 220 = 1500.
                dataAcqHeader.lambdaStochRatio = .header(26) * 256 + .header(27)
                dataAcqHeader.userInputEnable(0) = .header(28)
                dataAcqHeader.userInputEnable(1) = .header(29)
                dataAcqHeader.userInputEnable(2) = .header(30)
                dataAcqHeader.userInputType(0) = .header(31)
                dataAcqHeader.userInputType(1) = .header(32)
                dataAcqHeader.userInputType(2) = .header(33)

                ' All traces start disabled, so a trace from the previously loaded file does not
                ' stay on.
                For i = 0 To UBound(dataAcqData.y)
                    dataAcqData.y(i).enable = FALSE
                Next


                dataAcqData.y(0).text = "RPM"
                dataAcqData.y(0).enable = TRUE

                dataAcqData.y(1).text = "Air Temp"
                ' Temperature type 0 labels values F and any other type C; loadPlotData converts
                ' the values only for type 1.
                If (dataAcqHeader.systemTemperatureType = 0) Then
                    dataAcqData.y(1).unit = "F"
                Else
                    dataAcqData.y(1).unit = "C"
                End If
                If dataAcqHeader.airTempSensorChannel > 0 Then
                    dataAcqData.y(1).enable = TRUE
                End If

                dataAcqData.y(2).text = "Coolant Temp"
                If (dataAcqHeader.systemTemperatureType = 0) Then
                    dataAcqData.y(2).unit = "F"
                Else
                    dataAcqData.y(2).unit = "C"
                End If
                If dataAcqHeader.waterTempSensorChannel > 0 Then
                    dataAcqData.y(2).enable = TRUE
                End If

                dataAcqData.y(3).text = "TPS"
                If (dataAcqHeader.tpsSensorType > 0) Then
                    dataAcqData.y(3).enable = TRUE
                End If

                dataAcqData.y(4).text = "MAP"
                If (dataAcqHeader.mapSensorType > 0) Then
                    dataAcqData.y(4).enable = TRUE
                End If

                ' Pressure type 0 labels values psi and any other type kPa; loadPlotData converts
                ' the values only for type 1.
                If (dataAcqHeader.systemPressureType = 0) Then
                    dataAcqData.y(4).unit = "psi"
                    dataAcqData.y(17).unit = "psi"
                    dataAcqData.y(18).unit = "psi"
                Else
                    dataAcqData.y(4).unit = "kPa"
                    dataAcqData.y(17).unit = "kPa"
                    dataAcqData.y(18).unit = "kPa"
                End If

                dataAcqData.y(17).text = "Oil Pressure"
                If (dataAcqHeader.oilPressureSensorChannel > 0) Then
                    dataAcqData.y(17).enable = TRUE
                End If

                dataAcqData.y(18).text = "Fuel Pressure"
                If (dataAcqHeader.fuelPressureSensorChannel > 0) Then
                    dataAcqData.y(18).enable = TRUE
                End If

                dataAcqData.y(5).text = "Battery"
                dataAcqData.y(5).enable = TRUE

                dataAcqData.y(6).text = "Ignition"
                dataAcqData.y(6).enable = TRUE

                dataAcqData.y(8).text = "Coolant: Comp"
                If (dataAcqHeader.ignitionEnableWaterTempComp > 0) Then
                    dataAcqData.y(8).enable = TRUE
                End If

                dataAcqData.y(7).text = "Air: Comp"
                If (dataAcqHeader.ignitionEnableAirTempComp > 0) Then
                    dataAcqData.y(7).enable = TRUE
                End If


                If (dataAcqHeader.userInputType(0) = 0) Then
                    dataAcqData.y(9).text = "User 1: Comp"
                    dataAcqData.y(9).unit = "deg"
                Else
                    dataAcqData.y(9).text = "User 1: Cut"
                    dataAcqData.y(9).unit = "%"
                End If
                If (dataAcqHeader.userInputEnable(0) > 0) Then
                    dataAcqData.y(9).enable = TRUE
                End If

                If (dataAcqHeader.userInputType(1) = 0) Then
                    dataAcqData.y(10).text = "User 2: Comp"
                    dataAcqData.y(10).unit = "deg"
                Else
                    dataAcqData.y(10).text = "User 2: Cut"
                    dataAcqData.y(10).unit = "%"
                End If
                If (dataAcqHeader.userInputEnable(1) > 0) Then
                    dataAcqData.y(10).enable = TRUE
                End If

                If (dataAcqHeader.userInputType(2) = 0) Then
                    dataAcqData.y(11).text = "User 3: Comp"
                    dataAcqData.y(11).unit = "deg"
                Else
                    dataAcqData.y(11).text = "User 3: Cut"
                    dataAcqData.y(11).unit = "%"
                End If
                If (dataAcqHeader.userInputEnable(2) > 0) Then
                    dataAcqData.y(11).enable = TRUE
                End If

                dataAcqData.y(12).text = "Switch 1"
                If (dataAcqHeader.digitalInputType(0) > 0) Then
                    dataAcqData.y(12).enable = TRUE
                End If
                dataAcqData.y(13).text = "Switch 2"
                If (dataAcqHeader.digitalInputType(1) > 0) Then
                    dataAcqData.y(13).enable = TRUE
                End If

                dataAcqData.y(14).text = "Relay"
                If (dataAcqHeader.digitalOutputType > 0) Then
                    dataAcqData.y(14).enable = TRUE
                    Debug.Print("Relay---------------")
                End If

                dataAcqData.y(15).text = "Lambda"
                If (dataAcqHeader.lambdaSensorChannel > 0) Then
                    dataAcqData.y(15).enable = TRUE
                    ' The unit is blank for display type 0 and AFR otherwise, and is set only when
                    ' the sensor is enabled.
                    If (dataAcqHeader.lambdaDisplayType = 0) Then
                        dataAcqData.y(15).unit = ""
                    Else
                        dataAcqData.y(15).unit = "AFR"
                    End If
                End If

                dataAcqData.y(16).text = "Oil Temp"
                If (dataAcqHeader.oilTemperatureSensorChannel > 0) Then
                    dataAcqData.y(16).enable = TRUE
                End If

                dataAcqData.y(19).text = "Crank Error Count"
                dataAcqData.y(19).enable = TRUE

            Else
                error1MSg = FALSE
            End If
            decodeHeader = error1MSg
        End With
    End Function

    ''' <summary>
    ''' Resizes dataAcqData.time and every trace's data array to numPoints entries, discarding old
    ''' content, so loadPlotData can fill indices 0 to numPoints - 1.
    ''' </summary>
    Private Sub setupPlotData(numPoints As UInt32)
        With dataAcqData
            .nMax = numPoints
            ReDim dataAcqData.time(.nMax - 1)
            Dim i As Integer

            For i = 0 To UBound(dataAcqData.y)
                ReDim dataAcqData.y(i).data(.nMax - 1)
            Next

        End With
    End Sub

    ''' <summary>
    ''' Decodes one 64-byte record into point index. Bytes 0-1 are a 16-bit counter turned into
    ''' elapsed time, the following byte pairs are scaled channel values, byte 26 holds two switch
    ''' bits and byte 27 the relay. Unit conversions follow dataAcqHeader, which decodeHeader set
    ''' from this file.
    ''' </summary>
    Private Sub loadPlotData(x() As Byte, index As UInt32)
        With dataAcqData
            Dim Diff As Integer

            dataAcquisitionTcnt = unSignedIntConversion(x(0), x(1))

            ' The first record starts the clock at 0, and each later one adds the counter
            ' difference from the record before.
            If index = 0 Then
                dataAcquisitionTcntOld = dataAcquisitionTcnt
                dataAcquisitionTime = 0
            Else
                Diff = dataAcquisitionTcnt - dataAcquisitionTcntOld
                dataAcquisitionTcntOld = dataAcquisitionTcnt
                ' On counter wrap, old 65000 and new 500 give -64500, plus 65536 makes 1036 ticks,
                ' which adds 1036 / 750000 to the time.
                If Diff < 0 Then Diff = 65536 + Diff
                dataAcquisitionTime += (Diff / 750000)

            End If
            .time(index) = dataAcquisitionTime

            .y(0).data(index) = SignedIntConversion(x(2), x(3))
            ' Most channels are stored in tenths, so 725 becomes 72.5. Coolant temperature is also
            ' truncated toward zero with Fix, channels 4 and 5 are in hundredths and channel 15 in
            ' thousandths.
            .y(1).data(index) = (SignedIntConversion(x(4), x(5)) / 10)
            .y(2).data(index) = Fix(SignedIntConversion(x(6), x(7)) / 10)
            .y(3).data(index) = SignedIntConversion(x(8), x(9)) / 10
            .y(4).data(index) = SignedIntConversion(x(10), x(11)) / 100
            .y(5).data(index) = SignedIntConversion(x(12), x(13)) / 100
            .y(6).data(index) = SignedIntConversion(x(14), x(15)) / 10
            .y(7).data(index) = SignedIntConversion(x(16), x(17)) / 10
            .y(8).data(index) = SignedIntConversion(x(18), x(19)) / 10
            .y(9).data(index) = SignedIntConversion(x(20), x(21)) / 10
            .y(10).data(index) = SignedIntConversion(x(22), x(23)) / 10
            .y(11).data(index) = SignedIntConversion(x(24), x(25)) / 10

            'switchs'
            .y(12).data(index) = (x(26) And 1)
            .y(13).data(index) = (x(26) \ 2) And 1
            .y(14).data(index) = x(27)

            ' A raw 1470 becomes 1.47.
            .y(15).data(index) = SignedIntConversion(x(28), x(29)) / 1000
            .y(16).data(index) = SignedIntConversion(x(30), x(31)) / 10
            .y(17).data(index) = SignedIntConversion(x(32), x(33)) / 10
            .y(18).data(index) = SignedIntConversion(x(34), x(35)) / 10
            .y(19).data(index) = unSignedIntConversion(x(36), x(37))

            ' Channels 19 to 31 are stored as raw unsigned values without scaling.
            .y(20).data(index) = unSignedIntConversion(x(38), x(39))
            .y(21).data(index) = unSignedIntConversion(x(40), x(41))
            .y(22).data(index) = unSignedIntConversion(x(42), x(43))
            .y(23).data(index) = unSignedIntConversion(x(44), x(45))
            .y(24).data(index) = unSignedIntConversion(x(46), x(47))
            .y(25).data(index) = unSignedIntConversion(x(48), x(49))

            .y(26).data(index) = unSignedIntConversion(x(50), x(51))
            .y(27).data(index) = unSignedIntConversion(x(52), x(53))
            .y(28).data(index) = unSignedIntConversion(x(54), x(55))
            .y(29).data(index) = unSignedIntConversion(x(56), x(57))
            .y(30).data(index) = unSignedIntConversion(x(58), x(59))
            .y(31).data(index) = unSignedIntConversion(x(60), x(61))


            ' Pressures are converted after scaling, and MAP is then shown with one decimal.
            If (dataAcqHeader.systemPressureType = 1) Then
                .y(17).data(index) = psi2kpa(.y(17).data(index))
                .y(18).data(index) = psi2kpa(.y(18).data(index))
                .y(4).data(index) = psi2kpa(.y(4).data(index))
                .y(4).format = "F1"
            End If

            If (dataAcqHeader.systemTemperatureType = 1) Then
                ' A reading of 212 becomes (212 - 32.2) * 5 / 9, about 99.89.
                .y(1).data(index) = (.y(1).data(index) - 32.2) * 5 / 9
                .y(2).data(index) = (.y(2).data(index) - 32.2) * 5 / 9
            End If


        End With
    End Sub

    ''' <summary>
    ''' Splits the page in dataAcquisitionPage into four chunks starting at bytes 0, 64, 128 and
    ''' 192, and passes each to decodeData, which writes the valid ones to bw. errorFlag is not set
    ''' in this method, so the result is FALSE.
    ''' </summary>
    Private Function writeBinaryFileData(bw As BinaryWriter)
        Dim x(256) As Byte
        Dim answer As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim data(1) As String
        Dim errorFlag As Boolean = FALSE
        Dim endFlag As Boolean

        'save data into Log File'
        endFlag = FALSE
        j = 0


        dataAcquisitionListCount = 32 '512 / 16

        While (endFlag = FALSE)
            i = 0


            ' Copies k from j through j + 64, which is 65 bytes; the rest of x is then filled with
            ' 255.
            For k = j To j + dataAcquisitionListCount * 2
                x(i) = dataAcquisitionPage(k)
                i = i + 1
            Next

            For k = i To UBound(x)
                x(k) = 255
            Next

            j += dataAcquisitionListCount * 2

            answer = decodeData(x, initTimeFlag, bw)
            ' The field initTimeFlag is cleared once decodeData has written a chunk.
            If answer = TRUE Then initTimeFlag = FALSE

            ' After the chunk at 192, j becomes 256, which exceeds 256 - 64, so the loop ends.
            If j > (256 - dataAcquisitionListCount * 2) Then
                endFlag = TRUE
            End If

        End While


        writeBinaryFileData = errorFlag

    End Function

    ''' <summary>
    ''' Writes the file head: the 12 ID bytes, "1.0", spaces up to 32 bytes, the two version bytes,
    ''' the header length 48, dataAcqData.header, then the start record and the point count. With
    ''' initFlag TRUE both values are 0 and nMax is reset. Otherwise 64 and nMax are written, and
    ''' because the caller reopens the file without truncation, these bytes overwrite those of the
    ''' first pass.
    ''' </summary>
    Private Function writeBinaryFileHeader(bw As BinaryWriter, initFlag As Boolean) As Boolean
        Dim myByte(31) As Byte

        writeBinaryFileHeader = TRUE
        Dim N As UInt16 = 48
        Dim startRecord As UInt32
        Dim numberOfPoints As UInt32

        If initFlag = TRUE Then
            startRecord = 0
            numberOfPoints = 0
            dataAcqData.nMax = 0
        Else
            startRecord = 64
            numberOfPoints = dataAcqData.nMax
        End If

        For i = 0 To UBound(peLogFileArray)
            myByte(i) = peLogFileArray(i)
        Next
        myByte(12) = Asc("1")
        myByte(13) = Asc(".")
        myByte(14) = Asc("0")

        For i = 15 To 31
            myByte(i) = Asc(" ")
        Next
        bw.Write(myByte, 0, 32)
        bw.Write(CByte(PE_LOG_FILE_VERSION_MAJOR))
        bw.Write(CByte(PE_LOG_FILE_VERSION_MINOR))
        bw.Write(N)
        bw.Write(dataAcqData.header)
        bw.Write(startRecord)
        bw.Write(numberOfPoints)


    End Function

    ''' <summary>
    ''' Classifies one chunk by its first 8 bytes. All zeros marks a file boundary and sets
    ''' timeForNextFileFlag; all 255 is unused memory; in both cases nothing is written. Any other
    ''' chunk is written, counted in nMax, and its bytes 62 and 63 feed the header state machine.
    ''' Returns TRUE when the chunk was written.
    ''' </summary>
    Public Function decodeData(x() As Byte, initTimeFlag As Boolean, ByVal bw As BinaryWriter) As Boolean

        Dim i As Integer

        Dim fileLengthFlag As Boolean = True
        Dim validDataFlag As Boolean = FALSE
        i = 0
        Do While i <= 7
            If x(i) <> 255 Then validDataFlag = TRUE
            If x(i) <> 0 Then
                fileLengthFlag = FALSE
            End If
            i = i + 1
        Loop

        ' An all-zero prefix also passes the 255 test, so this branch runs only for boundary
        ' chunks and records whether the download began at page 0.
        If fileLengthFlag = TRUE And validDataFlag = TRUE Then
            If myCurrentPage = 0 Then
                myValidDataFlag = FALSE
            Else
                myValidDataFlag = TRUE
            End If
        End If

        If (fileLengthFlag = TRUE) Then
            Debug.Print("---------- New File -------------")
            timeForNextFileFlag = TRUE
            validDataFlag = FALSE
        End If

        If (validDataFlag = TRUE) Then
            'writes the raw data in addition to the header
            bw.Write(x, 0, 64)

            dataAcqData.nMax += 1


            ' Decode Header
            i = 62
            ' Each record carries two header bytes at 62 and 63. SEARCHING waits for the pair 170,
            ' 85. LOADING then stores each later pair at header positions 2 and 3, then 4 and 5,
            ' and so on, until the pair 85, 170, which is stored too and moves the state to DONE.
            ' If the counter passes the header's last index the search restarts, and DONE ignores
            ' any further records.
            Select Case dataAcquisitionHeaderState
                Case DATA_ACQ_HEADER_STATE_SEARCHING
                    If (x(i) = 170 And x(i + 1) = 85) Then
                        dataAcquisitionHeaderState = DATA_ACQ_HEADER_STATE_LOADING
                        dataAcquisitionHeaderCounter = 2
                        dataAcqData.header(0) = x(i)
                        dataAcqData.header(1) = x(i + 1)
                    End If

                Case DATA_ACQ_HEADER_STATE_LOADING
                    dataAcqData.header(dataAcquisitionHeaderCounter) = x(i)
                    dataAcqData.header(dataAcquisitionHeaderCounter + 1) = x(i + 1)
                    If (x(i) = 85 And x(i + 1) = 170) Then
                        dataAcquisitionHeaderState = DATA_ACQ_HEADER_STATE_DONE
                    Else
                        dataAcquisitionHeaderCounter += 2
                        If dataAcquisitionHeaderCounter > UBound(dataAcqData.header) Then
                            dataAcquisitionHeaderState = DATA_ACQ_HEADER_STATE_SEARCHING
                        End If
                    End If

                Case DATA_ACQ_HEADER_STATE_DONE


            End Select

        End If

        decodeData = validDataFlag

    End Function


    ''' <summary>
    ''' Builds a name from the trimmed base text plus the checked parts in check-box order: run
    ''' number, time (hh_mm_ss, 12-hour), date (MM-dd-yyyy), then length. Base "Run" with number and
    ''' length checked, number 2 and length 55 gives "Run 2 (55sec).peLog".
    ''' </summary>
    Private Function buildFileName(number As Integer, length As Integer) As String
        buildFileName = ""

        buildFileName = Trim(fileNameText.Text)
        For i = 0 To UBound(fileNameCheck)
            If fileNameCheck(i).Checked = TRUE Then
                Select Case i
                    Case 2
                        buildFileName = buildFileName + " " + Trim((System.DateTime.Now.ToString("MM-dd-yyyy")))
                    Case 3
                        buildFileName = buildFileName & " (" & length & "sec)"

                    Case 0
                        buildFileName = buildFileName & " " & number

                    Case 1
                        buildFileName = buildFileName + " " + Trim((System.DateTime.Now.ToString("hh_mm_ss")))
                    Case Else

                End Select
            End If
        Next
        ' The result is trimmed before the extension goes on, so a blank base with parts added
        ' leaves no leading space.
        buildFileName = Trim(buildFileName)
        buildFileName = buildFileName + ".peLog"
    End Function

    ''' <summary>
    ''' Copies all four check states to the shared flags whenever any one changes, then refreshes
    ''' the example.
    ''' </summary>
    Private Sub fileNameCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = TRUE Then Exit Sub
        dataAcqFileRunNumFlag = fileNameCheck(0).Checked
        dataAcqFileDateFlag = fileNameCheck(2).Checked
        dataAcqFileSizeFlag = fileNameCheck(3).Checked
        dataAcqFileTimeFlag = fileNameCheck(1).Checked
        updateExampleFileName()
    End Sub

    Private Sub fileNameText_lostFocus(sender As Object, e As System.EventArgs)
        If setupFlag = TRUE Then Exit Sub
        ' The base is stored as typed, untrimmed; buildFileName trims it when used.
        dataAcqfileBase = fileNameText.Text
        updateExampleFileName()
    End Sub

    ''' <summary>
    ''' Runs on every key release with no setupFlag check, so the setting and the example follow
    ''' typing.
    ''' </summary>
    Private Sub fileNameText_keyUp(sender As Object, e As System.EventArgs)
        dataAcqfileBase = fileNameText.Text
        updateExampleFileName()
    End Sub

    ''' <summary>
    ''' Shows the name a 55-second run 2 would get with the current settings.
    ''' </summary>
    Private Sub updateExampleFileName()
        fileNameLabel(1).Text = "Example (Run 2," + "55" + " sec): " + buildFileName(2, 55)

    End Sub


End Class
