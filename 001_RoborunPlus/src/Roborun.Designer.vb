Partial Class Roborun
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart4()
        Me.SendButton1.Size = New System.Drawing.Size(50, 21)
        Me.SendButton1.TabIndex = 2
        Me.SendButton1.Text = "Send"
        Me.SendButton1.UseVisualStyleBackColor = True
        '
        'TabTuning
        '
        Me.TabTuning.BackColor = System.Drawing.Color.White
        Me.TabTuning.Location = New System.Drawing.Point(4, 22)
        Me.TabTuning.Name = "TabTuning"
        Me.TabTuning.Padding = New System.Windows.Forms.Padding(3)
        Me.TabTuning.Size = New System.Drawing.Size(998, 600)
        Me.TabTuning.TabIndex = 1
        Me.TabTuning.Text = "Tuning"
        '
        'tpSyntax
        '
        Me.tpSyntax.BackColor = System.Drawing.Color.White
        Me.tpSyntax.Controls.Add(Me.syntaxEditor)
        Me.tpSyntax.Location = New System.Drawing.Point(4, 22)
        Me.tpSyntax.Name = "tpSyntax"
        Me.tpSyntax.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSyntax.Size = New System.Drawing.Size(998, 600)
        Me.tpSyntax.TabIndex = 4
        Me.tpSyntax.Text = "Scripting"
        '
        'syntaxEditor
        '
        Me.syntaxEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.syntaxEditor.IsInspectingVariables = False
        Me.syntaxEditor.Location = New System.Drawing.Point(3, 3)
        Me.syntaxEditor.Name = "syntaxEditor"
        Me.syntaxEditor.Size = New System.Drawing.Size(992, 594)
        Me.syntaxEditor.TabIndex = 0
        '
        'tpSdCard
        '
        Me.tpSdCard.BackColor = System.Drawing.Color.White
        Me.tpSdCard.Controls.Add(Me.fileViewer)
        Me.tpSdCard.Location = New System.Drawing.Point(4, 22)
        Me.tpSdCard.Name = "tpSdCard"
        Me.tpSdCard.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSdCard.Size = New System.Drawing.Size(998, 600)
        Me.tpSdCard.TabIndex = 5
        Me.tpSdCard.Text = "SD Card"
        '
        'fileViewer
        '
        Me.fileViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fileViewer.Location = New System.Drawing.Point(3, 3)
        Me.fileViewer.Name = "fileViewer"
        Me.fileViewer.Size = New System.Drawing.Size(992, 594)
        Me.fileViewer.TabIndex = 0
        '
        'TextBox7
        '
        Me.TextBox7.Location = New System.Drawing.Point(871, 79)
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Size = New System.Drawing.Size(54, 20)
        Me.TextBox7.TabIndex = 12
        '
        'TextBox6
        '
        Me.TextBox6.Location = New System.Drawing.Point(811, 79)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(54, 20)
        Me.TextBox6.TabIndex = 13
        '
        'TextBox5
        '
        Me.TextBox5.Location = New System.Drawing.Point(751, 79)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(54, 20)
        Me.TextBox5.TabIndex = 14
        '
        'ComboBox8
        '
        Me.ComboBox8.ForeColor = System.Drawing.Color.DeepSkyBlue
        Me.ComboBox8.FormattingEnabled = True
        Me.ComboBox8.Items.AddRange(New Object() {"Off", "Amps 1", "Amps 2", "Batt Volt", "Temp 1", "Temp 2"})
        Me.ComboBox8.Location = New System.Drawing.Point(636, 267)
        Me.ComboBox8.Name = "ComboBox8"
        Me.ComboBox8.Size = New System.Drawing.Size(109, 21)
        Me.ComboBox8.TabIndex = 9
        Me.ComboBox8.Text = "Off"
        '
        'ComboBox7
        '
        Me.ComboBox7.ForeColor = System.Drawing.Color.SpringGreen
        Me.ComboBox7.FormattingEnabled = True
        Me.ComboBox7.Items.AddRange(New Object() {"Off", "Amps 1", "Amps 2", "Batt Volt", "Temp 1", "Temp 2"})
        Me.ComboBox7.Location = New System.Drawing.Point(636, 240)
        Me.ComboBox7.Name = "ComboBox7"
        Me.ComboBox7.Size = New System.Drawing.Size(109, 21)
        Me.ComboBox7.TabIndex = 10
        Me.ComboBox7.Text = "Off"
        '
        'ComboBox6
        '
        Me.ComboBox6.ForeColor = System.Drawing.Color.OliveDrab
        Me.ComboBox6.FormattingEnabled = True
        Me.ComboBox6.Items.AddRange(New Object() {"Off", "Amps 1", "Amps 2", "Batt Volt", "Temp 1", "Temp 2"})
        Me.ComboBox6.Location = New System.Drawing.Point(636, 213)
        Me.ComboBox6.Name = "ComboBox6"
        Me.ComboBox6.Size = New System.Drawing.Size(109, 21)
        Me.ComboBox6.TabIndex = 11
        Me.ComboBox6.Text = "Off"
        '
        'ComboBox5
        '
        Me.ComboBox5.ForeColor = System.Drawing.Color.DarkGoldenrod
        Me.ComboBox5.FormattingEnabled = True
        Me.ComboBox5.Items.AddRange(New Object() {"Off", "Amps 1", "Amps 2", "Batt Volt", "Temp 1", "Temp 2"})
        Me.ComboBox5.Location = New System.Drawing.Point(636, 186)
        Me.ComboBox5.Name = "ComboBox5"
        Me.ComboBox5.Size = New System.Drawing.Size(109, 21)
        Me.ComboBox5.TabIndex = 5
        Me.ComboBox5.Text = "Off"
        '
        'ComboBox4
        '
        Me.ComboBox4.ForeColor = System.Drawing.Color.DarkOrange
        Me.ComboBox4.FormattingEnabled = True
        Me.ComboBox4.Items.AddRange(New Object() {"Off", "Amps 1", "Amps 2", "Batt Volt", "Temp 1", "Temp 2"})
        Me.ComboBox4.Location = New System.Drawing.Point(636, 159)
        Me.ComboBox4.Name = "ComboBox4"
        Me.ComboBox4.Size = New System.Drawing.Size(109, 21)
        Me.ComboBox4.TabIndex = 4
        Me.ComboBox4.Text = "Off"
        '
        'ComboBox3
        '
        Me.ComboBox3.ForeColor = System.Drawing.Color.SaddleBrown
        Me.ComboBox3.FormattingEnabled = True
        Me.ComboBox3.Items.AddRange(New Object() {"Off", "Amps 1", "Amps 2", "Batt Volt", "Temp 1", "Temp 2"})
        Me.ComboBox3.Location = New System.Drawing.Point(636, 132)
        Me.ComboBox3.Name = "ComboBox3"
        Me.ComboBox3.Size = New System.Drawing.Size(109, 21)
        Me.ComboBox3.TabIndex = 6
        Me.ComboBox3.Text = "Off"
        '
        'ComboBox2
        '
        Me.ComboBox2.ForeColor = System.Drawing.Color.Salmon
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Items.AddRange(New Object() {"Off", "Amps 1", "Amps 2", "Batt Volt", "Temp 1", "Temp 2"})
        Me.ComboBox2.Location = New System.Drawing.Point(636, 105)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(109, 21)
        Me.ComboBox2.TabIndex = 8
        Me.ComboBox2.Text = "Off"
        '
        'ComboBox1
        '
        Me.ComboBox1.ForeColor = System.Drawing.Color.Red
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Items.AddRange(New Object() {"Off", "Amps 1", "Amps 2", "Batt Volt", "Temp 1", "Temp 2"})
        Me.ComboBox1.Location = New System.Drawing.Point(636, 78)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(109, 21)
        Me.ComboBox1.TabIndex = 7
        Me.ComboBox1.Text = "Off"
        '
        'TrackBar5
        '
        Me.TrackBar5.Location = New System.Drawing.Point(37, 35)
        Me.TrackBar5.Name = "TrackBar5"
        Me.TrackBar5.Size = New System.Drawing.Size(563, 45)
        Me.TrackBar5.TabIndex = 6
        Me.TrackBar5.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        '
        'TrackBar4
        '
        Me.TrackBar4.Location = New System.Drawing.Point(37, 70)
        Me.TrackBar4.Name = "TrackBar4"
        Me.TrackBar4.Size = New System.Drawing.Size(563, 45)
        Me.TrackBar4.TabIndex = 6
        '
        'RadioButton37
        '
        Me.RadioButton37.AutoSize = True
        Me.RadioButton37.Location = New System.Drawing.Point(275, 16)
        Me.RadioButton37.Name = "RadioButton37"
        Me.RadioButton37.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton37.TabIndex = 4
        Me.RadioButton37.TabStop = True
        Me.RadioButton37.Text = "1"
        Me.RadioButton37.UseVisualStyleBackColor = True
        '
        'RadioButton38
        '
        Me.RadioButton38.AutoSize = True
        Me.RadioButton38.Location = New System.Drawing.Point(238, 16)
        Me.RadioButton38.Name = "RadioButton38"
        Me.RadioButton38.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton38.TabIndex = 4
        Me.RadioButton38.TabStop = True
        Me.RadioButton38.Text = "1"
        Me.RadioButton38.UseVisualStyleBackColor = True
        '
        'RadioButton39
        '
        Me.RadioButton39.AutoSize = True
        Me.RadioButton39.Location = New System.Drawing.Point(201, 16)
        Me.RadioButton39.Name = "RadioButton39"
        Me.RadioButton39.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton39.TabIndex = 4
        Me.RadioButton39.TabStop = True
        Me.RadioButton39.Text = "1"
        Me.RadioButton39.UseVisualStyleBackColor = True
        '
        'RadioButton40
        '
        Me.RadioButton40.AutoSize = True
        Me.RadioButton40.Location = New System.Drawing.Point(164, 16)
        Me.RadioButton40.Name = "RadioButton40"
        Me.RadioButton40.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton40.TabIndex = 4
        Me.RadioButton40.TabStop = True
        Me.RadioButton40.Text = "1"
        Me.RadioButton40.UseVisualStyleBackColor = True
        '
        'RadioButton41
        '
        Me.RadioButton41.AutoSize = True
        Me.RadioButton41.Location = New System.Drawing.Point(127, 16)
        Me.RadioButton41.Name = "RadioButton41"
        Me.RadioButton41.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton41.TabIndex = 4
        Me.RadioButton41.TabStop = True
        Me.RadioButton41.Text = "1"
        Me.RadioButton41.UseVisualStyleBackColor = True
        '
        'RadioButton42
        '
        Me.RadioButton42.AutoSize = True
        Me.RadioButton42.Location = New System.Drawing.Point(90, 16)
        Me.RadioButton42.Name = "RadioButton42"
        Me.RadioButton42.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton42.TabIndex = 4
        Me.RadioButton42.TabStop = True
        Me.RadioButton42.Text = "1"
        Me.RadioButton42.UseVisualStyleBackColor = True
        '
        'RadioButton43
        '
        Me.RadioButton43.AutoSize = True
        Me.RadioButton43.Location = New System.Drawing.Point(53, 16)
        Me.RadioButton43.Name = "RadioButton43"
        Me.RadioButton43.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton43.TabIndex = 4
        Me.RadioButton43.TabStop = True
        Me.RadioButton43.Text = "1"
        Me.RadioButton43.UseVisualStyleBackColor = True
        '
        'RadioButton44
        '
        Me.RadioButton44.AutoSize = True
        Me.RadioButton44.Location = New System.Drawing.Point(16, 16)
        Me.RadioButton44.Name = "RadioButton44"
        Me.RadioButton44.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton44.TabIndex = 4
        Me.RadioButton44.TabStop = True
        Me.RadioButton44.Text = "1"
        Me.RadioButton44.UseVisualStyleBackColor = True
        '
        'RadioButton22
        '
        Me.RadioButton22.AutoSize = True
        Me.RadioButton22.Location = New System.Drawing.Point(777, 16)
        Me.RadioButton22.Name = "RadioButton22"
        Me.RadioButton22.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton22.TabIndex = 4
        Me.RadioButton22.TabStop = True
        Me.RadioButton22.Text = "1"
        Me.RadioButton22.UseVisualStyleBackColor = True
        '
        'RadioButton21
        '
        Me.RadioButton21.AutoSize = True
        Me.RadioButton21.Location = New System.Drawing.Point(740, 16)
        Me.RadioButton21.Name = "RadioButton21"
        Me.RadioButton21.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton21.TabIndex = 4
        Me.RadioButton21.TabStop = True
        Me.RadioButton21.Text = "1"
        Me.RadioButton21.UseVisualStyleBackColor = True
        '
        'RadioButton20
        '
        Me.RadioButton20.AutoSize = True
        Me.RadioButton20.Location = New System.Drawing.Point(710, 16)
        Me.RadioButton20.Name = "RadioButton20"
        Me.RadioButton20.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton20.TabIndex = 4
        Me.RadioButton20.TabStop = True
        Me.RadioButton20.Text = "1"
        Me.RadioButton20.UseVisualStyleBackColor = True
        '
        'RadioButton19
        '
        Me.RadioButton19.AutoSize = True
        Me.RadioButton19.Location = New System.Drawing.Point(673, 16)
        Me.RadioButton19.Name = "RadioButton19"
        Me.RadioButton19.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton19.TabIndex = 4
        Me.RadioButton19.TabStop = True
        Me.RadioButton19.Text = "1"
        Me.RadioButton19.UseVisualStyleBackColor = True
        '
        'RadioButton18
        '
        Me.RadioButton18.AutoSize = True
        Me.RadioButton18.Location = New System.Drawing.Point(645, 16)
        Me.RadioButton18.Name = "RadioButton18"
        Me.RadioButton18.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton18.TabIndex = 4
        Me.RadioButton18.TabStop = True
        Me.RadioButton18.Text = "1"
        Me.RadioButton18.UseVisualStyleBackColor = True
        '
        'RadioButton17
        '
        Me.RadioButton17.AutoSize = True
        Me.RadioButton17.Location = New System.Drawing.Point(608, 16)
        Me.RadioButton17.Name = "RadioButton17"
        Me.RadioButton17.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton17.TabIndex = 4
        Me.RadioButton17.TabStop = True
        Me.RadioButton17.Text = "1"
        Me.RadioButton17.UseVisualStyleBackColor = True
        '
        'RadioButton16
        '
        Me.RadioButton16.AutoSize = True
        Me.RadioButton16.Location = New System.Drawing.Point(571, 16)
        Me.RadioButton16.Name = "RadioButton16"
        Me.RadioButton16.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton16.TabIndex = 4
        Me.RadioButton16.TabStop = True
        Me.RadioButton16.Text = "1"
        Me.RadioButton16.UseVisualStyleBackColor = True
        '
        'RadioButton15
        '
        Me.RadioButton15.AutoSize = True
        Me.RadioButton15.Location = New System.Drawing.Point(534, 16)
        Me.RadioButton15.Name = "RadioButton15"
        Me.RadioButton15.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton15.TabIndex = 4
        Me.RadioButton15.TabStop = True
        Me.RadioButton15.Text = "1"
        Me.RadioButton15.UseVisualStyleBackColor = True
        '
        'RadioButton14
        '
        Me.RadioButton14.AutoSize = True
        Me.RadioButton14.Location = New System.Drawing.Point(497, 16)
        Me.RadioButton14.Name = "RadioButton14"
        Me.RadioButton14.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton14.TabIndex = 4
        Me.RadioButton14.TabStop = True
        Me.RadioButton14.Text = "1"
        Me.RadioButton14.UseVisualStyleBackColor = True
        '
        'RadioButton13
        '
        Me.RadioButton13.AutoSize = True
        Me.RadioButton13.Location = New System.Drawing.Point(460, 16)
        Me.RadioButton13.Name = "RadioButton13"
        Me.RadioButton13.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton13.TabIndex = 4
        Me.RadioButton13.TabStop = True
        Me.RadioButton13.Text = "1"
        Me.RadioButton13.UseVisualStyleBackColor = True
        '
        'RadioButton12
        '
        Me.RadioButton12.AutoSize = True
        Me.RadioButton12.Location = New System.Drawing.Point(423, 16)
        Me.RadioButton12.Name = "RadioButton12"
        Me.RadioButton12.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton12.TabIndex = 4
        Me.RadioButton12.TabStop = True
        Me.RadioButton12.Text = "1"
        Me.RadioButton12.UseVisualStyleBackColor = True
        '
        'RadioButton11
        '
        Me.RadioButton11.AutoSize = True
        Me.RadioButton11.Location = New System.Drawing.Point(386, 16)
        Me.RadioButton11.Name = "RadioButton11"
        Me.RadioButton11.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton11.TabIndex = 4
        Me.RadioButton11.TabStop = True
        Me.RadioButton11.Text = "1"
        Me.RadioButton11.UseVisualStyleBackColor = True
        '
        'RadioButton10
        '
        Me.RadioButton10.AutoSize = True
        Me.RadioButton10.Location = New System.Drawing.Point(349, 16)
        Me.RadioButton10.Name = "RadioButton10"
        Me.RadioButton10.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton10.TabIndex = 4
        Me.RadioButton10.TabStop = True
        Me.RadioButton10.Text = "1"
        Me.RadioButton10.UseVisualStyleBackColor = True
        '
        'RadioButton9
        '
        Me.RadioButton9.AutoSize = True
        Me.RadioButton9.Location = New System.Drawing.Point(312, 16)
        Me.RadioButton9.Name = "RadioButton9"
        Me.RadioButton9.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton9.TabIndex = 4
        Me.RadioButton9.TabStop = True
        Me.RadioButton9.Text = "1"
        Me.RadioButton9.UseVisualStyleBackColor = True
        '
        'RadioButton8
        '
        Me.RadioButton8.AutoSize = True
        Me.RadioButton8.Location = New System.Drawing.Point(275, 16)
        Me.RadioButton8.Name = "RadioButton8"
        Me.RadioButton8.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton8.TabIndex = 4
        Me.RadioButton8.TabStop = True
        Me.RadioButton8.Text = "1"
        Me.RadioButton8.UseVisualStyleBackColor = True
        '
        'RadioButton7
        '
        Me.RadioButton7.AutoSize = True
        Me.RadioButton7.Location = New System.Drawing.Point(238, 16)
        Me.RadioButton7.Name = "RadioButton7"
        Me.RadioButton7.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton7.TabIndex = 4
        Me.RadioButton7.TabStop = True
        Me.RadioButton7.Text = "1"
        Me.RadioButton7.UseVisualStyleBackColor = True
        '
        'RadioButton6
        '
        Me.RadioButton6.AutoSize = True
        Me.RadioButton6.Location = New System.Drawing.Point(201, 16)
        Me.RadioButton6.Name = "RadioButton6"
        Me.RadioButton6.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton6.TabIndex = 4
        Me.RadioButton6.TabStop = True
        Me.RadioButton6.Text = "1"
        Me.RadioButton6.UseVisualStyleBackColor = True
        '
        'RadioButton5
        '
        Me.RadioButton5.AutoSize = True
        Me.RadioButton5.Location = New System.Drawing.Point(164, 16)
        Me.RadioButton5.Name = "RadioButton5"
        Me.RadioButton5.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton5.TabIndex = 4
        Me.RadioButton5.TabStop = True
        Me.RadioButton5.Text = "1"
        Me.RadioButton5.UseVisualStyleBackColor = True
        '
        'RadioButton4
        '
        Me.RadioButton4.AutoSize = True
        Me.RadioButton4.Location = New System.Drawing.Point(127, 16)
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton4.TabIndex = 4
        Me.RadioButton4.TabStop = True
        Me.RadioButton4.Text = "1"
        Me.RadioButton4.UseVisualStyleBackColor = True
        '
        'RadioButton3
        '
        Me.RadioButton3.AutoSize = True
        Me.RadioButton3.Location = New System.Drawing.Point(90, 16)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton3.TabIndex = 4
        Me.RadioButton3.TabStop = True
        Me.RadioButton3.Text = "1"
        Me.RadioButton3.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New System.Drawing.Point(53, 16)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton2.TabIndex = 4
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "1"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New System.Drawing.Point(16, 16)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton1.TabIndex = 4
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "1"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'RadioButton28
        '
        Me.RadioButton28.AutoSize = True
        Me.RadioButton28.Location = New System.Drawing.Point(160, 16)
        Me.RadioButton28.Name = "RadioButton28"
        Me.RadioButton28.Size = New System.Drawing.Size(51, 17)
        Me.RadioButton28.TabIndex = 4
        Me.RadioButton28.TabStop = True
        Me.RadioButton28.Text = "Out 2"
        Me.RadioButton28.UseVisualStyleBackColor = True
        '
        'RadioButton29
        '
        Me.RadioButton29.AutoSize = True
        Me.RadioButton29.Location = New System.Drawing.Point(88, 16)
        Me.RadioButton29.Name = "RadioButton29"
        Me.RadioButton29.Size = New System.Drawing.Size(51, 17)
        Me.RadioButton29.TabIndex = 4
        Me.RadioButton29.TabStop = True
        Me.RadioButton29.Text = "Out 1"
        Me.RadioButton29.UseVisualStyleBackColor = True
        '
        'RadioButton30
        '
        Me.RadioButton30.AutoSize = True
        Me.RadioButton30.Location = New System.Drawing.Point(416, 21)
        Me.RadioButton30.Name = "RadioButton30"
        Me.RadioButton30.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton30.TabIndex = 4
        Me.RadioButton30.TabStop = True
        Me.RadioButton30.Text = "9"
        Me.RadioButton30.UseVisualStyleBackColor = True
        '
        'RadioButton31
        '
        Me.RadioButton31.AutoSize = True
        Me.RadioButton31.Location = New System.Drawing.Point(366, 21)
        Me.RadioButton31.Name = "RadioButton31"
        Me.RadioButton31.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton31.TabIndex = 4
        Me.RadioButton31.TabStop = True
        Me.RadioButton31.Text = "8"
        Me.RadioButton31.UseVisualStyleBackColor = True
        '
        'RadioButton32
        '
        Me.RadioButton32.AutoSize = True
        Me.RadioButton32.Location = New System.Drawing.Point(316, 21)
        Me.RadioButton32.Name = "RadioButton32"
        Me.RadioButton32.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton32.TabIndex = 4
        Me.RadioButton32.TabStop = True
        Me.RadioButton32.Text = "7"
        Me.RadioButton32.UseVisualStyleBackColor = True
        '
        'RadioButton33
        '
        Me.RadioButton33.AutoSize = True
        Me.RadioButton33.Location = New System.Drawing.Point(266, 21)
        Me.RadioButton33.Name = "RadioButton33"
        Me.RadioButton33.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton33.TabIndex = 4
        Me.RadioButton33.TabStop = True
        Me.RadioButton33.Text = "6"
        Me.RadioButton33.UseVisualStyleBackColor = True
        '
        'RadioButton48
        '
        Me.RadioButton48.AutoSize = True
        Me.RadioButton48.Location = New System.Drawing.Point(216, 21)
        Me.RadioButton48.Name = "RadioButton48"
        Me.RadioButton48.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton48.TabIndex = 4
        Me.RadioButton48.TabStop = True
        Me.RadioButton48.Text = "5"
        Me.RadioButton48.UseVisualStyleBackColor = True
        '
        'RadioButton49
        '
        Me.RadioButton49.AutoSize = True
        Me.RadioButton49.Location = New System.Drawing.Point(166, 21)
        Me.RadioButton49.Name = "RadioButton49"
        Me.RadioButton49.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton49.TabIndex = 4
        Me.RadioButton49.TabStop = True
        Me.RadioButton49.Text = "4"
        Me.RadioButton49.UseVisualStyleBackColor = True
        '
        'RadioButton50
        '
        Me.RadioButton50.AutoSize = True
        Me.RadioButton50.Location = New System.Drawing.Point(116, 21)
        Me.RadioButton50.Name = "RadioButton50"
        Me.RadioButton50.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton50.TabIndex = 4
        Me.RadioButton50.TabStop = True
        Me.RadioButton50.Text = "3"
        Me.RadioButton50.UseVisualStyleBackColor = True
        '
        'RadioButton51
        '
        Me.RadioButton51.AutoSize = True
        Me.RadioButton51.Location = New System.Drawing.Point(66, 21)
        Me.RadioButton51.Name = "RadioButton51"
        Me.RadioButton51.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton51.TabIndex = 4
        Me.RadioButton51.TabStop = True
        Me.RadioButton51.Text = "2"
        Me.RadioButton51.UseVisualStyleBackColor = True
        '
        'RadioButton52
        '
        Me.RadioButton52.AutoSize = True
        Me.RadioButton52.Location = New System.Drawing.Point(16, 21)
        Me.RadioButton52.Name = "RadioButton52"
        Me.RadioButton52.Size = New System.Drawing.Size(31, 17)
        Me.RadioButton52.TabIndex = 4
        Me.RadioButton52.TabStop = True
        Me.RadioButton52.Text = "1"
        Me.RadioButton52.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(65, 139)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(13, 13)
        Me.Label21.TabIndex = 4
        Me.Label21.Text = "4"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(65, 106)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(13, 13)
        Me.Label22.TabIndex = 5
        Me.Label22.Text = "3"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(65, 71)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(13, 13)
        Me.Label23.TabIndex = 2
        Me.Label23.Text = "2"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(65, 35)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(13, 13)
        Me.Label24.TabIndex = 3
        Me.Label24.Text = "1"
        '
        'TextBox9
        '
        Me.TextBox9.Location = New System.Drawing.Point(85, 136)
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Size = New System.Drawing.Size(79, 20)
        Me.TextBox9.TabIndex = 0
        '
        'TextBox10
        '
        Me.TextBox10.Location = New System.Drawing.Point(85, 103)
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Size = New System.Drawing.Size(79, 20)
        Me.TextBox10.TabIndex = 0
        '
        'TextBox11
        '
        Me.TextBox11.Location = New System.Drawing.Point(85, 68)
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Size = New System.Drawing.Size(79, 20)
        Me.TextBox11.TabIndex = 0
        '
        'TextBox12
        '
        Me.TextBox12.Location = New System.Drawing.Point(85, 32)
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Size = New System.Drawing.Size(79, 20)
        Me.TextBox12.TabIndex = 0
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(65, 152)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(13, 13)
        Me.Label25.TabIndex = 1
        Me.Label25.Text = "6"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(65, 126)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(13, 13)
        Me.Label26.TabIndex = 1
        Me.Label26.Text = "5"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(65, 100)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(13, 13)
        Me.Label27.TabIndex = 1
        Me.Label27.Text = "4"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(65, 74)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(13, 13)
        Me.Label28.TabIndex = 1
        Me.Label28.Text = "3"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(65, 48)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(13, 13)
        Me.Label29.TabIndex = 1
        Me.Label29.Text = "2"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(65, 22)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(13, 13)
        Me.Label30.TabIndex = 1
        Me.Label30.Text = "1"
        '
        'TextBox13
        '
        Me.TextBox13.Location = New System.Drawing.Point(96, 149)
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Size = New System.Drawing.Size(79, 20)
        Me.TextBox13.TabIndex = 0
        '
        'TextBox14
        '
        Me.TextBox14.Location = New System.Drawing.Point(96, 123)
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Size = New System.Drawing.Size(79, 20)
        Me.TextBox14.TabIndex = 0
        '
        'TextBox15
        '
        Me.TextBox15.Location = New System.Drawing.Point(96, 97)
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.Size = New System.Drawing.Size(79, 20)
        Me.TextBox15.TabIndex = 0
        '
        'TextBox16
        '
        Me.TextBox16.Location = New System.Drawing.Point(96, 19)
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.Size = New System.Drawing.Size(79, 20)
        Me.TextBox16.TabIndex = 0
        '
        'TextBox17
        '
        Me.TextBox17.Location = New System.Drawing.Point(96, 45)
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.Size = New System.Drawing.Size(79, 20)
        Me.TextBox17.TabIndex = 0
        '
        'TextBox18
        '
        Me.TextBox18.Location = New System.Drawing.Point(96, 71)
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.Size = New System.Drawing.Size(79, 20)
        Me.TextBox18.TabIndex = 0
        '
        'Button24
        '
        Me.Button24.Location = New System.Drawing.Point(636, 50)
        Me.Button24.Name = "Button24"
        Me.Button24.Size = New System.Drawing.Size(31, 19)
        Me.Button24.TabIndex = 20
        Me.Button24.Text = "-"
        Me.Button24.UseVisualStyleBackColor = True
        '
        'Button25
        '
        Me.Button25.Location = New System.Drawing.Point(636, 29)
        Me.Button25.Name = "Button25"
        Me.Button25.Size = New System.Drawing.Size(31, 19)
        Me.Button25.TabIndex = 20
        Me.Button25.Text = "-"
        Me.Button25.UseVisualStyleBackColor = True
        '
        'Button26
        '
        Me.Button26.Location = New System.Drawing.Point(7, 50)
        Me.Button26.Name = "Button26"
        Me.Button26.Size = New System.Drawing.Size(31, 19)
        Me.Button26.TabIndex = 20
        Me.Button26.Text = "++"
        Me.Button26.UseVisualStyleBackColor = True
        '
        'Button27
        '
        Me.Button27.Location = New System.Drawing.Point(7, 29)
        Me.Button27.Name = "Button27"
        Me.Button27.Size = New System.Drawing.Size(31, 19)
        Me.Button27.TabIndex = 20
        Me.Button27.Text = "++"
        Me.Button27.UseVisualStyleBackColor = True
        '
        'Button28
        '
        Me.Button28.Location = New System.Drawing.Point(833, 50)
        Me.Button28.Name = "Button28"
        Me.Button28.Size = New System.Drawing.Size(29, 19)
        Me.Button28.TabIndex = 20
        Me.Button28.Text = "Go"
        Me.Button28.UseVisualStyleBackColor = True
        '
        'Button29
        '
        Me.Button29.Location = New System.Drawing.Point(705, 50)
        Me.Button29.Name = "Button29"
        Me.Button29.Size = New System.Drawing.Size(52, 19)
        Me.Button29.TabIndex = 20
        Me.Button29.Text = "Stop"
        Me.Button29.UseVisualStyleBackColor = True
        '
        'Button30
        '
        Me.Button30.Location = New System.Drawing.Point(833, 29)
        Me.Button30.Name = "Button30"
        Me.Button30.Size = New System.Drawing.Size(29, 19)
        Me.Button30.TabIndex = 20
        Me.Button30.Text = "Go"
        Me.Button30.UseVisualStyleBackColor = True
        '
        'TextBox19
        '
        Me.TextBox19.Location = New System.Drawing.Point(772, 50)
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.Size = New System.Drawing.Size(55, 20)
        Me.TextBox19.TabIndex = 26
        '
        'Button31
        '
        Me.Button31.Location = New System.Drawing.Point(705, 29)
        Me.Button31.Name = "Button31"
        Me.Button31.Size = New System.Drawing.Size(52, 19)
        Me.Button31.TabIndex = 20
        Me.Button31.Text = "Stop"
        Me.Button31.UseVisualStyleBackColor = True
        '
        'Button32
        '
        Me.Button32.Location = New System.Drawing.Point(664, 50)
        Me.Button32.Name = "Button32"
        Me.Button32.Size = New System.Drawing.Size(35, 19)
        Me.Button32.TabIndex = 20
        Me.Button32.Text = "--"
        Me.Button32.UseVisualStyleBackColor = True
        '
        'TextBox20
        '
        Me.TextBox20.Location = New System.Drawing.Point(772, 29)
        Me.TextBox20.Name = "TextBox20"
        Me.TextBox20.Size = New System.Drawing.Size(55, 20)
        Me.TextBox20.TabIndex = 26
        '
        'Button33
        '
        Me.Button33.Location = New System.Drawing.Point(35, 50)
        Me.Button33.Name = "Button33"
        Me.Button33.Size = New System.Drawing.Size(35, 19)
        Me.Button33.TabIndex = 20
        Me.Button33.Text = "+"
        Me.Button33.UseVisualStyleBackColor = True
        '
        'Button34
        '
        Me.Button34.Location = New System.Drawing.Point(664, 29)
        Me.Button34.Name = "Button34"
        Me.Button34.Size = New System.Drawing.Size(35, 19)
        Me.Button34.TabIndex = 20
        Me.Button34.Text = "--"
        Me.Button34.UseVisualStyleBackColor = True
        '
        'Button35
        '
        Me.Button35.Location = New System.Drawing.Point(35, 29)
        Me.Button35.Name = "Button35"
        Me.Button35.Size = New System.Drawing.Size(35, 19)
        Me.Button35.TabIndex = 20
        Me.Button35.Text = "+"
        Me.Button35.UseVisualStyleBackColor = True
        '
        'TrackBar3
        '
        Me.TrackBar3.Location = New System.Drawing.Point(76, 50)
        Me.TrackBar3.Name = "TrackBar3"
        Me.TrackBar3.Size = New System.Drawing.Size(563, 45)
        Me.TrackBar3.TabIndex = 18
        '
        'TrackBar6
        '
        Me.TrackBar6.Location = New System.Drawing.Point(76, 15)
        Me.TrackBar6.Name = "TrackBar6"
        Me.TrackBar6.Size = New System.Drawing.Size(563, 45)
        Me.TrackBar6.TabIndex = 19
        Me.TrackBar6.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(879, 19)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(19, 13)
        Me.Label31.TabIndex = 29
        Me.Label31.Text = "Clr"
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(830, 19)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(27, 13)
        Me.Label32.TabIndex = 29
        Me.Label32.Text = "Max"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(783, 19)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(24, 13)
        Me.Label33.TabIndex = 29
        Me.Label33.Text = "Min"
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(734, 19)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(34, 13)
        Me.Label34.TabIndex = 29
        Me.Label34.Text = "Value"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(621, 19)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(46, 13)
        Me.Label35.TabIndex = 29
        Me.Label35.Text = "Channel"
        '
        'Button36
        '
        Me.Button36.Location = New System.Drawing.Point(890, 297)
        Me.Button36.Name = "Button36"
        Me.Button36.Size = New System.Drawing.Size(54, 23)
        Me.Button36.TabIndex = 28
        Me.Button36.Text = "Save"
        Me.Button36.UseVisualStyleBackColor = True
        '
        'Button37
        '
        Me.Button37.Location = New System.Drawing.Point(808, 297)
        Me.Button37.Name = "Button37"
        Me.Button37.Size = New System.Drawing.Size(54, 23)
        Me.Button37.TabIndex = 28
        Me.Button37.Text = "Stop"
        Me.Button37.UseVisualStyleBackColor = True
        '
        'Button38
        '
        Me.Button38.Location = New System.Drawing.Point(748, 297)
        Me.Button38.Name = "Button38"
        Me.Button38.Size = New System.Drawing.Size(54, 23)
        Me.Button38.TabIndex = 28
        Me.Button38.Text = "Run"
        Me.Button38.UseVisualStyleBackColor = True
        '
        'Button39
        '
        Me.Button39.Location = New System.Drawing.Point(882, 234)
        Me.Button39.Name = "Button39"
        Me.Button39.Size = New System.Drawing.Size(17, 20)
        Me.Button39.TabIndex = 27
        Me.Button39.UseVisualStyleBackColor = True
        '
        'Button40
        '
        Me.Button40.Location = New System.Drawing.Point(882, 207)
        Me.Button40.Name = "Button40"
        Me.Button40.Size = New System.Drawing.Size(17, 20)
        Me.Button40.TabIndex = 27
        Me.Button40.UseVisualStyleBackColor = True
        '
        'Button41
        '
        Me.Button41.Location = New System.Drawing.Point(882, 180)
        Me.Button41.Name = "Button41"
        Me.Button41.Size = New System.Drawing.Size(17, 20)
        Me.Button41.TabIndex = 27
        Me.Button41.UseVisualStyleBackColor = True
        '
        'Button42
        '
        Me.Button42.Location = New System.Drawing.Point(882, 152)
        Me.Button42.Name = "Button42"
        Me.Button42.Size = New System.Drawing.Size(17, 20)
        Me.Button42.TabIndex = 27
        Me.Button42.UseVisualStyleBackColor = True
        '
        'Button43
        '
        Me.Button43.Location = New System.Drawing.Point(882, 126)
        Me.Button43.Name = "Button43"
        Me.Button43.Size = New System.Drawing.Size(17, 20)
        Me.Button43.TabIndex = 27
        Me.Button43.UseVisualStyleBackColor = True
        '
        'Button44
        '
        Me.Button44.Location = New System.Drawing.Point(882, 98)
        Me.Button44.Name = "Button44"
        Me.Button44.Size = New System.Drawing.Size(17, 20)
        Me.Button44.TabIndex = 27
        Me.Button44.UseVisualStyleBackColor = True
        '
        'Button45
        '
        Me.Button45.Location = New System.Drawing.Point(882, 72)
        Me.Button45.Name = "Button45"
        Me.Button45.Size = New System.Drawing.Size(17, 20)
        Me.Button45.TabIndex = 27
        Me.Button45.UseVisualStyleBackColor = True
        '
        'Button46
        '
        Me.Button46.Location = New System.Drawing.Point(882, 45)
        Me.Button46.Name = "Button46"
        Me.Button46.Size = New System.Drawing.Size(17, 20)
        Me.Button46.TabIndex = 27
        Me.Button46.UseVisualStyleBackColor = True
        '
        'TextBox21
        '
        Me.TextBox21.Location = New System.Drawing.Point(833, 234)
        Me.TextBox21.Name = "TextBox21"
        Me.TextBox21.Size = New System.Drawing.Size(43, 20)
        Me.TextBox21.TabIndex = 24
        '
        'TextBox22
        '
        Me.TextBox22.Location = New System.Drawing.Point(833, 207)
        Me.TextBox22.Name = "TextBox22"
        Me.TextBox22.Size = New System.Drawing.Size(43, 20)
        Me.TextBox22.TabIndex = 24
        '
        'TextBox23
        '
        Me.TextBox23.Location = New System.Drawing.Point(833, 180)
        Me.TextBox23.Name = "TextBox23"
        Me.TextBox23.Size = New System.Drawing.Size(43, 20)
        Me.TextBox23.TabIndex = 24
        '
        'TextBox24
        '
        Me.TextBox24.Location = New System.Drawing.Point(833, 152)
        Me.TextBox24.Name = "TextBox24"
        Me.TextBox24.Size = New System.Drawing.Size(43, 20)
        Me.TextBox24.TabIndex = 24
        '
        'TextBox46
        '
        Me.TextBox46.Location = New System.Drawing.Point(833, 126)
        Me.TextBox46.Name = "TextBox46"
        Me.TextBox46.Size = New System.Drawing.Size(43, 20)
        Me.TextBox46.TabIndex = 24
        '
        'TextBox47
        '
        Me.TextBox47.Location = New System.Drawing.Point(833, 98)
        Me.TextBox47.Name = "TextBox47"
        Me.TextBox47.Size = New System.Drawing.Size(43, 20)
        Me.TextBox47.TabIndex = 24
        '
        'TextBox48
        '
        Me.TextBox48.Location = New System.Drawing.Point(833, 72)
        Me.TextBox48.Name = "TextBox48"
        Me.TextBox48.Size = New System.Drawing.Size(43, 20)
        Me.TextBox48.TabIndex = 24
        '
        'TextBox49
        '
        Me.TextBox49.Location = New System.Drawing.Point(833, 45)
        Me.TextBox49.Name = "TextBox49"
        Me.TextBox49.Size = New System.Drawing.Size(43, 20)
        Me.TextBox49.TabIndex = 24
        '
        'TextBox50
        '
        Me.TextBox50.Location = New System.Drawing.Point(785, 234)
        Me.TextBox50.Name = "TextBox50"
        Me.TextBox50.Size = New System.Drawing.Size(42, 20)
        Me.TextBox50.TabIndex = 25
        '
        'TextBox51
        '
        Me.TextBox51.Location = New System.Drawing.Point(785, 207)
        Me.TextBox51.Name = "TextBox51"
        Me.TextBox51.Size = New System.Drawing.Size(42, 20)
        Me.TextBox51.TabIndex = 25
        '
        'TextBox52
        '
        Me.TextBox52.Location = New System.Drawing.Point(785, 180)
        Me.TextBox52.Name = "TextBox52"
        Me.TextBox52.Size = New System.Drawing.Size(42, 20)
        Me.TextBox52.TabIndex = 25
        '
        'TextBox53
        '
        Me.TextBox53.Location = New System.Drawing.Point(785, 152)
        Me.TextBox53.Name = "TextBox53"
        Me.TextBox53.Size = New System.Drawing.Size(42, 20)
        Me.TextBox53.TabIndex = 25
        '
        'TextBox54
        '
        Me.TextBox54.Location = New System.Drawing.Point(785, 126)
        Me.TextBox54.Name = "TextBox54"
        Me.TextBox54.Size = New System.Drawing.Size(42, 20)
        Me.TextBox54.TabIndex = 25
        '
        'TextBox55
        '
        Me.TextBox55.Location = New System.Drawing.Point(785, 98)
        Me.TextBox55.Name = "TextBox55"
        Me.TextBox55.Size = New System.Drawing.Size(42, 20)
        Me.TextBox55.TabIndex = 25
        '
        'TextBox56
        '
        Me.TextBox56.Location = New System.Drawing.Point(785, 72)
        Me.TextBox56.Name = "TextBox56"
        Me.TextBox56.Size = New System.Drawing.Size(42, 20)
        Me.TextBox56.TabIndex = 25
        '
        'TextBox57
        '
        Me.TextBox57.Location = New System.Drawing.Point(785, 45)
        Me.TextBox57.Name = "TextBox57"
        Me.TextBox57.Size = New System.Drawing.Size(42, 20)
        Me.TextBox57.TabIndex = 25
        '
        'TextBox58
        '
        Me.TextBox58.Location = New System.Drawing.Point(737, 234)
        Me.TextBox58.Name = "TextBox58"
        Me.TextBox58.Size = New System.Drawing.Size(42, 20)
        Me.TextBox58.TabIndex = 26
        '
        'TextBox59
        '
        Me.TextBox59.Location = New System.Drawing.Point(737, 207)
        Me.TextBox59.Name = "TextBox59"
        Me.TextBox59.Size = New System.Drawing.Size(42, 20)
        Me.TextBox59.TabIndex = 26
        '
        'TextBox60
        '
        Me.TextBox60.Location = New System.Drawing.Point(737, 180)
        Me.TextBox60.Name = "TextBox60"
        Me.TextBox60.Size = New System.Drawing.Size(42, 20)
        Me.TextBox60.TabIndex = 26
        '
        'TextBox61
        '
        Me.TextBox61.Location = New System.Drawing.Point(737, 152)
        Me.TextBox61.Name = "TextBox61"
        Me.TextBox61.Size = New System.Drawing.Size(42, 20)
        Me.TextBox61.TabIndex = 26
        '
        'TextBox62
        '
        Me.TextBox62.Location = New System.Drawing.Point(737, 126)
        Me.TextBox62.Name = "TextBox62"
        Me.TextBox62.Size = New System.Drawing.Size(42, 20)
        Me.TextBox62.TabIndex = 26
    End Sub

End Class
