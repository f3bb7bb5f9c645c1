Imports System.Windows.Forms
Imports RoborunPlus

''' <summary>
''' The joystick's position to slider value rule of frmJoystickConfig (scale, inversion, centre).
''' </summary>
Public Class JoystickRuleTests
    <Xunit.Fact>
    Public Sub PositionsScaleOntoTheSliderRangeInvertedAndSnappedToTheMiddle()
        Using config As New frmJoystickConfig
            Dim values As New Dictionary(Of JoystickPositionType, Integer)
            AddHandler config.AdjustedPosChanged, Sub(t, v) values(t) = v
            config.SliderX = New TrackBar With {.Minimum = -1000, .Maximum = 1000}
            config.SliderY = New TrackBar With {.Minimum = -500, .Maximum = 1000}
            config.chkInvertX.Checked = True

            ' X inverted: stick full left is the slider's top. Y: the middle of -500..1000 is 250.
            config.joystick.RaisePosChange(0, 32767, 12345, 65535)
            Xunit.Assert.Equal(1000, values(JoystickPositionType.JoysticX))
            Xunit.Assert.Equal(250, values(JoystickPositionType.JoysticY))
            ' An axis with no slider passes its raw value.
            Xunit.Assert.Equal(12345, values(JoystickPositionType.Rudder))

            ' 49151 of 65535 is 499.99 on -1000..1000, floored; -250 is far from the middle 250.
            config.joystick.RaisePosChange(16384, 10923, 0, 0)
            Xunit.Assert.Equal(499, values(JoystickPositionType.JoysticX))
            Xunit.Assert.Equal(-250, values(JoystickPositionType.JoysticY))
        End Using
    End Sub
End Class

''' <summary>
''' The joystick and the calibration through the main window against the simulated controller on /dev/ttyUSB90: the
''' joystick drives sliders 1 and 2 and their !M command, and the hidden calibration dialog (five
''' clicks on the logo) calibrates the analog inputs and amps 1. Dialogs are answered as a user
''' would: "read configuration?" No, "save the amps calibration?" Yes.
''' </summary>
<Xunit.Collection("Serial port")>
Public Class JoystickCalibrationTests
    Implements IDisposable

    Private ReadOnly controller As Process
    Private ReadOnly form As Roborun
    Private WithEvents answerer As New Timer With {.Interval = 100}
    Private messages As Integer
    Private calibrationStarted As Boolean

    Public Sub New()
        controller = DeviceConnectionTests.StartController()
        form = New Roborun
        Dim trees As String = IO.Directory.CreateDirectory(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Trees")).FullName
        GetType(Roborun).GetField("_treesPath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(form, trees & IO.Path.DirectorySeparatorChar)
        answerer.Start()
        form.Show()
        Xunit.Assert.True(DeviceConnectionTests.WaitFor(Function() form.btnUpdateScript.Enabled, 60), "controller not recognized")
        form.tabMain.SelectedTab = form.TabRun
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not form.IsDisposed Then
            form.tabMain.SelectedIndex = 0
            form.Close()
        End If
        answerer.Stop()
        DeviceConnectionTests.StopController(controller)
    End Sub

    Private Sub answerer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles answerer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If TypeOf f Is OkForm OrElse TypeOf f Is YesNoForm Then
                f.DialogResult = DialogResult.No
            ElseIf f.GetType().Name = "MessageBoxForm" Then
                messages += 1
                f.DialogResult = DialogResult.Yes
            End If
        Next
        Dim calibration As CalibrationForm = Application.OpenForms.OfType(Of CalibrationForm)().FirstOrDefault()
        If calibration Is Nothing OrElse Not calibration.Visible OrElse calibrationStarted Then Return
        ' Run outside this tick, so the timer goes on answering while each run waits in its
        ' progress dialog.
        calibrationStarted = True
        calibration.BeginInvoke(New MethodInvoker(Sub()
                                                      calibration.btnAnaCalibrate.PerformClick()
                                                      calibration.calAmps1.btnCalibrate.PerformClick()
                                                      calibration.btnExit.PerformClick()
                                                  End Sub))
    End Sub

    <Xunit.Fact>
    Public Sub JoystickDrivesSliders1And2AndTheSettingsAreKept()
        form.btnConfigJoystick.PerformClick()
        Dim config As frmJoystickConfig = Application.OpenForms.OfType(Of frmJoystickConfig)().Single()
        config.chkInvertX.Checked = True
        config.ddlJoystickSlider2.SelectedIndex = JoystickPositionType.Throttle
        form.chkEnableJoystick.Checked = True

        config.joystick.RaisePosChange(16384, 0, 32767, 0)
        Xunit.Assert.Equal(499, form.trkR2S1.Value)
        Xunit.Assert.Equal(-1000, form.trkR2S2.Value)
        Xunit.Assert.True(DeviceConnectionTests.WaitFor(Function() form.LogViewer1.GetText().Contains("!M 499 -1000"), 30), "no !M 499 -1000")

        form.Close()
        Dim settings = RoborunPlus.My.MySettings.Default
        Try
            Xunit.Assert.True(settings.JoystickEnabled AndAlso settings.JoystickInvertX)
            Xunit.Assert.Equal(JoystickPositionType.Throttle, CType(settings.JoystickSlider2, JoystickPositionType))
        Finally
            settings.JoystickEnabled = False
            settings.JoystickInvertX = False
            settings.JoystickSlider2 = JoystickPositionType.JoysticY
            settings.Save()
        End Try
    End Sub

    <Xunit.Fact>
    Public Sub CalibrationWritesTheCorrectionsComputedFromTheReadings()
        Dim click As Reflection.MethodInfo = GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For i As Integer = 1 To 5
            click.Invoke(form.LogoBox, New Object() {EventArgs.Empty})
        Next
        Xunit.Assert.True(calibrationStarted, "no calibration dialog")
        ' Only the question whether to save amps 1: no error and no reading out of range.
        Xunit.Assert.Equal(1, messages)

        ' The stand-in's inputs read 2500 * (250 - k) / 250 on the bench, its amps 1 reads 118 A.
        Dim zaic As Integer() = Query("~ZAIC")
        For k As Integer = 1 To 4
            Xunit.Assert.InRange(zaic(k - 1), CInt(Math.Round(250000 / (250 - k) - 1000)) - 1, CInt(Math.Round(250000 / (250 - k) - 1000)) + 1)
        Next
        ' Input 1 on the 5 V reference (4999) against the 5 V reading (4950).
        Xunit.Assert.InRange(zaic(4), 9, 11)
        ' 24 V at 50 % into 0.1 ohm is 120 A; read as 118 A, the correction is 1024 * 120 / 118 =
        ' 1041, give or take the stand-in's noise on the volts.
        Dim zpac As Integer() = Query("~ZPAC")
        Xunit.Assert.InRange(zpac(0), 1025, 1060)
        Xunit.Assert.Equal(1024, zpac(1))
    End Sub

    Private Function Query(ByVal command As String) As Integer()
        Dim reply As String = ""
        form.device.SendCommand(command)
        Xunit.Assert.True(DeviceConnectionTests.WaitFor(Function()
                                                           reply = form.device.PopLastCommandAndClear(command.Substring(1))
                                                           Return reply <> ""
                                                       End Function, 30), "no reply to " & command)
        Return reply.Split(":"c).Select(Function(v) CInt(v)).ToArray()
    End Function
End Class
