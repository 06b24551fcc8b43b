' Compares two .ped files byte by byte and assigns each differing offset to a named settings
' category, using a fixed table that maps file offsets to categories. On load, buildKey gives
' every offset from 0 to 16000 a category code in key and counts each category's size in
' keyCountMax, and buildGrid creates a grid with three groups of count and name columns. Button2
' and Button3 choose the two paths. Button1 runs compareFiles, which reads both files, stores the
' differing offsets in index and passes control to checkKeys. checkKeys counts differences per
' category, colours the grid, lists offsets with no category in TextBox3, and sets the two values
' compareFiles uses to choose the result label.
Imports System.IO.Ports
Public Class frmCompare
    ''' <summary>
    ''' Paths chosen through Button2 and Button3; they stay empty or Nothing until a file is picked,
    ''' and Button1_Click refuses to compare in that case.
    ''' </summary>
    Private file1Name As String
    Private file2Name As String
    ''' <summary>
    ''' Byte lengths of the two files, taken from FileInfo; compareFiles compares the contents only
    ''' when they are equal.
    ''' </summary>
    Private file1Len As Integer
    Private file2Len As Integer
    ''' <summary>
    ''' compareFiles replaces these arrays with the ones ReadBytes returns, so their real size is
    ''' the file length, not 16001.
    ''' </summary>
    Private file1Data(16000) As Byte
    Private file2Data(16000) As Byte
    ''' <summary>
    ''' Offsets where the files differ, packed from slot 0. Zero marks an unused slot, and checkKeys
    ''' overwrites identified entries with -1, so only positive values are still unaccounted for.
    ''' </summary>
    Private index(16000) As Integer
    ''' <summary>
    ''' Category code for each file offset from 0 to 16000, filled by buildKey. It is stored as
    ''' Byte, so every code must stay below 256.
    ''' </summary>
    Private key(16000) As Byte

    ''' <summary>
    ''' Category codes double as indices into keyName, keyCount and keyCountMax. checkKeys never
    ''' shows the Not Defined and Skip codes in the grid.
    ''' </summary>
    Const KEY_NOT_DEFINED = 0
    Const KEY_SKIP = 1
    Const KEY_FUEL_TABLE_PRI = 2
    Const KEY_IGNITION_TABLE_PRI = 3
    Const KEY_TARGET_LAMBDA_PRI = 4
    Const KEY_LONG_TEMP_LAMBDA_PRI = 5
    Const KEY_FUEL_TABLE_SEC = 6
    Const KEY_IGNITION_TABLE_SEC = 7
    Const KEY_TARGET_LAMBDA_SEC = 8
    Const KEY_FUEL_COMP_AIR = 9
    Const KEY_FUEL_COMP_WATER = 10
    Const KEY_FUEL_COMP_CYLINDER = 11
    Const KEY_FUEL_COMP_MAP = 12
    Const KEY_FUEL_COMP_BARO = 13
    Const KEY_FUEL_COMP_BAT = 14
    Const KEY_IGN_COMP_AIR = 15
    Const KEY_IGN_COMP_WATER = 16
    Const KEY_IGN_COMP_CYLINDER = 17

    Const KEY_NOTES = 18
    Const KEY_MODIFY_FUEL_IGN_1 = 19
    Const KEY_MODIFY_FUEL_IGN_2 = 20
    Const KEY_MODIFY_FUEL_IGN_3 = 21
    Const KEY_MODIFY_FUEL_IGN_4 = 22
    Const KEY_MODIFY_FUEL_IGN_5 = 23
    Const KEY_MODIFY_FUEL_IGN_6 = 24
    Const KEY_MODIFY_FUEL_IGN_7 = 25
    Const KEY_MODIFY_FUEL_IGN_8 = 26
    Const KEY_ACCEL = 27
    Const KEY_PWM_1 = 28
    Const KEY_PWM_2 = 29
    Const KEY_PWM_3 = 30
    Const KEY_PWM_4 = 31
    Const KEY_PWM_5 = 32
    Const KEY_PWM_6 = 33
    Const KEY_PWM_7 = 34
    Const KEY_PWM_8 = 35
    Const KEY_IAC = 36
    Const KEY_SETUP_ENGINE = 37
    Const KEY_ANALOG = 38
    Const KEY_FREQUENCY = 39
    Const KEY_SENSORS = 40
    Const KEY_LAUNCH = 41
    Const KEY_START = 42
    Const KEY_DIGITAL_OUT = 43
    Const KEY_DIGITAL_IN = 44
    Const KEY_USER_CUT = 45
    Const KEY_SPEED_LIMITER = 46
    Const KEY_CANBUS = 47
    Const KEY_DATA_ACQ = 48
    Const KEY_DIGITAL_NAMES = 49
    ''' <summary>
    ''' Upper bound of the per-category arrays. It must equal the highest code, so adding a code
    ''' means raising KEY_MAX, or writes for the new code fall outside the arrays.
    ''' </summary>
    Const KEY_MAX = 49

    ''' <summary>
    ''' Display text for each code. checkKeys hides the Not Defined and Skip rows by comparing
    ''' against these exact strings, so renaming either one would bring it into the grid.
    ''' </summary>
    Private keyName(KEY_MAX) As String
    ''' <summary>
    ''' Differences found per category in the latest comparison; checkKeys resets it at the start of
    ''' each run.
    ''' </summary>
    Private keyCount(KEY_MAX) As Integer
    ''' <summary>
    ''' Number of offsets assigned to each category, counted once at the end of buildKey and written
    ''' to the hidden grid columns.
    ''' </summary>
    Private keyCountMax(KEY_MAX) As Integer
    ''' <summary>
    ''' checkKeys sets this when any displayed category has a difference; compareFiles reads it,
    ''' together with unknownDifferenceCount, to pick the label.
    ''' </summary>
    Private filesAreDifferentFlag As Boolean
    Private unknownDifferenceCount As Integer

    ''' <summary>
    ''' buildGrid creates this during Load. checkKeys writes into it, so no comparison can work
    ''' before Load has run.
    ''' </summary>
    Private dataGrid As statusGrid
    ''' <summary>
    ''' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden. The
    ''' built key table, the grid and the chosen paths therefore remain for the next time the form
    ''' is shown.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            ' Handle case
        End If

        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Sets file1Name from the dialog. On cancel the previous name is kept and written back to
    ''' TextBox1 unchanged.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        OpenFileDialog1.InitialDirectory = directoryForPED
        ' Clearing FileName makes the dialog open without a name preselected from the last pick.
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "ped (*.ped)|*.ped| All Files (*.*)|*.*"
        Dim result As DialogResult = OpenFileDialog1.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            Dim fileName As String = OpenFileDialog1.FileName

            file1Name = fileName
        End If
        TextBox1.Text = file1Name
    End Sub
    ''' <summary>
    ''' Works like Button2_Click, but for the second file, file2Name and TextBox2.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        OpenFileDialog1.InitialDirectory = directoryForPED
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "ped (*.ped)|*.ped| All Files (*.*)|*.*"
        Dim result As DialogResult = OpenFileDialog1.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            Dim fileName As String = OpenFileDialog1.FileName

            file2Name = fileName
        End If
        TextBox2.Text = file2Name
    End Sub
    ''' <summary>
    ''' Places the controls relative to each other, then builds the key table and the grid.
    ''' buildGrid must run before dataGrid is positioned, because dataGrid is Nothing until then.
    ''' </summary>
    Private Sub frmCompare_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.Size = New Point(740, 565)

        Button1.Location = New Point(10, 20)
        Button2.Location = New Point(10, Button1.Bottom + 20)
        Button3.Location = New Point(10, Button2.Bottom + 20)

        ' Each path box sits beside its button at the same top and takes the button's height.
        TextBox1.Location = New Point(100, Button2.Top)
        TextBox2.Location = New Point(100, Button3.Top)
        TextBox1.Height = Button2.Height
        TextBox2.Height = Button2.Height

        ' Label1 sits on Button1's row, above the path boxes, and shows the comparison result in a
        ' fixed-width font.
        Label1.Location = New Point(100, Button1.Top)
        Label1.Font = New Font("Courier New", CSng(fontSize10), FontStyle.Regular)
        Label1.Text = ""

        TextBox1.Width = 300
        TextBox2.Width = 300

        ' TextBox3 spans from Button1's top to Button3's bottom, beside the path boxes. It stays
        ' hidden until checkKeys finds differences with no category.
        TextBox3.Location = New Point(TextBox1.Right + 10, Button1.Top)
        TextBox3.Width = 200
        TextBox3.Height = Button3.Bottom - Button1.Top
        TextBox3.Text = ""
        TextBox3.Visible = False

        buildKey()
        buildGrid()
        dataGrid.Location = New Point(10, TextBox2.Bottom + 20)


    End Sub
    ''' <summary>
    ''' VB's string = treats Nothing as equal to "", so an unpicked file is caught here as well as
    ''' an empty name.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If file1Name = "" Or file2Name = "" Then
            frmMain.myMsgBox("Please select two files!", myMsgBoxType.Ok, False)
            Exit Sub
        End If
        compareFiles()


    End Sub
    ''' <summary>
    ''' Reads both files whole, records every differing offset, then calls checkKeys to categorise
    ''' them and fill the grid. Files of different lengths are rejected before comparing, and the
    ''' label and grid then keep the previous comparison's results.
    ''' </summary>
    Private Sub compareFiles()
        Dim sameFilesFlag As Boolean
        Dim i As Integer
        Dim indexCount As Integer

        Dim fi1 As System.IO.FileInfo = New System.IO.FileInfo(file1Name)
        file1Len = fi1.Length
        Using br As System.IO.BinaryReader = New System.IO.BinaryReader(fi1.OpenRead())
            file1Data = br.ReadBytes(fi1.Length)
        End Using


        Dim fi2 As System.IO.FileInfo = New System.IO.FileInfo(file2Name)
        file2Len = fi2.Length
        Using br As System.IO.BinaryReader = New System.IO.BinaryReader(fi2.OpenRead())
            file2Data = br.ReadBytes(fi2.Length)
        End Using

        ' index is cleared on each run so that entries from an earlier comparison, including -1
        ' markers, do not carry over.
        For i = 0 To UBound(index)
            index(i) = 0
        Next

        sameFilesFlag = True
        indexCount = 0

        If file1Len = file2Len Then

            ' The loop stops at the last offset the key table covers, so bytes past 16000 in
            ' longer files are never compared. Each differing offset takes the next index slot;
            ' index has as many slots as offsets checked, so it cannot run out.
            For i = 0 To Math.Min(file1Len - 1, UBound(key))

                If file1Data(i) <> file2Data(i) Then
                    index(indexCount) = i
                    indexCount = indexCount + 1
                    sameFilesFlag = False
                End If


            Next
        Else
            frmMain.myMsgBox("Files NOT same length/version", myMsgBoxType.Critical, False)
            Exit Sub
        End If

        ' checkKeys runs on both branches, so the grid and TextBox3 are refreshed even when the
        ' files match. A byte difference alone does not make the files count as different: if
        ' every difference falls on Skip offsets, both counters stay zero and the label says they
        ' are the same.
        If sameFilesFlag Then
            checkKeys()
            Label1.Text = "Files are the same!"
        Else
            checkKeys()
            If unknownDifferenceCount = 0 And filesAreDifferentFlag = False Then
                Label1.Text = "Files are the same!"
            Else
                Label1.Text = "Files are different! "
            End If
        End If


    End Sub
    ''' <summary>
    ''' Appends one line to TextBox3.
    ''' </summary>
    Private Sub display(tmpStr As String)
        TextBox3.AppendText(tmpStr & vbCrLf)
    End Sub
    ''' <summary>
    ''' Turns the offsets in index into per-category counts, shows them in the grid and lists the
    ''' offsets whose code is Not Defined. Example: take differences at offsets 200 and 53. key(200)
    ''' is the primary fuel table code 2, so that slot becomes -1 and keyCount(2) becomes 1. key(53)
    ''' is 0, so that slot keeps 53, keyCount(0) rises, and the later loop reports it as one
    ''' unidentified difference.
    ''' </summary>
    Private Sub checkKeys()
        Dim codeIndex As Integer
        Dim xOffset As Integer
        Dim yOffset As Integer

        filesAreDifferentFlag = False

        For codeIndex = 0 To UBound(keyCount)
            keyCount(codeIndex) = 0

        Next
        display("")

        For i = 0 To UBound(index)
            ' An entry for offset 0 would look like an empty slot, but offset 0 is keyed Skip, so
            ' no shown count depends on it.
            If index(i) > 0 Then
                codeIndex = key(index(i))
                If codeIndex > 0 Then
                    ' Marking the slot -1 removes identified offsets, Skip ones included, from the
                    ' listing of unidentified offsets below. Not Defined offsets keep their value
                    ' and are listed.
                    index(i) = -1
                End If


                ' This runs for code 0 too, so keyCount of Not Defined collects unidentified
                ' differences; that row is never shown in the grid.
                keyCount(codeIndex) = keyCount(codeIndex) + 1
            End If

        Next

        ' Adds the size of the whole Not Defined region to keyCount(0) on every run. The value
        ' only reaches the debug output, because the Not Defined row is left out of the grid.
        For codeIndex = 0 To UBound(key)
            If key(codeIndex) = KEY_NOT_DEFINED Then
                keyCount(KEY_NOT_DEFINED) = keyCount(KEY_NOT_DEFINED) + 1
            End If
        Next

        yOffset = 0
        xOffset = 0
        ' Fills the grid column by column in groups of three columns: count, hidden maximum and
        ' name. With 48 shown categories, 20 fill group one, 20 fill group two and 8 fill group
        ' three, leaving xOffset 6 and yOffset 8 as the free cell for the Not Identified row
        ' below. The grid holds 60 entries in all, which bounds how many shown categories can be
        ' added.
        For codeIndex = 0 To UBound(keyCount)
            If keyName(codeIndex) <> "Skip" And keyName(codeIndex) <> "Not Defined" Then

                dataGrid(xOffset, yOffset).Value = keyCount(codeIndex)

                ' Yellow flags a category with at least one difference. Blue restores the default
                ' for categories that now have none, since cells keep the colour set by the
                ' previous comparison.
                If keyCount(codeIndex) > 0 Then
                    filesAreDifferentFlag = True
                    dataGrid(xOffset + 2, yOffset).Style.BackColor = Color.Yellow
                    dataGrid(xOffset + 2, yOffset).Style.ForeColor = Color.Black
                Else
                    dataGrid(xOffset + 2, yOffset).Style.BackColor = Color.Blue
                    dataGrid(xOffset + 2, yOffset).Style.ForeColor = Color.White
                End If
                dataGrid(xOffset + 1, yOffset).Value = keyCountMax(codeIndex)
                dataGrid(xOffset + 2, yOffset).Value = keyName(codeIndex)
                yOffset = yOffset + 1
                ' After the last row of a group, the next category starts at the top of the
                ' following group of three columns.
                If yOffset = dataGrid.RowCount Then
                    yOffset = 0
                    xOffset = xOffset + 3
                End If
            End If


            ' Logs every code to the debug output, Skip and Not Defined included.
            Debug.Print(pad((keyCount(codeIndex)).ToString("F0"), 5) + pad("(" + keyCountMax(codeIndex).ToString("F0"), 8) + ") " + keyName(codeIndex))

        Next

        ' Second pass: slots that are still positive hold offsets with no category. TextBox3 is
        ' cleared and hidden first, then shown with a heading when the first such offset is found.
        unknownDifferenceCount = 0
        TextBox3.Clear()
        TextBox3.Visible = False
        For i = 0 To UBound(index)
            If index(i) > 0 Then
                If unknownDifferenceCount = 0 Then
                    TextBox3.Visible = True
                    display("Differences found but not identified!")
                End If
                Debug.Print("Found: " & index(i))
                display(index(i))
                unknownDifferenceCount = unknownDifferenceCount + 1
            End If
        Next

        ' The Not Identified row uses the cell after the last category. Clearing it when the count
        ' is zero removes a result left by an earlier comparison.
        If unknownDifferenceCount > 0 Then
            dataGrid(xOffset, yOffset).Value = unknownDifferenceCount
            dataGrid(xOffset + 2, yOffset).Value = "Not Identified"
            dataGrid(xOffset + 2, yOffset).Style.BackColor = Color.Yellow
            dataGrid(xOffset + 2, yOffset).Style.ForeColor = Color.Black
        Else
            dataGrid(xOffset, yOffset).Value = Nothing
            dataGrid(xOffset + 2, yOffset).Value = Nothing
            dataGrid(xOffset + 2, yOffset).Style.BackColor = Color.Blue
            dataGrid(xOffset + 2, yOffset).Style.ForeColor = Color.White
        End If
    End Sub
    ''' <summary>
    ''' Fills the offset-to-category table and counts the size of each category; it must run once,
    ''' before any comparison. Writes take effect in order, so where ranges overlap the later write
    ''' wins. The Skip ranges come last of all the assignments and override anything set before
    ''' them.
    ''' </summary>
    Private Sub buildKey()
        Dim codeIndex As Integer
        ' Every offset starts as Not Defined, so any offset not covered by a range or single
        ' assignment below is reported as an unidentified difference.
        For codeIndex = 0 To UBound(key)
            key(codeIndex) = KEY_NOT_DEFINED
        Next

        keyName(KEY_NOT_DEFINED) = "Not Defined"
        keyName(KEY_SKIP) = "Skip"
        keyName(KEY_FUEL_TABLE_PRI) = "Fuel Table - Primary"
        keyName(KEY_IGNITION_TABLE_PRI) = "Ignition Table - Primary"
        keyName(KEY_TARGET_LAMBDA_PRI) = "Target Lambda Table - Primary"
        keyName(KEY_LONG_TEMP_LAMBDA_PRI) = "Long Term Factor Enable"
        keyName(KEY_FUEL_TABLE_SEC) = "Fuel Table - Secondary"
        keyName(KEY_IGNITION_TABLE_SEC) = "Ignition Table - Secondary"
        keyName(KEY_TARGET_LAMBDA_SEC) = "Target Lambda Table - Secondary"
        keyName(KEY_FUEL_COMP_AIR) = "Fuel Comp - Air"
        keyName(KEY_FUEL_COMP_WATER) = "Fuel Comp - Coolant"
        keyName(KEY_FUEL_COMP_CYLINDER) = "Fuel Comp - Cylinder"
        keyName(KEY_FUEL_COMP_MAP) = "Fuel Comp - MAP"
        keyName(KEY_FUEL_COMP_BARO) = "Fuel Comp - Baro"
        keyName(KEY_FUEL_COMP_BAT) = "Fuel Comp - Battery"
        keyName(KEY_IGN_COMP_AIR) = "Ignition Comp - Air"
        keyName(KEY_IGN_COMP_WATER) = "Ignition Comp - Coolant"
        keyName(KEY_IGN_COMP_CYLINDER) = "Ignition Comp - Cylinder"

        keyName(KEY_NOTES) = "ECU Notes"
        keyName(KEY_MODIFY_FUEL_IGN_1) = "Modify Fuel/Ignition: U1"
        keyName(KEY_MODIFY_FUEL_IGN_2) = "Modify Fuel/Ignition: U2"
        keyName(KEY_MODIFY_FUEL_IGN_3) = "Modify Fuel/Ignition: U3"
        keyName(KEY_MODIFY_FUEL_IGN_4) = "Modify Fuel/Ignition: U4"
        keyName(KEY_MODIFY_FUEL_IGN_5) = "Modify Fuel/Ignition: U5"
        keyName(KEY_MODIFY_FUEL_IGN_6) = "Modify Fuel/Ignition: U6"
        keyName(KEY_MODIFY_FUEL_IGN_7) = "Modify Fuel/Ignition: U7"
        keyName(KEY_MODIFY_FUEL_IGN_8) = "Modify Fuel/Ignition: U8"
        keyName(KEY_ACCEL) = "Accel/Decel"
        keyName(KEY_PWM_1) = "PWM #1"
        keyName(KEY_PWM_2) = "PWM #2"
        keyName(KEY_PWM_3) = "PWM #3"
        keyName(KEY_PWM_4) = "PWM #4"
        keyName(KEY_PWM_5) = "PWM #5"
        keyName(KEY_PWM_6) = "PWM #6"
        keyName(KEY_PWM_7) = "PWM #7"
        keyName(KEY_PWM_8) = "PWM #8"
        keyName(KEY_IAC) = "IAC"
        keyName(KEY_SETUP_ENGINE) = "Setup Engine"
        keyName(KEY_ANALOG) = "User Analog"
        keyName(KEY_FREQUENCY) = "User Frequency"
        keyName(KEY_SENSORS) = "Sensors"
        keyName(KEY_LAUNCH) = "Launch Control"
        keyName(KEY_START) = "Starting Comp"
        keyName(KEY_DIGITAL_OUT) = "Digital Outputs"
        keyName(KEY_DIGITAL_IN) = "Digital Inputs"
        keyName(KEY_USER_CUT) = "User Input: Cut Fuel/Ignition"
        keyName(KEY_SPEED_LIMITER) = "Speed Limiter"
        keyName(KEY_CANBUS) = "CAN Bus"
        keyName(KEY_DATA_ACQ) = "Data Acquisition"
        keyName(KEY_DIGITAL_NAMES) = "Digital Names"

        ' Fuel Table
        For codeIndex = 185 To 1483
            ' Offsets 185 to 1483 are 1299 bytes, and no later write touches them, so
            ' keyCountMax(KEY_FUEL_TABLE_PRI) ends at 1299.
            key(codeIndex) = KEY_FUEL_TABLE_PRI
        Next

        ' Ignition Table
        For codeIndex = 1484 To 2783
            key(codeIndex) = KEY_IGNITION_TABLE_PRI
        Next

        ' Lambda Table
        For codeIndex = 2785 To 4083
            key(codeIndex) = KEY_TARGET_LAMBDA_PRI
        Next

        ' Lambda Table
        For codeIndex = 4085 To 4734
            key(codeIndex) = KEY_LONG_TEMP_LAMBDA_PRI
        Next

        ' Fuel Comp
        For codeIndex = 4827 To 4859
            key(codeIndex) = KEY_FUEL_COMP_BAT
        Next
        ' Single offsets outside a category's main block join that category here. Many categories
        ' below do the same, so one category's count can come from several separate regions.
        key(4775) = KEY_FUEL_COMP_BAT

        ' Notes
        For codeIndex = 5443 To 5569
            key(codeIndex) = KEY_NOTES
        Next

        ' Fuel Table Sec
        For codeIndex = 5699 To 6997
            key(codeIndex) = KEY_FUEL_TABLE_SEC
        Next

        ' Ignition Table Sec
        For codeIndex = 6999 To 8297
            key(codeIndex) = KEY_IGNITION_TABLE_SEC
        Next

        ' Lambda Table Sec
        For codeIndex = 8299 To 9597
            key(codeIndex) = KEY_TARGET_LAMBDA_SEC
        Next


        For codeIndex = 11371 To 11458
            key(codeIndex) = KEY_FUEL_COMP_AIR
        Next
        key(4773) = KEY_FUEL_COMP_AIR
        For codeIndex = 14011 To 14083
            key(codeIndex) = KEY_IGN_COMP_CYLINDER
        Next

        For codeIndex = 11459 To 11546
            key(codeIndex) = KEY_FUEL_COMP_WATER
        Next
        key(4774) = KEY_FUEL_COMP_WATER
        For codeIndex = 11547 To 11633
            key(codeIndex) = KEY_IGN_COMP_AIR
        Next
        key(4780) = KEY_IGN_COMP_AIR
        For codeIndex = 11635 To 11722
            key(codeIndex) = KEY_IGN_COMP_WATER
        Next
        key(4781) = KEY_IGN_COMP_WATER

        ' Modify Fuel/Ignition
        For codeIndex = 12061 To 12131
            ' Eight consecutive 71-byte blocks, one for each modify slot U1 to U8.
            key(codeIndex) = KEY_MODIFY_FUEL_IGN_1
        Next
        For codeIndex = 12132 To 12202
            key(codeIndex) = KEY_MODIFY_FUEL_IGN_2
        Next
        For codeIndex = 12203 To 12273
            key(codeIndex) = KEY_MODIFY_FUEL_IGN_3
        Next
        For codeIndex = 12274 To 12344
            key(codeIndex) = KEY_MODIFY_FUEL_IGN_4
        Next
        For codeIndex = 12345 To 12415
            key(codeIndex) = KEY_MODIFY_FUEL_IGN_5
        Next
        For codeIndex = 12416 To 12486
            key(codeIndex) = KEY_MODIFY_FUEL_IGN_6
        Next
        For codeIndex = 12487 To 12557
            key(codeIndex) = KEY_MODIFY_FUEL_IGN_7
        Next
        For codeIndex = 12558 To 12628
            key(codeIndex) = KEY_MODIFY_FUEL_IGN_8
        Next

        For codeIndex = 12632 To 12704
            key(codeIndex) = KEY_FUEL_COMP_CYLINDER
        Next
        key(4738) = KEY_FUEL_COMP_CYLINDER

        For codeIndex = 14494 To 14581
            key(codeIndex) = KEY_FUEL_COMP_MAP
        Next
        key(11935) = KEY_FUEL_COMP_MAP
        For codeIndex = 14582 To 14669
            key(codeIndex) = KEY_FUEL_COMP_BARO
        Next
        key(5628) = KEY_FUEL_COMP_BARO

        For codeIndex = 15072 To 15198
            key(codeIndex) = KEY_NOTES
        Next

        For codeIndex = 13838 To 14007
            key(codeIndex) = KEY_ACCEL
        Next
        For codeIndex = 14930 To 15039
            key(codeIndex) = KEY_ACCEL
        Next
        key(4777) = KEY_ACCEL
        key(4778) = KEY_ACCEL
        key(4811) = KEY_ACCEL
        key(4812) = KEY_ACCEL
        key(4813) = KEY_ACCEL
        key(4815) = KEY_ACCEL
        key(15203) = KEY_ACCEL

        ' Names of the PWM outputs
        For codeIndex = 10572 To 10670
            ' Each PWM output owns a 99-byte block here, plus further blocks of 7, 14 and 8 bytes
            ' and single offsets below, all counted under the same code.
            key(codeIndex) = KEY_PWM_1
        Next
        For codeIndex = 10671 To 10769
            key(codeIndex) = KEY_PWM_2
        Next
        For codeIndex = 10770 To 10868
            key(codeIndex) = KEY_PWM_3
        Next
        For codeIndex = 10869 To 10967
            key(codeIndex) = KEY_PWM_4
        Next
        For codeIndex = 10968 To 11066
            key(codeIndex) = KEY_PWM_5
        Next
        For codeIndex = 11067 To 11165
            key(codeIndex) = KEY_PWM_6
        Next
        For codeIndex = 11166 To 11264
            key(codeIndex) = KEY_PWM_7
        Next
        For codeIndex = 11265 To 11363
            key(codeIndex) = KEY_PWM_8
        Next

        ' PWM Numbers
        For codeIndex = 14244 To 14250
            key(codeIndex) = KEY_PWM_1
        Next
        For codeIndex = 14252 To 14258
            key(codeIndex) = KEY_PWM_2
        Next
        For codeIndex = 14260 To 14266
            key(codeIndex) = KEY_PWM_3
        Next
        For codeIndex = 14268 To 14274
            key(codeIndex) = KEY_PWM_4
        Next
        For codeIndex = 14276 To 14282
            key(codeIndex) = KEY_PWM_5
        Next
        For codeIndex = 14284 To 14290
            key(codeIndex) = KEY_PWM_6
        Next
        For codeIndex = 14292 To 14298
            key(codeIndex) = KEY_PWM_7
        Next
        For codeIndex = 14300 To 14306
            key(codeIndex) = KEY_PWM_8
        Next
        For codeIndex = 14671 To 14684
            key(codeIndex) = KEY_PWM_1
        Next
        For codeIndex = 14685 To 14698
            key(codeIndex) = KEY_PWM_2
        Next
        For codeIndex = 14699 To 14712
            key(codeIndex) = KEY_PWM_3
        Next
        For codeIndex = 14713 To 14726
            key(codeIndex) = KEY_PWM_4
        Next
        For codeIndex = 14727 To 14740
            key(codeIndex) = KEY_PWM_5
        Next
        For codeIndex = 14741 To 14754
            key(codeIndex) = KEY_PWM_6
        Next
        For codeIndex = 14755 To 14768
            key(codeIndex) = KEY_PWM_7
        Next
        For codeIndex = 14769 To 14782
            key(codeIndex) = KEY_PWM_8
        Next
        For codeIndex = 14858 To 14865
            key(codeIndex) = KEY_PWM_1
        Next
        For codeIndex = 14866 To 14873
            key(codeIndex) = KEY_PWM_2
        Next
        For codeIndex = 14874 To 14881
            key(codeIndex) = KEY_PWM_3
        Next
        For codeIndex = 14882 To 14889
            key(codeIndex) = KEY_PWM_4
        Next
        For codeIndex = 14890 To 14897
            key(codeIndex) = KEY_PWM_5
        Next
        For codeIndex = 14898 To 14905
            key(codeIndex) = KEY_PWM_6
        Next
        For codeIndex = 14906 To 14913
            key(codeIndex) = KEY_PWM_7
        Next
        For codeIndex = 14914 To 14921
            key(codeIndex) = KEY_PWM_8
        Next

        key(4879) = KEY_PWM_1
        key(4880) = KEY_PWM_2
        key(4881) = KEY_PWM_3
        key(4882) = KEY_PWM_4
        key(4883) = KEY_PWM_5
        key(4884) = KEY_PWM_6
        key(4885) = KEY_PWM_7
        key(4886) = KEY_PWM_8

        key(14964) = KEY_PWM_1
        key(14965) = KEY_PWM_2
        key(14966) = KEY_PWM_3
        key(14967) = KEY_PWM_4
        key(14968) = KEY_PWM_5
        key(14969) = KEY_PWM_6
        key(14970) = KEY_PWM_7
        key(14971) = KEY_PWM_8

        ' IAC 
        For codeIndex = 13574 To 13680
            key(codeIndex) = KEY_IAC
        Next
        For codeIndex = 15210 To 15264
            key(codeIndex) = KEY_IAC
        Next
        key(5588) = KEY_IAC
        key(5589) = KEY_IAC
        key(5590) = KEY_IAC
        key(5607) = KEY_IAC
        key(5611) = KEY_IAC
        key(5623) = KEY_IAC
        key(12724) = KEY_IAC
        key(13119) = KEY_IAC
        key(13565) = KEY_IAC
        key(13566) = KEY_IAC
        key(13567) = KEY_IAC
        key(13689) = KEY_IAC
        key(13690) = KEY_IAC
        key(13691) = KEY_IAC
        key(13693) = KEY_IAC
        key(13695) = KEY_IAC
        key(13697) = KEY_IAC
        key(13699) = KEY_IAC
        key(13700) = KEY_IAC
        key(13701) = KEY_IAC
        key(13702) = KEY_IAC
        key(13703) = KEY_IAC
        key(13704) = KEY_IAC
        key(13705) = KEY_IAC
        key(13707) = KEY_IAC
        key(13709) = KEY_IAC
        key(13711) = KEY_IAC
        key(13713) = KEY_IAC
        key(13715) = KEY_IAC
        key(13717) = KEY_IAC
        key(13719) = KEY_IAC
        key(14317) = KEY_IAC
        key(14318) = KEY_IAC
        key(14923) = KEY_IAC
        key(14924) = KEY_IAC
        key(14925) = KEY_IAC
        key(14926) = KEY_IAC
        key(15066) = KEY_IAC
        key(15068) = KEY_IAC
        key(15070) = KEY_IAC

        ' Setup
        For codeIndex = 54 To 107
            key(codeIndex) = KEY_SETUP_ENGINE
        Next
        For codeIndex = 11900 To 11915
            key(codeIndex) = KEY_SETUP_ENGINE
        Next

        For codeIndex = 14353 To 14395
            key(codeIndex) = KEY_SETUP_ENGINE
        Next


        key(4737) = KEY_SETUP_ENGINE
        key(4743) = KEY_SETUP_ENGINE
        key(4744) = KEY_SETUP_ENGINE
        key(4745) = KEY_SETUP_ENGINE
        key(4746) = KEY_SETUP_ENGINE
        key(4764) = KEY_SETUP_ENGINE
        key(4765) = KEY_SETUP_ENGINE
        key(4766) = KEY_SETUP_ENGINE
        key(4782) = KEY_SETUP_ENGINE
        key(4887) = KEY_SETUP_ENGINE
        key(4888) = KEY_SETUP_ENGINE

        key(10249) = KEY_SETUP_ENGINE
        key(10251) = KEY_SETUP_ENGINE
        key(10291) = KEY_SETUP_ENGINE
        key(10562) = KEY_SETUP_ENGINE
        key(10564) = KEY_SETUP_ENGINE
        key(10565) = KEY_SETUP_ENGINE
        key(10566) = KEY_SETUP_ENGINE
        key(11369) = KEY_SETUP_ENGINE 'Setting Page
        key(11370) = KEY_SETUP_ENGINE ' Setting Page - LED page number
        key(11866) = KEY_SETUP_ENGINE 'Unit Slot
        key(12629) = KEY_SETUP_ENGINE
        key(12719) = KEY_SETUP_ENGINE
        key(14010) = KEY_SETUP_ENGINE ' Setting page
        key(14351) = KEY_SETUP_ENGINE
        key(14352) = KEY_SETUP_ENGINE
        key(14816) = KEY_SETUP_ENGINE

        ' Analog 
        For codeIndex = 10299 To 10426
            key(codeIndex) = KEY_ANALOG
        Next
        For codeIndex = 11927 To 11934
            key(codeIndex) = KEY_ANALOG
        Next
        For codeIndex = 14422 To 14493
            key(codeIndex) = KEY_ANALOG
        Next

        ' Frequency
        For codeIndex = 4929 To 4933
            key(codeIndex) = KEY_FREQUENCY
        Next
        For codeIndex = 10427 To 10475
            key(codeIndex) = KEY_FREQUENCY
        Next
        For codeIndex = 12720 To 12723
            key(codeIndex) = KEY_FREQUENCY
        Next

        ' Sensors
        For codeIndex = 10476 To 10495
            key(codeIndex) = KEY_SENSORS
        Next
        For codeIndex = 11856 To 11863
            key(codeIndex) = KEY_SENSORS
        Next
        For codeIndex = 11916 To 11926
            key(codeIndex) = KEY_SENSORS
        Next
        For codeIndex = 14108 To 14122
            key(codeIndex) = KEY_SENSORS
        Next
        For codeIndex = 14396 To 14409
            key(codeIndex) = KEY_SENSORS
        Next
        For codeIndex = 15040 To 15047
            key(codeIndex) = KEY_SENSORS
        Next

        key(4735) = KEY_SENSORS
        key(4736) = KEY_SENSORS
        key(4739) = KEY_SENSORS
        key(4750) = KEY_SENSORS
        key(4751) = KEY_SENSORS
        key(4752) = KEY_SENSORS
        key(4753) = KEY_SENSORS
        key(5625) = KEY_SENSORS
        key(5626) = KEY_SENSORS
        key(10253) = KEY_SENSORS
        key(10254) = KEY_SENSORS
        key(10264) = KEY_SENSORS
        key(10265) = KEY_SENSORS
        key(13111) = KEY_SENSORS
        key(13112) = KEY_SENSORS
        key(13114) = KEY_SENSORS
        key(14103) = KEY_SENSORS
        key(14811) = KEY_SENSORS
        key(15064) = KEY_SENSORS
        key(15065) = KEY_SENSORS

        ' Launch
        For codeIndex = 14190 To 14229
            key(codeIndex) = KEY_LAUNCH
        Next
        For codeIndex = 14794 To 14808
            key(codeIndex) = KEY_LAUNCH
        Next

        ' Start
        For codeIndex = 13742 To 13836
            key(codeIndex) = KEY_START
        Next
        For codeIndex = 14086 To 14101
            key(codeIndex) = KEY_START
        Next
        For codeIndex = 14334 To 14336
            key(codeIndex) = KEY_START
        Next

        key(4793) = KEY_START
        key(4799) = KEY_START
        key(13736) = KEY_START
        key(4776) = KEY_START
        key(13735) = KEY_START

        ' Digital Out
        For codeIndex = 4889 To 4927
            key(codeIndex) = KEY_DIGITAL_OUT
        Next
        For codeIndex = 13125 To 13134
            key(codeIndex) = KEY_DIGITAL_OUT
        Next

        ' Digital In
        For codeIndex = 14818 To 14850
            key(codeIndex) = KEY_DIGITAL_IN
        Next
        For codeIndex = 4934 To 4935
            key(codeIndex) = KEY_DIGITAL_IN
        Next

        For codeIndex = 12705 To 12717
            key(codeIndex) = KEY_DIGITAL_IN
        Next
        key(13116) = KEY_DIGITAL_IN

        For codeIndex = 13721 To 13733
            key(codeIndex) = KEY_DIGITAL_IN
        Next

        ' User Input: Digital Cut
        For codeIndex = 11831 To 11854
            key(codeIndex) = KEY_USER_CUT
        Next

        ' Output: Speed Limiter
        For codeIndex = 14337 To 14350
            key(codeIndex) = KEY_SPEED_LIMITER
        Next
        For codeIndex = 15206 To 15208
            key(codeIndex) = KEY_SPEED_LIMITER
        Next

        ' CAN Bus
        For codeIndex = 14187 To 14189
            key(codeIndex) = KEY_CANBUS
        Next
        For codeIndex = 14413 To 14419
            key(codeIndex) = KEY_CANBUS
        Next
        key(14670) = KEY_CANBUS
        key(14810) = KEY_CANBUS

        ' Data Acq
        For codeIndex = 5617 To 5619
            key(codeIndex) = KEY_DATA_ACQ
        Next
        For codeIndex = 10295 To 10298
            key(codeIndex) = KEY_DATA_ACQ
        Next
        For codeIndex = 11364 To 11368
            key(codeIndex) = KEY_DATA_ACQ
        Next
        For codeIndex = 11868 To 11870
            key(codeIndex) = KEY_DATA_ACQ
        Next
        For codeIndex = 13137 To 13142
            key(codeIndex) = KEY_DATA_ACQ
        Next
        For codeIndex = 14785 To 14789
            key(codeIndex) = KEY_DATA_ACQ
        Next
        For codeIndex = 15200 To 15201
            key(codeIndex) = KEY_DATA_ACQ
        Next

        ' Digital Names
        For codeIndex = 12975 To 13110
            key(codeIndex) = KEY_DIGITAL_NAMES
        Next

        ' Skip items
        For codeIndex = 13373 To 13564
            ' Differences at Skip offsets are marked identified in checkKeys, yet their row is
            ' never shown. They therefore neither appear in the grid nor get listed as
            ' unidentified.
            key(codeIndex) = KEY_SKIP
        Next
        For codeIndex = 4936 To 5442
            key(codeIndex) = KEY_SKIP
        Next
        For codeIndex = 5571 To 5586
            key(codeIndex) = KEY_SKIP
        Next
        For codeIndex = 0 To 52
            key(codeIndex) = KEY_SKIP
        Next
        For codeIndex = 4861 To 4877
            key(codeIndex) = KEY_SKIP
        Next
        For codeIndex = 12891 To 12974
            key(codeIndex) = KEY_SKIP
        Next
        For codeIndex = 13143 To 13371
            key(codeIndex) = KEY_SKIP
        Next
        For codeIndex = 15265 To 15295
            key(codeIndex) = KEY_SKIP
        Next
        key(14231) = KEY_SKIP

        ' Every offset from 15399 to the end of the table is skipped, so differences there never
        ' show.
        For codeIndex = 15399 To UBound(key)
            key(codeIndex) = KEY_SKIP
        Next

        ' The tally runs after all assignments, so each offset is counted once under its final
        ' code. keyCountMax is never cleared, so a second call to buildKey would double every
        ' total.
        For codeIndex = 0 To UBound(key)
            keyCountMax(key(codeIndex)) = keyCountMax(key(codeIndex)) + 1
        Next


    End Sub
    ''' <summary>
    ''' Creates the results grid and adds it to the form: 20 rows by 9 columns, without headers or
    ''' scroll bars, sized to fit its cells exactly.
    ''' </summary>
    Private Sub buildGrid()

        dataGrid = New statusGrid
        Me.Controls.Add(dataGrid)
        With dataGrid
            .RowCount = 20
            .ColumnCount = 9

            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            ' Disabled so the user cannot edit or pick cells. The selection colours are also set
            ' equal to the normal ones below, so any selection stays invisible.
            .Enabled = False

            Dim totalHeight As Integer = 0
            ' Each row adds one pixel for its grid line, so 20 rows of 18 pixels give a height of
            ' 380.
            For i = 0 To .RowCount - 1
                .Rows(i).Height = 18
                totalHeight = totalHeight + .Rows(i).Height + 1
            Next

            ' Columns 0, 3 and 6 hold counts, and columns 2, 5 and 8 hold names. Each group of
            ' three columns matches one xOffset step of 3 in checkKeys.
            .Columns(0).Width = 30
            .Columns(3).Width = 30
            .Columns(6).Width = 30

            ' Columns 1, 4 and 7 hold keyCountMax values. They are written by checkKeys but never
            ' displayed. .NET raises a smaller width to MinimumWidth; Mono throws, so it is set here.
            .Columns(1).Width = .Columns(1).MinimumWidth
            .Columns(4).Width = .Columns(4).MinimumWidth
            .Columns(7).Width = .Columns(7).MinimumWidth

            .Columns(1).Visible = False
            .Columns(4).Visible = False
            .Columns(7).Visible = False

            .Columns(2).Width = 200
            .Columns(5).Width = 200
            .Columns(8).Width = 200

            ' Hidden columns still add their width to this total, along with one pixel per column.
            Dim totalWidth As Integer = 0
            For i = 0 To .ColumnCount - 1
                totalWidth = totalWidth + .Columns(i).Width + 1
            Next

            .ClearSelection()
            .Size = New Point(totalWidth, totalHeight)
            For i = 0 To .ColumnCount - 1
                For j = 0 To .RowCount - 1
                    ' Format F0 shows counts as whole numbers. White text on blue is the default
                    ' state that checkKeys returns cells to when a category has no differences.
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(i, j).Style.Format = "F0"
                    .Item(i, j).Style.BackColor = Color.Blue
                    .Item(i, j).Style.ForeColor = Color.White
                    .Item(i, j).Style.Font = New System.Drawing.Font("Arial", CSng(fontSize8), FontStyle.Regular)
                    .Item(i, j).Style.SelectionBackColor = .Item(i, j).Style.BackColor
                    .Item(i, j).Style.SelectionForeColor = .Item(i, j).Style.ForeColor


                Next
            Next
        End With


    End Sub
End Class
