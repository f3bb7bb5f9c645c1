/*
 * Windows Forms console for the simulator. Each write method picks a color and goes through
 * WriteText, which marshals the append onto the form's UI thread. GetUserValue marshals a modal
 * prompt in the same way. The Simulator property lets the closing handler ask before aborting a
 * running program.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace Evrelio.MicroBasic.Simulator
{
    public partial class MicroBasicSimulatorConsole : Form, IMicroBasicConsole
    {
        #region Public Properties

        private MicroBasicSimulator _simulator = null;
        public MicroBasicSimulator Simulator
        {
            get { return _simulator; }
            set { _simulator = value; }
        }

        #endregion
        #region Constructor
        public MicroBasicSimulatorConsole()
        {
            InitializeComponent();
        }
        #endregion
        #region Write Methods

        delegate void WriteTextDelegate(Color color, String format, params object[] args);
        /// <summary>
        /// Moving the selection to the end of the text before setting the color means only the
        /// appended text takes that color, and earlier text keeps its own. Nothing is written once
        /// the form is being torn down.
        /// </summary>
        public void WriteTextMethod(Color color, String format, params object[] args)
        {
            if (Disposing || IsDisposed)
                return;

            rtfConsole.Select(rtfConsole.TextLength, 0);
            rtfConsole.SelectionColor = color;
            rtfConsole.SelectedText = string.Format(format, args);
            rtfConsole.ScrollToCaret(); 
        }

        public void WriteText(Color color, String format, params object[] args)
        {
            if (IsDisposed)
                return;
            WriteTextDelegate worker = new WriteTextDelegate(WriteTextMethod);
            // Invoke runs the append on the thread that owns the control and blocks the caller
            // until it finishes, so simulator threads can write directly.
            this.Invoke(worker, color, format, args);
        }

        public void Write(String format, params object[] args)
        {
            WriteText(Color.Black, format, args);
        }

        public void WriteNote(String format, params object[] args)
        {
            WriteText(Color.Blue, format, args);
        }

        public void WriteCommand(String format, params object[] args)
        {
            WriteText(Color.DarkGreen, format, args);
        }

        public void WriteError(String format, params object[] args)
        {
            WriteText(Color.Red, format, args);
        }

        public void WriteWarning(String format, params object[] args)
        {
            WriteText(Color.Brown, format, args);
        }

        public void Clear()
        {
            rtfConsole.Clear();
        }

        #endregion
        #region Get User Values

        delegate int GetUserValueDelegate(string caption,int defaultValue);
        private int GetUserValueMethod(string caption, int defaultValue)
        {
            using (GetUserValueForm form = new GetUserValueForm())
            {
                form.Caption = caption;
                form.Value = defaultValue;
                // Only an OK result returns the edited value. Any other result, such as closing
                // the dialog, yields the default, so a default of 10 gives back 10.
                if (form.ShowDialog(this) == DialogResult.OK)
                    return form.Value;
                return defaultValue;
            }
        }

        public int GetUserValue(string caption, int defaultValue)
        {
            GetUserValueDelegate worker = new GetUserValueDelegate(GetUserValueMethod);
            // Blocks until the modal dialog closes, then unboxes the returned object to int.
            return (int)this.Invoke(worker, caption, defaultValue);
        }

        #endregion

        private void MicroBasicSimulatorConsole_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Prompts only when the user closes the form while a program runs. Yes aborts the
            // program and lets the form close, and No cancels the close. Other close reasons
            // proceed without asking.
            if (e.CloseReason == CloseReason.UserClosing && Simulator != null && Simulator.IsRunning)
            {
                DialogResult result = MessageBox.Show(this,"Program still running, do you wish to abort the program?","Simulator Console", System.Windows.Forms.MessageBoxButtons.YesNo);
                if (result == DialogResult.Yes)
                {
                    if (Simulator != null)
                    {
                        Simulator.Abort();
                    }
                }
                else
                {
                    e.Cancel = true;
                }
            }
        }
    }
}
