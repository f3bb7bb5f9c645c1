using System;
using System.Drawing.Printing;

namespace Print
{
    /// <summary>
    /// Prints the active document's image with its annotations. Declaration only until L7.
    /// </summary>
    public class ImagePrintDocument : PrintDocument
    {
        protected override void OnPrintPage(PrintPageEventArgs e)
        {
            throw new NotImplementedException("L7: ImagePrintDocument.OnPrintPage");
        }
    }
}
