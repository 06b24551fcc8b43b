Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows the program's message box over the main window and returns the button pressed. Each
    ''' call makes a new dialog, since a timer tick can raise a second message while one is open.
    ''' </summary>
    Public Function myMsgBox(ByVal myMessage As String, ByVal myType As myMsgBoxType, Optional ByVal flag As Boolean = False) As myMsgBoxAnswer
        Dim msg As New frmMsg
        msg.myMessageString = myMessage
        msg.myMessageType = myType
        msg.ShowDialog(Me)
        myMsgBox = msg.myMessageAnswer
        msg.Dispose()
    End Function

    ''' <summary>
    ''' Asks for the unit's password. True only when the typed text, padded to 8 characters, equals
    ''' the stored password byte for byte.
    ''' </summary>
    Public Function AskForPassword() As Boolean
        Dim i As Integer
        getPasswordText = ""
        frmPassword2.enterPasswordFlag = True
        If frmPassword2.ShowDialog(Me) = DialogResult.OK Then
            getPasswordText = frmPassword2.passwordText
        End If
        frmPassword2.Dispose()
        arrayData.passwordGuessArray = System.Text.Encoding.Unicode.GetBytes(padEnd(Strings.Left(getPasswordText, 8), 8))
        For i = 0 To UBound(arrayData.passwordArray)
            If arrayData.passwordGuessArray(i) <> arrayData.passwordArray(i) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Without a valid password only finding the unit, the files, the displays and help stay
    ''' enabled.
    ''' </summary>
    Public Sub enablePasswordFeatures()
        For Each item As ToolStripItem In EngineMenu.DropDownItems
            If Not (item Is MenuFindEcu Or item Is menuFindEcuQuick) Then item.Enabled = passwordValidFlag
        Next
        MenuDiagnostics.Enabled = passwordValidFlag
        MenuTuning.Enabled = passwordValidFlag
        menuDataAcqusition.Enabled = passwordValidFlag
        OpenToolStripMenuItem.Enabled = passwordValidFlag
        OpenToolStripButton.Enabled = passwordValidFlag
        ImportMenuItem.Enabled = passwordValidFlag
        OpenIgnitionMenu.Enabled = passwordValidFlag
        SaveButton.Enabled = passwordValidFlag
        ToolStripButton1.Enabled = passwordValidFlag
        IgnitionButton.Enabled = passwordValidFlag
        TuningSliderButton.Enabled = passwordValidFlag
    End Sub

    ''' <summary>
    ''' Every unit this program talks to is ignition only. A failed search (HARDWARE_ID_OFFLINE)
    ''' leaves the settings as they are.
    ''' </summary>
    Public Sub ConfigMonitorBasedOnHardware()
        If hardwareId = HARDWARE_ID_OFFLINE Then Exit Sub
        ignitionOnlyFlag = True
        monitorModeFlag = MONITOR_MODE_PE
    End Sub

    Private Sub menuAIcomp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuAIcomp.Click
        OpenCompA(0)
    End Sub

    Private Sub menuCIcomp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuCIcomp.Click
        OpenCompA(1)
    End Sub

    Private Sub MenuRealTimePlot_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuRealTimePlot.Click
        OpenRealTimePlot()
    End Sub

    Private Sub menuSetupUserSensors_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuSetupUserSensors.Click
        OpenDataAcquisitionSetup()
    End Sub

    Private Sub menuUserData_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuUserData.Click
        OpenDataUser()
    End Sub

    Private Sub menuHelpManual_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuHelpManual.Click
        OpenBrowserHelpFile()
    End Sub

    Private Sub MenuPassword_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuPassword.Click
        frmPassword2.ShowDialog(Me)
        frmPassword2.Dispose()
    End Sub

    ''' <summary>
    ''' Puts every window back to its default place: the windows ResetWindowPositions marks open
    ''' are shown there, and the main window takes its default bounds.
    ''' </summary>
    Private Sub menuResetWindowPositions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuResetWindowPositions.Click
        ResetWindowPositions()
        CloseAllWindows()
        Me.WindowState = FormWindowState.Normal
        Me.Top = saveWindow(frmMainWindowNumber).top
        Me.Left = saveWindow(frmMainWindowNumber).left
        Me.Width = saveWindow(frmMainWindowNumber).width
        Me.Height = saveWindow(frmMainWindowNumber).height
        SetupAllWindows()
    End Sub

    Public Sub OpenCompA(ByVal index As Integer)
        frmCompArray(index).SetupWindow()
        frmCompArray(index).BringToFront()
    End Sub

    Public Sub openUser(ByVal index As Integer)
        frmUserArray(index).SetupWindow()
        frmUserArray(index).BringToFront()
    End Sub

    ''' <summary>
    ''' Places the toolbars left to right as New does, and ToolStrip3 against the right edge.
    ''' </summary>
    Private Sub reDraw()
        ToolStrip.Left = 1
        ToolStrip2.Left = 1 + ToolStrip.Left + ToolStrip.Width
        ToolStrip1.Left = 1 + ToolStrip2.Left + ToolStrip2.Width
        ToolStrip3.Left = Me.ClientSize.Width - ToolStrip3.Width
    End Sub

    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The toolbars exist only once New has run.
        If Not setupFlag Then reDraw()
    End Sub

    Private childInFront As Form

    ''' <summary>
    ''' Mono raises an MDI child's Activated only when the child is first shown, and MdiChildActivate
    ''' only for some changes of the active child: not when a click brings a child to the front, nor
    ''' when the active child is hidden and the next one takes its place. The MDI area lays its
    ''' children out on each of those changes, so there the Activated of a child newly in front is
    ''' raised, once the change is done, and it sets windowWithFocus as it does on Windows. A child
    ''' shown again Mono leaves below the others, though it is the one in front: it is raised too.
    ''' </summary>
    Private Sub mdiArea_Layout(ByVal sender As Object, ByVal e As LayoutEventArgs)
        If ActiveMdiChild IsNot childInFront AndAlso IsHandleCreated Then
            childInFront = ActiveMdiChild
            BeginInvoke(New Action(Sub()
                                       If ActiveMdiChild Is Nothing Then Return
                                       CallFormMethod(ActiveMdiChild, "UpdateZOrder")
                                       CallFormMethod(ActiveMdiChild, "OnActivated", EventArgs.Empty)
                                   End Sub))
        End If
    End Sub

    ''' <summary>
    ''' Mono raises no ResizeEnd when the user has moved or resized a child inside the main window,
    ''' where each child saves its place: its window manager lets go of the mouse, then sets the
    ''' new place. So when a child loses the mouse, its ResizeEnd is raised once that is done.
    ''' </summary>
    Private Sub mdiArea_ControlAdded(ByVal sender As Object, ByVal e As ControlEventArgs)
        AddHandler e.Control.MouseCaptureChanged, Sub(child, args) BeginInvoke(New Action(Sub() CallFormMethod(CType(child, Form), "OnResizeEnd", EventArgs.Empty)))
    End Sub

    ''' <summary>Calls a protected method of a child window, such as the On... method of an event.</summary>
    Private Shared Sub CallFormMethod(child As Form, method As String, ParamArray args() As Object)
        GetType(Form).GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(child, args)
    End Sub

    ''' <summary>
    ''' Reads an ignition table written by ExportDataToCsvFile: the title, the load type, the RPM
    ''' row, then one row per load with the values from the third field on. The table is changed
    ''' only when every value reads.
    ''' </summary>
    Private Sub ImportDataFromCsvFile(ByVal fileName As String, ByVal fileType As Byte)
        Dim lines() As String
        Dim fields() As String
        Dim values(,) As Single
        Dim i1 As Integer
        Dim j1 As Integer

        If usingSecondaryTablesFlag Then
            myMsgBox("Please Change to the Primary Tables before you import a file!", myMsgBoxType.Ok, False)
            Exit Sub
        End If
        If fileType <> FILE_TYPE_IGNITION_TABLE_ONLY Then
            myMsgBox("Only the Ignition Table can be imported!", myMsgBoxType.Ok, False)
            Exit Sub
        End If

        ReDim values(UBound(arrayData.ignition.cal, 1), UBound(arrayData.ignition.cal, 2))
        Try
            lines = System.IO.File.ReadAllLines(fileName)
            If Trim(lines(0)) <> IGNITION_TABLE_TITLE_STRING Then
                myMsgBox("Not an Ignition Table csv File!", myMsgBoxType.Critical, False)
                Exit Sub
            End If
            For j1 = 0 To UBound(values, 2)
                fields = lines(3 + j1).Split(","c)
                For i1 = 0 To UBound(values, 1)
                    values(i1, j1) = CSng(fields(2 + i1))
                Next i1
            Next j1
        Catch
            myMsgBox("Error reading the csv File!", myMsgBoxType.Critical, False)
            Exit Sub
        End Try

        If Trim(lines(1)) <> csvLoadTypeString() Then
            myMsgBox("Warning: the file's load type (" & Trim(lines(1)) & ") differs from the ECU's!", myMsgBoxType.Ok, False)
        End If

        For j1 = 0 To UBound(values, 2)
            For i1 = 0 To UBound(values, 1)
                arrayData.ignition.raw(i1, j1) = IgnitionAngleToEcuUnits(values(i1, j1))
                arrayData.ignition.cal(i1, j1) = EcuUnitsToIgnitionAngle(arrayData.ignition.raw(i1, j1))
            Next i1
        Next j1

        If ecuOnline Then
            frmEthernet.WriteIgnitionArray(0, UBound(arrayData.ignition.raw, 2), 0, UBound(arrayData.ignition.raw, 1))
        End If
        frmIgnitionGrid.LoadData()
        If frm3DIgnitionPlot.Visible Then frm3DIgnitionPlot.reDrawSurface()
    End Sub

End Class
