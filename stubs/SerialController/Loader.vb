''' <summary>
''' The controller's serial loader, started by "%fld 321654987": it asks for the firmware with "C" every
''' second and receives it with XMODEM (128- or 1024-byte blocks with CRC-16), checking each block's number
''' and CRC: ACK takes it, NAK asks for it again, CAN ends the transfer. The image begins with its firmware
''' ID (text up to the first control character); one for another product is refused with CAN. Without data
''' for 10 s the loader gives up and the old firmware stays.
''' </summary>
Module Loader
    Private Const SOH As Byte = 1, STX As Byte = 2, EOT As Byte = 4, ACK As Byte = 6, NAK As Byte = &H15, CAN As Byte = &H18
    Public Active As Boolean
    Private product As String
    Private image As New List(Of Byte)
    Private block As New List(Of Byte)
    Private expected As Integer
    Private lastData As DateTime
    Private lastAsk As DateTime

    Public Sub Start(ByVal firmwareId As String)
        product = firmwareId.Split(" "c)(0)
        image.Clear()
        block.Clear()
        expected = 1
        lastData = DateTime.Now
        lastAsk = DateTime.Now
        Active = True
    End Sub

    ''' <summary>
    ''' Takes the bytes received; returns the new firmware ID once a whole image has arrived, else Nothing.
    ''' </summary>
    Public Function Feed(ByVal bytes As Byte()) As String
        If bytes.Length > 0 Then lastData = DateTime.Now
        For Each b As Byte In bytes
            If block.Count = 0 Then
                If b = EOT Then
                    Answer(ACK)
                    Return Finish()
                ElseIf b = CAN Then
                    Active = False
                    Console.WriteLine("Loader: cancelled by the sender, old firmware kept")
                    Return Nothing
                ElseIf b <> SOH AndAlso b <> STX Then
                    Continue For
                End If
            End If
            block.Add(b)
            If block.Count = If(block(0) = STX, 1029, 133) Then
                Dim reply As Byte = Check()
                block.Clear()
                Answer(reply)
                If reply = CAN Then Return Nothing
            End If
        Next
        If block.Count > 0 AndAlso (DateTime.Now - lastData).TotalSeconds > 1 Then
            block.Clear()
            Answer(NAK)
        End If
        If expected = 1 AndAlso (DateTime.Now - lastAsk).TotalSeconds >= 1 Then
            PseudoTerminal.Send("C")
            lastAsk = DateTime.Now
        End If
        If (DateTime.Now - lastData).TotalSeconds > 10 Then
            Active = False
            Console.WriteLine("Loader: no data, old firmware kept")
        End If
        Return Nothing
    End Function

    Private Sub Answer(ByVal reply As Byte)
        PseudoTerminal.Send(If(reply = CAN, Chr(CAN) & Chr(CAN), Chr(reply)))
        If reply = CAN Then Active = False
    End Sub

    Private Function Check() As Byte
        Dim size As Integer = block.Count - 5
        Dim crc As Integer = 0
        For i As Integer = 3 To size + 2
            crc = crc Xor (CInt(block(i)) << 8)
            For bit As Integer = 1 To 8
                crc = If((crc And &H8000) <> 0, (crc << 1) Xor &H1021, crc << 1) And &HFFFF
            Next
        Next
        If CInt(block(1)) + block(2) <> 255 OrElse crc <> (CInt(block(size + 3)) << 8 Or block(size + 4)) Then Return NAK
        ' The block before again: its ACK was lost.
        If block(1) = ((expected - 1) And 255) Then Return ACK
        If block(1) <> (expected And 255) Then
            Console.WriteLine("Loader: block " & block(1) & " out of sequence, old firmware kept")
            Return CAN
        End If
        Dim data As Byte() = block.Skip(3).Take(size).ToArray()
        If expected = 1 AndAlso Not FirmwareId(data).StartsWith(product & " ") Then
            Console.WriteLine("Loader: not a firmware image of this controller, old firmware kept")
            Return CAN
        End If
        image.AddRange(data)
        expected += 1
        Return ACK
    End Function

    Private Function FirmwareId(ByVal data As IEnumerable(Of Byte)) As String
        Return Encoding.ASCII.GetString(data.TakeWhile(Function(b) b >= 32 AndAlso b < 127).ToArray())
    End Function

    ''' <summary>
    ''' The padding (SUB) after the file is not part of the image.
    ''' </summary>
    Private Function Finish() As String
        Active = False
        Dim count As Integer = image.Count
        Do While count > 0 AndAlso image(count - 1) = &H1A
            count -= 1
        Loop
        Dim data As Byte() = image.Take(count).ToArray()
        Dim md5 As String = BitConverter.ToString(Security.Cryptography.MD5.Create().ComputeHash(data)).Replace("-", "")
        Dim id As String = FirmwareId(data)
        Console.WriteLine("Loader: received " & count & " bytes, MD5 " & md5 & ", firmware " & id)
        Return id
    End Function
End Module
