''' <summary>
''' RoboRunDevice finds the controller on its own (port scan, ENQ/ACK), parses its replies,
''' notices when it goes away and reconnects. Runs against the simulated controller in
''' stubs/SerialController, started here on /dev/ttyUSB90 (root); the project's run settings preload
''' its ptyshim.so into the test host, so SerialPort can open the pseudo-terminal.
''' Runs alone: a main window open meanwhile would scan the ports and take the controller.
''' </summary>
<Xunit.Collection("Serial port")>
Public Class DeviceConnectionTests
    Friend Const Link As String = "/dev/ttyUSB90"
    Private ReadOnly events As New Concurrent.ConcurrentQueue(Of String)
    Private ReadOnly commands As New Concurrent.ConcurrentQueue(Of RoborunPlus.DeviceHelpers.DeviceCommandEventArgs)

    <Xunit.Fact>
    Public Sub FindsTheControllerParsesRepliesNoticesUnplugAndReconnects()
        Dim controller = StartController()
        Dim pty As String = Run("readlink", Link).Trim()
        Dim device = NewDevice()
        Try
            device.Connect()
            Xunit.Assert.True(WaitFor(Function() Seen("plugged " & Link) = 1, 30), "controller not found")

            device.SendCommand("?trn")
            Xunit.Assert.True(WaitFor(Function() commands.Any(Function(c) c.CommandText = "TRN"), 30), "no TRN reply")
            Dim reply = commands.First(Function(c) c.CommandText = "TRN")
            Xunit.Assert.Matches("^\w+:\w+$", reply.CommandArguments)
            Xunit.Assert.Equal("TRN=" & reply.CommandArguments, reply.Data)
            ' The echoed command has no "=": it is raised with empty arguments and not cached.
            Xunit.Assert.Contains(commands, Function(c) c.Data = "?trn" AndAlso c.CommandArguments = "")
            Xunit.Assert.Equal("", device.PopLastCommandAndClear("?trn"))
            Xunit.Assert.Equal(reply.CommandArguments, device.PopLastCommandAndClear("TRN"))
            Xunit.Assert.Equal("", device.PopLastCommandAndClear("TRN"))

            StopController(controller)
            Xunit.Assert.True(WaitFor(Function() Seen("unplugged " & Link) = 1, 30), "unplug not noticed")
            ' The lost port is closed.
            Xunit.Assert.DoesNotMatch("(?m) -> " & pty & "( |$)", Run("ls", "-l /proc/" & Process.GetCurrentProcess().Id & "/fd"))
            controller = StartController()
            Xunit.Assert.True(WaitFor(Function() Seen("plugged " & Link) = 2, 30), "no reconnect")
        Finally
            device.Disconnect()
            StopController(controller)
        End Try
    End Sub

    ''' <summary>
    ''' Disconnect while a keep-alive is unanswered (the controller restarts into its USB loader and
    ''' is silent for 5 s), then Connect again, as going offline and online does: the scan must get
    ''' past the silent port and find the controller when it answers again.
    ''' </summary>
    <Xunit.Fact>
    Public Sub ReconnectsAfterDisconnectWhileTheControllerIsSilent()
        Dim controller = StartController()
        Dim device = NewDevice()
        Try
            device.Connect()
            Xunit.Assert.True(WaitFor(Function() Seen("plugged " & Link) = 1, 30), "controller not found")
            device.SendCommand("%dfu 321654987")
            Threading.Thread.Sleep(600)
            device.Disconnect()
            Threading.Thread.Sleep(2500)
            device.Connect()
            Xunit.Assert.True(WaitFor(Function() Seen("plugged " & Link) = 2, 30), "no reconnect")
        Finally
            device.Disconnect()
            StopController(controller)
        End Try
    End Sub

    Private Function NewDevice() As RoborunPlus.DeviceHelpers.RoboRunDevice
        ' Events come through a BackgroundWorker; with no context they run on pool threads.
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
        Dim device As New RoborunPlus.DeviceHelpers.RoboRunDevice()
        device.CheckInterval = 250
        device.ReadInterval = 10
        AddHandler device.DevicePlugged, Sub(s, e) events.Enqueue("plugged " & e.PortName)
        AddHandler device.DeviceUnPlugged, Sub(s, e) events.Enqueue("unplugged " & e.PortName)
        AddHandler device.DeviceCommand, Sub(s, e) commands.Enqueue(e)
        Return device
    End Function

    Private Function Seen(ByVal text As String) As Integer
        Return events.Where(Function(e) e = text).Count()
    End Function

    Friend Shared Function WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Double) As Boolean
        Dim limit As DateTime = DateTime.Now.AddSeconds(seconds)
        Do Until condition()
            If DateTime.Now > limit Then Return False
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    Private Shared Function Run(ByVal command As String, ByVal arguments As String) As String
        Dim info As New ProcessStartInfo(command, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using program As Process = Process.Start(info)
            Return program.StandardOutput.ReadToEnd()
        End Using
    End Function

    Friend Shared Function StartController(Optional ByVal options As String = "") As Process
        Xunit.Assert.True(("" & Environment.GetEnvironmentVariable("LD_PRELOAD")).Contains("ptyshim.so"),
                          "SerialPort needs LD_PRELOAD=<repo>/stubs/SerialController/bin/<config>/net48/ptyshim.so")
        Dim dir As New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until IO.Directory.Exists(IO.Path.Combine(dir.FullName, "stubs", "SerialController"))
            dir = dir.Parent
        Loop
        Dim exe As String = IO.Directory.GetFiles(IO.Path.Combine(dir.FullName, "stubs", "SerialController", "bin"), "SerialController.exe", IO.SearchOption.AllDirectories).First()
        Dim info As New ProcessStartInfo("mono", """" & exe & """ 90 " & options)
        info.UseShellExecute = False
        info.RedirectStandardInput = True
        info.RedirectStandardOutput = True
        Dim controller As Process = Process.Start(info)
        ' It prints its port once the link is in place.
        Xunit.Assert.Contains(Link, controller.StandardOutput.ReadLine())
        Return controller
    End Function

    Friend Shared Sub StopController(ByVal controller As Process)
        If controller.HasExited Then Return
        controller.StandardInput.WriteLine("q")
        If Not controller.WaitForExit(5000) Then controller.Kill()
    End Sub
End Class

<Xunit.CollectionDefinition("Serial port", DisableParallelization:=True)>
Public Class SerialPortCollection
End Class
