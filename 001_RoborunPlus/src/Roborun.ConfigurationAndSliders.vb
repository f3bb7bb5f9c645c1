' Connects the form's configuration trees, run-page sliders and maintenance buttons to the
' controller by sending text commands through the device object. Configuration moves three ways:
' one background worker sends request commands gathered from both board trees, another sends
' changed settings and ends with a save command, and profiles are written to or read from XML
' files. The three sliders share clamping, an optional join that mirrors one value onto the
' others, and a single send routine that a timer also calls, which drops sends within 10 ms of the
' last one. Loading unlocks a locked controller first, and firmware and logic updates disconnect
' the device while their dialogs run.
Imports RoborunPlus.DeviceHelpers
Imports RoborunPlus.TreeHelpers
Imports LidorSystems.IntegralUI.Lists
Imports System.Xml.Serialization
Imports System.IO
Imports RoborunPlus.TreeHelpers.Controls

Partial Public Class Roborun
    Inherits System.Windows.Forms.Form
    Implements IRangeEditorSupport

    ''' <summary>
    ''' Set for the whole time the device is disconnected for a firmware or logic update dialog, and
    ''' cleared before reconnecting.
    ''' </summary>
    Private isUpdatingFirmware As Boolean

    ''' <summary>
    ''' Alias table rebuilt from the trees by GetAliasesTree before each save and after each profile
    ''' load.
    ''' </summary>
    Private TreeAliases As New System.Collections.Specialized.StringDictionary

    ''' <summary>
    ''' Board types are compared with DeviceHelper.UnknownBoard; a board of unknown type contributes
    ''' no commands to loading or saving.
    ''' </summary>
    Private ControlBoardType As String
    Private PowerBoardType As String

    Private isDeviceLocked As Boolean
    ''' <summary>
    ''' Key remembered from the change-key dialog when the user asks for it; Nothing means the user
    ''' is prompted whenever an unlock is needed.
    ''' </summary>
    Private lockKey As System.Nullable(Of Integer)

    Friend WithEvents treeControlBoard As LidorSystems.IntegralUI.Lists.TreeView
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents TabRun As System.Windows.Forms.TabPage
    Friend WithEvents treePowerBoard As LidorSystems.IntegralUI.Lists.TreeView
    Friend WithEvents device As RoborunPlus.DeviceHelpers.RoboRunDevice

    ''' <summary>
    ''' Returns a key the controller accepted, or Nothing if the user gives up at a prompt. A
    ''' remembered key is tried first, otherwise the user is asked; each attempt is sent with
    ''' UnlockDevice and then isDeviceLocked is reread through QueryDeviceLocked. A refused
    ''' remembered key stays stored, because lockKey is never changed here.
    ''' </summary>
    Private Function GetCorrectLockKey() As System.Nullable(Of Integer)
        Dim key As Integer

        If lockKey.HasValue Then
            key = lockKey.Value
        Else
            Dim value = GetDeviceLockKey()
            If Not value.HasValue Then Return Nothing
            key = value.Value
        End If
        UnlockDevice(key)
        QueryDeviceLocked()

        ' Each pass says that the key just tried was refused and asks again. Leaving the loop needs
        ' either an unlock or a prompt with no value.
        While isDeviceLocked
            ' The message box is marshalled to the UI thread with Invoke because this method also
            ' runs inside the load worker's DoWork.
            Invoke(New MethodInvoker(Sub() MsgBox("The controller refused the lock key.")))
            Dim value = GetDeviceLockKey()
            If Not value.HasValue Then Return Nothing
            key = value.Value
            UnlockDevice(key)
            QueryDeviceLocked()
        End While

        ' Only reached once the device reports unlocked, so the key returned is the one that
        ' worked.
        Return key
    End Function

    ''' <summary>
    ''' Acts on the controller's current lock state rather than a cached flag, so QueryDeviceLocked
    ''' runs first.
    ''' </summary>
    Private Sub btnAddRemoveLock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddRemoveLock.Click
        QueryDeviceLocked()

        If isDeviceLocked Then
            If MsgBoxResult.Yes = MsgBox("Are you sure you want to remove the lock key?", MsgBoxStyle.YesNo) Then
                ' Removing the lock requires unlocking with the right key first; backing out of
                ' the key prompt abandons the removal.
                Dim key = GetCorrectLockKey()
                If Not key.HasValue Then Exit Sub
                ' Sends a key of zero in the removal branch.
                device.SendCommand("%lk 0")
            End If
        Else
            Dim frm As New ChangeLockKeyForm
            If Windows.Forms.DialogResult.OK <> frm.ShowDialog Then Exit Sub
            Dim key = frm.LockKey
            ' Only a key marked to be remembered is kept; otherwise any earlier remembered key is
            ' dropped so it is not reused.
            If frm.RememberKey Then
                lockKey = key
            Else
                lockKey = Nothing
            End If
            device.SendCommand("%lk " & key)
        End If
    End Sub

    ''' <summary>
    ''' Gathers request commands from each tree whose board type is known and hands them to the load
    ''' worker through PerformOperation; nothing runs in offline mode or when both boards are
    ''' unknown.
    ''' </summary>
    Private Sub LoadFromController()
        If chkWorkOffline.Checked Then Exit Sub

        Dim result As DialogResult

        Dim commands As New System.Collections.Specialized.StringCollection
        If ControlBoardType <> DeviceHelper.UnknownBoard Then
            For Each s As String In TreeHelper.GetRequestCommands(treeControlBoard)
                commands.Add(s)
            Next
        End If

        If PowerBoardType <> DeviceHelper.UnknownBoard Then
            For Each s As String In TreeHelper.GetRequestCommands(treePowerBoard)
                commands.Add(s)
            Next
        End If
        If commands.Count > 0 Then
            result = PerformOperation("Loading configuration from controller...", workerLoadFromController, commands)
            If result <> Windows.Forms.DialogResult.OK Then Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Runs on the background worker. If the controller is locked it first obtains a working key,
    ''' and quits without sending anything if the user cancels the prompt.
    ''' </summary>
    Private Sub workerLoadFromController_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles workerLoadFromController.DoWork
        Dim bw As System.ComponentModel.BackgroundWorker = DirectCast(sender, System.ComponentModel.BackgroundWorker)
        Dim commands As System.Collections.Specialized.StringCollection = DirectCast(e.Argument, System.Collections.Specialized.StringCollection)


        QueryDeviceLocked()
        Dim waslocked As Boolean = False
        Dim key As Integer = 0
        If isDeviceLocked Then
            waslocked = True
            Dim value = GetCorrectLockKey()
            If Not value.HasValue Then Exit Sub
            key = value.Value
        End If

        For i As Integer = 0 To commands.Count - 1
            If CheckCancellation(bw, e) Then Return

            ' The unlock is repeated before every command; when the device was not locked the key
            ' stays at 0.
            UnlockDevice(key)
            device.SendCommand(commands(i))

            ' A 10 ms pause separates consecutive commands.
            System.Threading.Thread.Sleep(10)
            ' Progress is the share of commands sent, rounded by CInt: with 3 commands it reports
            ' 33, 67 and 100.
            bw.ReportProgress(CInt(100 * (i + 1) / commands.Count))

        Next
    End Sub

    Private Sub btnLoadFromController_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadFromController.Click
        LoadFromController()
    End Sub


    ''' <summary>
    ''' updatedOnly is passed to TreeHelper.GetSetCommands for both trees; as in loading, an unknown
    ''' board type or offline mode leaves that part out, and an empty list starts no worker.
    ''' </summary>
    Private Sub SaveToController(ByVal updatedOnly As Boolean)
        If chkWorkOffline.Checked Then Exit Sub

        Dim result As DialogResult

        Dim commands As New System.Collections.Specialized.StringCollection
        If ControlBoardType <> DeviceHelper.UnknownBoard Then
            For Each s As String In TreeHelper.GetSetCommands(treeControlBoard, updatedOnly, True)
                commands.Add(s)
            Next
        End If

        If PowerBoardType <> DeviceHelper.UnknownBoard Then
            For Each s As String In TreeHelper.GetSetCommands(treePowerBoard, updatedOnly, True)
                commands.Add(s)
            Next
        End If
        If commands.Count > 0 Then
            result = PerformOperation("Saving configuration to controller...", workerSaveToController, commands)
            If result <> DialogResult.OK Then Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Sends each set command with the same 10 ms spacing and progress reporting as the load
    ''' worker, but with no lock handling of its own.
    ''' </summary>
    Private Sub workerSaveToController_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles workerSaveToController.DoWork
        Dim bw As System.ComponentModel.BackgroundWorker = DirectCast(sender, System.ComponentModel.BackgroundWorker)
        Dim commands As System.Collections.Specialized.StringCollection = DirectCast(e.Argument, System.Collections.Specialized.StringCollection)

        For i As Integer = 0 To commands.Count - 1
            If CheckCancellation(bw, e) Then Return

            device.SendCommand(commands(i))

            System.Threading.Thread.Sleep(10)
            bw.ReportProgress(CInt(100 * (i + 1) / commands.Count))

        Next

        ' The save command goes out once, after all settings, and only when at least one setting
        ' was sent; a cancelled run returns before reaching it.
        If commands.Count > 0 Then
            device.SendCommand("%eesav")
            System.Threading.Thread.Sleep(10)
        End If

    End Sub

    Private Sub btnSaveToController_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveToController.Click
        ' Aliases are rebuilt and reloaded first; the save itself passes True, so only updated
        ' settings are sent.
        TreeAliases = GetAliasesTree(True)
        LoadAliases()
        SaveToController(True)
    End Sub

    Private Sub btnSaveToDisk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveToDisk.Click
        ' Aliases are refreshed before the dialog opens, so this happens even if the user cancels
        ' the save.
        TreeAliases = GetAliasesTree(True)
        LoadAliases()
        If dlgSaveProfile.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If

        Try

            ' The profile holds the data trees of both boards; any failure while building or
            ' writing it, including file errors, is reported in a message box instead of being
            ' thrown.
            Dim data As New DeviceProfile

            data.ControlBoardTree = TreeHelper.GetDataTree(treeControlBoard)
            data.PowerBoardTree = TreeHelper.GetDataTree(treePowerBoard)

            Dim x As New XmlSerializer(data.GetType())
            Using s As New StreamWriter(dlgSaveProfile.FileName)
                x.Serialize(s, data)
                s.Close()
            End Using

        Catch ex As Exception
            MsgBox("Unable to save profile." & ControlChars.NewLine & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces both trees' values from the chosen XML profile. The alias rebuild comes after both
    ''' tree updates so it sees the loaded values; if the power-board update throws, the
    ''' control-board tree keeps its new values and the aliases are not rebuilt.
    ''' </summary>
    Private Sub btnLoadFromDisk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadFromDisk.Click
        If dlgLoadProfile.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If

        Try

            Dim data As New DeviceProfile

            Dim x As New XmlSerializer(data.GetType())
            ' Read access with shared read lets other readers keep the file open.
            Using s As New FileStream(dlgLoadProfile.FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                data = DirectCast(x.Deserialize(s), DeviceProfile)
                s.Close()
            End Using

            TreeHelper.UpdateTreeWithData(treeControlBoard, data.ControlBoardTree)
            TreeHelper.UpdateTreeWithData(treePowerBoard, data.PowerBoardTree)

            TreeAliases = GetAliasesTree(True)
            LoadAliases()

        Catch ex As Exception
            MsgBox("Unable to load profile." & ControlChars.NewLine & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Clicking an LED sends the opposite state for its bit: an Off LED gets a D1 command, an On
    ''' LED a D0 command, and any other state sends nothing.
    ''' </summary>
    Private Sub Leds_LedClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ctrl As LedIndicator = DirectCast(sender, LedIndicator)
        If ctrl.State = LedStates.Off Then
            device.SendCommand("!D1 " & ctrl.BitNumber)
        ElseIf ctrl.State = LedStates.On Then
            device.SendCommand("!D0 " & ctrl.BitNumber)
        End If
    End Sub

#Region "Run page events"

    ''' <summary>
    ''' Each send button carries its matching text box in Tag. Blank or whitespace-only text sends
    ''' nothing, but the box is still selected and refocused so the user can type again.
    ''' </summary>
    Private Sub SendButton_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles SendButton1.Click, SendButton2.Click, SendButton3.Click, _
    SendButton4.Click, SendButton5.Click, SendButton6.Click, SendButton7.Click, SendButton8.Click, _
     SendButton9.Click, SendButton10.Click

        Dim button As Button = CType(sender, Button)

        If button Is Nothing Then Exit Sub

        Dim data As TextBox = CType(button.Tag, TextBox)

        If data Is Nothing Then Exit Sub

        If data.Text.Trim <> "" Then device.SendCommand(data.Text.Trim)
        data.SelectAll()
        data.Focus()
    End Sub

    Private Sub TxData_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _
    TxData1.KeyPress, TxData2.KeyPress, TxData3.KeyPress, TxData4.KeyPress, _
    TxData5.KeyPress, TxData6.KeyPress, TxData7.KeyPress, TxData8.KeyPress, TxData9.KeyPress, TxData10.KeyPress
        ' Enter in any command box sends it as the matching button would; marking the key handled
        ' stops the carriage return from reaching the text box.
        If e.KeyChar = vbCr Then
            Dim data As TextBox = CType(sender, TextBox)

            If data Is Nothing Then Exit Sub

            If data.Text.Trim <> "" Then device.SendCommand(data.Text.Trim)
            data.SelectAll()
            data.Focus()
            e.Handled = True
        End If
    End Sub

    Private Sub StopButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopButton.Click
        device.SendCommand("#")
    End Sub

    Private Sub GetAnaButon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        device.SendCommand("~ana")
    End Sub

    Private Sub GetAdcButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        device.SendCommand("~adc")
    End Sub

    Private Sub ClrButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClrButton.Click
        LogViewer1.Clear()
    End Sub


#End Region


#Region "Slider visibility"

    ''' <summary>
    ''' The range is applied only when enabling, so a hidden slider keeps its previous Minimum and
    ''' Maximum; the defaults give -1000 to 1000.
    ''' </summary>
    Private Sub EnableSlider1(ByVal enabled As Boolean, Optional ByVal min As Integer = -1000, Optional ByVal max As Integer = 1000)
        If enabled Then
            trkR2S1.Minimum = min
            trkR2S1.Maximum = max
        End If

        btnR2S1MinusMinus.Visible = enabled
        btnR2S1Minus.Visible = enabled
        txtR2S1Value.Visible = enabled
        chkR2S1Mute.Visible = enabled
        trkR2S1.Visible = enabled
        btnR2S1Plus.Visible = enabled
        btnR2S1PlusPlus.Visible = enabled
        btnR2S1Stop.Visible = enabled
    End Sub

    Private Sub EnableSlider2(ByVal enabled As Boolean, Optional ByVal min As Integer = -1000, Optional ByVal max As Integer = 1000)
        If enabled Then
            trkR2S2.Minimum = min
            trkR2S2.Maximum = max
        End If

        btnR2S2MinusMinus.Visible = enabled
        btnR2S2Minus.Visible = enabled
        txtR2S2Value.Visible = enabled
        trkR2S2.Visible = enabled
        btnR2S2Plus.Visible = enabled
        btnR2S2PlusPlus.Visible = enabled
        btnR2S2Stop.Visible = enabled
        ' EnableSlider2 and EnableSlider3 both set the Join checkbox's visibility, so whichever is
        ' called last decides it; hiding it also unchecks it, which ends any join.
        chkJoin.Visible = enabled
        If Not chkJoin.Visible Then chkJoin.Checked = False
    End Sub

    Private Sub EnableSlider3(ByVal enabled As Boolean, Optional ByVal min As Integer = -1000, Optional ByVal max As Integer = 1000)
        If enabled Then
            trkR2S3.Minimum = min
            trkR2S3.Maximum = max
        End If

        btnR2S3MinusMinus.Visible = enabled
        btnR2S3Minus.Visible = enabled
        txtR2S3Value.Visible = enabled
        trkR2S3.Visible = enabled
        btnR2S3Plus.Visible = enabled
        btnR2S3PlusPlus.Visible = enabled
        btnR2S3Stop.Visible = enabled
        chkJoin.Visible = enabled
        If Not chkJoin.Visible Then chkJoin.Checked = False
    End Sub

#End Region


#Region "Support for Join checkbox"

    ''' <summary>
    ''' Turning Join on copies slider 1's value onto sliders 2 and 3 without sending; the new values
    ''' go out on the next send. Turning it off changes nothing.
    ''' </summary>
    Private Sub chkJoin_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkJoin.CheckedChanged
        If chkJoin.Checked Then
            SetSlider2Value(trkR2S1.Value, False)
            SetSlider3Value(trkR2S1.Value, False)
        End If
    End Sub


#End Region


#Region "Support for sliders (JOIN3)"

    ''' <summary>
    ''' Time of the last motor command actually sent; it starts at DateTime.MinValue, so the first
    ''' call is never throttled.
    ''' </summary>
    Private lastSliderSend As DateTime

    ''' <summary>
    ''' Builds one motor command from the slider values and sends it, subject to several gates.
    ''' Calibration and script updates block both the reset and the send. With reset, all three
    ''' sliders go to zero without sending before the tab check, so they are zeroed even when the
    ''' Run tab is not shown.
    ''' </summary>
    Private Sub SendSliderCommand(Optional ByVal reset As Boolean = False)
        If isInCalibration Then Exit Sub
        If isScriptUpdate Then Exit Sub

        If reset Then
            SetSliderValue(0, False)
            SetSlider2Value(0, False)
            SetSlider3Value(0, False)
        End If
        If tabMain.SelectedTab IsNot TabRun Then Exit Sub

        ' Throttle: a call 8 ms after the last send is dropped, while one 11 ms after goes out.
        ' Offline mode and slider 1's mute checkbox block sends for all sliders, not only slider
        ' 1.
        If (DateTime.Now - lastSliderSend).TotalMilliseconds <= 10 Then Exit Sub
        If chkWorkOffline.Checked Then Exit Sub
        If chkR2S1Mute.Checked Then Exit Sub

        ' The number of values follows TreeHelper.MaximumCheckBoxes: 1 sends slider 1 only, 2 adds
        ' slider 2, and 3 adds slider 3. Any other count sends nothing but still restarts the 10
        ' ms window below.
        Select Case TreeHelper.MaximumCheckBoxes
            Case 1
                device.SendCommand("!M " & trkR2S1.Value.ToString)
            Case 2
                device.SendCommand("!M " & trkR2S1.Value.ToString & " " & trkR2S2.Value.ToString)
            Case 3
                device.SendCommand("!M " & trkR2S1.Value.ToString & " " & trkR2S2.Value.ToString & " " & trkR2S3.Value.ToString)
        End Select
        lastSliderSend = DateTime.Now
    End Sub

    ''' <summary>
    ''' Zeroes the three sliders and sends the zero command if the send gates allow it.
    ''' </summary>
    Private Sub ResetSliders()
        SendSliderCommand(True)
    End Sub


    'Add support for slider
    Private Sub SetSliderValue(ByVal value As Integer, ByVal sendCommand As Boolean, Optional ByVal isJoin As Boolean = False)

        ' Clamps to slider 1's range before assigning, because a TrackBar rejects values outside
        ' it. With a range of -1000 to 1000, 1500 becomes 1000 and the text box shows 1000.
        If value > trkR2S1.Maximum Then value = trkR2S1.Maximum
        If value < trkR2S1.Minimum Then value = trkR2S1.Minimum

        trkR2S1.Value = value
        txtR2S1Value.Text = value.ToString

        ' With Join on, the value is copied to sliders 2 and 3 with isJoin set, which stops them
        ' from copying back and recursing. Each nested call may send; slider 3 is updated after
        ' slider 2's send, and the 10 ms throttle can drop the sends that follow, so
        ' timerMotorCommand's tick sends the current positions later.
        If Not isJoin And chkJoin.Checked Then
            SetSlider2Value(value, sendCommand, True)
            SetSlider3Value(value, sendCommand, True)
        End If

        If sendCommand Then SendSliderCommand()
    End Sub

    Private Sub btnR2S1MinusMinus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        btnR2S1MinusMinus.Click
        ' The button acts only while above the minimum, and an overshoot is clamped: with a
        ' LargeChange of 100, a value of -950 lands on -1000, not -1050.
        If trkR2S1.Value > trkR2S1.Minimum Then SetSliderValue(trkR2S1.Value - trkR2S1.LargeChange, True)
    End Sub

    Private Sub btnR2S1Minus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        btnR2S1Minus.Click
        If trkR2S1.Value > trkR2S1.Minimum Then SetSliderValue(trkR2S1.Value - trkR2S1.SmallChange, True)
    End Sub

    Private Sub btnR2S1PlusPlus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        btnR2S1PlusPlus.Click
        If trkR2S1.Value < trkR2S1.Maximum Then SetSliderValue(trkR2S1.Value + trkR2S1.LargeChange, True)
    End Sub

    Private Sub btnR2S1Plus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        btnR2S1Plus.Click
        If trkR2S1.Value < trkR2S1.Maximum Then SetSliderValue(trkR2S1.Value + trkR2S1.SmallChange, True)
    End Sub

    Private Sub btnR2S1Stop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        btnR2S1Stop.Click
        SetSliderValue(0, True)
    End Sub

    Private Sub trkR2S1_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trkR2S1.Scroll
        SetSliderValue(trkR2S1.Value, True)
    End Sub

    ''' <summary>
    ''' Valid text goes through SetSliderValue, whose clamping rewrites the box (typing 1500 shows
    ''' 1000); unparsable text is replaced with the slider's current value and nothing is sent.
    ''' </summary>
    Private Sub txtR2S1ValueUpdate()
        Dim value As Integer
        If Integer.TryParse(txtR2S1Value.Text, value) Then
            SetSliderValue(value, True)
        Else
            txtR2S1Value.Text = trkR2S1.Value.ToString
        End If
    End Sub

    Private Sub txtR2S1Value_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtR2S1Value.Enter
        txtR2S1Value.SelectAll()
    End Sub

    Private Sub txtR2S1Value_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtR2S1Value.Leave
        txtR2S1ValueUpdate()
    End Sub

    ''' <summary>
    ''' Enter commits the typed value without leaving the box; leaving the box commits it too.
    ''' </summary>
    Private Sub txtR2S1Value_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtR2S1Value.KeyPress
        If e.KeyChar = vbCr Then
            txtR2S1ValueUpdate()
            txtR2S1Value.SelectAll()
            e.Handled = True
        End If
    End Sub

    'Add support for slider 2
    Private Sub SetSlider2Value(ByVal value As Integer, ByVal sendCommand As Boolean, Optional ByVal isJoin As Boolean = False)

        ' Same clamping, join and send as SetSliderValue, but Join mirrors onto sliders 1 and 3.
        If value > trkR2S2.Maximum Then value = trkR2S2.Maximum
        If value < trkR2S2.Minimum Then value = trkR2S2.Minimum

        trkR2S2.Value = value
        txtR2S2Value.Text = value.ToString

        If Not isJoin And chkJoin.Checked Then
            SetSliderValue(value, sendCommand, True)
            SetSlider3Value(value, sendCommand, True)
        End If

        If sendCommand Then SendSliderCommand()
    End Sub

    Private Sub btnR2S2MinusMinus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        btnR2S2MinusMinus.Click
        If trkR2S2.Value > trkR2S2.Minimum Then SetSlider2Value(trkR2S2.Value - trkR2S2.LargeChange, True)
    End Sub

    Private Sub btnR2S2Minus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnR2S2Minus.Click
        If trkR2S2.Value > trkR2S2.Minimum Then SetSlider2Value(trkR2S2.Value - trkR2S2.SmallChange, True)
    End Sub

    Private Sub btnR2S2PlusPlus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        btnR2S2PlusPlus.Click
        If trkR2S2.Value < trkR2S2.Maximum Then SetSlider2Value(trkR2S2.Value + trkR2S2.LargeChange, True)
    End Sub

    Private Sub btnR2S2Plus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnR2S2Plus.Click
        If trkR2S2.Value < trkR2S2.Maximum Then SetSlider2Value(trkR2S2.Value + trkR2S2.SmallChange, True)
    End Sub

    Private Sub btnR2S2Stop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnR2S2Stop.Click
        SetSlider2Value(0, True)
    End Sub

    Private Sub trkR2S2_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trkR2S2.Scroll
        SetSlider2Value(trkR2S2.Value, True)
    End Sub

    Private Sub txtR2S2ValueUpdate()
        Dim value As Integer
        If Integer.TryParse(txtR2S2Value.Text, value) Then
            SetSlider2Value(value, True)
        Else
            txtR2S2Value.Text = trkR2S2.Value.ToString
        End If
    End Sub

    Private Sub txtR2S2Value_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtR2S2Value.Enter
        txtR2S2Value.SelectAll()
    End Sub

    Private Sub txtR2S2Value_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtR2S2Value.Leave
        txtR2S2ValueUpdate()
    End Sub

    Private Sub txtR2S2Value_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtR2S2Value.KeyPress
        If e.KeyChar = vbCr Then
            txtR2S2ValueUpdate()
            txtR2S2Value.SelectAll()
            e.Handled = True
        End If
    End Sub


    'Add support for slider 3
    Private Sub SetSlider3Value(ByVal value As Integer, ByVal sendCommand As Boolean, Optional ByVal isJoin As Boolean = False)

        ' Same as the other setters, mirroring onto sliders 1 and 2 when Join is on.
        If value > trkR2S3.Maximum Then value = trkR2S3.Maximum
        If value < trkR2S3.Minimum Then value = trkR2S3.Minimum

        trkR2S3.Value = value
        txtR2S3Value.Text = value.ToString

        If Not isJoin And chkJoin.Checked Then
            SetSliderValue(value, sendCommand, True)
            SetSlider2Value(value, sendCommand, True)
        End If

        If sendCommand Then SendSliderCommand()
    End Sub

    Private Sub btnR2S3MinusMinus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        btnR2S3MinusMinus.Click
        If trkR2S3.Value > trkR2S3.Minimum Then SetSlider3Value(trkR2S3.Value - trkR2S3.LargeChange, True)
    End Sub

    Private Sub btnR2S3Minus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnR2S3Minus.Click
        If trkR2S3.Value > trkR2S3.Minimum Then SetSlider3Value(trkR2S3.Value - trkR2S3.SmallChange, True)
    End Sub

    Private Sub btnR2S3PlusPlus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        btnR2S3PlusPlus.Click
        If trkR2S3.Value < trkR2S3.Maximum Then SetSlider3Value(trkR2S3.Value + trkR2S3.LargeChange, True)
    End Sub

    Private Sub btnR2S3Plus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnR2S3Plus.Click
        If trkR2S3.Value < trkR2S3.Maximum Then SetSlider3Value(trkR2S3.Value + trkR2S3.SmallChange, True)
    End Sub

    Private Sub btnR2S3Stop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnR2S3Stop.Click
        SetSlider3Value(0, True)
    End Sub

    Private Sub trkR2S3_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trkR2S3.Scroll
        SetSlider3Value(trkR2S3.Value, True)
    End Sub

    Private Sub txtR2S3ValueUpdate()
        Dim value As Integer
        If Integer.TryParse(txtR2S3Value.Text, value) Then
            SetSlider3Value(value, True)
        Else
            txtR2S3Value.Text = trkR2S3.Value.ToString
        End If
    End Sub

    Private Sub txtR2S3Value_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtR2S3Value.Enter
        txtR2S3Value.SelectAll()
    End Sub

    Private Sub txtR2S3Value_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtR2S3Value.Leave
        txtR2S3ValueUpdate()
    End Sub

    Private Sub txtR2S3Value_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtR2S3Value.KeyPress
        If e.KeyChar = vbCr Then
            txtR2S3ValueUpdate()
            txtR2S3Value.SelectAll()
            e.Handled = True
        End If
    End Sub

#End Region


#Region "Field value update loop"

    Private _isTestingEnvironment As System.Nullable(Of Boolean)

    ''' <summary>
    ''' Computed once and cached in _isTestingEnvironment by comparing the upper-cased machine name
    ''' with a fixed name; when true, the motor timer never sends.
    ''' </summary>
    Public ReadOnly Property IsTestingEnvironment() As Boolean
        Get
            If IsNothing(_isTestingEnvironment) Then
                _isTestingEnvironment = My.Computer.Name.ToUpper = "Z5070"
            End If
            Return _isTestingEnvironment
        End Get
    End Property

    ''' <summary>
    ''' Either flag makes SendSliderCommand return before resetting or sending.
    ''' </summary>
    Private isInCalibration As Boolean
    Private isScriptUpdate As Boolean

    ''' <summary>
    ''' Periodic resend of the slider positions, skipped on the testing machine; SendSliderCommand's
    ''' own gates and throttle still apply.
    ''' </summary>
    Private Sub timerMotorCommand_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        timerMotorCommand.Tick
        If IsTestingEnvironment Then Exit Sub
        SendSliderCommand()
    End Sub

#End Region


#Region "Joystick support"

    ''' <summary>
    ''' The joystick configuration window is shown modeless and owned by this form; a second click
    ''' only brings it to focus.
    ''' </summary>
    Private Sub btnConfigJoystick_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
     btnConfigJoystick.Click
        If joystickConfig.Visible Then
            joystickConfig.Focus()
        Else
            joystickConfig.Show(Me)
        End If
    End Sub

    ''' <summary>
    ''' The position type is compared with the dropdown indexes, so each slider follows whichever
    ''' axis is selected in its dropdown. Values are applied only while the joystick is enabled, the
    ''' slider is enabled and the value differs, which avoids a send for every unchanged reading.
    ''' </summary>
    Private Sub joystickConfig_AdjustedPosChanged(ByVal posType As JoystickPositionType, ByVal value As Integer) Handles _
        joystickConfig.AdjustedPosChanged
        If posType = joystickConfig.ddlJoystickSlider1.SelectedIndex Then
            If chkEnableJoystick.Checked AndAlso trkR2S1.Enabled AndAlso trkR2S1.Value <> value Then
                SetSliderValue(value, True)
            End If
        End If
        ' Slider 2 is left alone while Join is on because slider 1 already copies its value there;
        ' no branch drives slider 3.
        If posType = joystickConfig.ddlJoystickSlider2.SelectedIndex AndAlso Not chkJoin.Checked Then
            If chkEnableJoystick.Checked AndAlso trkR2S2.Enabled AndAlso trkR2S2.Value <> value Then
                SetSlider2Value(value, True)
            End If
        End If
    End Sub

#End Region


#Region "firmware update"

    ''' <summary>
    ''' The port name is read before disconnecting so the dialog gets it; the modal dialog runs
    ''' while the device is disconnected, and the connection is restored when it closes.
    ''' </summary>
    Private Sub btnUpdateFirmware_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        btnUpdateFirmware.Click
        Dim frm As New frmUpdateFirmware
        frm.RoborunForm = Me
        If device.CurrentPort IsNot Nothing Then frm.portName = device.CurrentPort.PortName

        isUpdatingFirmware = True
        device.Disconnect()

        'Select and send firmware image
        frm.ShowDialog(Me)

        isUpdatingFirmware = False
        device.Connect()
    End Sub

    Private Sub btnUpdateFirmwareUSB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        btnUpdateFirmwareUSB.Click
        ' The configured loader path may contain %ApplicationPath%, which is replaced with the
        ' folder of the running executable.
        Dim curAppFile As New FileInfo(Application.ExecutablePath)
        Dim dfuPath As String = My.Settings.DFULoaderPath.Replace("%ApplicationPath%", curAppFile.DirectoryName)

        If Not File.Exists(dfuPath) Then
            MsgBox("The DFULoader utility not found:" & ControlChars.NewLine & dfuPath)
            Exit Sub
        End If

        If MsgBoxResult.Ok <> MsgBox("The controller will now restart in USB Device Firmware Updgrade (DFU) mode." & ControlChars.NewLine & "The DFULoader utility will launch automatically to perform the update.", MsgBoxStyle.OkCancel) Then
            Exit Sub
        End If

        ' Sends the fixed DFU command, then waits 500 ms before launching the loader, which runs
        ' as a separate process that is not waited on.
        device.SendCommand("%dfu 321654987")
        System.Threading.Thread.Sleep(500)

        Dim usbLoader As New System.Diagnostics.Process
        usbLoader.StartInfo.FileName = dfuPath
        usbLoader.StartInfo.Arguments = ""
        usbLoader.StartInfo.UseShellExecute = False
        usbLoader.StartInfo.CreateNoWindow = False
        usbLoader.Start()
    End Sub

#End Region

    ''' <summary>
    ''' Needs a connected port, whose name is handed to the update dialog; the device is
    ''' disconnected while the modal dialog runs and reconnected after it closes.
    ''' </summary>
    Private Sub btnUpdateControllerLogic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateControllerLogic.Click
        If MsgBoxResult.Ok <> MsgBox("Make sure that the controller is powered solely via the Power Control connection", MsgBoxStyle.OkCancel) Then Exit Sub

        If device.CurrentPort Is Nothing Then
            MsgBox("Device not connected.")
            Exit Sub
        End If

        Dim frm As New frmUpdateLogic
        frm.RoborunForm = Me
        frm.Text = "Update Controller Logic"
        frm.FilePrefix = "C"
        frm.ErrorMessage = "Invalid Control Logic update file."
        frm.DevicePortName = device.CurrentPort.PortName
        frm.Num = 2

        isUpdatingFirmware = True
        device.Disconnect()

        'Select and send firmware image
        frm.ShowDialog(Me)

        isUpdatingFirmware = False
        device.Connect()

        System.Threading.Thread.Sleep(50)
        ' After reconnecting, two escape-plus-carriage-return sequences are sent 50 ms apart.
        device.SendCommand(Chr(27) & vbCr)
        System.Threading.Thread.Sleep(50)
        device.SendCommand(Chr(27) & vbCr)

    End Sub

    ''' <summary>
    ''' Same sequence as the controller logic update with its own prefix, message and Num; unlike
    ''' that handler, a missing port also disables this button.
    ''' </summary>
    Private Sub btnUpdatePowerLogic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdatePowerLogic.Click
        If MsgBoxResult.Ok <> MsgBox("Make sure that the controller is powered solely via the Power Control connection", MsgBoxStyle.OkCancel) Then Exit Sub

        If device.CurrentPort Is Nothing Then
            btnUpdatePowerLogic.Enabled = False
            MsgBox("Device not connected.")
            Exit Sub
        End If

        Dim frm As New frmUpdateLogic
        frm.RoborunForm = Me
        frm.Text = "Update Controller Model Logic"
        frm.FilePrefix = "P"
        frm.ErrorMessage = "Invalid Controller Model Logic update file."
        frm.DevicePortName = device.CurrentPort.PortName
        frm.Num = 1

        isUpdatingFirmware = True
        device.Disconnect()

        'Select and send firmware image
        frm.ShowDialog(Me)

        isUpdatingFirmware = False
        device.Connect()

        System.Threading.Thread.Sleep(50)
        device.SendCommand(Chr(27) & vbCr)
        System.Threading.Thread.Sleep(50)
        device.SendCommand(Chr(27) & vbCr)

    End Sub

    ''' <summary>
    ''' Each tick sends the same query command.
    ''' </summary>
    Private Sub timerCheckController_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerCheckController.Tick
        device.SendCommand("?trn")
    End Sub
End Class
