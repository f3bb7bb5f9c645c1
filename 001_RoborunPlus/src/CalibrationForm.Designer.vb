<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CalibrationForm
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
        Me.grpAnaCalib = New System.Windows.Forms.GroupBox
        Me.btnAnaCalibrate = New System.Windows.Forms.Button
        Me.btnAnaResetCalib = New System.Windows.Forms.Button
        Me.grpAmpsCalib = New System.Windows.Forms.GroupBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnAmpsResetCalib = New System.Windows.Forms.Button
        Me.btnExit = New System.Windows.Forms.Button
        Me.workerAnaResetCalib = New System.ComponentModel.BackgroundWorker
        Me.workerAnaCalibrate = New System.ComponentModel.BackgroundWorker
        Me.workerAmpsCalib = New System.ComponentModel.BackgroundWorker
        Me.workerAmpsResetCalib = New System.ComponentModel.BackgroundWorker
        Me.calAmps4 = New RoborunPlus.AmpsCalibCtrl
        Me.calAmps3 = New RoborunPlus.AmpsCalibCtrl
        Me.calAmps2 = New RoborunPlus.AmpsCalibCtrl
        Me.calAmps1 = New RoborunPlus.AmpsCalibCtrl
        Me.grpAnaCalib.SuspendLayout()
        Me.grpAmpsCalib.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpAnaCalib
        '
        Me.grpAnaCalib.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpAnaCalib.Controls.Add(Me.btnAnaCalibrate)
        Me.grpAnaCalib.Controls.Add(Me.btnAnaResetCalib)
        Me.grpAnaCalib.Location = New System.Drawing.Point(12, 12)
        Me.grpAnaCalib.Name = "grpAnaCalib"
        Me.grpAnaCalib.Size = New System.Drawing.Size(403, 62)
        Me.grpAnaCalib.TabIndex = 0
        Me.grpAnaCalib.TabStop = False
        Me.grpAnaCalib.Text = "Analog Inputs Calibration"
        '
        'btnAnaCalibrate
        '
        Me.btnAnaCalibrate.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnAnaCalibrate.Location = New System.Drawing.Point(143, 24)
        Me.btnAnaCalibrate.Name = "btnAnaCalibrate"
        Me.btnAnaCalibrate.Size = New System.Drawing.Size(116, 23)
        Me.btnAnaCalibrate.TabIndex = 1
        Me.btnAnaCalibrate.Text = "Calibrate"
        Me.btnAnaCalibrate.UseVisualStyleBackColor = True
        '
        'btnAnaResetCalib
        '
        Me.btnAnaResetCalib.Location = New System.Drawing.Point(18, 24)
        Me.btnAnaResetCalib.Name = "btnAnaResetCalib"
        Me.btnAnaResetCalib.Size = New System.Drawing.Size(116, 23)
        Me.btnAnaResetCalib.TabIndex = 0
        Me.btnAnaResetCalib.Text = "Reset Calibration"
        Me.btnAnaResetCalib.UseVisualStyleBackColor = True
        '
        'grpAmpsCalib
        '
        Me.grpAmpsCalib.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpAmpsCalib.Controls.Add(Me.calAmps4)
        Me.grpAmpsCalib.Controls.Add(Me.calAmps3)
        Me.grpAmpsCalib.Controls.Add(Me.calAmps2)
        Me.grpAmpsCalib.Controls.Add(Me.calAmps1)
        Me.grpAmpsCalib.Controls.Add(Me.Label2)
        Me.grpAmpsCalib.Controls.Add(Me.Label1)
        Me.grpAmpsCalib.Controls.Add(Me.btnAmpsResetCalib)
        Me.grpAmpsCalib.Location = New System.Drawing.Point(12, 80)
        Me.grpAmpsCalib.Name = "grpAmpsCalib"
        Me.grpAmpsCalib.Size = New System.Drawing.Size(403, 208)
        Me.grpAmpsCalib.TabIndex = 1
        Me.grpAmpsCalib.TabStop = False
        Me.grpAmpsCalib.Text = "Amps Calibration"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(200, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Max PWM (%)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(110, 50)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Load (ohm)"
        '
        'btnAmpsResetCalib
        '
        Me.btnAmpsResetCalib.Location = New System.Drawing.Point(18, 19)
        Me.btnAmpsResetCalib.Name = "btnAmpsResetCalib"
        Me.btnAmpsResetCalib.Size = New System.Drawing.Size(116, 23)
        Me.btnAmpsResetCalib.TabIndex = 0
        Me.btnAmpsResetCalib.Text = "Reset Calibration"
        Me.btnAmpsResetCalib.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnExit.Location = New System.Drawing.Point(340, 294)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(75, 23)
        Me.btnExit.TabIndex = 2
        Me.btnExit.Text = "E&xit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'workerAnaResetCalib
        '
        Me.workerAnaResetCalib.WorkerReportsProgress = True
        Me.workerAnaResetCalib.WorkerSupportsCancellation = True
        '
        'workerAnaCalibrate
        '
        Me.workerAnaCalibrate.WorkerReportsProgress = True
        Me.workerAnaCalibrate.WorkerSupportsCancellation = True
        '
        'workerAmpsCalib
        '
        Me.workerAmpsCalib.WorkerReportsProgress = True
        Me.workerAmpsCalib.WorkerSupportsCancellation = True
        '
        'workerAmpsResetCalib
        '
        Me.workerAmpsResetCalib.WorkerReportsProgress = True
        Me.workerAmpsResetCalib.WorkerSupportsCancellation = True
        '
        'calAmps4
        '
        Me.calAmps4.Caption = "Amps 4"
        Me.calAmps4.Location = New System.Drawing.Point(18, 171)
        Me.calAmps4.MaxPWM = 98.5
        Me.calAmps4.Name = "calAmps4"
        Me.calAmps4.RLoad = 1
        Me.calAmps4.Size = New System.Drawing.Size(370, 29)
        Me.calAmps4.TabIndex = 6
        '
        'calAmps3
        '
        Me.calAmps3.Caption = "Amps 3"
        Me.calAmps3.Location = New System.Drawing.Point(18, 136)
        Me.calAmps3.MaxPWM = 98.5
        Me.calAmps3.Name = "calAmps3"
        Me.calAmps3.RLoad = 1
        Me.calAmps3.Size = New System.Drawing.Size(370, 29)
        Me.calAmps3.TabIndex = 5
        '
        'calAmps2
        '
        Me.calAmps2.Caption = "Amps 2"
        Me.calAmps2.Location = New System.Drawing.Point(18, 101)
        Me.calAmps2.MaxPWM = 98.5
        Me.calAmps2.Name = "calAmps2"
        Me.calAmps2.RLoad = 1
        Me.calAmps2.Size = New System.Drawing.Size(370, 29)
        Me.calAmps2.TabIndex = 4
        '
        'calAmps1
        '
        Me.calAmps1.Caption = "Amps 1"
        Me.calAmps1.Location = New System.Drawing.Point(18, 66)
        Me.calAmps1.MaxPWM = 98.5
        Me.calAmps1.Name = "calAmps1"
        Me.calAmps1.RLoad = 1
        Me.calAmps1.Size = New System.Drawing.Size(370, 29)
        Me.calAmps1.TabIndex = 3
        '
        'CalibrationForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(427, 329)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.grpAmpsCalib)
        Me.Controls.Add(Me.grpAnaCalib)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "CalibrationForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Calibration"
        Me.grpAnaCalib.ResumeLayout(False)
        Me.grpAmpsCalib.ResumeLayout(False)
        Me.grpAmpsCalib.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpAnaCalib As System.Windows.Forms.GroupBox
    Friend WithEvents grpAmpsCalib As System.Windows.Forms.GroupBox
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents btnAnaCalibrate As System.Windows.Forms.Button
    Friend WithEvents btnAnaResetCalib As System.Windows.Forms.Button
    Friend WithEvents btnAmpsResetCalib As System.Windows.Forms.Button
    Friend WithEvents workerAnaResetCalib As System.ComponentModel.BackgroundWorker
    Friend WithEvents workerAnaCalibrate As System.ComponentModel.BackgroundWorker
    Friend WithEvents workerAmpsCalib As System.ComponentModel.BackgroundWorker
    Friend WithEvents workerAmpsResetCalib As System.ComponentModel.BackgroundWorker
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents calAmps4 As RoborunPlus.AmpsCalibCtrl
    Friend WithEvents calAmps3 As RoborunPlus.AmpsCalibCtrl
    Friend WithEvents calAmps2 As RoborunPlus.AmpsCalibCtrl
    Friend WithEvents calAmps1 As RoborunPlus.AmpsCalibCtrl
End Class
