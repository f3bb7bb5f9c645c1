using System;
using System.Windows.Forms;

namespace Insight
{
    /// <summary>
    /// Info balloon over a control (the thumbnail gallery's camera info). Declaration only until L18.
    /// </summary>
    public class BalloonXY
    {
        public void Initialize(Control control) { throw new NotImplementedException("L18: BalloonXY.Initialize"); }
        public void SetCaption(string caption) { throw new NotImplementedException("L18: BalloonXY.SetCaption"); }
        public void SetText(string text) { throw new NotImplementedException("L18: BalloonXY.SetText"); }
        public void Show(bool show) { throw new NotImplementedException("L18: BalloonXY.Show"); }
        public void Hide() { throw new NotImplementedException("L18: BalloonXY.Hide"); }
    }
}
