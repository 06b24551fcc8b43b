' Declares the main window's menus, tool strips, status bar labels and two timers as WithEvents
' fields, so handlers in this class can attach to them through Handles clauses. Alongside them it
' holds the window's own state: a screen bitmap, a process reference, child window references and
' arrays, three timer counters, a loop counter and several flags. It also imports the Win32
' SetParent function. The fields hold their default values (Nothing, False or 0) until the
' window's own code assigns them.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are WithEvents, assigning a new control to one moves every
    ''' Handles-bound handler from the old object to the new one, and assigning Nothing detaches
    ''' them.
    ''' </summary>
    Friend WithEvents menuHelpManual As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenu As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Separators only draw dividing lines between neighbouring items and raise no events of
    ''' interest.
    ''' </summary>
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintToolStripButton As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' Three more tool strips are declared below beside this one, and the container declared
    ''' further down can host them all.
    ''' </summary>
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents OpenToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents EngineMenu As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handlers can update controls
    ''' directly without Invoke; a tick that comes due while the thread is busy is delayed, never
    ''' run in parallel.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents MenuFindEcu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSetup As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Six numbered labels and a notes label share this status strip, and each can carry separate
    ''' text.
    ''' </summary>
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusBarLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusBarLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MenuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu3dIgnition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusBarLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents UpdateFirmware As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuStopEngine As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A ToolStripContainer gives tool strips panels along each edge of the window, and at run time
    ''' the user can drag strips between them.
    ''' </summary>
    Friend WithEvents ToolStripContainer1 As System.Windows.Forms.ToolStripContainer
    Friend WithEvents MenuSetupTables As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuIgnitionFactor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusBarLabel4 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusBarLabel5 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents MarkerButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MarkerButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MarkerButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MarkerButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripAddButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSubButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMultButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripDivideButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSmoothButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents OpenIgnitionMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IgnitionButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportIgnitionMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportIgnitionMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator20 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ResetEepromMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuRealTimePlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusBarLabel6 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripSeparator22 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuTuning As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuIgnition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuCylinderComp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuDigitalInputs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuSaveEcuData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPassword As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator24 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuDiagnostics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuOutputDiagnostics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuInputDiagnostics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuTriggerDiagnostics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStatus As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSetupSensors As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUserData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDataAcqusition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuSystemColors As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuResetWindowPositions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCloseAllWindows As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator26 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator21 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ecuNotesLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripSeparator27 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuEcuNotes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip3 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents menuSetupUserSensors As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAIcomp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCIcomp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuExtra As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuWireDiagram As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTest As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' These two text boxes use the project's MyToolStripTextBox type rather than the standard
    ''' ToolStripTextBox, so the designer can build this form only when that type compiles.
    ''' </summary>
    Friend WithEvents ToolStripAddSubText As MyToolStripTextBox
    Friend WithEvents ToolStripMultDivideText As MyToolStripTextBox
    Friend WithEvents menuSecondaryTables As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A ToolStripComboBox's SelectedIndex is -1 while no entry is selected, so code that reads it
    ''' must handle that case.
    ''' </summary>
    Friend WithEvents canBusCombo As System.Windows.Forms.ToolStripComboBox

    ''' <summary>
    ''' A Bitmap holds an unmanaged GDI+ image that is released only by Dispose or by finalization,
    ''' so simply overwriting this field does not free the previous image at once.
    ''' </summary>
    Private bmpScreen As Bitmap
    Public setupFlag As Boolean
    ''' <summary>
    ''' Stays Nothing until assigned, so any use must test for Nothing first.
    ''' </summary>
    Public myProcess As Process
    Public frmIgnitionGrid As frmGrid
    ''' <summary>
    ''' An array declared without bounds is Nothing, not empty, until ReDim or an assignment gives
    ''' it one, so reading Length or indexing it before then throws NullReferenceException.
    ''' </summary>
    Public frmDisplayArray() As frmDisplay
    Public frmIgnitionFactors As frmFactors
    Public frmCompArray() As frmCompA
    Public frmUserArray() As frmUser
    ''' <summary>
    ''' Integer counters start at 0, and Visual Basic checks integer overflow by default, so
    ''' incrementing past 2,147,483,647 throws OverflowException instead of wrapping to a negative
    ''' value.
    ''' </summary>
    Private Timer3Count As Integer
    Private Timer2Count As Integer
    Private Timer1Count As Integer
    Private animationLoopCounter As Integer
    ''' <summary>
    ''' Boolean fields start as False, so every flag here reads as cleared until code sets it.
    ''' </summary>
    Private setupCanFlag As Boolean
    Public myHelp As MyHelpProvider
    ''' <summary>
    ''' This field is neither a designer field nor WithEvents, so a Handles clause cannot bind to
    ''' it; its events can reach a handler only through AddHandler.
    ''' </summary>
    Public toolStripGradientEnable As MyToolStripCheckBox
    Private toolStripGradientCheckedChangeFlag As Boolean
    ''' <summary>
    ''' Starts at 0 and carries its value from one event to the next for the life of the window.
    ''' </summary>
    Private m_ChildFormNumber As Integer

    ''' <summary>
    ''' Win32 SetParent moves the window hWndChild into the client area of hWndNewParent. A
    ''' Control.Handle is an IntPtr, so it has to be converted to Int32 before it can be passed
    ''' here.
    ''' </summary>
    Friend Declare Function SetParent Lib "user32.dll" (ByVal hWndChild As Int32, ByVal hWndNewParent As Int32) As Boolean
End Class
