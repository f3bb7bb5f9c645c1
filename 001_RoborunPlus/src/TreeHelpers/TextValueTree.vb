Namespace TreeHelpers
    ''' <summary>
    ''' The values of a configuration tree as saved in a profile file (XmlSerializer, see
    ''' DeviceProfile).
    ''' </summary>
    Public Class TextValueTree
    End Class
End Namespace
