/*
 * Immutable record of one declared script variable: ParseDim creates it, and the compiler reads
 * its type, address and length when emitting loads, stores and array indexing. It is also returned
 * in the compile result's variable table.
 */
namespace Evrelio.MicroBasic.Compiler
{
    using Evrelio.MicroBasic.Compiler.Common;

    /// <summary>A script variable as compiled: its storage type, index in that type's variable array and element count.</summary>
    public class CompilerVariable
    {
        private readonly string _name;
        private readonly CompilerVariableType _type;
        /// <summary>
        /// Counts elements, not bytes, and each type is numbered from 0 on its own, so an Integer
        /// and a Boolean can both have address 0.
        /// </summary>
        private readonly int _address;
        private readonly int _length;

        public CompilerVariable(string name, CompilerVariableType type, int address, int length)
        {
            _name = name;
            _type = type;
            _address = address;
            _length = length;
        }

        public string Name
        {
            get { return _name; }
        }

        public CompilerVariableType Type
        {
            get { return _type; }
        }

        public int Address
        {
            get { return _address; }
        }

        public int Length
        {
            get { return _length; }
        }
    }
}
