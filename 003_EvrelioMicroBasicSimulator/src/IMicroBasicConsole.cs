/*
 * Console contract for the simulator: it writes formatted text in note, command, error and warning
 * categories, clears the output, and prompts the user for an integer with a fallback default.
 */
using System;

namespace Evrelio.MicroBasic.Simulator 
{
    public interface IMicroBasicConsole
    {
        MicroBasicSimulator Simulator { get; set; }
        void Write(String format, params object[] args);
        void WriteNote(String format, params object[] args);
        void WriteCommand(String format, params object[] args);
        void WriteError(String format, params object[] args);
        void WriteWarning(String format, params object[] args);
        void Clear();
        int GetUserValue(String caption, int defaultValue);
    }

}
