using System;
using System.Drawing;
using System.Windows.Forms;

namespace Insight
{
    /// <summary>
    /// Info balloon over a control: a caption line and text lines beside the mouse pointer (the
    /// thumbnail gallery's file and camera info).
    /// </summary>
    public class BalloonXY
    {
        private readonly ToolTip toolTip = new ToolTip();
        private Control owner;
        private string caption = string.Empty;
        private string text = string.Empty;

        public void Initialize(Control control)
        {
            owner = control;
            toolTip.ShowAlways = true;
        }

        public void SetCaption(string newCaption)
        {
            caption = newCaption ?? string.Empty;
        }

        public void SetText(string newText)
        {
            text = newText ?? string.Empty;
        }

        /// <summary>
        /// Shows the caption and text beside the pointer, or at the owner's top left corner when
        /// atPointer is false. Nothing is shown while both are empty.
        /// </summary>
        public void Show(bool atPointer)
        {
            string message = (caption + "\n" + text).Trim('\n');
            if (owner == null || message.Length == 0)
            {
                Hide();
                return;
            }
            Point p = atPointer ? owner.PointToClient(Control.MousePosition) : Point.Empty;
            toolTip.Show(message, owner, p.X + 16, p.Y + 16);
        }

        public void Hide()
        {
            if (owner != null)
                toolTip.Hide(owner);
        }
    }
}
