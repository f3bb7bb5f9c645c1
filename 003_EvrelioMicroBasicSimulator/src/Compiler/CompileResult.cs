namespace Evrelio.MicroBasic.Compiler
{
    using System;
    using System.Collections.Generic;
    using System.Text;

    /// <summary>A compile error and the source line (1-based) it was found on.</summary>
    public class CompilerError
    {
        private readonly int _line;
        private readonly string _message;

        public CompilerError(int line, string message)
        {
            _line = line;
            _message = message;
        }

        public int Line
        {
            get { return _line; }
        }

        public string Message
        {
            get { return _message; }
        }

        public override string ToString()
        {
            return String.Format("Line {0}: {1}", _line, _message);
        }
    }

    /// <summary>What the compiler produced: byte code, variable table and errors.</summary>
    public class CompileResult
    {
        private readonly byte[] _code;
        private readonly List<CompilerVariable> _variables;
        private readonly List<CompilerError> _errors;

        public CompileResult(byte[] code, List<CompilerVariable> variables, List<CompilerError> errors)
        {
            _code = code;
            _variables = variables;
            _errors = errors;
        }

        /// <summary>Byte code for MicroBasicSimulator(console, code) and the controller.</summary>
        public byte[] Code
        {
            get { return _code; }
        }

        /// <summary>The declared variables, in declaration order.</summary>
        public List<CompilerVariable> Variables
        {
            get { return _variables; }
        }

        public List<CompilerError> Errors
        {
            get { return _errors; }
        }

        public bool Success
        {
            get { return _errors.Count == 0; }
        }

        public CompilerVariable FindVariable(string name)
        {
            foreach (CompilerVariable variable in _variables)
            {
                if (String.Equals(variable.Name, name, StringComparison.OrdinalIgnoreCase))
                    return variable;
            }

            return null;
        }

        /// <summary>The download lines: the same lines a script .hex file holds.</summary>
        public List<string> GetHexLines()
        {
            return ToHexLines(_code);
        }

        /// <summary>
        /// Writes byte code as script .hex lines (the lines DeviceDownloadRequestEventArgs.Commands carries and
        /// the Console tab's "Update Script..." sends from a .hex file). Intel HEX text records, one per line:
        ///   ":" LL AAAA TT DD..DD CC
        /// LL = number of data bytes (16 per record, the last one may be shorter), AAAA = offset of the first
        /// data byte in the byte code (big-endian), TT = 00 for data, 01 for the end record, DD = the bytes,
        /// CC = two's complement of the sum of all bytes from LL to the last DD. Upper-case hex digits, no spaces.
        /// The last line is always the end record ":00000001FF".
        /// </summary>
        public static List<string> ToHexLines(byte[] code)
        {
            List<string> lines = new List<string>();
            for (int offset = 0; offset < code.Length; offset += 16)
            {
                int count = Math.Min(16, code.Length - offset);
                StringBuilder line = new StringBuilder(":");
                int sum = count + (offset >> 8) + (offset & 0xFF);
                line.AppendFormat("{0:X2}{1:X4}00", count, offset);
                for (int i = 0; i < count; i++)
                {
                    line.AppendFormat("{0:X2}", code[offset + i]);
                    sum += code[offset + i];
                }

                line.AppendFormat("{0:X2}", (-sum) & 0xFF);
                lines.Add(line.ToString());
            }

            lines.Add(":00000001FF");
            return lines;
        }
    }
}
