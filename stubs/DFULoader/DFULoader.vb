' Stand-in for the DFU loader, another program that updates the controller's firmware over USB (started
' by 001's "Update Controller Firmware via USB..." from My.Settings.DFULoaderPath after "%dfu 321654987").
' It looks for a controller in its USB loader mode for up to 10 s and says in a window what it found; the
' firmware itself is not loaded. The simulated controller (stubs/SerialController) shows that mode as
' /dev/dfu<n> while it lasts.
Module DFULoader
    Function Main() As Integer
        Dim found As String() = {}
        For i As Integer = 1 To 50
            found = IO.Directory.GetFiles("/dev", "dfu*")
            If found.Length > 0 Then Exit For
            Threading.Thread.Sleep(200)
        Next
        Dim text As String = If(found.Length > 0, "Controller in DFU mode found: " & String.Join(", ", found), "No controller in DFU mode found.")
        Console.WriteLine(text)
        Windows.Forms.MessageBox.Show(text, "DFU Loader")
        Return If(found.Length > 0, 0, 1)
    End Function
End Module
