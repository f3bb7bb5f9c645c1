' Identifies the connected controller's control and power boards, rebuilds the form around them,
' and interprets replies coming back from the device. A TRN reply stores its text in
' timerRevision.Tag and sends ?FID. Then either the FID reply or a timerRevision tick takes that
' text under objRevisionLock and passes it to the two-argument SetBoard. SetBoard splits the text
' into control and power names and calls the four-argument SetBoard. That overload finds the tree
' files, reports recognition problems and loads both board configurations under lkLoadAliases,
' with the control board before the power board. Tab changes stop or restart the device's data
' stream, and helpers drive background workers through frmProgress and read or set the device lock
' key.
Imports System.IO
Imports RoborunPlus.TreeDesigner
Imports RoborunPlus.TreeHelpers
Imports RoborunPlus.DeviceHelpers
Imports RoborunPlus.DeviceHelpers.DeviceHelper
Imports RoborunPlus.TreeHelpers.TreeHelper
Imports RoborunPlus.TreeDesigner.TreeSaver
Imports System.threading
Imports System.Drawing.Printing
Imports LidorSystems.IntegralUI
Imports LidorSystems.IntegralUI.Lists
Imports LidorSystems.IntegralUI.Containers
Imports LidorSystems.IntegralUI.TextBoxes
Imports LidorSystems.IntegralUI.ProgressBars
Imports System.Drawing.Drawing2D
Imports RoborunPlus.TreeDesigner.UserControls
Imports Evrelio.MicroBasic.Compiler.Common
Imports RoborunPlus.TreeHelpers.Controls
Imports System.ComponentModel


Partial Public Class Roborun
    Inherits System.Windows.Forms.Form
    Implements IRangeEditorSupport

    ''' <summary>
    ''' Loads configuration for the control board
    ''' </summary>
    ''' <param name="treeFile">Name of tree file responsible for displaying control board configuration</param>
    Private Sub LoadControlBoardConfig(ByVal treeFile As String, ByVal issueCommands As Boolean)
        ' Everything board-specific is cleared first, and controlBoardConfig becomes a fresh
        ' TreeConfig. This way an unknown board, which exits early, leaves the buttons disabled
        ' and no captions from the previous board.
        lstStatus.ClearCaptions()
        lstFault.ClearCaptions()
        btnUpdateControllerLogic.Enabled = False
        btnUpdateFirmwareUSB.Enabled = False
        btnGetTime.Enabled = False
        btnSetTime.Enabled = False
        btnViewPinout.Enabled = False
        controlBoardConfig = New TreeConfig

        If ControlBoardType = DeviceHelper.UnknownBoard Then
            ' An unknown board loads the tree from an empty stream so the control tree shows
            ' nothing. leftTreeListener is not replaced on this path.
            Dim ms As New MemoryStream(System.Text.UTF8Encoding.UTF8.GetBytes(""))
            LoadTree(treeControlBoard, ms)
            Exit Sub
        End If

        ' A new listener is created for each loaded tree so that HandleLeftTreeCommands routes
        ' replies to the tree now on screen. LoadTree leaves the parsed TreeConfig in the tree's
        ' Tag, which is read back two lines later.
        leftTreeListener = New TreeCommandListener
        LoadTree(treeControlBoard, treeFile)
        SetupTree(treeControlBoard, leftTreeListener)
        controlBoardConfig = treeControlBoard.Tag


        ' Uses non-short-circuit And, so every operand is evaluated. The button is enabled only
        ' when a port exists, the form is online and the board configuration allows logic updates.
        btnUpdateControllerLogic.Enabled = Not (device.CurrentPort Is Nothing) And Not chkWorkOffline.Checked _
            And controlBoardConfig.ControlBoardConfig.UpdateLogicEnabled

        btnUpdateFirmwareUSB.Enabled = Not (device.CurrentPort Is Nothing) And Not chkWorkOffline.Checked _
            And controlBoardConfig.ControlBoardConfig.UpdateThroughUSB

        ' The four input lists are hidden while their item counts are reset from the board
        ' configuration, and shown again only after all four are set.
        lstAnalogInputs.Visible = False
        lstPulseInputs.Visible = False
        lstDigitalInputs.Visible = False
        lstDigitalOutputs.Visible = False
        lstAnalogInputs.ItemsCount = controlBoardConfig.ControlBoardConfig.AnalogInputs
        lstPulseInputs.ItemsCount = controlBoardConfig.ControlBoardConfig.PulseInputs
        lstDigitalInputs.NumLeds = controlBoardConfig.ControlBoardConfig.DigitalInputs
        lstDigitalOutputs.ItemsCount = controlBoardConfig.ControlBoardConfig.DigitalOutputs
        lstAnalogInputs.Visible = True
        lstPulseInputs.Visible = True
        lstDigitalInputs.Visible = True
        lstDigitalOutputs.Visible = True

        ' Status captions come from the PowerBoardConfig section of the control tree's
        ' configuration. The clock buttons follow the board's RealTimeClock flag, and the pinout
        ' button is enabled only when the tree supplied a pinout.
        lstStatus.SetCaptions(controlBoardConfig.PowerBoardConfig.StatusFlagCaptions)
        btnGetTime.Enabled = controlBoardConfig.ControlBoardConfig.RealTimeClock
        btnSetTime.Enabled = controlBoardConfig.ControlBoardConfig.RealTimeClock
        btnViewPinout.Enabled = controlBoardConfig.PinoutForm.IsPinoutSet
    End Sub

    ''' <summary>
    ''' Loads configuration for power board
    ''' </summary>
    ''' <param name="treeFile">Name of tree file responsible for displaying power board configuration</param>
    Private Sub LoadPowerBoardConfig(ByVal treeFile As String, ByVal issueCommands As Boolean)
        ' The button is disabled first, and the SD card tab is assumed absent until a known,
        ' online board with SD support says otherwise.
        btnUpdatePowerLogic.Enabled = False
        powerBoardConfig = New TreeConfig
        Dim sdCardTabEnabled As Boolean = False
        If PowerBoardType = DeviceHelper.UnknownBoard Then
            ' With no power tree, the logic button depends only on a port being open and the form
            ' being online. The sliders are disabled with a fixed -1000 to 1000 range, and the
            ' tree is cleared through an empty stream.
            btnUpdatePowerLogic.Enabled = Not (device.CurrentPort Is Nothing) And Not chkWorkOffline.Checked
            EnableSlider1(False, -1000, 1000)
            EnableSlider2(False, -1000, 1000)
            EnableSlider3(False, -1000, 1000)
            sdCardTabEnabled = False
            Dim ms As New MemoryStream(System.Text.UTF8Encoding.UTF8.GetBytes(""))
            LoadTree(treePowerBoard, ms)
        Else
            ' A new listener is created per load so that HandleRightTreeCommands reaches the newly
            ' loaded power tree.
            rightTreeListener = New TreeCommandListener
            LoadTree(treePowerBoard, treeFile)
            SetupTree(treePowerBoard, rightTreeListener)

            ' If LoadTree left no configuration in Tag, powerBoardConfig stays the fresh
            ' TreeConfig created above.
            If Not treePowerBoard.Tag Is Nothing Then _
                    powerBoardConfig = treePowerBoard.Tag

            btnUpdatePowerLogic.Enabled = Not (device.CurrentPort Is Nothing) And Not chkWorkOffline.Checked _
                And powerBoardConfig.PowerBoardConfig.UpdatePowerLogicEnabled

            EnableSlider1(powerBoardConfig.PowerBoardConfig.Slider1.Enabled, powerBoardConfig.PowerBoardConfig.Slider1.Minimum, powerBoardConfig.PowerBoardConfig.Slider1.Maximum)
            EnableSlider2(powerBoardConfig.PowerBoardConfig.Slider2.Enabled, powerBoardConfig.PowerBoardConfig.Slider2.Minimum, powerBoardConfig.PowerBoardConfig.Slider2.Maximum)
            EnableSlider3(powerBoardConfig.PowerBoardConfig.Slider3.Enabled, powerBoardConfig.PowerBoardConfig.Slider3.Minimum, powerBoardConfig.PowerBoardConfig.Slider3.Maximum)

            ' Counts the enabled sliders to cap how many boxes can be checked in the control tree.
            ' For example, sliders 1 and 3 enabled gives count 2. This relies on the control tree
            ' already being loaded, which SetBoard guarantees by loading the control board first.
            Dim count As Integer = 0
            If powerBoardConfig.PowerBoardConfig.Slider1.Enabled Then count += 1
            If powerBoardConfig.PowerBoardConfig.Slider2.Enabled Then count += 1
            If powerBoardConfig.PowerBoardConfig.Slider3.Enabled Then count += 1
            UpdateLeftTreeCheckBoxes(count)

            lstFault.SetCaptions(powerBoardConfig.PowerBoardConfig.FaultFlagCaptions)
            sdCardTabEnabled = Not chkWorkOffline.Checked And powerBoardConfig.PowerBoardConfig.SDCardSupport


        End If

        ' The Contains checks keep the SD card tab from being added twice or removed when it is
        ' already absent.
        If sdCardTabEnabled Then
            If Not tabMain.TabPages.Contains(tpSdCard) Then
                tabMain.TabPages.Add(tpSdCard)
            End If
        Else
            If tabMain.TabPages.Contains(tpSdCard) Then
                tabMain.TabPages.Remove(tpSdCard)
            End If
        End If

        ' ResetSliders runs on both the unknown and known paths, after the slider ranges have been
        ' applied.
        ResetSliders()

    End Sub

    ''' <summary>
    ''' Sets selected control and power boards
    ''' </summary>
    ''' <param name="ControlBoard">Name of control board model</param>
    ''' <param name="PowerBoard">Name of power board model</param>
    Private Sub SetBoard(ByVal controlBoard As String, ByVal powerBoard As String, ByVal firmwareID As String, ByVal issueCommands As Boolean)

        Dim controlTreeFile As String
        Dim powerTreeFile As String
        Dim controlTreeFound As Boolean
        Dim powerTreeFound As Boolean

        ' This is the prompt shown when a controller is found and neither auto-configure on the
        ' Config tab nor a missing tree applies.
        Dim mes As String = "Controller found." + ControlChars.CrLf + "Do you want to read controller configuration?"

        isScriptUpdate = False

        ' The power tree is parsed into a throwaway TreeView first, because its configuration may
        ' name the control board model. When it does, that name replaces the control board
        ' reported by the device, so the control tree file is looked up for that model instead.
        ' The local powerBoardConfig shadows the field of the same name, so this probe does not
        ' touch the form's state.
        powerTreeFile = GetTreeFile(powerBoard, firmwareID)
        powerTreeFound = File.Exists(powerTreeFile)

        Dim powerBoardTreeView As LidorSystems.IntegralUI.Lists.TreeView
        Dim powerBoardConfig As TreeConfig
        If (powerTreeFound) Then
            powerBoardTreeView = New LidorSystems.IntegralUI.Lists.TreeView()
            RoborunPlus.TreeHelpers.TreeHelper.LoadTree(powerBoardTreeView, powerTreeFile)
            powerBoardConfig = New TreeConfig()
            If (Not powerBoardTreeView.Tag Is Nothing) Then
                powerBoardConfig = CType(powerBoardTreeView.Tag, RoborunPlus.TreeHelpers.TreeConfig)
                If Not String.IsNullOrEmpty(powerBoardConfig.PowerBoardConfig.ControlBoardModel) Then
                    controlBoard = powerBoardConfig.PowerBoardConfig.ControlBoardModel
                End If
            End If
        End If

        Dim searchByName As Boolean = (controlBoard = Me.ControlBoardType)
        Dim searchByPower As Boolean = (powerBoard = Me.PowerBoardType)

        controlTreeFile = GetTreeFile(controlBoard, firmwareID)
        controlTreeFound = File.Exists(controlTreeFile)

        ' Check if this is the "Undefined" board. "Undefined board is a placeholder if the VX.abcd format is not recognized
        Dim controlBoardUndefined As Boolean = (controlBoard.ToUpper = "UNDEFINED")
        Dim powerBoardUndefined As Boolean = (powerBoard.ToUpper = "UNDEFINED")
        ' Status, fault and digital indicator values are zeroed so readings from the previous
        ' board are not shown against the new one.
        lstStatus.Value = 0
        lstFault.Value = 0
        lstDigitalInputs.Value = 0
        lstDigitalOutputs.Value = 0
        ' Problems are reported only online, for a known board name, and only when the control
        ' board differs from the one seen last. Repeated TRN replies for the same board therefore
        ' do not show the message again. For example, both names undefined gives one combined
        ' line. An undefined control board with a missing power tree file gives two lines.
        If Not chkWorkOffline.Checked AndAlso
                controlBoard <> DeviceHelper.UnknownBoard AndAlso
             controlBoard <> lastControlBoard Then
            Dim errorText As String = ""
            If controlBoardUndefined AndAlso powerBoardUndefined Then
                errorText = "Control and Power Units not recognized"
            Else
                If controlBoardUndefined Then
                    errorText &= "Control unit not recognized" + ControlChars.NewLine
                ElseIf Not controlTreeFound Then
                    errorText &= "Control unit configuration menu file is missing" + ControlChars.NewLine
                End If
                If powerBoardUndefined Then
                    errorText &= "Power unit not recognized" + ControlChars.NewLine
                ElseIf Not powerTreeFound Then
                    errorText &= "Power unit configuration menu file is missing" + ControlChars.NewLine
                End If
            End If
            If errorText <> "" Then
                ShowControllerFound(errorText, MessageBoxButtons.OK)
            End If
        End If

        ' The board types and both configurations are replaced inside lkLoadAliases, so alias
        ' loading never sees a half-switched board. A type becomes the reported name only when its
        ' tree file exists; otherwise it becomes UnknownBoard, and for the control board the
        ' digital I/O timer also stops.
        SyncLock lkLoadAliases
            TreeAliases = GetAliasesTree(True)
            If controlTreeFound Then
                controlBoardType = controlBoard
            Else
                controlBoardType = DeviceHelper.UnknownBoard
                timerDInOut.Enabled = False
            End If
            If powerTreeFound Then
                powerBoardType = powerBoard
            Else
                powerBoardType = DeviceHelper.UnknownBoard
            End If

            ' changingBoard is raised around the programmatic selection so
            ' ddlPowerBoard_SelectionChangeCommitted does not call SetBoard again.
            changingBoard = True
            lastControlBoard = controlBoard
            lastPowerBoard = powerBoard
            ddlPowerBoard.SelectedItem = powerBoardType
            changingBoard = False

            ' Clear data inputs before a new board is selected. This avoids confusion
            ' if a board does not have space for the required number of data input  fields.

            LoadControlBoardConfig(controlTreeFile, issueCommands)
            ' The power board must load after the control board because it sets the control tree's
            ' checkbox limit. SetChartConfiguration reads both configurations, so it comes last.
            LoadPowerBoardConfig(powerTreeFile, issueCommands)
            LoadAliases()
            SetChartConfiguration()
            If controlBoardType <> DeviceHelper.UnknownBoard Then
                ' Only the Run tab polls (as tabMain_SelectedIndexChanged keeps it); elsewhere the
                ' poll would take the replies that the range editor reads.
                timerDInOut.Enabled = Not chkWorkOffline.Checked AndAlso tabMain.SelectedTab Is TabRun
                ' Lets pending UI messages run before any commands are sent to the device.
                Application.DoEvents()
                If Not chkWorkOffline.Checked Then
                    ' issueCommands is True only on the TRN path through the two-argument
                    ' SetBoard. The offline toggle and the power board dropdown pass False, so
                    ' they never send configuration or prompt.
                    If issueCommands Then
                        UpdateRunTab()     'Start chart if it is not paused
                        ' With auto-configure checked on the Config tab, the on-screen
                        ' configuration is written to the controller without asking. Otherwise the
                        ' user is asked whether to read the controller's configuration, and the
                        ' chart restarts after either transfer.
                        If chkControllerAutoConfigure.Checked AndAlso tabMain.SelectedTab Is TabConfig Then
                            SaveToController(False)
                            UpdateRunTab()     'Start chart if it is not paused
                        Else

                            If ShowControllerFound(mes, MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                LoadFromController()
                                UpdateRunTab()     'Start chart if it is not paused
                            End If
                        End If
                    End If

                End If

            End If
        End SyncLock
        ' These four buttons follow the board name being set, not whether its tree file was found.
        btnRun.Enabled = Not chkWorkOffline.Checked AndAlso controlBoard <> DeviceHelper.UnknownBoard
        btnStop.Enabled = Not chkWorkOffline.Checked AndAlso controlBoard <> DeviceHelper.UnknownBoard
        btnRestart.Enabled = Not chkWorkOffline.Checked AndAlso controlBoard <> DeviceHelper.UnknownBoard
        btnUpdateScript.Enabled = Not chkWorkOffline.Checked AndAlso controlBoard <> DeviceHelper.UnknownBoard
        ' Resets the logo click count, as tab changes also do.
        logoNumClicks = 0
    End Sub


    ''' <summary>
    ''' Set chart configuration for a selected control board
    ''' </summary>
    Private Sub SetChartConfiguration()
        ' Passes the control tree's PowerBoardConfig section and the power tree's section, both
        ' set by the Load methods. It must therefore run after LoadControlBoardConfig and
        ' LoadPowerBoardConfig.
        chartFeeder.SetConfiguration(controlBoardConfig.PowerBoardConfig, powerBoardConfig.PowerBoardConfig)

    End Sub

    ''' <summary>
    ''' Shows available checkboxes in the tree
    ''' </summary>
    ''' <param name="Count">Number of checkboxes available</param>
    Private Sub UpdateLeftTreeCheckBoxes(ByVal count As Integer)
        ' count comes from the number of enabled power board sliders, from zero to three.
        SetMaximumCheckBoxes(treeControlBoard, count)
    End Sub


    ''' <summary>
    ''' Disconnects from the controller when working offline checked
    ''' </summary>
    ''' <param name="sender">Not used</param>
    ''' <param name="e">Not used</param>
    Private Sub chkWorkOffline_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWorkOffline.CheckedChanged
        ' Going offline only disconnects. Going online first resets both boards to unknown without
        ' sending commands, then connects, so the board is identified again from the device's
        ' reply. The power board dropdown can be used only while offline.
        If chkWorkOffline.Checked Then
            device.Disconnect()
        Else
            SetBoard(DeviceHelper.UnknownBoard, DeviceHelper.UnknownBoard, "", False)
            device.Connect()
        End If
        ddlPowerBoard.Enabled = chkWorkOffline.Checked
    End Sub

    ''' <summary>
    ''' Sets displayed power board
    ''' </summary>
    ''' <param name="sender">not used</param>
    ''' <param name="e">Not used</param>
    Private Sub ddlPowerBoard_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlPowerBoard.SelectionChangeCommitted
        ' Only a user choice made offline reloads the boards. The control board is passed as
        ' unknown, but SetBoard may still load a control tree if the chosen power board's
        ' configuration names a control model.
        If chkWorkOffline.Checked AndAlso Not changingBoard Then
            SetBoard(DeviceHelper.UnknownBoard, ddlPowerBoard.SelectedItem, "", False)
        End If
    End Sub

    ''' <summary>
    ''' Processes data from controller when run tab is selected 
    ''' </summary>
    ''' <param name="e">Event arguments</param>
    ''' <remarks>Returns True if arguments processed well</remarks>
    Private Function HandleRunTabCommands(ByVal e As DeviceCommandEventArgs) As Boolean
        Dim command As String
        ' Implements keyword tokens
        Const Token As String = ":"
        Dim values As New List(Of Integer?)


        ' A reply without arguments counts as handled. Replies the chart engine accepts are not
        ' examined further.
        If e.CommandArguments.Length = 0 Then Return True
        'Pass this command to the charting engine 
        If chartFeeder.ProcessCommand(e.Data) Then Return True
        command = e.CommandText.ToUpper
        Select Case command
            Case "CL" ' Controller Node List
                Dim nodes As List(Of UInteger?) = New List(Of UInteger?)
                ' The arguments are split on colons, and non-numeric entries are kept as Nothing
                ' so node positions are preserved. For example, "1:x:3" gives 1, Nothing, 3.
                For Each s As String In e.CommandArguments.Split(New String() {Token}, StringSplitOptions.None)
                    Dim convertResult As UInteger = 0
                    If UInteger.TryParse(s, convertResult) Then
                        nodes.Add(convertResult)
                    Else
                        nodes.Add(Nothing)
                    End If
                Next
                If (nodes.Count > 0) Then dlgSelectNode.SetNodes(nodes)
                Return True
            Case "LK" 'Lock
                'Command response 
                'Controller replies with one argument indicating its lock status
                'State             Argument
                'Controller locked	1
                'Controller not locked	0
                values = SplitIntegerArgs(e.CommandArguments, Token)
                ' Only the first value is read, and exactly 1 means locked. A non-numeric value
                ' leaves isDeviceLocked as it was, which QueryDeviceLocked sets to False before
                ' asking.
                If values.Count > 0 Then
                    Dim argVal As Integer?
                    argVal = values(0)
                    If argVal.HasValue Then
                        isDeviceLocked = (values(0).Value = 1)
                    End If
                End If
                Return True
            Case "TRN"  'Revision number
                ' Controller polling and any pending revision wait are stopped, and queued
                ' commands are dropped. ?FID is then sent and the TRN text is parked in
                ' timerRevision.Tag. The lock makes the FID reply and the timer tick compete for
                ' that text, so only one of them calls SetBoard.
                timerCheckController.Enabled = False
                timerRevision.Stop()
                device.ClearAllStoredCommands()
                SyncLock objRevisionLock
                    device.SendCommand("?FID")
                    timerRevision.Tag = e.CommandArguments
                    timerRevision.Start()
                End SyncLock
                Return True
            Case "FID"
                timerRevision.Stop()
                Dim firmwareID As String = ""
                ' The arguments are split on spaces, and the first character of the second part is
                ' dropped. For example, "A B123" gives firmware ID "123"; with fewer than two
                ' parts, or a one-character second part, the ID stays empty.
                Dim fidParts() As String = e.CommandArguments.Split(New String() {" "}, StringSplitOptions.None)
                If fidParts.Length > 1 AndAlso fidParts(1).Length > 1 Then

                    firmwareID = fidParts(1).Substring(1)
                End If
                lblFID.Text = "Firmware ID: " & e.CommandArguments
                SyncLock objRevisionLock
                    ' The parked TRN text is taken and cleared under the lock. If the timer
                    ' already used it, this reply only updates the label. Return inside SyncLock
                    ' still releases the lock.
                    Dim trnResponse As String = System.Convert.ToString(timerRevision.Tag)
                    timerRevision.Tag = Nothing
                    If String.IsNullOrEmpty(trnResponse) Then Return True
                    SetBoard(trnResponse, firmwareID)
                    Return True
                End SyncLock
            Case "TM"
                'Get time from microcontroller real-time clock. Format of returned argument:
                'seconds:minutes:hours:day:month:year
                'seconds	Integer between 0 to 59
                'minutes	Integer between 0 to 59
                'hours	Integer between 0 to 23
                'day	Integer between 0 to 31
                'month	Integer between 0 to 11
                'year (offset from 1900)   Integer 0 (year 1900) to 255 (year 2155)
                values = SplitIntegerArgs(e.CommandArguments, Token)
                If values.Count > 0 Then
                    Dim argVal As Integer? = values(0)
                    If argVal.HasValue Then
                        ' Only the first value is converted. The "hh" and "tt" in the format give
                        ' a 12-hour clock with an AM or PM marker.
                        txtTime.Text = ConvertFromDeviceTime(values(0).Value).ToString("dd/MM/yyyy hh:mm:ss tt")
                    End If
                End If
                Return True
        End Select
        ' Unrecognized commands return False so other reply handlers can try them.
        Return False
    End Function

    ''' <summary>
    ''' This runs when no FID reply arrives before the revision timer fires. It uses the parked TRN
    ''' text with an empty firmware ID, under the same lock as the FID case.
    ''' </summary>
    Private Sub timerRevision_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerRevision.Tick
        timerRevision.Stop()
        Dim trnResponse As String

        SyncLock objRevisionLock
            trnResponse = System.Convert.ToString(timerRevision.Tag)
            timerRevision.Tag = Nothing
            If String.IsNullOrEmpty(trnResponse) Then Return
            Me.SetBoard(trnResponse, "")
        End SyncLock
    End Sub

    Private Sub SetBoard(ByVal trnResponse As String, ByVal firmwareID As String)
        Dim tokens As String()
        Dim tokenSplit As String = ":"
        ' The text is split at the first colon only, into at most two parts. For example, "A:B:C"
        ' gives control "A" and power "B:C", while "A" alone leaves power as UnknownBoard.
        tokens = trnResponse.Split(New String() {tokenSplit}, 2, StringSplitOptions.None)
        Dim control As String = DeviceHelper.UnknownBoard
        Dim power As String = DeviceHelper.UnknownBoard
        If tokens.Length > 0 Then control = tokens(0)
        If tokens.Length > 1 Then power = tokens(1)
        SetBoard(control, power, firmwareID, True)

        ' If no control tree could be loaded, the controller check timer is re-enabled so
        ' detection runs again.
        If controlBoardType = DeviceHelper.UnknownBoard Then
            timerCheckController.Enabled = True
        End If

    End Sub
    Private Function HandleLeftTreeCommands(ByVal e As DeviceCommandEventArgs) As Boolean
        ' The listener is Nothing until a control tree has been loaded, in which case the reply is
        ' left for other handlers.
        Return leftTreeListener IsNot Nothing AndAlso leftTreeListener.ProcessCommand(e.Data, False)
    End Function

    Private Function HandleRightTreeCommands(ByVal e As DeviceCommandEventArgs) As Boolean
        Return rightTreeListener IsNot Nothing AndAlso rightTreeListener.ProcessCommand(e.Data, False)
    End Function

    ''' <summary>
    ''' Handles responses from # and also responses to the %ccfg and %ecfg
    ''' </summary>
    ''' <param name="e">Event arguments</param>
    Private Function HandleConstantsCommands(ByVal e As DeviceCommandEventArgs) As Boolean
        ' Each reply is "name:value" and is stored under "_name". If the compiler defines an alias
        ' for the name, the same value is also stored under "_" plus the alias. For example,
        ' "ABC:5" stores _ABC=5, plus the alias key if one exists. Parts after the second are
        ' ignored, and Convert.ToInt32 throws on a non-numeric value.
        Dim elements As String()
        Dim tokenSplit As String = ":"
        Dim command As String
        command = e.CommandText.ToUpper
        elements = e.CommandArguments.Split(New String() {tokenSplit}, StringSplitOptions.None)
        Select Case command
            Case "|~"
                'Configuration constants
                If elements.Length > 1 Then
                    constantsList.ConfigList.Add("_" & elements(0), Convert.ToInt32(elements(1)))
                    If CompilerHelper.ConfigAliases.ContainsKey(elements(0)) Then
                        constantsList.ConfigList.Add("_" & CompilerHelper.ConfigAliases(elements(0)), Convert.ToInt32(elements(1)))

                    End If
                End If
                Return True
            Case "|!"
                'Commands constants
                If elements.Length > 1 Then
                    constantsList.CommandsList.Add("_" & elements(0), Convert.ToInt32(elements(1)))
                    If CompilerHelper.CommandsAliases.ContainsKey(elements(0)) Then
                        constantsList.CommandsList.Add("_" & CompilerHelper.CommandsAliases(elements(0)), Convert.ToInt32(elements(1)))
                    End If
                End If
                Return True
            Case "|?"
                'Values constants
                If elements.Length > 1 Then
                    constantsList.ValuesList.Add("_" & elements(0), Convert.ToInt32(elements(1)))
                    If CompilerHelper.ValuesAliases.ContainsKey(elements(0)) Then
                        constantsList.ValuesList.Add("_" & CompilerHelper.ValuesAliases(elements(0)), Convert.ToInt32(elements(1)))
                    End If
                End If
                Return True
        End Select
        Return False
    End Function


    ''' <summary>
    ''' Restarts the chart query string when run tab is selected
    ''' </summary>
    Private Sub UpdateRunTab(Optional ByVal clearChartInputs As Boolean = True)
        ' Does nothing without a known board, while offline, or on any tab but Run.
        If controlBoardType = DeviceHelper.UnknownBoard Then Return
        If chkWorkOffline.Checked Then Return
        If tabMain.SelectedTab Is TabRun Then
            ' Stop tracing before refreshing the Run tab
            device.SendCommand("# C")
            Thread.Sleep(10)
            If chartFeeder.QueryString <> "" Then
                device.SendCommand(chartFeeder.QueryString)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates user interface when selected tab is changed
    ''' </summary>
    ''' <param name="sender">Not used</param>
    ''' <param name="e">not used</param>
    Private Sub tabMain_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabMain.SelectedIndexChanged
        ' On Run, the sliders are reset and the chart query restarted. The digital I/O and data
        ' stream timers start only with a known board while online. Any other tab stops the stream
        ' and both timers, so polling cannot take replies meant for other tabs.
        logoNumClicks = 0 'User changed screen, reset the logo click count
        If tabMain.SelectedTab Is TabRun Then
            ResetSliders()
            UpdateRunTab()
            If Not timerDInOut.Enabled AndAlso controlBoardType <> DeviceHelper.UnknownBoard AndAlso Not chkWorkOffline.Checked Then
                timerDInOut.Enabled = True
            End If
            timerCheckDataStream.Enabled = True
        Else
            'Stoppping the chart on other tabs than the Run tab
            device.SendCommand("# C")
            Thread.Sleep(10)
            timerDInOut.Enabled = False
            timerCheckDataStream.Enabled = False
        End If
        If tabMain.SelectedTab Is TabConsole Then
            'Stop any active query when the console tab is selected
            device.SendCommand("#")
        End If


        ' prevTab holds the tab shown before this change, so these commands are sent only on a
        ' Run-to-Config switch, with 50 ms between the motor and pedal commands.
        If prevTab Is TabRun AndAlso tabMain.SelectedTab Is TabConfig Then
            ' When switching from run to config tab, set motor to zero and center pedal, just in case
            device.SendCommand("!m 0 0")
            Thread.Sleep(50)
            device.SendCommand("!ht")
        End If
        If tabMain.SelectedTab Is TabRun Then
            device.SendCommand("!go")
        End If
        ' The syntax tab requests fresh compiler constants and gives the editor focus. The SD card
        ' tab sends "!r 0" and then lists the card's files.
        If tabMain.SelectedTab Is tpSyntax Then
            QueryConstantsList()
            Me.ActiveControl = syntaxEditor
            syntaxEditor.Focus()
        End If

        If tabMain.SelectedTab Is tpSdCard Then
            device.SendCommand("!r 0")
            QuerySDCardFiles()
        End If


        ' prevTab is recorded last so the next change can see which tab it came from.
        prevTab = tabMain.SelectedTab
    End Sub

    ''' <summary>
    ''' Queries constant list from the controller
    ''' </summary>
    Private Sub QueryConstantsList()
        ' Nothing is requested without a known board or while offline.
        If controlBoardType = DeviceHelper.UnknownBoard Then Return
        If chkWorkOffline.Checked Then Return
        Dim index As Integer


        Dim powerBoard As String = powerBoardType
        ' The name comes from the five characters starting at the first "v" in the firmware label.
        ' For example, "... v1234 ..." gives "v1234". With no "v", the power board type is used.
        index = lblFID.Text.IndexOf("v")
        If index >= 0 Then powerBoard = lblFID.Text.Substring(index, 5)
        ' A new list is built before the queries so the replies handled by HandleConstantsCommands
        ' fill it. The three queries are spaced 10 ms apart, and timerChangeList is enabled
        ' afterwards.
        constantsList = New CompilerConstantsList(powerBoard)


        device.SendCommand("|~")
        Thread.Sleep(10)
        device.SendCommand("|!")
        Thread.Sleep(10)
        device.SendCommand("|?")
        Thread.Sleep(10)

        timerChangeList.Enabled = True
    End Sub


    ''' <summary>
    ''' The worker is started before the modal dialog opens. ShowDialog returns only when
    ''' worker_RunWorkerCompleted sets DialogResult and hides the form, so the caller gets that
    ''' result.
    ''' </summary>
    Private Function PerformOperation(ByVal caption As String, ByVal worker As BackgroundWorker, ByVal userState As Object) As DialogResult
        frmProgress.Caption = caption
        frmProgress.Progress = 0
        frmProgress.Worker = worker
        worker.RunWorkerAsync(userState)
        Return frmProgress.ShowDialog(Me)
    End Function

    ''' <summary>
    ''' Cancel shows the abort notice. Abort adds the worker's exception text from
    ''' RunWorkerCompleted. Any other result shows only the given message.
    ''' </summary>
    Private Sub ReportProgressError(ByVal message As String)
        If frmProgress.DialogResult = Windows.Forms.DialogResult.Cancel Then
            MsgBox("Operation aborted by user.")
        ElseIf frmProgress.DialogResult = Windows.Forms.DialogResult.Abort Then
            MsgBox(message & ControlChars.NewLine & frmProgress.ErrorMessage)
        Else
            MsgBox(message)
        End If
    End Sub

    ''' <summary>
    ''' Setting e.Cancel makes RunWorkerCompleted report Cancelled, which becomes
    ''' DialogResult.Cancel.
    ''' </summary>
    Private Function CheckCancellation(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs) As Boolean
        If worker.CancellationPending Then
            e.Cancel = True
            Return True
        End If
        Return False
    End Function

    Private Sub worker_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles _
       workerSaveToController.ProgressChanged, workerLoadFromController.ProgressChanged, workerDownloadCode.ProgressChanged
        ' Only positive percentages move the progress bar. Zero or negative reports leave it
        ' unchanged.
        If e.ProgressPercentage > 0 Then
            frmProgress.Progress = e.ProgressPercentage
            Application.DoEvents()
        Else
            Dim result As Integer = e.ProgressPercentage
        End If
    End Sub

    ''' <summary>
    ''' Handles the completion of a background worker to determine the final DialogResult for the progress dialog
    ''' </summary>
    Private Sub worker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _
        workerSaveToController.RunWorkerCompleted, workerLoadFromController.RunWorkerCompleted, workerDownloadCode.RunWorkerCompleted

        ' Cancellation is checked before errors, so a cancelled run is reported as Cancel even if
        ' an error was also recorded.
        If e.Cancelled Then
            frmProgress.ErrorMessage = ""
            frmProgress.DialogResult = Windows.Forms.DialogResult.Cancel
        ElseIf e.Error IsNot Nothing Then
            frmProgress.ErrorMessage = e.Error.Message
            frmProgress.DialogResult = Windows.Forms.DialogResult.Abort
        Else
            frmProgress.ErrorMessage = ""
            frmProgress.DialogResult = Windows.Forms.DialogResult.OK
        End If
        frmProgress.Hide()
    End Sub

    Private Sub QueryDeviceLocked()
        ' The flag is cleared before asking, so with no LK reply it reads unlocked. The 100 ms
        ' wait lets the reply arrive before callers read isDeviceLocked.
        isDeviceLocked = False
        device.SendCommand("?lk")
        Thread.Sleep(100)
        Application.DoEvents()
    End Sub

    Private Sub LockDevice(ByVal key As Integer)
        ' The key is sent as decimal text after the command.
        device.SendCommand("%LK " & CStr(key))
        Thread.Sleep(10)
    End Sub

    Private Sub UnlockDevice(ByVal key As Integer)
        device.SendCommand("%UK " & CStr(key))
        Thread.Sleep(10)
    End Sub

    Private Sub ShowGetLockKeyDialog()
        Dim mForm As New ObtainLockKeyForm
        ' Closing the dialog without OK leaves dlgKey as Nothing. lockKey keeps the entered key
        ' only when the user asks for it to be remembered; otherwise it is cleared.
        If mForm.ShowDialog <> Windows.Forms.DialogResult.OK Then
            dlgKey = Nothing
        Else
            dlgKey = mForm.UnlockKey
            If mForm.RememberKey Then
                lockKey = dlgKey
            Else
                lockKey = Nothing
            End If
        End If
    End Sub

    Private Function GetDeviceLockKey() As Integer?
        ' Invoke runs the dialog on the form's UI thread and waits for it, so this can be called
        ' from a worker thread. The result is then read from dlgKey.
        Dim method As New MethodInvoker(AddressOf ShowGetLockKeyDialog)
        Invoke(method)
        If dlgKey Is Nothing Then Return Nothing
        Return dlgKey
    End Function


End Class
