' Finds a device on a serial port and keeps up a line-based command exchange with it on a
' background worker. Connect starts the worker, which loops through SearchForDevice and
' CheckAllPorts. With no port held, it opens candidate ports and runs a discovery handshake in
' CheckPort. With a port held, it sends periodic pings and polls incoming text through
' WaitForCheck and ReadData. CheckForCommand splits the text into delimiter-terminated responses,
' and all events are raised from the worker's ProgressChanged, which also caches response
' arguments per key for the Pop methods. Disconnect cancels the worker and closes the port;
' SetPort chooses between scanning and a fixed port.
Imports System.Threading
Imports System.IO.Ports
Imports System.Runtime.Serialization.Formatters.Binary
Imports RoborunPlus.TreeDesigner.FileUtility
Imports System.Collections.Generic
Imports System.ComponentModel

Namespace DeviceHelpers
Partial Public Class RoboRunDevice
  Inherits Component

  <System.Diagnostics.DebuggerNonUserCode()> _
  Public Sub New(ByVal Container As System.ComponentModel.IContainer)
    ' Chains to the parameterless constructor so InitializeComponent runs before the component
    ' joins the container.
    MyClass.New()

    'Required for Windows.Forms Class Composition Designer support
    Container.Add(Me)
  End Sub

  <System.Diagnostics.DebuggerNonUserCode()> _
  Public Sub New()
    MyBase.New()

    'This call is required by the Component Designer.
    InitializeComponent()

  End Sub

  ''' <summary>
  ''' Shared by every instance: CheckForCommand splits on it and SendCommand appends a carriage
  ''' return, so changing it affects all devices at once.
  ''' </summary>
  Public Shared CommandDelimiter As String = vbCr

  ''' <summary>
  ''' Cache key that StoreCommand uses for HLD, "+" and "-" responses; callers pass it to the Pop
  ''' methods to read them.
  ''' </summary>
  Public Shared PlusMinusResponse As String = "+/-"

  ''' <summary>
  ''' Per-key cap in StoreCommand: the oldest entry is dropped only when a list already exceeds
  ''' this, so a list can reach 1001 entries.
  ''' </summary>
  Private ReadOnly MaximumCommands As Integer = 1000

#Region " Private Members "

  ''' <summary>
  ''' Holds text received but not yet ended by CommandDelimiter; written only on the worker thread,
  ''' by ReadData and CheckForCommand.
  ''' </summary>
  Private _commandBuffer As String = ""
  Private Property CommandBuffer() As String
    Get
      Return _commandBuffer
    End Get
    Set(ByVal value As String)
      _commandBuffer = value
    End Set
  End Property

  ''' <summary>
  ''' Set by SetPort when a fixed port is chosen; it makes SuspendDiscovery read True no matter what
  ''' callers assign, and CheckPort skips the handshake.
  ''' </summary>
  Private StopDiscovery As Boolean
  Private _suspendDiscovery As Boolean = False
  Public Property SuspendDiscovery() As Boolean
    Get
      ' The getter combines both flags but the setter changes only the caller's flag, so assigning
      ' False cannot override StopDiscovery.
      If _suspendDiscovery OrElse StopDiscovery Then
        Return True
      Else
        Return False
      End If
    End Get
    Set(ByVal value As Boolean)
      _suspendDiscovery = value
    End Set
  End Property

  ''' <summary>
  ''' Guards StoredCommands, which ProgressChanged fills and callers drain through the Pop methods
  ''' from other threads.
  ''' </summary>
  Private lkStoredCommands As New Object()
  ''' <summary>
  ''' Maps a response key to the arguments received under it, oldest first.
  ''' </summary>
  Private StoredCommands As New Dictionary(Of String, LinkedList(Of String))

  Public Event DevicePlugged As DevicePluggedHandler
  Public Event DeviceUnPlugged As DeviceUnPluggedHandler
  Public Event DeviceDataRead As DeviceDataReceivedHandler
  Public Event DeviceComChecked As DeviceComCheckedHandler
  Public Event DeviceCheckStart As DeviceCheckStartHandler
  Public Event DeviceCommand As DeviceCommandHandler

  ''' <summary>
  ''' In CheckPort, both the write timeout and the wait before reading the discovery reply, in
  ''' milliseconds.
  ''' </summary>
  Private ReadOnly iReadDelay As Integer = 20
  ''' <summary>
  ''' How long a discovery ping may go unanswered, in milliseconds, before ReadData treats the
  ''' device as gone.
  ''' </summary>
  Private ReadOnly iRespondDelay As Integer = 2000

  ''' <summary>
  ''' One lock covers both EstablishTime and Established, but each property access takes it
  ''' separately, so a pair of reads is not atomic.
  ''' </summary>
  Private _establishTimeLock As New Object()
  Private _establishTime As DateTime = Now
  Private Property EstablishTime() As DateTime
    Get
      SyncLock _establishTimeLock
        Return _establishTime
      End SyncLock
    End Get
    Set(ByVal value As DateTime)
      SyncLock _establishTimeLock
        _establishTime = value
      End SyncLock
    End Set
  End Property
  ''' <summary>
  ''' True while a discovery ping has been sent and no reply has arrived yet; ReadData uses it to
  ''' resend the ping or to time it out.
  ''' </summary>
  Private _established As Boolean = False
  Private Property Established() As Boolean
    Get
      SyncLock _establishTimeLock
        Return _established
      End SyncLock
    End Get
    Set(ByVal value As Boolean)
      SyncLock _establishTimeLock
        _established = value
      End SyncLock
    End Set
  End Property

  ''' <summary>
  ''' Shared by Write and ReadExisting so a read and a write never run on the port at the same time.
  ''' </summary>
  Private _writeLock As New Object()

  ''' <summary>
  ''' Milliseconds between discovery pings, and the length of one WaitForCheck polling pass.
  ''' </summary>
  Private _checkInterval As Integer = 250
  Private _checkIntervalLock As New Object()
  Public Property CheckInterval() As Integer
    Get
      SyncLock _checkIntervalLock
        Return _checkInterval
      End SyncLock
    End Get
    Set(ByVal value As Integer)
      SyncLock _checkIntervalLock
        _checkInterval = value
      End SyncLock
    End Set
  End Property

  ''' <summary>
  ''' Milliseconds between reads inside one WaitForCheck pass.
  ''' </summary>
  Private _readInterval As Integer = 100
  Private _readIntervalLock As New Object()
  Public Property ReadInterval() As Integer
    Get
      SyncLock _readIntervalLock
        Return _readInterval
      End SyncLock
    End Get
    Set(ByVal value As Integer)
      SyncLock _readIntervalLock
        _readInterval = value
      End SyncLock
    End Set
  End Property

  ''' <summary>
  ''' Replaced only by CheckPort after a successful open and cleared by CloseCurrentPort; it is
  ''' Nothing while scanning.
  ''' </summary>
  Private _currentPort As SerialPort = Nothing
  Private _currentPortLock As New Object()
  Public Property CurrentPort() As SerialPort
    Get
      SyncLock _currentPortLock
        Return _currentPort
      End SyncLock
    End Get
    Private Set(ByVal value As SerialPort)
      SyncLock _currentPortLock
        _currentPort = value
      End SyncLock
    End Set
  End Property

  ''' <summary>
  ''' Background worker
  ''' </summary>
  ''' <remarks></remarks>
  Private WithEvents worker As New BackgroundWorker



#End Region


#Region "Connection&Command Interface"

  ''' <summary>
  ''' Starts the worker loop. BackgroundWorker.RunWorkerAsync throws if the worker is still busy, so
  ''' a previous run must have finished.
  ''' </summary>
  Public Sub Connect()
    If DesignMode Then Exit Sub

    ' Clears only the caller's suspend flag; StopDiscovery set by SetPort still applies.
    SuspendDiscovery = False

    Me.worker.WorkerReportsProgress = True
    Me.worker.WorkerSupportsCancellation = True

    Application.DoEvents()
    Me.worker.RunWorkerAsync()
  End Sub

  ''' <summary>
  ''' Runs on the worker thread and returns only once SearchForDevice ends, which happens on
  ''' cancellation.
  ''' </summary>
  Private Sub worker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles worker.DoWork
    If DesignMode Then Exit Sub

    Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
    SearchForDevice()
    If worker.CancellationPending Then
      e.Cancel = True
      Exit Sub
    End If
  End Sub

  ''' <summary>
  ''' A BackgroundWorker posts ReportProgress calls to the synchronization context captured by
  ''' RunWorkerAsync, so every public event here is raised on that context and not on the worker
  ''' thread.
  ''' </summary>
  Private Sub worker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles worker.ProgressChanged
    Select Case e.ProgressPercentage
      Case DeviceEvents.DevicePlugged
        ' Handle Device Plugged Event

        ' Clear out previous commands
        SyncLock lkStoredCommands
          ' A new or lost connection discards responses cached for the previous session, so Pop
          ' calls never mix the two.
          StoredCommands.Clear()
        End SyncLock
        SuspendDiscovery = False

        RaiseEvent DevicePlugged(Me, CType(e.UserState, DeviceEventArgs))
      Case DeviceEvents.DeviceUnPlugged
        ' Handle Device UnPlugged Event

        ' Clear out previous commands
        SyncLock lkStoredCommands
          StoredCommands.Clear()
        End SyncLock
        SuspendDiscovery = False

        RaiseEvent DeviceUnPlugged(Me, CType(e.UserState, DeviceEventArgs))
      Case DeviceEvents.DeviceDataRecieved
        RaiseEvent DeviceDataRead(Me, CType(e.UserState, DeviceDataReceivedEventArgs))
      Case DeviceEvents.DeviceCheckStart
        RaiseEvent DeviceCheckStart(Me, CType(e.UserState, EventArgs))
      Case DeviceEvents.DeviceComChecked
        RaiseEvent DeviceComChecked(Me, CType(e.UserState, DeviceComCheckedEventArgs))
      Case DeviceEvents.DeviceCommand
        ' Caches the response first and then raises the event; a handler that sets RemoveFromCache
        ' removes the entry it has just been given, so it is not read again later.
        Dim args As DeviceCommandEventArgs = CType(e.UserState, DeviceCommandEventArgs)
        Dim node As LinkedListNode(Of String) = StoreCommand(args)
        RaiseEvent DeviceCommand(Me, args)
        If args.RemoveFromCache AndAlso node IsNot Nothing Then
          node.List.Remove(node)
        End If
    End Select
  End Sub

  ''' <summary>
  ''' Returns the cached list node so that ProgressChanged can undo the store. Example: a response
  ''' "HLD" goes under key "+/-" with value "HLD"; "-" goes under "+/-" with value "-"; "x50" with
  ''' no "=" part returns Nothing and is not cached.
  ''' </summary>
  Private Function StoreCommand(ByVal args As DeviceCommandEventArgs) As LinkedListNode(Of String)
    Dim key As String = args.CommandText
    Dim value As String = args.CommandArguments

    '''''''''''''''''''''''''''''''''''''''''
    ' XOR / XRAY use a lower case response
    ' VOP is for some reason UPPER case
    ' HLD and +/- use a totally different response
    ' True +/- response
    '
    If args.CommandText.ToUpper = "HLD" Then
      value = key
      key = PlusMinusResponse
    ElseIf key = "+" OrElse key = "-" Then
      value = key
      key = PlusMinusResponse
    Else
      ' Responses without an argument part hold nothing worth caching, except the HLD and +/-
      ' cases above.
      If args.CommandArguments.Length = 0 Then
        ' If we send something like 
        '     ~sa1      ; use hard coded shading
        '     a1        ; Absolute location value
        '     x50       ; Xray commands, no arguments
        ' We will store the "a1" and "x50" commands, 
        ' but not the response.
        Return Nothing
      End If
    End If

    Dim store As LinkedListNode(Of String)
    Dim stack As LinkedList(Of String)
    SyncLock lkStoredCommands
      If Not StoredCommands.ContainsKey(key) Then
        StoredCommands(key) = New LinkedList(Of String)
      End If
      stack = StoredCommands(key)
      ' Example: with 1001 entries the oldest is removed and the new one is appended, leaving
      ' 1001.
      If stack.Count > MaximumCommands Then
        stack.RemoveFirst()
      End If

      store = stack.AddLast(value)
    End SyncLock

    Return store
  End Function

  ''' <summary>
  ''' Returns only the newest value for the key, but clears all of the key's values; returns an
  ''' empty string if the key has never been seen or has been emptied.
  ''' </summary>
  Public Function PopLastCommandAndClear(ByVal commandText As String) As String
    Dim stack As LinkedList(Of String)
    Dim top As String
    SyncLock lkStoredCommands
      If Not StoredCommands.ContainsKey(commandText) Then
        Return ""
      End If

      stack = StoredCommands(commandText)
      If stack.Count = 0 Then
        Return ""
      End If

      top = stack.Last.Value
      stack.Clear()
    End SyncLock

    Return top
  End Function

  ''' <summary>
  ''' Returns every cached value for the key, oldest first, and empties that list; an unknown or
  ''' empty key gives an empty array rather than Nothing.
  ''' </summary>
  Public Function PopAllCommandsAndClear(ByVal commandText As String) As String()
    AppendConsoleLog("PopAllCommandsAndClear called: " + commandText + " - ")
    Dim topStack() As String
    Dim stack As LinkedList(Of String)
    SyncLock lkStoredCommands
      If Not StoredCommands.ContainsKey(commandText) Then
        AppendConsoleLog("0" + vbCrLf)
        Return New String() {}
      End If

      stack = StoredCommands(commandText)
      If stack.Count = 0 Then
        AppendConsoleLog("0" + vbCrLf)
        Return New String() {}
      End If

      ReDim topStack(stack.Count - 1)
      stack.CopyTo(topStack, 0)
      stack.Clear()
      AppendConsoleLog(CStr(topStack.Length) + vbCrLf)
    End SyncLock

    Return topStack
  End Function

  ''' <summary>
  ''' Drops every key as well as its values.
  ''' </summary>
  Public Sub ClearAllStoredCommands()
    SyncLock lkStoredCommands
      StoredCommands.Clear()
    End SyncLock
  End Sub

  ''' <summary>
  ''' Search for a device
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub SearchForDevice()
    ' Loop forever, waiting for a device to be plugged in
    While Not Me.worker.CancellationPending
      ' If we've cancelled <worker.CancellationPending is true>, we exit now.
      If Not CheckAllPorts() Then
        Exit Sub
      End If

      If Me.worker.CancellationPending Then
        Exit While
      End If

    End While
  End Sub

  ''' <summary>
  ''' Checks all ports
  ''' </summary>
  ''' <remarks></remarks>
  Private Function CheckAllPorts() As Boolean
    ' Announces each pass before any port work, so listeners can tell that a scan or poll cycle
    ' has begun.
    worker.ReportProgress(DeviceEvents.DeviceCheckStart, New EventArgs())

    ' With a port already held, a pass is one discovery ping (if none is outstanding) followed by
    ' one polling window; ReadData decides whether the device is still there.
    If CurrentPort IsNot Nothing Then
      ' Write at the begining of the search
      If Not Established AndAlso Not SuspendDiscovery Then
        Write(DeviceHelper.DiscoveryToSend)
        EstablishTime = Now
        Established = True
      End If

      WaitForCheck()

      Return True
    End If

    Dim comPortList As String()
    ' Copies the names of the ports available for the scan; a fixed port from SetPort replaces the
    ' list with that single name.
    ReDim comPortList(DeviceHelper.SerialPortNames.Count)
    DeviceHelper.SerialPortNames.CopyTo(comPortList, 0)
    If _comPort <> "" Then
      ReDim comPortList(1)
      comPortList(0) = _comPort
    End If

    For Each comPortName As String In comPortList
      ' Entries that are not currently listed, including any empty slot left by the ReDim, are
      ' skipped.
      If DeviceHelper.SerialPortNames.Contains(comPortName) Then
        ' If CheckPort failed, we know that the device and port is not ready, so we wait before another check
        If CBool(CheckPort(comPortName)) Then
          ' Scanning stops at the first port that answers, and CurrentPort is already set when
          ' this event is reported.
          worker.ReportProgress(DeviceEvents.DevicePlugged, New DeviceEventArgs(CurrentPort.PortName))
          WaitForCheck()
          Exit For
        Else
          WaitForCheck()
        End If
      End If
    Next

    Return True
  End Function

  Private _comPort As String = ""
#End Region

#Region "Device Management"

  ''' <summary>
  ''' Number of pings resent since the last one that started an Established period; each resend
  ''' waits one more CheckInterval.
  ''' </summary>
  Private numTrials As Integer = 0

  ''' <summary>
  ''' Reads data from the device
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub ReadData()
    ' Called only from WaitForCheck on the worker thread; returns an empty string when no port is
    ' held.
    Dim existing As String = ReadExisting()

    ' A discovery reply, or suspended discovery, ends the wait so the next CheckAllPorts pass can
    ' send a fresh ping.
    If Me.SuspendDiscovery Or existing.Contains(DeviceHelper.DiscoveryToRecieve) Then
      Established = False
      numTrials = 0
    End If

    ' Example with defaults: after a ping at time 0, it is resent after 250 ms, 500 ms and so on,
    ' and once 2000 ms pass without a reply the port is closed and DeviceUnPlugged is reported.
    If Established And (Now - EstablishTime).TotalMilliseconds > iRespondDelay Then
      Established = False
      numTrials = 0
      Dim portName As String = CurrentPort.PortName
      CloseCurrentPort()
      Me.worker.ReportProgress(DeviceEvents.DeviceUnPlugged, New DeviceEventArgs(portName))
      Exit Sub
    ElseIf Not SuspendDiscovery And Established And (Now - EstablishTime).TotalMilliseconds > (numTrials + 1) * CheckInterval Then
      Write(DeviceHelper.DiscoveryToSend)
      numTrials += 1
    End If

    ' The discovery reply is removed so it never reaches listeners or the command buffer.
    existing = existing.Replace(DeviceHelper.DiscoveryToRecieve, "")

    '''''''''''''''''''''''''''''''''''''
    ' Replace all of the improper returns with the legal return.
    existing = existing.Replace(vbCr & vbNullChar, vbCr)  ' \r\0 = \r
    ' Runs after the \r\0 replacement so that a \r\0\r sequence also collapses to a single \r.
    existing = existing.Replace(vbCr & vbCr, vbCr)  ' \r\r = \r

    If Not String.IsNullOrEmpty(existing) Then
      Me.worker.ReportProgress(DeviceEvents.DeviceDataRecieved, New DeviceDataReceivedEventArgs(existing))

      ' Add the data that was read to the end of the buffer
      CommandBuffer &= existing

      ' Routine to check for commands in the buffer
      CheckForCommand()
    End If
  End Sub

  ''' <summary>
  ''' Checks the command buffer for commands
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub CheckForCommand()

    ' Partition the command buffer into seperate commands
    Dim sCommand As String = CommandBuffer

    ' Example: buffer "a=1\rb=2\rc" splits into "a=1", "b=2" and "c"; the last delimiter is at
    ' index 7, before the final position 8, so "c" is treated as incomplete and kept.
    Dim aCommand() As String = sCommand.Split(New String() {CommandDelimiter}, StringSplitOptions.RemoveEmptyEntries)
    Dim iNumCommands = aCommand.Length

    ' If the last line doesn't end with the command delimiter, then 
    ' it is not a full command response, so do not include it in the number
    If sCommand.LastIndexOf(CommandDelimiter) < sCommand.Length - CommandDelimiter.Length Then
      ' A buffer with no delimiter at all gives LastIndexOf -1, so its single piece is also held
      ' back.
      iNumCommands -= 1
    End If

    ' Check for responses from each command buffer
    For i As Integer = 0 To iNumCommands - 1
      ' Grab a command
      Dim sResp As String = aCommand(i)
      Dim sKey As String
      Dim sValue As String
      sKey = sResp

      sValue = ""
      ' Splits at the first "=" only, so "k=a=b" gives key "k" and arguments "a=b"; a line without
      ' "=" uses the whole line as key with empty arguments.
      Dim iIndex As Integer = aCommand(i).IndexOf("=")
      If iIndex >= 0 Then
        sKey = sResp.Substring(0, iIndex)
        sValue = sResp.Substring(iIndex + 1)
      End If

      ' Report the progress
      Me.worker.ReportProgress(DeviceEvents.DeviceCommand, New DeviceCommandEventArgs(sResp, sKey, sValue))
    Next


    ' Update our command buffer accordingly
    If iNumCommands < aCommand.Length Then
      ' Keeps the unfinished tail so the next read can complete it; when everything ended with a
      ' delimiter, the buffer is emptied.
      CommandBuffer = aCommand(aCommand.Length - 1)
    Else
      CommandBuffer = ""
    End If
  End Sub

  ''' <summary>
  ''' Waits for the check
  ''' </summary>
  ''' <remarks></remarks>
  ''' waits for data while holding on to very small res.
  Private Function WaitForCheck() As Boolean
    ' Both intervals are read once so that changing them mid-pass does not change this pass.
    Dim dReadInterval As Integer = ReadInterval
    Dim dCheckInterval As Integer = CheckInterval

    If dReadInterval < dCheckInterval Then
      ' Example with 100 and 250: i takes 100 and 200, giving two sleep-and-read steps. The False
      ' return on cancellation is not checked by callers; they check CancellationPending
      ' themselves.
      For i As Integer = dReadInterval To dCheckInterval Step dReadInterval
        If Me.worker.CancellationPending Then Return False
        Thread.Sleep(dReadInterval)
        ReadData()
      Next
    Else
      If Me.worker.CancellationPending Then Return False
      Thread.Sleep(dCheckInterval)
      Thread.Sleep(dReadInterval - dCheckInterval)
      ReadData()
    End If
    Return True
  End Function

  ''' <summary>
  ''' Checks port connection status
  ''' </summary>
  ''' <param name="portName">The com port</param>
  ''' <returns>The string port name if connection success</returns>
  ''' <remarks></remarks>
  Private Function CheckPort(ByVal portName As String) As String
    ' Opens a port and, unless a fixed port was chosen, requires the discovery reply within
    ' iReadDelay. On any failure the port is closed and a Closed status is reported.
    Dim serialDevice As SerialPort
    Try
      serialDevice = New SerialPort(portName)
      serialDevice.BaudRate = DeviceHelper.BaudRate
      serialDevice.DataBits = DeviceHelper.DataBits
      serialDevice.Parity = DeviceHelper.Parity
      serialDevice.StopBits = DeviceHelper.StopBits
      serialDevice.Handshake = DeviceHelper.Handshake
      ' Under mono ReadExisting waits up to ReadTimeout (default: forever) when nothing arrived.
      serialDevice.ReadTimeout = 0

      serialDevice.Open()
    Catch ex As Exception
      Me.worker.ReportProgress(DeviceEvents.DeviceComChecked, New DeviceComCheckedEventArgs(portName, ComPortStatus.Closed, Err.Description))
      Return False
    End Try

    '''''''''''''''''
    ' COMPORT OPENED 
    '''''''''''''''''
    Try
      ' Clears stale bytes so the reply checked below can only come from this probe.
      serialDevice.DiscardInBuffer()
      serialDevice.DiscardOutBuffer()
      ' With a fixed port from SetPort, the port is accepted as soon as it opens, without a
      ' handshake.
      If Not StopDiscovery Then
        serialDevice.WriteTimeout = iReadDelay
        serialDevice.Write(DeviceHelper.DiscoveryToSend)
        Thread.Sleep(iReadDelay)
        Dim comCheck As String = serialDevice.ReadExisting()
        ' The reply must already be present after the short sleep; a slower device is reported as
        ' not found on this pass and is tried again on a later one.
        If comCheck.IndexOf(DeviceHelper.DiscoveryToRecieve) < 0 Then
          Try
            serialDevice.Close()
          Catch
          End Try
          Me.worker.ReportProgress(DeviceEvents.DeviceComChecked, New DeviceComCheckedEventArgs(portName, ComPortStatus.Closed, "Device not found."))
          Return False
        End If
      End If
    Catch
      Try
        serialDevice.Close()
      Catch
      End Try
      Me.worker.ReportProgress(DeviceEvents.DeviceComChecked, New DeviceComCheckedEventArgs(portName, ComPortStatus.Closed, Err.Description))
      Return False
    End Try

    ' The port is published only after it passed the checks, so Write and ReadExisting never see a
    ' half-configured port.
    CurrentPort = serialDevice
    Me.worker.ReportProgress(DeviceEvents.DeviceComChecked, New DeviceComCheckedEventArgs(portName, ComPortStatus.Open, ""))
    Return True
  End Function

  ''' <summary>
  ''' Closes current port
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub CloseCurrentPort()
    ' Errors while discarding or closing are ignored so that CurrentPort is always reset to
    ' Nothing below.
    If Not CurrentPort Is Nothing Then
      If CurrentPort.IsOpen Then
        Try
          '' Get rid of things
          CurrentPort.DiscardInBuffer()
          CurrentPort.DiscardOutBuffer()
        Catch
        End Try
        Try
          ' Close the current port
          CurrentPort.Close()
          CurrentPort.Dispose()
        Catch
        End Try
      End If
    End If
    CurrentPort = Nothing
  End Sub

  ''' <summary>
  ''' Shuts down thread & closes current port
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Disconnect()
    ' Requests cancellation and gives the worker about 200 ms to notice it before the port is
    ' closed underneath it.
    If Not worker Is Nothing Then
      worker.CancelAsync()
      Application.DoEvents()
      Thread.Sleep(200)
    End If

    If Not CurrentPort Is Nothing Then
      If CurrentPort.IsOpen Then
        ' Raised directly rather than through the worker, because the worker may already have
        ' stopped reporting.
        RaiseEvent DeviceUnPlugged(Me, New DeviceEventArgs(CurrentPort.PortName))
      End If
    End If

    CloseCurrentPort()
    ' A ping left unanswered must not count against the next connection.
    Established = False
    numTrials = 0
  End Sub

#End Region

#Region "Write/Read"

  ''' <summary>
  ''' The general Write function
  ''' </summary>
  ''' <param name="data"></param>
  ''' <returns>boolean success status</returns>
  ''' <remarks></remarks>
  Public Function Write(ByVal data As String)

    ' Returns False when no open port is held or the port write throws; the lock keeps this write
    ' apart from ReadExisting.
    SyncLock _writeLock

      If CurrentPort Is Nothing Then Return False
      If Not CurrentPort.IsOpen Then Return False

      Try
        CurrentPort.Write(data)
      Catch
        Return False
      End Try
    End SyncLock
    Return True
  End Function

  Public Function SendCommand(ByVal command As String)
    ' Adds a carriage return only if none appears anywhere in the command, so a command containing
    ' an embedded \r is sent unchanged.
    If Not command.Contains(vbCr) Then
      command += vbCr
    End If
    Return Write(command)
  End Function


  ''' <summary>
  ''' Reads existing data
  ''' </summary>
  ''' <returns>Data read</returns>
  ''' <remarks></remarks>
  Public Function ReadExisting() As String
    ' Failures and a missing or closed port all give an empty string, which ReadData treats as
    ' nothing received.
    SyncLock _writeLock
      If CurrentPort Is Nothing Then Return ""
      If Not CurrentPort.IsOpen Then Return ""
      Try
        Return CurrentPort.ReadExisting()
      Catch
      End Try
    End SyncLock

    Return ""
  End Function

#End Region

#Region "Port Selection"
  Public Sub SetPort(ByVal comport As String)
    ' "Auto", in any letter case, clears the fixed port and turns scanning and discovery back on;
    ' any other value pins the scan to that name and sets StopDiscovery.
    If String.Equals(comport, "Auto", StringComparison.CurrentCultureIgnoreCase) Then
      _comPort = ""
    Else
      _comPort = comport
    End If

    StopDiscovery = _comPort <> ""

    If _comPort <> "" Then
      ' With no port held, the running scan picks up the new name on its next pass, so no restart
      ' is needed.
      If CurrentPort Is Nothing Then Exit Sub

      If CurrentPort.PortName = _comPort Then Exit Sub

      ' Reconnects only when a different port is currently open.
      Disconnect()
      Connect()
    End If
  End Sub
#End Region

End Class

''' <summary>
''' Carries the port name for DevicePlugged and DeviceUnPlugged; it is set only through the
''' constructor.
''' </summary>
Public Class DeviceEventArgs
  Inherits EventArgs

  Private _portName As String = ""
  Public Property PortName() As String
    Get
      Return _portName
    End Get
    Private Set(ByVal value As String)
      _portName = value
    End Set
  End Property

  Public Sub New(ByVal portName As String)
    Me.PortName = portName
  End Sub

End Class

''' <summary>
''' Carries raw received text after discovery replies are removed and carriage returns are
''' normalized, before it is split into commands.
''' </summary>
Public Class DeviceDataReceivedEventArgs
  Inherits EventArgs

  Private _data As String = ""
  Public Property Data() As String
    Get
      Return _data
    End Get
    Private Set(ByVal value As String)
      _data = value
    End Set
  End Property

  Public Sub New(ByVal dataRead As String)
    Data = dataRead
  End Sub
End Class

''' <summary>
''' Reports one port probe: Open with an empty description on success, or Closed with an exception
''' message or "Device not found.".
''' </summary>
Public Class DeviceComCheckedEventArgs
  Inherits EventArgs

  Private _portName As String = ""
  Public Property PortName() As String
    Get
      Return _portName
    End Get
    Set(ByVal value As String)
      _portName = value
    End Set
  End Property

  Private _portStatus As ComPortStatus = ComPortStatus.None
  Public Property PortStatus() As ComPortStatus
    Get
      Return _portStatus
    End Get
    Set(ByVal value As ComPortStatus)
      _portStatus = value
    End Set
  End Property

  Private _errorDescription As String = ""
  Public Property ErrorDescription() As String
    Get
      Return _errorDescription
    End Get
    Set(ByVal value As String)
      _errorDescription = value
    End Set
  End Property

  Public Sub New(ByVal portName As String, ByVal portStatus As ComPortStatus, ByVal errorDescription As String)
    Me.PortName = portName
    Me.PortStatus = portStatus
    Me.ErrorDescription = errorDescription
  End Sub

End Class

''' <summary>
''' One complete response: Data is the whole line, CommandText the part before the first "=", and
''' CommandArguments the rest.
''' </summary>
Public Class DeviceCommandEventArgs
  Inherits EventArgs

  Private _data As String = ""
  Public Property Data() As String
    Get
      Return _data
    End Get
    Set(ByVal value As String)
      _data = value
    End Set
  End Property

  Private _commandText As String = ""
  Public Property CommandText() As String
    Get
      Return _commandText
    End Get
    Set(ByVal value As String)
      _commandText = value
    End Set
  End Property

  Private _commandArguments As String = ""
  Public Property CommandArguments() As String
    Get
      Return _commandArguments
    End Get
    Set(ByVal value As String)
      _commandArguments = value
    End Set
  End Property

  ''' <summary>
  ''' A DeviceCommand handler sets this to remove the just-cached arguments from StoredCommands.
  ''' </summary>
  Private _removeFromCache As Boolean = False
  Public Property RemoveFromCache() As Boolean
    Get
      Return _removeFromCache
    End Get
    Set(ByVal value As Boolean)
      _removeFromCache = value
    End Set
  End Property

  Public Sub New()
    Data = ""
    CommandText = ""
    CommandArguments = ""
  End Sub

  Public Sub New(ByVal data As String, ByVal commandText As String, ByVal commandArguments As String)
    MyBase.New()
    Me.Data = data
    Me.CommandText = commandText
    Me.CommandArguments = commandArguments
  End Sub
End Class

End Namespace
