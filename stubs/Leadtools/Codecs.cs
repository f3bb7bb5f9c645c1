// Stand-in for the LEADTOOLS imaging SDK (Leadtools.Codecs), which can't be had here: a plain
// replacement that loads and saves real image files through System.Drawing (BMP, JPEG, PNG, GIF,
// TIFF; the JPEG 2000 formats are written as PNG). Tags go to a side file "<file>.tag<id>".
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;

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
                if (img.XResolution <= 0 || img.YResolution <= 0)
                {
                    // libgdiplus gives no resolution for BMP: read the header's pixels per metre; else 96
                    int x = 0, y = 0;
                    if (img.OriginalFormat == RasterImageFormat.Bmp && bytes.Length > 46)
                    {
                        x = (int)Math.Round(BitConverter.ToInt32(bytes, 38) * 0.0254);
                        y = (int)Math.Round(BitConverter.ToInt32(bytes, 42) * 0.0254);
                    }
                    img.XResolution = x > 0 ? x : 96;
                    img.YResolution = y > 0 ? y : 96;
                }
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

        /// <summary>Saves the image in 24-bit colour (32 when asked for and the image has alpha), with its dpi.</summary>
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
                MemoryStream ms = new MemoryStream();
                if (f.Equals(ImageFormat.Jpeg))
                {
                    ImageCodecInfo ci = ImageCodecInfo.GetImageEncoders().First(c => c.FormatID == ImageFormat.Jpeg.Guid);
                    using (EncoderParameters ep = new EncoderParameters(1))
                    {
                        ep.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, (long)Math.Max(1, Math.Min(100, Options.Jpeg.Save.QualityFactor)));
                        b.Save(ms, ci, ep);
                    }
                }
                else
                    b.Save(ms, f);
                File.WriteAllBytes(fileName, WithResolution(ms.ToArray(), f, image.XResolution, image.YResolution));
            }
        }

        // libgdiplus writes no resolution of its own: put the image's dpi into the file's header.
        private static byte[] WithResolution(byte[] b, ImageFormat f, int dpiX, int dpiY)
        {
            if (dpiX <= 0 || dpiY <= 0) return b;
            int ppmX = (int)Math.Round(dpiX / 0.0254), ppmY = (int)Math.Round(dpiY / 0.0254);
            if (f.Equals(ImageFormat.Jpeg) && b.Length > 18 && b[3] == 0xE0 && b[6] == (byte)'J')
            {
                b[13] = 1; b[14] = (byte)(dpiX >> 8); b[15] = (byte)dpiX; b[16] = (byte)(dpiY >> 8); b[17] = (byte)dpiY;
            }
            else if (f.Equals(ImageFormat.Bmp) && b.Length > 46)
            {
                BitConverter.GetBytes(ppmX).CopyTo(b, 38); BitConverter.GetBytes(ppmY).CopyTo(b, 42);
            }
            else if (f.Equals(ImageFormat.Png) && b.Length > 33)
            {
                byte[] chunk = new byte[21];
                BigEndian(9).CopyTo(chunk, 0); Encoding.ASCII.GetBytes("pHYs").CopyTo(chunk, 4);
                BigEndian(ppmX).CopyTo(chunk, 8); BigEndian(ppmY).CopyTo(chunk, 12); chunk[16] = 1;
                uint crc = 0xFFFFFFFF;
                for (int i = 4; i < 17; i++)
                {
                    crc ^= chunk[i];
                    for (int k = 0; k < 8; k++) crc = (crc & 1) != 0 ? (crc >> 1) ^ 0xEDB88320 : crc >> 1;
                }
                BigEndian((int)~crc).CopyTo(chunk, 17);
                b = b.Take(33).Concat(chunk).Concat(b.Skip(33)).ToArray();
            }
            else if (f.Equals(ImageFormat.Tiff) && b.Length > 8 && b[0] == (byte)'I')
            {
                // a new first directory: the old entries plus X/Y resolution (rationals appended) and unit inch
                int ifd = BitConverter.ToInt32(b, 4), n = BitConverter.ToUInt16(b, ifd), at = b.Length + (b.Length & 1);
                var entries = Enumerable.Range(0, n).Select(i => b.Skip(ifd + 2 + 12 * i).Take(12).ToArray())
                    .Where(e => BitConverter.ToUInt16(e, 0) != 282 && BitConverter.ToUInt16(e, 0) != 283 && BitConverter.ToUInt16(e, 0) != 296).ToList();
                entries.Add(Entry(282, 5, at)); entries.Add(Entry(283, 5, at + 8)); entries.Add(Entry(296, 3, 2));
                entries.Sort((x, y) => BitConverter.ToUInt16(x, 0).CompareTo(BitConverter.ToUInt16(y, 0)));
                MemoryStream o = new MemoryStream();
                o.Write(b, 0, b.Length); if ((b.Length & 1) == 1) o.WriteByte(0);
                foreach (int v in new[] { dpiX, 1, dpiY, 1 }) o.Write(BitConverter.GetBytes(v), 0, 4);
                int newIfd = (int)o.Length;
                o.Write(BitConverter.GetBytes((short)entries.Count), 0, 2);
                foreach (byte[] e in entries) o.Write(e, 0, 12);
                o.Write(BitConverter.GetBytes(BitConverter.ToInt32(b, ifd + 2 + 12 * n)), 0, 4);
                b = o.ToArray();
                BitConverter.GetBytes(newIfd).CopyTo(b, 4);
            }
            return b;
        }
        private static byte[] BigEndian(int v) { return new[] { (byte)(v >> 24), (byte)(v >> 16), (byte)(v >> 8), (byte)v }; }
        private static byte[] Entry(int tag, int type, int value)
        {
            return BitConverter.GetBytes((short)tag).Concat(BitConverter.GetBytes((short)type)).Concat(BitConverter.GetBytes(1)).Concat(BitConverter.GetBytes(value)).ToArray();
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
