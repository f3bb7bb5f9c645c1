' Run-tab half of the main form: timers poll the device for the latest replies to the I/O and
' status queries and show them in the input lists, LEDs and status fields. A second timer re-sends
' the chart feeder's query string whenever the chosen channels change or data stops arriving. I/O
' aliases live in a StringDictionary keyed "<board>/<section><n>" and are mirrored into list
' captions, tree nodes and the pinout window. Script and .hex downloads run on a BackgroundWorker
' that enters receive mode and then waits for a handshake reply to each line. The isScriptUpdate
' and isInCalibration flags stop both timers while a download or the calibration dialog owns the
' device traffic.
Imports RoborunPlus.DeviceHelpers
Imports RoborunPlus.TreeHelpers
Imports RoborunPlus.TreeHelpers.Controls
Imports RoborunPlus.TreeDesigner.UserControls
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports LidorSystems.IntegralUI
Imports LidorSystems.IntegralUI.Lists

Partial Public Class Roborun
    Inherits System.Windows.Forms.Form
    Implements IRangeEditorSupport

    ''' <summary>
    ''' For each checked group, only the newest reply for that query prefix is used, and the buffer
    ''' is cleared so older replies are dropped rather than read on a later tick. The reply is split
    ''' on ":" into nullable integers, and parts with no value are shown with a grey background.
    ''' </summary>
    Private Sub timerDInOut_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerDInOut.Tick
        Const sig As String = ":"
        Dim Args As New List(Of Integer?)()

        ' Polling stays off while calibration or a download is using the device, so replies meant
        ' for those operations are not taken from the buffers.
        If isInCalibration OrElse isScriptUpdate Then
            Exit Sub
        End If
        ' Layout is suspended for the batch of text and colour changes and resumed once they are
        ' all done.
        Me.SuspendLayout()
        If chkAnalogInputs.Checked Then
            Args = TreeHelper.SplitIntegerArgs(device.PopLastCommandAndClear("AI"), sig)
            Dim items As List(Of LabeledTextBox) = lstAnalogInputs.Items
            ' Extra values beyond the number of boxes are ignored: six values for four boxes fill
            ' only the first four. With fewer values than boxes, the remaining boxes keep their
            ' old text.
            For k As Integer = 0 To Args.Count - 1
                If k = items.Count Then
                    Exit For
                End If
                ' A Nullable(Of Integer) with no value gives an empty string from ToString, so the
                ' box is cleared.
                items(k).Value = Args(k).ToString()
                If Args(k).HasValue Then
                    items(k).TextBox.BackColor = Color.White
                Else
                    items(k).TextBox.BackColor = SystemColors.Control
                End If
            Next
        End If
        ' Pulse inputs are handled the same way as analog inputs, using the "PI" replies.
        If chkPulseInputs.Checked Then
            Args = TreeHelper.SplitIntegerArgs(device.PopLastCommandAndClear("PI"), sig)
            Dim items As List(Of LabeledTextBox) = lstPulseInputs.Items
            For k As Integer = 0 To Args.Count - 1
                If k = items.Count Then
                    Exit For
                End If
                items(k).Value = Args(k).ToString()
                If Args(k).HasValue Then
                    items(k).TextBox.BackColor = Color.White
                Else
                    items(k).TextBox.BackColor = SystemColors.Control
                End If
            Next
        End If

        ' One integer sets the whole digital-input indicator list at once. A missing or empty
        ' first value leaves the display unchanged.
        If chkDigitalInputs.Checked Then
            Args = TreeHelper.SplitIntegerArgs(device.PopLastCommandAndClear("D"), sig)
            If Args.Count > 0 Then
                If Args(0).HasValue Then
                    lstDigitalInputs.Value = Args(0).Value
                End If
            End If
        End If
        If chkDigitalOutputs.Checked Then
            Args = TreeHelper.SplitIntegerArgs(device.PopLastCommandAndClear("DO"), sig)
            If Args.Count > 0 Then
                If Args(0).HasValue Then
                    lstDigitalOutputs.Value = Args(0).Value
                End If
            End If
        End If
        ' Status and fault flags follow the same single-value rule as the digital inputs and
        ' outputs.
        If chkStatus.Checked Then
            Args = TreeHelper.SplitIntegerArgs(device.PopLastCommandAndClear("FS"), sig)
            If Args.Count > 0 Then
                If Args(0).HasValue Then
                    lstStatus.Value = Args(0).Value
                End If
            End If
        End If

        If chkFault.Checked Then
            Args = TreeHelper.SplitIntegerArgs(device.PopLastCommandAndClear("FF"), sig)
            If Args.Count > 0 Then
                If Args(0).HasValue Then
                    lstFault.Value = Args(0).Value
                End If
            End If
        End If
        Me.ResumeLayout()

        ' Flush runs on every tick that gets past the early exit, even when no group is checked.
        chartFeeder.Flush()

    End Sub

    ''' <summary>
    ''' Restarts streaming when the query string differs from the one last sent, or when no run data
    ''' has come in for over a second. For example, if the last data arrived at 10.0 s and the tick
    ''' fires at 11.2 s, 1.2 &gt; 1 and UpdateRunTab(True) is called.
    ''' </summary>
    Private Sub timerCheckDataStream_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerCheckDataStream.Tick

        If isInCalibration OrElse isScriptUpdate Then
            Exit Sub
        End If

        ' When working offline or while the power board is unknown, there is no stream to restart.
        If chkWorkOffline.Checked OrElse PowerBoardType = DeviceHelper.UnknownBoard Then
            Exit Sub
        End If
        If chartFeeder.QueryString <> oldQueryString OrElse DateTime.Now.Subtract(lastRunDataReceived).TotalSeconds > 1 Then
            UpdateRunTab(True)
            ' Remembering the string that was sent means the next tick reacts only to a new change
            ' or to another second without data.
            oldQueryString = chartFeeder.QueryString
        End If
    End Sub

    ''' <summary>
    ''' Resets the user settings to their defaults, saves them, and reloads them into the form after
    ''' the user confirms.
    ''' </summary>
    Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If MsgBox("This will reset the program settings." & vbNewLine & "Do you wish to continue?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            My.Settings.Reset()
            My.Settings.Save()
            LoadSettings()
        End If

    End Sub

    ''' <summary>
    ''' Returns every buffered reply for the prefix, not just the last one, and clears them. The
    ''' range editor therefore sees all samples since its previous call. These are the same buffers
    ''' timerDInOut_Tick pops, so whichever reads first gets the data. Other editor types throw
    ''' ArgumentException.
    ''' </summary>
    Public Function GetLiveInput(ByVal rangeEditorType As RangeEditorType) As String() Implements IRangeEditorSupport.GetLiveInput
        Select Case rangeEditorType
            Case RangeEditorType.AnalogInput
                Return device.PopAllCommandsAndClear("AI")
            Case RangeEditorType.PulseInput
                Return device.PopAllCommandsAndClear("PI")
            Case Else
                Throw New ArgumentException("Invalid range editor type.")
        End Select
    End Function

    ''' <summary>
    ''' Plain pass-through to the device. GetRemoteNode and the download paths also use it.
    ''' </summary>
    Public Sub SendCommand(ByVal command As String) Implements IRangeEditorSupport.SendCommand
        device.SendCommand(command)
    End Sub

    ''' <summary>
    ''' Analog and pulse boxes only display device values, so each one is made read-only when the
    ''' list builds its items.
    ''' </summary>
    Private Sub lstInputs_ItemsInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstAnalogInputs.ItemsInit, lstPulseInputs.ItemsInit
        Dim lst As TextBoxList = DirectCast(sender, TextBoxList)
        For Each item As LabeledTextBox In lst.Items
            item.TextBox.ReadOnly = True
        Next
    End Sub

    ''' <summary>
    ''' Digital-output LEDs become clickable switches that light green when on, and each one gets
    ''' the toggle handler.
    ''' </summary>
    Private Sub lstDigitalOutputs_ItemsInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDigitalOutputs.ItemsInit
        Dim lst As LedIndicatorList = DirectCast(sender, LedIndicatorList)
        For Each led As LedIndicator In lst.Items
            led.OnColor = LedColors.Green
            led.UseHandCursor = True
            AddHandler led.LedClick, AddressOf LedItem_LedClick
        Next

    End Sub

    ''' <summary>
    ''' Toggles one digital output. The output number is the LED's 1-based position: clicking the
    ''' third LED while Off sends "!D1 3" and shows it On. The LED state changes locally without
    ''' waiting for a reply, and the next "DO" reading overwrites it. Nothing happens with no port
    ''' or in offline mode, and states other than On/Off are ignored.
    ''' </summary>
    Private Sub LedItem_LedClick(ByVal sender As Object, ByVal e As EventArgs)
        If (device.CurrentPort Is Nothing) OrElse chkWorkOffline.Checked Then
            Exit Sub
        End If

        Dim led As LedIndicator = DirectCast(sender, LedIndicator)
        Dim num As Integer = lstDigitalOutputs.Items.IndexOf(led) + 1

        Select Case led.State
            Case LedStates.Off
                device.SendCommand("!D1 " & num)
                led.State = LedStates.On
            Case LedStates.On
                device.SendCommand("!D0 " & num)
                led.State = LedStates.Off
        End Select


    End Sub

    ''' <summary>
    ''' The button's ImageKey doubles as the stop state. "Ready" sends "!EX" and switches to
    ''' "Stopped". Otherwise "!MG" is sent only after the user confirms, and declining leaves it
    ''' stopped.
    ''' </summary>
    Private Sub btnEmergencyStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEmergencyStop.Click
        If btnEmergencyStop.ImageKey = "Ready" Then
            device.SendCommand("!EX")
            btnEmergencyStop.ImageKey = "Stopped"
        Else
            If MsgBox("Make sure that you have eliminated any fault condition. Continue?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                device.SendCommand("!MG")
                btnEmergencyStop.ImageKey = "Ready"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Factory reset sequence: send the reset command, pause 50 ms so it goes out before the link
    ''' drops, disconnect, reset and reload the settings, then reconnect. Cancelling the prompt
    ''' changes nothing.
    ''' </summary>
    Private Sub btnRestoreFactoryDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestoreFactoryDefaults.Click
        If MsgBoxResult.Ok <> MsgBox("This will restore the factory default configuration, reset the Roborun configuration trees, and clear your I/O label definitions.", MsgBoxStyle.OkCancel) Then
            Exit Sub
        End If

        device.SendCommand("%eerst 321654987")
        Threading.Thread.Sleep(50)
        ' isUpdatingFirmware is held only for the duration of the Disconnect call.
        isUpdatingFirmware = True
        device.Disconnect()
        isUpdatingFirmware = False
        ' Cleared after Disconnect, whose SetBoard copies the labels back from the tree shown.
        My.Settings.Reset()
        My.Settings.Save()
        LoadSettings()
        device.Connect()
    End Sub

    ''' <summary>
    ''' Copies the checkbox choices into the chart feeder, then rebuilds its query string.
    ''' timerCheckDataStream_Tick compares that string with oldQueryString to decide whether to
    ''' resend.
    ''' </summary>
    Private Sub UpdateChartFeeder()
        chartFeeder.ShowStatusFlag = chkStatus.Checked
        chartFeeder.ShowFaultFlag = chkFault.Checked
        chartFeeder.ShowDigitalInputs = chkDigitalInputs.Checked
        chartFeeder.ShowDigitalOutputs = chkDigitalOutputs.Checked
        chartFeeder.ShowAnalogInputs = chkAnalogInputs.Checked
        chartFeeder.ShowPulseInputs = chkPulseInputs.Checked
        chartFeeder.UpdateQueryString()
    End Sub

    ''' <summary>
    ''' After any channel checkbox changes, the feeder and run tab are updated first. Then the
    ''' display of every unchecked group is blanked, because the poll timer stops refreshing those
    ''' groups and would otherwise leave stale readings on screen.
    ''' </summary>
    Private Sub chkChartFeeder_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStatus.CheckedChanged, chkFault.CheckedChanged, chkDigitalInputs.CheckedChanged, chkDigitalOutputs.CheckedChanged, chkAnalogInputs.CheckedChanged, chkPulseInputs.CheckedChanged
        UpdateChartFeeder()
        UpdateRunTab(False)

        If chkStatus.Checked = False Then
            lstStatus.Value = 0
        End If

        If chkFault.Checked = False Then
            lstFault.Value = 0
        End If

        If chkDigitalInputs.Checked = False Then
            lstDigitalInputs.Value = 0
        End If

        If chkDigitalOutputs.Checked = False Then
            For Each led As LedIndicator In lstDigitalOutputs.Items
                led.State = LedStates.Off
            Next
        End If

        If chkAnalogInputs.Checked = False Then
            For Each item As LabeledTextBox In lstAnalogInputs.Items
                item.Value = ""
            Next
        End If

        If chkPulseInputs.Checked = False Then
            For Each item As LabeledTextBox In lstPulseInputs.Items
                item.Value = ""
            Next
        End If

    End Sub

    ''' <summary>
    ''' Places the whole log text on the clipboard as plain text.
    ''' </summary>
    Private Sub btnCopyLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopyLog.Click
        Clipboard.SetData(DataFormats.Text, LogViewer1.GetText())
    End Sub

    ''' <summary>
    ''' Five logo clicks in a row while the Run tab is shown and a control board is known open the
    ''' calibration dialog. Any click on another tab, or while the board is unknown, resets the
    ''' count. For example, four clicks, a tab switch and one more click leaves the count at 0.
    ''' </summary>
    Private Sub LogoBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LogoBox.Click
        If tabMain.SelectedTab IsNot TabRun Then
            logoNumClicks = 0
            Return
        End If
        If ControlBoardType = DeviceHelper.UnknownBoard Then
            logoNumClicks = 0
            Return
        End If
        logoNumClicks += 1
        If logoNumClicks < 5 Then
            Return
        End If
        logoNumClicks = 0

        Dim frm As New CalibrationForm
        ' The flag is set before the modal dialog opens so both timers leave the device to the
        ' calibration form. UpdateRunTab(True) afterwards restarts the data stream.
        isInCalibration = True
        frm.Device = device
        frm.NumChannels = lstAnalogInputs.Items.Count
        frm.SetCalibrationParams(powerBoardConfig.CalibrationParameters)
        frm.ShowDialog(Me)
        isInCalibration = False
        UpdateRunTab(True)

    End Sub


    ''' <summary>
    ''' Builds a copy of TreeAliases and overwrites it with the current text of the tree nodes in
    ''' the four I/O sections. The third analog node, for example, lands under "&lt;board&gt;/AIn3".
    ''' With no known control board, the TreeAliases object itself is returned unchanged. When
    ''' markUnchanged is True, each node that is read also has its changed mark cleared.
    ''' </summary>
    Private Function GetAliasesTree(ByVal markUnchanged As Boolean) As System.Collections.Specialized.StringDictionary
        If (ControlBoardType Is Nothing) OrElse (ControlBoardType = DeviceHelper.UnknownBoard) Then
            Return TreeAliases
        End If
        Dim tree As New System.Collections.Specialized.StringDictionary()
        For Each k As String In TreeAliases.Keys
            tree(k) = TreeAliases(k)
        Next


        Dim prefix As String = ControlBoardType & "/"
        Dim treeSection As String = ""
        Dim varKey As String = ""
        ' The lock is shared with LoadAliases so that reading the tree and rebuilding it never
        ' interleave.
        SyncLock lkLoadAliases
            With treeControlBoard
                .SuspendLayout()
                .SuspendPaint()
                .SuspendUpdate()

                Dim parentNode As TreeNode
                For Each parentNode In .Nodes
                    treeSection = String.Empty

                    ' Sections are found by the parent node's trimmed, lower-case text. Parents
                    ' with any other text are skipped.
                    Select Case parentNode.Text.Trim().ToLower()
                        Case "digital inputs"
                            treeSection = "DIn"
                        Case "digital outputs"
                            treeSection = "DOut"
                        Case "analog inputs"
                            treeSection = "AIn"
                        Case "pulse inputs"
                            treeSection = "PIn"
                    End Select

                    If treeSection <> String.Empty Then
                        ' k is 1-based for the key and the default name, while Nodes(k - 1) is the
                        ' zero-based child.
                        For k As Integer = 1 To parentNode.Nodes.Count
                            varKey = prefix & treeSection & k.ToString()
                            tree(varKey) = TreeHelper.GetNodeStringValue(parentNode.Nodes(k - 1))
                            If markUnchanged Then
                                TreeHelper.SetNodeChanged(parentNode.Nodes(k - 1), False)
                            End If

                        Next
                    End If

                Next
                .ResumeLayout()
                .ResumePaint()
                .ResumeUpdate()
            End With
        End SyncLock

        Return tree
    End Function

    ''' <summary>
    ''' For each I/O group, builds captions that default to "&lt;section&gt;&lt;n&gt;" (for example
    ''' "DOut2") and are replaced by a stored alias when one exists and is non-empty. It then makes
    ''' every child in the four tree sections an editable alias node whose text is the stored alias,
    ''' or empty when none is stored.
    ''' </summary>
    Private Sub LoadAliases()
        Dim tempList As StringCollection
        Dim tree As StringDictionary = TreeAliases
        tempList = Nothing


        Dim prefix As String = ControlBoardType & "/"
        Dim [alias] As String = ""
        Dim treeSection As String = ""
        Dim varKey As String = ""
        SyncLock lkLoadAliases
            treeSection = "DIn"
            tempList = New StringCollection()
            For k As Integer = 1 To lstDigitalInputs.NumLeds
                [alias] = treeSection & k.ToString()
                varKey = prefix & treeSection & k.ToString()
                If tree.ContainsKey(varKey) Then
                    If Not String.IsNullOrEmpty(tree(varKey)) Then
                        [alias] = tree(varKey)
                    End If
                End If
                tempList.Add([alias])
            Next
            ' Digital-input captions are passed as one collection. The other groups set Caption
            ' item by item.
            lstDigitalInputs.SetCaptions(tempList)

            treeSection = "DOut"
            For k As Integer = 1 To lstDigitalOutputs.ItemsCount
                [alias] = treeSection & k.ToString()
                varKey = prefix & treeSection & k.ToString
                If tree.ContainsKey(varKey) Then
                    If Not String.IsNullOrEmpty(tree(varKey)) Then
                        [alias] = tree(varKey)
                    End If
                End If
                lstDigitalOutputs.Items(k - 1).Caption = [alias]
            Next

            treeSection = "AIn"
            For k As Integer = 1 To lstAnalogInputs.ItemsCount
                [alias] = treeSection & k.ToString()
                varKey = prefix & treeSection & k.ToString()
                If tree.ContainsKey(varKey) Then
                    If Not String.IsNullOrEmpty(tree(varKey)) Then
                        [alias] = tree(varKey)
                    End If
                End If
                lstAnalogInputs.Items(k - 1).Caption = [alias]
            Next

            treeSection = "PIn"
            For k As Integer = 1 To lstPulseInputs.ItemsCount
                [alias] = treeSection & k.ToString()
                varKey = prefix & treeSection & k.ToString()
                If tree.ContainsKey(varKey) Then
                    If Not String.IsNullOrEmpty(tree(varKey)) Then
                        [alias] = tree(varKey)
                    End If
                End If
                lstPulseInputs.Items(k - 1).Caption = [alias]
            Next
            With treeControlBoard
                .SuspendLayout()
                .SuspendPaint()
                .SuspendUpdate()

                Dim parentNode As TreeNode
                Dim childNode As TreeNode
                For Each parentNode In .Nodes

                    treeSection = String.Empty

                    Select Case parentNode.Text.Trim().ToLower()
                        Case "digital inputs"
                            treeSection = "DIn"
                        Case "digital outputs"
                            treeSection = "DOut"
                        Case "analog inputs"
                            treeSection = "AIn"
                        Case "pulse inputs"
                            treeSection = "PIn"
                    End Select

                    If treeSection <> String.Empty Then
                        For k As Integer = 1 To parentNode.Nodes.Count
                            Dim nodeText As String = ""
                            [alias] = treeSection & k.ToString()
                            varKey = prefix & treeSection & k.ToString()
                            If tree.ContainsKey(varKey) Then
                                nodeText = tree(varKey)
                            End If
                            childNode = parentNode.Nodes(k - 1)
                            ' A node without an INodeControl gets a blank NodeConfig (empty
                            ' command, no arguments, unset control type) and a NodeStringTextBox,
                            ' so it can hold alias text. Its Text becomes the default name.
                            If Not TypeOf (childNode.Control) Is INodeControl Then
                                Dim config As New NodeConfig()
                                config.Command = New DeviceCommand()
                                config.Command.CommandText = ""
                                config.Command.ArgumentType = DeviceCommandArgumentsType.None
                                config.Label = ""
                                config.ControlType = ControlType.NotSet
                                childNode.Tag = config
                                Dim c As New NodeStringTextBox()
                                childNode.Control = c
                                childNode.Text = [alias]
                            End If
                            ' The alias text is written whether or not the node was just
                            ' converted, which also clears text for keys with no stored alias.
                            TreeHelper.SetNodeText(childNode, nodeText, False)
                        Next
                    End If

                Next
                .ResumeLayout()
                .ResumePaint()
                .ResumeUpdate()
            End With
        End SyncLock

    End Sub

    ''' <summary>
    ''' If the pinout window is already visible, it is restored from minimized and focused instead
    ''' of a second copy being opened. Otherwise a new window is created only when the board config
    ''' defines a pinout. It is given the current aliases, including unsaved tree edits, because
    ''' GetAliasesTree(False) leaves the change marks alone.
    ''' </summary>
    Private Sub btnViewPinout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewPinout.Click
        If frmPinout IsNot Nothing AndAlso frmPinout.Visible Then
            If frmPinout.WindowState = FormWindowState.Minimized Then
                frmPinout.WindowState = FormWindowState.Normal
            End If
            frmPinout.Activate()
            Exit Sub
        End If

        If (controlBoardConfig Is Nothing) OrElse (controlBoardConfig.PinoutForm Is Nothing) OrElse Not controlBoardConfig.PinoutForm.IsPinoutSet Then
            GoTo NoPinout
        End If

        frmPinout = controlBoardConfig.CreatePinoutForm()
        If frmPinout Is Nothing Then
            Exit Sub
        End If
        frmPinout.SetAliases(ControlBoardType, GetAliasesTree(False))
        frmPinout.Show()
        Exit Sub

NoPinout:
        If (frmPinout IsNot Nothing) AndAlso frmPinout.Visible Then
            frmPinout.Close()
            frmPinout = Nothing
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Acts only online, with a known control board, and while the Run tab is shown. After "# C"
    ''' and a 10 ms pause, buffered replies for each active channel are discarded under the feeder's
    ''' channel lock, so old samples do not reappear in the cleared chart. The query string is then
    ''' re-sent if there is one.
    ''' </summary>
    Private Sub chartFeeder_ChartCleared(ByVal sender As Object, ByVal e As System.EventArgs) Handles chartFeeder.ChartCleared
        If ControlBoardType = DeviceHelper.UnknownBoard Then
            Exit Sub
        End If
        If chkWorkOffline.Checked Then
            Exit Sub
        End If

        If tabMain.SelectedTab IsNot TabRun Then
            Exit Sub
        End If
        device.SendCommand("# C")
        Threading.Thread.Sleep(10)
        SyncLock chartFeeder.lkChannels
            For Each s As String In chartFeeder.ActiveChannels.Keys
                device.PopAllCommandsAndClear(s)
            Next
        End SyncLock

        If chartFeeder.QueryString <> "" Then
            device.SendCommand(chartFeeder.QueryString)
        End If
    End Sub

    ''' <summary>
    ''' "?CL" is sent and given 50 ms to collect replies before the node picker opens. Cancelling
    ''' returns -1, which the caller treats as abort.
    ''' </summary>
    Private Function GetRemoteNode() As String
        SendCommand("?CL")
        Threading.Thread.Sleep(50)
        If dlgSelectNode.ShowDialog(Me) <> DialogResult.OK Then
            Return -1
        End If
        Return dlgSelectNode.SelectedNode
    End Function

    Private Sub syntaxEditor_DeviceDownloadRequest(ByVal sender As Object, ByVal e As Evrelio.MicroBasic.DeviceDownloadRequestEventArgs) Handles syntaxEditor.DeviceDownloadRequest
        If e.Commands.Count = 0 Then
            Exit Sub
        End If
        Dim downloadCommands As New List(Of String)
        Dim dlgResult As DialogResult
        Dim description As String = "Downloading code to device..."
        If e.IsRemoteUpdate Then
            ' before initiating a remote download, we need to query the network devices.
            Dim node As Integer = GetRemoteNode
            If node < 0 Then
                Exit Sub
            End If
            downloadCommands.Add(String.Format("@{0:X2}%SLD 321654987", node))
            description = String.Format("Downloading code to node {0:X2}...", node)
        Else
            downloadCommands.Add("%SLD 321654987")
        End If
        downloadCommands.AddRange(e.Commands)

        ' Pauses both timers for the whole download, as the .hex update does.
        isScriptUpdate = True
        ' A result other than OK is reported through ReportProgressError with an empty message,
        ' and nothing else follows.
        dlgResult = PerformOperation(description, workerDownloadCode, downloadCommands)
        isScriptUpdate = False
        If dlgResult <> DialogResult.OK Then
            ReportProgressError("")
            Exit Sub
        End If

    End Sub


    ''' <summary>
    ''' Stops the running script first, then sends the commands one at a time. Cancellation is
    ''' checked before each one. The first command must be answered "HLD" to enter receive mode.
    ''' Each later line must get "+", while "-" aborts at once. Any failure throws with a message
    ''' naming the stage.
    ''' </summary>
    Private Sub workerDownloadCode_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles workerDownloadCode.DoWork
        Dim worker As BackgroundWorker = DirectCast(sender, BackgroundWorker)
        Dim downloadCommands As List(Of String) = DirectCast(e.Argument, List(Of String))
        SendCommand("!r 0")


        For i As Integer = 0 To downloadCommands.Count - 1
            If CheckCancellation(worker, e) Then
                Exit Sub
            End If
            ' send the next code line
            device.PopAllCommandsAndClear(RoboRunDevice.PlusMinusResponse)
            device.SendCommand(downloadCommands(i))

            Dim retries As Integer = 10
            ' Because k runs from 0 to retries inclusive, there are 11 polls about 10 ms apart,
            ' roughly 110 ms per line before a timeout is thrown.
            For k As Integer = 0 To retries

                ' wait 10 ms for response
                Threading.Thread.Sleep(10)
                Dim response As String = device.PopLastCommandAndClear(RoboRunDevice.PlusMinusResponse)

                If i = 0 Then
                    ' this is the first command. Look for the "HLD" response
                    If response = "HLD" Then
                        ' OK, first command successfully acknowledged. move on to next command
                        Exit For
                    Else
                        If k = retries Then
                            Throw New Exception("Timeout error while entering receive mode. Download aborted")
                        End If
                    End If
                Else
                    ' we are sending a normal command
                    If response = "+" Then
                        ' command successfully acknowledged
                        Exit For
                    ElseIf response = "-" Then
                        ' loader error
                        Throw New Exception("Script storage error. Download aborted")
                    Else
                        If k = retries Then
                            Throw New Exception("Timeout error while loading script to controller. Download aborted")
                        End If
                    End If
                End If
            Next

            ' The percentage is computed as a Double and converted to Integer. With 3 commands,
            ' the first gives 100 * 1 / 3 = 33.3, which reports 33, and the last reports 100.
            worker.ReportProgress(100 * (i + 1) / downloadCommands.Count)

        Next
    End Sub

    ''' <summary>
    ''' When the script has unsaved changes, the syntax tab is brought forward before asking.
    ''' Closing is cancelled if ConfirmSave returns False.
    ''' </summary>
    Private Sub Roborun_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If syntaxEditor.HasChanged Then
            tabMain.SelectedTab = tpSyntax
            tpSyntax.Focus()
            If Not syntaxEditor.ConfirmSave() Then
                e.Cancel = True
                Exit Sub
            End If
        End If
    End Sub


    ''' <summary>
    ''' One-shot timer: it disables itself first. The constants are handed to the editor only when
    ''' the config, commands and values lists all have entries; otherwise they are never added.
    ''' </summary>
    Private Sub timerChangeList_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerChangeList.Tick
        timerChangeList.Enabled = False
        If constantsList.ConfigList.List.Count > 0 AndAlso constantsList.CommandsList.List.Count > 0 AndAlso constantsList.ValuesList.List.Count > 0 Then
            syntaxEditor.AddConstantList(constantsList)
        End If
    End Sub

    ''' <summary>
    ''' Run, stop and restart send "!r", "!r 0" and "!r 2"; the download worker also uses "!r 0" to
    ''' stop the script. Focus goes back to the tab control.
    ''' </summary>
    Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRun.Click
        device.SendCommand("!r")
        tabMain.Focus()

    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        device.SendCommand("!r 0")
        tabMain.Focus()

    End Sub

    Private Sub btnRestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestart.Click
        device.SendCommand("!r 2")
        tabMain.Focus()

    End Sub

    ''' <summary>
    ''' Every line of the chosen .hex file becomes one download command, with the lower-case
    ''' loader-entry command inserted in front. It then goes through the same worker and handshake
    ''' as editor downloads.
    ''' </summary>
    Private Sub btnUpdateScript_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateScript.Click
        Dim dlg As New OpenFileDialog
        dlg.Filter = "Hex Files (*.hex)|*.hex|All Files (*.*)|*.*"

        If dlg.ShowDialog(Me) <> DialogResult.OK Then
            Exit Sub
        End If

        Dim downloadCommands As New List(Of String)
        Dim dlgResult As DialogResult
        Dim strLines As String()
        strLines = IO.File.ReadAllLines(dlg.FileName)
        For Each strLine As String In strLines
            downloadCommands.Add(strLine)
        Next

        downloadCommands.Insert(0, "%sld 321654987")

        ' The flag is raised before "!r 0" is sent, so neither timer polls from then until the
        ' worker finishes. The worker sends "!r 0" once more itself.
        isScriptUpdate = True

        SendCommand("!r 0")
        dlgResult = PerformOperation("Downloading code to device...", workerDownloadCode, downloadCommands)
        isScriptUpdate = False

        If dlgResult <> DialogResult.OK Then
            ReportProgressError("")
            Exit Sub
        End If

    End Sub


End Class
