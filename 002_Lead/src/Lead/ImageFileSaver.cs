using System;
using System.Windows.Forms;
using Leadtools;
using Leadtools.Codecs;

namespace Lead
{
    /// <summary>
    /// Save dialog that asks for file name, format and quality. Declaration only until L4.
    /// </summary>
    public class ImageFileSaver
    {
        public string InitialDirectory { get; set; }
        public string FileName { get; private set; }
        public RasterImageFormat Format { get; private set; }
        public int QualityFactor { get; private set; }

        public bool showSaveDialog(IWin32Window owner, RasterCodecs codecs, RasterImage image, string caption, string suggestedName)
        {
            throw new NotImplementedException("L4: ImageFileSaver.showSaveDialog");
        }
    }
}
