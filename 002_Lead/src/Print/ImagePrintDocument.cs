using System;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using Lead;
using Lead.UI;
using Leadtools;

namespace Print
{
    /// <summary>
    /// Prints the active document's image with its annotations on one page: at the size its
    /// resolution gives, made smaller to fit inside the margins.
    /// </summary>
    public class ImagePrintDocument : PrintDocument
    {
        /// <summary>
        /// The job is named after the image. Mono's print dialog asks no file name for "Print to
        /// file" (and fails without one), so the file is named after the image too.
        /// </summary>
        protected override void OnBeginPrint(PrintEventArgs e)
        {
            base.OnBeginPrint(e);
            AnnotationsControl document = LeadManager.Manager.ActiveAnnotationsControl;
            string name = document == null || document.ImageFileName.Length == 0 ? "image" : document.ImageFileName;
            DocumentName = Path.GetFileName(name);
            if (PrinterSettings.PrintToFile && string.IsNullOrEmpty(PrinterSettings.PrintFileName))
                PrinterSettings.PrintFileName = Path.GetFullPath(Path.ChangeExtension(name, ".ps"));
        }

        protected override void OnPrintPage(PrintPageEventArgs e)
        {
            base.OnPrintPage(e);
            AnnotationsControl document = LeadManager.Manager.ActiveAnnotationsControl;
            if (document == null || document.Viewer.Image == null)
                return;
            RasterImage image = document.Viewer.Image;

            // page units are hundredths of an inch
            Rectangle margins = e.MarginBounds;
            float width = image.Width * 100f / Math.Max(1, image.XResolution);
            float height = image.Height * 100f / Math.Max(1, image.YResolution);
            float fit = Math.Min(1, Math.Min(margins.Width / width, margins.Height / height));
            RectangleF page = new RectangleF(margins.X, margins.Y, width * fit, height * fit);

            // drawn first at the image's own size, as on screen, so that text keeps its size
            using (Bitmap picture = new Bitmap(image.Width, image.Height))
            {
                using (Graphics g = Graphics.FromImage(picture))
                {
                    image.Paint(g, new Rectangle(0, 0, image.Width, image.Height), RasterPaintProperties.Default);
                    document.Automation.Container.Draw(g);
                }
                e.Graphics.DrawImage(picture, page);
            }
            e.HasMorePages = false;
        }
    }
}
