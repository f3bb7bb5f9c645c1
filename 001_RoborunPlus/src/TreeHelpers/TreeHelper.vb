Imports System.IO
Imports System.Xml.Serialization
Imports LidorSystems.IntegralUI.Lists
Imports RoborunPlus.TreeHelpers.Controls

Namespace TreeHelpers
    ''' <summary>
    ''' Loads the configuration menu trees and reads commands and values out of them.
    ''' </summary>
    Public Class TreeHelper

        Private Shared _maximumCheckBoxes As Integer = 0
        ''' <summary>
        ''' Number of motor channels that the power board offers (enabled sliders); the number of
        ''' values in the !M command follows it.
        ''' </summary>
        Public Shared ReadOnly Property MaximumCheckBoxes() As Integer
            Get
                Return _maximumCheckBoxes
            End Get
        End Property

        ''' <summary>
        ''' Splits a reply such as "12:-3::x" at the separator. Each piece becomes its integer
        ''' value, or Nothing when it is empty or not a number, so positions are kept. An empty or
        ''' missing reply gives an empty list.
        ''' </summary>
        Public Shared Function SplitIntegerArgs(ByVal args As String, ByVal separator As String) As List(Of Integer?)
            Dim result As New List(Of Integer?)
            If String.IsNullOrEmpty(args) Then Return result
            For Each s As String In args.Split(New String() {separator}, StringSplitOptions.None)
                Dim value As Integer
                If Integer.TryParse(s.Trim(), value) Then
                    result.Add(value)
                Else
                    result.Add(Nothing)
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Loads a configuration menu file into the tree. A missing file leaves the tree empty
        ''' with no TreeConfig in its Tag.
        ''' </summary>
        Public Shared Sub LoadTree(ByVal tree As TreeView, ByVal fileName As String)
            If Not File.Exists(fileName) Then
                ClearTree(tree)
                Exit Sub
            End If
            Using fs As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                LoadTree(tree, fs)
            End Using
        End Sub

        ''' <summary>
        ''' Loads a configuration menu (Trees/*.xml) from a stream: the root's TreeConfig section
        ''' goes to tree.Tag and each Node element becomes a tree node. A node with a TagString
        ''' ("index;label template;display template;editor;lookup;min or default;max;code;extra")
        ''' gets a NodeConfig with its Command in its Tag and the editor that the TagString names,
        ''' and shows its label template. An empty stream (unknown board) leaves the tree empty
        ''' with no TreeConfig in its Tag.
        ''' </summary>
        Public Shared Sub LoadTree(ByVal tree As TreeView, ByVal stream As Stream)
            ClearTree(tree)
            If stream.Length = 0 Then Exit Sub
            Dim root As XElement = XDocument.Load(stream).Root
            Dim lookups As New Dictionary(Of String, XElement)
            For Each lookup As XElement In root.Elements("Lookups").Elements("Lookup")
                lookups(lookup.@Name) = lookup
            Next

            tree.SuspendUpdate()
            For Each element As XElement In root.Elements("Node")
                tree.Nodes.Add(CreateNode(element, lookups))
            Next
            ' A range editor shows the nodes that its TagString's extra field names by index:
            ' "0/140,160,180" is input 0 with its min, center and max in nodes 140, 160 and 180.
            Dim byIndex As New Dictionary(Of String, TreeNode)
            For Each node As TreeNode In AllNodes(tree.Nodes)
                If node.TagString <> "" Then byIndex(node.TagString.Split(";"c)(0)) = node
            Next
            For Each node As TreeNode In AllNodes(tree.Nodes)
                If TypeOf node.Control Is NodeRangeEditor Then
                    Dim extra() As String = node.TagString.Split(";"c)(8).Split("/"c)
                    Dim nodes() As INodeControl = extra(1).Split(","c).Select(Function(i) CType(byIndex(i).Control, INodeControl)).ToArray()
                    CType(node.Control, NodeRangeEditor).SetInput(CInt(extra(0)), nodes)
                End If
            Next

            Dim configElement As XElement = root.Element("TreeConfig")
            If configElement Is Nothing Then
                tree.Tag = New TreeConfig
            Else
                tree.Tag = New XmlSerializer(GetType(TreeConfig)).Deserialize(configElement.CreateReader())
            End If
            tree.ResumeUpdate()
        End Sub

        Private Shared Function CreateNode(ByVal element As XElement, ByVal lookups As Dictionary(Of String, XElement)) As TreeNode
            Dim node As New TreeNode(element.@Text)
            node.TagString = If(element.@TagString, "")
            If node.TagString <> "" Then
                Dim fields() As String = node.TagString.Split(";"c)
                Dim config As New NodeConfig
                config.Label = fields(1)
                config.Command = New DeviceCommand
                config.Command.CommandText = If(element.@Command, "")
                node.Tag = config
                node.Text = config.Label.Replace("%Control%", "").Trim()
                node.Control = CreateControl(fields, lookups)
            End If
            For Each child As XElement In element.Elements("Node")
                node.Nodes.Add(CreateNode(child, lookups))
            Next
            Return node
        End Function

        ''' <summary>The editor that a TagString names; combo boxes start at its default value.</summary>
        Private Shared Function CreateControl(ByVal fields() As String, ByVal lookups As Dictionary(Of String, XElement)) As Control
            Dim texts As New List(Of String)
            Dim values As New List(Of String)
            If lookups.ContainsKey(fields(4)) Then
                For Each item As XElement In lookups(fields(4)).Elements("Item")
                    texts.Add(item.@Text)
                    values.Add(item.@Value)
                Next
            End If
            Select Case fields(3)
                Case "NodeTextBox"
                    Return New NodeTextBox(CInt(fields(5)), CInt(fields(6)))
                Case "NodeStringTextBox"
                    Return New NodeStringTextBox()
                Case "NodeComboBox"
                    Return New NodeComboBox(texts, values) With {.Value = fields(5)}
                Case "NodeCheckComboBox"
                    Return New NodeCheckComboBox(texts, values, fields(8).Split(","c)) With {.Value = fields(5)}
                Case "NodeRangeEditor"
                    Dim type As RangeEditorType = If(fields(4).StartsWith("PIN"), RangeEditorType.PulseInput, RangeEditorType.AnalogInput)
                    Return New NodeRangeEditor(type, CInt(fields(5)), CInt(fields(6)))
            End Select
            Return Nothing
        End Function

        ''' <summary>Every node of the collection and of their children, depth first.</summary>
        Friend Shared Iterator Function AllNodes(ByVal nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
            For Each node As TreeNode In nodes
                Yield node
                For Each child As TreeNode In AllNodes(node.Nodes)
                    Yield child
                Next
            Next
        End Function

        Private Shared Sub ClearTree(ByVal tree As TreeView)
            tree.SuspendUpdate()
            tree.Nodes.Clear()
            tree.Tag = Nothing
            tree.ResumeUpdate()
        End Sub

        ''' <summary>Hands the loaded tree to the listener that applies the controller's replies to it.</summary>
        Public Shared Sub SetupTree(ByVal tree As TreeView, ByVal listener As TreeCommandListener)
            listener.Tree = tree
        End Sub

        ''' <summary>
        ''' Shows as many motor channel check boxes in the tree's editors as the power unit has
        ''' channels; the number of values in the !M command follows it.
        ''' </summary>
        Public Shared Sub SetMaximumCheckBoxes(ByVal tree As TreeView, ByVal count As Integer)
            _maximumCheckBoxes = count
            For Each node As TreeNode In AllNodes(tree.Nodes)
                If TypeOf node.Control Is NodeCheckComboBox Then CType(node.Control, NodeCheckComboBox).MaximumCheckBoxes = count
            Next
        End Sub

        ''' <summary>
        ''' The read commands of the tree's values: one "~NAME" per configuration name, whose reply
        ''' carries every channel. The nodes then wait for that reply (TreeCommandListener).
        ''' </summary>
        Public Shared Function GetRequestCommands(ByVal tree As TreeView) As List(Of String)
            Dim commands As New List(Of String)
            For Each node As TreeNode In AllNodes(tree.Nodes)
                Dim config As NodeConfig = TryCast(node.Tag, NodeConfig)
                If config Is Nothing OrElse config.Command.CommandText = "" Then Continue For
                config.IsRequested = True
                If Not commands.Contains("~" & config.Command.Name) Then commands.Add("~" & config.Command.Name)
            Next
            Return commands
        End Function

        ''' <summary>
        ''' The write commands "^NAME [channel] value" of the nodes that hold a value, only of the
        ''' changed ones when updatedOnly, of the children too when includeChildren. The nodes are
        ''' then no longer marked changed.
        ''' </summary>
        Public Shared Function GetSetCommands(ByVal tree As TreeView, ByVal updatedOnly As Boolean, ByVal includeChildren As Boolean) As List(Of String)
            Dim commands As New List(Of String)
            Dim nodes As IEnumerable(Of TreeNode) = tree.Nodes
            If includeChildren Then nodes = AllNodes(tree.Nodes)
            For Each node As TreeNode In nodes
                Dim config As NodeConfig = TryCast(node.Tag, NodeConfig)
                Dim value As String = GetNodeStringValue(node)
                If config Is Nothing OrElse config.Command.CommandText = "" OrElse value = "" Then Continue For
                If updatedOnly AndAlso Not CType(node.Control, INodeControl).IsChanged Then Continue For
                commands.Add("^" & config.Command.CommandText & " " & value)
                SetNodeChanged(node, False)
            Next
            Return commands
        End Function

        ''' <summary>The text and editor value of every node, for a profile file.</summary>
        Public Shared Function GetDataTree(ByVal tree As TreeView) As TextValueTree
            Dim data As New TextValueTree
            AddData(data, tree.Nodes)
            Return data
        End Function

        Private Shared Sub AddData(ByVal data As TextValueTree, ByVal nodes As TreeNodeCollection)
            For Each node As TreeNode In nodes
                Dim child As New TextValueTree With {.Text = node.Text, .Value = GetNodeStringValue(node)}
                AddData(child, node.Nodes)
                data.Nodes.Add(child)
            Next
        End Sub

        ''' <summary>
        ''' Puts a profile's values into the nodes of the same texts, marked changed so that Save to
        ''' Controller sends them. Nodes the profile does not have keep their values.
        ''' </summary>
        Public Shared Sub UpdateTreeWithData(ByVal tree As TreeView, ByVal data As TextValueTree)
            If data IsNot Nothing Then UpdateNodes(tree.Nodes, data)
        End Sub

        Private Shared Sub UpdateNodes(ByVal nodes As TreeNodeCollection, ByVal data As TextValueTree)
            Dim unused As New List(Of TextValueTree)(data.Nodes)
            For Each node As TreeNode In nodes
                Dim item As TextValueTree = unused.FirstOrDefault(Function(d) d.Text = node.Text)
                If item Is Nothing Then Continue For
                unused.Remove(item)
                If item.Value <> "" OrElse GetNodeStringValue(node) <> "" Then SetNodeText(node, item.Value, True)
                UpdateNodes(node.Nodes, item)
            Next
        End Sub

        ''' <summary>The value of the node's editor; "" for a node without one.</summary>
        Public Shared Function GetNodeStringValue(ByVal node As TreeNode) As String
            If TypeOf node.Control Is INodeControl Then Return CType(node.Control, INodeControl).Value
            Return ""
        End Function

        Public Shared Sub SetNodeChanged(ByVal node As TreeNode, ByVal changed As Boolean)
            If TypeOf node.Control Is INodeControl Then CType(node.Control, INodeControl).IsChanged = changed
        End Sub

        ''' <summary>Puts a value into the node's editor, marked changed or not.</summary>
        Public Shared Sub SetNodeText(ByVal node As TreeNode, ByVal text As String, ByVal markChanged As Boolean)
            If Not TypeOf node.Control Is INodeControl Then Exit Sub
            CType(node.Control, INodeControl).Value = text
            CType(node.Control, INodeControl).IsChanged = markChanged
        End Sub
    End Class
End Namespace
