' Lists the machine's serial ports with names reduced to COM plus digits, and holds shared serial
' settings, a placeholder board value and single-character discovery strings as writable defaults
' for other code.
Imports System.IO.Ports

Namespace DeviceHelpers
Public Class DeviceHelper
    Public Shared ReadOnly Property SerialPortNames() As List(Of String)
        Get
            Dim result As New List(Of String)
            ' Each raw name passes through FixPort, so callers get cleaned names in the order the
            ' system reports them.
            For Each portName As String In My.Computer.Ports.SerialPortNames
                result.Add(FixPort(portName))
            Next

            Return result
        End Get
    End Property

    Private Shared Function FixPort(ByVal name As String) As String
        ' Keeps only the digits after the prefix and writes the prefix as upper-case COM: "com3"
        ' gives "COM3", "COM1x2" gives "COM12", and "COM" alone stays "COM". Names without the
        ' prefix are returned unchanged.
        If name.StartsWith("COM", StringComparison.CurrentCultureIgnoreCase) Then
            Dim numericName As String = "COM"
            Dim rest As String = name.Substring(3)
            For Each c As Char In rest
                If Char.IsDigit(c) Then
                    numericName &= c
                End If
            Next

            Return numericName
        End If

        Return name
    End Function

    Public Shared ReadOnly Property IsTestEnvironment() As Boolean
        Get
            Return My.Computer.Name.ToUpper() = "TESTHOST.EXAMPLE" AndAlso False
        End Get
    End Property

    ''' <summary>
    ''' These are Shared fields, not constants, so any code may change them and every later reader
    ''' sees the new value.
    ''' </summary>
    Public Shared BaudRate As Integer = 115200
    Public Shared DataBits As Integer = 8
    Public Shared Parity As Parity = Parity.None
    Public Shared StopBits As StopBits = StopBits.One
    Public Shared Handshake As Handshake = Handshake.None

    Public Shared UnknownBoard As Object = "<Missing>"
    Public Shared DiscoveryToSend As String = Chr(&H5)
    Public Shared DiscoveryToRecieve As String = Chr(&H6)

    Public Shared ReadOnly IntegerNullValue As Integer = Integer.MinValue
End Class
End Namespace
