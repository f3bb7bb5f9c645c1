' Declares the handler signatures and enumerations used to raise, classify and track device events
' and port state.
Namespace DeviceHelpers
    Public Delegate Sub DeviceDataReceivedHandler(ByVal sender As Object, ByVal e As DeviceDataReceivedEventArgs)
    Public Delegate Sub DeviceCommandHandler(ByVal sender As Object, ByVal e As DeviceCommandEventArgs)
    Public Delegate Sub DeviceComCheckedHandler(ByVal sender As Object, ByVal e As DeviceComCheckedEventArgs)
    Public Delegate Sub DeviceCheckStartHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub DevicePluggedHandler(sender As Object, e As DeviceEventArgs)
    Public Delegate Sub DeviceUnPluggedHandler(sender As Object, e As DeviceEventArgs)

    ''' <summary>
    ''' Members take implicit values from 0 in declaration order, so reordering them changes their
    ''' integers.
    ''' </summary>
    Public Enum DeviceEvents As Integer
        DeviceUnPlugged
        DevicePlugged
        DeviceDataRecieved
        DeviceComChecked
        DeviceCheckStart
        DeviceCommand
    End Enum

    Public Enum ComPortStatus As Integer
        ''' <summary>
        ''' None is 0, the default for an unassigned ComPortStatus, distinct from Closed.
        ''' </summary>
        None
        Open
        Closed
    End Enum
End Namespace
