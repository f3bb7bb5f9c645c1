Imports System.IO
Imports Forms = System.Windows.Forms
Imports LidorSystems.IntegralUI.Lists
Imports RoborunPlus.TreeHelpers
Imports RoborunPlus.TreeHelpers.Controls
Imports Xunit

''' <summary>
''' The configuration menus and their values: the shipped tree files give the
''' board configuration that the main form reads and a node editor for each value; the trees' read
''' and write commands, the replies that fill them, and the profile saved to disk.
''' </summary>
Public Class ConfigTreeTests

    ''' <summary>
    ''' Builds a tree from the XML file named after the board model in the Trees folder next to the
    ''' test binaries. LoadTree leaves the parsed TreeConfig in the tree's Tag, and the tests read
    ''' it from there.
    ''' </summary>
    Friend Shared Function LoadShipped(ByVal model As String) As TreeView
        Dim tree As New TreeView
        TreeHelper.LoadTree(tree, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Trees", model & ".xml"))
        Return tree
    End Function

    <Fact>
    Public Sub ShippedTreesGiveTheBoardConfigAndTheNodeEditors()
        Dim control As TreeView = LoadShipped("RCB200")
        ' Tag is typed Object, so this assignment compiles only with late-bound conversion. The
        ' conversion fails at run time if LoadTree left anything other than a TreeConfig in the
        ' Tag.
        Dim config As TreeConfig = control.Tag
        ' The array literals are compared element by element, so the order matters: digital
        ' inputs, digital outputs, analog inputs, then pulse inputs.
        Assert.Equal({9, 2, 4, 5}, {config.ControlBoardConfig.DigitalInputs, config.ControlBoardConfig.DigitalOutputs,
                                    config.ControlBoardConfig.AnalogInputs, config.ControlBoardConfig.PulseInputs})
        ' A control-board tree still carries a PowerBoardConfig, and its eight status flag
        ' captions come from the same file.
        Assert.Equal(8, config.PowerBoardConfig.StatusFlagCaptions.Count)
        Assert.Equal({"Commands", "Digital Inputs", "Digital Outputs", "Analog Inputs", "Pulse Inputs"},
                     control.Nodes.Select(Function(n) n.Text).ToArray())
        ' AllNodes descends into every nested level. Every node with a non-empty TagString holds a
        ' value and must have an INodeControl editor. Nodes with an empty TagString are only
        ' groups and need none.
        For Each node As TreeNode In TreeHelper.AllNodes(control.Nodes).Where(Function(n) n.TagString <> "")
            Assert.IsAssignableFrom(Of INodeControl)(node.Control)
        Next

        ' Priority 3 starts at the default its TagString gives; "Priority 3:" is its label template.
        Dim priority3 As TreeNode = control.Nodes(0).Nodes(0).Nodes(2)
        ' The stored value and the shown caption differ: the node's value is "3", while its combo
        ' editor shows the caption "None" for that value.
        Assert.Equal("Priority 3:", priority3.Text)
        Assert.Equal("CPRI 3", CType(priority3.Tag, NodeConfig).Command.CommandText)
        Assert.Equal("3", TreeHelper.GetNodeStringValue(priority3))
        Assert.Equal("None", CType(priority3.Control, NodeComboBox).Text)

        ' The check boxes of the motor channels follow the power unit's sliders.
        Dim power As TreeView = LoadShipped("PWR1430")
        Dim powerConfig As PowerBoardConfig = CType(power.Tag, TreeConfig).PowerBoardConfig
        ' The power unit's file names its own control board model, and that model is the RCB200
        ' tree loaded above.
        Assert.Equal("RCB200", powerConfig.ControlBoardModel)
        Assert.False(powerConfig.SDCardSupport)
        ' Only the first slider is enabled for the PWR1430. By the comment above, only the first
        ' motor channel's check box is expected to be offered.
        Assert.Equal({True, False, False}, {powerConfig.Slider1.Enabled, powerConfig.Slider2.Enabled, powerConfig.Slider3.Enabled})
        ' MaximumCheckBoxes is read through the type, so the limit is shared. It is pushed into
        ' the tree's check combo editors and stays set after this test ends.
        TreeHelper.SetMaximumCheckBoxes(control, 1)
        Assert.Equal(1, TreeHelper.MaximumCheckBoxes)
        Dim action As NodeCheckComboBox = control.Nodes(1).Nodes(0).Nodes(1).Control
        Assert.Equal(1, action.MaximumCheckBoxes)
        Assert.True(CType(LoadShipped("PWR2460").Tag, TreeConfig).PowerBoardConfig.SDCardSupport)
    End Sub

    <Fact>
    Public Sub RepliesFillTheRequestedNodesAndChangedNodesAreWritten()
        Dim tree As TreeView = LoadShipped("PWR2460")
        Dim listener As New TreeCommandListener
        ' SetupTree ties the listener to this tree, so that replies passed to the listener can
        ' reach the tree's nodes.
        TreeHelper.SetupTree(tree, listener)
        Dim requests As List(Of String) = TreeHelper.GetRequestCommands(tree)
        Assert.Equal(15, requests.Count)
        ' Fifteen reads cover the whole tree. The curve's five nodes share the single "~SXC" read,
        ' because one reply carries all their positions.
        Assert.Equal(1, requests.Where(Function(r) r = "~SXC").Count())

        ' Each of the five curve nodes takes the value at its channel's position.
        Dim curve As TreeNode = tree.Nodes(2).Nodes(1)
        ' The reply is split at ":" into 0, 20, 40, 60 and 90. The fifth node takes index 4, which
        ' is 90, and True shows the listener claimed the reply.
        Assert.True(listener.ProcessCommand("SXC=0:20:40:60:90", False))
        Assert.Equal("90", TreeHelper.GetNodeStringValue(curve.Nodes(4)))
        ' A reply that no read of the tree asked for (a console "~SXC 2") leaves the nodes alone.
        Assert.False(listener.ProcessCommand("SXC=20", False))
        ' Nodes(0) still holds the first value from the full reply, 0. This shows the lone 20 was
        ' not taken as position one.
        Assert.Equal("0", TreeHelper.GetNodeStringValue(curve.Nodes(0)))
        ' No read of this tree asked for AI, so the listener returns False and does not claim it.
        Assert.False(listener.ProcessCommand("AI=1:2", False))

        ' Right after the replies, nothing is marked changed, so the changed-only list is empty.
        Assert.Empty(TreeHelper.GetSetCommands(tree, True, True))
        TreeHelper.SetNodeText(tree.Nodes(1).Nodes(1).Nodes(0), "77", True)
        CType(curve.Nodes(4).Control, NodeTextBox).Text = "95"
        ' Set commands come out in tree order, with "^" and the channel number taken from the
        ' node's position. The second Amps channel gives "^ALIM 2 77". The fifth curve node (index
        ' 4 + 1) gives "^SXC 5 95". Both a SetNodeText call with True and typing into the editor
        ' count as changes.
        Assert.Equal({"^ALIM 2 77", "^SXC 5 95"}, TreeHelper.GetSetCommands(tree, True, True).ToArray())
        ' Taking the set commands clears the changed marks, so an immediate second call returns
        ' nothing.
        Assert.Empty(TreeHelper.GetSetCommands(tree, True, True))
        ' With False as the first argument, every value node is listed, including the untouched
        ' first curve point.
        Assert.Contains("^SXC 1 0", TreeHelper.GetSetCommands(tree, False, True))

        ' A check combo's value is the action plus 16 times the bits of the checked channels.
        Dim action As TreeNode = LoadShipped("RCB200").Nodes(1).Nodes(2).Nodes(1)
        ' Worked example: 33 = 1 + 16 × 2. The action code is 1, shown as "Safety Stop". The
        ' channel bits are 2 (binary 10), so only the second box is checked.
        TreeHelper.SetNodeText(action, "33", False)
        Dim editor As NodeCheckComboBox = action.Control
        Assert.Equal("Safety Stop", editor.Controls.OfType(Of NodeComboBox)().Single().Text)
        Assert.Equal({False, True, False, False}, editor.Controls.OfType(Of Forms.CheckBox)().Select(Function(c) c.Checked).ToArray())
    End Sub

    <Fact>
    Public Sub ProfileOnDiskPutsItsValuesBackAsChanged()
        Dim tree As TreeView = LoadShipped("RCB200")
        Dim watchdog As TreeNode = tree.Nodes(0).Nodes(1).Nodes(0).Nodes(0)
        TreeHelper.SetNodeText(watchdog, "25", False)
        ' GetDataTree copies the node values into the profile. The watchdog value of 25 is in the
        ' copy before the node is changed below.
        Dim profile As New RoborunPlus.DeviceProfile With {.ControlBoardTree = TreeHelper.GetDataTree(tree)}
        Dim file As New StringWriter
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(RoborunPlus.DeviceProfile))
        ' Serializing to a StringWriter stands in for the file on disk. The round trip proves the
        ' tree data survives XmlSerializer.
        serializer.Serialize(file, profile)

        ' The node is changed to 3 after saving, so restoring 25 can be seen.
        TreeHelper.SetNodeText(watchdog, "3", False)
        profile = serializer.Deserialize(New StringReader(file.ToString()))
        TreeHelper.UpdateTreeWithData(tree, profile.ControlBoardTree)
        Assert.Equal("25", TreeHelper.GetNodeStringValue(watchdog))
        ' UpdateTreeWithData marks the restored nodes as changed. The first four set commands, in
        ' tree order, are the three priorities and the watchdog with its restored 25. Priority 3
        ' keeps its default of 3.
        Assert.Equal({"^CPRI 1 0", "^CPRI 2 1", "^CPRI 3 3", "^RWD 25"}, TreeHelper.GetSetCommands(tree, True, True).Take(4).ToArray())
    End Sub
End Class

''' <summary>
''' The configuration tab through the main window against the simulated controller on
''' /dev/ttyUSB90: a locked controller, I/O names and the range capture. The
''' window's dialogs are answered as a user would: "read configuration?" No, the unlock key from
''' the queue, and Yes to the lock removal.
''' </summary>
<Collection("Serial port")>
Public Class ConfigurationWindowTests
    Implements IDisposable

    Private ReadOnly controller As Process
    Private ReadOnly form As RoborunPlus.Roborun
    ''' <summary>
    ''' This is a WinForms timer, so it ticks on the UI thread whenever messages are pumped: inside
    ''' WaitFor's DoEvents or a modal dialog's loop.
    ''' </summary>
    Private WithEvents answerer As New Forms.Timer With {.Interval = 100}
    ''' <summary>
    ''' Keys are handed out in queue order, one per lock dialog. keysAsked counts them across a
    ''' whole test.
    ''' </summary>
    Private keys As New Queue(Of String)
    Private keysAsked As Integer
    Private messagesShown As Integer
    ''' <summary>
    ''' This is the result given to every message box. Yes confirms the lock removal. A test may set
    ''' it to OK before a dialog that needs it.
    ''' </summary>
    Private messageAnswer As Forms.DialogResult = Forms.DialogResult.Yes

    Public Sub New()
        controller = DeviceConnectionTests.StartController()
        form = New RoborunPlus.Roborun
        ' The private _treesPath is pointed at the shipped trees, with a trailing separator. The
        ' form therefore loads the same files the tree tests use.
        GetType(RoborunPlus.Roborun).GetField("_treesPath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(form, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Trees") & Path.DirectorySeparatorChar)
        ' The answerer starts before Show, so the question asked on connecting is answered instead
        ' of blocking the test.
        answerer.Start()
        form.Show()
        ' The script button becoming enabled is taken as the sign that the controller was
        ' recognized.
        Assert.True(DeviceConnectionTests.WaitFor(Function() form.btnUpdateScript.Enabled, 60), "controller not recognized")
        form.tabMain.SelectedTab = form.TabConfig
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Some tests close the form themselves to flush the settings, so it is closed only if
        ' still open.
        If Not form.IsDisposed Then form.Close()
        answerer.Stop()
        DeviceConnectionTests.StopController(controller)
    End Sub

    Private Sub answerer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles answerer.Tick
        ' Newest first: a message box is answered before the dialog beneath it gets its next key.
        For Each f As Forms.Form In Forms.Application.OpenForms.Cast(Of Forms.Form)().Reverse().ToList()
            If TypeOf f Is RoborunPlus.YesNoForm Then
                ' Setting DialogResult on a modal form closes it with that result.
                f.DialogResult = Forms.DialogResult.No
            ElseIf TypeOf f Is RoborunPlus.ObtainLockKeyForm AndAlso f.Visible AndAlso keys.Count > 0 Then
                keysAsked += 1
                CType(f, RoborunPlus.ObtainLockKeyForm).txtUnlockKey.Text = keys.Dequeue()
                ' Clicked after this tick, so a message box it shows is answered by the next one.
                f.BeginInvoke(New Forms.MethodInvoker(AddressOf CType(f, RoborunPlus.ObtainLockKeyForm).btnOk.PerformClick))
            ElseIf TypeOf f Is RoborunPlus.ChangeLockKeyForm AndAlso f.Visible AndAlso keys.Count > 0 Then
                keysAsked += 1
                Dim key As String = keys.Dequeue()
                CType(f, RoborunPlus.ChangeLockKeyForm).txtLockKey.Text = key
                ' The confirmation box gets the same key, so the change dialog accepts it.
                CType(f, RoborunPlus.ChangeLockKeyForm).txtConfirm.Text = key
                f.BeginInvoke(New Forms.MethodInvoker(AddressOf CType(f, RoborunPlus.ChangeLockKeyForm).btnOk.PerformClick))
            ElseIf f.GetType().Name = "MessageBoxForm" Then
                messagesShown += 1
                f.DialogResult = messageAnswer
                ' Only one message box is answered per tick, and nothing beneath it is touched in
                ' the same tick.
                Exit For
            End If
        Next
    End Sub

    <Fact>
    Public Sub LockedControllerIsReadWithItsKeyAndTheLockIsRemoved()
        ' Writing a distinctive watchdog value straight to the device lets the later read be
        ' recognized by its result.
        form.device.SendCommand("^RWD 42")
        ' A key past the Integer range is refused and asked again.
        keys = New Queue(Of String)({"99999999999", "4242"})
        form.btnAddRemoveLock.PerformClick()
        ' The first key is refused and the dialog asks again, so adding the lock takes two keys.
        Assert.Equal(2, keysAsked)
        keys = New Queue(Of String)({"99999999999", "1111", "4242"})
        messagesShown = 0
        form.btnLoadFromController.PerformClick()
        Dim watchdog As TreeNode = form.treeControlBoard.Nodes(0).Nodes(1).Nodes(0).Nodes(0)
        Assert.True(DeviceConnectionTests.WaitFor(Function() TreeHelper.GetNodeStringValue(watchdog) = "42", 30), "not read")
        ' Reading the locked board asks three more times (oversize, wrong, right), giving 2 + 3 =
        ' 5.
        Assert.Equal(5, keysAsked)
        ' messagesShown was reset before this read, so the 2 counts only the boxes shown during
        ' it.
        Assert.Equal(2, messagesShown)

        keys = New Queue(Of String)({"4242"})
        form.btnAddRemoveLock.PerformClick()
        form.device.SendCommand("~RWD")
        ' Once the lock is removed, a plain "~RWD" query returns 42 without any key.
        ' PopLastCommandAndClear gives "" until that reply arrives.
        Assert.True(DeviceConnectionTests.WaitFor(Function() form.device.PopLastCommandAndClear("RWD") = "42", 30), "still locked")
        Assert.Equal(6, keysAsked)
    End Sub

    <Fact>
    Public Sub IoNameGivenInTheTreeIsTheRunTabCaptionAndIsKept()
        Dim dout1 As TreeNode = form.treeControlBoard.Nodes(2).Nodes(0)
        CType(dout1.Control, NodeStringTextBox).Text = "Horn"
        form.btnSaveToController.PerformClick()
        ' Saving applies the tree's I/O name to the Run tab's first digital output caption.
        Assert.Equal("Horn", form.lstDigitalOutputs.Items(0).Caption)
        form.Close()
        ' Closing the form stores the alias in the settings under the lower-case model and node
        ' name.
        Assert.Contains("rcb200/dout1=Horn", Global.RoborunPlus.My.MySettings.Default.TreeAliasesString)
    End Sub

    <Fact>
    Public Sub ChannelTwoMotorValueIsLoadedAndSaved()
        form.device.SendCommand("^ALIM 2 55")
        form.btnLoadFromController.PerformClick()
        Dim amps2 As TreeNode = form.treePowerBoard.Nodes(1).Nodes(1).Nodes(0)
        Assert.True(DeviceConnectionTests.WaitFor(Function() TreeHelper.GetNodeStringValue(amps2) = "55", 30), "not read")
        CType(amps2.Control, NodeTextBox).Text = "66"
        form.btnSaveToController.PerformClick()
        form.device.SendCommand("~ALIM")
        ' The reply lists both channels. Only the second became 66, and the first keeps 120.
        Assert.True(DeviceConnectionTests.WaitFor(Function() form.device.PopLastCommandAndClear("ALIM") = "120:66", 30), "not saved")
    End Sub

    <Fact>
    Public Sub ResetDefaultsClearsTheIoNames()
        CType(form.treeControlBoard.Nodes(2).Nodes(0).Control, NodeStringTextBox).Text = "Horn"
        form.btnSaveToController.PerformClick()
        Assert.Equal("Horn", form.lstDigitalOutputs.Items(0).Caption)
        ' The factory-defaults confirmation is answered with OK instead of the default Yes.
        messageAnswer = Forms.DialogResult.OK
        form.btnRestoreFactoryDefaults.PerformClick()
        ' Restoring defaults drops the connection. The trees are refilled only after the board is
        ' found again.
        Assert.True(DeviceConnectionTests.WaitFor(Function() form.treeControlBoard.Nodes.Count > 0, 60), "not reconnected")
        Assert.Equal("", TreeHelper.GetNodeStringValue(form.treeControlBoard.Nodes(2).Nodes(0)))
        ' With the name cleared, the caption falls back to the default "DOut1".
        Assert.Equal("DOut1", form.lstDigitalOutputs.Items(0).Caption)
        form.Close()
        Assert.DoesNotContain("Horn", Global.RoborunPlus.My.MySettings.Default.TreeAliasesString)
    End Sub

    <Fact>
    Public Sub RangeCaptureFillsTheThreeNamedNodes()
        Dim ain1 As TreeNode = form.treeControlBoard.Nodes(3).Nodes(0)
        form.treeControlBoard.Nodes(3).Expand()
        ain1.Expand()
        Dim range As TreeNode = ain1.Nodes(2)
        Dim minMax As Forms.Button = range.Control.Controls.OfType(Of Forms.Button)().First(Function(b) b.Text = "Min/Max")
        ' The first click starts the capture and the second stops it.
        minMax.PerformClick()
        Dim until As DateTime = DateTime.Now.AddSeconds(2)
        ' The WaitFor condition only becomes true after the time passes. It is used to pump
        ' messages for two seconds while the capture collects samples, and its result is ignored.
        DeviceConnectionTests.WaitFor(Function() DateTime.Now > until, 30)
        minMax.PerformClick()

        Dim values() As Integer = range.Nodes.Select(Function(n) CInt(TreeHelper.GetNodeStringValue(n))).ToArray()
        Assert.InRange(values(0), 1000, values(2) - 1)
        ' The centre is the integer mean of min and max. For example, min 1201 and max 3000 give a
        ' centre of 2100.
        Assert.Equal((values(0) + values(2)) \ 2, values(1))
        Assert.InRange(values(2), values(0) + 1, 4000)
        ' Only the three captured nodes are marked changed, in the order min, centre, max, for
        ' channel 1.
        Assert.Equal({"^AMIN 1 " & values(0), "^ACTR 1 " & values(1), "^AMAX 1 " & values(2)},
                     TreeHelper.GetSetCommands(form.treeControlBoard, True, True).ToArray())
    End Sub
End Class
