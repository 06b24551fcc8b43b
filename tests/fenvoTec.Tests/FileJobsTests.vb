Imports System.IO

''' <summary>
''' The File menu jobs, run through the program's own handlers against the ECU stand-in. File
''' dialogs are answered as a user would: a path typed into the file-name box, then Open or Save.
''' </summary>
<Collection("Program")>
Public Class FileJobsTests
    ''' <summary>
    ''' Each test in this class writes its own file name under this shared folder, so no test opens
    ''' a file that another test wrote.
    ''' </summary>
    Private Shared ReadOnly Folder As String = TempFolder("file-jobs")

    ''' <summary>
    ''' xUnit builds a new instance for every test, so Program.Start runs before each one. The
    ''' Program collection keeps these tests from running in parallel with others that share the
    ''' program's state.
    ''' </summary>
    Public Sub New()
        Program.Start()
    End Sub

    ''' <summary>The PC copy of the ignition table, in ECU units.</summary>
    Private Shared Function Table() As UShort(,)
        ' The clone is a separate array, so the snapshot keeps its values when later steps change
        ' arrayData.ignition.raw in place, for example the += in EditFirstCell.
        Return Ui(Function() CType(arrayData.ignition.raw.Clone(), UShort(,)))
    End Function

    ''' <summary>The unit's ignition table, read back.</summary>
    Private Shared Function UnitTable() As UShort(,)
        ' ReadIgnitionArray overwrites the PC copy with what the unit holds. Table then returns
        ' that copy, so any PC-only change is lost here.
        Ui(Sub() frmEthernet.ReadIgnitionArray())
        Return Table()
    End Function

    ''' <summary>A user edit of the first cell, on the PC and on the unit.</summary>
    Private Shared Sub EditFirstCell()
        Ui(Sub()
               ' Adding 10 units makes the live table differ from the snapshot. The later equality
               ' asserts can then only pass if the load really brought the old values back. The
               ' write call's ranges are all 0, so only the first cell is sent.
               arrayData.ignition.raw(0, 0) += 10US
               frmEthernet.WriteIgnitionArray(0, 0, 0, 0)
           End Sub)
    End Sub

    ''' <summary>Puts the table back on the PC and the unit, going online again if a test went offline.</summary>
    Private Shared Sub PutBack(table As UShort(,))
        Ui(Sub()
               ' Writing needs the unit online. One test sets ecuOnline to False, so the Quick
               ' Find menu connects again first.
               If Not ecuOnline Then main.menuFindEcuQuick.PerformClick()
               ' The table is cloned again, so later program edits cannot reach the caller's
               ' snapshot.
               arrayData.ignition.raw = CType(table.Clone(), UShort(,))
               ' The two ranges span the whole table: the last index of the second dimension, then
               ' the last index of the first.
               frmEthernet.WriteIgnitionArray(0, UBound(table, 2), 0, UBound(table, 1))
               ' Reading back leaves the PC copy equal to what the unit now holds, ready for the
               ' next test.
               frmEthernet.ReadIgnitionArray()
           End Sub)
    End Sub

    <Fact>
    Public Sub SavedTuningFileOpensAgainAndIsSentToTheUnit()
        Dim ped As String = Path.Combine(Folder, "saved.ped")
        Dim saved As UShort(,) = Table()
        Try
            ' Messages is cleared so that Single sees only the save confirmation.
            Messages.Clear()
            NextFileDialog(ped)
            Ui(Sub() main.SaveToolStripMenuItem.PerformClick())
            ' The confirmation names the file only, not the folder it was saved in.
            Assert.Equal("Data saved to: " & vbCrLf & "saved.ped", Messages.Single())
            ' The edit comes after the save, so the file holds the snapshot and the live table
            ' does not.
            EditFirstCell()
            Messages.Clear()
            ' The answer is queued before the click, for the send prompt that Open shows while the
            ' unit is online.
            Answers.Enqueue("Yes")
            NextFileDialog(ped)
            Ui(Sub() main.OpenToolStripMenuItem.PerformClick())
            Assert.Equal({"Send Data to ECU?"}, Messages.ToArray())
            Assert.Equal(saved, Table())
            Assert.Equal("File: saved.ped", Ui(Function() main.StatusBarLabel2.Text))
            Assert.True(Ui(Function() ecuOnline))
            ' UnitTable reads from the unit, which proves the opened table was written to it and
            ' not only loaded on the PC.
            Assert.Equal(saved, UnitTable())
        Finally
            ' Clearing the answers in Finally keeps an unused "Yes" from answering a prompt in a
            ' later test.
            Answers.Clear()
            PutBack(saved)
        End Try
    End Sub

    <Fact>
    Public Sub SaveAsThenOpenOfflineLoadsTheFileWithoutSending()
        Dim ped As String = Path.Combine(Folder, "saved-as.ped")
        Dim saved As UShort(,) = Table()
        Try
            NextFileDialog(ped)
            Ui(Sub() main.SaveAsToolStripMenuItem.PerformClick())
            EditFirstCell()
            ' Going offline makes Open load the file without asking to send it. That is why no
            ' answer is queued and Messages must stay empty.
            Ui(Sub() ecuOnline = False)
            Messages.Clear()
            NextFileDialog(ped)
            Ui(Sub() main.OpenToolStripMenuItem.PerformClick())
            Assert.Empty(Messages)
            ' Only the PC copy is checked here, because the unit still holds the edited cell.
            ' PutBack reconnects and overwrites that cell.
            Assert.Equal(saved, Table())
            Assert.Equal("File: saved-as.ped", Ui(Function() main.StatusBarLabel2.Text))
        Finally
            PutBack(saved)
        End Try
    End Sub

    <Fact>
    Public Sub IgnitionTableCsvExportThenImportGivesTheSameTable()
        Dim csv As String = Path.Combine(Folder, "ignition.csv")
        Dim saved As UShort(,) = Table()
        Try
            NextFileDialog(csv)
            Ui(Sub() main.ExportIgnitionMenu.PerformClick())
            ' The first line of the exported CSV is its title row.
            Assert.Equal("Ignition Table (deg)", File.ReadAllLines(csv)(0))
            EditFirstCell()
            NextFileDialog(csv)
            ' No answer is queued for this import. The unit read-back that follows shows whether
            ' the imported table reached the unit anyway.
            Ui(Sub() main.ImportIgnitionMenu.PerformClick())
            Assert.Equal(saved, Table())
            Assert.Equal(saved, UnitTable())
        Finally
            PutBack(saved)
        End Try
    End Sub

    <Fact>
    Public Sub IgnitionTableFromTuningFileIsLoadedAndSentToTheUnit()
        Dim ped As String = Path.Combine(Folder, "ignition.ped")
        Dim saved As UShort(,) = Table()
        Try
            ' SaveDataToFile writes the file directly, with no dialog involved.
            Ui(Sub() main.SaveDataToFile(ped, False, True))
            EditFirstCell()
            Messages.Clear()
            Answers.Enqueue("Yes")
            NextFileDialog(ped)
            ' This menu loads only the ignition table from a full tuning file, and it asks the
            ' same send question as Open.
            Ui(Sub() main.menuOpenIgnitionTable.PerformClick())
            Assert.Equal({"Send Data to ECU?"}, Messages.ToArray())
            Assert.Equal(saved, UnitTable())
        Finally
            Answers.Clear()
            PutBack(saved)
        End Try
    End Sub

    <Fact>
    Public Sub ImportFromDataLogLoadsTheTuneAppendedToTheLog()
        ' The log directory is kept so that Finally can point the program back at it after the
        ' test used the temp folder.
        Dim logs As String = Ui(Function() dataDirectory)
        Dim saved As UShort(,) = Table()
        Dim logFile As String = ""
        ' This is the log index before the run. A different index after the stop shows that a new
        ' log was written.
        Dim lastRun As Byte = Ui(Function() realTimeData.dataAcqFileIndex)
        Try
            Ui(Sub()
                   dataDirectory = Folder & "\"
                   main.menuDataAcqusition.PerformClick()
                   frmEthernet.DataAcqStartStop()
               End Sub)
            ' Two seconds of logging give the log records before it is stopped.
            Threading.Thread.Sleep(2000)
            Ui(Sub() frmEthernet.DataAcqStartStop())
            ' WaitFor gives the index time to change after the stop, instead of expecting it at
            ' once.
            Assert.True(WaitFor(Function() realTimeData.dataAcqFileIndex <> lastRun))
            ' And evaluates both sides, so getLastFile always runs and fills logFile with the path
            ' that the open dialog is given next.
            Assert.True(Ui(Function() Forms.frmDataAcqSetup.getDirectory() >= 0 And Forms.frmDataAcqSetup.getLastFile(logFile)))
            ' The edit comes after the log was written, so the tune appended to the log holds the
            ' snapshot values.
            EditFirstCell()
            Messages.Clear()
            NextFileDialog(logFile)
            Ui(Sub() main.menuImportFromDataAcq.PerformClick())
            Assert.Equal({"ECU Data has been read from the peLog file!"}, Messages.ToArray())
            Assert.Equal(saved, Table())
        Finally
            ' The restore runs in Finally, so a failed assert still leaves the data directory and
            ' the acquisition window as they were.
            Ui(Sub()
                   dataDirectory = logs
                   Forms.frmDataAcqSetup.Close()
               End Sub)
            PutBack(saved)
        End Try
    End Sub

    <Fact>
    Public Sub CompareTuningFilesShowsTheDifference()
        Dim first As String = Path.Combine(Folder, "first.ped")
        Dim second As String = Path.Combine(Folder, "second.ped")
        Dim saved As UShort(,) = Table()
        Try
            Ui(Sub()
                   ' The second file differs from the first in one cell, by 10 units. That change
                   ' is made on the PC copy only, and PutBack undoes it.
                   main.SaveDataToFile(first, False, True)
                   arrayData.ignition.raw(0, 0) += 10US
                   main.SaveDataToFile(second, False, True)
                   main.menuFileCompare.PerformClick()
               End Sub)
            NextFileDialog(first)
            ' Button2 takes the first file, Button3 the second, and Button1 runs the compare, each
            ' reading the next queued path.
            Ui(Sub() Forms.frmCompare.Button2.PerformClick())
            NextFileDialog(second)
            Ui(Sub() Forms.frmCompare.Button3.PerformClick())
            Ui(Sub() Forms.frmCompare.Button1.PerformClick())
            Assert.Equal("Files are different! ", Ui(Function() Forms.frmCompare.Label1.Text))
            Assert.Contains("Differences found but not identified!", Ui(Function() Forms.frmCompare.TextBox3.Text))
            ' The cell grid must sit below TextBox2, so the difference text does not cover it.
            Assert.True(Ui(Function() Forms.frmCompare.Controls.OfType(Of statusGrid)().Single().Top > Forms.frmCompare.TextBox2.Bottom))
            ' A file compared with itself then clears the last counts and list.
            NextFileDialog(first)
            ' Only the second file is replaced, so this compare runs the first file against
            ' itself.
            Ui(Sub() Forms.frmCompare.Button3.PerformClick())
            Ui(Sub() Forms.frmCompare.Button1.PerformClick())
            Assert.Equal("Files are the same!", Ui(Function() Forms.frmCompare.Label1.Text))
            Assert.False(Ui(Function() Forms.frmCompare.TextBox3.Visible))
            ' No cell may keep the yellow highlight left by the earlier compare.
            Assert.DoesNotContain(Color.Yellow, Ui(Function() Forms.frmCompare.Controls.OfType(Of statusGrid)().Single().Rows.Cast(Of DataGridViewRow).SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Style.BackColor)).ToList()))
            ' Equal-length files longer than the area table, differing past its end, compare without a fault.
            Dim big As String = Path.Combine(Folder, "big.ped"), big2 As String = Path.Combine(Folder, "big2.ped")
            ' New Byte(16010) gives 16011 zero bytes, because VB array bounds are inclusive. The
            ' second file has the same length, with one byte set to 1.
            File.WriteAllBytes(big, New Byte(16010) {})
            File.WriteAllBytes(big2, Enumerable.Range(0, 16011).Select(Function(i) CByte(If(i = 16005, 1, 0))).ToArray())
            NextFileDialog(big)
            Ui(Sub() Forms.frmCompare.Button2.PerformClick())
            NextFileDialog(big2)
            Ui(Sub() Forms.frmCompare.Button3.PerformClick())
            ' No assert follows, so this step passes as long as the compare returns without
            ' throwing.
            Ui(Sub() Forms.frmCompare.Button1.PerformClick())
        Finally
            ' The compare window is closed in Finally, so it is not left open when an assert
            ' fails.
            Ui(Sub() Forms.frmCompare.Close())
            PutBack(saved)
        End Try
    End Sub

    <Fact>
    Public Sub ExitAsksToSaveChangedDataAndItsConfigFileIsReadBack()
        ' Every value the test changes is read first, so Finally can restore it and rewrite the
        ' config file with it.
        Dim changed As Boolean = Ui(Function() dataChangedFlag)
        Dim factor As Single = Ui(Function() MultDivideFactor(0))
        Dim colour As Color = Ui(Function() IgnitionFormsBackGroundColor)
        Dim left As Integer = Ui(Function() saveWindow(0).left)
        ' WriteConfigFile is a non-public instance method, so it is called through reflection with
        ' no arguments.
        Dim writeConfig As Action = Sub() main.GetType().GetMethod("WriteConfigFile", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main, Nothing)
        Try
            Messages.Clear()
            Ui(Sub() dataChangedFlag = True)
            ' The queued "Cancel" answers the save prompt and stops the exit, which keeps the main
            ' window, and the program, alive for the tests after this one.
            Answers.Enqueue("Cancel")
            Ui(Sub() main.ExitToolStripMenuItem.PerformClick())
            Assert.Equal({"ECU Data has Changed! Save it?"}, Messages.ToArray())
            Assert.True(Ui(Function() main.Visible))
            ' Exit ends in frmMain_Disposed -> WriteConfigFile; the next start reads it in New.
            Ui(Sub()
                   ' Distinct values are written, then overwritten in memory, then read back. The
                   ' asserts can only pass if ReadConfigFile restored what WriteConfigFile stored.
                   MultDivideFactor(0) = 2.5!
                   IgnitionFormsBackGroundColor = Color.Khaki
                   saveWindow(0).left = 123
                   writeConfig()
                   MultDivideFactor(0) = 1
                   IgnitionFormsBackGroundColor = Color.Black
                   saveWindow(0).left = 0
                   main.ReadConfigFile()
               End Sub)
            Assert.Equal(2.5!, Ui(Function() MultDivideFactor(0)))
            Assert.Equal(Color.Khaki.ToArgb(), Ui(Function() IgnitionFormsBackGroundColor.ToArgb()))
            Assert.Equal(123, Ui(Function() saveWindow(0).left))
        Finally
            Answers.Clear()
            Ui(Sub()
                   dataChangedFlag = changed
                   MultDivideFactor(0) = factor
                   IgnitionFormsBackGroundColor = colour
                   saveWindow(0).left = left
                   ' The config file is written again with the original values, so a later start
                   ' does not read the test's values.
                   writeConfig()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub OpeningAFileThatIsNotATuningFileIsRefusedAndTheDataStays()
        Dim notes As String = Path.Combine(Folder, "notes.ped")
        ' The file has the tuning extension but holds plain text.
        File.WriteAllText(notes, "Notes on the engine, not a tuning file.")
        Dim saved As UShort(,) = Table()
        Try
            Messages.Clear()
            NextFileDialog(notes)
            Ui(Sub() main.OpenToolStripMenuItem.PerformClick())
            ' "Data Error!" together with an unchanged table shows that the load is refused before
            ' any data is replaced.
            Assert.Equal({"Data Error!"}, Messages.ToArray())
            Assert.Equal(saved, Table())
        Finally
            PutBack(saved)
        End Try
    End Sub
End Class
