Imports System.Resources
Imports System.ComponentModel
Imports TD = RoborunPlus.TreeDesigner
Imports RoborunPlus.TreeHelpers
Imports System.Text.RegularExpressions
Imports LidorSystems.IntegralUI
Imports RoborunPlus.ChartHelpers
Imports RoborunPlus.TreeDesigner
Imports RoborunPlus.Loaders
Imports RoborunPlus.DSHelpers
Imports RoborunPlus.JoystickHelpers
Imports RoborunPlus.TreeDesigner.Toolbox
Imports RoborunPlus.TreeHelpers.Controls

Partial Public Class Roborun
    Inherits System.Windows.Forms.Form
    Implements TreeHelpers.Controls.IRangeEditorSupport

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart3()
        Dim ListItemColorStyle1 As LidorSystems.IntegralUI.Lists.Style.ListItemColorStyle = New LidorSystems.IntegralUI.Lists.Style.ListItemColorStyle
        Dim TreeNode1 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode2 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode3 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode4 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode5 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode6 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode7 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode8 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode9 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode10 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode11 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode12 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode13 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode14 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode15 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode16 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode17 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode18 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode19 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode20 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode21 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode22 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode23 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode24 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode25 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim TreeNode26 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode
        Dim WatermarkImage1 As LidorSystems.IntegralUI.Style.WatermarkImage = New LidorSystems.IntegralUI.Style.WatermarkImage
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Roborun))
        Me.btnLoadFromDisk.Location = New System.Drawing.Point(819, 144)
        Me.btnLoadFromDisk.Name = "btnLoadFromDisk"
        Me.btnLoadFromDisk.Size = New System.Drawing.Size(148, 33)
        Me.btnLoadFromDisk.TabIndex = 6
        Me.btnLoadFromDisk.Text = "Load Profile from Disk"
        Me.btnLoadFromDisk.UseVisualStyleBackColor = True
        'btnSaveToController
        Me.btnSaveToController.Location = New System.Drawing.Point(819, 89)
        Me.btnSaveToController.Name = "btnSaveToController"
        Me.btnSaveToController.Size = New System.Drawing.Size(148, 33)
        Me.btnSaveToController.TabIndex = 5
        Me.btnSaveToController.Text = "Save to Controller"
        Me.btnSaveToController.UseVisualStyleBackColor = True
        'btnLoadFromController
        Me.btnLoadFromController.Location = New System.Drawing.Point(819, 50)
        Me.btnLoadFromController.Name = "btnLoadFromController"
        Me.btnLoadFromController.Size = New System.Drawing.Size(148, 33)
        Me.btnLoadFromController.TabIndex = 4
        Me.btnLoadFromController.Text = "Load from Controller"
        Me.btnLoadFromController.UseVisualStyleBackColor = True
        'treePowerBoard
        Me.treePowerBoard.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.treePowerBoard.ContentPanel.BackColor = System.Drawing.Color.Transparent
        Me.treePowerBoard.ContentPanel.Location = New System.Drawing.Point(3, 3)
        Me.treePowerBoard.ContentPanel.Name = ""
        Me.treePowerBoard.ContentPanel.Size = New System.Drawing.Size(354, 523)
        Me.treePowerBoard.ContentPanel.TabIndex = 3
        Me.treePowerBoard.ContentPanel.TabStop = False
        Me.treePowerBoard.Cursor = System.Windows.Forms.Cursors.Default
        ListItemColorStyle1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.treePowerBoard.HoverNodeStyle = ListItemColorStyle1
        Me.treePowerBoard.ItemHighlightType = LidorSystems.IntegralUI.Lists.ListItemHighlightType.FullHighlightGradient
        Me.treePowerBoard.Location = New System.Drawing.Point(427, 53)
        Me.treePowerBoard.Name = "treePowerBoard"
        TreeNode2.TagString = "0;PWM Frequency(Hz): %Control%;PWM Frequency(Hz): <u>%ControlText%</u>;NodeTextBox;NoLookup;10;300;131"
        TreeNode2.Text = "PWM Frequency (Hz):"
        TreeNode3.TagString = "70;Max Volt: %Control%;Max Volt: <u>%ControlText%</u>;NodeTextBox;NoLookup;20;100;131"
        TreeNode3.Text = "Max Volt:"
        TreeNode5.TagString = "2;Sensitivity: %Control%;Sensitivity: <u>%ControlText%</u>;NodeComboBox;PWB_SCSENSITIVITY;0;0;121"
        TreeNode5.Text = "Sensitivity:"
        TreeNode4.Nodes.AddRange(New Object() {TreeNode5})
        TreeNode4.Text = "Short Circuit Protection"
        TreeNode1.Nodes.AddRange(New Object() {TreeNode2, TreeNode3, TreeNode4})
        TreeNode1.Text = "General"
        TreeNode7.TagString = "10;Amps Limit(A): %Control%;Amps Limit(A): <u>%ControlText%</u>;NodeTextBox;NoLookup;10;400;131"
        TreeNode7.Text = "Amps Limit:"
        TreeNode8.TagString = "20;Max Volt Out(%V): %Control%;Max Volt Out(%V): <u>%ControlText%</u>;NodeTextBox;NoLookup;10;100;131"
        TreeNode8.Text = "Max Volt Out(%V)"
        TreeNode9.TagString = "30;Operating Mode: %Control%;Operating Mode: <u>%ControlText%</u>;NodeComboBox;OPERATING_MODE;0;0;121"
        TreeNode9.Text = "Operating Mode:"
        TreeNode11.TagString = "40;Acceleration Mode: %Control%;Acceleration Mode: <u>%ControlText%</u>;NodeComboBox;MOT_ACCELRATION_MODE;0;0;121"
        TreeNode11.Text = "Acceleration Mode:"
        TreeNode12.TagString = "50;Acceleration: %Control%;Acceleration: <u>%ControlText%</u>;NodeTextBox;NoLookup;0;5000;131"
        TreeNode12.Text = "Acceleration:"
        TreeNode13.TagString = "60;Decceleration: %Control%;Decceleration: <u>%ControlText%</u>;NodeTextBox;NoLookup;0;5000;131"
        TreeNode13.Text = "Decceleration:"
        TreeNode10.Nodes.AddRange(New Object() {TreeNode11, TreeNode12, TreeNode13})
        TreeNode10.Text = "Acceleration"
        TreeNode15.TagString = "80;PID Mode: %Control%;PID Mode: <u>%ControlText%</u>;NodeComboBox;PID_MODE;0;0;121"
        TreeNode15.Text = "PID Mode:"
        TreeNode16.TagString = "90;Proportional Gain: %Control%;Proportional Gain: <u>%ControlText%</u>;NodeTextBox;NoLookup;0;1000;131"
        TreeNode16.Text = "Proportional Gain:"
        TreeNode17.TagString = "100;Integral Gain: %Control%;Integral Gain: <u>%ControlText%</u>;NodeTextBox;NoLookup;0;1000;131"
        TreeNode17.Text = "Integral Gain:"
        TreeNode18.TagString = "110;Differential Gain: %Control%;Differential Gain: <u>%ControlText%</u>;NodeTextBox;NoLookup;0;1000;131"
        TreeNode18.Text = "Differential Gain:"
        TreeNode14.Nodes.AddRange(New Object() {TreeNode15, TreeNode16, TreeNode17, TreeNode18})
        TreeNode14.Text = "Closed Loop Parameters"
        TreeNode6.Nodes.AddRange(New Object() {TreeNode7, TreeNode8, TreeNode9, TreeNode10, TreeNode14})
        TreeNode6.Selected = True
        TreeNode6.Text = "Motor Output"
        TreeNode20.TagString = "120;Safety Current: %Control%;Safety Current: <u>%ControlText%</u>;NodeTextBox;NoLookup;1;10;131"
        TreeNode20.Text = "Safety Current:"
        TreeNode22.TagString = "121;At 0% Output: %Control%;At 0% Output: <u>%ControlText%</u>;NodeTextBox;NoLookup;0;100;131"
        TreeNode22.Text = "At 0% Output:"
        TreeNode23.TagString = "122;At 25% Output: %Control%;At 25% Output: <u>%ControlText%</u>;NodeTextBox;NoLookup;0;100;131"
        TreeNode23.Text = "At 25% Output:"
        TreeNode24.TagString = "123;At 50% Output: %Control%;At 50% Output: <u>%ControlText%</u>;NodeTextBox;NoLookup;0;100;131"
        TreeNode24.Text = "At 50% Output:"
        TreeNode25.TagString = "124;At 75% Output: %Control%;At 75% Output: <u>%ControlText%</u>;NodeTextBox;NoLookup;0;100;131"
        TreeNode25.Text = "At 75% Output:"
        TreeNode26.TagString = "125;At 100% Output: %Control%;At 100% Output: <u>%ControlText%</u>;NodeTextBox;NoLookup;0;100;131"
        TreeNode26.Text = "At 100% Output:"
        TreeNode21.Nodes.AddRange(New Object() {TreeNode22, TreeNode23, TreeNode24, TreeNode25, TreeNode26})
        TreeNode21.Text = "Current Curve"
        TreeNode19.Nodes.AddRange(New Object() {TreeNode20, TreeNode21})
        TreeNode19.Text = "Separate Excitation"
        Me.treePowerBoard.Nodes.AddRange(New Object() {TreeNode1, TreeNode6, TreeNode19})
        Me.treePowerBoard.ShowToolTips = True
        Me.treePowerBoard.Size = New System.Drawing.Size(360, 529)
        Me.treePowerBoard.TabIndex = 3
        Me.treePowerBoard.Text = "TreeView1"
        Me.treePowerBoard.WatermarkImage = WatermarkImage1
        'Label8
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(424, 26)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(72, 13)
        Me.Label8.TabIndex = 2
        Me.Label8.Text = "Power Output"
        'Label5
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(38, 26)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(78, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Inputs/Outputs"
        'TabRun
        Me.TabRun.AutoScroll = True
        Me.TabRun.BackColor = System.Drawing.Color.White
        Me.TabRun.Controls.Add(Me.chkPulseInputs)
        Me.TabRun.Controls.Add(Me.chkAnalogInputs)
        Me.TabRun.Controls.Add(Me.chkDigitalOutputs)
        Me.TabRun.Controls.Add(Me.chkDigitalInputs)
        Me.TabRun.Controls.Add(Me.chkFault)
        Me.TabRun.Controls.Add(Me.chkStatus)
        Me.TabRun.Controls.Add(Me.R2CommandBox)
        Me.TabRun.Controls.Add(Me.RCB200AInputs)
        Me.TabRun.Controls.Add(Me.PulseBoxR2)
        Me.TabRun.Controls.Add(Me.ChartBox)
        Me.TabRun.Controls.Add(Me.RCB200DOutputs)
        Me.TabRun.Controls.Add(Me.GroupBox3)
        Me.TabRun.Controls.Add(Me.GroupBox1)
        Me.TabRun.Controls.Add(Me.RCB200DInputs)
        Me.TabRun.Location = New System.Drawing.Point(4, 22)
        Me.TabRun.Name = "TabRun"
        Me.TabRun.Size = New System.Drawing.Size(998, 600)
        Me.TabRun.TabIndex = 2
        Me.TabRun.Text = "Run"
        'chkPulseInputs
        Me.chkPulseInputs.AutoSize = True
        Me.chkPulseInputs.Checked = True
        Me.chkPulseInputs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkPulseInputs.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.chkPulseInputs.Location = New System.Drawing.Point(921, 1)
        Me.chkPulseInputs.Name = "chkPulseInputs"
        Me.chkPulseInputs.Size = New System.Drawing.Size(64, 17)
        Me.chkPulseInputs.TabIndex = 42
        Me.chkPulseInputs.Text = "Pulse In"
        Me.chkPulseInputs.UseVisualStyleBackColor = True
        'chkAnalogInputs
        Me.chkAnalogInputs.AutoSize = True
        Me.chkAnalogInputs.Checked = True
        Me.chkAnalogInputs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAnalogInputs.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.chkAnalogInputs.Location = New System.Drawing.Point(671, 1)
        Me.chkAnalogInputs.Name = "chkAnalogInputs"
        Me.chkAnalogInputs.Size = New System.Drawing.Size(91, 17)
        Me.chkAnalogInputs.TabIndex = 42
        Me.chkAnalogInputs.Text = "Analog Inputs"
        Me.chkAnalogInputs.UseVisualStyleBackColor = True
        'chkDigitalOutputs
        Me.chkDigitalOutputs.AutoSize = True
        Me.chkDigitalOutputs.Checked = True
        Me.chkDigitalOutputs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDigitalOutputs.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.chkDigitalOutputs.Location = New System.Drawing.Point(503, 84)
        Me.chkDigitalOutputs.Name = "chkDigitalOutputs"
        Me.chkDigitalOutputs.Size = New System.Drawing.Size(95, 17)
        Me.chkDigitalOutputs.TabIndex = 42
        Me.chkDigitalOutputs.Text = "Digital Outputs"
        Me.chkDigitalOutputs.UseVisualStyleBackColor = True
        'chkDigitalInputs
        Me.chkDigitalInputs.AutoSize = True
        Me.chkDigitalInputs.Checked = True
        Me.chkDigitalInputs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDigitalInputs.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.chkDigitalInputs.Location = New System.Drawing.Point(10, 84)
        Me.chkDigitalInputs.Name = "chkDigitalInputs"
        Me.chkDigitalInputs.Size = New System.Drawing.Size(87, 17)
        Me.chkDigitalInputs.TabIndex = 42
        Me.chkDigitalInputs.Text = "Digital Inputs"
        Me.chkDigitalInputs.UseVisualStyleBackColor = True
        'chkFault
        Me.chkFault.AutoSize = True
        Me.chkFault.Checked = True
        Me.chkFault.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFault.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.chkFault.Location = New System.Drawing.Point(10, 40)
        Me.chkFault.Name = "chkFault"
        Me.chkFault.Size = New System.Drawing.Size(49, 17)
        Me.chkFault.TabIndex = 41
        Me.chkFault.Text = "Fault"
        Me.chkFault.UseVisualStyleBackColor = True
        'chkStatus
        Me.chkStatus.AutoSize = True
        Me.chkStatus.Checked = True
        Me.chkStatus.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStatus.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.chkStatus.Location = New System.Drawing.Point(10, 0)
        Me.chkStatus.Name = "chkStatus"
        Me.chkStatus.Size = New System.Drawing.Size(56, 17)
        Me.chkStatus.TabIndex = 41
        Me.chkStatus.Text = "Status"
        Me.chkStatus.UseVisualStyleBackColor = True
        'R2CommandBox
        Me.R2CommandBox.Controls.Add(Me.GroupBox2)
        Me.R2CommandBox.Controls.Add(Me.chkJoin)
        Me.R2CommandBox.Controls.Add(Me.chkR2S1Mute)
        Me.R2CommandBox.Controls.Add(Me.btnR2S3Plus)
        Me.R2CommandBox.Controls.Add(Me.btnR2S2Plus)
        Me.R2CommandBox.Controls.Add(Me.btnR2S1Plus)
        Me.R2CommandBox.Controls.Add(Me.btnR2S3PlusPlus)
        Me.R2CommandBox.Controls.Add(Me.btnR2S2PlusPlus)
        Me.R2CommandBox.Controls.Add(Me.btnR2S1PlusPlus)
        Me.R2CommandBox.Controls.Add(Me.txtR2S3Value)
        Me.R2CommandBox.Controls.Add(Me.txtR2S2Value)
        Me.R2CommandBox.Controls.Add(Me.txtR2S1Value)
        Me.R2CommandBox.Controls.Add(Me.btnR2S3MinusMinus)
        Me.R2CommandBox.Controls.Add(Me.btnR2S2MinusMinus)
        Me.R2CommandBox.Controls.Add(Me.btnR2S1MinusMinus)
        Me.R2CommandBox.Controls.Add(Me.btnR2S3Stop)
        Me.R2CommandBox.Controls.Add(Me.btnR2S2Stop)
        Me.R2CommandBox.Controls.Add(Me.btnR2S3Minus)
        Me.R2CommandBox.Controls.Add(Me.btnR2S1Stop)
        Me.R2CommandBox.Controls.Add(Me.btnR2S2Minus)
        Me.R2CommandBox.Controls.Add(Me.trkR2S3)
        Me.R2CommandBox.Controls.Add(Me.btnR2S1Minus)
        Me.R2CommandBox.Controls.Add(Me.trkR2S2)
        Me.R2CommandBox.Controls.Add(Me.trkR2S1)
        Me.R2CommandBox.Location = New System.Drawing.Point(3, 191)
        Me.R2CommandBox.Name = "R2CommandBox"
        Me.R2CommandBox.Size = New System.Drawing.Size(989, 109)
        Me.R2CommandBox.TabIndex = 40
        Me.R2CommandBox.TabStop = False
        Me.R2CommandBox.Text = "Command"
        'GroupBox2
        Me.GroupBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.btnConfigJoystick)
        Me.GroupBox2.Controls.Add(Me.chkEnableJoystick)
        Me.GroupBox2.Location = New System.Drawing.Point(889, 8)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(94, 94)
        Me.GroupBox2.TabIndex = 23
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Joystick"
        'btnConfigJoystick
        Me.btnConfigJoystick.Location = New System.Drawing.Point(6, 43)
        Me.btnConfigJoystick.Name = "btnConfigJoystick"
        Me.btnConfigJoystick.Size = New System.Drawing.Size(75, 23)
        Me.btnConfigJoystick.TabIndex = 1
        Me.btnConfigJoystick.Text = "Config..."
        Me.btnConfigJoystick.UseVisualStyleBackColor = True
        'chkEnableJoystick
        Me.chkEnableJoystick.AutoSize = True
        Me.chkEnableJoystick.Location = New System.Drawing.Point(6, 20)
        Me.chkEnableJoystick.Name = "chkEnableJoystick"
        Me.chkEnableJoystick.Size = New System.Drawing.Size(59, 17)
        Me.chkEnableJoystick.TabIndex = 0
        Me.chkEnableJoystick.Text = "Enable"
        Me.chkEnableJoystick.UseVisualStyleBackColor = True
        'chkJoin
        Me.chkJoin.AutoSize = True
        Me.chkJoin.Location = New System.Drawing.Point(7, 38)
        Me.chkJoin.Name = "chkJoin"
        Me.chkJoin.Size = New System.Drawing.Size(45, 17)
        Me.chkJoin.TabIndex = 1
        Me.chkJoin.Text = "Join"
        Me.chkJoin.UseVisualStyleBackColor = True
        'chkR2S1Mute
        Me.chkR2S1Mute.AutoSize = True
        Me.chkR2S1Mute.Location = New System.Drawing.Point(7, 17)
        Me.chkR2S1Mute.Name = "chkR2S1Mute"
        Me.chkR2S1Mute.Size = New System.Drawing.Size(50, 17)
        Me.chkR2S1Mute.TabIndex = 0
        Me.chkR2S1Mute.Text = "Mute"
        Me.chkR2S1Mute.UseVisualStyleBackColor = True
        'btnR2S2Plus
        Me.btnR2S2Plus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnR2S2Plus.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnR2S2Plus.Location = New System.Drawing.Point(749, 42)
        Me.btnR2S2Plus.Name = "btnR2S2Plus"
        Me.btnR2S2Plus.Size = New System.Drawing.Size(30, 22)
        Me.btnR2S2Plus.TabIndex = 13
        Me.btnR2S2Plus.Tag = ""
        Me.btnR2S2Plus.Text = "+"
        Me.btnR2S2Plus.UseVisualStyleBackColor = True
        'btnR2S1Plus
        Me.btnR2S1Plus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnR2S1Plus.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnR2S1Plus.Location = New System.Drawing.Point(749, 14)
        Me.btnR2S1Plus.Name = "btnR2S1Plus"
        Me.btnR2S1Plus.Size = New System.Drawing.Size(30, 22)
        Me.btnR2S1Plus.TabIndex = 6
        Me.btnR2S1Plus.Text = "+"
        Me.btnR2S1Plus.UseVisualStyleBackColor = True
        'btnR2S2PlusPlus
        Me.btnR2S2PlusPlus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnR2S2PlusPlus.Font = New System.Drawing.Font("Tahoma", 7.0!)
        Me.btnR2S2PlusPlus.Location = New System.Drawing.Point(780, 42)
        Me.btnR2S2PlusPlus.Name = "btnR2S2PlusPlus"
        Me.btnR2S2PlusPlus.Size = New System.Drawing.Size(30, 22)
        Me.btnR2S2PlusPlus.TabIndex = 14
        Me.btnR2S2PlusPlus.Text = "++"
        Me.btnR2S2PlusPlus.UseVisualStyleBackColor = True
        'btnR2S1PlusPlus
        Me.btnR2S1PlusPlus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnR2S1PlusPlus.Font = New System.Drawing.Font("Tahoma", 7.0!)
        Me.btnR2S1PlusPlus.Location = New System.Drawing.Point(780, 14)
        Me.btnR2S1PlusPlus.Name = "btnR2S1PlusPlus"
        Me.btnR2S1PlusPlus.Size = New System.Drawing.Size(30, 22)
        Me.btnR2S1PlusPlus.TabIndex = 7
        Me.btnR2S1PlusPlus.Text = "++"
        Me.btnR2S1PlusPlus.UseVisualStyleBackColor = True
        'txtR2S2Value
        Me.txtR2S2Value.Location = New System.Drawing.Point(67, 43)
        Me.txtR2S2Value.Name = "txtR2S2Value"
        Me.txtR2S2Value.Size = New System.Drawing.Size(43, 20)
        Me.txtR2S2Value.TabIndex = 9
        'txtR2S1Value
        Me.txtR2S1Value.Location = New System.Drawing.Point(67, 15)
        Me.txtR2S1Value.Name = "txtR2S1Value"
        Me.txtR2S1Value.Size = New System.Drawing.Size(43, 20)
        Me.txtR2S1Value.TabIndex = 2
        'btnR2S2MinusMinus
        Me.btnR2S2MinusMinus.Location = New System.Drawing.Point(116, 42)
        Me.btnR2S2MinusMinus.Name = "btnR2S2MinusMinus"
        Me.btnR2S2MinusMinus.Size = New System.Drawing.Size(30, 22)
        Me.btnR2S2MinusMinus.TabIndex = 10
        Me.btnR2S2MinusMinus.Text = "- -"
        Me.btnR2S2MinusMinus.UseVisualStyleBackColor = True
        'btnR2S1MinusMinus
        Me.btnR2S1MinusMinus.Location = New System.Drawing.Point(116, 14)
        Me.btnR2S1MinusMinus.Name = "btnR2S1MinusMinus"
        Me.btnR2S1MinusMinus.Size = New System.Drawing.Size(30, 22)
        Me.btnR2S1MinusMinus.TabIndex = 3
        Me.btnR2S1MinusMinus.Text = "- -"
        Me.btnR2S1MinusMinus.UseVisualStyleBackColor = True
        'btnR2S2Stop
        Me.btnR2S2Stop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnR2S2Stop.Location = New System.Drawing.Point(816, 42)
        Me.btnR2S2Stop.Name = "btnR2S2Stop"
        Me.btnR2S2Stop.Size = New System.Drawing.Size(61, 22)
        Me.btnR2S2Stop.TabIndex = 15
        Me.btnR2S2Stop.Text = "Stop"
        Me.btnR2S2Stop.UseVisualStyleBackColor = True
        'btnR2S1Stop
        Me.btnR2S1Stop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnR2S1Stop.Location = New System.Drawing.Point(816, 14)
        Me.btnR2S1Stop.Name = "btnR2S1Stop"
        Me.btnR2S1Stop.Size = New System.Drawing.Size(61, 22)
        Me.btnR2S1Stop.TabIndex = 8
        Me.btnR2S1Stop.Text = "Stop"
        Me.btnR2S1Stop.UseVisualStyleBackColor = True
        'btnR2S2Minus
        Me.btnR2S2Minus.Location = New System.Drawing.Point(147, 42)
        Me.btnR2S2Minus.Name = "btnR2S2Minus"
        Me.btnR2S2Minus.Size = New System.Drawing.Size(30, 22)
        Me.btnR2S2Minus.TabIndex = 11
        Me.btnR2S2Minus.Text = "-"
        Me.btnR2S2Minus.UseVisualStyleBackColor = True
        'btnR2S1Minus
        Me.btnR2S1Minus.Location = New System.Drawing.Point(147, 14)
        Me.btnR2S1Minus.Name = "btnR2S1Minus"
        Me.btnR2S1Minus.Size = New System.Drawing.Size(30, 22)
        Me.btnR2S1Minus.TabIndex = 4
        Me.btnR2S1Minus.Text = "-"
        Me.btnR2S1Minus.UseVisualStyleBackColor = True
        'trkR2S2
        Me.trkR2S2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trkR2S2.AutoSize = False
        Me.trkR2S2.LargeChange = 10
        Me.trkR2S2.Location = New System.Drawing.Point(183, 42)
        Me.trkR2S2.Maximum = 1000
        Me.trkR2S2.Minimum = -1000
        Me.trkR2S2.Name = "trkR2S2"
        Me.trkR2S2.Size = New System.Drawing.Size(560, 22)
        Me.trkR2S2.TabIndex = 12
        Me.trkR2S2.TickStyle = System.Windows.Forms.TickStyle.None
        Me.trkR2S2.Value = -1000
        'trkR2S1
        Me.trkR2S1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trkR2S1.AutoSize = False
        Me.trkR2S1.LargeChange = 10
        Me.trkR2S1.Location = New System.Drawing.Point(183, 14)
        Me.trkR2S1.Maximum = 1000
        Me.trkR2S1.Name = "trkR2S1"
        Me.trkR2S1.Size = New System.Drawing.Size(560, 22)
        Me.trkR2S1.TabIndex = 5
        Me.trkR2S1.TickStyle = System.Windows.Forms.TickStyle.None
        'RCB200AInputs
        Me.RCB200AInputs.Controls.Add(Me.lstAnalogInputs)
        Me.RCB200AInputs.Location = New System.Drawing.Point(665, 0)
        Me.RCB200AInputs.Name = "RCB200AInputs"
        Me.RCB200AInputs.Size = New System.Drawing.Size(247, 191)
        Me.RCB200AInputs.TabIndex = 31
        Me.RCB200AInputs.TabStop = False
        'lstAnalogInputs
        Me.lstAnalogInputs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstAnalogInputs.ItemsCount = 20
        Me.lstAnalogInputs.Location = New System.Drawing.Point(3, 16)
        Me.lstAnalogInputs.Name = "lstAnalogInputs"
        Me.lstAnalogInputs.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.lstAnalogInputs.Size = New System.Drawing.Size(241, 172)
        Me.lstAnalogInputs.TabIndex = 41
        'PulseBoxR2
        Me.PulseBoxR2.Controls.Add(Me.lstPulseInputs)
        Me.PulseBoxR2.Location = New System.Drawing.Point(915, 0)
        Me.PulseBoxR2.Name = "PulseBoxR2"
        Me.PulseBoxR2.Size = New System.Drawing.Size(77, 191)
        Me.PulseBoxR2.TabIndex = 29
        Me.PulseBoxR2.TabStop = False
        'lstPulseInputs
        Me.lstPulseInputs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstPulseInputs.ItemsCount = 7
        Me.lstPulseInputs.Location = New System.Drawing.Point(3, 16)
        Me.lstPulseInputs.Name = "lstPulseInputs"
        Me.lstPulseInputs.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.lstPulseInputs.Size = New System.Drawing.Size(71, 172)
        Me.lstPulseInputs.TabIndex = 42
        'ChartBox
        Me.ChartBox.Controls.Add(Me.pnlR2FeederContainer)
        Me.ChartBox.Controls.Add(Me.pnlR2ChartContainer)
        Me.ChartBox.Location = New System.Drawing.Point(3, 299)
        Me.ChartBox.Name = "ChartBox"
        Me.ChartBox.Size = New System.Drawing.Size(989, 297)
        Me.ChartBox.TabIndex = 0
        Me.ChartBox.TabStop = False
        Me.ChartBox.Text = "Capture"
        'pnlR2FeederContainer
        Me.pnlR2FeederContainer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlR2FeederContainer.Controls.Add(Me.chartFeeder)
        Me.pnlR2FeederContainer.Location = New System.Drawing.Point(628, 6)
        Me.pnlR2FeederContainer.Name = "pnlR2FeederContainer"
        Me.pnlR2FeederContainer.Size = New System.Drawing.Size(355, 289)
        Me.pnlR2FeederContainer.TabIndex = 33
        'chartFeeder
        Me.chartFeeder.ActiveChannels = CType(resources.GetObject("chartFeeder.ActiveChannels"), System.Collections.Generic.Dictionary(Of String, System.Collections.Generic.Dictionary(Of Integer, Integer)))
        Me.chartFeeder.Captures = CType(resources.GetObject("chartFeeder.Captures"), RoborunPlus.TreeHelpers.PowerBoardCaptureCollection)
        Me.chartFeeder.CommandPrefix = ""
        Me.chartFeeder.CommandSuffix = ""
        Me.chartFeeder.IsRecording = True
        Me.chartFeeder.Location = New System.Drawing.Point(3, 1)
        Me.chartFeeder.Name = "chartFeeder"
        Me.chartFeeder.OffChannels = CType(resources.GetObject("chartFeeder.OffChannels"), System.Collections.Generic.List(Of Integer))
        Me.chartFeeder.OnChannels = CType(resources.GetObject("chartFeeder.OnChannels"), System.Collections.Generic.List(Of Integer))
        Me.chartFeeder.SelectedIndecis = CType(resources.GetObject("chartFeeder.SelectedIndecis"), System.Collections.Generic.List(Of Integer))
        Me.chartFeeder.ShowAnalogInputs = True
        Me.chartFeeder.ShowDigitalInputs = True
        Me.chartFeeder.ShowDigitalOutputs = True
        Me.chartFeeder.ShowFaultFlag = True
        Me.chartFeeder.ShowPulseInputs = True
        Me.chartFeeder.ShowStatusFlag = True
        Me.chartFeeder.Size = New System.Drawing.Size(349, 289)
        Me.chartFeeder.TabIndex = 1
        'pnlR2ChartContainer
        Me.pnlR2ChartContainer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlR2ChartContainer.Controls.Add(Me.chartDevice)
        Me.pnlR2ChartContainer.Location = New System.Drawing.Point(6, 14)
        Me.pnlR2ChartContainer.Name = "pnlR2ChartContainer"
        Me.pnlR2ChartContainer.Size = New System.Drawing.Size(616, 279)
        Me.pnlR2ChartContainer.TabIndex = 32
        'chartDevice
        Me.chartDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chartDevice.Location = New System.Drawing.Point(0, 0)
        Me.chartDevice.Name = "chartDevice"
        Me.chartDevice.OcxState = CType(resources.GetObject("chartDevice.OcxState"), System.Windows.Forms.AxHost.State)
        Me.chartDevice.Size = New System.Drawing.Size(616, 279)
        Me.chartDevice.TabIndex = 15
        'RCB200DOutputs
        Me.RCB200DOutputs.Controls.Add(Me.lstDigitalOutputs)
        Me.RCB200DOutputs.Location = New System.Drawing.Point(497, 86)
        Me.RCB200DOutputs.Name = "RCB200DOutputs"
        Me.RCB200DOutputs.Size = New System.Drawing.Size(162, 105)
        Me.RCB200DOutputs.TabIndex = 39
        Me.RCB200DOutputs.TabStop = False
        'GroupBox3
        Me.GroupBox3.Controls.Add(Me.lstFault)
        Me.GroupBox3.Location = New System.Drawing.Point(3, 42)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(656, 38)
        Me.GroupBox3.TabIndex = 38
        Me.GroupBox3.TabStop = False
        'GroupBox1
        Me.GroupBox1.Controls.Add(Me.lstStatus)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 1)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(656, 38)
        Me.GroupBox1.TabIndex = 38
        Me.GroupBox1.TabStop = False
        'RCB200DInputs
        Me.RCB200DInputs.Controls.Add(Me.lstDigitalInputs)
        Me.RCB200DInputs.Location = New System.Drawing.Point(3, 86)
        Me.RCB200DInputs.Name = "RCB200DInputs"
        Me.RCB200DInputs.Size = New System.Drawing.Size(488, 105)
        Me.RCB200DInputs.TabIndex = 38
        Me.RCB200DInputs.TabStop = False
        'TabConsole
        Me.TabConsole.BackColor = System.Drawing.Color.White
        Me.TabConsole.Controls.Add(Me.btnUpdateScript)
        Me.TabConsole.Controls.Add(Me.btnSetTime)
        Me.TabConsole.Controls.Add(Me.btnGetTime)
        Me.TabConsole.Controls.Add(Me.Label7)
        Me.TabConsole.Controls.Add(Me.txtTime)
        Me.TabConsole.Controls.Add(Me.chkShowControlCharacters)
        Me.TabConsole.Controls.Add(Me.btnUpdatePowerLogic)
        Me.TabConsole.Controls.Add(Me.btnUpdateControllerLogic)
        Me.TabConsole.Controls.Add(Me.btnUpdateFirmwareUSB)
        Me.TabConsole.Controls.Add(Me.btnUpdateFirmware)
        Me.TabConsole.Controls.Add(Me.Label3)
        Me.TabConsole.Controls.Add(Me.Label4)
        Me.TabConsole.Controls.Add(Me.btnCopyLog)
        Me.TabConsole.Controls.Add(Me.ClrButton)
        Me.TabConsole.Controls.Add(Me.StopButton)
        Me.TabConsole.Controls.Add(Me.TxData10)
        Me.TabConsole.Controls.Add(Me.TxData8)
        Me.TabConsole.Controls.Add(Me.TxData9)
        Me.TabConsole.Controls.Add(Me.TxData7)
        Me.TabConsole.Controls.Add(Me.TxData6)
        Me.TabConsole.Controls.Add(Me.TxData5)
        Me.TabConsole.Controls.Add(Me.TxData4)
        Me.TabConsole.Controls.Add(Me.SendButton10)
        Me.TabConsole.Controls.Add(Me.TxData3)
        Me.TabConsole.Controls.Add(Me.SendButton8)
        Me.TabConsole.Controls.Add(Me.SendButton9)
        Me.TabConsole.Controls.Add(Me.TxData2)
        Me.TabConsole.Controls.Add(Me.SendButton7)
        Me.TabConsole.Controls.Add(Me.TxData1)
        Me.TabConsole.Controls.Add(Me.SendButton6)
        Me.TabConsole.Controls.Add(Me.SendButton5)
        Me.TabConsole.Controls.Add(Me.SendButton4)
        Me.TabConsole.Controls.Add(Me.SendButton3)
        Me.TabConsole.Controls.Add(Me.SendButton2)
        Me.TabConsole.Controls.Add(Me.SendButton1)
        Me.TabConsole.Controls.Add(Me.LogViewer1)
        Me.TabConsole.Location = New System.Drawing.Point(4, 22)
        Me.TabConsole.Name = "TabConsole"
        Me.TabConsole.Size = New System.Drawing.Size(998, 600)
        Me.TabConsole.TabIndex = 3
        Me.TabConsole.Text = "Console"
        'btnUpdateScript
        Me.btnUpdateScript.Enabled = False
        Me.btnUpdateScript.Location = New System.Drawing.Point(27, 426)
        Me.btnUpdateScript.Name = "btnUpdateScript"
        Me.btnUpdateScript.Size = New System.Drawing.Size(227, 23)
        Me.btnUpdateScript.TabIndex = 23
        Me.btnUpdateScript.Text = "Update Script..."
        Me.btnUpdateScript.UseVisualStyleBackColor = True
        'btnSetTime
        Me.btnSetTime.Enabled = False
        Me.btnSetTime.Location = New System.Drawing.Point(258, 339)
        Me.btnSetTime.Name = "btnSetTime"
        Me.btnSetTime.Size = New System.Drawing.Size(39, 23)
        Me.btnSetTime.TabIndex = 33
        Me.btnSetTime.Text = "Set"
        Me.btnSetTime.UseVisualStyleBackColor = True
        'btnGetTime
        Me.btnGetTime.Enabled = False
        Me.btnGetTime.Location = New System.Drawing.Point(215, 339)
        Me.btnGetTime.Name = "btnGetTime"
        Me.btnGetTime.Size = New System.Drawing.Size(39, 23)
        Me.btnGetTime.TabIndex = 33
        Me.btnGetTime.Text = "Get"
        Me.btnGetTime.UseVisualStyleBackColor = True
        'Label7
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(24, 344)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(33, 13)
        Me.Label7.TabIndex = 32
        Me.Label7.Text = "Time:"
        'txtTime
        Me.txtTime.Location = New System.Drawing.Point(63, 340)
        Me.txtTime.Name = "txtTime"
        Me.txtTime.ReadOnly = True
        Me.txtTime.Size = New System.Drawing.Size(146, 20)
        Me.txtTime.TabIndex = 31
        'chkShowControlCharacters
        Me.chkShowControlCharacters.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkShowControlCharacters.AutoSize = True
        Me.chkShowControlCharacters.Location = New System.Drawing.Point(824, 13)
        Me.chkShowControlCharacters.Name = "chkShowControlCharacters"
        Me.chkShowControlCharacters.Size = New System.Drawing.Size(143, 17)
        Me.chkShowControlCharacters.TabIndex = 29
        Me.chkShowControlCharacters.Text = "Show Control Characters"
        Me.chkShowControlCharacters.UseVisualStyleBackColor = True
        'btnUpdatePowerLogic
        Me.btnUpdatePowerLogic.Location = New System.Drawing.Point(27, 485)
        Me.btnUpdatePowerLogic.Name = "btnUpdatePowerLogic"
        Me.btnUpdatePowerLogic.Size = New System.Drawing.Size(227, 23)
        Me.btnUpdatePowerLogic.TabIndex = 25
        Me.btnUpdatePowerLogic.Text = "Update Power Unit Logic..."
        Me.btnUpdatePowerLogic.UseVisualStyleBackColor = True
        'btnUpdateControllerLogic
        Me.btnUpdateControllerLogic.Location = New System.Drawing.Point(27, 456)
        Me.btnUpdateControllerLogic.Name = "btnUpdateControllerLogic"
        Me.btnUpdateControllerLogic.Size = New System.Drawing.Size(227, 23)
        Me.btnUpdateControllerLogic.TabIndex = 24
        Me.btnUpdateControllerLogic.Text = "Update Control Unit Logic..."
        Me.btnUpdateControllerLogic.UseVisualStyleBackColor = True
        'btnUpdateFirmwareUSB
        Me.btnUpdateFirmwareUSB.Location = New System.Drawing.Point(27, 397)
        Me.btnUpdateFirmwareUSB.Name = "btnUpdateFirmwareUSB"
        Me.btnUpdateFirmwareUSB.Size = New System.Drawing.Size(227, 23)
        Me.btnUpdateFirmwareUSB.TabIndex = 23
        Me.btnUpdateFirmwareUSB.Text = "Update Controller Firmware via USB..."
        Me.btnUpdateFirmwareUSB.UseVisualStyleBackColor = True
        'btnUpdateFirmware
        Me.btnUpdateFirmware.Location = New System.Drawing.Point(27, 368)
        Me.btnUpdateFirmware.Name = "btnUpdateFirmware"
        Me.btnUpdateFirmware.Size = New System.Drawing.Size(227, 23)
        Me.btnUpdateFirmware.TabIndex = 22
        Me.btnUpdateFirmware.Text = "Update Controller Firmware via COM port..."
        Me.btnUpdateFirmware.UseVisualStyleBackColor = True
        'Label3
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(24, 13)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Out data"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'Label4
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(328, 13)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 13)
        Me.Label4.TabIndex = 28
        Me.Label4.Text = "In data"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'btnCopyLog
        Me.btnCopyLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCopyLog.Location = New System.Drawing.Point(876, 574)
        Me.btnCopyLog.Name = "btnCopyLog"
        Me.btnCopyLog.Size = New System.Drawing.Size(91, 23)
        Me.btnCopyLog.TabIndex = 27
        Me.btnCopyLog.Text = "Copy Log"
        Me.btnCopyLog.UseVisualStyleBackColor = True
        'ClrButton
        Me.ClrButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ClrButton.Location = New System.Drawing.Point(779, 574)
        Me.ClrButton.Name = "ClrButton"
        Me.ClrButton.Size = New System.Drawing.Size(91, 23)
        Me.ClrButton.TabIndex = 26
        Me.ClrButton.Text = "Clear Log"
        Me.ClrButton.UseVisualStyleBackColor = True
        'StopButton
        Me.StopButton.Location = New System.Drawing.Point(247, 310)
        Me.StopButton.Name = "StopButton"
        Me.StopButton.Size = New System.Drawing.Size(50, 23)
        Me.StopButton.TabIndex = 21
        Me.StopButton.Text = "Stop"
        Me.StopButton.UseVisualStyleBackColor = True
        'TxData10
        Me.TxData10.AcceptsReturn = True
        Me.TxData10.Location = New System.Drawing.Point(27, 283)
        Me.TxData10.Name = "TxData10"
        Me.TxData10.Size = New System.Drawing.Size(203, 20)
        Me.TxData10.TabIndex = 19
        'TxData8
        Me.TxData8.AcceptsReturn = True
        Me.TxData8.Location = New System.Drawing.Point(27, 231)
        Me.TxData8.Name = "TxData8"
        Me.TxData8.Size = New System.Drawing.Size(203, 20)
        Me.TxData8.TabIndex = 15
        'TxData9
        Me.TxData9.AcceptsReturn = True
        Me.TxData9.Location = New System.Drawing.Point(27, 257)
        Me.TxData9.Name = "TxData9"
        Me.TxData9.Size = New System.Drawing.Size(203, 20)
        Me.TxData9.TabIndex = 17
        'TxData7
        Me.TxData7.AcceptsReturn = True
        Me.TxData7.Location = New System.Drawing.Point(27, 205)
        Me.TxData7.Name = "TxData7"
        Me.TxData7.Size = New System.Drawing.Size(203, 20)
        Me.TxData7.TabIndex = 13
        'TxData6
        Me.TxData6.AcceptsReturn = True
        Me.TxData6.Location = New System.Drawing.Point(27, 179)
        Me.TxData6.Name = "TxData6"
        Me.TxData6.Size = New System.Drawing.Size(203, 20)
        Me.TxData6.TabIndex = 11
        'TxData5
        Me.TxData5.AcceptsReturn = True
        Me.TxData5.Location = New System.Drawing.Point(27, 152)
        Me.TxData5.Name = "TxData5"
        Me.TxData5.Size = New System.Drawing.Size(203, 20)
        Me.TxData5.TabIndex = 9
        'TxData4
        Me.TxData4.AcceptsReturn = True
        Me.TxData4.Location = New System.Drawing.Point(27, 125)
        Me.TxData4.Name = "TxData4"
        Me.TxData4.Size = New System.Drawing.Size(203, 20)
        Me.TxData4.TabIndex = 7
        'SendButton10
        Me.SendButton10.Location = New System.Drawing.Point(247, 283)
        Me.SendButton10.Name = "SendButton10"
        Me.SendButton10.Size = New System.Drawing.Size(50, 21)
        Me.SendButton10.TabIndex = 20
        Me.SendButton10.Text = "Send"
        Me.SendButton10.UseVisualStyleBackColor = True
        'TxData3
        Me.TxData3.AcceptsReturn = True
        Me.TxData3.Location = New System.Drawing.Point(27, 98)
        Me.TxData3.Name = "TxData3"
        Me.TxData3.Size = New System.Drawing.Size(203, 20)
        Me.TxData3.TabIndex = 5
        'SendButton8
        Me.SendButton8.Location = New System.Drawing.Point(247, 231)
        Me.SendButton8.Name = "SendButton8"
        Me.SendButton8.Size = New System.Drawing.Size(50, 21)
        Me.SendButton8.TabIndex = 16
        Me.SendButton8.Text = "Send"
        Me.SendButton8.UseVisualStyleBackColor = True
        'SendButton9
        Me.SendButton9.Location = New System.Drawing.Point(247, 257)
        Me.SendButton9.Name = "SendButton9"
        Me.SendButton9.Size = New System.Drawing.Size(50, 21)
        Me.SendButton9.TabIndex = 18
        Me.SendButton9.Text = "Send"
        Me.SendButton9.UseVisualStyleBackColor = True
        'TxData2
        Me.TxData2.AcceptsReturn = True
        Me.TxData2.Location = New System.Drawing.Point(27, 71)
        Me.TxData2.Name = "TxData2"
        Me.TxData2.Size = New System.Drawing.Size(203, 20)
        Me.TxData2.TabIndex = 3
        'SendButton7
        Me.SendButton7.Location = New System.Drawing.Point(247, 205)
        Me.SendButton7.Name = "SendButton7"
        Me.SendButton7.Size = New System.Drawing.Size(50, 21)
        Me.SendButton7.TabIndex = 14
        Me.SendButton7.Text = "Send"
        Me.SendButton7.UseVisualStyleBackColor = True
        'TxData1
        Me.TxData1.AcceptsReturn = True
        Me.TxData1.Location = New System.Drawing.Point(27, 44)
        Me.TxData1.Name = "TxData1"
        Me.TxData1.Size = New System.Drawing.Size(203, 20)
        Me.TxData1.TabIndex = 1
        'SendButton6
        Me.SendButton6.Location = New System.Drawing.Point(247, 179)
        Me.SendButton6.Name = "SendButton6"
        Me.SendButton6.Size = New System.Drawing.Size(50, 21)
        Me.SendButton6.TabIndex = 12
        Me.SendButton6.Text = "Send"
        Me.SendButton6.UseVisualStyleBackColor = True
        'SendButton5
        Me.SendButton5.Location = New System.Drawing.Point(247, 152)
        Me.SendButton5.Name = "SendButton5"
        Me.SendButton5.Size = New System.Drawing.Size(50, 21)
        Me.SendButton5.TabIndex = 10
        Me.SendButton5.Text = "Send"
        Me.SendButton5.UseVisualStyleBackColor = True
        'SendButton4
        Me.SendButton4.Location = New System.Drawing.Point(247, 125)
        Me.SendButton4.Name = "SendButton4"
        Me.SendButton4.Size = New System.Drawing.Size(50, 21)
        Me.SendButton4.TabIndex = 8
        Me.SendButton4.Text = "Send"
        Me.SendButton4.UseVisualStyleBackColor = True
        'SendButton3
        Me.SendButton3.Location = New System.Drawing.Point(247, 98)
        Me.SendButton3.Name = "SendButton3"
        Me.SendButton3.Size = New System.Drawing.Size(50, 21)
        Me.SendButton3.TabIndex = 6
        Me.SendButton3.Text = "Send"
        Me.SendButton3.UseVisualStyleBackColor = True
        'SendButton2
        Me.SendButton2.Location = New System.Drawing.Point(247, 71)
        Me.SendButton2.Name = "SendButton2"
        Me.SendButton2.Size = New System.Drawing.Size(50, 21)
        Me.SendButton2.TabIndex = 4
        Me.SendButton2.Text = "Send"
        Me.SendButton2.UseVisualStyleBackColor = True
        'SendButton1
        Me.SendButton1.Location = New System.Drawing.Point(247, 44)
        Me.SendButton1.Name = "SendButton1"
    End Sub

End Class
