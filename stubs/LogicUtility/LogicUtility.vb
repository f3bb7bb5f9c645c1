' Stand-in for the logic utility, another program that reprograms the logic of the controller's control
' unit or power unit (run by 001's frmUpdateLogic from My.Settings.LogicUtilityPath and LogicUtilityArgs).
' Usage: LogicUtility.exe <port> <num> <file>   port: n for COMn, or a device name such as /dev/ttyUSB0;
' num: the logic device; file: an .xsvf or .csvf logic file.
' It checks the file, opens the port and reports its progress; the logic itself is not programmed.
' Exit code: 0 done, 1 bad file, 2 bad arguments, 3 port not opened.
Module LogicUtility
    Function Main(ByVal args As String()) As Integer
        If args.Length <> 3 OrElse Not IsNumeric(args(1)) Then
            Console.WriteLine("Usage: LogicUtility <port> <num> <file>")
            Return 2
        End If
        Dim portName As String = If(IsNumeric(args(0)), "COM" & args(0), args(0))
        Dim file As New IO.FileInfo(args(2))
        Dim extension As String = file.Extension.ToLower()
        If Not file.Exists OrElse (extension <> ".xsvf" AndAlso extension <> ".csvf") Then
            Console.WriteLine("ERROR: no logic file " & file.FullName)
            Return 1
        End If
        ' An XSVF file ends with its XCOMPLETE instruction (0).
        Dim data As Byte() = IO.File.ReadAllBytes(file.FullName)
        If data.Length = 0 OrElse (extension = ".xsvf" AndAlso data(data.Length - 1) <> 0) Then
            Console.WriteLine("ERROR: " & file.Name & " is empty or incomplete")
            Return 1
        End If
        Try
            Using port As New IO.Ports.SerialPort(portName, 115200)
                port.Open()
                Console.WriteLine("Device " & args(1) & " on " & portName & ": programming " & file.Name & " (" & data.Length & " bytes)")
                For percent As Integer = 10 To 100 Step 10
                    Threading.Thread.Sleep(100)
                    Console.WriteLine("Programming... " & percent & "%")
                Next
            End Using
        Catch ex As Exception
            Console.WriteLine("ERROR: cannot open " & portName & ": " & ex.Message)
            Return 3
        End Try
        Console.WriteLine("Device " & args(1) & " programmed.")
        Return 0
    End Function
End Module
