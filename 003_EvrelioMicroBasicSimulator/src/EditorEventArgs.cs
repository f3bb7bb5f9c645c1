namespace Evrelio.MicroBasic
{
    using System;
    using System.Collections.Generic;
    using Evrelio.MicroBasic.Compiler;

    /// <summary>Raised by the Editor to download a compiled script (the script .hex lines) to the controller.</summary>
    public class DeviceDownloadRequestEventArgs : EventArgs
    {
        private readonly List<string> _commands;
        private readonly bool _isRemoteUpdate;

        public DeviceDownloadRequestEventArgs(List<string> commands, bool isRemoteUpdate)
        {
            _commands = commands;
            _isRemoteUpdate = isRemoteUpdate;
        }

        public List<string> Commands
        {
            get { return _commands; }
        }

        public bool IsRemoteUpdate
        {
            get { return _isRemoteUpdate; }
        }
    }

    /// <summary>Raised by the Editor to ask for the live value of a script variable; answered through Editor.ShowHint.</summary>
    public class VariableRequestEventArgs : EventArgs
    {
        private readonly CompilerVariable _variable;
        private readonly int _position;

        public VariableRequestEventArgs(CompilerVariable variable, int position)
        {
            _variable = variable;
            _position = position;
        }

        public CompilerVariable Variable
        {
            get { return _variable; }
        }

        /// <summary>Character position in the editor text where the hint is shown.</summary>
        public int Position
        {
            get { return _position; }
        }
    }
}
