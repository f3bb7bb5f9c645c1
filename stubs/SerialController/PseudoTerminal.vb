' Stand-in for the controller's serial port: a Linux pseudo-terminal linked as /dev/ttyUSB<n>, so the
' program (mono's SerialPort, with ptyshim.so preloaded) finds and opens it like a USB serial adapter.
Module PseudoTerminal
    <DllImport("libc", SetLastError:=True)> Private Function posix_openpt(ByVal flags As Integer) As Integer
    End Function
    <DllImport("libc", SetLastError:=True)> Private Function grantpt(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc", SetLastError:=True)> Private Function unlockpt(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function ptsname(ByVal fd As Integer) As IntPtr
    End Function
    <DllImport("libc", SetLastError:=True)> Private Function open(ByVal path As String, ByVal flags As Integer) As Integer
    End Function
    <DllImport("libc", SetLastError:=True)> Private Function fcntl(ByVal fd As Integer, ByVal cmd As Integer, ByVal arg As Integer) As Integer
    End Function
    <DllImport("libc", SetLastError:=True)> Private Function tcgetattr(ByVal fd As Integer, ByVal termios As Byte()) As Integer
    End Function
    <DllImport("libc")> Private Sub cfmakeraw(ByVal termios As Byte())
    End Sub
    <DllImport("libc", SetLastError:=True)> Private Function tcsetattr(ByVal fd As Integer, ByVal action As Integer, ByVal termios As Byte()) As Integer
    End Function
    <DllImport("libc", SetLastError:=True)> Private Function poll(ByRef fds As PollFd, ByVal count As UInteger, ByVal timeout As Integer) As Integer
    End Function
    <DllImport("libc", SetLastError:=True)> Private Function read(ByVal fd As Integer, ByVal buffer As Byte(), ByVal count As IntPtr) As IntPtr
    End Function
    <DllImport("libc", SetLastError:=True)> Private Function write(ByVal fd As Integer, ByVal buffer As Byte(), ByVal count As IntPtr) As IntPtr
    End Function
    <DllImport("libc", SetLastError:=True)> Private Function symlink(ByVal target As String, ByVal linkPath As String) As Integer
    End Function
    <DllImport("libc", SetLastError:=True)> Private Function unlink(ByVal path As String) As Integer
    End Function

    <StructLayout(LayoutKind.Sequential)> Private Structure PollFd
        Public fd As Integer
        Public events As Short
        Public revents As Short
    End Structure

    Private Const O_RDWR As Integer = 2, O_NOCTTY As Integer = &H100, O_NONBLOCK As Integer = &H800
    Private Const F_GETFL As Integer = 3, F_SETFL As Integer = 4, POLLIN As Short = 1

    Private master As Integer = -1
    Private slave As Integer = -1
    Private writeLock As New Object()
    Public LinkPath As String = ""
    Public SlaveName As String = ""

    ''' <summary>
    ''' Opens a pseudo-terminal in raw mode and links its slave side as linkPath. The slave stays open
    ''' here so the line settings hold and reads never fail while the program has the port closed.
    ''' </summary>
    Public Sub Open(ByVal link As String)
        master = posix_openpt(O_RDWR Or O_NOCTTY)
        If master < 0 OrElse grantpt(master) <> 0 OrElse unlockpt(master) <> 0 Then
            Throw New InvalidOperationException("Cannot open a pseudo-terminal (error " & Marshal.GetLastWin32Error() & ").")
        End If
        fcntl(master, F_SETFL, fcntl(master, F_GETFL, 0) Or O_NONBLOCK)
        SlaveName = Marshal.PtrToStringAnsi(ptsname(master))
        slave = open(SlaveName, O_RDWR Or O_NOCTTY)
        Dim termios(255) As Byte
        tcgetattr(slave, termios)
        cfmakeraw(termios)
        tcsetattr(slave, 0, termios)

        ' A link left by an earlier run that was killed is replaced.
        unlink(link)
        If symlink(SlaveName, link) <> 0 Then
            Throw New InvalidOperationException("Cannot create " & link & " (error " & Marshal.GetLastWin32Error() & ").")
        End If
        LinkPath = link
    End Sub

    Public Sub Close()
        If LinkPath <> "" Then unlink(LinkPath)
        If extraLink <> "" Then unlink(extraLink)
        LinkPath = ""
    End Sub

    Private extraLink As String = ""

    ''' <summary>
    ''' Links the terminal as link too, for ms milliseconds.
    ''' </summary>
    Public Sub LinkFor(ByVal link As String, ByVal ms As Integer)
        extraLink = link
        unlink(link)
        symlink(SlaveName, link)
        Dim t As New Thread(Sub()
                                Thread.Sleep(ms)
                                If extraLink = link Then unlink(link)
                            End Sub)
        t.IsBackground = True
        t.Start()
    End Sub

    ''' <summary>
    ''' Waits up to timeout ms for bytes from the program; returns what arrived (maybe nothing).
    ''' </summary>
    Public Function Receive(ByVal timeout As Integer) As Byte()
        Dim fds As New PollFd With {.fd = master, .events = POLLIN}
        If poll(fds, 1, timeout) <= 0 Then Return New Byte() {}
        Dim buffer(1023) As Byte
        Dim count As Integer = read(master, buffer, New IntPtr(buffer.Length)).ToInt32()
        If count <= 0 Then
            Thread.Sleep(timeout)
            Return New Byte() {}
        End If
        ReDim Preserve buffer(count - 1)
        Return buffer
    End Function

    ''' <summary>
    ''' Sends text to the program. With nobody reading, the terminal's buffer fills and the rest is
    ''' dropped, as a real link would lose it.
    ''' </summary>
    Public Sub Send(ByVal text As String)
        Dim bytes As Byte() = Encoding.ASCII.GetBytes(text)
        SyncLock writeLock
            write(master, bytes, New IntPtr(bytes.Length))
        End SyncLock
    End Sub
End Module
