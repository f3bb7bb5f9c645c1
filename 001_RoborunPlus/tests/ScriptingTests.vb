Imports System.Windows.Forms

''' <summary>
''' The Scripting tab against the simulated controller (started with -v, so its output shows
''' the lines it received and the scripts it stored): the controller's constants, download to a node
''' and a refused download,
''' inspecting the running script's variables, run / pause / restart. Modal boxes the program shows
''' on the way are closed as a user would and counted.
''' </summary>
<Xunit.Collection("Serial port")>
Public Class ScriptingTests
    ''' <summary>
    ''' Concurrent because the reader thread from StartController adds every output line of the
    ''' controller while the test thread reads them.
    ''' </summary>
    Private ReadOnly output As New Concurrent.ConcurrentQueue(Of String)
    ''' <summary>
    ''' Holds the type names of the modal boxes the timer closed, apart from the node dialog;
    ''' emptied once the window is connected.
    ''' </summary>
    Private ReadOnly boxes As New List(Of String)
    ''' <summary>
    ''' The index the timer selects in the node dialog; set by a test before it clicks "Download to
    ''' Node".
    ''' </summary>
    Private nodeChoice As Integer = -1

    ''' <summary>
    ''' Each loop adds 1 to count, sets flag when count is even and writes count * 10 into slot
    ''' count Mod 8; the tests expect it to store as 38 bytes.
    ''' </summary>
    Private Const Script As String =
        "Dim count As Integer" & vbCrLf & "Dim flag As Boolean" & vbCrLf & "Dim table[8] As Integer" & vbCrLf &
        "top:" & vbCrLf & "count = count + 1" & vbCrLf & "flag = count Mod 2 = 0" & vbCrLf &
        "table[count Mod 8] = count * 10" & vbCrLf & "Wait(10)" & vbCrLf & "GoTo top"

    <Xunit.Fact>
    Public Sub ScriptingTabTakesTheControllersConstants()
        Dim controller = StartController()
        ' Passing False leaves the window off the Scripting tab, so the constants reply arrives
        ' before that tab was ever opened.
        Dim form = StartConnected(False)
        Try
            ' A constants reply while the Scripting tab was never opened.
            form.device.SendCommand("|?")
            Xunit.Assert.True(DeviceConnectionTests.WaitFor(Function() output.Any(Function(l) l.EndsWith("|?=AD:51")), 30))
            ' Built at this point, before the tab is opened, this script is expected to give
            ' exactly one error.
            Pause(200)
            form.syntaxEditor.Text = "Dim t As Integer" & vbCrLf & "t = GetValue(_UT, 1) + GetValue(_VOLTS, 1)"
            Click(form, "Build")
            Xunit.Assert.Equal("1 error(s)", Status(form))

            form.tabMain.SelectedTab = form.tpSyntax
            ' Opening the tab makes the window ask for the constants; the status then shows their
            ' version.
            Xunit.Assert.True(DeviceConnectionTests.WaitFor(Function() Status(form) = "Constants: v1.3 ", 30), Status(form))
            Xunit.Assert.Contains("<< |~", output)
            Click(form, "Build")
            ' With the controller's constants loaded, the same script builds to 14 bytes.
            Xunit.Assert.Equal("Built: 14 bytes", Status(form))
            Dim values = Evrelio.MicroBasic.Compiler.Common.CompilerHelper.ActiveConstantsList.ValuesList.List
            Xunit.Assert.Equal(30, values("_UT"))
            Xunit.Assert.Equal(13, values("_VOLTS"))
        Finally
            form.Close()
            DeviceConnectionTests.StopController(controller)
        End Try
    End Sub

    <Xunit.Fact>
    Public Sub DownloadsToTheChosenNodeAndReportsARefusal()
        Dim controller = StartController()
        Dim form = StartConnected()
        Try
            form.syntaxEditor.Text = Script
            nodeChoice = 2
            ' With index 2 chosen, the download is expected to go out addressed as @03, after a
            ' ?CL query.
            Click(form, "Download to Node")
            Xunit.Assert.Contains("<< ?CL", output)
            Xunit.Assert.Contains("<< @03%SLD 321654987", output)
            Xunit.Assert.True(DeviceConnectionTests.WaitFor(Function() output.Contains("Script stored: 38 bytes"), 30), "not stored")
            ' The node dialog is not counted, so a download that succeeds leaves no box.
            Xunit.Assert.Empty(boxes)

            ' Over the controller's 4 KB of script storage.
            form.syntaxEditor.Text = String.Join(vbCrLf, Enumerable.Repeat("Print(""" & New String("x"c, 50) & """)", 80))
            Click(form, "Download")
            ' frmProgress is private, so its error text is read through reflection.
            Dim progress As ProgressForm = GetType(RoborunPlus.Roborun).GetField("frmProgress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form)
            Xunit.Assert.Equal("Script storage error. Download aborted", progress.ErrorMessage)
            Xunit.Assert.Contains(">> -", output)
            ' The refusal shows exactly one box, which the timer closed.
            Xunit.Assert.Single(boxes)
        Finally
            form.Close()
            DeviceConnectionTests.StopController(controller)
        End Try
    End Sub

    <Xunit.Fact>
    Public Sub InspectsTheRunningScriptsVariablesAndRunsPausesRestarts()
        Dim controller = StartController()
        Dim form = StartConnected()
        Try
            form.syntaxEditor.Text = Script
            Click(form, "Download")
            Xunit.Assert.True(DeviceConnectionTests.WaitFor(Function() output.Contains("Script stored: 38 bytes"), 30), "not stored")
            form.syntaxEditor.IsInspectingVariables = True
            ' Before the script runs, the hint shows count at 0.
            Xunit.Assert.Equal("count VarInteger = 0", Hint(form, "count"))

            form.btnRun.PerformClick()
            Pause(500)
            StopScript(form)
            Pause(100)
            Dim counted As Integer = Value(Hint(form, "count"))
            Xunit.Assert.True(counted > 5, "ran " & counted & " loops")
            Pause(200)
            ' count is unchanged 200 ms after the pause, which shows the script really stopped.
            Xunit.Assert.Equal(counted, Value(Hint(form, "count")))
            ' Concatenating the Boolean gives "True" or "False", matching the even or odd count.
            Xunit.Assert.Equal("flag VarByte = " & (counted Mod 2 = 0), Hint(form, "flag"))
            ' The first 6 of 8 values are asked for; each holds 10 * the last count that chose it.
            Dim expected = Enumerable.Range(0, 6).Select(Function(i) If(i > counted, 0, 10 * (counted - ((counted - i) Mod 8))))
            Xunit.Assert.Equal("table VarInteger [8] = [" & String.Join(", ", expected) & ", ...]", Hint(form, "table"))

            form.btnRun.PerformClick()
            Pause(300)
            ' Restart is expected to send "!r 2"; after it, count must have started again from a
            ' lower value.
            form.btnRestart.PerformClick()
            Pause(50)
            StopScript(form)
            Pause(100)
            Xunit.Assert.Contains("<< !r 2", output)
            Xunit.Assert.True(Value(Hint(form, "count")) < counted, "not restarted")
        Finally
            form.Close()
            DeviceConnectionTests.StopController(controller)
        End Try
    End Sub

    Private Function StartController() As Process
        ' The -v output shows the lines received ("<< ...") and the scripts stored, which the
        ' tests read from output.
        Dim controller = DeviceConnectionTests.StartController("-v")
        ' Reads until ReadLine returns Nothing at the end of the stream; IsBackground keeps it
        ' from holding the test process open.
        Dim reader As New Threading.Thread(Sub()
                                               Dim line As String = controller.StandardOutput.ReadLine()
                                               Do Until line Is Nothing
                                                   output.Enqueue(line)
                                                   line = controller.StandardOutput.ReadLine()
                                               Loop
                                           End Sub)
        reader.IsBackground = True
        reader.Start()
        Return controller
    End Function

    ''' <summary>
    ''' The main window, connected, on the Scripting tab if asked. A timer answers the modal boxes:
    ''' the node dialog gets nodeChoice, the save prompt "No", the others are closed.
    ''' </summary>
    Private Function StartConnected(Optional ByVal scripting As Boolean = True) As RoborunPlus.Roborun
        ' A Windows Forms synchronization context is installed on the test thread, so work the
        ' window posts to it runs on that thread.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim timer As New Timer With {.Interval = 100, .Enabled = True}
        AddHandler timer.Tick, Sub()
                                   For Each box As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                       ' Boxes that are not modal, and the progress form, are left
                                       ' alone.
                                       If Not box.Modal OrElse TypeOf box Is ProgressForm Then Continue For
                                       Dim nodes = box.Controls.OfType(Of ComboBox)().FirstOrDefault()
                                       ' The node dialog is only answered once it holds more than
                                       ' nodeChoice items; until then it stays open for a later
                                       ' tick.
                                       If TypeOf box Is SelectNodeDialog AndAlso nodes.Items.Count > nodeChoice Then
                                           nodes.SelectedIndex = nodeChoice
                                           box.AcceptButton.PerformClick()
                                       ElseIf Not TypeOf box Is SelectNodeDialog Then
                                           ' "No" to saving the script when the window closes.
                                           Dim no = box.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "No")
                                           boxes.Add(box.GetType().Name)
                                           ' A box with a "No" button gets No, for example the
                                           ' save prompt; any other box is closed.
                                           If no IsNot Nothing Then no.PerformClick() Else box.Close()
                                       End If
                                   Next
                               End Sub
        Dim form = StartupTests.StartMainForm()
        ' The timer is disposed when its window closes, so it cannot answer boxes in a later test.
        AddHandler form.FormClosed, Sub() timer.Dispose()
        ' Startup must also have shown at least one box, which the timer closed.
        Xunit.Assert.True(DeviceConnectionTests.WaitFor(Function() form.lblDeviceStatus.Text = "Connected" AndAlso boxes.Count > 0, 60), "not connected")
        ' Emptied so each test counts only the boxes it caused.
        boxes.Clear()
        If scripting Then form.tabMain.SelectedTab = form.tpSyntax
        Return form
    End Function

    Private Sub Click(ByVal form As RoborunPlus.Roborun, ByVal button As String)
        ' The button is found by its text in the editor's first tool strip; the 100 ms pause gives
        ' the click time to take effect.
        form.syntaxEditor.Controls.OfType(Of ToolStrip)().First().Items.Cast(Of ToolStripItem)().First(Function(b) b.Text = button).PerformClick()
        Pause(100)
    End Sub

    ''' <summary>
    ''' Clicks the variable's name in the script and returns the hint shown from the controller's reply.
    ''' </summary>
    Private Function Hint(ByVal form As RoborunPlus.Roborun, ByVal name As String) As String
        Dim box As TextBox = form.syntaxEditor.Controls.OfType(Of SplitContainer)().First().Panel1.Controls.OfType(Of TextBox)().First()
        ' The editor's private toolTip and that tooltip's private tooltip_window are read through
        ' reflection to get the hint's text.
        Dim tip As Control = GetType(ToolTip).GetField("tooltip_window", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(
            GetType(Evrelio.MicroBasic.Editor).GetField("toolTip", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form.syntaxEditor))
        ' Cleared so the wait below sees only the hint for this click.
        tip.Text = ""
        ' Adding 4 skips "Dim " and lands on the variable's name.
        Dim at = box.GetPositionFromCharIndex(box.Text.IndexOf("Dim " & name) + 4)
        ' The mouse-up is placed 2 px inside the name's first character.
        GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {New MouseEventArgs(MouseButtons.Left, 1, at.X + 2, at.Y + 2, 0)})
        ' The result is ignored; if no hint arrives within 30 s, the empty text is returned.
        DeviceConnectionTests.WaitFor(Function() tip.Text <> "", 30)
        Return tip.Text
    End Function

    ''' <summary>Pauses the script and waits until the controller has taken the command.</summary>
    Private Sub StopScript(ByVal form As RoborunPlus.Roborun)
        ' The earlier "!r 0" lines are counted, so the wait needs a new one.
        Dim stops As Integer = output.Where(Function(l) l = "<< !r 0").Count()
        form.btnStop.PerformClick()
        Xunit.Assert.True(DeviceConnectionTests.WaitFor(Function() output.Where(Function(l) l = "<< !r 0").Count() > stops, 30), "not paused")
    End Sub

    Private Shared Function Status(ByVal form As RoborunPlus.Roborun) As String
        ' The status is the last item of the editor's tool strip.
        Return form.syntaxEditor.Controls.OfType(Of ToolStrip)().First().Items.Cast(Of ToolStripItem)().Last().Text
    End Function

    Private Shared Function Value(ByVal hint As String) As Integer
        ' "count VarInteger = 17" leaves " 17", which CInt turns into 17.
        Return CInt(hint.Substring(hint.LastIndexOf("=") + 1))
    End Function

    Private Shared Sub Pause(ByVal milliseconds As Integer)
        ' The condition is never true, so this always waits the full time, given in seconds.
        DeviceConnectionTests.WaitFor(Function() False, milliseconds / 1000)
    End Sub
End Class
