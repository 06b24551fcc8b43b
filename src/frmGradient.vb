''' <summary>
''' Dialog that edits the color settings held in myGradient and myGradientColor, in one of two
''' layouts chosen by the byte passed to New: a magnitude gradient or a tracer setup. The
''' constructor builds the controls while setupFlag is set, so their handlers do nothing yet. The
''' Load handler then fills and places them through loadData, clears the flag and applies the enable
''' state. Edits recompute the five gradient stops, which OnPaint draws as a color scale on the
''' left, and okButton_Click writes the boxes and choices back into myGradient. For csv input,
''' openFile and ReadDataFromFile fill rawData, and readFileButton_Click uses it to average lambda
''' and a correction factor into lambdaArray cells by rpm and load.
''' </summary>
Public Class frmGradient
    ''' <summary>
    ''' Values of myIndex: 0 selects the magnitude-gradient layout and the smaller window, 1 selects
    ''' the tracer layout.
    ''' </summary>
    Const MY_INDEX_GRADIENT = 0
    Const MY_INDEX_TRACER = 1
    ''' <summary>
    ''' Used only by OnPaint, where a tracer whose tracerType equals TRACER_REAL_TIME draws no color
    ''' scale.
    ''' </summary>
    Const TRACER_REAL_TIME = 0
    Const TRACER_AFR = 1
    Const TRACER_DRIVE_2_TUNE = 2
    ''' <summary>
    ''' data is indexed (kept column, accepted row), and name holds the kept header texts in the same
    ''' order. points is the last index of accepted rows, or -1 when none.
    ''' </summary>
    Structure rawDataType
        ''' <summary>
        ''' fileName and fileNameNoPath are set only when a row is accepted, so a read with no
        ''' accepted row keeps the previous file's names.
        ''' </summary>
        Dim fileName As String
        Dim fileNameNoPath As String
        Dim name() As String
        Dim data(,) As Single
        Dim points As Long
    End Structure
    ''' <summary>
    ''' Filled by ReadDataFromFile and read by readFileButton_Click; each read replaces the names
    ''' and data entirely.
    ''' </summary>
    Dim rawData As rawDataType
    ''' <summary>
    ''' True from construction until the Load handler clears it; while set, the LostFocus and
    ''' CheckedChanged handlers, setupEnables and OnPaint do nothing, so they don't act on controls
    ''' still being filled.
    ''' </summary>
    Dim setupFlag As Boolean
    ''' <summary>
    ''' loadData reads this when the form loads, so its values must be in place before the form is
    ''' shown; okButton_Click writes the edits back into it.
    ''' </summary>
    Public myGradient As myGradientStruct
    ''' <summary>
    ''' Five stops: 0 and 4 come from a pair of text boxes, 1 to 3 are spaced evenly between them by
    ''' setupGradientColors, and OnPaint blends each neighboring pair.
    ''' </summary>
    Public myGradientColor(4) As myGradientColorStruct
    Dim myLabel(1) As Label
    Dim myFrame As MyFrameBox
    Dim configlabel(3) As Label
    Dim configText(3) As MyTextBox
    Dim myRadioButton(2) As RadioButton
    ''' <summary>
    ''' Layout selector from New, compared with MY_INDEX_GRADIENT and MY_INDEX_TRACER throughout.
    ''' </summary>
    Dim myIndex As Byte
    Dim enableCheckBox As CheckBox
    Dim readFileButton As Button
    Dim colorButton As Button
    Dim label1 As Label
    Dim numAvgLabel As Label
    Dim numAvgText As MyTextBox

    Private Sub frmGradient_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Order matters: loadData runs while setupFlag is still True, so setting texts and Checked
        ' states triggers no handler work; then the flag is cleared and setupEnables, which needs
        ' it False, applies enables and repaints.
        loadData()
        setupFlag = False
        setupEnables()
    End Sub

    Public Sub New(ByVal myType As Byte)
        Me.myIndex = myType
        ' Set before InitializeComponent and before any handler is attached.
        setupFlag = True        ' no events until data is setup
        InitializeComponent()

        ' labels at top
        For i As Integer = 0 To UBound(myLabel)
            myLabel(i) = New Label
            Me.Controls.Add(myLabel(i))
            With myLabel(i)
                .AutoSize = True
            End With
        Next
        For i As Integer = 0 To UBound(configlabel)
            configlabel(i) = New Label
            Me.Controls.Add(configlabel(i))
            With configlabel(i)
                .AutoSize = True
            End With
            configText(i) = New MyTextBox
            Me.Controls.Add(configText(i))
            With configText(i)
                .Width = 50
                .TextAlign = HorizontalAlignment.Center
                .myFormat = "F2"
                .Tag = i
                ' LostFocus rather than TextChanged, so the stops are recomputed once the user
                ' leaves a box, not on every keystroke.
                AddHandler .LostFocus, AddressOf configTextLostFocus
            End With
        Next
        'radio buttons
        For i As Integer = 0 To UBound(myRadioButton)
            myRadioButton(i) = New RadioButton
            Me.Controls.Add(myRadioButton(i))
            With myRadioButton(i)
                .AutoSize = True
                ' CheckedChanged fires both for the button being cleared and for the one being
                ' set, so the handler rereads all three.
                AddHandler .CheckedChanged, AddressOf myRadioButtonCheckedChanged
            End With
        Next
        ' enable checkbox
        enableCheckBox = New CheckBox
        Me.Controls.Add(enableCheckBox)
        With enableCheckBox
            .Text = "Enable Tracer"
        End With
        ' frame to hold D2T controls
        myFrame = New MyFrameBox
        Me.Controls.Add(myFrame)
        With myFrame
            .Text = "Drive-2-Tune"
            .Visible = False
        End With
        ' color button 
        colorButton = New Button
        Me.Controls.Add(colorButton)
        AddHandler colorButton.Click, AddressOf colorButtonClick
        ' select file button 
        readFileButton = New Button
        ' The file button and the averages controls sit inside myFrame, so setupEnables can enable
        ' or disable them all through the frame.
        myFrame.Controls.Add(readFileButton)
        AddHandler readFileButton.Click, AddressOf readFileButton_Click
        label1 = New Label
        myFrame.Controls.Add(label1)
        numAvgLabel = New Label
        myFrame.Controls.Add(numAvgLabel)
        numAvgText = New MyTextBox
        myFrame.Controls.Add(numAvgText)
        AddHandler numAvgText.LostFocus, AddressOf numAvgTextLostFocus
        ' Size is set here, before Load, because loadData centers okButton and sizes myFrame from
        ' ClientSize.
        If myIndex = MY_INDEX_GRADIENT Then
            Me.ClientSize = New Point(370, 220)
        Else
            Me.ClientSize = New Point(420, 420)
        End If

    End Sub

    Private Sub numAvgTextLostFocus(sender As Object, e As EventArgs)
        If setupFlag = False Then
            Dim temp As Single
            ' Stores the box's SingleValue and rewrites the text in the box's F0 format, which
            ' loadData assigns.
            temp = numAvgText.SingleValue
            myGradient.numAverages = temp
            numAvgText.Text = Format(myGradient.numAverages, numAvgText.myFormat)
        End If
    End Sub

    Private Sub myRadioButtonCheckedChanged(sender As Object, e As EventArgs)
        If setupFlag = False Then
            ' Only the tracer layout records a type; in the gradient layout the radios are hidden
            ' and this only reapplies enables.
            If myIndex = MY_INDEX_TRACER Then
                If myRadioButton(0).Checked = True Then
                    myGradient.tracerType = TRACER_TYPE_REAL_TIME
                End If
                If myRadioButton(1).Checked = True Then
                    myGradient.tracerType = TRACER_TYPE_AFR
                End If
                If myRadioButton(2).Checked = True Then
                    myGradient.tracerType = TRACER_TYPE_DRIVE_2_TUNE
                End If
            End If
            setupEnables()
        End If
    End Sub

    Private Sub loadData()

        ' Both limits use myGradient.format, as do the four config boxes below.
        myLabel(0).Text = "Current Table Max " + myGradient.gridMax.ToString(myGradient.format)
        myLabel(1).Text = "Current Table Min " + myGradient.gridMin.ToString(myGradient.format)

        myLabel(0).Location = New Point(100, 10)
        myLabel(1).Location = New Point(100, myLabel(0).Bottom + 10)

        configlabel(0).Text = "Magnitude where the gradient is blue"
        configlabel(1).Text = "Magnitude where the gradient is red"
        configlabel(2).Text = "Lambda/AFR value where the gradient is blue"
        configlabel(3).Text = "Lambda/AFR value where the gradient is red"
        ' These texts must be set before setupGradientColors runs further down, since it parses
        ' them with CSng.
        configText(0).Text = Format(myGradient.minValue, myGradient.format)
        configText(1).Text = Format(myGradient.maxValue, myGradient.format)
        configText(2).Text = Format(myGradient.minLambdaValue, myGradient.format)
        configText(3).Text = Format(myGradient.maxLambdaValue, myGradient.format)

        Dim x As Boolean
        ' x is True for the gradient layout; each control below is shown in one layout and hidden
        ' in the other.
        If myIndex = MY_INDEX_GRADIENT Then
            'gradient
            x = True
            Me.Text = "Setup Gradient based on Table Magnitude"
        Else
            'tracer
            x = False
            Me.Text = "Setup Tracer"
        End If

        myLabel(0).Visible = x
        myLabel(1).Visible = x
        configlabel(0).Visible = x
        configText(0).Visible = x
        configlabel(1).Visible = x
        configText(1).Visible = x

        configlabel(2).Visible = Not x
        configText(2).Visible = Not x
        configlabel(3).Visible = Not x
        configText(3).Visible = Not x
        label1.Visible = Not x
        readFileButton.Visible = Not x
        enableCheckBox.Visible = Not x
        colorButton.Visible = Not x

        For i As Integer = 0 To UBound(myRadioButton)
            myRadioButton(i).Visible = Not x
        Next
        myFrame.Visible = Not x
        ' Applied after the loop, so the third radio button is hidden in both layouts.
        myRadioButton(2).Visible = False

        configText(0).Location = New Point(100, myLabel(1).Bottom + 20)
        configText(1).Location = New Point(100, configText(0).Bottom + 10)
        configlabel(0).Location = New Point(configText(0).Right + 10, configText(0).Top + 2)
        configlabel(1).Location = New Point(configText(0).Right + 10, configText(1).Top + 2)

        myRadioButton(0).Text = "Solid color tracer"
        myRadioButton(1).Text = "Color based on lambda/AFR value of the cell"
        myRadioButton(2).Text = "Drive-2-Tune"

        enableCheckBox.Location = New Point(100, 10)
        myRadioButton(0).Location = New Point(100, enableCheckBox.Bottom + 10)
        myRadioButton(1).Location = New Point(100, myRadioButton(0).Bottom + 10)
        myRadioButton(2).Location = New Point(100, myRadioButton(1).Bottom + 10)

        colorButton.BackColor = myGradient.tracerColor
        colorButton.Location = New Point(myRadioButton(0).Right + 10, myRadioButton(0).Top)

        configText(2).Location = New Point(100, myRadioButton(2).Bottom + 20)
        configText(3).Location = New Point(100, configText(2).Bottom + 10)
        configlabel(2).Location = New Point(configText(2).Right + 10, configText(2).Top + 2)
        configlabel(3).Location = New Point(configText(3).Right + 10, configText(3).Top + 2)

        ' Centers okButton horizontally and keeps it 10 pixels above the bottom of the client area
        ' set in New.
        okButton.Location = New Point((Me.ClientSize.Width - okButton.Width) / 2, Me.ClientSize.Height - okButton.Height - 10)

        'frame
        myFrame.Location = New Point(100, configlabel(3).Bottom + 20)
        myFrame.Size = New Point(Me.ClientSize.Width - 110, 170)
        ' Hidden again after the loop above set it, so the frame is hidden in both layouts once
        ' loadData finishes.
        myFrame.Visible = False
        label1.AutoSize = True
        label1.Text = "In order to read lambda/AFR from a .csv file the file" + vbNewLine +
            "must include at a minimum lambda/AFR,target lambda/AFR," + vbNewLine +
            "lambda/AFR STF, rpm and load." + vbNewLine + vbNewLine +
            "The engine configuration must be exaclty the same" + vbNewLine +
            "as when the data was stored."
        label1.Location = New Point(10, 20)

        readFileButton.AutoSize = True
        readFileButton.Text = "Read lambda/AFR data from .csv file"

        With numAvgLabel
            .AutoSize = True
            .Text = "Minimum number of lambda/AFR averages:"
        End With
        With numAvgText
            .TextAlign = HorizontalAlignment.Center
            .Width = 50
            .myFormat = "F0"
            .myMinValue = 1
            .myMaxValue = 60000
            .myValue = myGradient.numAverages
            .Text = Format(.myValue, .myFormat)
        End With
        numAvgLabel.Location = New Point(10, label1.Bottom + 10)
        numAvgText.Location = New Point(numAvgLabel.Right + 10, (numAvgLabel.Top - LabelToTextBoxOffset))
        readFileButton.Location = New Point((myFrame.Width - readFileButton.Width) / 2, numAvgLabel.Bottom + 10)

        ' Must follow the configText assignments; it parses boxes 0 and 1 in the gradient layout,
        ' or boxes 2 and 3 for the tracer.
        setupGradientColors()

        ' set check marks depending on setting
        If myIndex = MY_INDEX_TRACER Then
            ' A tracerType matching none of the three cases leaves every radio unchecked, which
            ' setupEnables then treats like a non-solid choice.
            Select Case myGradient.tracerType
                Case TRACER_TYPE_REAL_TIME
                    myRadioButton(0).Checked = True
                Case TRACER_TYPE_AFR
                    myRadioButton(1).Checked = True
                Case TRACER_TYPE_DRIVE_2_TUNE
                    myRadioButton(2).Checked = True
            End Select
            If myGradient.tracerEnable = True Then
                enableCheckBox.Checked = True
            Else
                enableCheckBox.Checked = False
            End If
        End If


    End Sub


    Private Sub setupEnables()
        Dim enable As Boolean
        If setupFlag = False Then
            ' Solid color (radio 0) disables the lambda bounds and enables the color button; any
            ' other state, including none checked as in the gradient layout, does the reverse.
            If myRadioButton(0).Checked = True Then
                enable = False
            Else
                enable = True
            End If
            configText(2).Enabled = enable
            configText(3).Enabled = enable
            configlabel(2).Enabled = enable
            configlabel(3).Enabled = enable
            colorButton.Enabled = Not enable
            ' Only the Drive-2-Tune choice enables the frame, and with it the file button and the
            ' averages box.
            If myRadioButton(2).Checked = True Then
                myFrame.Enabled = True
            Else
                myFrame.Enabled = False
            End If
            ' Repaints so OnPaint shows or hides the scale for the new type.
            Me.Refresh()
        End If
    End Sub

    Private Sub setupGradientColors()
        ' setup gradient data
        If myIndex = MY_INDEX_GRADIENT Then
            ' CSng throws InvalidCastException on text that is not a number, and nothing here
            ' catches it.
            myGradientColor(0).value = CSng(configText(0).Text)
            myGradientColor(4).value = CSng(configText(1).Text)
        Else
            myGradientColor(0).value = CSng(configText(2).Text)
            myGradientColor(4).value = CSng(configText(3).Text)
        End If
        Dim temp As Single
        ' Example: ends 0.8 and 1.2 give a step of 0.1, so stops 1 to 3 become 0.9, 1.0 and 1.1; a
        ' red end below the blue end gives a negative step and a descending scale.
        temp = (myGradientColor(4).value - myGradientColor(0).value) / 4
        myGradientColor(1).value = myGradientColor(0).value + temp
        myGradientColor(2).value = myGradientColor(0).value + temp * 2
        myGradientColor(3).value = myGradientColor(0).value + temp * 3
        Me.Refresh()
    End Sub

    Private Sub configTextLostFocus(sender As Object, e As EventArgs)
        If setupFlag = False Then
            ' Recomputes from whichever pair of boxes the layout uses, whichever box lost focus.
            setupGradientColors()
        End If
    End Sub

    Private Sub okButton_Click(sender As Object, e As EventArgs) Handles okButton.Click
        ' Text converts to Single implicitly, so non-numeric text throws here, before Close, and
        ' the form stays open.
        myGradient.minValue = configText(0).Text
        myGradient.maxValue = configText(1).Text
        myGradient.minLambdaValue = configText(2).Text
        myGradient.maxLambdaValue = configText(3).Text
        ' If no radio is checked, tracerType keeps its previous value.
        If myRadioButton(0).Checked = True Then
            myGradient.tracerType = TRACER_TYPE_REAL_TIME
        End If
        If myRadioButton(1).Checked = True Then
            myGradient.tracerType = TRACER_TYPE_AFR
        End If
        If myRadioButton(2).Checked = True Then
            myGradient.tracerType = TRACER_TYPE_DRIVE_2_TUNE
        End If
        If enableCheckBox.Checked = True Then
            myGradient.tracerEnable = True
        Else
            myGradient.tracerEnable = False
        End If
        Me.Close()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' Nothing is drawn until the Load handler has cleared setupFlag.
        If setupFlag = False Then
            Dim xPix As Integer
            Dim yPix As Single
            Dim temp As String
            Dim myStringSize As SizeF
            Dim myBrush As System.Drawing.Drawing2D.LinearGradientBrush
            Dim myPen As Pen

            ' This first brush is replaced inside the loop; when the scale is skipped it is only
            ' disposed at the end.
            myBrush = New System.Drawing.Drawing2D.LinearGradientBrush(
                  New Point(0, 10), New Point(200, 10), myGradientColor(4).rgb, myGradientColor(3).rgb)

            myPen = New Pen(myBrush)
            Dim myFlag As Boolean
            myFlag = True
            ' The gradient layout always draws the scale; the tracer layout skips it when
            ' tracerType equals TRACER_REAL_TIME.
            If myIndex = MY_INDEX_TRACER Then
                If myGradient.tracerType = TRACER_REAL_TIME Then
                    myFlag = False
                End If
            End If
            If myFlag = True Then
                ' Four equal bands fill the height less 20 pixels of margin; for the 220-pixel
                ' gradient window yPix is 50, giving bands starting at y 10, 60, 110 and 160.
                yPix = (ClientSize.Height - 20) / 4
                xPix = 35
                For i As Integer = 0 To 3
                    myBrush.Dispose()
                    ' The brush's gradient spans yPix pixels from y 10 and repeats beyond that,
                    ' and each band starts at 10 + yPix*i, so every band shows the full blend from
                    ' stop i to stop i+1.
                    myBrush = New System.Drawing.Drawing2D.LinearGradientBrush(
                        New Point(10, 10), New Point(10, 10 + yPix), myGradientColor(i).rgb, myGradientColor(i + 1).rgb)
                    e.Graphics.FillRectangle(myBrush, 10, yPix * i + 10, xPix, yPix)
                    temp = Format(myGradientColor(i).value, myGradient.format)
                    myStringSize = e.Graphics.MeasureString(temp, Me.Font)
                    ' Each band is labeled with its starting stop value, placed to the right of
                    ' the 35-pixel bar near the band's top.
                    e.Graphics.DrawString(temp, Me.Font, System.Drawing.Brushes.Black, (xPix + myStringSize.Width / 2), yPix * i + myStringSize.Height / 2 + 1)
                Next
                temp = Format(myGradientColor(4).value, myGradient.format)
                myStringSize = e.Graphics.MeasureString(temp, Me.Font)
                ' Stop 4's value goes at the bottom, y = yPix*4 - 1, which is 199 for the
                ' 220-pixel window.
                e.Graphics.DrawString(temp, Me.Font, System.Drawing.Brushes.Black, (xPix + myStringSize.Width / 2), yPix * 4 - 1)
            End If
            myBrush.Dispose()
            myPen.Dispose()
        End If

    End Sub
    ''' <summary>
    ''' Returns False when the dialog is cancelled, and otherwise the result of the last file read.
    ''' </summary>
    Private Function openFile() As Boolean
        Dim dlg_file As System.Windows.Forms.OpenFileDialog
        Dim myReturn As Boolean
        Dim i As Integer

        dlg_file = New System.Windows.Forms.OpenFileDialog
        myReturn = False
        dlg_file.InitialDirectory = directoryForCsv
        dlg_file.Title = "File to Overlay"
        dlg_file.Filter = "Text Files (*.csv)|*.csv|All Files (*.*)|*.*"
        ' Several files can be picked, but each one is read into the same rawData in turn.
        dlg_file.Multiselect = True
        If dlg_file.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            i = 0
            For Each myfilename As String In dlg_file.FileNames
                ' Remembered so the next dialog opens in the folder of the last file read.
                directoryForCsv = System.IO.Path.GetDirectoryName(myfilename)
                ' SafeFileNames is in the same order as FileNames, so index i pairs each path with
                ' its bare name; each call replaces rawData, so only the last file's rows remain.
                myReturn = ReadDataFromFile(myfilename, dlg_file.SafeFileNames(i))
                i = i + 1
                If Not myReturn Then
                    MsgBox("File Error! " + myfilename, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, msgBoxTitle)
                End If
            Next
        End If
        Return myReturn
    End Function

    Public Function ReadDataFromFile(ByVal FileName As String, ByVal FileNameNoPath As String) As Boolean
        Me.Cursor = Cursors.WaitCursor
        Dim colCount As Long
        Dim col As Long
        Dim row As Long
        Dim myReturn As Boolean
        Dim rowCount As Integer

        rowCount = 0

        Dim s() As String
        Try
            Using sr As New System.IO.StreamReader(FileName)
                ' Lines are split on carriage return only, so with CRLF endings every line after
                ' the first keeps a leading line feed.
                s = sr.ReadToEnd.Split(vbCr)
            End Using
        Catch ex As Exception
            ' On a read failure s becomes one empty line, which leads to nameCount -1, empty
            ' arrays, the no-usable-data message and a False return.
            ReDim s(0)
            s(0) = ""
            MsgBox(ex.Message, vbOKOnly + vbCritical, msgBoxTitle)
        End Try


        Dim rowMin As Long
        Dim myString() As String
        rowMin = 1

        Dim rowMax As Integer
        ' rowMax is the number of lines after the header, less one. Example: "a,b", "1,2" and
        ' "3,4", each ending in a carriage return, split into 4 pieces, so rowMax is 2 and rows 0
        ' to 2 read pieces 1 to 3; the final empty piece has one field instead of two and is
        ' rejected.
        rowMax = UBound(s) - rowMin

        myString = Split(s(0), ",")

        Dim nameCount As Integer
        Dim colMax As Integer
        ' nameCount ends as the number of non-blank header cells less one: the top index of
        ' rawData.name and of the first dimension of rawData.data.
        nameCount = -1
        colMax = UBound(myString)
        For colCount = 0 To colMax
            If Trim(myString(colCount)) <> "" Then
                nameCount = nameCount + 1
            End If
        Next colCount
        myReturn = False

        ' Sized for every line; rejected rows leave unused slots beyond points.
        ReDim rawData.data(nameCount, rowMax)
        ReDim rawData.name(nameCount)

        Dim rollOver() As Integer
        ReDim rollOver(nameCount)
        ' setup set column names
        col = 0
        For colCount = 0 To UBound(myString)
            If Trim(myString(colCount)) <> "" Then
                rawData.name(col) = myString(colCount)
                ' rollOver maps a kept column to its position in the file. Example: the header
                ' "RPM,,Lambda" gives colMax 2, nameCount 1 and rollOver {0, 2}.
                rollOver(col) = colCount
                col = col + 1
            End If
        Next colCount
        ' assign data
        rawData.points = -1
        For row = 0 To rowMax
            Dim myString1() As String
            myString1 = Split(s(row + rowMin), ",")
            Dim test() As String
            test = Split(s(row + rowMin), ",")
            ' A row is kept only when it has exactly as many fields as the header; other rows are
            ' skipped without a message.
            If UBound(myString1) = colMax Then
                For col = 0 To nameCount
                    ' set column data read from file
                    Try
                        ' Accepted rows are packed at points + 1, so data has no gaps; a cell CSng
                        ' cannot convert is stored as 0.
                        rawData.data(col, rawData.points + 1) = CSng(myString1(rollOver(col)))
                    Catch
                        rawData.data(col, rawData.points + 1) = 0
                    End Try

                Next col
                rawData.points = rawData.points + 1
                rawData.fileName = FileName
                rawData.fileNameNoPath = FileNameNoPath
                myReturn = True
            Else

            End If
        Next row
        Me.Cursor = Cursors.Default
        ' Only a header with no named column gets this message; a file with a good header but no
        ' accepted row just returns False.
        If nameCount < 0 Then
            MsgBox("File: " + FileName + " Contains no usable data!", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, msgBoxTitle)
        End If
        Return myReturn
    End Function

    Private Sub colorButtonClick(sender As Object, e As EventArgs)
        Dim cl As ColorDialog
        Dim c As Color
        cl = New ColorDialog
        ' The dialog opens on the current tracer color.
        cl.Color = myGradient.tracerColor

        If cl.ShowDialog() = Windows.Forms.DialogResult.OK Then
            c = cl.Color
        Else
            c = myGradient.tracerColor
        End If
        cl.Dispose()
        ' Only a changed color is stored; on cancel c equals the current color, so nothing
        ' changes.
        If c <> myGradient.tracerColor Then
            myGradient.tracerColor = c
            colorButton.BackColor = c
        End If
    End Sub

    Private Sub readFileButton_Click(sender As Object, e As EventArgs)
        Dim rpmColumn As Integer
        Dim mapKpaColumn As Integer
        Dim tpsColumn As Integer
        Dim lambdaColumn As Integer
        Dim loadColumn As Integer
        Dim lambdaDesColumn As Integer
        Dim lambdaStfColumn As Integer
        Dim kpaFlag As Boolean
        Dim nameString As String
        rpmColumn = -1
        mapKpaColumn = -1
        tpsColumn = -1
        lambdaColumn = -1
        loadColumn = -1
        lambdaStfColumn = -1
        lambdaDesColumn = -1
        kpaFlag = True
        Dim rtrnFlag As Boolean
        Dim myFlag As Boolean

        ' True only if the last file chosen gave at least one accepted row; a cancelled dialog
        ' leads to the Invalid File message below.
        rtrnFlag = openFile()
        nameString = ""

        If rtrnFlag = True Then
            myFlag = False
            For i = 0 To UBound(rawData.name)
                If myFlag = False Then
                    ' Names are listed two to a line, the first followed by tabs and the second by
                    ' a newline, for the super-user message.
                    nameString = nameString + CStr(i) + " " + rawData.name(i) + vbTab + vbTab
                    myFlag = True
                Else
                    nameString = nameString + CStr(i) + " " + rawData.name(i) + vbNewLine
                    myFlag = False
                End If
                ' Headers must match exactly, including case and spacing. When a file has both a
                ' lambda and an AFR column, both target columns, or both MAP columns, the later
                ' one wins, and kpaFlag follows the later MAP column.
                Select Case rawData.name(i)
                    Case "RPM"
                        rpmColumn = i
                    Case "MAP (kPa)"
                        mapKpaColumn = i
                        kpaFlag = False
                    Case "MAP (psi)"
                        mapKpaColumn = i
                        kpaFlag = True
                    Case "TPS (%)"
                        tpsColumn = i
                    Case "Measured Lambda #1"
                        lambdaColumn = i
                    Case "Measured AFR #1"
                        lambdaColumn = i
                    Case "MAF Load (gram/rev)"
                        loadColumn = i
                    Case "Lambda/AFR STF #1 (%)"
                        lambdaStfColumn = i
                    Case "Target Lambda"
                        lambdaDesColumn = i
                    Case "Target AFR"
                        lambdaDesColumn = i
                End Select
            Next
            nameString = nameString + vbNewLine
            nameString = nameString + "RPM " + CStr(rpmColumn) + vbNewLine
            nameString = nameString + "TPS " + CStr(tpsColumn) + vbNewLine
            nameString = nameString + "MAP " + CStr(mapKpaColumn) + vbNewLine
            nameString = nameString + "Lambda " + CStr(lambdaColumn) + vbNewLine
            nameString = nameString + "MAF " + CStr(loadColumn) + vbNewLine
            nameString = nameString + "STF " + CStr(lambdaStfColumn) + vbNewLine
            If superUserFlag = True Then
                MsgBox(nameString)
            End If
            rtrnFlag = False
            ' A required column is found when its index is 0 or later; -1 means it is missing.
            If rpmColumn >= 0 And lambdaColumn >= 0 And lambdaStfColumn >= 0 And lambdaDesColumn >= 0 Then
                ' Besides the four columns always needed, only the load column for the engine's
                ' loadType is required; a loadType outside these three cases rejects the file.
                Select Case engineData.loadType
                    Case LOAD_TYPE_TPS
                        If tpsColumn >= 0 Then
                            rtrnFlag = True
                        End If
                    Case LOAD_TYPE_MAP
                        If mapKpaColumn >= 0 Then
                            rtrnFlag = True
                        End If
                    Case LOAD_TYPE_MAF
                        If loadColumn >= 0 Then
                            rtrnFlag = True
                        End If
                End Select
            End If
            If rtrnFlag = True Then
                ' we have a useable csv file
                Dim maxRow As Integer
                Dim rpm() As Single
                Dim load() As Single
                Dim lambda() As Single
                Dim lambdaDes() As Single
                Dim lambdaStf() As Single
                ' Rows 0 to points are read, and data holds only accepted rows, in file order.
                maxRow = rawData.points
                ReDim rpm(maxRow)
                ReDim load(maxRow)
                ReDim lambda(maxRow)
                ReDim lambdaDes(maxRow)
                ReDim lambdaStf(maxRow)

                For row = 0 To maxRow
                    rpm(row) = rawData.data(rpmColumn, row)
                    Select Case engineData.loadType
                        Case LOAD_TYPE_TPS
                            ' Scales load onto the loadArray breakpoints; for example, TPS 45.5
                            ' becomes 455.
                            load(row) = rawData.data(tpsColumn, row) * 10
                        Case LOAD_TYPE_MAP
                            load(row) = rawData.data(mapKpaColumn, row) * 100
                            If kpaFlag = False Then
                                ' MAP is multiplied by 100, and kPa readings are further
                                ' multiplied by this factor while psi readings are not. Example:
                                ' 100 kPa gives 10000, then about 1450.4.
                                load(row) = load(row) * 0.14503824327658524
                            End If
                        Case LOAD_TYPE_MAF
                            load(row) = rawData.data(loadColumn, row) * 100
                    End Select
                    lambda(row) = rawData.data(lambdaColumn, row)
                    lambdaStf(row) = rawData.data(lambdaStfColumn, row)
                    lambdaDes(row) = rawData.data(lambdaDesColumn, row)
                Next

                ' Totals, counts and factors are cleared over lambdaArray's bounds before
                ' accumulating, so an earlier file leaves nothing behind.
                For row = 0 To UBound(lambdaArray, 1)
                    For col = 0 To UBound(lambdaArray, 2)
                        lambdaArrayTotal(row, col) = 0
                        lambdaArrayCounts(row, col) = 0
                        lambdaArrayFactor(row, col) = 0
                    Next
                Next
                ' now that we have scanned data do the count for each rpm and load

                ' count
                For row = 0 To maxRow
                    Dim rpmIndex1 As Integer
                    Dim rpmIndex2 As Integer
                    Dim loadIndex1 As Integer
                    Dim loadIndex2 As Integer
                    rpmIndex1 = 0
                    rpmIndex2 = 0
                    ' For an ascending rpmArray, the scan leaves rpmIndex1 at the last breakpoint
                    ' below the rpm and rpmIndex2 one above it. Example: breakpoints 1000, 2000
                    ' and 3000 with rpm 2500 give 1 and 2; rpm 500 gives 0 and 0; rpm 3500 gives 2
                    ' and 3, and the 3 is clamped to 2 below.
                    For rpmIndex = 0 To UBound(arrayData.rpmArray)
                        If rpm(row) > arrayData.rpmArray(rpmIndex) Then
                            rpmIndex1 = rpmIndex
                            rpmIndex2 = rpmIndex + 1
                        End If
                    Next
                    If rpmIndex2 > UBound(arrayData.rpmArray) Then
                        rpmIndex2 = UBound(arrayData.rpmArray)
                    End If
                    loadIndex1 = 0
                    loadIndex2 = 0
                    For loadIndex = 0 To UBound(arrayData.loadArray)
                        If load(row) > arrayData.loadArray(loadIndex) Then
                            loadIndex1 = loadIndex
                            loadIndex2 = loadIndex + 1
                        End If
                    Next
                    If loadIndex2 > UBound(arrayData.loadArray) Then
                        loadIndex2 = UBound(arrayData.loadArray)
                    End If

                    ' Load indexes are flipped, so the second index of the lambda arrays counts
                    ' down from the highest load breakpoint; with five breakpoints, index 1
                    ' becomes 3.
                    loadIndex1 = UBound(arrayData.loadArray) - loadIndex1
                    loadIndex2 = UBound(arrayData.loadArray) - loadIndex2
                    ' Each sample is added to all four surrounding cells; at a clamped edge, two
                    ' calls hit the same cell, which then takes the sample twice.
                    computeSum(rpmIndex1, loadIndex1, lambda(row), lambdaDes(row), lambdaStf(row))
                    computeSum(rpmIndex2, loadIndex1, lambda(row), lambdaDes(row), lambdaStf(row))
                    computeSum(rpmIndex1, loadIndex2, lambda(row), lambdaDes(row), lambdaStf(row))
                    computeSum(rpmIndex2, loadIndex2, lambda(row), lambdaDes(row), lambdaStf(row))
                Next
                ' finaly find lambdaArray
                For row = 0 To UBound(lambdaArray, 1)
                    For col = 0 To UBound(lambdaArray, 2)
                        ' Cells that no sample reached are marked -1 in both lambdaArray and
                        ' lambdaArrayFactor; the others hold the mean lambda and the mean factor.
                        If lambdaArrayCounts(row, col) = 0 Then
                            lambdaArray(row, col) = -1
                            lambdaArrayFactor(row, col) = -1
                        Else
                            lambdaArray(row, col) = lambdaArrayTotal(row, col) / lambdaArrayCounts(row, col)
                            lambdaArrayFactor(row, col) = lambdaArrayFactor(row, col) / lambdaArrayCounts(row, col)
                        End If
                    Next
                Next
            Else
                frmMain.myMsgBox("The csv file must contain rpm, load, lambda, target lambda and lambda stf ", myMsgBoxType.Ok, False)
            End If
        Else
            frmMain.myMsgBox("Invalid File", myMsgBoxType.Ok, False)
        End If

    End Sub
    ''' <summary>
    ''' Adds one sample to a cell: lambda into the total, one into the count, and a factor that
    ''' combines the relative lambda error with the STF percentage offset. Example: lambda 0.88,
    ''' target 0.80 and STF 105 give 1 + 0.1 + 0.05 = 1.15. A target of 0 makes the Single division
    ''' give an infinite or NaN factor instead of throwing.
    ''' </summary>
    Private Sub computeSum(ByVal rpmIndex As Integer, ByVal loadIndex As Integer, ByVal lam As Single, ByVal lamDes As Single, ByVal stf As Single)
        Dim myFactor As Single
        lambdaArrayTotal(rpmIndex, loadIndex) = lambdaArrayTotal(rpmIndex, loadIndex) + lam
        lambdaArrayCounts(rpmIndex, loadIndex) = lambdaArrayCounts(rpmIndex, loadIndex) + 1
        myFactor = 1 + ((lam - lamDes) / lamDes) + ((stf - 100.0) / 100.0)
        lambdaArrayFactor(rpmIndex, loadIndex) = lambdaArrayFactor(rpmIndex, loadIndex) + myFactor
    End Sub

End Class
