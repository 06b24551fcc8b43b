Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>All test classes share one collection, so the stand-in is stopped after the last test:
''' the test host may end without running its exit handlers.</summary>
<CollectionDefinition("Program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of StandInLifetime)
End Class

Public Class StandInLifetime
    Implements IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        StopStandIn()
    End Sub
End Class

''' <summary>
''' The running program, started once for all tests through its own start path (My.Application runs
''' frmMain), with the ECU stand-in of stubs/ answering on 127.0.0.2. Message boxes and other modal
''' dialogs are answered by a timer on the program's own thread.
''' </summary>
Public Module Program
    Public Const UnitAddress As String = "127.0.0.2"
    ''' <summary>Every message box text, in the order shown.</summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>Buttons to press in the next message boxes; when empty a box gets its default.</summary>
    Public ReadOnly Answers As New Queue(Of String)
    ''' <summary>Called for any other visible modal dialog; it answers it.</summary>
    Public OnDialog As Action(Of Form)
    Public main As frmMain
    Private standIn As Process
    Private ReadOnly ready As New ManualResetEvent(False)
    Private ReadOnly answered As New HashSet(Of Form)

    Public Sub Start()
        SyncLock Messages
            If main IsNot Nothing Then Return
            ' Each run keeps the program's config file (window places, last folders) apart, so a
            ' folder that an earlier run saved to and then deleted is not offered to this one.
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", TempFolder("config"))
            StartStandIn()
            Global.fenvoTec.My.MySettings.Default("EcuDirectAddress") = UnitAddress
            Global.fenvoTec.My.MySettings.Default("EcuBroadcastAddress") = UnitAddress
            Dim t As New Thread(AddressOf RunProgram)
            t.SetApartmentState(ApartmentState.STA)
            t.IsBackground = True
            t.Start()
            If Not ready.WaitOne(120000) Then Throw New TimeoutException("the main window did not open")
            ' Mono raises Shown while Load's start-up boxes are still open.
            If Not WaitFor(Function() frmGlobal.ecuOnline AndAlso Not Application.OpenForms.Cast(Of Form).Any(Function(f) f.Modal AndAlso f.Visible), 60) Then
                Throw New TimeoutException("the program did not go online")
            End If
        End SyncLock
    End Sub

    Private Sub RunProgram()
        Dim answerer As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler answerer.Tick, AddressOf AnswerDialogs
        answerer.Start()
        ' An exception on the program's thread is written out instead of ending the thread, so one
        ' fault does not take every later test with it.
        AddHandler Application.ThreadException, Sub(s, a) Console.Error.WriteLine("program exception: " & a.Exception.ToString)
        Global.fenvoTec.My.MyApplication.Main(New String() {})
    End Sub

    ''' <summary>Starts (or restarts) the ECU stand-in.</summary>
    Public Sub StartStandIn()
        StopStandIn()
        ' A stand-in left by an earlier run (the test host may end without its exit handlers) is
        ' stopped first, so only this run's answers.
        Dim pidFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EcuStandIn.pid")
        If IO.File.Exists(pidFile) Then
            Try
                Dim stale As Process = Process.GetProcessById(CInt(IO.File.ReadAllText(pidFile)))
                If stale.ProcessName.StartsWith("mono") Then stale.Kill()
            Catch
            End Try
        End If
        Dim exe As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory,
                                                 "../../../../../stubs/EcuStandIn/bin/Debug/net48/EcuStandIn.exe"))
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & UnitAddress) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Dim listening As New ManualResetEvent(False)
        standIn = Process.Start(info)
        AddHandler standIn.OutputDataReceived, Sub(s, a) listening.Set()
        standIn.BeginOutputReadLine()
        IO.File.WriteAllText(pidFile, CStr(standIn.Id))
        listening.WaitOne(20000)
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() StopStandIn()
    End Sub

    Public Sub StopStandIn()
        If standIn IsNot Nothing AndAlso Not standIn.HasExited Then standIn.Kill() : standIn.WaitForExit()
        standIn = Nothing
    End Sub

    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        If main Is Nothing Then
            Dim f As frmMain = Global.fenvoTec.My.MyProject.Forms.frmMain
            If Not answered.Contains(f) Then
                answered.Add(f)
                AddHandler f.Shown, Sub()
                                        main = f
                                        ready.Set()
                                    End Sub
            End If
        End If
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            ' A dialog under a newer one is disabled and ignores clicks; it is answered once on top again.
            If Not f.Visible OrElse Not f.Modal OrElse Not f.Enabled OrElse answered.Contains(f) Then Continue For
            ' A message box gets its buttons in Load; it is answered once they are there.
            If TypeOf f Is frmMsg AndAlso Not f.Controls.OfType(Of Button).Any() Then Continue For
            answered.Add(f)
            ' A dialog kept by its form (e.g. a designer OpenFileDialog) is answered again when reshown.
            AddHandler f.VisibleChanged, Sub(s, a) If Not DirectCast(s, Form).Visible Then answered.Remove(DirectCast(s, Form))
            If TypeOf f Is frmSplash Then
                f.Close()
            ElseIf TypeOf f Is frmMsg Then
                Dim box As frmMsg = DirectCast(f, frmMsg)
                Messages.Add(box.myMessageString)
                Dim answer As String
                ' An answer this box has no button for waits for the next box (a test then fails cleanly).
                If Answers.Count > 0 AndAlso box.Controls.OfType(Of Button).Any(Function(b) b.Text = Answers.Peek()) Then
                    answer = Answers.Dequeue()
                ElseIf box.myMessageType = myMsgBoxType.FindEcu Then
                    answer = "Direct"
                ElseIf box.myMessageType = myMsgBoxType.YesNo Or box.myMessageType = myMsgBoxType.YesNoCancel Then
                    answer = "No"
                Else
                    answer = "OK"
                End If
                box.Controls.OfType(Of Button).First(Function(b) b.Text = answer).PerformClick()
            ElseIf OnDialog IsNot Nothing Then
                OnDialog(f)
            End If
        Next
    End Sub

    ''' <summary>Runs code on the program's thread.</summary>
    Public Sub Ui(action As Action)
        main.Invoke(action)
    End Sub

    Public Function Ui(Of T)(func As Func(Of T)) As T
        Return DirectCast(main.Invoke(func), T)
    End Function

    ''' <summary>Waits until the condition, checked on the program's thread, holds.</summary>
    Public Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 10) As Boolean
        Dim limit As Date = Now.AddSeconds(seconds)
        Do
            If Ui(condition) Then Return True
            Thread.Sleep(100)
        Loop While Now < limit
        Return False
    End Function

    Private dialogClick As IAsyncResult

    ''' <summary>Runs a click that opens a modal dialog and returns the dialog once it shows.</summary>
    Public Function OpenDialog(Of T As Form)(click As Action) As T
        dialogClick = main.BeginInvoke(click)
        Assert.True(WaitFor(Function() Application.OpenForms.OfType(Of T).Any(Function(f) f.Visible)))
        Return Ui(Function() Application.OpenForms.OfType(Of T).First(Function(f) f.Visible))
    End Function

    ''' <summary>Waits until the click that opened the dialog has returned, and throws what it threw.</summary>
    Public Sub WaitDialogClosed()
        Assert.True(dialogClick.AsyncWaitHandle.WaitOne(10000))
        main.EndInvoke(dialogClick)
    End Sub

    ''' <summary>The program's forms (its My.Forms; Friend as that type is).</summary>
    Friend ReadOnly Property Forms As Global.fenvoTec.My.MyProject.MyForms
        Get
            Return Global.fenvoTec.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>Engine > Quick Find ECU: reads everything back from the unit and restores the windows.</summary>
    Public Sub QuickFind()
        Ui(Sub() main.menuFindEcuQuick.PerformClick())
        Assert.True(Ui(Function() frmGlobal.ecuOnline))
    End Sub

    ''' <summary>Every control of type T under root, in creation order.</summary>
    Public Function All(Of T As Control)(root As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each c As Control In root.Controls
            If TypeOf c Is T Then found.Add(DirectCast(c, T))
            found.AddRange(All(Of T)(c))
        Next
        Return found
    End Function

    ''' <summary>Calls a protected method of the control, as the keyboard, mouse or focus change would.</summary>
    Public Sub CallProtected(c As Control, method As String, arg As Object)
        GetType(Control).GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {arg})
    End Sub

    ''' <summary>The user types text into a box and leaves it.</summary>
    Public Sub TypeInto(box As TextBox, text As String)
        box.Text = text
        CallProtected(box, "OnLostFocus", EventArgs.Empty)
    End Sub

    ''' <summary>Answers the next file dialog with fileName.</summary>
    Public Sub NextFileDialog(fileName As String)
        OnDialog = Sub(f)
                       OnDialog = Nothing
                       All(Of ComboBox)(f).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                       All(Of Button)(f).First(Function(b) {"Open", "Save"}.Contains(b.Text.Replace("&", ""))).PerformClick()
                   End Sub
    End Sub

    ''' <summary>Creates a folder for a test area's files under the temp folder, named for this run.</summary>
    Public Function TempFolder(name As String) As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), name & "-" & Process.GetCurrentProcess().Id)
        IO.Directory.CreateDirectory(folder)
        Return folder
    End Function
End Module
