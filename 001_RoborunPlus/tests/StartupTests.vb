' The main form scans every serial port at load, so no test here may run beside another that has a
' (simulated) controller on a port.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The main window is created and loaded as the application starts it (the joystick driver
''' check, then Roborun), shows its four tabs with no controller attached, and the tab chosen
''' when it closes is the one shown at the next start (SaveSettings -> user.config -> LoadSettings).
''' </summary>
Public Class StartupTests

    <Xunit.Fact>
    Public Sub MainWindowLoadsAndRestoresTheTabSavedOnClose()
        Dim joystickCheck As New RoborunPlus.frmJoystickConfig
        joystickCheck.Dispose()

        Dim form As RoborunPlus.Roborun = StartMainForm()
        Xunit.Assert.Equal(New String() {"Configuration", "Run", "Console", "Scripting"},
                           form.tabMain.TabPages.Cast(Of System.Windows.Forms.TabPage)().Select(Function(t) t.Text).ToArray())
        Xunit.Assert.Equal("Disconnected", form.lblDeviceStatus.Text)
        form.tabMain.SelectedTab = form.tabMain.TabPages(2)
        form.Close()

        Global.RoborunPlus.My.MySettings.Default.Reload()
        Xunit.Assert.Equal(2, Global.RoborunPlus.My.MySettings.Default.StatupTabPage)
        form = StartMainForm()
        Try
            Xunit.Assert.Equal("Console", form.tabMain.SelectedTab.Text)
        Finally
            form.tabMain.SelectedIndex = 0
            form.Close()
        End Try
    End Sub

    Friend Shared Function StartMainForm() As RoborunPlus.Roborun
        Dim form As New RoborunPlus.Roborun
        ' Roborun_Load lists the tree files in <exe folder>/Trees; here the exe is the test host, so
        ' the form is pointed at the Trees folder beside this test instead.
        Dim trees As String = System.IO.Directory.CreateDirectory(System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "Trees")).FullName
        GetType(RoborunPlus.Roborun).GetField("_treesPath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(form, trees & System.IO.Path.DirectorySeparatorChar)
        form.Show()
        System.Windows.Forms.Application.DoEvents()
        Return form
    End Function
End Class
