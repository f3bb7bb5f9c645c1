using System.Windows.Forms;
using Leadtools.WinForms;

namespace Lead
{
    /// <summary>
    /// The pan window's control; it holds the pan viewer of the active document.
    /// </summary>
    public class AnnPanViewer : Control
    {
        private RasterImagePanViewer _panViewer;

        public RasterImagePanViewer PanViewer
        {
            get { return _panViewer; }
            set
            {
                if (_panViewer != null) Controls.Remove(_panViewer);
                _panViewer = value;
                if (value != null) { value.Dock = DockStyle.Fill; Controls.Add(value); }
            }
        }
    }
}
