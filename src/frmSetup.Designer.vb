<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetup))
        Me.CheckBox8 = New System.Windows.Forms.CheckBox()
        Me.CheckBox9 = New System.Windows.Forms.CheckBox()
        Me.CheckBox10 = New System.Windows.Forms.CheckBox()
        Me.CheckBox11 = New System.Windows.Forms.CheckBox()
        Me.CheckBox12 = New System.Windows.Forms.CheckBox()
        Me.CheckBox13 = New System.Windows.Forms.CheckBox()
        Me.CheckBox14 = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.RevLimitTab = New System.Windows.Forms.TabPage()
        Me.IgnitionTab = New System.Windows.Forms.TabPage()
        Me.ignitionEnableBox = New fenvoTec.MyFrameBox()
        Me.IgnRangeFrame = New fenvoTec.MyFrameBox()
        Me.IgnRangeMin = New System.Windows.Forms.Label()
        Me.IgnRangeMax = New System.Windows.Forms.Label()
        Me.IgnRangeTextMin = New fenvoTec.MyTextBox()
        Me.IgnRangeTextMax = New fenvoTec.MyTextBox()
        Me.ChargeTimeFrame = New fenvoTec.MyFrameBox()
        Me.ChargeTimeButton = New System.Windows.Forms.Button()
        Me.chargeTimeLabel5 = New System.Windows.Forms.Label()
        Me.chargeTimeLabel4 = New System.Windows.Forms.Label()
        Me.chargeTimeLabel3 = New System.Windows.Forms.Label()
        Me.chargeTimeLabel2 = New System.Windows.Forms.Label()
        Me.chargeTimeLabel1 = New System.Windows.Forms.Label()
        Me.chargeTimeText5 = New fenvoTec.MyTextBox()
        Me.chargeTimeText4 = New fenvoTec.MyTextBox()
        Me.chargeTimeText3 = New fenvoTec.MyTextBox()
        Me.chargeTimeText2 = New fenvoTec.MyTextBox()
        Me.chargeTimeText1 = New fenvoTec.MyTextBox()
        Me.IgnitionTypeFrame = New fenvoTec.MyFrameBox()
        Me.smartCoilCheck = New System.Windows.Forms.CheckBox()
        Me.IgnitionTypeCombo = New fenvoTec.MyComboBox()
        Me.EngineTab = New System.Windows.Forms.TabPage()
        Me.TypeFrame = New fenvoTec.MyFrameBox()
        Me.TypeCombo = New fenvoTec.MyComboBox()
        Me.tachFrame = New fenvoTec.MyFrameBox()
        Me.tachDutyCheckBox = New System.Windows.Forms.CheckBox()
        Me.tachCombo = New fenvoTec.MyComboBox()
        Me.CrankFrame = New fenvoTec.MyFrameBox()
        Me.CrankRpmText = New fenvoTec.MyTextBox()
        Me.SyncFrame = New fenvoTec.MyFrameBox()
        Me.random2SyncCheckBox = New System.Windows.Forms.CheckBox()
        Me.run2SyncCheckBox = New System.Windows.Forms.CheckBox()
        Me.syncToothText = New fenvoTec.MyTextBox()
        Me.syncToothLabel = New System.Windows.Forms.Label()
        Me.SyncPeakCheck = New System.Windows.Forms.CheckBox()
        Me.SyncPolarityCheck = New System.Windows.Forms.CheckBox()
        Me.SyncSensorCombo = New fenvoTec.MyComboBox()
        Me.SyncPulseCombo = New fenvoTec.MyComboBox()
        Me.TriggerFrame = New fenvoTec.MyFrameBox()
        Me.sensitivityLabel = New System.Windows.Forms.Label()
        Me.sensitivityCombo = New fenvoTec.MyComboBox()
        Me.triggerLabel = New System.Windows.Forms.Label()
        Me.TriggerFilterCombo = New fenvoTec.MyComboBox()
        Me.TriggerPeakCheck = New System.Windows.Forms.CheckBox()
        Me.TriggerPolarityCheck = New System.Windows.Forms.CheckBox()
        Me.TriggerSensorCombo = New fenvoTec.MyComboBox()
        Me.TriggerTypeCombo = New fenvoTec.MyComboBox()
        Me.LoadControlFrame = New fenvoTec.MyFrameBox()
        Me.LoadControlCombo = New fenvoTec.MyComboBox()
        Me.CylinderFrame = New fenvoTec.MyFrameBox()
        Me.CylinderCombo = New fenvoTec.MyComboBox()
        Me.SetupTabControl = New System.Windows.Forms.TabControl()
        Me.EnableTab = New System.Windows.Forms.TabPage()
        Me.tdcTab = New System.Windows.Forms.TabPage()
        Me.tdcFrame = New fenvoTec.MyFrameBox()
        Me.CheckBox21 = New System.Windows.Forms.CheckBox()
        Me.CheckBox20 = New System.Windows.Forms.CheckBox()
        Me.CheckBox7 = New System.Windows.Forms.CheckBox()
        Me.CheckBox6 = New System.Windows.Forms.CheckBox()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.MyComboBox1 = New fenvoTec.MyComboBox()
        Me.MyComboBox2 = New fenvoTec.MyComboBox()
        Me.IgnitionTab.SuspendLayout()
        Me.IgnRangeFrame.SuspendLayout()
        Me.ChargeTimeFrame.SuspendLayout()
        Me.IgnitionTypeFrame.SuspendLayout()
        Me.EngineTab.SuspendLayout()
        Me.TypeFrame.SuspendLayout()
        Me.tachFrame.SuspendLayout()
        Me.CrankFrame.SuspendLayout()
        Me.SyncFrame.SuspendLayout()
        Me.TriggerFrame.SuspendLayout()
        Me.LoadControlFrame.SuspendLayout()
        Me.CylinderFrame.SuspendLayout()
        Me.SetupTabControl.SuspendLayout()
        Me.tdcTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'CheckBox8
        '
        Me.CheckBox8.AutoSize = True
        Me.CheckBox8.Location = New System.Drawing.Point(6, 157)
        Me.CheckBox8.Name = "CheckBox8"
        Me.CheckBox8.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox8.TabIndex = 6
        Me.CheckBox8.Text = "CheckBox7"
        Me.CheckBox8.UseVisualStyleBackColor = True
        '
        'CheckBox9
        '
        Me.CheckBox9.AutoSize = True
        Me.CheckBox9.Location = New System.Drawing.Point(6, 134)
        Me.CheckBox9.Name = "CheckBox9"
        Me.CheckBox9.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox9.TabIndex = 5
        Me.CheckBox9.Text = "CheckBox6"
        Me.CheckBox9.UseVisualStyleBackColor = True
        '
        'CheckBox10
        '
        Me.CheckBox10.AutoSize = True
        Me.CheckBox10.Location = New System.Drawing.Point(6, 111)
        Me.CheckBox10.Name = "CheckBox10"
        Me.CheckBox10.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox10.TabIndex = 4
        Me.CheckBox10.Text = "CheckBox5"
        Me.CheckBox10.UseVisualStyleBackColor = True
        '
        'CheckBox11
        '
        Me.CheckBox11.AutoSize = True
        Me.CheckBox11.Location = New System.Drawing.Point(6, 88)
        Me.CheckBox11.Name = "CheckBox11"
        Me.CheckBox11.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox11.TabIndex = 3
        Me.CheckBox11.Text = "CheckBox4"
        Me.CheckBox11.UseVisualStyleBackColor = True
        '
        'CheckBox12
        '
        Me.CheckBox12.AutoSize = True
        Me.CheckBox12.Location = New System.Drawing.Point(6, 65)
        Me.CheckBox12.Name = "CheckBox12"
        Me.CheckBox12.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox12.TabIndex = 2
        Me.CheckBox12.Text = "CheckBox3"
        Me.CheckBox12.UseVisualStyleBackColor = True
        '
        'CheckBox13
        '
        Me.CheckBox13.AutoSize = True
        Me.CheckBox13.Location = New System.Drawing.Point(6, 42)
        Me.CheckBox13.Name = "CheckBox13"
        Me.CheckBox13.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox13.TabIndex = 1
        Me.CheckBox13.Text = "CheckBox2"
        Me.CheckBox13.UseVisualStyleBackColor = True
        '
        'CheckBox14
        '
        Me.CheckBox14.AutoSize = True
        Me.CheckBox14.Location = New System.Drawing.Point(6, 19)
        Me.CheckBox14.Name = "CheckBox14"
        Me.CheckBox14.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox14.TabIndex = 0
        Me.CheckBox14.Text = "CheckBox1"
        Me.CheckBox14.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(40, 151)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Label1"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(103, 110)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(100, 20)
        Me.TextBox1.TabIndex = 7
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(103, 81)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(100, 20)
        Me.TextBox2.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(40, 110)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Label1"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(40, 88)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Label1"
        '
        'RevLimitTab
        '
        Me.RevLimitTab.Location = New System.Drawing.Point(4, 22)
        Me.RevLimitTab.Name = "RevLimitTab"
        Me.RevLimitTab.Padding = New System.Windows.Forms.Padding(3)
        Me.RevLimitTab.Size = New System.Drawing.Size(813, 420)
        Me.RevLimitTab.TabIndex = 4
        Me.RevLimitTab.Text = "Rev Limit"
        Me.RevLimitTab.UseVisualStyleBackColor = True
        '
        'IgnitionTab
        '
        Me.IgnitionTab.Controls.Add(Me.ignitionEnableBox)
        Me.IgnitionTab.Controls.Add(Me.IgnRangeFrame)
        Me.IgnitionTab.Controls.Add(Me.ChargeTimeFrame)
        Me.IgnitionTab.Controls.Add(Me.IgnitionTypeFrame)
        Me.IgnitionTab.Location = New System.Drawing.Point(4, 22)
        Me.IgnitionTab.Name = "IgnitionTab"
        Me.IgnitionTab.Padding = New System.Windows.Forms.Padding(3)
        Me.IgnitionTab.Size = New System.Drawing.Size(813, 420)
        Me.IgnitionTab.TabIndex = 2
        Me.IgnitionTab.Text = "Ignition"
        Me.IgnitionTab.UseVisualStyleBackColor = True
        '
        'ignitionEnableBox
        '
        Me.ignitionEnableBox.BorderColor = System.Drawing.Color.Black
        Me.ignitionEnableBox.Location = New System.Drawing.Point(20, 26)
        Me.ignitionEnableBox.Name = "ignitionEnableBox"
        Me.ignitionEnableBox.Size = New System.Drawing.Size(200, 100)
        Me.ignitionEnableBox.TabIndex = 4
        Me.ignitionEnableBox.TabStop = False
        Me.ignitionEnableBox.Text = "Ignition "
        '
        'IgnRangeFrame
        '
        Me.IgnRangeFrame.BorderColor = System.Drawing.Color.Black
        Me.IgnRangeFrame.Controls.Add(Me.IgnRangeMin)
        Me.IgnRangeFrame.Controls.Add(Me.IgnRangeMax)
        Me.IgnRangeFrame.Controls.Add(Me.IgnRangeTextMin)
        Me.IgnRangeFrame.Controls.Add(Me.IgnRangeTextMax)
        Me.IgnRangeFrame.Location = New System.Drawing.Point(255, 127)
        Me.IgnRangeFrame.Name = "IgnRangeFrame"
        Me.IgnRangeFrame.Size = New System.Drawing.Size(200, 138)
        Me.IgnRangeFrame.TabIndex = 3
        Me.IgnRangeFrame.TabStop = False
        Me.IgnRangeFrame.Text = "Ignition Range (DBTDC)  "
        '
        'IgnRangeMin
        '
        Me.IgnRangeMin.AutoSize = True
        Me.IgnRangeMin.Location = New System.Drawing.Point(33, 88)
        Me.IgnRangeMin.Name = "IgnRangeMin"
        Me.IgnRangeMin.Size = New System.Drawing.Size(24, 13)
        Me.IgnRangeMin.TabIndex = 9
        Me.IgnRangeMin.Text = "Min"
        '
        'IgnRangeMax
        '
        Me.IgnRangeMax.AutoSize = True
        Me.IgnRangeMax.Location = New System.Drawing.Point(33, 35)
        Me.IgnRangeMax.Name = "IgnRangeMax"
        Me.IgnRangeMax.Size = New System.Drawing.Size(27, 13)
        Me.IgnRangeMax.TabIndex = 8
        Me.IgnRangeMax.Text = "Max"
        '
        'IgnRangeTextMin
        '
        Me.IgnRangeTextMin.Location = New System.Drawing.Point(78, 80)
        Me.IgnRangeTextMin.myFormat = "F1"
        Me.IgnRangeTextMin.myMaxValue = 100!
        Me.IgnRangeTextMin.myMinValue = CType(0, Single)
        Me.IgnRangeTextMin.myValue = CType(0, Single)
        Me.IgnRangeTextMin.Name = "IgnRangeTextMin"
        Me.IgnRangeTextMin.Size = New System.Drawing.Size(100, 20)
        Me.IgnRangeTextMin.TabIndex = 1
        '
        'IgnRangeTextMax
        '
        Me.IgnRangeTextMax.Location = New System.Drawing.Point(78, 37)
        Me.IgnRangeTextMax.myFormat = "F1"
        Me.IgnRangeTextMax.myMaxValue = 100!
        Me.IgnRangeTextMax.myMinValue = CType(0, Single)
        Me.IgnRangeTextMax.myValue = CType(0, Single)
        Me.IgnRangeTextMax.Name = "IgnRangeTextMax"
        Me.IgnRangeTextMax.Size = New System.Drawing.Size(100, 20)
        Me.IgnRangeTextMax.TabIndex = 0
        '
        'ChargeTimeFrame
        '
        Me.ChargeTimeFrame.BorderColor = System.Drawing.Color.Black
        Me.ChargeTimeFrame.Controls.Add(Me.ChargeTimeButton)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeLabel5)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeLabel4)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeLabel3)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeLabel2)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeLabel1)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeText5)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeText4)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeText3)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeText2)
        Me.ChargeTimeFrame.Controls.Add(Me.chargeTimeText1)
        Me.ChargeTimeFrame.Location = New System.Drawing.Point(592, 47)
        Me.ChargeTimeFrame.Name = "ChargeTimeFrame"
        Me.ChargeTimeFrame.Size = New System.Drawing.Size(200, 275)
        Me.ChargeTimeFrame.TabIndex = 2
        Me.ChargeTimeFrame.TabStop = False
        Me.ChargeTimeFrame.Text = "Charge Time (ms)  "
        '
        'ChargeTimeButton
        '
        Me.ChargeTimeButton.Location = New System.Drawing.Point(55, 235)
        Me.ChargeTimeButton.Name = "ChargeTimeButton"
        Me.ChargeTimeButton.Size = New System.Drawing.Size(75, 23)
        Me.ChargeTimeButton.TabIndex = 10
        Me.ChargeTimeButton.Text = "Configure"
        Me.ChargeTimeButton.UseVisualStyleBackColor = True
        '
        'chargeTimeLabel5
        '
        Me.chargeTimeLabel5.AutoSize = True
        Me.chargeTimeLabel5.Location = New System.Drawing.Point(26, 180)
        Me.chargeTimeLabel5.Name = "chargeTimeLabel5"
        Me.chargeTimeLabel5.Size = New System.Drawing.Size(39, 13)
        Me.chargeTimeLabel5.TabIndex = 9
        Me.chargeTimeLabel5.Text = "Label8"
        '
        'chargeTimeLabel4
        '
        Me.chargeTimeLabel4.AutoSize = True
        Me.chargeTimeLabel4.Location = New System.Drawing.Point(26, 149)
        Me.chargeTimeLabel4.Name = "chargeTimeLabel4"
        Me.chargeTimeLabel4.Size = New System.Drawing.Size(39, 13)
        Me.chargeTimeLabel4.TabIndex = 8
        Me.chargeTimeLabel4.Text = "Label7"
        '
        'chargeTimeLabel3
        '
        Me.chargeTimeLabel3.AutoSize = True
        Me.chargeTimeLabel3.Location = New System.Drawing.Point(33, 121)
        Me.chargeTimeLabel3.Name = "chargeTimeLabel3"
        Me.chargeTimeLabel3.Size = New System.Drawing.Size(39, 13)
        Me.chargeTimeLabel3.TabIndex = 7
        Me.chargeTimeLabel3.Text = "Label6"
        '
        'chargeTimeLabel2
        '
        Me.chargeTimeLabel2.AutoSize = True
        Me.chargeTimeLabel2.Location = New System.Drawing.Point(33, 80)
        Me.chargeTimeLabel2.Name = "chargeTimeLabel2"
        Me.chargeTimeLabel2.Size = New System.Drawing.Size(39, 13)
        Me.chargeTimeLabel2.TabIndex = 6
        Me.chargeTimeLabel2.Text = "Label5"
        '
        'chargeTimeLabel1
        '
        Me.chargeTimeLabel1.AutoSize = True
        Me.chargeTimeLabel1.Location = New System.Drawing.Point(26, 44)
        Me.chargeTimeLabel1.Name = "chargeTimeLabel1"
        Me.chargeTimeLabel1.Size = New System.Drawing.Size(39, 13)
        Me.chargeTimeLabel1.TabIndex = 5
        Me.chargeTimeLabel1.Text = "Label4"
        '
        'chargeTimeText5
        '
        Me.chargeTimeText5.Location = New System.Drawing.Point(78, 198)
        Me.chargeTimeText5.myFormat = "F1"
        Me.chargeTimeText5.myMaxValue = 100!
        Me.chargeTimeText5.myMinValue = CType(0, Single)
        Me.chargeTimeText5.myValue = CType(0, Single)
        Me.chargeTimeText5.Name = "chargeTimeText5"
        Me.chargeTimeText5.Size = New System.Drawing.Size(100, 20)
        Me.chargeTimeText5.TabIndex = 4
        '
        'chargeTimeText4
        '
        Me.chargeTimeText4.Location = New System.Drawing.Point(78, 161)
        Me.chargeTimeText4.myFormat = "F1"
        Me.chargeTimeText4.myMaxValue = 100!
        Me.chargeTimeText4.myMinValue = CType(0, Single)
        Me.chargeTimeText4.myValue = CType(0, Single)
        Me.chargeTimeText4.Name = "chargeTimeText4"
        Me.chargeTimeText4.Size = New System.Drawing.Size(100, 20)
        Me.chargeTimeText4.TabIndex = 3
        '
        'chargeTimeText3
        '
        Me.chargeTimeText3.Location = New System.Drawing.Point(78, 121)
        Me.chargeTimeText3.myFormat = "F1"
        Me.chargeTimeText3.myMaxValue = 100!
        Me.chargeTimeText3.myMinValue = CType(0, Single)
        Me.chargeTimeText3.myValue = CType(0, Single)
        Me.chargeTimeText3.Name = "chargeTimeText3"
        Me.chargeTimeText3.Size = New System.Drawing.Size(100, 20)
        Me.chargeTimeText3.TabIndex = 2
        '
        'chargeTimeText2
        '
        Me.chargeTimeText2.Location = New System.Drawing.Point(78, 80)
        Me.chargeTimeText2.myFormat = "F1"
        Me.chargeTimeText2.myMaxValue = 100!
        Me.chargeTimeText2.myMinValue = CType(0, Single)
        Me.chargeTimeText2.myValue = CType(0, Single)
        Me.chargeTimeText2.Name = "chargeTimeText2"
        Me.chargeTimeText2.Size = New System.Drawing.Size(100, 20)
        Me.chargeTimeText2.TabIndex = 1
        '
        'chargeTimeText1
        '
        Me.chargeTimeText1.Location = New System.Drawing.Point(78, 37)
        Me.chargeTimeText1.myFormat = "F1"
        Me.chargeTimeText1.myMaxValue = 100!
        Me.chargeTimeText1.myMinValue = CType(0, Single)
        Me.chargeTimeText1.myValue = CType(0, Single)
        Me.chargeTimeText1.Name = "chargeTimeText1"
        Me.chargeTimeText1.Size = New System.Drawing.Size(100, 20)
        Me.chargeTimeText1.TabIndex = 0
        '
        'IgnitionTypeFrame
        '
        Me.IgnitionTypeFrame.BorderColor = System.Drawing.Color.Black
        Me.IgnitionTypeFrame.Controls.Add(Me.smartCoilCheck)
        Me.IgnitionTypeFrame.Controls.Add(Me.IgnitionTypeCombo)
        Me.IgnitionTypeFrame.Location = New System.Drawing.Point(226, 6)
        Me.IgnitionTypeFrame.Name = "IgnitionTypeFrame"
        Me.IgnitionTypeFrame.Size = New System.Drawing.Size(200, 100)
        Me.IgnitionTypeFrame.TabIndex = 1
        Me.IgnitionTypeFrame.TabStop = False
        Me.IgnitionTypeFrame.Text = "Ignition Type "
        '
        'smartCoilCheck
        '
        Me.smartCoilCheck.AutoSize = True
        Me.smartCoilCheck.Location = New System.Drawing.Point(42, 20)
        Me.smartCoilCheck.Name = "smartCoilCheck"
        Me.smartCoilCheck.Size = New System.Drawing.Size(109, 17)
        Me.smartCoilCheck.TabIndex = 1
        Me.smartCoilCheck.Text = "Enable Smart Coil"
        Me.smartCoilCheck.UseVisualStyleBackColor = True
        '
        'IgnitionTypeCombo
        '
        Me.IgnitionTypeCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.IgnitionTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.IgnitionTypeCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.IgnitionTypeCombo.FormattingEnabled = True
        Me.IgnitionTypeCombo.Location = New System.Drawing.Point(42, 44)
        Me.IgnitionTypeCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.IgnitionTypeCombo.Name = "IgnitionTypeCombo"
        Me.IgnitionTypeCombo.Size = New System.Drawing.Size(121, 21)
        Me.IgnitionTypeCombo.TabIndex = 0
        '
        'EngineTab
        '
        Me.EngineTab.Controls.Add(Me.TypeFrame)
        Me.EngineTab.Controls.Add(Me.tachFrame)
        Me.EngineTab.Controls.Add(Me.CrankFrame)
        Me.EngineTab.Controls.Add(Me.SyncFrame)
        Me.EngineTab.Controls.Add(Me.TriggerFrame)
        Me.EngineTab.Controls.Add(Me.LoadControlFrame)
        Me.EngineTab.Controls.Add(Me.CylinderFrame)
        Me.EngineTab.Location = New System.Drawing.Point(4, 22)
        Me.EngineTab.Name = "EngineTab"
        Me.EngineTab.Padding = New System.Windows.Forms.Padding(3)
        Me.EngineTab.Size = New System.Drawing.Size(813, 420)
        Me.EngineTab.TabIndex = 0
        Me.EngineTab.Text = "Engine"
        Me.EngineTab.UseVisualStyleBackColor = True
        '
        'TypeFrame
        '
        Me.TypeFrame.BorderColor = System.Drawing.Color.Black
        Me.TypeFrame.Controls.Add(Me.TypeCombo)
        Me.TypeFrame.Location = New System.Drawing.Point(667, 57)
        Me.TypeFrame.Name = "TypeFrame"
        Me.TypeFrame.Size = New System.Drawing.Size(150, 97)
        Me.TypeFrame.TabIndex = 10
        Me.TypeFrame.TabStop = False
        Me.TypeFrame.Text = "Engine Configuration  "
        Me.TypeFrame.UseCompatibleTextRendering = True
        '
        'TypeCombo
        '
        Me.TypeCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.TypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TypeCombo.FormattingEnabled = True
        Me.TypeCombo.Location = New System.Drawing.Point(6, 40)
        Me.TypeCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.TypeCombo.Name = "TypeCombo"
        Me.TypeCombo.Size = New System.Drawing.Size(121, 21)
        Me.TypeCombo.TabIndex = 1
        '
        'tachFrame
        '
        Me.tachFrame.BorderColor = System.Drawing.Color.Black
        Me.tachFrame.Controls.Add(Me.tachDutyCheckBox)
        Me.tachFrame.Controls.Add(Me.tachCombo)
        Me.tachFrame.Location = New System.Drawing.Point(27, 23)
        Me.tachFrame.Name = "tachFrame"
        Me.tachFrame.Size = New System.Drawing.Size(172, 64)
        Me.tachFrame.TabIndex = 9
        Me.tachFrame.TabStop = False
        Me.tachFrame.Text = "Tach Pulses per Rev "
        '
        'tachDutyCheckBox
        '
        Me.tachDutyCheckBox.AutoSize = True
        Me.tachDutyCheckBox.Location = New System.Drawing.Point(29, 47)
        Me.tachDutyCheckBox.Name = "tachDutyCheckBox"
        Me.tachDutyCheckBox.Size = New System.Drawing.Size(100, 17)
        Me.tachDutyCheckBox.TabIndex = 3
        Me.tachDutyCheckBox.Text = "50% Duty Cycle"
        Me.tachDutyCheckBox.UseVisualStyleBackColor = True
        '
        'tachCombo
        '
        Me.tachCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.tachCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tachCombo.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.tachCombo.FormattingEnabled = True
        Me.tachCombo.Location = New System.Drawing.Point(15, 19)
        Me.tachCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.tachCombo.Name = "tachCombo"
        Me.tachCombo.Size = New System.Drawing.Size(121, 24)
        Me.tachCombo.TabIndex = 1
        '
        'CrankFrame
        '
        Me.CrankFrame.BorderColor = System.Drawing.Color.Black
        Me.CrankFrame.Controls.Add(Me.CrankRpmText)
        Me.CrankFrame.Location = New System.Drawing.Point(27, 208)
        Me.CrankFrame.Name = "CrankFrame"
        Me.CrankFrame.Size = New System.Drawing.Size(200, 100)
        Me.CrankFrame.TabIndex = 8
        Me.CrankFrame.TabStop = False
        Me.CrankFrame.Text = "Cranking RPM  "
        '
        'CrankRpmText
        '
        Me.CrankRpmText.Location = New System.Drawing.Point(48, 42)
        Me.CrankRpmText.myFormat = "F1"
        Me.CrankRpmText.myMaxValue = 100!
        Me.CrankRpmText.myMinValue = CType(0, Single)
        Me.CrankRpmText.myValue = CType(0, Single)
        Me.CrankRpmText.Name = "CrankRpmText"
        Me.CrankRpmText.Size = New System.Drawing.Size(100, 20)
        Me.CrankRpmText.TabIndex = 1
        '
        'SyncFrame
        '
        Me.SyncFrame.BorderColor = System.Drawing.Color.Black
        Me.SyncFrame.Controls.Add(Me.random2SyncCheckBox)
        Me.SyncFrame.Controls.Add(Me.run2SyncCheckBox)
        Me.SyncFrame.Controls.Add(Me.syncToothText)
        Me.SyncFrame.Controls.Add(Me.syncToothLabel)
        Me.SyncFrame.Controls.Add(Me.SyncPeakCheck)
        Me.SyncFrame.Controls.Add(Me.SyncPolarityCheck)
        Me.SyncFrame.Controls.Add(Me.SyncSensorCombo)
        Me.SyncFrame.Controls.Add(Me.SyncPulseCombo)
        Me.SyncFrame.Location = New System.Drawing.Point(449, 43)
        Me.SyncFrame.Name = "SyncFrame"
        Me.SyncFrame.Size = New System.Drawing.Size(200, 347)
        Me.SyncFrame.TabIndex = 7
        Me.SyncFrame.TabStop = False
        Me.SyncFrame.Text = "Sync Input  "
        '
        'random2SyncCheckBox
        '
        Me.random2SyncCheckBox.AutoSize = True
        Me.random2SyncCheckBox.Location = New System.Drawing.Point(49, 217)
        Me.random2SyncCheckBox.Name = "random2SyncCheckBox"
        Me.random2SyncCheckBox.Size = New System.Drawing.Size(100, 17)
        Me.random2SyncCheckBox.TabIndex = 13
        Me.random2SyncCheckBox.Text = "Random-2-sync"
        Me.random2SyncCheckBox.UseVisualStyleBackColor = True
        '
        'run2SyncCheckBox
        '
        Me.run2SyncCheckBox.AutoSize = True
        Me.run2SyncCheckBox.Location = New System.Drawing.Point(49, 194)
        Me.run2SyncCheckBox.Name = "run2SyncCheckBox"
        Me.run2SyncCheckBox.Size = New System.Drawing.Size(80, 17)
        Me.run2SyncCheckBox.TabIndex = 12
        Me.run2SyncCheckBox.Text = "Run-2-sync"
        Me.run2SyncCheckBox.UseVisualStyleBackColor = True
        '
        'syncToothText
        '
        Me.syncToothText.Location = New System.Drawing.Point(94, 116)
        Me.syncToothText.myFormat = "F2"
        Me.syncToothText.myMaxValue = 100!
        Me.syncToothText.myMinValue = CType(0, Single)
        Me.syncToothText.myValue = CType(0, Single)
        Me.syncToothText.Name = "syncToothText"
        Me.syncToothText.Size = New System.Drawing.Size(100, 20)
        Me.syncToothText.TabIndex = 11
        '
        'syncToothLabel
        '
        Me.syncToothLabel.AutoSize = True
        Me.syncToothLabel.Location = New System.Drawing.Point(46, 119)
        Me.syncToothLabel.Name = "syncToothLabel"
        Me.syncToothLabel.Size = New System.Drawing.Size(39, 13)
        Me.syncToothLabel.TabIndex = 10
        Me.syncToothLabel.Text = "Label1"
        '
        'SyncPeakCheck
        '
        Me.SyncPeakCheck.AutoSize = True
        Me.SyncPeakCheck.Location = New System.Drawing.Point(49, 146)
        Me.SyncPeakCheck.Name = "SyncPeakCheck"
        Me.SyncPeakCheck.Size = New System.Drawing.Size(87, 17)
        Me.SyncPeakCheck.TabIndex = 6
        Me.SyncPeakCheck.Text = "CheckBox21"
        Me.SyncPeakCheck.UseVisualStyleBackColor = True
        '
        'SyncPolarityCheck
        '
        Me.SyncPolarityCheck.AutoSize = True
        Me.SyncPolarityCheck.Location = New System.Drawing.Point(49, 169)
        Me.SyncPolarityCheck.Name = "SyncPolarityCheck"
        Me.SyncPolarityCheck.Size = New System.Drawing.Size(87, 17)
        Me.SyncPolarityCheck.TabIndex = 5
        Me.SyncPolarityCheck.Text = "CheckBox21"
        Me.SyncPolarityCheck.UseVisualStyleBackColor = True
        '
        'SyncSensorCombo
        '
        Me.SyncSensorCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.SyncSensorCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SyncSensorCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.SyncSensorCombo.FormattingEnabled = True
        Me.SyncSensorCombo.Location = New System.Drawing.Point(49, 90)
        Me.SyncSensorCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.SyncSensorCombo.Name = "SyncSensorCombo"
        Me.SyncSensorCombo.Size = New System.Drawing.Size(121, 21)
        Me.SyncSensorCombo.TabIndex = 1
        '
        'SyncPulseCombo
        '
        Me.SyncPulseCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.SyncPulseCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SyncPulseCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.SyncPulseCombo.FormattingEnabled = True
        Me.SyncPulseCombo.Location = New System.Drawing.Point(48, 47)
        Me.SyncPulseCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.SyncPulseCombo.Name = "SyncPulseCombo"
        Me.SyncPulseCombo.Size = New System.Drawing.Size(121, 21)
        Me.SyncPulseCombo.TabIndex = 0
        '
        'TriggerFrame
        '
        Me.TriggerFrame.BorderColor = System.Drawing.Color.Black
        Me.TriggerFrame.Controls.Add(Me.sensitivityLabel)
        Me.TriggerFrame.Controls.Add(Me.sensitivityCombo)
        Me.TriggerFrame.Controls.Add(Me.triggerLabel)
        Me.TriggerFrame.Controls.Add(Me.TriggerFilterCombo)
        Me.TriggerFrame.Controls.Add(Me.TriggerPeakCheck)
        Me.TriggerFrame.Controls.Add(Me.TriggerPolarityCheck)
        Me.TriggerFrame.Controls.Add(Me.TriggerSensorCombo)
        Me.TriggerFrame.Controls.Add(Me.TriggerTypeCombo)
        Me.TriggerFrame.Location = New System.Drawing.Point(243, 107)
        Me.TriggerFrame.Name = "TriggerFrame"
        Me.TriggerFrame.Size = New System.Drawing.Size(200, 283)
        Me.TriggerFrame.TabIndex = 6
        Me.TriggerFrame.TabStop = False
        Me.TriggerFrame.Text = "Trigger Input  "
        '
        'sensitivityLabel
        '
        Me.sensitivityLabel.AutoSize = True
        Me.sensitivityLabel.Location = New System.Drawing.Point(152, 129)
        Me.sensitivityLabel.Name = "sensitivityLabel"
        Me.sensitivityLabel.Size = New System.Drawing.Size(39, 13)
        Me.sensitivityLabel.TabIndex = 10
        Me.sensitivityLabel.Text = "Label4"
        '
        'sensitivityCombo
        '
        Me.sensitivityCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.sensitivityCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.sensitivityCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.sensitivityCombo.FormattingEnabled = True
        Me.sensitivityCombo.Location = New System.Drawing.Point(25, 126)
        Me.sensitivityCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.sensitivityCombo.Name = "sensitivityCombo"
        Me.sensitivityCombo.Size = New System.Drawing.Size(121, 21)
        Me.sensitivityCombo.TabIndex = 8
        '
        'triggerLabel
        '
        Me.triggerLabel.AutoSize = True
        Me.triggerLabel.Location = New System.Drawing.Point(49, 247)
        Me.triggerLabel.Name = "triggerLabel"
        Me.triggerLabel.Size = New System.Drawing.Size(39, 13)
        Me.triggerLabel.TabIndex = 7
        Me.triggerLabel.Text = "Label4"
        '
        'TriggerFilterCombo
        '
        Me.TriggerFilterCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.TriggerFilterCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TriggerFilterCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TriggerFilterCombo.FormattingEnabled = True
        Me.TriggerFilterCombo.Location = New System.Drawing.Point(48, 219)
        Me.TriggerFilterCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.TriggerFilterCombo.Name = "TriggerFilterCombo"
        Me.TriggerFilterCombo.Size = New System.Drawing.Size(121, 21)
        Me.TriggerFilterCombo.TabIndex = 6
        '
        'TriggerPeakCheck
        '
        Me.TriggerPeakCheck.AutoSize = True
        Me.TriggerPeakCheck.Location = New System.Drawing.Point(36, 176)
        Me.TriggerPeakCheck.Name = "TriggerPeakCheck"
        Me.TriggerPeakCheck.Size = New System.Drawing.Size(87, 17)
        Me.TriggerPeakCheck.TabIndex = 5
        Me.TriggerPeakCheck.Text = "CheckBox21"
        Me.TriggerPeakCheck.UseVisualStyleBackColor = True
        '
        'TriggerPolarityCheck
        '
        Me.TriggerPolarityCheck.AutoSize = True
        Me.TriggerPolarityCheck.Location = New System.Drawing.Point(36, 153)
        Me.TriggerPolarityCheck.Name = "TriggerPolarityCheck"
        Me.TriggerPolarityCheck.Size = New System.Drawing.Size(87, 17)
        Me.TriggerPolarityCheck.TabIndex = 4
        Me.TriggerPolarityCheck.Text = "CheckBox21"
        Me.TriggerPolarityCheck.UseVisualStyleBackColor = True
        '
        'TriggerSensorCombo
        '
        Me.TriggerSensorCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.TriggerSensorCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TriggerSensorCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TriggerSensorCombo.FormattingEnabled = True
        Me.TriggerSensorCombo.Location = New System.Drawing.Point(49, 90)
        Me.TriggerSensorCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.TriggerSensorCombo.Name = "TriggerSensorCombo"
        Me.TriggerSensorCombo.Size = New System.Drawing.Size(121, 21)
        Me.TriggerSensorCombo.TabIndex = 1
        '
        'TriggerTypeCombo
        '
        Me.TriggerTypeCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.TriggerTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TriggerTypeCombo.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TriggerTypeCombo.FormattingEnabled = True
        Me.TriggerTypeCombo.Location = New System.Drawing.Point(48, 47)
        Me.TriggerTypeCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.TriggerTypeCombo.Name = "TriggerTypeCombo"
        Me.TriggerTypeCombo.Size = New System.Drawing.Size(121, 21)
        Me.TriggerTypeCombo.TabIndex = 0
        '
        'LoadControlFrame
        '
        Me.LoadControlFrame.BorderColor = System.Drawing.Color.Black
        Me.LoadControlFrame.Controls.Add(Me.LoadControlCombo)
        Me.LoadControlFrame.Location = New System.Drawing.Point(223, 23)
        Me.LoadControlFrame.Name = "LoadControlFrame"
        Me.LoadControlFrame.Size = New System.Drawing.Size(157, 64)
        Me.LoadControlFrame.TabIndex = 4
        Me.LoadControlFrame.TabStop = False
        Me.LoadControlFrame.Text = "Load Control "
        '
        'LoadControlCombo
        '
        Me.LoadControlCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.LoadControlCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LoadControlCombo.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.LoadControlCombo.FormattingEnabled = True
        Me.LoadControlCombo.Location = New System.Drawing.Point(20, 32)
        Me.LoadControlCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.LoadControlCombo.Name = "LoadControlCombo"
        Me.LoadControlCombo.Size = New System.Drawing.Size(121, 24)
        Me.LoadControlCombo.TabIndex = 0
        '
        'CylinderFrame
        '
        Me.CylinderFrame.BorderColor = System.Drawing.Color.Black
        Me.CylinderFrame.Controls.Add(Me.CylinderCombo)
        Me.CylinderFrame.Location = New System.Drawing.Point(29, 97)
        Me.CylinderFrame.Name = "CylinderFrame"
        Me.CylinderFrame.Size = New System.Drawing.Size(159, 89)
        Me.CylinderFrame.TabIndex = 3
        Me.CylinderFrame.TabStop = False
        Me.CylinderFrame.Text = "Cylinders "
        '
        'CylinderCombo
        '
        Me.CylinderCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CylinderCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CylinderCombo.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.CylinderCombo.FormattingEnabled = True
        Me.CylinderCombo.Location = New System.Drawing.Point(27, 36)
        Me.CylinderCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.CylinderCombo.Name = "CylinderCombo"
        Me.CylinderCombo.Size = New System.Drawing.Size(121, 24)
        Me.CylinderCombo.TabIndex = 0
        '
        'SetupTabControl
        '
        Me.SetupTabControl.Controls.Add(Me.EngineTab)
        Me.SetupTabControl.Controls.Add(Me.IgnitionTab)
        Me.SetupTabControl.Controls.Add(Me.EnableTab)
        Me.SetupTabControl.Controls.Add(Me.tdcTab)
        Me.SetupTabControl.Controls.Add(Me.RevLimitTab)
        Me.SetupTabControl.Location = New System.Drawing.Point(40, 12)
        Me.SetupTabControl.Name = "SetupTabControl"
        Me.SetupTabControl.SelectedIndex = 0
        Me.SetupTabControl.Size = New System.Drawing.Size(821, 446)
        Me.SetupTabControl.TabIndex = 0
        '
        'EnableTab
        '
        Me.EnableTab.Location = New System.Drawing.Point(4, 22)
        Me.EnableTab.Name = "EnableTab"
        Me.EnableTab.Padding = New System.Windows.Forms.Padding(3)
        Me.EnableTab.Size = New System.Drawing.Size(813, 420)
        Me.EnableTab.TabIndex = 6
        Me.EnableTab.Text = "Enables"
        Me.EnableTab.UseVisualStyleBackColor = True
        '
        'tdcTab
        '
        Me.tdcTab.Controls.Add(Me.tdcFrame)
        Me.tdcTab.Location = New System.Drawing.Point(4, 22)
        Me.tdcTab.Name = "tdcTab"
        Me.tdcTab.Padding = New System.Windows.Forms.Padding(3)
        Me.tdcTab.Size = New System.Drawing.Size(813, 420)
        Me.tdcTab.TabIndex = 5
        Me.tdcTab.Text = "Define TDC"
        Me.tdcTab.UseVisualStyleBackColor = True
        '
        'tdcFrame
        '
        Me.tdcFrame.BorderColor = System.Drawing.Color.Black
        Me.tdcFrame.Location = New System.Drawing.Point(38, 41)
        Me.tdcFrame.Name = "tdcFrame"
        Me.tdcFrame.Size = New System.Drawing.Size(573, 270)
        Me.tdcFrame.TabIndex = 0
        Me.tdcFrame.TabStop = False
        Me.tdcFrame.Text = "Define TDC"
        '
        'CheckBox21
        '
        Me.CheckBox21.AutoSize = True
        Me.CheckBox21.Location = New System.Drawing.Point(10, 202)
        Me.CheckBox21.Name = "CheckBox21"
        Me.CheckBox21.Size = New System.Drawing.Size(87, 17)
        Me.CheckBox21.TabIndex = 8
        Me.CheckBox21.Text = "CheckBox21"
        Me.CheckBox21.UseVisualStyleBackColor = True
        '
        'CheckBox20
        '
        Me.CheckBox20.AutoSize = True
        Me.CheckBox20.Location = New System.Drawing.Point(6, 180)
        Me.CheckBox20.Name = "CheckBox20"
        Me.CheckBox20.Size = New System.Drawing.Size(87, 17)
        Me.CheckBox20.TabIndex = 7
        Me.CheckBox20.Text = "CheckBox20"
        Me.CheckBox20.UseVisualStyleBackColor = True
        '
        'CheckBox7
        '
        Me.CheckBox7.AutoSize = True
        Me.CheckBox7.Location = New System.Drawing.Point(6, 157)
        Me.CheckBox7.Name = "CheckBox7"
        Me.CheckBox7.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox7.TabIndex = 6
        Me.CheckBox7.Text = "CheckBox7"
        Me.CheckBox7.UseVisualStyleBackColor = True
        '
        'CheckBox6
        '
        Me.CheckBox6.AutoSize = True
        Me.CheckBox6.Location = New System.Drawing.Point(6, 134)
        Me.CheckBox6.Name = "CheckBox6"
        Me.CheckBox6.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox6.TabIndex = 5
        Me.CheckBox6.Text = "CheckBox6"
        Me.CheckBox6.UseVisualStyleBackColor = True
        '
        'CheckBox5
        '
        Me.CheckBox5.AutoSize = True
        Me.CheckBox5.Location = New System.Drawing.Point(6, 111)
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox5.TabIndex = 4
        Me.CheckBox5.Text = "CheckBox5"
        Me.CheckBox5.UseVisualStyleBackColor = True
        '
        'CheckBox4
        '
        Me.CheckBox4.AutoSize = True
        Me.CheckBox4.Location = New System.Drawing.Point(6, 88)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox4.TabIndex = 3
        Me.CheckBox4.Text = "CheckBox4"
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Location = New System.Drawing.Point(6, 65)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox3.TabIndex = 2
        Me.CheckBox3.Text = "CheckBox3"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(6, 42)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox2.TabIndex = 1
        Me.CheckBox2.Text = "CheckBox2"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(6, 19)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox1.TabIndex = 0
        Me.CheckBox1.Text = "CheckBox1"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'MyComboBox1
        '
        Me.MyComboBox1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.MyComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.MyComboBox1.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.MyComboBox1.FormattingEnabled = True
        Me.MyComboBox1.Location = New System.Drawing.Point(43, 37)
        Me.MyComboBox1.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.MyComboBox1.Name = "MyComboBox1"
        Me.MyComboBox1.Size = New System.Drawing.Size(121, 24)
        Me.MyComboBox1.TabIndex = 3
        '
        'MyComboBox2
        '
        Me.MyComboBox2.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.MyComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.MyComboBox2.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.MyComboBox2.FormattingEnabled = True
        Me.MyComboBox2.Location = New System.Drawing.Point(42, 44)
        Me.MyComboBox2.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.MyComboBox2.Name = "MyComboBox2"
        Me.MyComboBox2.Size = New System.Drawing.Size(121, 21)
        Me.MyComboBox2.TabIndex = 0
        '
        'frmSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(983, 470)
        Me.Controls.Add(Me.SetupTabControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmSetup"
        Me.IgnitionTab.ResumeLayout(False)
        Me.IgnRangeFrame.ResumeLayout(False)
        Me.IgnRangeFrame.PerformLayout()
        Me.ChargeTimeFrame.ResumeLayout(False)
        Me.ChargeTimeFrame.PerformLayout()
        Me.IgnitionTypeFrame.ResumeLayout(False)
        Me.IgnitionTypeFrame.PerformLayout()
        Me.EngineTab.ResumeLayout(False)
        Me.TypeFrame.ResumeLayout(False)
        Me.tachFrame.ResumeLayout(False)
        Me.tachFrame.PerformLayout()
        Me.CrankFrame.ResumeLayout(False)
        Me.CrankFrame.PerformLayout()
        Me.SyncFrame.ResumeLayout(False)
        Me.SyncFrame.PerformLayout()
        Me.TriggerFrame.ResumeLayout(False)
        Me.TriggerFrame.PerformLayout()
        Me.LoadControlFrame.ResumeLayout(False)
        Me.CylinderFrame.ResumeLayout(False)
        Me.SetupTabControl.ResumeLayout(False)
        Me.tdcTab.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CheckBox8 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox9 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox10 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox11 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox12 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox13 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox14 As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents MyComboBox1 As MyComboBox
    Friend WithEvents MyComboBox2 As MyComboBox
    Friend WithEvents RevLimitTab As System.Windows.Forms.TabPage
    Friend WithEvents IgnitionTab As System.Windows.Forms.TabPage
    Friend WithEvents ChargeTimeFrame As MyFrameBox
    Friend WithEvents chargeTimeLabel5 As System.Windows.Forms.Label
    Friend WithEvents chargeTimeLabel4 As System.Windows.Forms.Label
    Friend WithEvents chargeTimeLabel3 As System.Windows.Forms.Label
    Friend WithEvents chargeTimeLabel2 As System.Windows.Forms.Label
    Friend WithEvents chargeTimeLabel1 As System.Windows.Forms.Label
    Friend WithEvents chargeTimeText5 As MyTextBox
    Friend WithEvents chargeTimeText4 As MyTextBox
    Friend WithEvents chargeTimeText3 As MyTextBox
    Friend WithEvents chargeTimeText2 As MyTextBox
    Friend WithEvents chargeTimeText1 As MyTextBox
    Friend WithEvents IgnitionTypeFrame As MyFrameBox
    Friend WithEvents IgnitionTypeCombo As MyComboBox
    Friend WithEvents EngineTab As System.Windows.Forms.TabPage
    Friend WithEvents TypeFrame As MyFrameBox
    Friend WithEvents TypeCombo As MyComboBox
    Friend WithEvents tachFrame As MyFrameBox
    Friend WithEvents tachCombo As MyComboBox
    Friend WithEvents CrankFrame As MyFrameBox
    Friend WithEvents CrankRpmText As MyTextBox
    Friend WithEvents SyncFrame As MyFrameBox
    Friend WithEvents SyncPeakCheck As System.Windows.Forms.CheckBox
    Friend WithEvents SyncPolarityCheck As System.Windows.Forms.CheckBox
    Friend WithEvents SyncSensorCombo As MyComboBox
    Friend WithEvents SyncPulseCombo As MyComboBox
    Friend WithEvents TriggerFrame As MyFrameBox
    Friend WithEvents TriggerPeakCheck As System.Windows.Forms.CheckBox
    Friend WithEvents TriggerPolarityCheck As System.Windows.Forms.CheckBox
    Friend WithEvents TriggerSensorCombo As MyComboBox
    Friend WithEvents TriggerTypeCombo As MyComboBox
    Friend WithEvents LoadControlFrame As MyFrameBox
    Friend WithEvents LoadControlCombo As MyComboBox
    Friend WithEvents CylinderFrame As MyFrameBox
    Friend WithEvents CylinderCombo As MyComboBox
    Friend WithEvents SetupTabControl As System.Windows.Forms.TabControl
    Friend WithEvents IgnRangeFrame As MyFrameBox
    Friend WithEvents IgnRangeMin As System.Windows.Forms.Label
    Friend WithEvents IgnRangeMax As System.Windows.Forms.Label
    Friend WithEvents IgnRangeTextMin As MyTextBox
    Friend WithEvents IgnRangeTextMax As MyTextBox
    Friend WithEvents tdcTab As System.Windows.Forms.TabPage
    Friend WithEvents tdcFrame As MyFrameBox
    Friend WithEvents syncToothText As MyTextBox
    Friend WithEvents syncToothLabel As System.Windows.Forms.Label
    Friend WithEvents smartCoilCheck As System.Windows.Forms.CheckBox
    Friend WithEvents EnableTab As System.Windows.Forms.TabPage
    Friend WithEvents CheckBox21 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox20 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox7 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox6 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents ignitionEnableBox As MyFrameBox
    Friend WithEvents TriggerFilterCombo As MyComboBox
    Friend WithEvents triggerLabel As System.Windows.Forms.Label
    Friend WithEvents run2SyncCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ChargeTimeButton As System.Windows.Forms.Button
    Friend WithEvents sensitivityCombo As MyComboBox
    Friend WithEvents sensitivityLabel As System.Windows.Forms.Label
    Friend WithEvents tachDutyCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents random2SyncCheckBox As System.Windows.Forms.CheckBox
End Class
