/*
 * MicroBasic compiler: source text -> byte code (DeviceCommand op-codes), variable table, errors.
 *
 * Syntax (case-insensitive, one statement per line, ' starts a comment to the end of the line):
 *   Dim x As Integer  |  Dim b As Boolean  |  Dim a[10] As Integer     (variables start at 0 / False)
 *   x = expr          |  a[i] = expr
 *   name:             (a label; a statement may follow on the same line)
 *   GoTo name  |  GoSub name  |  Return  |  End
 *   If c Then ... [ElseIf c Then ...] [Else ...] End If      |  If c Then statement [Else statement]
 *   While c ... End While  |  Do [While c | Until c] ... Loop [While c | Until c]
 *   For i = a To b [Step k] ... Next [i]      (i an Integer variable, k a constant number, default 1)
 *   Print(item, ...)   items are "text" (escapes \n \r \t \\ \"), numbers or booleans; no automatic newline
 *   Wait(ms)
 *   SetTimerCount(t, n)  SetTimerState(t, stop)  GetTimerCount(t)  GetTimerState(t)     (timers 0..3)
 *   SetConfig(cfg, ch, val)  GetConfig(cfg, ch)  SetCommand(cmd, ch, val)  GetValue(val, ch)
 *       cfg/cmd/val are _NAME constants of CompilerHelper.ActiveConstantsList (ConfigList, CommandsList,
 *       ValuesList) or any integer expression; a _NAME elsewhere is looked up in all three lists.
 *   Sqrt(x)  Sin(deg)  Cos(deg)  Atan(x)  Abs(x)       (Sqrt/Sin/Cos/Atan give the result x 1000)
 *   Operators, lowest first: Or Xor | And | Not | = <> < <= > >= | << >> | + - | Mod | * / | unary -
 *   Literals: 123, 0x7F, True (-1), False (0).  Function results must be used (the machine has no POP).
 */
namespace Evrelio.MicroBasic.Compiler
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Text;
    using Evrelio.MicroBasic.Compiler.Common;

    /// <summary>
    /// Each instance compiles one source exactly once: Compile creates a fresh instance, so tokens,
    /// code, labels, variables and counters never carry over from one script to the next.
    /// </summary>
    public class MicroBasicCompiler
    {
        /// <summary>
        /// Limit per type: Integer and Boolean slots are counted separately, so each type has
        /// addresses 0 to 1023.
        /// </summary>
        private const int MaxVariables = 1024;

        private enum TokenKind { Name, Number, Text, Symbol, EndOfLine, EndOfFile }

        /// <summary>
        /// The type an expression parser reports for its result; of the statements, only Print acts
        /// on it, choosing PRINTBOOL or PRINTVAL.
        /// </summary>
        private enum ValueType { Integer, Boolean }

        private class Token
        {
            public TokenKind Kind;
            public string Text;
            /// <summary>
            /// Set only for Number tokens; values above int.MaxValue are wrapped, so 0xFFFFFFFF
            /// becomes -1 and 2147483648 becomes int.MinValue.
            /// </summary>
            public int Value;
            public int Line;
        }

        private class Label
        {
            /// <summary>
            /// -1 means not placed yet; Place sets it to the code offset, and Run skips any fixup
            /// whose target is still negative.
            /// </summary>
            public int Address = -1;
        }

        /// <summary>
        /// A two-byte placeholder in _code that Run overwrites with Target's address once all code
        /// is emitted. Name is set only for GoTo and GoSub targets, so only those can report an
        /// unknown label.
        /// </summary>
        private class Fixup
        {
            public int Position;
            public Label Target;
            public string Name;
            public int Line;
        }

        /// <summary>A built-in: op-code, argument count, constant list of the first argument (0 any, 1 config,
        /// 2 commands, 3 values), statement or function, boolean result.</summary>
        private class Builtin
        {
            public DeviceCommand Op;
            public int Args;
            public int ConstantKind;
            public bool IsStatement;
            public bool IsBoolean;

            public Builtin(DeviceCommand op, int args, int constantKind, bool isStatement, bool isBoolean)
            {
                Op = op;
                Args = args;
                ConstantKind = constantKind;
                IsStatement = isStatement;
                IsBoolean = isBoolean;
            }
        }

        /// <summary>
        /// Abandons the current statement: ParseBlock catches it, records a CompilerError and skips
        /// the rest of the line, so one bad line gives one error and parsing continues.
        /// </summary>
        private class CompileException : Exception
        {
            public readonly int Line;

            public CompileException(int line, string message)
                : base(message)
            {
                Line = line;
            }
        }

        /// <summary>
        /// Keys match case-insensitively. For example, SetConfig emits SETCONF, takes 3 arguments
        /// with the first resolved against ConfigList (kind 1), and is accepted only as a
        /// statement.
        /// </summary>
        private static readonly Dictionary<string, Builtin> Builtins = new Dictionary<string, Builtin>(StringComparer.OrdinalIgnoreCase)
        {
            { "SetConfig", new Builtin(DeviceCommand.SETCONF, 3, 1, true, false) },
            { "SetCommand", new Builtin(DeviceCommand.SETCMD, 3, 2, true, false) },
            { "SetTimerCount", new Builtin(DeviceCommand.SETTIMCNT, 2, 0, true, false) },
            { "SetTimerState", new Builtin(DeviceCommand.SETTIMSTOP, 2, 0, true, false) },
            { "Wait", new Builtin(DeviceCommand.WAITTIME, 1, 0, true, false) },
            { "GetConfig", new Builtin(DeviceCommand.GETCONF, 2, 1, false, false) },
            { "GetValue", new Builtin(DeviceCommand.GETVAL, 2, 3, false, false) },
            { "GetTimerCount", new Builtin(DeviceCommand.GETTIMCNT, 1, 0, false, false) },
            { "GetTimerState", new Builtin(DeviceCommand.GETTIMSTOP, 1, 0, false, true) },
            { "Sqrt", new Builtin(DeviceCommand.SQRT, 1, 0, false, false) },
            { "Sin", new Builtin(DeviceCommand.SIN, 1, 0, false, false) },
            { "Cos", new Builtin(DeviceCommand.COS, 1, 0, false, false) },
            { "Atan", new Builtin(DeviceCommand.ATAN, 1, 0, false, false) },
            { "Abs", new Builtin(DeviceCommand.ABS, 1, 0, false, false) }
        };

        /// <summary>
        /// Refused as variable names by ParseDim and as values by ParsePrimary, except True and
        /// False, which ParsePrimary turns into constants.
        /// </summary>
        private static readonly HashSet<string> Keywords = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        {
            "Dim", "As", "Integer", "Boolean", "Print", "If", "Then", "Else", "ElseIf", "End", "While", "Wend", "Do",
            "Loop", "Until", "For", "To", "Step", "Next", "GoTo", "GoSub", "Return", "And", "Or", "Xor", "Not",
            "Mod", "True", "False"
        };

        /// <summary>
        /// Stop lists for ParseBlock: a nested block returns to its opener when a line starts with
        /// one of these. Two-word entries are matched by AtStop as two consecutive names.
        /// </summary>
        private static readonly string[] IfStops = { "ELSE", "ELSEIF", "END IF" };
        private static readonly string[] EndIfStops = { "END IF" };
        private static readonly string[] WhileStops = { "END WHILE", "WEND" };
        private static readonly string[] LoopStops = { "LOOP" };
        private static readonly string[] NextStops = { "NEXT" };

        private readonly List<Token> _tokens = new List<Token>();
        /// <summary>
        /// Offsets into this list are jump addresses; placeholders in it are patched through
        /// _fixups after parsing.
        /// </summary>
        private readonly List<byte> _code = new List<byte>();
        private readonly List<Fixup> _fixups = new List<Fixup>();
        /// <summary>
        /// A label is created on first mention, whether by GoTo, GoSub or its definition, so
        /// forward jumps share the same Label object that the definition later places.
        /// </summary>
        private readonly Dictionary<string, Label> _labels = new Dictionary<string, Label>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<string, CompilerVariable> _variables = new Dictionary<string, CompilerVariable>(StringComparer.OrdinalIgnoreCase);
        private readonly List<CompilerVariable> _variableList = new List<CompilerVariable>();
        /// <summary>
        /// Names declared with [n]; such a name needs an index when read or assigned, and is
        /// refused as a For counter.
        /// </summary>
        private readonly HashSet<string> _arrays = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        private readonly List<CompilerError> _errors = new List<CompilerError>();
        /// <summary>
        /// Next free address in the Integer and Boolean arrays; Dim and the hidden For limit
        /// variables both draw from them.
        /// </summary>
        private int _intCount;
        private int _boolCount;
        /// <summary>
        /// Index of the current token in _tokens; Next never moves it past the final EndOfFile.
        /// </summary>
        private int _pos;
        /// <summary>
        /// The constants list used for a _NAME while parsing a built-in's first argument: 0
        /// searches all lists, 1 config, 2 commands, 3 values. ParseBuiltin sets and restores it.
        /// </summary>
        private int _constantKind;

        private MicroBasicCompiler()
        {
        }

        /// <summary>Compiles a script. The result holds the byte code, the variable table and the errors.</summary>
        public static CompileResult Compile(string source)
        {
            // A null source compiles as empty text, which produces a program consisting only of
            // ENDPROG.
            return new MicroBasicCompiler().Run(source ?? String.Empty);
        }

        /// <summary>
        /// Tokenizes the whole source, then parses and emits code in a single pass. It appends
        /// ENDPROG so that running off the end stops, then patches every jump placeholder with its
        /// label's address.
        /// </summary>
        private CompileResult Run(string source)
        {
            Tokenize(source);
            // The top level has no stop words, so only end of file ends it; stray block closers
            // are reported by ParseStatement.
            ParseBlock(null);
            Emit(DeviceCommand.ENDPROG);
            foreach (Fixup fixup in _fixups)
            {
                if (fixup.Target.Address < 0)
                {
                    // A block label is left unplaced only by a statement already reported as an error.
                    if (fixup.Name != null)
                        _errors.Add(new CompilerError(fixup.Line, "Unknown label '" + fixup.Name + "'"));
                    continue;
                }

                // The address is written low byte first; an address above 0xFFFF keeps only its
                // low 16 bits, and the size check below reports such programs.
                _code[fixup.Position] = (byte)fixup.Target.Address;
                _code[fixup.Position + 1] = (byte)(fixup.Target.Address >> 8);
            }

            // Parsing has ended at EndOfFile, so Peek.Line is the last line of the source.
            if (_code.Count > 0xFFFF)
                _errors.Add(new CompilerError(Peek.Line, "The program is larger than 64 KB"));

            // Lexer errors are all added before parser errors, and label errors come last, so
            // sorting puts them in source order.
            _errors.Sort((a, b) => a.Line.CompareTo(b.Line));
            return new CompileResult(_code.ToArray(), _variableList, _errors);
        }

        #region Lexer

        private void AddToken(TokenKind kind, string text, int value, int line)
        {
            _tokens.Add(new Token { Kind = kind, Text = text, Value = value, Line = line });
        }

        /// <summary>
        /// Splits the source into tokens in one pass. Bad numbers, unclosed text and unknown
        /// characters are recorded as errors, but tokenizing goes on, so the parser still sees the
        /// rest of the line.
        /// </summary>
        private void Tokenize(string s)
        {
            int line = 1;
            int i = 0;
            while (i < s.Length)
            {
                char c = s[i];
                int start = i;
                if (c == '\n')
                {
                    // Post-increment: the EndOfLine token carries the number of the line it ends.
                    AddToken(TokenKind.EndOfLine, "end of line", 0, line++);
                    i++;
                }
                else if (c == ' ' || c == '\t' || c == '\r')
                {
                    i++;
                }
                else if (c == '\'')
                {
                    // Stops before the newline, so the comment's line still gets its EndOfLine
                    // token.
                    while (i < s.Length && s[i] != '\n')
                        i++;
                }
                else if (char.IsLetter(c) || c == '_')
                {
                    while (i < s.Length && (char.IsLetterOrDigit(s[i]) || s[i] == '_'))
                        i++;
                    AddToken(TokenKind.Name, s.Substring(start, i - start), 0, line);
                }
                else if (char.IsDigit(c))
                {
                    // The x prefix counts only after a leading 0. The scan also takes letters, so
                    // "12ab" becomes one invalid number rather than a number followed by a name.
                    bool hex = c == '0' && i + 1 < s.Length && (s[i + 1] == 'x' || s[i + 1] == 'X');
                    i += hex ? 2 : 0;
                    while (i < s.Length && (char.IsLetterOrDigit(s[i]) || s[i] == '_'))
                        i++;
                    string text = s.Substring(start, i - start);
                    long value;
                    // Hex accepts values up to 0xFFFFFFFF. Decimal accepts up to 2147483648, which
                    // wraps to int.MinValue so that ParseUnary can negate it back to -2147483648.
                    // NumberStyles.None rejects signs and spaces.
                    bool ok = hex
                        ? long.TryParse(text.Substring(2), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, out value) && value <= 0xFFFFFFFFL
                        : long.TryParse(text, NumberStyles.None, CultureInfo.InvariantCulture, out value) && value <= int.MaxValue + 1L;
                    if (!ok)
                        _errors.Add(new CompilerError(line, "Invalid number '" + text + "'"));
                    // The token is added even when the number is invalid, so the parser keeps its
                    // place; the error is already recorded.
                    AddToken(TokenKind.Number, text, unchecked((int)value), line);
                }
                else if (c == '"')
                {
                    StringBuilder text = new StringBuilder();
                    i++;
                    // Text ends at the closing quote or at the end of the line, so a string cannot
                    // span lines.
                    while (i < s.Length && s[i] != '"' && s[i] != '\n')
                    {
                        char ch = s[i++];
                        // A backslash takes the next character: n, r and t become control
                        // characters and any other character stays as it is, so \" and \\ give a
                        // quote and a backslash. A backslash right before a newline or the end of
                        // input stays literal.
                        if (ch == '\\' && i < s.Length && s[i] != '\n')
                        {
                            ch = s[i++];
                            ch = ch == 'n' ? '\n' : ch == 'r' ? '\r' : ch == 't' ? '\t' : ch;
                        }

                        text.Append(ch);
                    }

                    if (i < s.Length && s[i] == '"')
                        i++;
                    else
                        _errors.Add(new CompilerError(line, "Missing closing quote"));
                    AddToken(TokenKind.Text, text.ToString(), 0, line);
                }
                else
                {
                    // Two-character operators are tried first, so "<=" is not split into "<" and
                    // "=".
                    string two = i + 1 < s.Length ? s.Substring(i, 2) : String.Empty;
                    if (two == "<>" || two == "<=" || two == ">=" || two == "<<" || two == ">>")
                    {
                        AddToken(TokenKind.Symbol, two, 0, line);
                        i += 2;
                    }
                    else
                    {
                        // An unknown character is reported and dropped without becoming a token.
                        if ("+-*/=<>()[],:".IndexOf(c) < 0)
                            _errors.Add(new CompilerError(line, "Unexpected character '" + c + "'"));
                        else
                            AddToken(TokenKind.Symbol, c.ToString(), 0, line);
                        i++;
                    }
                }
            }

            // The final EndOfLine lets the last statement end without a trailing newline;
            // EndOfFile is the sentinel that Next never steps past.
            AddToken(TokenKind.EndOfLine, "end of line", 0, line);
            AddToken(TokenKind.EndOfFile, "end of file", 0, line);
        }

        #endregion

        #region Token helpers

        private Token Peek
        {
            get { return _tokens[_pos]; }
        }

        /// <summary>
        /// Clamped to the last token, so looking past the end yields EndOfFile instead of throwing.
        /// </summary>
        private Token PeekAt(int ahead)
        {
            return _tokens[Math.Min(_pos + ahead, _tokens.Count - 1)];
        }

        private Token Next()
        {
            Token token = _tokens[_pos];
            if (token.Kind != TokenKind.EndOfFile)
                _pos++;
            return token;
        }

        private static bool IsWord(Token token, string word)
        {
            return token.Kind == TokenKind.Name && String.Equals(token.Text, word, StringComparison.OrdinalIgnoreCase);
        }

        private bool IsSymbol(string symbol)
        {
            return Peek.Kind == TokenKind.Symbol && Peek.Text == symbol;
        }

        /// <summary>
        /// Compares names case-insensitively and symbols exactly, so keywords and punctuation use
        /// the same call. It advances only on a match.
        /// </summary>
        private bool Accept(string wordOrSymbol)
        {
            if (IsWord(Peek, wordOrSymbol) || IsSymbol(wordOrSymbol))
            {
                _pos++;
                return true;
            }

            return false;
        }

        private void Expect(string wordOrSymbol)
        {
            if (!Accept(wordOrSymbol))
                throw Error("Expected '" + wordOrSymbol + "' but found '" + Peek.Text + "'");
        }

        private Token ExpectName()
        {
            if (Peek.Kind != TokenKind.Name)
                throw Error("Expected a name but found '" + Peek.Text + "'");
            return Next();
        }

        /// <summary>
        /// Does not consume the token; ParseBlock skips EndOfLine tokens before the next statement.
        /// </summary>
        private void ExpectEndOfLine()
        {
            if (Peek.Kind != TokenKind.EndOfLine && Peek.Kind != TokenKind.EndOfFile)
                throw Error("Expected end of line but found '" + Peek.Text + "'");
        }

        /// <summary>
        /// The error takes the current token's line, which can differ from the line where the
        /// statement started.
        /// </summary>
        private CompileException Error(string message)
        {
            return new CompileException(Peek.Line, message);
        }

        /// <summary>True when the current line starts with one of the stop words ("END IF" = two words).</summary>
        private bool AtStop(string[] stops)
        {
            foreach (string stop in stops)
            {
                // For "END IF" both words must appear as consecutive names; a lone End does not
                // match.
                string[] words = stop.Split(' ');
                if (IsWord(Peek, words[0]) && (words.Length == 1 || IsWord(PeekAt(1), words[1])))
                    return true;
            }

            return false;
        }

        /// <summary>Consumes the block's end words ("End If"), or reports them missing with the line that opened the block.</summary>
        private void ExpectEnd(string end, string opener, int line)
        {
            if (!AtStop(new[] { end }))
                throw Error("Expected '" + end + "' to close the " + opener + " on line " + line);
            // Advances past every word of the end marker: two tokens for "End If", one for "Loop".
            _pos += end.Split(' ').Length;
        }

        #endregion

        #region Code emission

        private void Emit(DeviceCommand op)
        {
            _code.Add((byte)op);
        }

        /// <summary>
        /// Chooses the shortest encoding: 0 gives CONST0; 1 to 255 gives CONST8 and one byte; 256
        /// to 65535 gives CONST16 and two bytes, low first (300 gives 0x2C, 0x01). Everything else,
        /// including every negative value, gives CONST32 and four bytes.
        /// </summary>
        private void EmitConst(int value)
        {
            if (value == 0)
            {
                Emit(DeviceCommand.CONST0);
            }
            else if (value > 0 && value <= 0xFF)
            {
                Emit(DeviceCommand.CONST8);
                _code.Add((byte)value);
            }
            else if (value > 0 && value <= 0xFFFF)
            {
                Emit(DeviceCommand.CONST16);
                _code.Add((byte)value);
                _code.Add((byte)(value >> 8));
            }
            else
            {
                Emit(DeviceCommand.CONST32);
                _code.AddRange(BitConverter.GetBytes(value));
            }
        }

        /// <summary>Emits CONST16 target, op (JUMP, CALL, JUMPIFTRUE, JUMPIFFALSE); the address is filled in at the end.</summary>
        private void EmitJump(DeviceCommand op, Label target, string name = null)
        {
            Emit(DeviceCommand.CONST16);
            // Position points at the two zero bytes just after CONST16; the recorded line is the
            // current token's line, used for an unknown-label error.
            _fixups.Add(new Fixup { Position = _code.Count, Target = target, Name = name, Line = Peek.Line });
            _code.Add(0);
            _code.Add(0);
            Emit(op);
        }

        private Label Place(Label label)
        {
            label.Address = _code.Count;
            return label;
        }

        /// <summary>
        /// Claims one unnamed slot, used only for a For loop's limit. The slot never enters
        /// _variableList, yet it counts toward MaxVariables.
        /// </summary>
        private int NewVariable(ValueType type)
        {
            int address = type == ValueType.Boolean ? _boolCount++ : _intCount++;
            if (_intCount > MaxVariables || _boolCount > MaxVariables)
                throw Error("Too many variables");
            return address;
        }

        #endregion

        #region Statements

        /// <summary>
        /// Parses statements until end of file or a line starting with a stop word, which it leaves
        /// unconsumed for the caller's ExpectEnd. Blank lines are skipped. A CompileException ends
        /// only that statement; the rest of its line is skipped.
        /// </summary>
        private void ParseBlock(string[] stops)
        {
            while (true)
            {
                while (Peek.Kind == TokenKind.EndOfLine)
                    _pos++;
                if (Peek.Kind == TokenKind.EndOfFile || (stops != null && AtStop(stops)))
                    return;
                try
                {
                    ParseStatement();
                    // Only one statement per line, apart from a label prefix and the single-line
                    // If.
                    ExpectEndOfLine();
                }
                catch (CompileException ex)
                {
                    _errors.Add(new CompilerError(ex.Line, ex.Message));
                    while (Peek.Kind != TokenKind.EndOfLine && Peek.Kind != TokenKind.EndOfFile)
                        _pos++;
                }
            }
        }

        /// <summary>
        /// Dispatch order: label definition, stray block closer, built-in, keyword statement, and
        /// otherwise assignment.
        /// </summary>
        private void ParseStatement()
        {
            Token first = Peek;
            if (first.Kind != TokenKind.Name)
                throw Error("Unexpected '" + first.Text + "'");
            // A name followed by ':' is a label. Recursion lets a statement follow it, so "a: b: x
            // = 1" places two labels at the same address.
            if (PeekAt(1).Kind == TokenKind.Symbol && PeekAt(1).Text == ":")
            {
                _pos += 2;
                Label label = GetLabel(first.Text);
                // A label placed once cannot be placed again; one that was only jumped to so far
                // still has address -1.
                if (label.Address >= 0)
                    throw new CompileException(first.Line, "Label '" + first.Text + "' is already defined");
                Place(label);
                if (Peek.Kind != TokenKind.EndOfLine && Peek.Kind != TokenKind.EndOfFile)
                    ParseStatement();
                return;
            }

            string word = first.Text.ToUpperInvariant();
            // End followed by If or While is a closer outside its block, whereas a plain End emits
            // ENDPROG.
            if (word == "END" && (IsWord(PeekAt(1), "If") || IsWord(PeekAt(1), "While")))
                throw Error("'End " + PeekAt(1).Text + "' without a matching block");
            if (word == "ELSE" || word == "ELSEIF" || word == "LOOP" || word == "NEXT" || word == "WEND")
                throw Error("'" + first.Text + "' without a matching block");

            Builtin builtin;
            // Built-ins are matched before keywords and variables; Dim refuses these names, so a
            // variable can never hide a built-in.
            if (Builtins.TryGetValue(first.Text, out builtin))
            {
                if (!builtin.IsStatement)
                    throw Error("The result of " + first.Text + " must be used");
                ParseBuiltin(Next(), builtin);
                return;
            }

            switch (word)
            {
                case "DIM": _pos++; ParseDim(); break;
                case "PRINT": _pos++; ParsePrint(); break;
                case "IF": _pos++; ParseIf(first.Line); break;
                case "WHILE": _pos++; ParseWhile(first.Line); break;
                case "DO": _pos++; ParseDo(first.Line); break;
                case "FOR": _pos++; ParseFor(first.Line); break;
                // Arguments evaluate left to right: GetLabel reads the label name before
                // ExpectName consumes and checks that token.
                case "GOTO": _pos++; EmitJump(DeviceCommand.JUMP, GetLabel(Peek.Text), ExpectName().Text); break;
                case "GOSUB": _pos++; EmitJump(DeviceCommand.CALL, GetLabel(Peek.Text), ExpectName().Text); break;
                case "RETURN": _pos++; Emit(DeviceCommand.RETURN); break;
                // Stops the program at this point; Run still appends its own ENDPROG after the
                // last statement.
                case "END": _pos++; Emit(DeviceCommand.ENDPROG); break;
                // Any other name starts an assignment; an undeclared name is reported by
                // FindVariable.
                default: ParseAssignment(); break;
            }
        }

        private Label GetLabel(string name)
        {
            Label label;
            if (!_labels.TryGetValue(name, out label))
                _labels[name] = label = new Label();
            return label;
        }

        /// <summary>
        /// Allocates a contiguous run of slots in the Integer or Boolean array. For example, after
        /// Dim x As Integer, Dim a[10] As Integer gets address 1 and takes slots 1 to 10, so the
        /// next Integer gets 11.
        /// </summary>
        private void ParseDim()
        {
            Token name = ExpectName();
            // The leading underscore is kept for constants, which ParsePrimary resolves through
            // LookupConstant.
            if (Keywords.Contains(name.Text) || Builtins.ContainsKey(name.Text) || name.Text.StartsWith("_"))
                throw Error("'" + name.Text + "' cannot be used as a variable name");
            if (_variables.ContainsKey(name.Text))
                throw Error("'" + name.Text + "' is already declared");
            int length = 1;
            bool isArray = Accept("[");
            if (isArray)
            {
                // The size must be a literal number of at least 1; a hex literal that wraps
                // negative, such as 0xFFFFFFFF, is refused.
                if (Peek.Kind != TokenKind.Number || Peek.Value < 1)
                    throw Error("Expected the array size");
                length = Next().Value;
                Expect("]");
            }

            Expect("As");
            ValueType type;
            if (Accept("Integer"))
                type = ValueType.Integer;
            else if (Accept("Boolean"))
                type = ValueType.Boolean;
            else
                throw Error("Expected 'Integer' or 'Boolean'");
            int address = type == ValueType.Boolean ? _boolCount : _intCount;
            // The end of the run is checked against MaxVariables before any slot is claimed.
            if (address + length > MaxVariables)
                throw Error("Too many variables");
            if (type == ValueType.Boolean)
                _boolCount += length;
            else
                _intCount += length;
            CompilerVariable variable = new CompilerVariable(name.Text,
                type == ValueType.Boolean ? CompilerVariableType.VarByte : CompilerVariableType.VarInteger, address, length);
            _variables[name.Text] = variable;
            _variableList.Add(variable);
            if (isArray)
                _arrays.Add(name.Text);
        }

        private void ParsePrint()
        {
            Expect("(");
            do
            {
                // Text counts as text only when it stands alone as an argument (followed by ',' or
                // ')'); otherwise ParseExpression gets it and rejects it.
                if (Peek.Kind == TokenKind.Text && (PeekAt(1).Text == "," || PeekAt(1).Text == ")"))
                {
                    string text = Next().Text;
                    // The length is a single byte, so long text is split into 255-character
                    // pieces; 600 characters give pieces of 255, 255 and 90. Empty text emits
                    // nothing.
                    for (int start = 0; start < text.Length; start += 255)
                    {
                        string part = text.Substring(start, Math.Min(255, text.Length - start));
                        Emit(DeviceCommand.PRINTSTRING);
                        _code.Add((byte)part.Length);
                        foreach (char ch in part)
                            _code.Add(ch > 255 ? (byte)'?' : (byte)ch);
                    }
                }
                else
                {
                    Emit(ParseExpression() == ValueType.Boolean ? DeviceCommand.PRINTBOOL : DeviceCommand.PRINTVAL);
                }
            }
            while (Accept(","));
            Expect(")");
        }

        /// <summary>
        /// Emits the condition and then JUMPIFFALSE to the else label. If anything follows Then on
        /// the same line, the single-line form is used; otherwise the block form is.
        /// </summary>
        private void ParseIf(int line)
        {
            ParseExpression();
            Expect("Then");
            Label elseLabel = new Label();
            EmitJump(DeviceCommand.JUMPIFFALSE, elseLabel);
            if (Peek.Kind != TokenKind.EndOfLine)
            {
                ParseStatement();
                // In the single-line form, Else is reached because the first statement's
                // expression stops at a word that is not an operator.
                if (Accept("Else"))
                {
                    Label endLabel = new Label();
                    EmitJump(DeviceCommand.JUMP, endLabel);
                    Place(elseLabel);
                    ParseStatement();
                    Place(endLabel);
                }
                else
                {
                    Place(elseLabel);
                }

                return;
            }

            // In the block form, each later branch first emits a JUMP to end, which closes the
            // previous branch, and then places the pending else label. For If a ... ElseIf b ...
            // End If: JUMPIFFALSE L1, body 1, JUMP end, L1: b, JUMPIFFALSE L2, body 2, with L2 and
            // end both placed at End If.
            Label end = new Label();
            ParseBlock(IfStops);
            while (AtStop(new[] { "ELSEIF" }) || AtStop(new[] { "ELSE" }))
            {
                EmitJump(DeviceCommand.JUMP, end);
                Place(elseLabel);
                if (Accept("ElseIf"))
                {
                    ParseExpression();
                    Expect("Then");
                    ExpectEndOfLine();
                    elseLabel = new Label();
                    EmitJump(DeviceCommand.JUMPIFFALSE, elseLabel);
                    ParseBlock(IfStops);
                }
                else
                {
                    // Steps over Else; after it, ParseBlock stops only at End If, so a later
                    // ElseIf or Else is reported as lacking a matching block.
                    _pos++;
                    ExpectEndOfLine();
                    // The false path is already placed here, so there is no pending else label
                    // left to place after End If.
                    elseLabel = null;
                    ParseBlock(EndIfStops);
                    break;
                }
            }

            ExpectEnd("End If", "If", line);
            if (elseLabel != null)
                Place(elseLabel);
            Place(end);
        }

        /// <summary>
        /// The loop top is placed before the condition, so the condition is evaluated again on
        /// every pass; the body ends with a JUMP back to it.
        /// </summary>
        private void ParseWhile(int line)
        {
            Label top = Place(new Label());
            Label end = new Label();
            ParseExpression();
            EmitJump(DeviceCommand.JUMPIFFALSE, end);
            ExpectEndOfLine();
            ParseBlock(WhileStops);
            if (!Accept("Wend"))
                ExpectEnd("End While", "While", line);
            EmitJump(DeviceCommand.JUMP, top);
            Place(end);
        }

        /// <summary>
        /// The condition may appear at the top, the bottom, both or neither. At the top, While
        /// leaves when false and Until leaves when true. At the bottom, While jumps back when true
        /// and Until jumps back when false. With neither, the loop repeats until a GoTo or End
        /// leaves it.
        /// </summary>
        private void ParseDo(int line)
        {
            Label top = Place(new Label());
            Label end = new Label();
            if (IsWord(Peek, "While") || IsWord(Peek, "Until"))
            {
                bool isWhile = IsWord(Next(), "While");
                ParseExpression();
                EmitJump(isWhile ? DeviceCommand.JUMPIFFALSE : DeviceCommand.JUMPIFTRUE, end);
            }

            ExpectEndOfLine();
            ParseBlock(LoopStops);
            ExpectEnd("Loop", "Do", line);
            if (IsWord(Peek, "While") || IsWord(Peek, "Until"))
            {
                bool isWhile = IsWord(Next(), "While");
                ParseExpression();
                EmitJump(isWhile ? DeviceCommand.JUMPIFTRUE : DeviceCommand.JUMPIFFALSE, top);
            }
            else
            {
                EmitJump(DeviceCommand.JUMP, top);
            }

            Place(end);
        }

        /// <summary>
        /// Emits: counter = start; top: leave if the counter has passed the limit in the step's
        /// direction; body; counter += step; JUMP top. For i = 1 To 3 runs the body for 1, 2 and 3
        /// and exits at 4. A start already past the limit runs the body zero times.
        /// </summary>
        private void ParseFor(int line)
        {
            Token name = ExpectName();
            CompilerVariable counter = FindVariable(name);
            if (counter.Type != CompilerVariableType.VarInteger || _arrays.Contains(counter.Name))
                throw new CompileException(name.Line, "The For counter '" + name.Text + "' must be an Integer variable");
            Expect("=");
            ParseExpression();
            // The value is already on the stack; the address goes on top, which is the order
            // ISTORE takes.
            EmitConst(counter.Address);
            Emit(DeviceCommand.ISTORE);
            Expect("To");

            // The limit is evaluated once: a number is used as it is, anything else is kept in a hidden variable.
            int limit = 0;
            int limitAddress = -1;
            // A literal limit, optionally negative, is used directly only when End of line or Step
            // follows it, so "To n + 1" or "To 10 + 1" goes through the hidden variable.
            int sign = IsSymbol("-") && PeekAt(1).Kind == TokenKind.Number ? 1 : 0;
            if (PeekAt(sign).Kind == TokenKind.Number && (PeekAt(sign + 1).Kind == TokenKind.EndOfLine || IsWord(PeekAt(sign + 1), "Step")))
            {
                _pos += sign;
                limit = sign == 1 ? -Next().Value : Next().Value;
            }
            else
            {
                ParseExpression();
                // The hidden slot stays allocated for the whole program and never appears in the
                // variable table.
                limitAddress = NewVariable(ValueType.Integer);
                EmitConst(limitAddress);
                Emit(DeviceCommand.ISTORE);
            }

            int step = 1;
            if (Accept("Step"))
            {
                // The step is fixed at compile time, so the loop's direction and its exit
                // comparison are chosen here; "Step -2" gives -2.
                bool negative = Accept("-");
                if (Peek.Kind != TokenKind.Number || Peek.Value == 0)
                    throw Error("Step must be a constant number other than 0");
                step = negative ? -Next().Value : Next().Value;
            }

            ExpectEndOfLine();
            Label top = Place(new Label());
            Label end = new Label();
            EmitLoad(counter.Address, DeviceCommand.ILOAD);
            if (limitAddress < 0)
                EmitConst(limit);
            else
                EmitLoad(limitAddress, DeviceCommand.ILOAD);
            // The counter is pushed before the limit, so IFGT tests counter > limit for a positive
            // step and IFLT tests counter < limit for a negative one.
            Emit(step > 0 ? DeviceCommand.IFGT : DeviceCommand.IFLT);
            EmitJump(DeviceCommand.JUMPIFTRUE, end);
            ParseBlock(NextStops);
            ExpectEnd("Next", "For", line);
            // A name after Next must be the counter; a bare Next is also accepted.
            if (Peek.Kind == TokenKind.Name && !String.Equals(Peek.Text, counter.Name, StringComparison.OrdinalIgnoreCase))
                throw Error("Next " + Peek.Text + " does not match For " + counter.Name);
            Accept(counter.Name);
            EmitLoad(counter.Address, DeviceCommand.ILOAD);
            // A step of 1 or -1 uses INC or DEC; any other step adds a constant, so Step -3 emits
            // CONST32 -3 followed by PLUS.
            if (step == 1 || step == -1)
            {
                Emit(step == 1 ? DeviceCommand.INC : DeviceCommand.DEC);
            }
            else
            {
                EmitConst(step);
                Emit(DeviceCommand.PLUS);
            }

            EmitConst(counter.Address);
            Emit(DeviceCommand.ISTORE);
            EmitJump(DeviceCommand.JUMP, top);
            Place(end);
        }

        /// <summary>
        /// For arrays, the value must be on the stack below the address, so the index tokens are
        /// skipped first, the value is compiled, and then _pos is rewound to compile the index. The
        /// stack ends with the value and the address plus index, then the store op-code.
        /// </summary>
        private void ParseAssignment()
        {
            Token name = Next();
            CompilerVariable variable = FindVariable(name);
            bool isArray = _arrays.Contains(variable.Name);
            int indexStart = _pos;
            if (isArray)
            {
                // Skip the index for now: ISTORE takes the value first, the index on top.
                Expect("[");
                // Tracks bracket depth, so a[b[1]] = 2 skips to the outer ']'; reaching end of
                // line stops the scan and the following Expect reports the missing ']'.
                for (int depth = 1; Peek.Kind != TokenKind.EndOfLine; _pos++)
                {
                    depth += IsSymbol("[") ? 1 : IsSymbol("]") ? -1 : 0;
                    if (depth == 0)
                        break;
                }

                Expect("]");
            }

            Expect("=");
            ParseExpression();
            int afterValue = _pos;
            if (isArray)
            {
                // The first pass over the index only moved past its tokens; this second pass emits
                // its code. _pos is then restored to just after the value.
                _pos = indexStart;
                EmitIndex(variable);
                _pos = afterValue;
            }
            else
            {
                EmitConst(variable.Address);
            }

            Emit(variable.Type == CompilerVariableType.VarByte ? DeviceCommand.BSTORE : DeviceCommand.ISTORE);
        }

        /// <summary>Parses "[expr]" and pushes the variable's address plus the index.</summary>
        private void EmitIndex(CompilerVariable variable)
        {
            Expect("[");
            // Address 0 needs no addition, so both the constant and the PLUS are left out. With
            // address 5 and index i, the code is CONST8 5, i, PLUS.
            if (variable.Address != 0)
                EmitConst(variable.Address);
            ParseExpression();
            if (variable.Address != 0)
                Emit(DeviceCommand.PLUS);
            Expect("]");
        }

        private void EmitLoad(int address, DeviceCommand op)
        {
            EmitConst(address);
            Emit(op);
        }

        private CompilerVariable FindVariable(Token name)
        {
            CompilerVariable variable;
            // The error uses the name token's own line, not the current token's line.
            if (!_variables.TryGetValue(name.Text, out variable))
                throw new CompileException(name.Line, "Unknown name '" + name.Text + "'");
            return variable;
        }

        /// <summary>Parses "(arg, ...)" of a built-in and emits the arguments in order, then its op-code.</summary>
        private ValueType ParseBuiltin(Token name, Builtin builtin)
        {
            Expect("(");
            int count = 0;
            // Empty parentheses give a count of 0, which is checked like any other count.
            if (!IsSymbol(")"))
            {
                do
                {
                    // Saving and restoring lets a nested built-in in an argument set its own list
                    // without losing the outer one.
                    int saved = _constantKind;
                    _constantKind = count == 0 ? builtin.ConstantKind : 0;
                    ParseExpression();
                    _constantKind = saved;
                    count++;
                }
                while (Accept(","));
            }

            Expect(")");
            if (count != builtin.Args)
                throw new CompileException(name.Line, String.Format("{0} expects {1} argument(s) but has {2}", name.Text, builtin.Args, count));
            Emit(builtin.Op);
            if (builtin.IsBoolean)
                Emit(DeviceCommand.BOOL);
            return builtin.IsBoolean ? ValueType.Boolean : ValueType.Integer;
        }

        #endregion

        #region Expressions

        /// <summary>
        /// Lowest precedence level, left-associative. Or, Xor and And stay Boolean only when both
        /// sides are Boolean, so True Or 1 is typed Integer.
        /// </summary>
        private ValueType ParseExpression()
        {
            ValueType type = ParseAnd();
            while (IsWord(Peek, "Or") || IsWord(Peek, "Xor"))
            {
                DeviceCommand op = IsWord(Next(), "Or") ? DeviceCommand.OR : DeviceCommand.XOR;
                ValueType right = ParseAnd();
                Emit(op);
                type = type == ValueType.Boolean && right == ValueType.Boolean ? ValueType.Boolean : ValueType.Integer;
            }

            return type;
        }

        private ValueType ParseAnd()
        {
            ValueType type = ParseNot();
            while (Accept("And"))
            {
                ValueType right = ParseNot();
                Emit(DeviceCommand.AND);
                type = type == ValueType.Boolean && right == ValueType.Boolean ? ValueType.Boolean : ValueType.Integer;
            }

            return type;
        }

        /// <summary>
        /// Not binds looser than comparisons, so Not a = b means Not (a = b). It keeps its
        /// operand's type: Not 5 is Integer and Not True is Boolean.
        /// </summary>
        private ValueType ParseNot()
        {
            if (!Accept("Not"))
                return ParseComparison();
            ValueType type = ParseNot();
            Emit(DeviceCommand.INV);
            return type;
        }

        private static readonly Dictionary<string, DeviceCommand> Comparisons = new Dictionary<string, DeviceCommand>
        {
            { "=", DeviceCommand.IFEQ }, { "<>", DeviceCommand.IFNE }, { "<", DeviceCommand.IFLT },
            { "<=", DeviceCommand.IFLTE }, { ">", DeviceCommand.IFGT }, { ">=", DeviceCommand.IFGTE }
        };

        private static readonly Dictionary<string, DeviceCommand> Operators = new Dictionary<string, DeviceCommand>(StringComparer.OrdinalIgnoreCase)
        {
            { "<<", DeviceCommand.LSL }, { ">>", DeviceCommand.LSR }, { "+", DeviceCommand.PLUS }, { "-", DeviceCommand.MINUS },
            { "Mod", DeviceCommand.MOD }, { "*", DeviceCommand.MULT }, { "/", DeviceCommand.DIV }
        };

        /// <summary>
        /// Chains are allowed left to right, so a &lt; b &lt; c compares the Boolean result of a
        /// &lt; b with c. The result is always typed Boolean.
        /// </summary>
        private ValueType ParseComparison()
        {
            ValueType type = ParseBinary(0);
            DeviceCommand op;
            while (Peek.Kind == TokenKind.Symbol && Comparisons.TryGetValue(Peek.Text, out op))
            {
                _pos++;
                ParseBinary(0);
                Emit(op);
                type = ValueType.Boolean;
            }

            return type;
        }

        /// <summary>Binary integer operators by level: 0 shifts, 1 + -, 2 Mod, 3 * /; then unary minus.</summary>
        private ValueType ParseBinary(int level)
        {
            // Each level parses the next higher level for its operands and loops on its own
            // operators, so a - b - c means (a - b) - c. For 1 + 2 * 3 it emits CONST8 1, CONST8
            // 2, CONST8 3, MULT, PLUS.
            string[][] levels = { new[] { "<<", ">>" }, new[] { "+", "-" }, new[] { "MOD" }, new[] { "*", "/" } };
            if (level == levels.Length)
                return ParseUnary();
            ValueType type = ParseBinary(level + 1);
            // The word Mod is matched through upper-casing; the Kind test keeps a text token such
            // as "+" from being read as an operator.
            while (Array.IndexOf(levels[level], Peek.Text.ToUpperInvariant()) >= 0 && Peek.Kind != TokenKind.Text)
            {
                DeviceCommand op = Operators[Next().Text];
                ParseBinary(level + 1);
                Emit(op);
                type = ValueType.Integer;
            }

            return type;
        }

        /// <summary>
        /// Unary signs bind tighter than any binary operator, so -a * b means (-a) * b. A minus
        /// directly before a number folds into one constant: -5 emits CONST32 -5 rather than NEG. A
        /// leading plus is dropped.
        /// </summary>
        private ValueType ParseUnary()
        {
            if (IsSymbol("-"))
            {
                _pos++;
                if (Peek.Kind == TokenKind.Number)
                {
                    EmitConst(unchecked(-Next().Value));
                    return ValueType.Integer;
                }

                ParseUnary();
                Emit(DeviceCommand.NEG);
                return ValueType.Integer;
            }

            if (Accept("+"))
                return ParseUnary();
            return ParsePrimary();
        }

        /// <summary>
        /// Tried in order: number, parenthesized expression, text (rejected), True/False, _NAME
        /// constant, built-in function, variable.
        /// </summary>
        private ValueType ParsePrimary()
        {
            Token token = Peek;
            if (token.Kind == TokenKind.Number)
            {
                _pos++;
                EmitConst(token.Value);
                return ValueType.Integer;
            }

            if (Accept("("))
            {
                ValueType type = ParseExpression();
                Expect(")");
                return type;
            }

            if (token.Kind == TokenKind.Text)
                throw Error("Text can only be printed");
            // Refuses anything that is not a name, as well as any keyword other than True and
            // False.
            if (token.Kind != TokenKind.Name || Keywords.Contains(token.Text) && !IsWord(token, "True") && !IsWord(token, "False"))
                throw Error("Expected a value but found '" + token.Text + "'");

            _pos++;
            if (IsWord(token, "True") || IsWord(token, "False"))
            {
                // True is emitted as CONST0 followed by INV, and False as CONST0 alone.
                Emit(DeviceCommand.CONST0);
                if (IsWord(token, "True"))
                    Emit(DeviceCommand.INV);
                return ValueType.Boolean;
            }

            if (token.Text.StartsWith("_"))
            {
                EmitConst(LookupConstant(token));
                return ValueType.Integer;
            }

            Builtin builtin;
            if (Builtins.TryGetValue(token.Text, out builtin))
            {
                if (builtin.IsStatement)
                    throw new CompileException(token.Line, token.Text + " does not return a value");
                return ParseBuiltin(token, builtin);
            }

            CompilerVariable variable = FindVariable(token);
            // An array must be indexed when read; a scalar just pushes its address.
            if (_arrays.Contains(variable.Name))
                EmitIndex(variable);
            else
                EmitConst(variable.Address);
            Emit(variable.Type == CompilerVariableType.VarByte ? DeviceCommand.BLOAD : DeviceCommand.ILOAD);
            return variable.Type == CompilerVariableType.VarByte ? ValueType.Boolean : ValueType.Integer;
        }

        /// <summary>
        /// Reads the shared CompilerHelper.ActiveConstantsList at compile time. _constantKind
        /// selects one list; kind 0 searches the config, commands and values lists in that order
        /// and returns the first match, so a name in several lists gets its config code.
        /// </summary>
        private int LookupConstant(Token token)
        {
            CompilerConstantsList list = CompilerHelper.ActiveConstantsList;
            if (list == null)
                throw new CompileException(token.Line, "No constants list is loaded for '" + token.Text + "'");
            CompilerConstants[] kinds = _constantKind == 1 ? new[] { list.ConfigList }
                : _constantKind == 2 ? new[] { list.CommandsList }
                : _constantKind == 3 ? new[] { list.ValuesList }
                : new[] { list.ConfigList, list.CommandsList, list.ValuesList };
            int code;
            foreach (CompilerConstants constants in kinds)
            {
                if (constants.List.TryGetValue(token.Text, out code))
                    return code;
            }

            throw new CompileException(token.Line, "Unknown constant '" + token.Text + "'");
        }

        #endregion
    }
}
