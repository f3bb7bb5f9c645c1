' Lets the user pick one live remote node from a status bitmap. SetNodes decodes each 32-bit value
' into eight 4-bit node descriptors, keeps only those with the live bit set, and rebinds the
' drop-down while trying to keep the current choice. Refresh sends the "?CL" query to Device. OK
' is enabled only while an item is selected and copies that node's Index into SelectedNode, which
' stays -1 until then.
Imports RoborunPlus.DeviceHelpers

Public Class SelectNodeDialog

    ''' <summary>
    ''' One decoded node holds its index, the live flag from bit 0 and a type name from bits 1 and
    ''' 2. ToString gives text such as "0A - RIOX" for index 10.
    ''' </summary>
    Private Class DeviceNode
        Public Property Index As Integer
        Public Property Type As String
        Public Property IsLive As Boolean
        Public Sub New(ByVal index As Integer, ByVal bit0 As Boolean, ByVal bit1 As Boolean, ByVal bit2 As Boolean, ByVal bit3 As Boolean)
            SetValue(index, bit0, bit1, bit2, bit3)
        End Sub

        ''' <summary>
        ''' With highBits the upper nibble is shifted down so the same four tests apply; for
        ''' example, b = &amp;H35 with highBits yields 3, a live MagSensor.
        ''' </summary>
        Public Sub New(ByVal index As Integer, ByVal b As Byte, ByVal highBits As Boolean)
            If highBits Then
                b = b >> 4
            End If

            Dim bit0 As Boolean = (b And 1) <> 0
            Dim bit1 As Boolean = (b And 2) <> 0
            Dim bit2 As Boolean = (b And 4) <> 0
            Dim bit3 As Boolean = (b And 8) <> 0
            SetValue(index, bit0, bit1, bit2, bit3)
        End Sub

        Public Sub SetValue(ByVal index As Integer, ByVal bit0 As Boolean, ByVal bit1 As Boolean, ByVal bit2 As Boolean, ByVal bit3 As Boolean)

            Me.Index = index
            Me.IsLive = bit0
            Me.Type = "Unknown"
            ' Bits 2 and 1 both clear give RobotARM, only bit 1 gives MagSensor, only bit 2 gives
            ' RIOX, and both set leave Unknown; bit 3 is never read.
            If Not bit2 Then
                If Not bit1 Then
                    Type = "RobotARM"
                Else
                    Type = "MagSensor"
                End If
            Else
                If Not bit1 Then
                    Type = "RIOX"
                End If
            End If
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("{0:X2} - {1}", Index, Type)
        End Function
    End Class

    Private _Device As RoboRunDevice
    <ComponentModel.Browsable(False)> _
    Public Property Device As RoboRunDevice
        Get
            Return _Device
        End Get
        Set(ByVal value As RoboRunDevice)
            _Device = value
        End Set
    End Property

    Private _SelectedNode As Integer
    Public Property SelectedNode As Integer
        Get
            Return _SelectedNode
        End Get
        Set(ByVal value As Integer)
            _SelectedNode = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.SelectedNode = -1

    End Sub

    ''' <summary>
    ''' Entry i covers node indices i*8 to i*8+7; a null entry adds no nodes but still advances the
    ''' numbering for later entries.
    ''' </summary>
    Public Sub SetNodes(ByVal list As List(Of UInt32?))
        Dim deviceNodeList As New List(Of DeviceNode)
        For i As Integer = 0 To list.Count - 1
            If Not list(i).HasValue Then Continue For
            ' Node i*8 comes from the low nibble of cl(0), i*8+1 from its high nibble, and so on.
            ' On a little-endian machine cl(0) is the least significant byte, so list(1) = &H31
            ' gives a live RobotARM node 8 and a live MagSensor node 9.
            Dim cl As Byte() = BitConverter.GetBytes(list(i).Value)
            Dim deviceNode0 As New DeviceNode(i * 8, cl(0), False)
            Dim deviceNode1 As New DeviceNode(i * 8 + 1, cl(0), True)
            Dim deviceNode2 As New DeviceNode(i * 8 + 2, cl(1), False)
            Dim deviceNode3 As New DeviceNode(i * 8 + 3, cl(1), True)
            Dim deviceNode4 As New DeviceNode(i * 8 + 4, cl(2), False)
            Dim deviceNode5 As New DeviceNode(i * 8 + 5, cl(2), True)
            Dim deviceNode6 As New DeviceNode(i * 8 + 6, cl(3), False)
            Dim deviceNode7 As New DeviceNode(i * 8 + 7, cl(3), True)
            If deviceNode0.IsLive Then deviceNodeList.Add(deviceNode0)
            If deviceNode1.IsLive Then deviceNodeList.Add(deviceNode1)
            If deviceNode2.IsLive Then deviceNodeList.Add(deviceNode2)
            If deviceNode3.IsLive Then deviceNodeList.Add(deviceNode3)
            If deviceNode4.IsLive Then deviceNodeList.Add(deviceNode4)
            If deviceNode5.IsLive Then deviceNodeList.Add(deviceNode5)
            If deviceNode6.IsLive Then deviceNodeList.Add(deviceNode6)
            If deviceNode7.IsLive Then deviceNodeList.Add(deviceNode7)
        Next
        ' The choice is read before the data source is replaced. The item currently selected wins
        ' over SelectedNode, and if its index is no longer live the selection ends up empty.
        Dim selectedIndex = Me.SelectedNode
        If Me.ddlRemoteNode.SelectedItem IsNot Nothing Then
            selectedIndex = CType(Me.ddlRemoteNode.SelectedItem, DeviceNode).Index
        End If
        Dim matchingNode As DeviceNode = Nothing

        For Each node As DeviceNode In deviceNodeList
            If node.Index = selectedIndex Then
                matchingNode = node
                Exit For
            End If
        Next
        Me.ddlRemoteNode.DataSource = deviceNodeList
        Me.ddlRemoteNode.SelectedItem = matchingNode
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        ' Device must be assigned first. This only sends the query, and the list changes only when
        ' SetNodes is called with new values.
        Me.Device.SendCommand("?CL")
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If Me.ddlRemoteNode.SelectedItem Is Nothing Then Return
        Me.SelectedNode = CType(Me.ddlRemoteNode.SelectedItem, DeviceNode).Index
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ddlRemoteNode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlRemoteNode.SelectedIndexChanged
        Me.btnOk.Enabled = Me.ddlRemoteNode.SelectedIndex >= 0
    End Sub
End Class
