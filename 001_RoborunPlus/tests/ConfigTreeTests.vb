Imports System.IO
Imports LidorSystems.IntegralUI.Lists
Imports RoborunPlus.TreeHelpers
Imports RoborunPlus.TreeHelpers.Controls
Imports Xunit

''' <summary>
''' The configuration menus (R3, R4): the shipped tree files give the board configuration that the
''' main form reads and a node editor for each value.
''' </summary>
Public Class ConfigTreeTests

    Friend Shared Function LoadShipped(ByVal model As String) As TreeView
        Dim tree As New TreeView
        TreeHelper.LoadTree(tree, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Trees", model & ".xml"))
        Return tree
    End Function

    <Fact>
    Public Sub ShippedTreesGiveTheBoardConfigAndTheNodeEditors()
        Dim control As TreeView = LoadShipped("RCB200")
        Dim config As TreeConfig = control.Tag
        Assert.Equal({9, 2, 4, 5}, {config.ControlBoardConfig.DigitalInputs, config.ControlBoardConfig.DigitalOutputs,
                                    config.ControlBoardConfig.AnalogInputs, config.ControlBoardConfig.PulseInputs})
        Assert.Equal(8, config.PowerBoardConfig.StatusFlagCaptions.Count)
        Assert.Equal({"Commands", "Digital Inputs", "Digital Outputs", "Analog Inputs", "Pulse Inputs"},
                     control.Nodes.Select(Function(n) n.Text).ToArray())
        For Each node As TreeNode In TreeHelper.AllNodes(control.Nodes).Where(Function(n) n.TagString <> "")
            Assert.IsAssignableFrom(Of INodeControl)(node.Control)
        Next

        ' Priority 3 starts at the default its TagString gives; "Priority 3:" is its label template.
        Dim priority3 As TreeNode = control.Nodes(0).Nodes(0).Nodes(2)
        Assert.Equal("Priority 3:", priority3.Text)
        Assert.Equal("CPRI 3", CType(priority3.Tag, NodeConfig).Command.CommandText)
        Assert.Equal("3", TreeHelper.GetNodeStringValue(priority3))
        Assert.Equal("None", CType(priority3.Control, NodeComboBox).Text)

        ' The check boxes of the motor channels follow the power unit's sliders.
        Dim power As TreeView = LoadShipped("PWR1430")
        Dim powerConfig As PowerBoardConfig = CType(power.Tag, TreeConfig).PowerBoardConfig
        Assert.Equal("RCB200", powerConfig.ControlBoardModel)
        Assert.False(powerConfig.SDCardSupport)
        Assert.Equal({True, False, False}, {powerConfig.Slider1.Enabled, powerConfig.Slider2.Enabled, powerConfig.Slider3.Enabled})
        TreeHelper.SetMaximumCheckBoxes(control, 1)
        Assert.Equal(1, TreeHelper.MaximumCheckBoxes)
        Dim action As NodeCheckComboBox = control.Nodes(1).Nodes(0).Nodes(1).Control
        Assert.Equal(1, action.MaximumCheckBoxes)
        Assert.True(CType(LoadShipped("PWR2460").Tag, TreeConfig).PowerBoardConfig.SDCardSupport)
    End Sub
End Class
