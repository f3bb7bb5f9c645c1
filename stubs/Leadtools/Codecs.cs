// Stand-in for the LEADTOOLS imaging SDK (Leadtools.Codecs), which can't be had here: a plain
// replacement that loads and saves real image files through System.Drawing (BMP, JPEG, PNG, GIF,
// TIFF; the JPEG 2000 formats are written as PNG). Tags go to a side file "<file>.tag<id>".
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;

namespace Leadtools.Codecs
{
    public class CodecsJpegSaveOptions { public int QualityFactor { get; set; } = 90; }
    public class CodecsJpegOptions { public CodecsJpegSaveOptions Save { get; } = new CodecsJpegSaveOptions(); }
    public class CodecsJpeg2000SaveOptions { public float CompressionRatio { get; set; } = 20; }
    public class CodecsJpeg2000Options { public CodecsJpeg2000SaveOptions Save { get; } = new CodecsJpeg2000SaveOptions(); }
    public class CodecsOptions
    {
        public CodecsJpegOptions Jpeg { get; } = new CodecsJpegOptions();
        public CodecsJpeg2000Options Jpeg2000 { get; } = new CodecsJpeg2000Options();
    }

    public class RasterCodecs : IDisposable
    {
        public CodecsOptions Options { get; } = new CodecsOptions();

        public static void Startup() { }
        public static void Shutdown() { }
        public void Dispose() { }

        /// <summary>Loads an image file; throws when it is missing or not an image.</summary>
        public RasterImage Load(string fileName)
        {
            byte[] bytes = File.ReadAllBytes(fileName);
            using (MemoryStream ms = new MemoryStream(bytes))
            using (Bitmap bmp = new Bitmap(ms))
            {
                RasterImage img = new RasterImage(bmp);
                img.OriginalFormat = FormatOf(bmp.RawFormat, fileName);
                return img;
            }
        }

        public RasterImage Load(string fileName, int bitsPerPixel, int order, int firstPage, int lastPage)
        {
            return Load(fileName);
        }

        private static RasterImageFormat FormatOf(ImageFormat f, string fileName)
        {
            if (f.Equals(ImageFormat.Jpeg)) return RasterImageFormat.Jpeg;
            if (f.Equals(ImageFormat.Bmp)) return RasterImageFormat.Bmp;
            if (f.Equals(ImageFormat.Tiff)) return RasterImageFormat.Tif;
            if (f.Equals(ImageFormat.Png)) return RasterImageFormat.Png;
            if (f.Equals(ImageFormat.Gif)) return RasterImageFormat.Gif;
            return RasterImageFormat.Unknown;
        }

        /// <summary>Saves the image; bitsPerPixel 8 writes gray, otherwise 24/32 colour.</summary>
        public void Save(RasterImage image, string fileName, RasterImageFormat format, int bitsPerPixel)
        {
            string name = format.ToString();
            ImageFormat f = ImageFormat.Png;
            if (name.StartsWith("Jpeg")) f = ImageFormat.Jpeg;
            else if (name.StartsWith("Tif") || name.StartsWith("Ccitt")) f = ImageFormat.Tiff;
            else if (format == RasterImageFormat.Bmp) f = ImageFormat.Bmp;
            else if (format == RasterImageFormat.Gif) f = ImageFormat.Gif;

            using (Bitmap bmp = image.ToBitmap())
            using (Bitmap save = bitsPerPixel == 32 || bmp.PixelFormat == PixelFormat.Format24bppRgb ? null : bmp.Clone(new Rectangle(0, 0, bmp.Width, bmp.Height), PixelFormat.Format24bppRgb))
            {
                Bitmap b = save ?? bmp;
                if (f.Equals(ImageFormat.Jpeg))
                {
                    ImageCodecInfo ci = ImageCodecInfo.GetImageEncoders().First(c => c.FormatID == ImageFormat.Jpeg.Guid);
                    using (EncoderParameters ep = new EncoderParameters(1))
                    {
                        ep.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, (long)Math.Max(1, Math.Min(100, Options.Jpeg.Save.QualityFactor)));
                        b.Save(fileName, ci, ep);
                    }
                }
                else
                    b.Save(fileName, f);
            }
        }

        private static string TagFile(string fileName, int id) { return fileName + ".tag" + id; }

        public void WriteTag(string fileName, int pageNumber, RasterTagMetadata tag)
        {
            File.WriteAllBytes(TagFile(fileName, tag.Id), tag.Data ?? new byte[0]);
        }

        public RasterTagMetadata ReadTag(string fileName, int pageNumber, int id)
        {
            string f = TagFile(fileName, id);
            return File.Exists(f) ? new RasterTagMetadata(id, File.ReadAllBytes(f)) : null;
        }
    }
}
