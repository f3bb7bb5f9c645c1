using System;
using System.Resources;
using System.Windows.Forms;
using Leadtools;

namespace Insight.Mule
{
    /// <summary>
    /// Threshold settings for object counting. Declaration only until L20.
    /// </summary>
    public class ThresholdDialog : Form
    {
        /// <summary>Kept in TCounting, so it stays XML-serializable (public fields).</summary>
        public struct TThresholdInfo
        {
            public bool isColor, isInverted, aboveThrRed, aboveThrGreen, aboveThrBlue;
            public int thrRed, thrGreen, thrBlue, thrMono;
        }

        public ThresholdDialog(RasterImage image, ResourceManager resourceManager, ref TThresholdInfo info)
        {
            throw new NotImplementedException("L20: ThresholdDialog");
        }

        public TThresholdInfo getInfoThr() { throw new NotImplementedException("L20: ThresholdDialog.getInfoThr"); }
    }
}
