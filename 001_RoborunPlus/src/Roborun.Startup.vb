' Sets up and tears down the main window and reacts to the connected controller. The constructor
' registers the compiler constant list before the designer builds the controls. Load fills the
' labels and the board list from the tree XML files, then restores the saved settings (offering a
' reset if that fails) and connects unless offline is checked. Closing saves the settings again
' and disconnects. Device events update the port labels and pass each incoming command down a
' chain of handlers. Plug and unplug events switch the status indicators and show or close the
' modal notice dialogs, which are rebuilt each time they are shown.
Imports Evrelio.MicroBasic.Compiler.Common
Imports System.Threading
Imports System.IO
Imports System.ComponentModel
Imports RoborunPlus.Helpers
Imports RoborunPlus.DeviceHelpers
Imports System.Text
Imports System.Data.Common
Imports System.Collections.Specialized

Imports RoborunPlus.TreeHelpers


Imports RoborunPlus.TreeDesigner
Imports LidorSystems.IntegralUI.Lists.TreeView

Partial Public Class Roborun
    Inherits System.Windows.Forms.Form
    Implements Controls.IRangeEditorSupport

    Friend WithEvents btnR2S3Stop As System.Windows.Forms.Button
    Friend WithEvents btnR2S3Minus As System.Windows.Forms.Button
    Friend WithEvents trkR2S3 As System.Windows.Forms.TrackBar

#Region "Accessors"
    ''' <summary>
    ''' Created with the form. SaveSettings and LoadSettings read and write its check boxes and
    ''' drop-downs directly, and Roborun_Load attaches this form to it before starting the joystick.
    ''' </summary>
    Private WithEvents joystickConfig As New frmJoystickConfig


#End Region

#Region "Members"

    ''' <summary>
    ''' These start out as real instances so the Hide methods can test Visible before any Show call.
    ''' Each Show call then replaces its field with a fresh form.
    ''' </summary>
    Dim dlgControllerNotRecognized As New OkForm
    Dim dlgLoadConfiguration As New YesNoForm
    Dim dlgSelectNode As New SelectNodeDialog
    Dim dlgControllerLost As New OkForm


    ''' <summary>
    ''' Closes any earlier notice first. OK gets the single-button dialog, and every other
    ''' MessageBoxButtons value falls through to the Yes/No dialog. Returns only when the modal
    ''' dialog is dismissed.
    ''' </summary>
    Private Function ShowControllerFound(ByVal message As String, ByVal buttons As System.Windows.Forms.MessageBoxButtons) As System.Windows.Forms.DialogResult
        HideControllerFound()
        If buttons = System.Windows.Forms.MessageBoxButtons.OK Then
            dlgControllerNotRecognized = New OkForm
            dlgControllerNotRecognized.Caption = message
            Return dlgControllerNotRecognized.ShowDialog(Me)
        End If

        dlgLoadConfiguration = New YesNoForm
        dlgLoadConfiguration.Caption = message
        Return dlgLoadConfiguration.ShowDialog(Me)
    End Function

    ''' <summary>
    ''' Only dialogs that are currently visible are closed. DoEvents lets the close be processed
    ''' before the caller goes on, for example before DeviceUnPlugged continues.
    ''' </summary>
    Private Sub HideControllerFound()
        If dlgControllerNotRecognized.Visible Then
            dlgControllerNotRecognized.Visible = False
            dlgControllerNotRecognized.Close()
            System.Windows.Forms.Application.DoEvents()
        End If

        If dlgLoadConfiguration.Visible Then
            dlgLoadConfiguration.Visible = False
            dlgLoadConfiguration.Close()
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as ShowControllerFound, but with one OK dialog. HideControllerLost in
    ''' DevicePlugged can close it while it is still waiting.
    ''' </summary>
    Private Function ShowControllerLost(ByVal message As String) As System.Windows.Forms.DialogResult
        HideControllerLost()
        dlgControllerLost = New OkForm
        dlgControllerLost.Caption = message
        Return dlgControllerLost.ShowDialog(Me)
    End Function

    Private Sub HideControllerLost()
        If dlgControllerLost.Visible Then
            dlgControllerLost.Visible = False
            dlgControllerLost.Close()
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Computed on first read and cached. In VB an uninitialised string also equals "" here. The
    ''' trailing backslash lets callers append a file name directly, so an executable in C:\App
    ''' gives C:\App\Trees\.
    ''' </summary>
    Public ReadOnly Property TreesPath() As String
        Get
            If _treesPath = "" Then
                Dim appFile As New System.IO.FileInfo(System.Windows.Forms.Application.ExecutablePath)
                _treesPath = System.IO.Path.Combine(appFile.DirectoryName, "Trees\")
            End If
            Return _treesPath
        End Get
    End Property

#End Region


#Region "Methods"

    ''' <summary>
    ''' Picks a tree file from the most specific folder to the least. For treeName "X" and
    ''' firmwareID "AB12 ", it tries Trees\AB12\X.xml, then Trees\AB1\X.xml, then returns
    ''' Trees\X.xml without checking that it exists. firmwareID must not be Nothing, because Trim is
    ''' called on it.
    ''' </summary>
    Private Function GetTreeFile(ByVal treeName As String, ByVal firmwareID As String) As String
        Dim fileName As String = treeName & ".xml"
        firmwareID = firmwareID.Trim()

        If firmwareID <> "" Then
            Dim filePath As String = Path.Combine(TreesPath, firmwareID) & "\" & fileName
            If File.Exists(filePath) Then
                Return filePath
            End If

            ' Dropping the last character of a one-character ID would leave an empty folder name,
            ' so that case goes straight to the root file.
            If firmwareID.Length > 1 Then
                filePath = Path.Combine(TreesPath, firmwareID.Substring(0, firmwareID.Length - 1)) & "\" & fileName
                If File.Exists(filePath) Then
                    Return filePath
                End If
            End If
        End If

        Return TreesPath & fileName
    End Function

    ''' <summary>
    ''' Encodes the dictionary as key=value pairs, with DbConnectionStringBuilder doing the quoting
    ''' of separators. Nothing in gives Nothing out, and an empty dictionary gives an empty string.
    ''' </summary>
    Private Function Serialize(ByVal dict As StringDictionary) As String
        If dict Is Nothing Then
            Return Nothing
        End If

        Dim builder As New DbConnectionStringBuilder()
        For Each key As String In dict.Keys
            builder(key) = dict(key)
        Next
        Return builder.ConnectionString
    End Function

    ''' <summary>
    ''' The reverse of Serialize. Nothing gives an empty dictionary rather than Nothing, so
    ''' TreeAliases is always set after loading. A malformed string throws, which sends Roborun_Load
    ''' into its reset prompt. Keys come back lowercased, because StringDictionary stores them that
    ''' way.
    ''' </summary>
    Private Function Deserialize(ByVal data As String) As StringDictionary
        Dim builder As DbConnectionStringBuilder
        Dim dict As New StringDictionary()
        If data Is Nothing Then
            Return dict
        End If

        builder = New DbConnectionStringBuilder()
        builder.ConnectionString = data
        For Each key As String In builder.Keys
            dict(key) = Convert.ToString(builder(key))
        Next
        Return dict
    End Function

    ''' <summary>
    ''' Called from FormClosed. It copies the live control state into My.Settings and persists it
    ''' with one Save at the end.
    ''' </summary>
    Private Sub SaveSettings()
        My.Settings.StatupTabPage = tabMain.SelectedIndex
        My.Settings.ControllerAutoConfigure = chkControllerAutoConfigure.Checked

        ' Chart channels 0 to 7 map one-to-one onto fixed settings properties, so a ninth channel
        ' would need a new setting here and in LoadSettings.
        My.Settings.Channel0Item = chartFeeder.GetChannelCapture(0)
        My.Settings.Channel1Item = chartFeeder.GetChannelCapture(1)
        My.Settings.Channel2Item = chartFeeder.GetChannelCapture(2)
        My.Settings.Channel3Item = chartFeeder.GetChannelCapture(3)
        My.Settings.Channel4Item = chartFeeder.GetChannelCapture(4)
        My.Settings.Channel5Item = chartFeeder.GetChannelCapture(5)
        My.Settings.Channel6Item = chartFeeder.GetChannelCapture(6)
        My.Settings.Channel7Item = chartFeeder.GetChannelCapture(7)

        My.Settings.Channel0Color = chartFeeder.GetChannelColor(0)
        My.Settings.Channel1Color = chartFeeder.GetChannelColor(1)
        My.Settings.Channel2Color = chartFeeder.GetChannelColor(2)
        My.Settings.Channel3Color = chartFeeder.GetChannelColor(3)
        My.Settings.Channel4Color = chartFeeder.GetChannelColor(4)
        My.Settings.Channel5Color = chartFeeder.GetChannelColor(5)
        My.Settings.Channel6Color = chartFeeder.GetChannelColor(6)
        My.Settings.Channel7Color = chartFeeder.GetChannelColor(7)

        My.Settings.JoystickEnabled = chkEnableJoystick.Checked
        My.Settings.JoystickInvertX = joystickConfig.chkInvertX.Checked
        My.Settings.JoystickInvertY = joystickConfig.chkInvertY.Checked
        My.Settings.JoystickInvertRudder = joystickConfig.chkInvertRudder.Checked
        My.Settings.JoystickInvertThrottle = joystickConfig.chkInvertThrottle.Checked
        My.Settings.JoystickButtonToOutC = joystickConfig.chkButtonToOutC.Checked
        My.Settings.JoystickSlider1 = joystickConfig.ddlJoystickSlider1.SelectedIndex
        My.Settings.JoystickSlider2 = joystickConfig.ddlJoystickSlider2.SelectedIndex

        My.Settings.IsMotorMute = chkR2S1Mute.Checked

        ' An empty string stands for "no key". LoadSettings maps it back to Nothing because it is
        ' not numeric.
        If lockKey.HasValue Then
            My.Settings.DeviceUnlockKey = lockKey.Value.ToString()
        Else
            My.Settings.DeviceUnlockKey = ""
        End If

        ' The aliases are read fresh from the tree before encoding, so the field and the saved
        ' string stay in step.
        TreeAliases = GetAliasesTree(True)
        My.Settings.TreeAliasesString = Serialize(TreeAliases)

        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Roborun_Load removes two tab pages before calling this, so TabCount is the reduced count. A
    ''' saved index that no longer fits falls back to the first tab.
    ''' </summary>
    Private Sub LoadSettings()
        If My.Settings.StatupTabPage < tabMain.TabCount Then
            tabMain.SelectedIndex = My.Settings.StatupTabPage
        Else
            tabMain.SelectedIndex = 0
        End If

        ' Always starts unchecked, even though SaveSettings stores the checkbox state.
        chkControllerAutoConfigure.Checked = False

        chartFeeder.SetChannelCapture(0, My.Settings.Channel0Item)
        chartFeeder.SetChannelCapture(1, My.Settings.Channel1Item)
        chartFeeder.SetChannelCapture(2, My.Settings.Channel2Item)
        chartFeeder.SetChannelCapture(3, My.Settings.Channel3Item)
        chartFeeder.SetChannelCapture(4, My.Settings.Channel4Item)
        chartFeeder.SetChannelCapture(5, My.Settings.Channel5Item)
        chartFeeder.SetChannelCapture(6, My.Settings.Channel6Item)
        chartFeeder.SetChannelCapture(7, My.Settings.Channel7Item)

        chartFeeder.SetChannelColor(0, My.Settings.Channel0Color)
        chartFeeder.SetChannelColor(1, My.Settings.Channel1Color)
        chartFeeder.SetChannelColor(2, My.Settings.Channel2Color)
        chartFeeder.SetChannelColor(3, My.Settings.Channel3Color)
        chartFeeder.SetChannelColor(4, My.Settings.Channel4Color)
        chartFeeder.SetChannelColor(5, My.Settings.Channel5Color)
        chartFeeder.SetChannelColor(6, My.Settings.Channel6Color)
        chartFeeder.SetChannelColor(7, My.Settings.Channel7Color)

        chkEnableJoystick.Checked = My.Settings.JoystickEnabled
        joystickConfig.chkInvertX.Checked = My.Settings.JoystickInvertX
        joystickConfig.chkInvertY.Checked = My.Settings.JoystickInvertY
        joystickConfig.chkInvertRudder.Checked = My.Settings.JoystickInvertRudder
        joystickConfig.chkInvertThrottle.Checked = My.Settings.JoystickInvertThrottle
        joystickConfig.chkButtonToOutC.Checked = My.Settings.JoystickButtonToOutC
        ' A saved index outside the drop-down's item range makes the SelectedIndex setter throw,
        ' which leads to the reset prompt.
        joystickConfig.ddlJoystickSlider1.SelectedIndex = My.Settings.JoystickSlider1
        joystickConfig.ddlJoystickSlider2.SelectedIndex = My.Settings.JoystickSlider2

        chkR2S1Mute.Checked = My.Settings.IsMotorMute

        If IsNumeric(My.Settings.DeviceUnlockKey.Trim()) Then
            ' Val gives a Double and CInt rounds it. A numeric string outside the Integer range
            ' throws here, which takes Roborun_Load into its reset prompt.
            lockKey = CInt(Val(My.Settings.DeviceUnlockKey.Trim()))
        Else
            ' Assigning Nothing to the nullable key clears it, so an empty or non-numeric saved
            ' value means there is no key.
            lockKey = Nothing
        End If

        TreeAliases = Deserialize(My.Settings.TreeAliasesString)
    End Sub

    ''' <summary>
    ''' Null characters are stripped once, so both the on-screen viewer and the console log file
    ''' receive the same cleaned text.
    ''' </summary>
    Private Sub UpdateLog(ByVal text As String)
        text = text.Replace(vbNullChar, "")
        LogViewer1.Append(text)
        TreeDesigner.FileUtility.AppendConsoleLog(text)
    End Sub

    ''' <summary>
    ''' InitConstantList runs before InitializeComponent, so the compiler constant list is
    ''' registered before any designer control is created.
    ''' </summary>
    Public Sub New()
        InitConstantList()

        InitializeComponent()

        Me.DoubleBuffered = True

        chartFeeder.IsRecording = False

        ' The port drop-down starts with only the "Auto" entry selected.
        ddlComPort.Items.Clear()
        ddlComPort.Items.Add("Auto")
        ddlComPort.SelectedIndex = 0

        ' Only on one particular machine name: if an emulator executable sits next to the
        ' application, it is started, and the short sleep gives the process time to come up.
        If My.Computer.Name.ToUpper() = "DEVPC01" Then
            Dim emulatorPath As String = Path.Combine(Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath), "DeviceEmulator.exe")
            If File.Exists(emulatorPath) Then
                emulatorProcess = Process.Start(emulatorPath)
                System.Windows.Forms.Application.DoEvents()
                Thread.Sleep(200)
                Dim frm As New System.Windows.Forms.Form
            End If
        End If

        ' The node dialog shares the form's device object, which must already exist when the
        ' constructor runs.
        dlgSelectNode.Device = device
    End Sub

    ''' <summary>
    ''' Builds one constant list, makes it the active list and registers it. It then maps every
    ''' member name of the three enums to its value, for config, commands and values respectively.
    ''' </summary>
    Private Sub InitConstantList()
        '
        ' Compiler constants
        '
        Dim lst As New CompilerConstantsList("v1.2")

        CompilerHelper.ActiveConstantsList = lst
        CompilerHelper.ConstantsLists.Add(lst)

        For Each name As String In [Enum].GetNames(GetType(CompilerConstantGetSetConfig))
            lst.ConfigList.Add(name, [Enum].Parse(GetType(CompilerConstantGetSetConfig), name))
        Next
        For Each name As String In [Enum].GetNames(GetType(CompilerConstantSetCommand))
            lst.CommandsList.Add(name, [Enum].Parse(GetType(CompilerConstantSetCommand), name))
        Next
        For Each name As String In [Enum].GetNames(GetType(CompilerConstantGetValue))
            lst.ValuesList.Add(name, [Enum].Parse(GetType(CompilerConstantGetValue), name))
        Next
    End Sub

    ''' <summary>
    ''' The build number of the version is used as a day count from the fixed base date, giving the
    ''' date shown in the revision label. lblRevision's design text must hold placeholders {0} to
    ''' {2}.
    ''' </summary>
    Private Sub Roborun_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim baseDate As New Date(2000, 1, 1)
        Dim compileDate As Date = baseDate.AddDays(My.Application.Info.Version.Build)

        lblApplicationTitle.Text = My.Application.Info.Title
        lblRevision.Text = String.Format(lblRevision.Text, My.Application.Info.Version.Major, _
                                My.Application.Info.Version.Minor, compileDate.ToString("M/d/yy"))


        ' Loading logo
        Try
            Dim f As New System.IO.FileInfo(System.Windows.Forms.Application.ExecutablePath)
            ' A missing or unreadable logo is ignored and the picture box is left empty.
            LogoBox.Image = Image.FromFile(f.DirectoryName & "\roborunlogo.gif")
        Catch ex As Exception
        End Try

        ' Loading chart
        Me.chartFeeder.SetChart(Me.chartDevice)

        ' The form is attached before StartJoystick, so the joystick window has its owner when
        ' input starts.
        joystickConfig.RoborunForm = Me

        joystickConfig.StartJoystick()

        ' These pages are removed before LoadSettings checks the saved tab index.
        tabMain.TabPages.Remove(Me.TabTuning)
        tabMain.TabPages.Remove(Me.tpSdCard)
        Me.lblPortsList.Text = ""
        Me.lblPortStatus.Text = ""
        Me.lblFID.Text = ""
        Me.lblDeviceStatus.Text = "Disconnected"
        Me.lblDeviceStatus.Image = My.Resources.LedResources.Black

        ' Loading available power boards
        Dim files() As String = Directory.GetFiles(TreesPath, "*.xml")
        ' The list holds the unknown-board entry plus every XML tree name not starting with "RCB"
        ' (case-insensitive). Directory.GetFiles above throws if the Trees folder is missing, and
        ' that happens outside the settings Try.
        ddlPowerBoard.Items.Clear()
        ddlPowerBoard.Sorted = True
        ddlPowerBoard.Items.Add(DeviceHelper.UnknownBoard)
        For Each file As String In files
            Dim s As String = Path.GetFileNameWithoutExtension(file)
            If Not (s.ToUpper.StartsWith("RCB")) Then
                ddlPowerBoard.Items.Add(s)
            End If
        Next

        ' The board can only be picked by hand when working offline.
        ddlPowerBoard.Enabled = chkWorkOffline.Checked

        ' Make sure that the selected board get sets correctly
        Me.SetBoard(DeviceHelper.UnknownBoard, DeviceHelper.UnknownBoard, "", False)

        ' Any failure while loading offers a reset. OK restores the defaults, saves them and loads
        ' again, and that second attempt is not caught. Cancel ends the application at once.
        Try
            LoadSettings()

        Catch ex As Exception
            If MsgBoxResult.Ok = MsgBox("Unable to load configuration." + Constants.vbCrLf + "This will reset the setting.", MsgBoxStyle.OkCancel) Then
                My.Settings.Reset()
                My.Settings.Save()
                LoadSettings()
            Else
                End
            End If
        End Try

        ' Each send button carries its paired text box in Tag.
        SendButton1.Tag = TxData1
        SendButton2.Tag = TxData2
        SendButton3.Tag = TxData3
        SendButton4.Tag = TxData4
        SendButton5.Tag = TxData5
        SendButton6.Tag = TxData6
        SendButton7.Tag = TxData7
        SendButton8.Tag = TxData8
        SendButton9.Tag = TxData9
        SendButton10.Tag = TxData10


        ' Connecting is skipped when offline is checked, but the chart feeder is still updated.
        If Not chkWorkOffline.Checked Then
            device.Connect()
        End If
        UpdateChartFeeder()

    End Sub


    ''' <summary>
    ''' isFormClosed is set first. DeviceUnPlugged checks it and returns before resetting controls
    ''' or showing the lost notice.
    ''' </summary>
    Private Sub Roborun_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.isFormClosed = True
        Me.SaveSettings()
        device.Disconnect()

        Try
            ' The empty Catch absorbs the failure when no emulator was started or it has already
            ' exited.
            emulatorProcess.Kill()
        Catch
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Port names of four characters or fewer are keyed with a "_" prefix, so they sort apart from
    ''' longer names. The label lists the original names in key order. A name that occurs twice
    ''' would make Add throw.
    ''' </summary>
    Private Sub device_DeviceCheckStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles device.DeviceCheckStart
        Dim portFilteredNames As New SortedList(Of String, String)
        For Each f As String In DeviceHelper.SerialPortNames
            If f.Length > 4 Then
                portFilteredNames.Add(f, f)
            Else
                portFilteredNames.Add("_" & f, f)
            End If
        Next

        Dim sb As New StringBuilder
        sb.Append("Found:")
        For Each key As String In portFilteredNames.Keys
            sb.Append(" ")
            sb.Append(portFilteredNames.Item(key))
        Next

        Dim s As String = sb.ToString

        ' With no ports at all, the "Found:" text is replaced by a plain message.
        If portFilteredNames.Count = 0 Then
            s = "No COM Port Found"
        End If

        Me.lblPortsList.Text = s
    End Sub

    ''' <summary>
    ''' The "G" format prints the enum member's name, for example "COM3 is " followed by that name.
    ''' </summary>
    Private Sub device_DeviceComChecked(ByVal sender As Object, ByVal e As RoborunPlus.DeviceHelpers.DeviceComCheckedEventArgs) Handles device.DeviceComChecked
        Me.lblPortStatus.Text = e.PortName & " is " & e.PortStatus.ToString("G")
    End Sub

    Private Sub device_DeviceDataRead(ByVal sender As Object, ByVal e As DeviceHelpers.DeviceDataReceivedEventArgs) Handles device.DeviceDataRead
        UpdateLog(e.Data)
 
    End Sub

    ''' <summary>
    ''' Handlers are tried in a fixed order and the first to return True stops the chain. Only a
    ''' command matched by the run tab updates lastRunDataReceived, and a command no handler matches
    ''' is dropped.
    ''' </summary>
    Private Sub device_DeviceCommand(ByVal sender As Object, ByVal e As DeviceCommandEventArgs) Handles device.DeviceCommand
        If HandleRunTabCommands(e) Then
            lastRunDataReceived = Date.Now
            Exit Sub
        End If

        If HandleScriptTabCommands(e) Then
            Exit Sub
        End If

        If HandleLeftTreeCommands(e) Then
            Exit Sub
        End If

        If HandleRightTreeCommands(e) Then
            Exit Sub
        End If


        If HandleConstantsCommands(e) Then
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Clears the lost notice, then sends "# C" before enabling the check timer. "!go" is sent only
    ''' when the Run tab is showing.
    ''' </summary>
    Private Sub device_DevicePlugged(ByVal sender As Object, ByVal e As DeviceEventArgs) Handles device.DevicePlugged
        logoNumClicks = 0
        HideControllerLost()
        lblDeviceStatus.Text = "Connected"
        lblDeviceStatus.Image = My.Resources.LedResources.Green

        device.SendCommand("# C")
        Me.timerCheckController.Enabled = True

        Me.btnEmergencyStop.ImageKey = "Ready"
        Me.btnEmergencyStop.Enabled = True

        Me.lblFID.Text = ""

        If Not Me.tabMain.SelectedTab Is Me.TabRun Then
            Return
        End If

        device.SendCommand("!go")

    End Sub

    ''' <summary>
    ''' The timer, the found dialog and the stop button are reset even while the form is closing.
    ''' Everything after the isFormClosed check touches controls and runs only while the form is
    ''' open.
    ''' </summary>
    Private Sub device_DeviceUnPlugged(ByVal sender As Object, ByVal e As DeviceEventArgs) Handles device.DeviceUnPlugged
        logoNumClicks = 0
        Me.timerCheckController.Enabled = False
        Me.HideControllerFound()
        Me.lblFID.Text = ""
        Me.btnEmergencyStop.ImageKey = "Ready"
        Me.btnEmergencyStop.Enabled = False


        If isFormClosed Then
            Exit Sub
        End If

        For Each item As TreeDesigner.UserControls.LabeledTextBox In Me.lstAnalogInputs.Items
            item.TextBox.BackColor = SystemColors.Control
        Next

        For Each item As TreeDesigner.UserControls.LabeledTextBox In Me.lstPulseInputs.Items
            item.TextBox.BackColor = SystemColors.Control
        Next

        lblDeviceStatus.Text = "Disconnected"
        lblDeviceStatus.Image = My.Resources.LedResources.Black
        lblPortStatus.Text = ""
        SetBoard(DeviceHelper.UnknownBoard, DeviceHelper.UnknownBoard, "", False)

        ' The beep and the modal lost notice are skipped during a firmware update. Otherwise the
        ' notice blocks this handler until it is dismissed or closed by DevicePlugged.
        If Not isUpdatingFirmware Then
            Beep()
            ShowControllerLost("Controller has been lost.")
        End If

    End Sub

End Class
