#define MULTITHREAD

namespace Evrelio.MicroBasic.Simulator
{
    
    using System;
    using System.ComponentModel;
    using System.Collections.Generic;
    using System.Threading;
    using System.Text;
    #region Using Directives

    using Evrelio.MicroBasic.Compiler.Common;
    using System.Windows.Forms;


    #endregion

    public class MicroBasicSimulator
    {
        #region Attributes

        protected const int NumIntVariables = 1024;
        protected const int NumBoolVariables = 1024;
        protected const int VarStackSize = 256;
        protected const int CallStackSize = 64;

        protected const int FALSE = 0;
        protected const int TRUE = -1;

        #endregion


        #region Properties

        private IMicroBasicConsole _console;

        public IMicroBasicConsole Console
        {
            get { return _console; }
            set { _console = value; }
        }

        private bool _isRunning;

        public bool IsRunning
        {
            get { return _isRunning; }
            set { _isRunning = value; }
        }



        private byte[] _code;

        public byte[] Code
        {
            get { return _code; }
            set { _code = value; }
        }

        private int _pointer;

        private int Pointer
        {
            get { return _pointer; }
            set { _pointer = value; }
        }

        private int[] _intVars;

        private int[] IntVars
        {
            get { return _intVars; }
            set { _intVars = value; }
        }

        private bool[] _boolVars;

        private bool[] BoolVars
        {
            get { return _boolVars; }
            set { _boolVars = value; }
        }


        private Stack<int> _varStack;

        private Stack<int> VarStack
        {
            get { return _varStack; }
            set { _varStack = value; }
        }



        private Stack<int> _callStack;

        public Stack<int> CallStack
        {
            get { return _callStack; }
            set { _callStack = value; }
        }


        private List<MicroBasicTimer> _timers;

        public List<MicroBasicTimer> Timers
        {
            get
            {
                lock (timersLock)
                {
                    if (_timers == null)
                    {
                        _timers = new List<MicroBasicTimer>(4);
                        _timers.Add(new MicroBasicTimer());
                        _timers.Add(new MicroBasicTimer());
                        _timers.Add(new MicroBasicTimer());
                        _timers.Add(new MicroBasicTimer());
                    }
                    return _timers;
                }
            }
        }
        private Dictionary<string, int> defaults = new Dictionary<string, int>();
        #endregion

        #region Construction

        public MicroBasicSimulator(IMicroBasicConsole console, byte[] code)
        {
            if (console == null)
            {
                throw new ArgumentNullException("console");
            }
            if (code == null)
            {
                throw new ArgumentNullException("code");
            }
            console.Simulator = this;

            _console = console;
            _code = code;

            _pointer = 0;

            _intVars = new int[NumIntVariables];
            _boolVars = new bool[NumBoolVariables];

            _varStack = new Stack<int>(VarStackSize);
            _callStack = new Stack<int>(CallStackSize);
        }

        #endregion


        protected void PushVar(int value)
        {
            if (VarStack.Count >= VarStackSize)
            {
                throw new Exception("VarStack overflow.");
            }
            VarStack.Push(value);
        }

        protected int PopVar()
        {
            if (VarStack.Count == 0)
            {
                throw new Exception("VarStack empty.");
            }
            return VarStack.Pop();
        }


        protected void PushCall(int value)
        {
            if (CallStack.Count >= CallStackSize)
            {
                throw new Exception("CallStack overflow.");
            }
            CallStack.Push(value);
        }

        protected int PopCall()
        {
            if (CallStack.Count == 0)
            {
                throw new Exception("CallStack empty.");
            }
            return CallStack.Pop();
        }

        protected DeviceCommand ReadCommand()
        {
            if (Pointer < 0)
            {
                throw new Exception(String.Format("Invalid pointer {0}.", Pointer));
            }
            if (Pointer >= Code.Length)
            {
                return DeviceCommand.ENDPROG;
            }
            return (DeviceCommand)Code[Pointer++];
        }

        protected int Read8()
        {
            if (Pointer >= Code.Length)
            {
                throw new Exception("Execution pointer pass end of program.");
            }
            return Code[Pointer++];
        }

        protected int Read16()
        {
            return Read8() + (Read8() << 8);
        }

        protected int Read32()
        {
            return Read8() + (Read8() << 8) + (Read8() << 16) + (Read8() << 24);
        }


        protected void LoadIntVar()
        {
            int index = PopVar();
            if (index < 0 || index >= NumIntVariables)
            {
                throw new Exception(String.Format("IntVariable index '{0}' out of range.", index));
            }
            PushVar(IntVars[index]);
        }

        protected void SaveIntVar()
        {
            int index = PopVar();
            if (index < 0 || index >= NumIntVariables)
            {
                throw new Exception(String.Format("IntVariable index '{0}' out of range.", index));
            }
            IntVars[index] = PopVar();
        }

        protected void LoadBoolVar()
        {
            int index = PopVar();
            if (index < 0 || index >= NumBoolVariables)
            {
                throw new Exception(String.Format("BoolVariable index '{0}' out of range.", index));
            }
            PushVar(BoolVars[index] ? TRUE : FALSE);
        }

        protected void SaveBoolVar()
        {
            int index = PopVar();
            if (index < 0 || index >= NumBoolVariables)
            {
                throw new Exception(String.Format("BoolVariable index '{0}' out of range.", index));
            }
            BoolVars[index] = (PopVar() != FALSE);
        }
        private string CreateKey(string cat,int paramnum,int index)
        {
            return cat.ToLower() + "/" + paramnum.ToString() + "/" + index.ToString();
        }
        protected int GetConfigDefault(int paramnum,int index)
        {
            string key = CreateKey("config", paramnum, index);
            if (defaults.ContainsKey(key))
                return defaults[key];
            else
                return 0;
                    }
        protected int GetValueDefault(int paramnum,int index)
        {
            string key = CreateKey("value", paramnum, index);
            if (defaults.ContainsKey(key))
                return defaults[key];
            else
                return 0;
        }
        protected void SetConfigDefault(int paramnum,int index,int value)
        {
            string key = CreateKey("config", paramnum, index);
            defaults[key] = value;
        }
        protected void SetValueDefault(int paramnum,int index,int value)
        {
            string key = CreateKey("value", paramnum, index);
            defaults[key] = value;

        }
        private void ExecuteCommand(DeviceCommand cmd)
        {
            switch (cmd)
            {
                case DeviceCommand.CONST0:
                    {
                        PushVar(0);
                        break;
                    }
                case DeviceCommand.CONST8:
                    {
                        PushVar(Read8());
                        break;
                    }
                case DeviceCommand.CONST16:
                    {
                        PushVar(Read16());
                        break;
                    }
                case DeviceCommand.CONST32:
                    {
                        PushVar(Read32());
                        break;
                    }
                case DeviceCommand.ILOAD:
                    {
                        LoadIntVar();
                        break;
                    }
                case DeviceCommand.ISTORE:
                    {
                        SaveIntVar();
                        break;
                    }
                case DeviceCommand.BLOAD:
                    {
                        LoadBoolVar();
                        break;
                    }
                case DeviceCommand.BSTORE:
                    {
                        SaveBoolVar();
                        break;
                    }
                case DeviceCommand.PLUS:
                    {
                        int op2 = PopVar();
                        int op1 = PopVar();
                        PushVar(op1 + op2);
                        break;
                    }
                case DeviceCommand.MINUS:
                    {
                        int op2 = PopVar();
                        int op1 = PopVar();
                        PushVar(op1 - op2);
                        break;
                    }
                case DeviceCommand.MULT:
                    {
                        int op2 = PopVar();
                        int op1 = PopVar();
                        PushVar(op1 * op2);
                        break;
                    }
                case DeviceCommand.DIV:
                    {
                        int op2 = PopVar();
                        int op1 = PopVar();
                        PushVar(op1 / op2);
                        break;
                    }
                case DeviceCommand.MOD:
                    {
                        int op2 = PopVar();
                        int op1 = PopVar();
                        PushVar(op1 % op2);
                        break;
                    }
                case DeviceCommand.ABS:
                    {
                        PushVar(Math.Abs(PopVar()));
                        break;
                    }
                case DeviceCommand.NEG:
                    {
                        PushVar(-PopVar());
                        break;
                    }
                case DeviceCommand.AND:
                    {
                        int op2 = PopVar();
                        int op1 = PopVar();
                        PushVar(op1 & op2);
                        break;
                    }
                case DeviceCommand.OR:
                    {
                        int op2 = PopVar();
                        int op1 = PopVar();
                        PushVar(op1 | op2);
                        break;
                    }
                case DeviceCommand.XOR:
                    {
                        int op2 = PopVar();
                        int op1 = PopVar();
                        PushVar(op1 ^ op2);
                        break;
                    }
                case DeviceCommand.INV:
                    {
                        PushVar(~PopVar());
                        break;
                    }
                case DeviceCommand.INC:
                    {
                        PushVar(PopVar() + 1);
                        break;
                    }
                case DeviceCommand.DEC:
                    {
                        PushVar(PopVar() - 1);
                        break;
                    }
                case DeviceCommand.LSL:
                    {
                        int op2 = PopVar();
                        int op1 = PopVar();
                        PushVar(op1 << op2);
                        break;
                    }
                case DeviceCommand.LSR:
                    {
                        int op2 = PopVar();
                        int op1 = PopVar();
                        PushVar(op1 >> op2);
                        break;
                    }
                case DeviceCommand.IFEQ:
                    {
                        int op2 = PopVar();
                        int op1 = PopVar();
                        PushVar(op1 == op2 ? TRUE : FALSE);
                        break;
                    }
                case DeviceCommand.IFNE:
                    {
                        int op2 = PopVar();
                        int op1 = PopVar();
                        PushVar(op1 != op2 ? TRUE : FALSE);
                        break;
                    }
                case DeviceCommand.IFGT:
                    {
                        int op2 = PopVar();
                        int op1 = PopVar();
                        PushVar(op1 > op2 ? TRUE : FALSE);
                        break;
                    }
                case DeviceCommand.IFGTE:
                    {
                        int op2 = PopVar();
                        int op1 = PopVar();
                        PushVar(op1 >= op2 ? TRUE : FALSE);
                        break;
                    }
                case DeviceCommand.IFLT:
                    {
                        int op2 = PopVar();
                        int op1 = PopVar();
                        PushVar(op1 < op2 ? TRUE : FALSE);
                        break;
                    }
                case DeviceCommand.IFLTE:
                    {
                        int op2 = PopVar();
                        int op1 = PopVar();
                        PushVar(op1 <= op2 ? TRUE : FALSE);
                        break;
                    }
                case DeviceCommand.JUMPIFTRUE:
                    {
                        int address = PopVar();
                        int op1 = PopVar();
                        if (op1 != FALSE)
                        {
                            Pointer = address;
                        }
                        break;
                    }
                case DeviceCommand.JUMPIFFALSE:
                    {
                        int address = PopVar();
                        int op1 = PopVar();
                        if (op1 == FALSE)
                        {
                            Pointer = address;
                        }
                        break;
                    }
                case DeviceCommand.JUMP:
                    {
                        Pointer = PopVar();
                        break;
                    }
                case DeviceCommand.CALL:
                    {
                        int address = PopVar();
                        PushCall(Pointer);
                        Pointer = address;
                        break;
                    }
                case DeviceCommand.RETURN:
                    {
                        Pointer = PopCall();
                        break;
                    }

                case DeviceCommand.WAITTIME:
                    {
                        // Wait for X miliseconds

                        int milisecond = PopVar();
                        Thread.Sleep(milisecond);
                        break;
                    }

                case DeviceCommand.PRINTSTRING:
                    {
                        int length = Read8();
                        StringBuilder str = new StringBuilder();
                        for (int i = 0; i < length; i++)
                        {
                            str.Append((char)Read8());
                        }
                        Console.Write("{0}", str.ToString());
                        break;
                    }
                case DeviceCommand.PRINTVAL:
                    {
                        Console.Write("{0}", PopVar());
                        break;
                    }
                case DeviceCommand.PRINTBOOL:
                    {
                        Console.Write("{0}", PopVar() != FALSE ? "True" : "False");
                        break;
                    }
                case DeviceCommand.BOOL:
                    {
                        PushVar(PopVar() == FALSE ? FALSE : TRUE);
                        break;
                    }
                case DeviceCommand.SETCONF:
                    {
                        int val = PopVar();
                        int cindex = PopVar();
                        int paramnum = PopVar();
                        Console.WriteCommand(String.Format("Calling: SetConfig({0}, {1}, {2})\r\n", Compiler.Common.CompilerHelper.ActiveConstantsList.ConfigList.GetKey(paramnum), cindex, val));
                        break;
                    }
                case DeviceCommand.GETCONF:
                    {
                        int cindex = PopVar();
                        int paramnum = PopVar();
                        Console.WriteCommand(String.Format("Calling: GetConfig({0}, {1})...", Compiler.Common.CompilerHelper.ActiveConstantsList.ConfigList.GetKey(paramnum), cindex));
                        int val = Console.GetUserValue(String.Format("GetConfig({0}, {1}):", Compiler.Common.CompilerHelper.ActiveConstantsList.ConfigList.GetKey(paramnum), cindex), GetConfigDefault(paramnum, cindex));
                        if (val == int.MinValue)
                        {
                            Abort();
                            break;
                        }
                        Console.WriteCommand(String.Format("returned {0}.\r\n", val));
                        SetConfigDefault(paramnum, cindex, val);
                        PushVar(val);
                        break;
                    }
                case DeviceCommand.SETCMD:
                    {
                        int val = PopVar();
                        int cindex = PopVar();
                        int paramnum = PopVar();
                        Console.WriteCommand(String.Format("Calling: SetCommand({0}, {1}, {2})\r\n", Compiler.Common.CompilerHelper.ActiveConstantsList.CommandsList.GetKey(paramnum), cindex, val));
                        break;
                    }
                case DeviceCommand.GETVAL:
                    {
                        int cindex = PopVar();
                        int paramnum = PopVar();

                        Console.WriteCommand(String.Format("Calling: GetValue({0}, {1})...", Compiler.Common.CompilerHelper.ActiveConstantsList.ValuesList.GetKey(paramnum), cindex));
                        int val = Console.GetUserValue(String.Format("GetValue({0}, {1}):", Compiler.Common.CompilerHelper.ActiveConstantsList.ValuesList.GetKey(paramnum), cindex), GetValueDefault(paramnum, cindex));
                        
                        if (val == int.MinValue)
                        {
                            Abort();
                            break;
                        }
                        Console.WriteCommand(String.Format("returned {0}.\r\n", val));
                        SetValueDefault(paramnum, cindex, val);
                        PushVar(val);
                        break;
                    }
                case DeviceCommand.GETTIMCNT:
                    {
                        int index = PopVar();
                        if (index < 0 || index >= Timers.Count)
                        {
                            throw new Exception(String.Format("Invalid timer index {0}, command '{1}' at offset {2}.", index, cmd, Pointer - 1));
                        }
#if MULTITHREAD
                        lock (timersLock)
#endif
                        {
                            PushVar(Timers[index].TimerCount);
                        }
                        break;
                    }
                case DeviceCommand.SETTIMCNT:
                    {
                        int count = PopVar();
                        int index = PopVar();
                        if (index < 0 || index >= Timers.Count)
                        {
                           throw new Exception(String.Format("Invalid timer index {0}, command '{1}' at offset {2}.", index, cmd, Pointer - 1));
                        }
#if MULTITHREAD
                        lock (timersLock)
#endif
                        {
                            Timers[index].TimerCount = count;
                            Timers[index].IsCountDown = true;
                        }
                        break;
                    }

                case DeviceCommand.SETTIMSTOP:

                    int stop = PopVar();
                    {
                        int index = PopVar();
                        if (index < 0 || index >= Timers.Count)
                        {
                            throw new Exception(String.Format("Invalid timer index {0}, command '{1}' at offset {2}.", index, cmd, Pointer - 1));
                        }
#if MULTITHREAD
                        lock (timersLock)
#endif
                        {
                            Timers[index].IsCountDown = (stop == 0);
                        }
                        break;
                    }

                case DeviceCommand.GETTIMSTOP:
                    {
                        int index = PopVar();
                        if (index < 0 || index >= Timers.Count)
                        {
                            throw new Exception(String.Format("Invalid timer index {0}, command '{1}' at offset {2}.", index, cmd, Pointer - 1));
                        }
#if MULTITHREAD
                        lock (timersLock)
#endif
                        {
                            PushVar(Timers[index].IsCountDown ? 0 : 1);
                        }
                        break;
                    }


                case DeviceCommand.SQRT:
                    {
                        int value = PopVar();
                        double sroot = Math.Round(Math.Sqrt(value), 3) * 1000;
                        PushVar((int)Math.Round(sroot));
                        break;
                    }
                case DeviceCommand.SIN:
                    {
                        int value = PopVar();
                        double d = Math.PI * value / 180;
                        double sret = Math.Round(Math.Sin(d), 3) * 1000;
                        PushVar((int)sret);
                        break;
                    }
                case DeviceCommand.COS:
                    {
                        int value = PopVar();
                        double d = Math.PI * value / 180;
                        double sret = Math.Round(Math.Cos(d), 3) * 1000;
                        PushVar((int)sret);

                        break;
                    }
                case DeviceCommand.ATAN:
                    {
                        int value = PopVar();
                        double d = Math.Atan(value) * 180 / Math.PI;
                        double sret = Math.Round(d, 3) * 1000;
                        PushVar((int)Math.Round(sret));
                        break;
                    }
                default:
                    {
                        throw new Exception(String.Format("Invalid command '{0}' at offset {1}.", cmd, Pointer - 1));
                    }
            }
        }

        public void Abort()
        {
            IsAborted = true;
        }
        private bool IsAborted;
        private object timersLock = "Microbasic Simulator Timers Lock";
        public void Start()
        {
            Console.WriteNote("Program started.\n");
            BackgroundWorker workerTimer = new BackgroundWorker();
            workerTimer.WorkerSupportsCancellation = true;
            workerTimer.DoWork += new DoWorkEventHandler(workerTimer_DoWork);
            workerTimer.RunWorkerAsync();


            IsRunning = true;
            // execute code
            try
            {
                Pointer = 0;
                while (true)
                {
                    DeviceCommand cmd = ReadCommand();
                    if (cmd == DeviceCommand.ENDPROG)
                    {
                        break;
                    }
                    ExecuteCommand(cmd);
                    if (IsAborted)
                        break;
                }
                if (IsAborted)
                {
                    Console.WriteError("Program aborted by user.");
                }
                else
                {
                    if (VarStack.Count > 0)
                    {
                        Console.WriteWarning("Warning: VarStack contains {0} elements, it should be empty.\n", VarStack.Count);
                    }
                    if (CallStack.Count > 0)
                    {
                        Console.WriteWarning("Warning: CallStack contains {0} elements, it should be empty.\n", CallStack.Count);
                    }
                    Console.WriteNote("Program terminated successfully.\n");
                }
            }
            catch (Exception ex)
            {
                Console.WriteError("Error at offset {0}:" + ex.Message + "\n", Pointer - 1);
            }
            finally
            {
                IsRunning = false;
                workerTimer.CancelAsync();
            }
        }

        void workerTimer_DoWork(object sender, DoWorkEventArgs e)
        {
            BackgroundWorker worker = sender as BackgroundWorker;
            do
            {

#if MULTITHREAD
                lock (timersLock)
#endif
                {
                    foreach (MicroBasicTimer timer in Timers)
                    {
                        if (timer.IsCountDown && timer.TimerCount > 0)
                        {
                            timer.TimerCount = timer.TimerCount - 1;
                        }
                    }
                }
                Thread.Sleep(1);
            }
            while (worker == null || !worker.CancellationPending);
        }
    }

    public class MicroBasicTimer
    {
        private int _timerCount;

        public int TimerCount
        {
            get { return _timerCount; }
            set { _timerCount = value; }
        }

        private bool _isCountDown;

        public bool IsCountDown
        {
            get { return _isCountDown; }
            set { _isCountDown = value; }
        }

    }

    public class UserCloseException : Exception
    {
        public UserCloseException()
        {
        }
    }
}
