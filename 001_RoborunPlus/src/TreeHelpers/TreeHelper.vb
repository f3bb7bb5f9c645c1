Imports System.IO
Imports LidorSystems.IntegralUI.Lists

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
        ''' Loads a configuration menu from a stream. An empty stream (unknown board) leaves the
        ''' tree empty with no TreeConfig in its Tag.
        ''' </summary>
        Public Shared Sub LoadTree(ByVal tree As TreeView, ByVal stream As Stream)
            ClearTree(tree)
            If stream.Length = 0 Then Exit Sub
            Throw New NotImplementedException("R3: loading configuration menus from Trees/*.xml")
        End Sub

        Private Shared Sub ClearTree(ByVal tree As TreeView)
            tree.SuspendUpdate()
            tree.Nodes.Clear()
            tree.Tag = Nothing
            tree.ResumeUpdate()
        End Sub

        Public Shared Sub SetupTree(ByVal tree As TreeView, ByVal listener As TreeCommandListener)
            Throw New NotImplementedException("R3: node editors and command listener of a loaded tree")
        End Sub

        Public Shared Sub SetMaximumCheckBoxes(ByVal tree As TreeView, ByVal count As Integer)
            Throw New NotImplementedException("R3: motor channel check boxes of a loaded tree")
        End Sub

        Public Shared Function GetRequestCommands(ByVal tree As TreeView) As List(Of String)
            Throw New NotImplementedException("R5: request commands of the configuration tree")
        End Function

        Public Shared Function GetSetCommands(ByVal tree As TreeView, ByVal updatedOnly As Boolean, ByVal includeChildren As Boolean) As List(Of String)
            Throw New NotImplementedException("R6: set commands of the configuration tree")
        End Function

        Public Shared Function GetDataTree(ByVal tree As TreeView) As TextValueTree
            Throw New NotImplementedException("R7: profile data of the configuration tree")
        End Function

        Public Shared Sub UpdateTreeWithData(ByVal tree As TreeView, ByVal data As TextValueTree)
            Throw New NotImplementedException("R7: loading profile data into the configuration tree")
        End Sub

        Public Shared Function GetNodeStringValue(ByVal node As TreeNode) As String
            Throw New NotImplementedException("R10: I/O names read from the tree")
        End Function

        Public Shared Sub SetNodeChanged(ByVal node As TreeNode, ByVal changed As Boolean)
            Throw New NotImplementedException("R10: I/O names read from the tree")
        End Sub

        Public Shared Sub SetNodeText(ByVal node As TreeNode, ByVal text As String, ByVal markChanged As Boolean)
            Throw New NotImplementedException("R10: I/O names written to the tree")
        End Sub
    End Class
End Namespace
