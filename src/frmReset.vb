''' <summary>
''' Runs ECU maintenance commands from one form: EEPROM reset, input/output reset, data acquisition
''' dump and format, reboot and FRAM erase. Each button handler first checks preconditions, such as
''' the ECU being online or the user confirming, and then calls a shared module routine. The result
''' is shown in dumpLabel or in a message box. Loading the form closes the main form's other
''' windows, and disposing it calls SetupAllWindows to restore them, so the two handlers work as a
''' pair. The dump streams the acquisition directory and then every page into a text file, keeping
''' the UI alive with DoEvents.
''' </summary>
Public Class frmReset
    Dim cancelFlag As Boolean
    ''' <summary>
    ''' Pairs with the CloseAllWindows call in Load, so the main form's windows come back whenever
    ''' this form goes away.
    ''' </summary>
    Private Sub frmReset_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        frmMain.SetupAllWindows()
    End Sub
    Private Sub frmReset_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.ClientSize = New System.Drawing.Point(700, 450)
        Me.Text = "ECU Diagnostics/Reset"
        ' Centres the form horizontally over frmMain. Vertically it sits below frmMain's title bar
        ' and borders (outer height minus client height), plus 50 pixels.
        Dim xPos As Integer = frmMain.Left + (frmMain.Width - Me.Width) / 2
        Dim yPos As Integer = frmMain.Top + (frmMain.Height - frmMain.ClientRectangle.Height) + 50
        Me.Left = xPos
        Me.Top = yPos
        frmMain.CloseAllWindows()

        Button1.Text = "Reset EEprom:"
        Button2.Text = "Reset Inputs/Outputs:"
        Button3.Text = "Dump Data Acquisition:"
        Button4.Text = "Reboot ECU:"
        Button5.Text = "Format Data Acquisiton:"
        Button6.Text = "Reset FRAM"

        Button1.AutoSize() = True
        Button2.AutoSize() = True
        Button3.AutoSize() = True
        Button4.AutoSize() = True
        Button5.AutoSize() = True
        Button6.AutoSize() = True

        Button1.TextAlign = ContentAlignment.MiddleCenter
        Button2.TextAlign = ContentAlignment.MiddleCenter
        Button3.TextAlign = ContentAlignment.MiddleCenter
        Button4.TextAlign = ContentAlignment.MiddleCenter
        Button5.TextAlign = ContentAlignment.MiddleCenter
        Button6.TextAlign = ContentAlignment.MiddleCenter

        ' Every button takes Button2's width so all six line up in one column.
        Button1.Width = Button2.Width
        Button3.Width = Button2.Width
        Button4.Width = Button2.Width
        Button5.Width = Button2.Width
        Button6.Width = Button2.Width

        WarningLabel.Font = New Font("Arial", fontSize10, FontStyle.Bold)

        WarningLabel.Text = "Warning:" & vbCrLf

        ' The warning line's wording depends on monitorModeFlag: values 2 and 1 have their own
        ' text, and any other value falls to the default.
        Select Case monitorModeFlag
            Case 2
                WarningLabel.Text &= "  Only use this a directed by Fenmedor"
            Case 1
                WarningLabel.Text &= "  Only use this a directed by Prinerel"
            Case Else
                WarningLabel.Text &= "  Only use this a directed by Contoso Engine Management"
        End Select
        WarningLabel.Text &= " or one of their representatives!"
        WarningLabel.Location = New Point(10, 10)
        WarningLabel.AutoSize = True


        Label1.Text = "This will erase all configuration data and reset the ECU to a factory state."
        Label3.Text = "This will create a Data Acquisition Dump Flle. It takes about 5 min."
        Label2.Text = "This will reset all the Digital Inputs, Digital Outputs and Analog Inputs."
        Label4.Text = "This will restart the ECU. Please save all data before you do this!"
        Label5.Text = "This will attempt erase all the data."
        Label6.Text = "This will set FRAM to 0."

        ' Buttons sit in rows 50 pixels apart. Button5 takes the 250 row and Button4 the 300 row,
        ' so screen order differs from the numbering, and each label below uses the same row as
        ' its button.
        Button1.Location = New Point(10, 100)
        Button2.Location = New Point(10, 150)
        Button3.Location = New Point(10, 200)
        Button5.Location = New Point(10, 250)
        Button4.Location = New Point(10, 300)
        Button6.Location = New Point(10, 350)

        ' Labels start 10 pixels to the right of the shared button column, offset vertically by
        ' LabelToTextBoxOffset to line up with the button text.
        Dim startx As Integer = Button3.Right
        Label1.Location = New Point(startx + 10, 100 + LabelToTextBoxOffset)
        Label2.Location = New Point(startx + 10, 150 + LabelToTextBoxOffset)
        Label3.Location = New Point(startx + 10, 200 + LabelToTextBoxOffset)
        Label5.Location = New Point(startx + 10, 250 + LabelToTextBoxOffset)
        Label4.Location = New Point(startx + 10, 300 + LabelToTextBoxOffset)
        Label6.Location = New Point(startx + 10, 350 + LabelToTextBoxOffset)

        ' Input/output reset, dump and format need a valid password. EEPROM reset and reboot stay
        ' enabled either way.
        Button2.Enabled = passwordValidFlag
        Button3.Enabled = passwordValidFlag
        Button5.Enabled = passwordValidFlag

        Label2.Enabled = passwordValidFlag
        Label3.Enabled = passwordValidFlag
        Label5.Enabled = passwordValidFlag

        ' Only super users see the FRAM row. dumpLabel moves one row down to sit below Button6
        ' when that row is visible.
        If superUserFlag Then
            Label6.Visible = True
            Button6.Visible = True
            dumpLabel.Location = New Point(10, 400)
        Else
            Label6.Visible = False
            Button6.Visible = False
            dumpLabel.Location = New Point(10, 350)
        End If

        dumpLabel.Text = ""
    End Sub
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        dumpLabel.Text = ""
        If ecuOnline Then
            dataAcquisitionDump()
        Else
            frmMain.myMsgBox("ECU must be online!", myMsgBoxType.Ok, False)
        End If
    End Sub
    ''' <summary>
    ''' Writes dataAcqDump.txt in iniDirectory. First come the directory values, 16 per line. After
    ''' a blank line, each page follows as one line: the page number, then 128 big-endian 16-bit
    ''' words. A read that fails nine times in a row stops the dump with an error.
    ''' </summary>
    Sub dataAcquisitionDump()
        Dim err As Boolean
        Dim msgLog As String
        Dim mFilename As String = iniDirectory + "dataAcqDump.txt"
        Dim s As String
        Dim errFlag As Boolean

        ' cancelFlag is cleared on every run so an earlier cancel cannot end this dump at once.
        cancelFlag = False

        frmMain.Cursor = Cursors.WaitCursor
        Button3.Enabled = False

        Using sw As New System.IO.StreamWriter(mFilename)

            ' A True result counts as a successful read. errFlag is set when the directory read
            ' fails, so the page loop below is skipped entirely.
            err = ReadDataAcqDirectory()
            errFlag = Not err
            If err Then
                ' Steps by 16 and stops 15 short of the upper bound, so only full lines of 16 are
                ' written. For example, bounds 0..63 give lines starting at 0, 16, 32 and 48.
                For i = 0 To UBound(dataAcquisitionDirectory) - 15 Step 16
                    s = ""
                    For j = i To i + 15
                        s &= pad(dataAcquisitionDirectory(j).ToString("F0"), 6)
                    Next
                    sw.WriteLine(s)
                Next
            End If

            Dim startPage As UInt16 = 0
            ' Pages 0 through &H7FFF are read, which is 32768 pages, so the label shows "of 32767"
            ' at most.
            Dim maxPage As UInt16 = &H7FFF
            ' The main form's timer is paused for the whole dump and re-enabled only after the
            ' file is closed.
            frmMain.Timer1.Enabled = False
            s = ""
            sw.WriteLine(s)
            Dim thisPage As UInt16 = 0
            Dim doneFlag As Boolean = False
            Dim ErrCnt As UInt16 = 0
            Dim x As Integer

            Application.DoEvents()
            dumpLabel.Visible = True
            Do While Not doneFlag And Not errFlag And Not cancelFlag
                dumpLabel.Text = " Page " & thisPage.ToString("F0") & " of " & maxPage.ToString("F0")
                ' The low byte of the current retry count goes with each page request. On failure
                ' the same page is requested again with the count one higher.
                err = ReadDataAcqPage(thisPage, LowByteUI(ErrCnt))
                If err Then

                    ' A page that only succeeded after retries gets its failure count written
                    ' after the page number.
                    If ErrCnt > 0 Then
                        s = pad(thisPage.ToString("F0"), 6) & "ErrorCount " & pad(ErrCnt.ToString("F0"), 6)
                    Else
                        s = pad(thisPage.ToString("F0"), 6)
                    End If
                    ' The outer loop walks the 256-byte page in 16-byte blocks, and the inner loop
                    ' combines byte pairs high-first. For example, bytes 1 and 2 give 1*256+2 =
                    ' 258.
                    For x = 0 To 255 Step 16
                        For y = x To x + 15 Step 2
                            s &= pad(Format(dataAcquisitionPage(y) * 256 + dataAcquisitionPage(y + 1), "F0"), 7)

                        Next
                    Next
                    sw.WriteLine(s)
                    ' A page whose leading bytes are all zero is followed by a "PageBreak" marker
                    ' line.
                    If dataAcquisitionPage(0) = 0 And dataAcquisitionPage(1) = 0 And dataAcquisitionPage(1) = 0 And dataAcquisitionPage(2) = 0 And dataAcquisitionPage(3) = 0 Then
                        sw.WriteLine("PageBreak")
                    End If
                    thisPage += 1
                    ErrCnt = 0
                    If thisPage = maxPage + 1 Then
                        doneFlag = True
                    End If
                Else
                    Debug.Print("error Count " & CStr(ErrCnt) & " page " & CStr(thisPage))
                    ErrCnt += 1
                    ' Nine consecutive failures on one page (ErrCnt reaching 9) set errFlag and
                    ' end the loop.
                    If ErrCnt > 8 Then
                        thisPage += 1
                        ErrCnt = 0
                        errFlag = True
                    End If
                End If
                ' Lets the page label repaint and other events run between page reads.
                Application.DoEvents()

            Loop
            sw.Close()
        End Using
        frmMain.Cursor = Cursors.Default
        Button3.Enabled = True
        ' The error outcome is checked before the cancel outcome, so a run that both failed and
        ' was cancelled reports the error.
        If errFlag Then
            msgLog = "Data Acquisition Dump - Error!" + vbCrLf + "File: " + mFilename
            dumpLabel.Text = msgLog
            System.Media.SystemSounds.Asterisk.Play()
        Else
            If cancelFlag Then
                msgLog = "Data Acquisition Dump - Cancled!" + vbCrLf + "File: " + mFilename
                dumpLabel.Text = msgLog
                System.Media.SystemSounds.Asterisk.Play()
            Else
                msgLog = "Data Acquisition Dump - Done!" + vbCrLf + "File: " + mFilename
                dumpLabel.Text = msgLog
                System.Media.SystemSounds.Asterisk.Play()
            End If
        End If
        frmMain.Timer1.Enabled = True

    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim ans As myMsgBoxAnswer
        ans = frmMain.myMsgBox("Be sure to save your tuning file to the PC before continuing." & vbCrLf &
                     "Proceed with Reset EEprom?", myMsgBoxType.YesNo, False)
        If ans = myMsgBoxAnswer.Yes Then
            dumpLabel.Text = "Resetting eeprom - Please Wait"
            Dim err As Boolean
            ' A True result means success. The ECU is marked offline afterwards whatever the
            ' outcome, and the status bar is refreshed to show it.
            err = sendResetEeprom()
            ecuOnline = False
            frmMain.UpdateStatusBar()
            If err Then
                dumpLabel.Text = "Reset eeprom done!"
            Else
                dumpLabel.Text = "Reset eeprom error!"
            End If
        Else
            dumpLabel.Text = "Command aborted!"
        End If
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If ecuOnline Then
            Dim ans As myMsgBoxAnswer
            ans = frmMain.myMsgBox("Be sure to save your tuning file to the PC before continuing." & vbCrLf &
                         "Proceed with Reset Inputs/Outputs?", myMsgBoxType.YesNo, False)
            If ans = myMsgBoxAnswer.Yes Then
                resetInsAndOuts()
                dumpLabel.Text = "Digital Inputs, Digital Outputs and Analog Inputs Reset!"
            Else
                dumpLabel.Text = "Command aborted!"
            End If
        Else
            frmMain.myMsgBox("ECU must be online!", myMsgBoxType.Ok, False)
        End If
    End Sub
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        If ecuOnline Then
            ' After a reboot command the ECU is treated as offline until the connection is
            ' established again.
            SendReboot()
            ecuOnline = False
            frmMain.UpdateStatusBar()
        Else
            frmMain.myMsgBox("ECU must be online!", myMsgBoxType.Ok, False)
        End If
    End Sub
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        If ecuOnline Then
            Dim err As Boolean
            Dim ans As myMsgBoxAnswer
            ans = frmMain.myMsgBox("Are you sure you want to format? All data will be erased.", myMsgBoxType.YesNo, False)
            If ans = myMsgBoxAnswer.Yes Then
                ' The erase only starts here, and the label sends the user to the data acquisition
                ' window to watch the format finish.
                err = DataAcqBulkErase()
                dumpLabel.Text = "Please Open the Data Acquisition Window and wait for format"
            Else
                dumpLabel.Text = "Command aborted!"
            End If
        Else
            frmMain.myMsgBox("ECU must be online!", myMsgBoxType.Ok, False)
        End If
    End Sub
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        Dim err As Boolean
        ' No online check is made here. A True result means OK, and both outcomes tell the user to
        ' cycle power.
        err = sendEraseFram()
        If err Then
            frmMain.myMsgBox("OK - Please cycle the power", myMsgBoxType.Ok, False)
        Else
            frmMain.myMsgBox("Error - Please cycle the power", myMsgBoxType.Ok, False)
        End If
    End Sub
End Class
