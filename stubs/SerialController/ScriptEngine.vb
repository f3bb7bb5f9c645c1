' Keeps a downloaded script as bytes and runs it as a stack machine. ScriptLine decodes each Intel
' HEX record, checks its length and checksum, and writes its data at the record's address into a
' growing buffer, filling any gap with zeros; the end record copies that buffer into the code that
' runs. ScriptLoop wakes every millisecond while a script is running (every 20 ms otherwise),
' counts started timers down by the whole milliseconds elapsed, and inside its SyncLock runs up to
' 100 steps unless a Wait is pending. StepScript decodes one op-code at pc, reads inline operands
' (little-endian constants, length-prefixed strings) and pops jump targets, indexes and values
' from the stack, where the second operand lies on top; running past the end of the code acts as
' the end of the program. Any exception in a step stops the script and prints the offset it
' reached.
Imports Evrelio.MicroBasic.Compiler.Common

' The simulated controller's script engine: it stores the script downloaded after "%SLD" (Intel HEX
' lines of MicroBasic byte code, the op-codes of Evrelio.MicroBasic's DeviceCommand), runs it while
' "!r" has it started, and holds its integer and boolean variables, which "?MBV" and "?MBB" read.
' The script's GetValue/GetConfig read the controller's own readings and configuration, SetConfig and
' SetCommand change them, and Print writes to this program's output.
Partial Module Controller
    Private Const ScriptCapacity As Integer = 4096   ' bytes of script storage
    Private scriptCode As Byte() = {}
    Private loading As New List(Of Byte)
    Private pc As Integer
    Private stack As New Stack(Of Integer)
    Private calls As New Stack(Of Integer)
    Private intVars(1023) As Integer
    Private boolVars(1023) As Boolean
    Private timerCount(3) As Integer
    Private timerCounting(3) As Boolean
    Private waitUntil As DateTime

    ''' <summary>
    ''' Back to the first instruction with cleared variables, stacks and timers ("!r 2", a new download).
    ''' </summary>
    Private Sub ResetScript()
        pc = 0
        stack.Clear()
        calls.Clear()
        Array.Clear(intVars, 0, intVars.Length)
        Array.Clear(boolVars, 0, boolVars.Length)
        Array.Clear(timerCount, 0, timerCount.Length)
        Array.Clear(timerCounting, 0, timerCounting.Length)
        waitUntil = DateTime.MinValue
    End Sub

    ''' <summary>
    ''' One line of a script download (Intel HEX): "+" when stored, "-" on a bad checksum or beyond
    ''' the script storage. The end record, or 2 s without a line, ends the download; the end record
    ''' reports the stored size.
    ''' </summary>
    Private Function ScriptLine(ByVal line As String) As String
        Dim record As New List(Of Byte)
        For i As Integer = 1 To line.Length - 2 Step 2
            Dim b As Byte
            If Not Byte.TryParse(line.Substring(i, 2), Globalization.NumberStyles.HexNumber, Nothing, b) Then Return "-"
            record.Add(b)
        Next
        If record.Count < 5 OrElse record.Count <> record(0) + 5 OrElse (record.Sum(Function(b) CInt(b)) And &HFF) <> 0 Then Return "-"
        Dim address As Integer = record(1) * 256 + record(2)
        If record(3) = 1 Then
            downloading = False
            scriptCode = loading.ToArray()
            Console.WriteLine("Script stored: " & scriptCode.Length & " bytes")
        ElseIf address + record(0) > ScriptCapacity Then
            Return "-"
        End If
        Do While loading.Count < address + record(0)
            loading.Add(0)
        Loop
        For i As Integer = 0 To record(0) - 1
            loading(address + i) = record(4 + i)
        Next
        Return "+"
    End Function

    ''' <summary>
    ''' Runs the started script about 100 instructions a millisecond; Wait and the timers follow the
    ''' clock. A fault (empty stack, index out of range, division by zero...) stops the script.
    ''' </summary>
    Private Sub ScriptLoop()
        Dim last As DateTime = DateTime.Now
        Do
            Thread.Sleep(If(scriptRunning AndAlso scriptCode.Length > 0, 1, 20))
            SyncLock lk
                Dim elapsed As Integer = CInt(Math.Floor((DateTime.Now - last).TotalMilliseconds))
                last = last.AddMilliseconds(elapsed)
                For t As Integer = 0 To 3
                    If timerCounting(t) Then timerCount(t) = Math.Max(0, timerCount(t) - elapsed)
                Next
                Try
                    For i As Integer = 1 To 100
                        If Not scriptRunning OrElse scriptCode.Length = 0 OrElse DateTime.Now < waitUntil Then Exit For
                        StepScript()
                    Next
                Catch ex As Exception
                    Console.WriteLine("Script error at offset " & pc & ": " & ex.Message)
                    scriptRunning = False
                End Try
            End SyncLock
        Loop
    End Sub

    Private Sub StepScript()
        Dim op As DeviceCommand = If(pc < scriptCode.Length, CType(scriptCode(pc), DeviceCommand), DeviceCommand.ENDPROG)
        pc += 1
        Dim a, b As Integer
        Select Case op
            Case DeviceCommand.ENDPROG
                scriptRunning = False
                pc = 0
            Case DeviceCommand.CONST0
                stack.Push(0)
            Case DeviceCommand.CONST8, DeviceCommand.CONST16, DeviceCommand.CONST32
                Dim size As Integer = If(op = DeviceCommand.CONST8, 1, If(op = DeviceCommand.CONST16, 2, 4))
                For i As Integer = size - 1 To 0 Step -1
                    a = (a << 8) Or scriptCode(pc + i)
                Next
                pc += size
                stack.Push(a)
            Case DeviceCommand.ILOAD
                stack.Push(intVars(stack.Pop()))
            Case DeviceCommand.ISTORE
                a = stack.Pop()
                intVars(a) = stack.Pop()
            Case DeviceCommand.BLOAD
                stack.Push(If(boolVars(stack.Pop()), -1, 0))
            Case DeviceCommand.BSTORE
                a = stack.Pop()
                boolVars(a) = stack.Pop() <> 0
            Case DeviceCommand.ABS
                stack.Push(Math.Abs(stack.Pop()))
            Case DeviceCommand.NEG
                stack.Push(-stack.Pop())
            Case DeviceCommand.INV
                stack.Push(Not stack.Pop())
            Case DeviceCommand.INC
                stack.Push(stack.Pop() + 1)
            Case DeviceCommand.DEC
                stack.Push(stack.Pop() - 1)
            Case DeviceCommand.BOOL
                stack.Push(If(stack.Pop() <> 0, -1, 0))
            Case DeviceCommand.JUMPIFTRUE, DeviceCommand.JUMPIFFALSE
                a = stack.Pop()
                If (stack.Pop() <> 0) = (op = DeviceCommand.JUMPIFTRUE) Then pc = a
            Case DeviceCommand.JUMP
                pc = stack.Pop()
            Case DeviceCommand.CALL
                a = stack.Pop()
                calls.Push(pc)
                pc = a
            Case DeviceCommand.RETURN
                pc = calls.Pop()
            Case DeviceCommand.WAITTIME
                waitUntil = DateTime.Now.AddMilliseconds(stack.Pop())
            Case DeviceCommand.PRINTSTRING
                a = scriptCode(pc)
                Console.Write(New String(scriptCode.Skip(pc + 1).Take(a).Select(Function(c) ChrW(c)).ToArray()))
                pc += a + 1
            Case DeviceCommand.PRINTVAL
                Console.Write(stack.Pop())
            Case DeviceCommand.PRINTBOOL
                Console.Write(If(stack.Pop() <> 0, "True", "False"))
            Case DeviceCommand.SETCONF, DeviceCommand.SETCMD
                b = stack.Pop()
                a = stack.Pop()
                Dim name As String = If(op = DeviceCommand.SETCONF, ConfigNames, CommandNames).Split(" "c)(stack.Pop())
                If op = DeviceCommand.SETCONF Then config(name & " " & a) = b.ToString() Else MotorCommand(name, {a, b})
            Case DeviceCommand.GETCONF
                a = stack.Pop()
                Dim name As String = ConfigNames.Split(" "c)(stack.Pop())
                stack.Push(CInt(Val(Value(name & " " & a, Value(name)))))
            Case DeviceCommand.GETVAL
                a = stack.Pop()
                stack.Push(Reading(ValueNames.Split(" "c)(stack.Pop()), a))
            Case DeviceCommand.GETTIMCNT
                stack.Push(timerCount(stack.Pop()))
            Case DeviceCommand.SETTIMCNT
                b = stack.Pop()
                a = stack.Pop()
                timerCount(a) = b
                timerCounting(a) = True
            Case DeviceCommand.SETTIMSTOP
                b = stack.Pop()
                timerCounting(stack.Pop()) = b = 0
            Case DeviceCommand.GETTIMSTOP
                stack.Push(If(timerCounting(stack.Pop()), 0, -1))
            Case DeviceCommand.SQRT, DeviceCommand.SIN, DeviceCommand.COS, DeviceCommand.ATAN
                ' Results are thousandths; Sin and Cos take degrees, Atan gives them.
                Dim x As Double = stack.Pop()
                Select Case op
                    Case DeviceCommand.SQRT : x = Math.Sqrt(x)
                    Case DeviceCommand.SIN : x = Math.Sin(x * Math.PI / 180)
                    Case DeviceCommand.COS : x = Math.Cos(x * Math.PI / 180)
                    Case Else : x = Math.Atan(x) * 180 / Math.PI
                End Select
                stack.Push(CInt(Math.Round(x * 1000)))
            Case Else
                ' Two operands: op1 op op2, op2 on top.
                b = stack.Pop()
                a = stack.Pop()
                stack.Push(Binary(op, a, b))
        End Select
    End Sub

    Private Function Binary(ByVal op As DeviceCommand, ByVal a As Integer, ByVal b As Integer) As Integer
        Select Case op
            Case DeviceCommand.PLUS : Return a + b
            Case DeviceCommand.MINUS : Return a - b
            Case DeviceCommand.MULT : Return a * b
            Case DeviceCommand.DIV : Return a \ b
            Case DeviceCommand.MOD : Return a Mod b
            Case DeviceCommand.AND : Return a And b
            Case DeviceCommand.OR : Return a Or b
            Case DeviceCommand.XOR : Return a Xor b
            Case DeviceCommand.LSL : Return a << b
            Case DeviceCommand.LSR : Return a >> b
            Case DeviceCommand.IFEQ : Return If(a = b, -1, 0)
            Case DeviceCommand.IFNE : Return If(a <> b, -1, 0)
            Case DeviceCommand.IFGT : Return If(a > b, -1, 0)
            Case DeviceCommand.IFGTE : Return If(a >= b, -1, 0)
            Case DeviceCommand.IFLT : Return If(a < b, -1, 0)
            Case DeviceCommand.IFLTE : Return If(a <= b, -1, 0)
        End Select
        Throw New InvalidOperationException("invalid command " & CInt(op))
    End Function
End Module
