Imports System.Windows.Forms
Imports RoborunPlus.TreeDesigner.UserControls

''' <summary>
''' The Run tab of the main window against the simulated controller on /dev/ttyUSB90
''' (RCB200:PWR2460, two motor channels). What the window sends is seen in the controller's echo.
''' </summary>
<Xunit.Collection("Serial port")>
Public Class RunTabTests
    Implements IDisposable

    ''' <summary>
    ''' Started in the constructor and stopped in Dispose, so it outlives every window a test opens
    ''' and closes.
    ''' </summary>
    Private ReadOnly controller As Process
    ''' <summary>
    ''' Not ReadOnly because OpenForm puts a new window here each time it runs, and
    ''' ChosenChannelIsChartedAndKeptInTheSettings reopens the window part way through.
    ''' </summary>
    Private form As RoborunPlus.Roborun
    Private WithEvents answerer As New Timer With {.Interval = 100}
    ''' <summary>
    ''' device_DeviceCommand adds the Data of each event that has empty CommandArguments; tests look
    ''' in it for whole lines such as "!D1 2" and clear it to see only later sends.
    ''' </summary>
    Private ReadOnly sent As New List(Of String)
    ''' <summary>
    ''' Holds one entry per command text, and a later reply overwrites an earlier one, so Reply
    ''' always gives the newest value, e.g. "DO" → "2" after output 2 is switched on.
    ''' </summary>
    Private ReadOnly replies As New Dictionary(Of String, String)

    Public Sub New()
        ' The controller runs before the window opens, because OpenForm waits up to 60 s for it to
        ' be recognized.
        controller = DeviceConnectionTests.StartController()
        answerer.Start()
        OpenForm()
    End Sub

    Private Sub OpenForm()
        form = New RoborunPlus.Roborun
        Dim trees As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Trees") & IO.Path.DirectorySeparatorChar
        ' The private _treesPath is set through reflection before Show, so the window uses the
        ' Trees folder under the test directory, with a trailing separator.
        GetType(RoborunPlus.Roborun).GetField("_treesPath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(form, trees)
        ' Attached before Show, so replies to the window's first queries are already recorded; a
        ' reopened window gets its own handler.
        AddHandler form.device.DeviceCommand, AddressOf device_DeviceCommand
        form.Show()
        ' The enabled script button is taken as the sign that the controller was recognized; after
        ' 60 s the assertion fails.
        Xunit.Assert.True(WaitFor(Function() form.btnUpdateScript.Enabled, 60), "controller not recognized")
        form.tabMain.SelectedTab = form.TabRun
    End Sub

    Private Sub CloseForm()
        ' The window is switched back to the first tab before it is closed.
        form.tabMain.SelectedIndex = 0
        form.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The window closes first, then the timer stops and then the controller is stopped.
        CloseForm()
        answerer.Stop()
        DeviceConnectionTests.StopController(controller)
    End Sub

    Private Sub device_DeviceCommand(ByVal sender As Object, ByVal e As RoborunPlus.DeviceHelpers.DeviceCommandEventArgs)
        ' An event with no arguments is a line the window sent; one with arguments is a reply,
        ' filed under its command text.
        If e.CommandArguments = "" Then sent.Add(e.Data) Else replies(e.CommandText) = e.CommandArguments
    End Sub

    ' "Read the configuration?" No; the release confirmation Yes.
    Private Sub answerer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles answerer.Tick
        ' ToList takes a copy, because setting DialogResult closes a modal box and changes
        ' OpenForms while the loop runs.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If TypeOf f Is RoborunPlus.YesNoForm Then f.DialogResult = DialogResult.No
            If f.GetType().Name = "MessageBoxForm" Then f.DialogResult = DialogResult.Yes
        Next
    End Sub

    <Xunit.Fact>
    Public Sub EachReadingShowsInItsControl()
        ' Switching on output 2 gives a DO reply of "2" (binary 10), so the first LED must be Off
        ' and the second On.
        form.device.SendCommand("!D1 2")
        Dim analog As TextBoxList = CType(Find("lstAnalogInputs"), TextBoxList)
        Dim pulse As TextBoxList = CType(Find("lstPulseInputs"), TextBoxList)
        Xunit.Assert.Equal(4, analog.Items.Count)
        Xunit.Assert.Equal(5, pulse.Items.Count)
        ' Each control's values, joined with ":" where there are several, must equal the raw
        ' reply, e.g. the analog boxes against "AI"; on failure the message lists every reply
        ' received.
        Xunit.Assert.True(WaitFor(Function() String.Join(":", analog.Items.Select(Function(b) b.Value)) = Reply("AI") AndAlso
            String.Join(":", pulse.Items.Select(Function(b) b.Value)) = Reply("PI") AndAlso
            form.lstDigitalInputs.Value & "" = Reply("D") AndAlso form.lstStatus.Value & "" = Reply("FS") AndAlso
            form.lstFault.Value & "" = Reply("FF") AndAlso Reply("DO") = "2" AndAlso
            form.lstDigitalOutputs.Items.Select(Function(led) led.State).SequenceEqual({LedStates.Off, LedStates.On}), 30),
            String.Join(" ", replies.Select(Function(r) r.Key & "=" & r.Value)))
    End Sub

    <Xunit.Fact>
    Public Sub ChosenChannelIsChartedAndKeptInTheSettings()
        Dim feeder As RoborunPlus.ChartHelpers.ChartFeeder = CType(Find("chartFeeder"), RoborunPlus.ChartHelpers.ChartFeeder)
        Dim channel1 As ComboBox = feeder.Controls.OfType(Of ComboBox)().First()
        ' The first chart channel is set to "Motor Amps 2"; the same channel is checked again
        ' after the window is reopened.
        channel1.SelectedItem = channel1.Items.Cast(Of Object)().First(Function(c) c.ToString() = "Motor Amps 2")
        feeder.SetChannelColor(0, Drawing.Color.Red)
        feeder.IsRecording = True
        ' Waits for the polling line that includes ?A and for the chart to hold more than two
        ' samples.
        Xunit.Assert.True(WaitFor(Function() sent.Contains("?FS_?FF_?D_?DO_?AI_?PI_?A_# 100") AndAlso form.chartDevice.SampleCount > 2, 30))
        Xunit.Assert.Equal("Motor Amps 2", form.chartDevice.ChannelCaption(0))
        Xunit.Assert.Equal(Drawing.Color.Red, form.chartDevice.ChannelColor(0))

        ' Closing and reopening the window shows that the channel and its colour were saved with
        ' it.
        CloseForm()
        OpenForm()
        feeder = CType(Find("chartFeeder"), RoborunPlus.ChartHelpers.ChartFeeder)
        Xunit.Assert.Equal("Motor Amps 2", feeder.Controls.OfType(Of ComboBox)().First().Text)
        Xunit.Assert.Equal(Drawing.Color.Red, feeder.GetChannelColor(0))
        ' The saved channel and colour are reset so later runs do not start from this test's
        ' choice.
        feeder.SetChannelCapture(0, "")
        feeder.SetChannelColor(0, Drawing.Color.Yellow)
    End Sub

    <Xunit.Fact>
    Public Sub SlidersSendOneValuePerMotorChannel()
        ' Slider 1 is unmuted, because while it is muted no !M is sent.
        form.chkR2S1Mute.Checked = False
        form.btnR2S1PlusPlus.PerformClick()
        form.btnR2S2Minus.PerformClick()
        ' With LargeChange 100 and SmallChange 10, for example, the expected line would be "!M 100
        ' -10".
        Dim command As String = "!M " & form.trkR2S1.LargeChange & " -" & form.trkR2S2.SmallChange
        Xunit.Assert.True(WaitFor(Function() sent.Contains(command), 30), String.Join("|", sent))
        ' Join: slider 2 takes slider 1's value.
        form.chkJoin.Checked = True
        form.btnR2S1Plus.PerformClick()
        ' Slider 1 has now been raised by ++ and then +, so both channels are expected to carry
        ' LargeChange + SmallChange.
        Dim joined As Integer = form.trkR2S1.LargeChange + form.trkR2S1.SmallChange
        Xunit.Assert.True(WaitFor(Function() sent.Contains("!M " & joined & " " & joined), 30), String.Join("|", sent))
        form.btnR2S2Stop.PerformClick()
        ' Only the newest !M counts: stopping slider 2 while joined must bring both channels to 0.
        Xunit.Assert.True(WaitFor(Function() sent.Last(Function(s) s.StartsWith("!M")) = "!M 0 0", 30), String.Join("|", sent))

        form.chkR2S1Mute.Checked = True
        sent.Clear()
        ' The condition is never true, so this always waits the full half second for any pending
        ' send to arrive.
        WaitFor(Function() False, 0.5)
        Xunit.Assert.DoesNotContain(sent, Function(s) s.StartsWith("!M"))
        ' Unmuted again so the next test's window does not start muted.
        form.chkR2S1Mute.Checked = False
    End Sub

    <Xunit.Fact>
    Public Sub OutputLedClickSwitchesTheOutput()
        Dim led As LedIndicator = form.lstDigitalOutputs.Items(1)
        ' OnClick is protected, so it is invoked through reflection on the LED's picture.
        Dim click As Reflection.MethodInfo = GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        click.Invoke(led.picIndicator, {EventArgs.Empty})
        Xunit.Assert.True(WaitFor(Function() sent.Contains("!D1 2") AndAlso Reply("DO") = "2" AndAlso led.State = LedStates.On, 30))
        ' A second click on the same LED switches it back, giving !D0 2, DO "0" and Off.
        click.Invoke(led.picIndicator, {EventArgs.Empty})
        Xunit.Assert.True(WaitFor(Function() sent.Contains("!D0 2") AndAlso Reply("DO") = "0" AndAlso led.State = LedStates.Off, 30))
    End Sub

    <Xunit.Fact>
    Public Sub EmergencyStopStopsAndReleaseRestarts()
        form.btnEmergencyStop.PerformClick()
        Xunit.Assert.Equal("Stopped", form.btnEmergencyStop.ImageKey)
        ' After the stop, the window must have sent !EX and show fault value 16.
        Xunit.Assert.True(WaitFor(Function() sent.Contains("!EX") AndAlso form.lstFault.Value = 16, 30))
        form.btnEmergencyStop.PerformClick()
        Xunit.Assert.Equal("Ready", form.btnEmergencyStop.ImageKey)
        ' Releasing sends !MG and brings the fault value back to 0.
        Xunit.Assert.True(WaitFor(Function() sent.Contains("!MG") AndAlso form.lstFault.Value = 0, 30))
    End Sub

    Private Function Reply(ByVal key As String) As String
        ' Returns "none" instead of throwing when no reply has come yet, so conditions inside
        ' WaitFor just stay false.
        Return If(replies.ContainsKey(key), replies(key), "none")
    End Function

    Private Function Find(ByVal name As String) As Control
        ' Searches nested controls; First throws if no control has that name.
        Return form.Controls.Find(name, True).First()
    End Function

    Private Function WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Double) As Boolean
        Return DeviceConnectionTests.WaitFor(condition, seconds)
    End Function
End Class
