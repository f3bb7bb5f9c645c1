' Stand-in for the motor controller (a device) that the program talks to over a serial port at
' 115200 8N1. It answers the program's commands from its own state: what is set reads back, the clock
' runs, SD card files deleted are gone, and inputs and readings change over time.
' Usage: mono SerialController.exe [n] [control:power]   (links /dev/ttyUSB<n>, default 97;
' "q" + Enter, Ctrl+C or SIGTERM stops it; -v prints the traffic)
Partial Module Controller
    Private Const Confirm As String = "321654987"
    Private Trn As String = "RCB200:PWR2460"
    Private Fid As String   ' ID of the firmware loaded through the serial loader (Loader.vb), else Nothing
    Private verbose As Boolean

    ' Channels per reading; what the stand-in's control unit and power unit have.
    Private ReadOnly Channels As New Dictionary(Of String, Integer) From {
        {"AI", 4}, {"AIC", 4}, {"PI", 5}, {"PIC", 5}, {"DI", 9}, {"D", 1}, {"DO", 1}, {"FS", 1}, {"FF", 1},
        {"A", 4}, {"M", 2}, {"P", 2}, {"S", 2}, {"F", 2}, {"E", 2}, {"T", 3}, {"V", 3}, {"UT", 1}}
    Private Const DigitalOutputs As Integer = 2

    ' Constant lists for the script compiler (code = position; "-" = unused code).
    Private ReadOnly ConfigNames As String = "EE BKD OVL UVL THLD MXMD PWMF CPRI RWD ECHOF RSBR ACS AMS CLIN DFC DINA DINL DOA DOL AMOD AMIN AMAX ACTR ADB ALIN AINA AMINA AMAXA APOL PMOD PMIN PMAX PCTR PDB PLIN PINA PMINA PMAXA PPOL MMOD MXPF MXPR ALIM ATRIG ATGA ATGD KP KI KD PIDM ICAP MAC MDEC MVEL MXRPM MXTRN CLERD BPOL BLSTD BLFB BHOME BLL BHL BLLA BHLA SXC SXM ZAIC ZPAO ZPAC - - EMOD EPPR ELL EHL ELLA EHLA EHOME SKUSE SKMIN SKMAX SKCTR SKDB SKLIN CEN CNOD CBR CHB CAS CLSN CSRT CTPS SCRO BMOD BADJ BADV BZPW BFBK BEE"
    Private ReadOnly CommandNames As String = "G M P S C CB VAR AC DC DS D1 D0 - H EX MG MS PR PX PRX AX DX B SX CS - RC EES BND"
    Private ReadOnly ValueNames As String = "A M P S C CB VAR SR CR BCR BS BSR BA V D DI AI PI T F FS FF B DO E CIS CIA CIP TM LK UT - TR K DR AIC PIC MA CL CAN CF MGD MGT MGM MGS MGY - - FM HS - AD"

    ' State. Configuration is keyed "NAME" (one value) or "NAME ch" (per channel).
    Private lk As New Object()
    Private config As New Dictionary(Of String, String)
    Private eeprom As New Dictionary(Of String, String)
    ' A lock key (not "0") guards the configuration: "%UK key" unlocks the next command that reads
    ' or writes it; "?lk" tells whether the controller is locked now.
    Private lockKey As String = "0"
    Private unlocked As Boolean
    Private clockOffset As Double
    Private digitalOut As Integer
    Private motor(3) As Integer
    Private emergencyStop As Boolean
    Private calibrating As Boolean
    Private calibrationSource As Integer
    Private scriptRunning As Boolean = True
    Private downloading As Boolean
    Private lastLine As DateTime
    Private dfuUntil As DateTime
    Private history As New List(Of String)
    Private streamInterval As Integer
    Private nodes As Integer() = {0, 1, 3, 5}   ' node type nibbles on the bus: 1 this unit, 3 and 5 two others
    Private sdFiles As New SortedDictionary(Of String, String)
    Private ReadOnly started As DateTime = DateTime.Now
    Private lines As New BlockingCollection(Of String)

    Sub Main(ByVal args As String())
        Dim n As String = "97"
        For Each a As String In args
            If a = "-v" Then
                verbose = True
            ElseIf a.Contains(":") Then
                Trn = a
            Else
                n = a
            End If
        Next
        FactoryDefaults()
        sdFiles("LOG00001.TXT") = "Time,AI1,AI2" & vbCr & "0,2500,2480" & vbCr & "1,2510,2475"
        sdFiles("LOG00002.TXT") = "Time,Amps1,Amps2" & vbCr & "0,0,0" & vbCr & "1,12,15" & vbCr & "2,25,31"

        PseudoTerminal.Open("/dev/ttyUSB" & n)
        ' Ctrl+C and SIGTERM remove the link before the stand-in ends.
        Dim term As New Thread(Sub()
                                   Dim signals() As Mono.Unix.UnixSignal = {New Mono.Unix.UnixSignal(Mono.Unix.Native.Signum.SIGTERM), New Mono.Unix.UnixSignal(Mono.Unix.Native.Signum.SIGINT)}
                                   Mono.Unix.UnixSignal.WaitAny(signals)
                                   PseudoTerminal.Close()
                                   Environment.Exit(0)
                               End Sub)
        term.IsBackground = True
        term.Start()
        Console.WriteLine("Simulated controller " & Trn & " on " & PseudoTerminal.LinkPath & " (" & PseudoTerminal.SlaveName & ")")

        StartThread(AddressOf ReadLoop)
        StartThread(AddressOf CommandLoop)
        StartThread(AddressOf StreamLoop)
        StartThread(AddressOf ScriptLoop)
        Do
            Dim input As String = Console.ReadLine()
            If input Is Nothing Then Thread.Sleep(Timeout.Infinite)
            If input.Trim().ToLower() = "q" Then Exit Do
        Loop
        PseudoTerminal.Close()
    End Sub

    Private Sub StartThread(ByVal body As ThreadStart)
        Dim t As New Thread(body)
        t.IsBackground = True
        t.Start()
    End Sub

    ' Factory configuration, "NAME channels defaults": 0 channels is one value without a channel;
    ' the defaults are given per channel, the last one repeating.
    Private ReadOnly Defaults As String() = {
        "CPRI 3 0,1,3", "RWD 0 10", "ACS 0 1", "AMS 2 1", "DINL 9 0", "DINA 9 0", "DOA 2 0",
        "AINA 4 0", "AMOD 4 0", "AMIN 4 100", "ACTR 4 2500", "AMAX 4 4900", "ALIN 4 0", "ADB 4 5", "AMINA 4 0", "AMAXA 4 0",
        "PINA 5 0", "PMOD 5 0", "PMIN 5 1000", "PCTR 5 1500", "PMAX 5 2000", "PLIN 5 0", "PDB 5 5", "PMINA 5 0", "PMAXA 5 0",
        "PWMF 0 160", "OVL 0 50", "THLD 0 1", "ALIM 2 120", "MXPF 2 100", "MMOD 2 0", "CLIN 2 0", "MAC 2 500", "MDEC 2 500",
        "PIDM 2 0", "KP 2 20", "KI 2 10", "KD 2 0", "SXM 0 5", "SXC 5 0,25,50,75,100", "ZPAC 4 1024"}

    Private Sub FactoryDefaults()
        config.Clear()
        For Each d As String In Defaults
            Dim parts As String() = d.Split(" "c)
            Dim values As String() = parts(2).Split(","c)
            If parts(1) = "0" Then config(parts(0)) = values(0)
            For ch As Integer = 1 To CInt(parts(1))
                config(parts(0) & " " & ch) = values(Math.Min(ch, values.Length) - 1)
            Next
        Next
        eeprom = New Dictionary(Of String, String)(config)
    End Sub

    ''' <summary>
    ''' ENQ is answered at once, outside the command lines; lines end with CR (LF and NUL are ignored).
    ''' </summary>
    Private Sub ReadLoop()
        Dim line As New StringBuilder()
        Do
            Dim received As Byte() = PseudoTerminal.Receive(100)
            ' In its loader the controller takes the bytes as a firmware transfer.
            If Loader.Active Then
                Dim newFid As String = Loader.Feed(received)
                If newFid IsNot Nothing Then Fid = newFid
                Continue Do
            End If
            For Each b As Byte In received
                Select Case b
                    Case 5
                        If DateTime.Now >= dfuUntil Then PseudoTerminal.Send(Chr(6))
                    Case 13
                        lines.Add(line.ToString())
                        line.Clear()
                    Case 0, 10
                    Case Else
                        line.Append(Chr(b))
                End Select
            Next
        Loop
    End Sub

    Private Sub CommandLoop()
        Do
            Dim line As String = lines.Take()
            If DateTime.Now < dfuUntil Then Continue Do
            If verbose Then Console.WriteLine("<< " & line)
            SyncLock lk
                If Value("ECHOF") <> "1" Then Reply(line)
                ' Other lines in a download (the program's keep-alive queries) are commands as usual.
                If downloading AndAlso line.StartsWith(":") AndAlso (DateTime.Now - lastLine).TotalSeconds < 2 Then
                    lastLine = DateTime.Now
                    Reply(ScriptLine(line))
                    Continue Do
                End If
                If line.StartsWith(":") Then downloading = False
                ' Several commands may share a line, separated by "_" outside quotes.
                For Each command As String In Regex.Split(line, "_(?=(?:[^""]*""[^""]*"")*[^""]*$)")
                    If command.Trim() <> "" Then Reply(Execute(command.Trim()))
                Next
            End SyncLock
        Loop
    End Sub

    ''' <summary>
    ''' "# n" repeats the queries received since the last "# C" every n ms.
    ''' </summary>
    Private Sub StreamLoop()
        Do
            Dim interval As Integer = streamInterval
            Thread.Sleep(If(interval > 0, interval, 50))
            SyncLock lk
                If streamInterval > 0 AndAlso DateTime.Now >= dfuUntil Then
                    For Each q As String In history
                        Reply(Execute(q, False))
                    Next
                End If
            End SyncLock
        Loop
    End Sub

    Private Sub Reply(ByVal text As String)
        If text Is Nothing Then Return
        If verbose Then Console.WriteLine(">> " & text.Replace(vbCr, " | "))
        PseudoTerminal.Send(text & vbCr)
    End Sub

    ''' <summary>
    ''' Runs one command; returns the reply lines joined by CR, or Nothing for no reply.
    ''' </summary>
    Private Function Execute(ByVal command As String, Optional ByVal remember As Boolean = True) As String
        ' "@NN" sends the command to node NN on the bus; the other nodes answer like this one.
        If command.StartsWith("@") AndAlso command.Length > 3 Then command = command.Substring(3)
        Dim kind As Char = command(0)
        Dim parts As String() = command.Substring(1).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim name As String = If(parts.Length > 0, parts(0).ToUpper(), "")
        Dim args As String() = parts.Skip(1).ToArray()
        Select Case kind
            Case "?"c
                If remember AndAlso Not history.Contains(command) AndAlso history.Count < 32 Then history.Add(command)
                Return Query(name, args)
            Case "~"c
                If Not UseUnlock() Then Return "-"
                If args.Length > 0 Then Return name & "=" & Value(name & " " & args(0), Value(name))
                Dim values = config.Where(Function(p) p.Key.StartsWith(name & " ")).OrderBy(Function(p) Val(p.Key.Substring(name.Length + 1))).Select(Function(p) p.Value).ToArray()
                Return name & "=" & If(values.Length > 0, String.Join(":", values), Value(name))
            Case "^"c
                If Not UseUnlock() Then Return "-"
                If args.Length = 0 OrElse args.Any(Function(a) Not IsNumeric(a)) Then Return "-"
                config(If(args.Length = 1, name, name & " " & args(0))) = args(args.Length - 1)
                Return "+"
            Case "!"c
                Return MotorCommand(name, args.Select(Function(a) CInt(Val(a))).ToArray())
            Case "%"c
                Return Maintenance(name, args, command)
            Case "#"c
                If name = "C" Then history.Clear()
                streamInterval = If(IsNumeric(name), CInt(name), 0)
                Return Nothing
            Case "|"c
                Dim names As String = If(name = "~", ConfigNames, If(name = "!", CommandNames, ValueNames))
                Dim list As String() = names.Split(" "c)
                Return String.Join(vbCr, Enumerable.Range(0, list.Length).Where(Function(i) list(i) <> "-").Select(Function(i) "|" & name & "=" & list(i) & ":" & i))
        End Select
        Return "-"
    End Function

    ''' <summary>True when no lock key is set or the last "%UK" gave the right key; that unlock is then used up.</summary>
    Private Function UseUnlock() As Boolean
        Dim allowed As Boolean = lockKey = "0" OrElse unlocked
        unlocked = False
        Return allowed
    End Function

    Private Function Value(ByVal key As String, Optional ByVal fallback As String = "0") As String
        Return If(config.ContainsKey(key), config(key), fallback)
    End Function

    Private Function Query(ByVal name As String, ByVal args As String()) As String
        Select Case name
            Case "TRN"
                Return "TRN=" & Trn
            Case "FID"
                Return "FID=" & If(Fid, "Controller v1.3 " & Trn.Replace(":", " ") & " 01/12/2026")
            Case "LK"
                Return "LK=" & If(lockKey <> "0" AndAlso Not unlocked, "1", "0")
            Case "TM"
                Return "TM=" & CLng(Math.Floor((DateTime.Now - New DateTime(2000, 1, 1)).TotalSeconds + clockOffset))
            Case "CL"
                Dim word As Long = 0
                For i As Integer = 0 To nodes.Length - 1
                    word = word Or (CLng(nodes(i)) << (4 * i))
                Next
                Return "CL=" & word & ":0:0:0"
            Case "MBV", "MBB"
                If args.Length < 2 Then Return "-"
                Dim first As Integer = CInt(Val(args(0))), count As Integer = Math.Min(CInt(Val(args(1))), 6)
                If first < 0 OrElse count < 1 OrElse first + count > intVars.Length Then Return "-"
                Dim values As Integer() = If(name = "MBB", boolVars.Select(Function(v) If(v, 1, 0)).ToArray(), intVars)
                Return name & "=" & String.Join(":", values.Skip(first).Take(count))
        End Select
        If Not Channels.ContainsKey(name) Then Return "-"
        If args.Length > 0 Then
            Dim ch As Integer = CInt(Val(args(0)))
            If ch < 1 OrElse ch > Channels(name) Then Return "-"
            Return name & "=" & Reading(name, ch)
        End If
        Return name & "=" & String.Join(":", Enumerable.Range(1, Channels(name)).Select(Function(ch) Reading(name, ch)))
    End Function

    ''' <summary>
    ''' Readings of input k (1-based) at this moment; they drift with time and follow the commands.
    ''' </summary>
    Private Function Reading(ByVal name As String, ByVal k As Integer) As Integer
        Dim t As Double = (DateTime.Now - started).TotalSeconds
        Dim noise As Integer = CInt(3 * Math.Sin(t * 37 + k * 11))
        Dim din As Integer = (1 << (CInt(Math.Floor(t)) Mod Channels("DI"))) Or If(CInt(Math.Floor(t / 4)) Mod 2 = 1, &H80, 0)
        Select Case name
            Case "AI", "AIC"
                ' Calibration bench: 2.5 V on every input (5 V on input 1 after "!d 1"); input k reads
                ' 0.4 % per k low, which "^ZAIC k" corrects in thousandths.
                If calibrating Then Return (If(calibrationSource = 1 AndAlso k = 1, 5000, 2500) * (250 - k) \ 250 + noise) * (1000 + CInt(Value("ZAIC " & k))) \ 1000
                Return 2500 + CInt(1500 * Math.Sin(t / 2 + k))
            Case "PI", "PIC"
                Return 1500 + CInt(500 * Math.Sin(t + k))
            Case "DI"
                Return (din >> (k - 1)) And 1
            Case "D"
                Return din
            Case "DO"
                Return digitalOut
            Case "FS"
                Return 1 Or If(scriptRunning, &H80, 0)
            Case "FF"
                Return If(emergencyStop, &H10, 0)
            Case "A"
                ' Calibration bench: full power drives 120 A (24 V at half duty into 0.1 ohm); output k
                ' reads 2 A per k low, which "^ZPAC k" corrects (1024 = no correction).
                If calibrating Then Return (Math.Abs(motor(k - 1)) * (120 - 2 * k) \ 100 + Math.Abs(noise)) * CInt(Value("ZPAC " & k, "1024")) \ 1024
                Return Math.Abs(motor(k - 1)) * 15 \ 100 + Math.Abs(noise)
            Case "S"
                Return motor(k - 1) * 3
            Case "M", "P", "F"
                Return motor(k - 1)
            Case "T"
                Return 30 + k + CInt(2 * Math.Sin(t / 20))
            Case "V"
                Return New Integer() {130, 240, 4950}(k - 1) + noise
            Case "UT"
                Return CInt(t)
        End Select
        Return 0
    End Function

    Private Function MotorCommand(ByVal name As String, ByVal args As Integer()) As String
        Select Case name
            Case "M"
                For i As Integer = 0 To Math.Min(args.Length, 3) - 1
                    motor(i) = If(emergencyStop, 0, args(i))
                Next
            Case "G", "Z", "W"
                ' !G ch v, and !z v / !w v for the third and fourth power outputs (calibration).
                Dim ch As Integer = If(name = "G", If(args.Length > 0, args(0), 0), If(name = "Z", 3, 4))
                If ch < 1 OrElse ch > 4 OrElse args.Length < If(name = "G", 2, 1) Then Return "-"
                motor(ch - 1) = If(emergencyStop, 0, args(args.Length - 1))
            Case "D0", "D1"
                If args.Length < 1 OrElse args(0) < 1 OrElse args(0) > DigitalOutputs Then Return "-"
                digitalOut = If(name = "D1", digitalOut Or (1 << (args(0) - 1)), digitalOut And Not (1 << (args(0) - 1)))
            Case "D"
                calibrationSource = If(args.Length > 0, args(0), 0)
            Case "EX"
                emergencyStop = True
                Array.Clear(motor, 0, motor.Length)
            Case "MG"
                emergencyStop = False
            Case "R"
                ' !r runs the script, !r 0 stops it, !r 2 restarts it from the beginning.
                Dim mode As Integer = If(args.Length > 0, args(0), 1)
                If mode = 2 Then ResetScript()
                scriptRunning = mode <> 0
            Case "GO", "HT"
            Case Else
                Return "-"
        End Select
        Return "+"
    End Function

    Private Function Maintenance(ByVal name As String, ByVal args As String(), ByVal command As String) As String
        Dim confirmed As Boolean = args.Contains(Confirm)
        Dim fileName As String = If(command.Contains(""""), command.Split(""""c)(1), If(args.Length > 0, args(0), ""))
        Select Case name
            Case "EESAV"
                eeprom = New Dictionary(Of String, String)(config)
            Case "EELD"
                config = New Dictionary(Of String, String)(eeprom)
                calibrating = False
            Case "EERST"
                If Not confirmed OrElse Not UseUnlock() Then Return "-"
                FactoryDefaults()
            Case "LK"
                If args.Length <> 1 OrElse Not IsNumeric(args(0)) OrElse Not UseUnlock() Then Return "-"
                lockKey = CLng(args(0)).ToString()
            Case "UK"
                unlocked = lockKey = "0" OrElse (args.Length = 1 AndAlso IsNumeric(args(0)) AndAlso CLng(args(0)).ToString() = lockKey)
                If Not unlocked Then Return "-"
            Case "STIME"
                If args.Length <> 1 OrElse Not IsNumeric(args(0)) Then Return "-"
                clockOffset = CLng(args(0)) - (DateTime.Now - New DateTime(2000, 1, 1)).TotalSeconds
            Case "SLD"
                If Not confirmed Then Return "-"
                downloading = True
                lastLine = DateTime.Now
                scriptRunning = False
                loading.Clear()
                ResetScript()
                Return "HLD"
            Case "CLMOD"
                If Not confirmed Then Return "-"
                calibrating = True
            Case "CLSAV"
                If Not confirmed Then Return "-"
                calibrating = False
                eeprom = New Dictionary(Of String, String)(config)
            Case "DFU"
                ' The controller restarts into its USB loader: the serial link is silent for a while,
                ' and the loader shows as /dev/dfu<n> (stubs/DFULoader looks for it).
                If Not confirmed Then Return "-"
                dfuUntil = DateTime.Now.AddSeconds(5)
                PseudoTerminal.LinkFor(PseudoTerminal.LinkPath.Replace("ttyUSB", "dfu"), 5000)
                streamInterval = 0
                Array.Clear(motor, 0, motor.Length)
            Case "FLD"
                ' The controller restarts into its serial loader (Loader.vb) to receive new firmware.
                If Not confirmed Then Return "-"
                streamInterval = 0
                Array.Clear(motor, 0, motor.Length)
                Loader.Start(Query("FID", args).Substring(4))
            Case "SDIR"
                Return String.Join(vbCr, sdFiles.Keys.Concat({"+"}))
            Case "SREAD"
                If Not sdFiles.ContainsKey(fileName) Then Return "-"
                Return sdFiles(fileName) & vbCr & "+"
            Case "SDEL"
                Return If(sdFiles.Remove(fileName), "+", "-")
            Case "SERAZ"
                If Not confirmed Then Return "-"
                Thread.Sleep(1500)
                sdFiles.Clear()
            Case Else
                Return "-"
        End Select
        Return "+"
    End Function
End Module
