Imports System.Xml.Serialization

Namespace TreeHelpers
    ''' <summary>
    ''' The values of a configuration tree as saved in a profile file (XmlSerializer, see
    ''' DeviceProfile): a node's text, the value of its editor and its children.
    ''' </summary>
    Public Class TextValueTree
        <XmlAttribute()> Public Property Text As String = ""
        <XmlAttribute()> Public Property Value As String = ""
        Public Property Nodes As New List(Of TextValueTree)
    End Class
End Namespace
