''' <summary>
''' Rules the start path and the Run tab rest on: an unknown board leaves empty menu trees
''' without a TreeConfig, replies split into integers keep their positions, and the chart feeder
''' claims only the replies to its own repeating query.
''' </summary>
Public Class BoardTreeAndChartTests

    <Xunit.Fact>
    Public Sub UnknownBoardLeavesAnEmptyTreeAndRepliesSplitByPosition()
        Dim tree As New LidorSystems.IntegralUI.Lists.TreeView
        tree.Nodes.Add(New LidorSystems.IntegralUI.Lists.TreeNode("Digital Inputs"))
        tree.Tag = New RoborunPlus.TreeHelpers.TreeConfig
        RoborunPlus.TreeHelpers.TreeHelper.LoadTree(tree, New System.IO.MemoryStream())
        Xunit.Assert.Equal(0, tree.Nodes.Count)
        Xunit.Assert.Null(tree.Tag)
        tree.Tag = New RoborunPlus.TreeHelpers.TreeConfig
        RoborunPlus.TreeHelpers.TreeHelper.LoadTree(tree, System.IO.Path.Combine(System.IO.Path.GetTempPath(), "no-such-board.xml"))
        Xunit.Assert.Null(tree.Tag)

        Xunit.Assert.Equal(New Integer?() {12, Nothing, Nothing, -3},
                           RoborunPlus.TreeHelpers.TreeHelper.SplitIntegerArgs("12::x:-3", ":").ToArray())
        ' No reply yet (PopLastCommandAndClear gives ""): nothing to show, so no box is greyed.
        Xunit.Assert.Empty(RoborunPlus.TreeHelpers.TreeHelper.SplitIntegerArgs("", ":"))
    End Sub

    <Xunit.Fact>
    Public Sub ChartFeederQueriesChosenValuesAndClaimsOnlyTheirReplies()
        Dim chart As New AxSTRIPLib.AxStrip
        Dim feeder As New RoborunPlus.ChartHelpers.ChartFeeder
        Dim config As New RoborunPlus.TreeHelpers.PowerBoardConfig
        config.Captures.Add(New RoborunPlus.TreeHelpers.PowerBoardCapture("Amps 2", "A", 2))
        feeder.SetChart(chart)
        feeder.SetChannelCapture(3, "Amps 2")
        feeder.SetConfiguration(New RoborunPlus.TreeHelpers.PowerBoardConfig, config)
        feeder.ShowAnalogInputs = True
        feeder.UpdateQueryString()
        Xunit.Assert.Equal("?AI_?A_# 100", feeder.QueryString)

        ' Board handshake replies must go on to the main form's handlers.
        Xunit.Assert.False(feeder.ProcessCommand("TRN=RCB500:HDC24"))
        Xunit.Assert.False(feeder.ProcessCommand("PI=1:2"))
        Xunit.Assert.True(feeder.ProcessCommand("AI=1:2"))
        feeder.IsRecording = True
        Xunit.Assert.True(feeder.ProcessCommand("A=10:25"))
        feeder.Flush()
        feeder.Flush()
        Xunit.Assert.Equal(1, chart.SampleCount)
    End Sub
End Class
