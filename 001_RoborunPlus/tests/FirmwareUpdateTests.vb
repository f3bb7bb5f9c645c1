''' <summary>
''' The firmware update over the COM port (frmUpdateFirmware with the WSC32/XYM32
''' stand-ins) against the simulated controller on /dev/ttyUSB90, and the logic update's utility run
''' (frmUpdateLogic with stubs/LogicUtility). Both forms ask before they start; the tests answer.
''' </summary>
<Xunit.Collection("Serial port")>
Public Class FirmwareUpdateTests
    Private Const Link As String = "/dev/ttyUSB90"

    <Xunit.Fact>
    Public Sub FirmwareSentOverTheComPortIsReceivedAndReportedInFid()
        Dim image As Byte() = System.Text.Encoding.ASCII.GetBytes("Controller v9.8 RCB200 PWR2460 01/01/2030" & vbNullChar)
        Dim random(4000) As Byte
        Dim rng As New Random(7)
        rng.NextBytes(random)
        random(random.Length - 1) = 1
        image = image.Concat(random).ToArray()
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllBytes(file, image)
        Dim controller = DeviceConnectionTests.StartController()
        Dim form As New RoborunPlus.frmUpdateFirmware
        Dim answering = AnswerMessageBoxes()
        Try
            form.Show()
            form.txtFilePath.Text = file
            form.cmbPort.SelectedItem = Link
            form.btnProgram.PerformClick()
            Xunit.Assert.True(DeviceConnectionTests.WaitFor(Function() form.btnProgram.Enabled, 30), "transfer not ended")
            Xunit.Assert.Equal(1, messages.Count)
            Xunit.Assert.Contains("Firmware update completed", form.txtLog.Text)

            Dim md5 As String = BitConverter.ToString(Security.Cryptography.MD5.Create().ComputeHash(image)).Replace("-", "")
            Dim line As String = controller.StandardOutput.ReadLine()
            Xunit.Assert.Equal("Loader: received " & image.Length & " bytes, MD5 " & md5 & ", firmware Controller v9.8 RCB200 PWR2460 01/01/2030", line)
            Using port As New IO.Ports.SerialPort(Link, 115200)
                port.NewLine = vbCr
                port.ReadTimeout = 30000
                port.Open()
                port.Write("?fid" & vbCr)
                Do
                    line = port.ReadLine()
                Loop Until line.StartsWith("FID=")
            End Using
            Xunit.Assert.Equal("FID=Controller v9.8 RCB200 PWR2460 01/01/2030", line)
        Finally
            answering.Dispose()
            form.Close()
            DeviceConnectionTests.StopController(controller)
            IO.File.Delete(file)
        End Try
    End Sub

    ''' <summary>
    ''' The command line comes from LogicUtilityArgs (%Port% %Num% "%File%"); a port name that is not
    ''' "COMn" is passed whole. The utility's exit code decides success, and its last line is shown.
    ''' </summary>
    <Xunit.Fact>
    Public Sub LogicUpdateRunsTheUtilityWithItsArgumentsAndChecksItsExitCode()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "PowerLogic.xsvf")
        IO.File.WriteAllBytes(file, New Byte() {7, 0, 8, 0})
        Global.RoborunPlus.My.MySettings.Default("LogicUtilityPath") = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LogicUtility.exe")
        Dim controller = DeviceConnectionTests.StartController()
        Dim form As New RoborunPlus.frmUpdateLogic With {.FilePrefix = "P", .Num = 1, .DevicePortName = Link}
        Dim answering = AnswerMessageBoxes()
        Try
            form.Show()
            form.txtFilePath.Text = file
            form.btnProgram.PerformClick()
            Xunit.Assert.True(DeviceConnectionTests.WaitFor(Function() form.btnProgram.Enabled, 30), "utility not ended")
            Xunit.Assert.Contains("LogicUtility.exe " & Link & " 1 """ & file & """", form.txtLog.Text)
            Xunit.Assert.EndsWith("Device 1 programmed." & vbCrLf, form.txtLog.Text)

            ' An incomplete XSVF file (no XCOMPLETE at its end): the utility fails and the form says so.
            IO.File.WriteAllBytes(file, New Byte() {7, 0, 8, 1})
            form.btnProgram.PerformClick()
            Xunit.Assert.True(DeviceConnectionTests.WaitFor(Function() messages.Count = 3, 30), "failure not shown")
            Xunit.Assert.Contains("exit code 1", messages(2))
        Finally
            answering.Dispose()
            form.Close()
            DeviceConnectionTests.StopController(controller)
            IO.File.Delete(file)
            Global.RoborunPlus.My.MySettings.Default.Reload()
        End Try
    End Sub

    Private ReadOnly messages As New List(Of String)

    ''' <summary>
    ''' Answers every message box with Yes or OK until it is disposed, and keeps the boxes' texts.
    ''' </summary>
    Private Function AnswerMessageBoxes() As System.Windows.Forms.Timer
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each box In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToArray()
                                       messages.Add(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box).ToString())
                                       box.Controls.OfType(Of System.Windows.Forms.Button)().First(Function(b) b.Text = "Yes" OrElse b.Text = "OK").PerformClick()
                                   Next
                               End Sub
        timer.Start()
        Return timer
    End Function
End Class
