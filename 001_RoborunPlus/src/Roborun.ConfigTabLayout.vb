#Region "  Imports "

Imports System.Resources
Imports System.Threading
Imports System.IO.Ports
Imports System.Math
Imports System.Drawing.Printing
Imports System.ComponentModel

Imports Evrelio.MicroBasic

Imports LidorSystems.IntegralUI
Imports LidorSystems.IntegralUI.Lists
Imports LidorSystems.IntegralUI.Lists.TreeView

Imports TreeDesigner
Imports TreeDesigner.Common2

#End Region

Partial Public Class Roborun
    Inherits System.Windows.Forms.Form
    Implements TreeHelpers.Controls.IRangeEditorSupport

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponentPart2()

        Dim TreeNode7 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode8 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode9 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode10 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode11 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode17 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode18 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode19 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode20 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode21 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode22 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode23 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode24 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode26 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode27 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode28 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode29 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode30 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode31 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode32 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode33 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode34 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode35 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode36 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode37 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode38 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode39 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode40 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode41 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode42 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode43 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode44 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode45 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode46 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode47 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode48 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode49 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode50 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode51 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode52 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode53 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode56 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode57 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode58 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode59 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode60 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode62 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode63 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode64 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode66 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode67 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode68 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode69 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode70 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode71 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode72 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode73 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode74 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode75 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode76 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode78 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode79 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode80 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode81 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode82 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode83 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode84 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode85 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode86 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode87 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode88 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode90 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode91 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode92 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode93 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode94 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode95 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode96 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode97 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode98 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode99 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode100 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode102 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode103 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode104 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode105 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode106 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode107 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode108 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode109 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode110 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode113 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode111 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode112 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode114 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode115 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode116 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode117 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode118 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode119 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode120 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode121 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode122 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode123 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode124 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode126 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode127 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode128 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode129 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode130 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode131 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode132 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode133 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode134 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode135 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode136 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode138 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode139 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode140 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode141 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode142 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode143 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode144 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode145 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode146 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode147 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode148 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode150 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode151 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode152 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode153 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode154 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode155 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode156 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode157 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode158 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode159 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode160 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode162 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode164 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode165 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode166 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode167 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode168 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode169 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode170 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim TreeNode171 As LidorSystems.IntegralUI.Lists.TreeNode = New LidorSystems.IntegralUI.Lists.TreeNode()
        Dim WatermarkImage1 As LidorSystems.IntegralUI.Style.WatermarkImage = New LidorSystems.IntegralUI.Style.WatermarkImage()
        TreeNode9.TagString = "370;Priority 1: %Control%;Priority 1: <u>%ControlText%</u>;NodeComboBox;COMMAND_PR" & _
            "IORITY;0;0;121"
        TreeNode9.Text = "Priority 1"
        TreeNode10.TagString = "371;Priority 2: %Control%;Priority 2: <u>%ControlText%</u>;NodeComboBox;COMMAND_PR" & _
            "IORITY;1;0;121"
        TreeNode10.Text = "Priority 2"
        TreeNode11.TagString = "372;Priority 3: %Control%;Priority 3: <u>%ControlText%</u>;NodeComboBox;COMMAND_PR" & _
            "IORITY;3;0;121"
        TreeNode11.Text = "Priority 3"
        TreeNode8.Nodes.AddRange(New Object() {TreeNode9, TreeNode10, TreeNode11})
        TreeNode8.Text = "Command Priorities"
        TreeNode19.TagString = "380;Watchdog (s): %Control%;Watchdog (s): <u>%ControlText%</u>;NodeTextBox;NoLooku" & _
            "p;0;255;131"
        TreeNode19.Text = "Watchdog (s)"
        TreeNode18.Nodes.AddRange(New Object() {TreeNode19})
        TreeNode18.Text = "RS232 Safety"
        TreeNode21.TagString = "381;Keep within Min/Max: %Control%;Keep within Min/Max: <u>%ControlText%</u>;NodeC" & _
            "omboBox;ENABLE_DISABLE;1;0;121"
        TreeNode21.Text = "Keep within Min/Max"
        TreeNode20.Nodes.AddRange(New Object() {TreeNode21})
        TreeNode20.Text = "Pulse Safety"
        TreeNode23.TagString = "382;Center to Start: %Control%;Center to Start: <u>%ControlText%</u>;NodeComboBox;" & _
            "ENABLE_DISABLE;1;0;121"
        TreeNode23.Text = "Center to Start"
        TreeNode24.TagString = "383;Keep within Min/Max: %Control%;Keep within Min/Max: <u>%ControlText%</u>;NodeC" & _
            "omboBox;ENABLE_DISABLE;1;0;121"
        TreeNode24.Text = "Keep within Min/Max"
        TreeNode22.Nodes.AddRange(New Object() {TreeNode23, TreeNode24})
        TreeNode22.Text = "Analog Safety"
        TreeNode17.Nodes.AddRange(New Object() {TreeNode18, TreeNode20, TreeNode22})
        TreeNode17.Text = "Command Safety"
        TreeNode7.Nodes.AddRange(New Object() {TreeNode8, TreeNode17})
        TreeNode7.Selected = True
        TreeNode7.Text = "Commands"
        TreeNode28.TagString = "0;Active Level: %Control%;Active Level: <u>%ControlText%</u>;NodeComboBox;DIN_LEVEL" & _
            ";0;0;121"
        TreeNode28.Text = "Active Level"
        TreeNode29.TagString = "40;Action: %Control%;Action: <u>%ControlText%</u>;NodeCheckComboBox;DIN_ACTION;0;0" & _
            ";121;1,2,3,4"
        TreeNode29.Text = "Action"
        TreeNode27.Nodes.AddRange(New Object() {TreeNode28, TreeNode29})
        TreeNode27.Text = "DIN1"
        TreeNode31.TagString = "1;Active Level: %Control%;Active Level: <u>%ControlText%</u>;NodeComboBox;DIN_LEVEL" & _
            ";0;0;121"
        TreeNode31.Text = "Active Level"
        TreeNode32.TagString = "41;Action: %Control%;Action: <u>%ControlText%</u>;NodeCheckComboBox;DIN_ACTION;0;0" & _
            ";121;1,2,3,4"
        TreeNode32.Text = "Action"
        TreeNode30.Nodes.AddRange(New Object() {TreeNode31, TreeNode32})
        TreeNode30.Text = "DIN2"
        TreeNode34.TagString = "2;Active Level: %Control%;Active Level: <u>%ControlText%</u>;NodeComboBox;DIN_LEVEL" & _
            ";0;0;121"
        TreeNode34.Text = "Active Level"
        TreeNode35.TagString = "42;Action: %Control%;Action: <u>%ControlText%</u>;NodeCheckComboBox;DIN_ACTION;0;0" & _
            ";121;1,2,3,4"
        TreeNode35.Text = "Action"
        TreeNode33.Nodes.AddRange(New Object() {TreeNode34, TreeNode35})
        TreeNode33.Text = "DIN3"
        TreeNode37.TagString = "3;Active Level: %Control%;Active Level: <u>%ControlText%</u>;NodeComboBox;DIN_LEVEL" & _
            ";0;0;121"
        TreeNode37.Text = "Active Level"
        TreeNode38.TagString = "43;Action: %Control%;Action: <u>%ControlText%</u>;NodeCheckComboBox;DIN_ACTION;0;0" & _
            ";121;1,2,3,4"
        TreeNode38.Text = "Action"
        TreeNode36.Nodes.AddRange(New Object() {TreeNode37, TreeNode38})
        TreeNode36.Text = "DIN4"
        TreeNode40.TagString = "4;Active Level: %Control%;Active Level: <u>%ControlText%</u>;NodeComboBox;DIN_LEVEL" & _
            ";0;0;121"
        TreeNode40.Text = "Active Level"
        TreeNode41.TagString = "44;Action: %Control%;Action: <u>%ControlText%</u>;NodeCheckComboBox;DIN_ACTION;0;0" & _
            ";121;1,2,3,4"
        TreeNode41.Text = "Action"
        TreeNode39.Nodes.AddRange(New Object() {TreeNode40, TreeNode41})
        TreeNode39.Text = "DIN5"
        TreeNode43.TagString = "5;Active Level: %Control%;Active Level: <u>%ControlText%</u>;NodeComboBox;DIN_LEVEL" & _
            ";0;0;121"
        TreeNode43.Text = "Active Level"
        TreeNode44.TagString = "45;Action: %Control%;Action: <u>%ControlText%</u>;NodeCheckComboBox;DIN_ACTION;0;0" & _
            ";121;1,2,3,4"
        TreeNode44.Text = "Action"
        TreeNode42.Nodes.AddRange(New Object() {TreeNode43, TreeNode44})
        TreeNode42.Text = "DIN6"
        TreeNode46.TagString = "6;Active Level: %Control%;Active Level: <u>%ControlText%</u>;NodeComboBox;DIN_LEVEL" & _
            ";0;0;121"
        TreeNode46.Text = "Active Level"
        TreeNode47.TagString = "46;Action: %Control%;Action: <u>%ControlText%</u>;NodeCheckComboBox;DIN_ACTION;0;0" & _
            ";121;1,2,3,4"
        TreeNode47.Text = "Action"
        TreeNode45.Nodes.AddRange(New Object() {TreeNode46, TreeNode47})
        TreeNode45.Text = "DIN7"
        TreeNode49.TagString = "7;Active Level: %Control%;Active Level: <u>%ControlText%</u>;NodeComboBox;DIN_LEVEL" & _
            ";0;0;121"
        TreeNode49.Text = "Active Level"
        TreeNode50.TagString = "47;Action: %Control%;Action: <u>%ControlText%</u>;NodeCheckComboBox;DIN_ACTION;0;0" & _
            ";121;1,2,3,4"
        TreeNode50.Text = "Action"
        TreeNode48.Nodes.AddRange(New Object() {TreeNode49, TreeNode50})
        TreeNode48.Text = "DIN8"
        TreeNode52.TagString = "8;Active Level: %Control%;Active Level: <u>%ControlText%</u>;NodeComboBox;DIN_LEVEL" & _
            ";0;0;121"
        TreeNode52.Text = "Active Level"
        TreeNode53.TagString = "48;Action: %Control%;Action: <u>%ControlText%</u>;NodeCheckComboBox;DIN_ACTION;0;0" & _
            ";121;1,2,3,4"
        TreeNode53.Text = "Action"
        TreeNode51.Nodes.AddRange(New Object() {TreeNode52, TreeNode53})
        TreeNode51.Text = "DIN9"
        TreeNode26.Nodes.AddRange(New Object() {TreeNode27, TreeNode30, TreeNode33, TreeNode36, TreeNode39, TreeNode42, TreeNode45, TreeNode48, TreeNode51})
        TreeNode26.Text = "Digital Inputs"
        TreeNode58.TagString = "80;Activate when: %Control%;Activate when: <u>%ControlText%</u>;NodeComboBox;DOUT_" & _
            "TRIGGER;0;0;121"
        TreeNode58.Text = "Activate when"
        TreeNode57.Nodes.AddRange(New Object() {TreeNode58})
        TreeNode57.Text = "DOUT1"
        TreeNode60.TagString = "81;Activate when: %Control%;Activate when: <u>%ControlText%</u>;NodeComboBox;DOUT_" & _
            "TRIGGER;0;0;121"
        TreeNode60.Text = "Activate when"
        TreeNode59.Nodes.AddRange(New Object() {TreeNode60})
        TreeNode59.Text = "DOUT2"
        TreeNode56.Nodes.AddRange(New Object() {TreeNode57, TreeNode59})
        TreeNode56.Text = "Digital Outputs"
        TreeNode64.TagString = "100;Input Use: %Control%;Input Use: <u>%ControlText%</u>;NodeCheckComboBox;APIN_USE" & _
            ";0;0;121;1,2,3,4"
        TreeNode64.Text = "Input Use"
        TreeNode66.TagString = "120;Conversion Type: %Control%;Conversion Type: <u>%ControlText%</u>;NodeComboBox;" & _
            "AIN_MODE;0;0;121"
        TreeNode66.Text = "Conversion Type"
        TreeNode68.TagString = "140;Input Min: %Control%;Input Min: <u>%ControlText%</u>;NodeTextBox;AIN_MIN;-1500" & _
            "0;15000;131"
        TreeNode68.Text = "Input Min"
        TreeNode69.TagString = "160;Input Center: %Control%;Input Center: <u>%ControlText%</u>;NodeTextBox;AIN_CEN" & _
            "TER;-15000;15000;131"
        TreeNode69.Text = "Input Center"
        TreeNode70.TagString = "180;Input Max: %Control%;Input Max: <u>%ControlText%</u>;NodeTextBox;AIN_MAX;-15000" & _
            ";15000;131"
        TreeNode70.Text = "Input Max"
        TreeNode67.Nodes.AddRange(New Object() {TreeNode68, TreeNode69, TreeNode70})
        TreeNode67.TagString = "-1;Range: %Control%;Range;NodeRangeEditor;AIN_RANGE;0;5000;122;0/140,160,180"
        TreeNode67.Text = "Range"
        TreeNode71.TagString = "200;Input Linearity: %Control%;Input Linearity: <u>%ControlText%</u>;NodeComboBox;" & _
            "APIN_LIN;0;0;121"
        TreeNode71.Text = "Input Linearity"
        TreeNode72.TagString = "220;Input Deadband: %Control%;Input Deadband: <u>%ControlText%</u>;NodeTextBox;APIN" & _
            "_DBAND;0;50;131"
        TreeNode72.Text = "Input Deadband"
        TreeNode73.TagString = "240;Action on Min: %Control%;Action on Min: <u>%ControlText%</u>;NodeCheckComboBox" & _
            ";DIN_ACTION;0;0;121;1,2,3,4"
        TreeNode73.Text = "Action on Min"
        TreeNode74.TagString = "260;Action on Max: %Control%;Action on Max: <u>%ControlText%</u>;NodeCheckComboBox" & _
            ";DIN_ACTION;0;0;121;1,2,3,4"
        TreeNode74.Text = "Action on Max"
        TreeNode63.Nodes.AddRange(New Object() {TreeNode64, TreeNode66, TreeNode67, TreeNode71, TreeNode72, TreeNode73, TreeNode74})
        TreeNode63.Text = "AIN1"
        TreeNode76.TagString = "101;Input Use: %Control%;Input Use: <u>%ControlText%</u>;NodeCheckComboBox;APIN_USE" & _
            ";0;0;121;1,2,3,4"
        TreeNode76.Text = "Input Use"
        TreeNode78.TagString = "121;Conversion Type: %Control%;Conversion Type: <u>%ControlText%</u>;NodeComboBox;" & _
            "AIN_MODE;0;0;121"
        TreeNode78.Text = "Conversion Type"
        TreeNode80.TagString = "141;Input Min: %Control%;Input Min: <u>%ControlText%</u>;NodeTextBox;AIN_MIN;-1500" & _
            "0;15000;131"
        TreeNode80.Text = "Input Min"
        TreeNode81.TagString = "161;Input Center: %Control%;Input Center: <u>%ControlText%</u>;NodeTextBox;AIN_CEN" & _
            "TER;-15000;15000;131"
        TreeNode81.Text = "Input Center"
        TreeNode82.TagString = "181;Input Max: %Control%;Input Max: <u>%ControlText%</u>;NodeTextBox;AIN_MAX;-15000" & _
            ";15000;131"
        TreeNode82.Text = "Input Max"
        TreeNode79.Nodes.AddRange(New Object() {TreeNode80, TreeNode81, TreeNode82})
        TreeNode79.TagString = "-1;Range: %Control%;Range;NodeRangeEditor;AIN_RANGE;0;5000;122;1/141,161,181"
        TreeNode79.Text = "Range"
        TreeNode83.TagString = "201;Input Linearity: %Control%;Input Linearity: <u>%ControlText%</u>;NodeComboBox;" & _
            "APIN_LIN;0;0;121"
        TreeNode83.Text = "Input Linearity"
        TreeNode84.TagString = "221;Input Deadband: %Control%;Input Deadband: <u>%ControlText%</u>;NodeTextBox;APIN" & _
            "_DBAND;0;50;131"
        TreeNode84.Text = "Input Deadband"
        TreeNode85.TagString = "241;Action on Min: %Control%;Action on Min: <u>%ControlText%</u>;NodeCheckComboBox" & _
            ";DIN_ACTION;0;0;121;1,2,3,4"
        TreeNode85.Text = "Action on Min"
        TreeNode86.TagString = "261;Action on Max: %Control%;Action on Max: <u>%ControlText%</u>;NodeCheckComboBox" & _
            ";DIN_ACTION;0;0;121;1,2,3,4"
        TreeNode86.Text = "Action on Max"
        TreeNode75.Nodes.AddRange(New Object() {TreeNode76, TreeNode78, TreeNode79, TreeNode83, TreeNode84, TreeNode85, TreeNode86})
        TreeNode75.Text = "AIN2"
        TreeNode88.TagString = "102;Input Use: %Control%;Input Use: <u>%ControlText%</u>;NodeCheckComboBox;APIN_USE" & _
            ";0;0;121;1,2,3,4"
        TreeNode88.Text = "Input Use"
        TreeNode90.TagString = "122;Conversion Type: %Control%;Conversion Type: <u>%ControlText%</u>;NodeComboBox;" & _
            "AIN_MODE;0;0;121"
        TreeNode90.Text = "Conversion Type"
        TreeNode92.TagString = "142;Input Min: %Control%;Input Min: <u>%ControlText%</u>;NodeTextBox;AIN_MIN;-1500" & _
            "0;15000;131"
        TreeNode92.Text = "Input Min"
        TreeNode93.TagString = "162;Input Center: %Control%;Input Center: <u>%ControlText%</u>;NodeTextBox;AIN_CEN" & _
            "TER;-15000;15000;131"
        TreeNode93.Text = "Input Center"
        TreeNode94.TagString = "182;Input Max: %Control%;Input Max: <u>%ControlText%</u>;NodeTextBox;AIN_MAX;-15000" & _
            ";15000;131"
        TreeNode94.Text = "Input Max"
        TreeNode91.Nodes.AddRange(New Object() {TreeNode92, TreeNode93, TreeNode94})
        TreeNode91.TagString = "-1;Range: %Control%;Range;NodeRangeEditor;AIN_RANGE;0;5000;122;2/142,162,182"
        TreeNode91.Text = "Range"
        TreeNode95.TagString = "202;Input Linearity: %Control%;Input Linearity: <u>%ControlText%</u>;NodeComboBox;" & _
            "APIN_LIN;0;0;121"
        TreeNode95.Text = "Input Linearity"
        TreeNode96.TagString = "222;Input Deadband: %Control%;Input Deadband: <u>%ControlText%</u>;NodeTextBox;APIN" & _
            "_DBAND;0;50;131"
        TreeNode96.Text = "Input Deadband"
        TreeNode97.TagString = "242;Action on Min: %Control%;Action on Min: <u>%ControlText%</u>;NodeCheckComboBox" & _
            ";DIN_ACTION;0;0;121;1,2,3,4"
        TreeNode97.Text = "Action on Min"
        TreeNode98.TagString = "262;Action on Max: %Control%;Action on Max: <u>%ControlText%</u>;NodeCheckComboBox" & _
            ";DIN_ACTION;0;0;121;1,2,3,4"
        TreeNode98.Text = "Action on Max"
        TreeNode87.Nodes.AddRange(New Object() {TreeNode88, TreeNode90, TreeNode91, TreeNode95, TreeNode96, TreeNode97, TreeNode98})
        TreeNode87.Text = "AIN3"
        TreeNode100.TagString = "103;Input Use: %Control%;Input Use: <u>%ControlText%</u>;NodeCheckComboBox;APIN_USE" & _
            ";0;0;121;1,2,3,4"
        TreeNode100.Text = "Input Use"
        TreeNode102.TagString = "123;Conversion Type: %Control%;Conversion Type: <u>%ControlText%</u>;NodeComboBox;" & _
            "AIN_MODE;0;0;121"
        TreeNode102.Text = "Conversion Type"
        TreeNode104.TagString = "143;Input Min: %Control%;Input Min: <u>%ControlText%</u>;NodeTextBox;AIN_MIN;-1500" & _
            "0;15000;131"
        TreeNode104.Text = "Input Min"
        TreeNode105.TagString = "163;Input Center: %Control%;Input Center: <u>%ControlText%</u>;NodeTextBox;AIN_CEN" & _
            "TER;-15000;15000;131"
        TreeNode105.Text = "Input Center"
        TreeNode106.TagString = "183;Input Max: %Control%;Input Max: <u>%ControlText%</u>;NodeTextBox;AIN_MAX;-15000" & _
            ";15000;131"
        TreeNode106.Text = "Input Max"
        TreeNode103.Nodes.AddRange(New Object() {TreeNode104, TreeNode105, TreeNode106})
        TreeNode103.TagString = "-1;Range: %Control%;Range;NodeRangeEditor;AIN_RANGE;0;5000;122;3/143,163,183"
        TreeNode103.Text = "Range"
        TreeNode107.TagString = "203;Input Linearity: %Control%;Input Linearity: <u>%ControlText%</u>;NodeComboBox;" & _
            "APIN_LIN;0;0;121"
        TreeNode107.Text = "Input Linearity"
        TreeNode108.TagString = "223;Input Deadband: %Control%;Input Deadband: <u>%ControlText%</u>;NodeTextBox;APIN" & _
            "_DBAND;0;50;131"
        TreeNode108.Text = "Input Deadband"
        TreeNode109.TagString = "243;Action on Min: %Control%;Action on Min: <u>%ControlText%</u>;NodeCheckComboBox" & _
            ";DIN_ACTION;0;0;121;1,2,3,4"
        TreeNode109.Text = "Action on Min"
        TreeNode110.TagString = "263;Action on Max: %Control%;Action on Max: <u>%ControlText%</u>;NodeCheckComboBox" & _
            ";DIN_ACTION;0;0;121;1,2,3,4"
        TreeNode110.Text = "Action on Max"
        TreeNode99.Nodes.AddRange(New Object() {TreeNode100, TreeNode102, TreeNode103, TreeNode107, TreeNode108, TreeNode109, TreeNode110})
        TreeNode99.Text = "AIN4"
        TreeNode62.Nodes.AddRange(New Object() {TreeNode63, TreeNode75, TreeNode87, TreeNode99})
        TreeNode62.Text = "Analog Inputs"
        TreeNode112.TagString = "280;Input Use: %Control%;Input Use: <u>%ControlText%</u>;NodeCheckComboBox;APIN_USE" & _
            ";0;0;121;1,2,3,4"
        TreeNode112.Text = "Input Use"
        TreeNode114.TagString = "290;Capture Type: %Control%;Capture Type: <u>%ControlText%</u>;NodeComboBox;PIN_MO" & _
            "DE;0;0;121"
        TreeNode114.Text = "Capture Type"
        TreeNode116.TagString = "300;Input Min: %Control%;Input Min: <u>%ControlText%</u>;NodeTextBox;PIN_MIN;10;65" & _
            "000;131"
        TreeNode116.Text = "Input Min"
        TreeNode117.TagString = "310;Input Center: %Control%;Input Center: <u>%ControlText%</u>;NodeTextBox;PIN_CEN" & _
            "TER;10;65000;131"
        TreeNode117.Text = "Input Center"
        TreeNode118.TagString = "320;Input Max: %Control%;Input Max: <u>%ControlText%</u>;NodeTextBox;PIN_MAX;10;65" & _
            "000;131"
        TreeNode118.Text = "Input Max"
        TreeNode115.Nodes.AddRange(New Object() {TreeNode116, TreeNode117, TreeNode118})
        TreeNode115.TagString = "-1;Range: %Control%;Range;NodeRangeEditor;PIN_RANGE;0;5000;122;0/300,310,320"
        TreeNode115.Text = "Range"
        TreeNode119.TagString = "330;Input Linearity: %Control%;Input Linearity: <u>%ControlText%</u>;NodeComboBox;" & _
            "APIN_LIN;0;0;121"
        TreeNode119.Text = "Input Linearity"
        TreeNode120.TagString = "340;Input Deadband: %Control%;Input Deadband: <u>%ControlText%</u>;NodeTextBox;APIN" & _
            "_DBAND;0;50;131"
        TreeNode120.Text = "Input Deadband"
        TreeNode121.TagString = "350;Action on Min: %Control%;Action on Min: <u>%ControlText%</u>;NodeCheckComboBox" & _
            ";DIN_ACTION;0;0;121;1,2,3,4"
        TreeNode121.Text = "Action on Min"
        TreeNode122.TagString = "360;Action on Max: %Control%;Action on Max: <u>%ControlText%</u>;NodeCheckComboBox" & _
            ";DIN_ACTION;0;0;121;1,2,3,4"
        TreeNode122.Text = "Action on Max"
        TreeNode111.Nodes.AddRange(New Object() {TreeNode112, TreeNode114, TreeNode115, TreeNode119, TreeNode120, TreeNode121, TreeNode122})
        TreeNode111.Text = "PIN1"
        TreeNode124.TagString = "281;Input Use: %Control%;Input Use: <u>%ControlText%</u>;NodeCheckComboBox;APIN_USE" & _
            ";0;0;121;1,2,3,4"
        TreeNode124.Text = "Input Use"
        TreeNode126.TagString = "291;Capture Type: %Control%;Capture Type: <u>%ControlText%</u>;NodeComboBox;PIN_MO" & _
            "DE;0;0;121"
        TreeNode126.Text = "Capture Type"
        TreeNode128.TagString = "301;Input Min: %Control%;Input Min: <u>%ControlText%</u>;NodeTextBox;PIN_MIN;10;65" & _
            "000;131"
        TreeNode128.Text = "Input Min"
        TreeNode129.TagString = "311;Input Center: %Control%;Input Center: <u>%ControlText%</u>;NodeTextBox;PIN_CEN" & _
            "TER;10;65000;131"
        TreeNode129.Text = "Input Center"
        TreeNode130.TagString = "321;Input Max: %Control%;Input Max: <u>%ControlText%</u>;NodeTextBox;PIN_MAX;10;65" & _
            "000;131"
        TreeNode130.Text = "Input Max"
        TreeNode127.Nodes.AddRange(New Object() {TreeNode128, TreeNode129, TreeNode130})
        TreeNode127.TagString = "-1;Range: %Control%;Range;NodeRangeEditor;PIN_RANGE;0;5000;122;1/301,311,321"
        TreeNode127.Text = "Range"
        TreeNode131.TagString = "331;Input Linearity: %Control%;Input Linearity: <u>%ControlText%</u>;NodeComboBox;" & _
            "APIN_LIN;0;0;121"
        TreeNode131.Text = "Input Linearity"
        TreeNode132.TagString = "341;Input Deadband: %Control%;Input Deadband: <u>%ControlText%</u>;NodeTextBox;APIN" & _
            "_DBAND;0;50;131"
        TreeNode132.Text = "Input Deadband"
        TreeNode133.TagString = "351;Action on Min: %Control%;Action on Min: <u>%ControlText%</u>;NodeCheckComboBox" & _
            ";DIN_ACTION;0;0;121;1,2,3,4"
        TreeNode133.Text = "Action on Min"
        TreeNode134.TagString = "361;Action on Max: %Control%;Action on Max: <u>%ControlText%</u>;NodeCheckComboBox" & _
            ";DIN_ACTION;0;0;121;1,2,3,4"
        TreeNode134.Text = "Action on Max"
        TreeNode123.Nodes.AddRange(New Object() {TreeNode124, TreeNode126, TreeNode127, TreeNode131, TreeNode132, TreeNode133, TreeNode134})
        TreeNode123.Text = "PIN2"
        TreeNode136.TagString = "282;Input Use: %Control%;Input Use: <u>%ControlText%</u>;NodeCheckComboBox;APIN_USE" & _
            ";0;0;121;1,2,3,4"
        TreeNode136.Text = "Input Use"
        TreeNode138.TagString = "292;Capture Type: %Control%;Capture Type: <u>%ControlText%</u>;NodeComboBox;PIN_MO" & _
            "DE;0;0;121"
        TreeNode138.Text = "Capture Type"
        TreeNode140.TagString = "302;Input Min: %Control%;Input Min: <u>%ControlText%</u>;NodeTextBox;PIN_MIN;10;65" & _
            "000;131"
        TreeNode140.Text = "Input Min"
        TreeNode141.TagString = "312;Input Center: %Control%;Input Center: <u>%ControlText%</u>;NodeTextBox;PIN_CEN" & _
            "TER;10;65000;131"
        TreeNode141.Text = "Input Center"
        TreeNode142.TagString = "322;Input Max: %Control%;Input Max: <u>%ControlText%</u>;NodeTextBox;PIN_MAX;10;65" & _
            "000;131"
        TreeNode142.Text = "Input Max"
        TreeNode139.Nodes.AddRange(New Object() {TreeNode140, TreeNode141, TreeNode142})
        TreeNode139.TagString = "-1;Range: %Control%;Range;NodeRangeEditor;PIN_RANGE;0;5000;122;2/302,312,322"
        TreeNode139.Text = "Range"
        TreeNode143.TagString = "332;Input Linearity: %Control%;Input Linearity: <u>%ControlText%</u>;NodeComboBox;" & _
            "APIN_LIN;0;0;121"
        TreeNode143.Text = "Input Linearity"
        TreeNode144.TagString = "342;Input Deadband: %Control%;Input Deadband: <u>%ControlText%</u>;NodeTextBox;APIN" & _
            "_DBAND;0;50;131"
        TreeNode144.Text = "Input Deadband"
        TreeNode145.TagString = "352;Action on Min: %Control%;Action on Min: <u>%ControlText%</u>;NodeCheckComboBox" & _
            ";DIN_ACTION;0;0;121;1,2,3,4"
        TreeNode145.Text = "Action on Min"
        TreeNode146.TagString = "362;Action on Max: %Control%;Action on Max: <u>%ControlText%</u>;NodeCheckComboBox" & _
            ";DIN_ACTION;0;0;121;1,2,3,4"
        TreeNode146.Text = "Action on Max"
        TreeNode135.Nodes.AddRange(New Object() {TreeNode136, TreeNode138, TreeNode139, TreeNode143, TreeNode144, TreeNode145, TreeNode146})
        TreeNode135.Text = "PIN3"
        TreeNode148.TagString = "283;Input Use: %Control%;Input Use: <u>%ControlText%</u>;NodeCheckComboBox;APIN_USE" & _
            ";0;0;121;1,2,3,4"
        TreeNode148.Text = "Input Use"
        TreeNode150.TagString = "293;Capture Type: %Control%;Capture Type: <u>%ControlText%</u>;NodeComboBox;PIN_MO" & _
            "DE;0;0;121"
        TreeNode150.Text = "Capture Type"
        TreeNode152.TagString = "303;Input Min: %Control%;Input Min: <u>%ControlText%</u>;NodeTextBox;PIN_MIN;10;65" & _
            "000;131"
        TreeNode152.Text = "Input Min"
        TreeNode153.TagString = "313;Input Center: %Control%;Input Center: <u>%ControlText%</u>;NodeTextBox;PIN_CEN" & _
            "TER;10;65000;131"
        TreeNode153.Text = "Input Center"
        TreeNode154.TagString = "323;Input Max: %Control%;Input Max: <u>%ControlText%</u>;NodeTextBox;PIN_MAX;10;65" & _
            "000;131"
        TreeNode154.Text = "Input Max"
        TreeNode151.Nodes.AddRange(New Object() {TreeNode152, TreeNode153, TreeNode154})
        TreeNode151.TagString = "-1;Range: %Control%;Range;NodeRangeEditor;PIN_RANGE;0;5000;122;3/303,313,323"
        TreeNode151.Text = "Range"
        TreeNode155.TagString = "333;Input Linearity: %Control%;Input Linearity: <u>%ControlText%</u>;NodeComboBox;" & _
            "APIN_LIN;0;0;121"
        TreeNode155.Text = "Input Linearity"
        TreeNode156.TagString = "343;Input Deadband: %Control%;Input Deadband: <u>%ControlText%</u>;NodeTextBox;APIN" & _
            "_DBAND;0;50;131"
        TreeNode156.Text = "Input Deadband"
        TreeNode157.TagString = "353;Action on Min: %Control%;Action on Min: <u>%ControlText%</u>;NodeCheckComboBox" & _
            ";DIN_ACTION;0;0;121;1,2,3,4"
        TreeNode157.Text = "Action on Min"
        TreeNode158.TagString = "363;Action on Max: %Control%;Action on Max: <u>%ControlText%</u>;NodeCheckComboBox" & _
            ";DIN_ACTION;0;0;121;1,2,3,4"
        TreeNode158.Text = "Action on Max"
        TreeNode147.Nodes.AddRange(New Object() {TreeNode148, TreeNode150, TreeNode151, TreeNode155, TreeNode156, TreeNode157, TreeNode158})
        TreeNode147.Text = "PIN4"
        TreeNode160.TagString = "284;Input Use: %Control%;Input Use: <u>%ControlText%</u>;NodeCheckComboBox;APIN_USE" & _
            ";0;0;121;1,2,3,4"
        TreeNode160.Text = "Input Use"
        TreeNode162.TagString = "294;Capture Type: %Control%;Capture Type: <u>%ControlText%</u>;NodeComboBox;PIN_MO" & _
            "DE;0;0;121"
        TreeNode162.Text = "Capture Type"
        TreeNode165.TagString = "304;Input Min: %Control%;Input Min: <u>%ControlText%</u>;NodeTextBox;PIN_MIN;10;65" & _
            "000;131"
        TreeNode165.Text = "Input Min"
        TreeNode166.TagString = "314;Input Center: %Control%;Input Center: <u>%ControlText%</u>;NodeTextBox;PIN_CEN" & _
            "TER;10;65000;131"
        TreeNode166.Text = "Input Center"
        TreeNode167.TagString = "324;Input Max: %Control%;Input Max: <u>%ControlText%</u>;NodeTextBox;PIN_MAX;10;65" & _
            "000;131"
        TreeNode167.Text = "Input Max"
        TreeNode164.Nodes.AddRange(New Object() {TreeNode165, TreeNode166, TreeNode167})
        TreeNode164.TagString = "-1;Range: %Control%;Range;NodeRangeEditor;PIN_RANGE;0;5000;122;4/304,314,324"
        TreeNode164.Text = "Range"
        TreeNode168.TagString = "334;Input Linearity: %Control%;Input Linearity: <u>%ControlText%</u>;NodeComboBox;" & _
            "APIN_LIN;0;0;121"
        TreeNode168.Text = "Input Linearity"
        TreeNode169.TagString = "344;Input Deadband: %Control%;Input Deadband: <u>%ControlText%</u>;NodeTextBox;APIN" & _
            "_DBAND;0;50;131"
        TreeNode169.Text = "Input Deadband"
        TreeNode170.TagString = "354;Action on Min: %Control%;Action on Min: <u>%ControlText%</u>;NodeCheckComboBox" & _
            ";DIN_ACTION;0;0;121;1,2,3,4"
        TreeNode170.Text = "Action on Min"
        TreeNode171.TagString = "364;Action on Max: %Control%;Action on Max: <u>%ControlText%</u>;NodeCheckComboBox" & _
            ";DIN_ACTION;0;0;121;1,2,3,4"
        TreeNode171.Text = "Action on Max"
        TreeNode159.Nodes.AddRange(New Object() {TreeNode160, TreeNode162, TreeNode164, TreeNode168, TreeNode169, TreeNode170, TreeNode171})
        TreeNode159.Text = "PIN5"
        TreeNode113.Nodes.AddRange(New Object() {TreeNode111, TreeNode123, TreeNode135, TreeNode147, TreeNode159})
        TreeNode113.Text = "Pulse Inputs"
        Me.treeControlBoard.Nodes.AddRange(New Object() {TreeNode7, TreeNode26, TreeNode56, TreeNode62, TreeNode113})
        Me.treeControlBoard.ShowToolTips = True
        Me.treeControlBoard.Size = New System.Drawing.Size(360, 529)
        Me.treeControlBoard.TabIndex = 1
        Me.treeControlBoard.Text = "TreeView1"
        Me.treeControlBoard.WatermarkImage = WatermarkImage1
        '
        'tabMain
        '
        Me.tabMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.tabMain.Controls.Add(Me.TabConfig)
        Me.tabMain.Controls.Add(Me.TabRun)
        Me.tabMain.Controls.Add(Me.TabConsole)
        Me.tabMain.Controls.Add(Me.TabTuning)
        Me.tabMain.Controls.Add(Me.tpSyntax)
        Me.tabMain.Controls.Add(Me.tpSdCard)
        Me.tabMain.ItemSize = New System.Drawing.Size(200, 18)
        Me.tabMain.Location = New System.Drawing.Point(5, 71)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.Padding = New System.Drawing.Point(55, 3)
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(1006, 626)
        Me.tabMain.TabIndex = 0
        '
        'TabConfig
        '
        Me.TabConfig.BackColor = System.Drawing.Color.White
        Me.TabConfig.Controls.Add(Me.chkControllerAutoConfigure)
        Me.TabConfig.Controls.Add(Me.btnAddRemoveLock)
        Me.TabConfig.Controls.Add(Me.btnRestoreFactoryDefaults)
        Me.TabConfig.Controls.Add(Me.btnSaveToDisk)
        Me.TabConfig.Controls.Add(Me.btnLoadFromDisk)
        Me.TabConfig.Controls.Add(Me.btnSaveToController)
        Me.TabConfig.Controls.Add(Me.btnLoadFromController)
        Me.TabConfig.Controls.Add(Me.treePowerBoard)
        Me.TabConfig.Controls.Add(Me.Label8)
        Me.TabConfig.Controls.Add(Me.Label5)
        Me.TabConfig.Controls.Add(Me.treeControlBoard)
        Me.TabConfig.Location = New System.Drawing.Point(4, 22)
        Me.TabConfig.Name = "TabConfig"
        Me.TabConfig.Padding = New System.Windows.Forms.Padding(3)
        Me.TabConfig.Size = New System.Drawing.Size(998, 600)
        Me.TabConfig.TabIndex = 0
        Me.TabConfig.Text = "Configuration"
        '
        'chkControllerAutoConfigure
        '
        Me.chkControllerAutoConfigure.AutoSize = True
        Me.chkControllerAutoConfigure.Location = New System.Drawing.Point(763, 22)
        Me.chkControllerAutoConfigure.Name = "chkControllerAutoConfigure"
        Me.chkControllerAutoConfigure.Size = New System.Drawing.Size(198, 17)
        Me.chkControllerAutoConfigure.TabIndex = 26
        Me.chkControllerAutoConfigure.Text = "Auto Load Configuration in Controller"
        Me.chkControllerAutoConfigure.UseVisualStyleBackColor = True
        Me.chkControllerAutoConfigure.Visible = False
        '
        'btnAddRemoveLock
        '
        Me.btnAddRemoveLock.Location = New System.Drawing.Point(819, 365)
        Me.btnAddRemoveLock.Name = "btnAddRemoveLock"
        Me.btnAddRemoveLock.Size = New System.Drawing.Size(148, 33)
        Me.btnAddRemoveLock.TabIndex = 8
        Me.btnAddRemoveLock.Text = "Add / Remove Lock"
        Me.btnAddRemoveLock.UseVisualStyleBackColor = True
        '
        'btnRestoreFactoryDefaults
        '
        Me.btnRestoreFactoryDefaults.Location = New System.Drawing.Point(819, 238)
        Me.btnRestoreFactoryDefaults.Name = "btnRestoreFactoryDefaults"
        Me.btnRestoreFactoryDefaults.Size = New System.Drawing.Size(148, 33)
        Me.btnRestoreFactoryDefaults.TabIndex = 8
        Me.btnRestoreFactoryDefaults.Text = "Reset Defaults ..."
        Me.btnRestoreFactoryDefaults.UseVisualStyleBackColor = True
        '
        'btnSaveToDisk
        '
        Me.btnSaveToDisk.Location = New System.Drawing.Point(819, 183)
        Me.btnSaveToDisk.Name = "btnSaveToDisk"
        Me.btnSaveToDisk.Size = New System.Drawing.Size(148, 33)
        Me.btnSaveToDisk.TabIndex = 7
        Me.btnSaveToDisk.Text = "Save Profile to Disk"
        Me.btnSaveToDisk.UseVisualStyleBackColor = True
    End Sub

#End Region

End Class
