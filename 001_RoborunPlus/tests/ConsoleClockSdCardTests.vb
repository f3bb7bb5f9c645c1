Imports System.Windows.Forms

''' <summary>
''' The Console tab, the controller clock, script update from a .hex file and
''' the SD Card tab, used through the main window against the simulated controller on /dev/ttyUSB90.
''' The window's own dialogs are answered as a user would: "read configuration?" No, delete and
''' erase Yes, and the open-file dialog gets the .hex file's path.
''' </summary>
<Xunit.Collection("Serial port")>
Public Class ConsoleClockSdCardTests
    Implements IDisposable

    Private ReadOnly controller As Process
    Private ReadOnly form As RoborunPlus.Roborun
    Private WithEvents answerer As New Timer With {.Interval = 100}
    ''' <summary>
    ''' This path is typed into the next Open dialog. It is then cleared, so the dialog is filled
    ''' only once.
    ''' </summary>
    Private fileToOpen As String
    ''' <summary>
    ''' This counts message boxes other than the SD Card confirmations, so any nonzero value means
    ''' an error was shown.
    ''' </summary>
    Private messages As Integer

    Public Sub New()
        controller = DeviceConnectionTests.StartController()
        form = New RoborunPlus.Roborun
        ' CreateDirectory returns the folder whether or not it already existed.
        Dim trees As String = IO.Directory.CreateDirectory(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Trees")).FullName
        GetType(RoborunPlus.Roborun).GetField("_treesPath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(form, trees & IO.Path.DirectorySeparatorChar)
        answerer.Start()
        form.Show()
        Xunit.Assert.True(WaitFor(Function() form.btnUpdateScript.Enabled, 60), "controller not recognized")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.tabMain.SelectedIndex = 0
        form.Close()
        answerer.Stop()
        DeviceConnectionTests.StopController(controller)
    End Sub

    Private Sub answerer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles answerer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If TypeOf f Is RoborunPlus.OkForm OrElse TypeOf f Is RoborunPlus.YesNoForm Then
                ' Both the OK and the yes/no dialogs get No, which answers the "read
                ' configuration?" question.
                f.DialogResult = DialogResult.No
            ElseIf f.Text = "Open" AndAlso fileToOpen IsNot Nothing Then
                ' The only editable drop-down in the file dialog is the file name box.
                f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileToOpen
                f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
                fileToOpen = Nothing
            ElseIf f.GetType().Name = "MessageBoxForm" Then
                ' Delete and erase ask first; any other message (an error) is counted and closed.
                If f.Text <> "SD Card" Then messages += 1
                f.DialogResult = DialogResult.Yes
            End If
        Next
    End Sub

    <Xunit.Fact>
    Public Sub ConsoleSendsCommandsAndLogsTheReplies()
        Dim userLog As String = RoborunPlus.TreeDesigner.FileUtility.ConsoleLogPath
        Dim logFile As String = IO.Path.GetTempFileName()
        ' ConsoleLogPath is shared, so the console log is redirected to a temp file. The original
        ' path is restored before the file is read.
        RoborunPlus.TreeDesigner.FileUtility.ConsoleLogPath = logFile
        form.tabMain.SelectedTab = form.TabConsole
        form.TxData1.Text = " ?V "
        form.SendButton1.PerformClick()
        ' The leading and trailing spaces are not echoed: the log shows "?V" on one line and the
        ' reply on the next.
        Xunit.Assert.True(WaitFor(Function() form.LogViewer1.GetText().Contains("?V" & Environment.NewLine & "V="), 30), form.LogViewer1.GetText())

        form.ClrButton.PerformClick()
        Xunit.Assert.Equal("", form.LogViewer1.GetText())
        form.chkShowControlCharacters.Checked = True
        form.TxData10.Text = "?LK"
        form.SendButton10.PerformClick()
        ' With control characters shown, each carriage return is written as the literal text "\r".
        Xunit.Assert.True(WaitFor(Function() form.LogViewer1.GetText().Contains("?LK\r" & Environment.NewLine & "LK=0\r"), 30), form.LogViewer1.GetText())
        form.btnCopyLog.PerformClick()
        Xunit.Assert.Equal(form.LogViewer1.GetText(), Clipboard.GetText())
        RoborunPlus.TreeDesigner.FileUtility.ConsoleLogPath = userLog
        ' The log file keeps the real carriage return (vbCr), not the "\r" shown in the viewer.
        Xunit.Assert.Contains("?V" & vbCr & "V=", IO.File.ReadAllText(logFile))
        IO.File.Delete(logFile)
    End Sub

    <Xunit.Fact>
    Public Sub UpdateScriptSendsTheHexFileAfterTheLoaderCommand()
        Dim hex As String() = {":10000000000102030405060708090A0B0C0D0E0F78", ":0400180009080706C6", ":00000001FF"}
        fileToOpen = IO.Path.Combine(IO.Path.GetTempPath(), "update-script-test.hex")
        IO.File.WriteAllLines(fileToOpen, hex)
        form.tabMain.SelectedTab = form.TabConsole
        form.ClrButton.PerformClick()
        Dim file As String = fileToOpen
        ' Mono's file dialog falls back to the Desktop folder when its last folder is gone, and
        ' refuses to open anything while it stands in a folder that does not exist.
        IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
        form.btnUpdateScript.PerformClick()
        IO.File.Delete(file)
        ' The simulated controller reports the stored script on its standard output, which is
        ' awaited for up to 30 seconds.
        Dim stored = controller.StandardOutput.ReadLineAsync()
        Xunit.Assert.True(stored.Wait(30000), "download not ended")
        Xunit.Assert.Equal("Script stored: 28 bytes", stored.Result)
        Dim nl As String = Environment.NewLine
        ' The log must show the loader command, the "HLD" reply, and then each hex line followed
        ' by its own "+" line.
        Xunit.Assert.Contains("%sld 321654987" & nl & "HLD" & nl & String.Join(nl & "+" & nl, hex) & nl & "+" & nl, form.LogViewer1.GetText())
    End Sub

    <Xunit.Fact>
    Public Sub ClockIsReadAndSetToThePcTime()
        Xunit.Assert.True(WaitFor(Function() form.btnGetTime.Enabled AndAlso form.btnSetTime.Enabled, 30), "clock buttons off")
        form.tabMain.SelectedTab = form.TabConsole
        ' 86400 seconds is one day, so reading the clock back must give the day after the
        ' controller's zero time, as formatted in dayTwo.
        form.TxData1.Text = "%STIME 86400"
        form.SendButton1.PerformClick()
        form.btnGetTime.PerformClick()
        Dim dayTwo As String = New DateTime(2000, 1, 2).ToString("dd/MM/yyyy hh:mm")
        Xunit.Assert.True(WaitFor(Function() form.txtTime.Text.StartsWith(dayTwo), 30), form.txtTime.Text)

        form.btnSetTime.PerformClick()
        Xunit.Assert.Equal("TIME SET", form.txtTime.Text)
        form.btnGetTime.PerformClick()
        Xunit.Assert.True(WaitFor(Function() form.txtTime.Text <> "TIME SET", 30))
        ' The shown time uses a 12-hour clock with an AM/PM marker, so it is parsed with hh and
        ' tt.
        Dim shown As DateTime = DateTime.ParseExact(form.txtTime.Text, "dd/MM/yyyy hh:mm:ss tt", Nothing)
        ' The range from -1 to 3 seconds allows for the set, the get and the UI pumping.
        Xunit.Assert.InRange((DateTime.Now - shown).TotalSeconds, -1, 3)
    End Sub

    <Xunit.Fact>
    Public Sub SdCardFilesAreListedViewedSavedDeletedAndErased()
        ' The SD Card tab may not be present right after startup, so it is awaited.
        Xunit.Assert.True(WaitFor(Function() form.tabMain.TabPages.Contains(form.tpSdCard), 30), "no SD Card tab")
        Dim files As ListBox = form.fileViewer.Controls.OfType(Of ListBox)().First()
        form.tabMain.SelectedTab = form.tpSdCard
        Xunit.Assert.Equal(New String() {"LOG00001.TXT", "LOG00002.TXT"}, files.Items.Cast(Of String)().ToArray())

        files.SetSelected(0, True)
        Click("View")
        Dim log1 As String() = {"Time,AI1,AI2", "0,2500,2480", "1,2510,2475", ""}
        ' The split accepts both CRLF and LF. The trailing "" comes from the file's final line
        ' break.
        Xunit.Assert.Equal(log1, form.fileViewer.Controls.OfType(Of TextBox)().First().Text.Split({vbCrLf, vbLf}, StringSplitOptions.None))

        ' Save to PC: the viewer hands on the folder it asked for and the chosen files.
        Dim folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "sdcard-save-test")).FullName
        Dim request As New RoborunPlus.TreeDesigner.RequestEventArgs(Of List(Of String))(New List(Of String) From {folder, "LOG00001.TXT", "LOG00002.TXT"})
        ' Raising the event through its backing field skips the folder dialog. The list passes the
        ' folder first, then the file names.
        CType(GetType(RoborunPlus.TreeDesigner.SDCardFileViewer).GetField("FilesSaveRequestEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form.fileViewer), [Delegate]).DynamicInvoke(form.fileViewer, request)
        ' Joining log1, including its trailing "", gives the viewed text with its final line
        ' break.
        Xunit.Assert.Equal(String.Join(Environment.NewLine, log1), IO.File.ReadAllText(IO.Path.Combine(folder, "LOG00001.TXT")))
        Xunit.Assert.StartsWith("Time,Amps1,Amps2" & Environment.NewLine & "0,0,0", IO.File.ReadAllText(IO.Path.Combine(folder, "LOG00002.TXT")))
        IO.Directory.Delete(folder, True)

        files.ClearSelected()
        files.SetSelected(1, True)
        Click("Delete")
        Xunit.Assert.Equal(New String() {"LOG00001.TXT"}, files.Items.Cast(Of String)().ToArray())
        Click("Refresh")
        ' Refresh reads the list from the card again, which proves the delete reached the
        ' controller and not only the list box.
        Xunit.Assert.Equal(New String() {"LOG00001.TXT"}, files.Items.Cast(Of String)().ToArray())
        Click("Erase Card")
        Xunit.Assert.Empty(files.Items)
        Click("Refresh")
        Xunit.Assert.Empty(files.Items)
        ' Zero means only SD Card confirmations appeared during the whole sequence.
        Xunit.Assert.Equal(0, messages)
    End Sub

    Private Sub Click(ByVal button As String)
        ' Buttons are found by caption inside the viewer's button panel, so a renamed caption
        ' breaks the lookup.
        form.fileViewer.Controls.OfType(Of FlowLayoutPanel)().First().Controls.OfType(Of Button)().First(Function(b) b.Text = button).PerformClick()
    End Sub

    Private Function WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Double) As Boolean
        ' This is a local shorthand for the shared waiter, which pumps messages while it waits.
        Return DeviceConnectionTests.WaitFor(condition, seconds)
    End Function
End Class
