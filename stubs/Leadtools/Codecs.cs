// Stand-in for the LEADTOOLS imaging SDK (Leadtools.Codecs), which can't be had here: a plain
// replacement that loads and saves real image files through System.Drawing (BMP, JPEG, PNG, GIF,
// TIFF; the JPEG 2000 formats are written as PNG). Tags are written into TIFF files and into the
// Exif segment of JPEG files.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;

namespace Leadtools.Codecs
{
    /// <summary>QualityFactor runs from 2 (best quality) to 255 (smallest file).</summary>
    public class CodecsJpegSaveOptions { public int QualityFactor { get; set; } = 20; }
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

        /// <summary>
        /// Loads an image file at the file's bits per pixel (1, 4, 8, 24 or 32; other depths as 24,
        /// or 32 with alpha); throws when it is missing or not an image.
        /// </summary>
        public RasterImage Load(string fileName)
        {
            byte[] bytes = File.ReadAllBytes(fileName);
            using (MemoryStream ms = new MemoryStream(bytes))
            using (Bitmap bmp = new Bitmap(ms))
            {
                RasterImage img = new RasterImage(bmp, true);
                img.OriginalFormat = FormatOf(bmp.RawFormat, fileName);
                int bpp = BitsPerPixelOf(bytes, img.OriginalFormat);
                if (bpp <= 8) img.ReduceTo(bpp == 8 ? 8 : (bpp > 1 ? 4 : 1));
                else img.ConvertTo(bpp == 32 || bpp == 64 ? 32 : 24, false);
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

        // The depth the file's header gives: PNG IHDR, BMP biBitCount, GIF colour table size, JPEG
        // frame components, TIFF BitsPerSample x SamplesPerPixel; 24 when unknown.
        private static int BitsPerPixelOf(byte[] b, RasterImageFormat format)
        {
            if (format == RasterImageFormat.Png && b.Length > 25)
                return b[24] * new[] { 1, 0, 3, 1, 2, 0, 4 }[Math.Min(6, (int)b[25])];
            if (format == RasterImageFormat.Bmp && b.Length > 29) return BitConverter.ToUInt16(b, 28);
            if (format == RasterImageFormat.Gif && b.Length > 10) return (b[10] & 7) + 1;
            if (format == RasterImageFormat.Jpeg)
                for (int i = 2; i + 9 < b.Length && b[i] == 0xFF; i += 2 + (b[i + 2] << 8 | b[i + 3]))
                    if (b[i + 1] >= 0xC0 && b[i + 1] <= 0xC2) return 8 * b[i + 9];
            if (format == RasterImageFormat.Tif)
            {
                Tiff tiff = new Tiff(b, 0);
                return tiff.Value(258, 1) * tiff.Value(277, 1);
            }
            return 24;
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
                        ep.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, (long)Math.Max(1, Math.Min(100, 101 - Options.Jpeg.Save.QualityFactor * 2 / 5)));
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
                byte[] rx = BitConverter.GetBytes(dpiX).Concat(BitConverter.GetBytes(1)).ToArray();
                byte[] ry = BitConverter.GetBytes(dpiY).Concat(BitConverter.GetBytes(1)).ToArray();
                b = Tiff.With(b, 0, (282, 5, rx), (283, 5, ry), (296, 3, new byte[] { 2, 0 }));
            }
            return b;
        }
        private static byte[] BigEndian(int v) { return new[] { (byte)(v >> 24), (byte)(v >> 16), (byte)(v >> 8), (byte)v }; }

        private static readonly byte[] ExifHeader = Encoding.ASCII.GetBytes("Exif\0\0");

        // Where the TIFF inside a JPEG's Exif segment starts (-1: none), and where the segment
        // starts and ends; without one, 'at' is where a new one goes (after SOI and JFIF APP0).
        private static int ExifStart(byte[] b, out int at, out int end)
        {
            at = end = 2;
            for (int i = 2; i + 4 < b.Length && b[i] == 0xFF && b[i + 1] != 0xDA; i += 2 + (b[i + 2] << 8 | b[i + 3]))
            {
                int next = i + 2 + (b[i + 2] << 8 | b[i + 3]);
                if (b[i + 1] == 0xE1 && b.Skip(i + 4).Take(6).SequenceEqual(ExifHeader)) { at = i; end = next; return i + 10; }
                if (b[i + 1] == 0xE0) at = end = next;
            }
            return -1;
        }

        /// <summary>
        /// Writes the tag into the file: into the first directory of a TIFF, or of the Exif segment
        /// of a JPEG (made when there is none). Other formats hold no tags.
        /// </summary>
        public void WriteTag(string fileName, int pageNumber, RasterTagMetadata tag)
        {
            byte[] b = File.ReadAllBytes(fileName), data = tag.Data ?? new byte[0];
            var entry = (tag.Id, (int)tag.DataType, data);
            if (b.Length > 8 && (b[0] == (byte)'I' || b[0] == (byte)'M') && b[1] == b[0])
                b = Tiff.With(b, 0, entry);
            else if (b.Length > 2 && b[0] == 0xFF && b[1] == 0xD8)
            {
                int at, end, exif = ExifStart(b, out at, out end);
                byte[] tiff = exif < 0 ? new byte[] { (byte)'I', (byte)'I', 42, 0, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0 } : b.Skip(exif).Take(end - exif).ToArray();
                tiff = Tiff.With(tiff, 0, entry);
                if (tiff.Length + 8 > 0xFFFF) throw new InvalidOperationException("The tags do not fit into the Exif segment");
                byte[] segment = new byte[] { 0xFF, 0xE1, (byte)((tiff.Length + 8) >> 8), (byte)(tiff.Length + 8) }.Concat(ExifHeader).Concat(tiff).ToArray();
                b = b.Take(at).Concat(segment).Concat(b.Skip(end)).ToArray();
            }
            else
                throw new NotSupportedException("The file format holds no tags: " + fileName);
            File.WriteAllBytes(fileName, b);
        }

        /// <summary>The tag from the file's first directory (or its Exif directory); null when absent.</summary>
        public RasterTagMetadata ReadTag(string fileName, int pageNumber, int id)
        {
            byte[] b = File.ReadAllBytes(fileName);
            int at, end, start = b.Length > 2 && b[0] == 0xFF && b[1] == 0xD8 ? ExifStart(b, out at, out end) : 0;
            if (start < 0 || b.Length < start + 8 || (b[start] != (byte)'I' && b[start] != (byte)'M')) return null;
            int type;
            byte[] data = new Tiff(b, start).Data(id, out type);
            return data == null ? null : new RasterTagMetadata(id, (RasterTagMetadataDataType)type, data);
        }
    }

    /// <summary>
    /// The first directory of a TIFF (also the TIFF inside a JPEG's Exif segment): reads entries in
    /// either byte order, and writes copies with entries added or replaced.
    /// </summary>
    internal class Tiff
    {
        private static readonly int[] TypeSizes = { 1, 1, 1, 2, 4, 8, 1, 1, 2, 4, 8, 4, 8 };
        private readonly byte[] _b;
        private readonly int _start;
        private readonly bool _bigEndian;

        public Tiff(byte[] b, int start) { _b = b; _start = start; _bigEndian = b[start] == (byte)'M'; }

        private int U16(int o) { o += _start; return _bigEndian ? _b[o] << 8 | _b[o + 1] : _b[o] | _b[o + 1] << 8; }
        private int U32(int o) { return _bigEndian ? U16(o) << 16 | U16(o + 2) : U16(o) | U16(o + 2) << 16; }
        private static int Size(int type) { return type < TypeSizes.Length ? TypeSizes[type] : 1; }
        private byte[] Bytes(int v, int size)
        {
            byte[] a = BitConverter.GetBytes(v).Take(size).ToArray();
            return _bigEndian ? a.Reverse().ToArray() : a;
        }

        // The entry of the tag in the directory at ifd: its type, count and where its data is.
        private bool Find(int ifd, int tag, out int type, out int count, out int at)
        {
            type = count = at = 0;
            if (ifd <= 0 || _start + ifd + 2 > _b.Length) return false;
            for (int i = 0, n = U16(ifd); i < n && _start + ifd + 14 + 12 * i <= _b.Length; i++)
            {
                int e = ifd + 2 + 12 * i;
                if (U16(e) != tag) continue;
                type = U16(e + 2); count = U32(e + 4);
                at = count * Size(type) <= 4 ? e + 8 : U32(e + 8);
                return _start + at + count * Size(type) <= _b.Length;
            }
            return false;
        }

        /// <summary>The first value of a SHORT or LONG tag of the first directory.</summary>
        public int Value(int tag, int missing)
        {
            int type, count, at;
            if (!Find(U32(4), tag, out type, out count, out at)) return missing;
            return type == 3 ? U16(at) : U32(at);
        }

        /// <summary>The bytes of a tag of the first directory, else of the Exif directory; null when absent.</summary>
        public byte[] Data(int tag, out int type)
        {
            int count, at, exifType, exifCount, exif;
            bool found = Find(U32(4), tag, out type, out count, out at);
            if (!found && Find(U32(4), 34665, out exifType, out exifCount, out exif))
                found = Find(U32(exif), tag, out type, out count, out at);
            return found ? _b.Skip(_start + at).Take(count * Size(type)).ToArray() : null;
        }

        /// <summary>
        /// A copy of a TIFF whose first directory is a new one appended at the end: the old entries,
        /// less those given, plus the given ones (data of more than 4 bytes appended before it;
        /// values of more than one byte in the file's byte order).
        /// </summary>
        public static byte[] With(byte[] b, int start, params (int Tag, int Type, byte[] Data)[] entries)
        {
            Tiff tiff = new Tiff(b, start);
            int ifd = tiff.U32(4), n = tiff.U16(ifd);
            MemoryStream o = new MemoryStream();
            o.Write(b, start, b.Length - start);
            if (o.Length % 2 == 1) o.WriteByte(0);
            var list = Enumerable.Range(0, n).Where(i => !entries.Any(x => x.Tag == tiff.U16(ifd + 2 + 12 * i)))
                .Select(i => b.Skip(start + ifd + 2 + 12 * i).Take(12).ToArray()).ToList();
            foreach (var x in entries)
            {
                byte[] e = tiff.Bytes(x.Tag, 2).Concat(tiff.Bytes(x.Type, 2)).Concat(tiff.Bytes(x.Data.Length / Size(x.Type), 4)).Concat(new byte[4]).ToArray();
                if (x.Data.Length <= 4) x.Data.CopyTo(e, 8);
                else
                {
                    tiff.Bytes((int)o.Length, 4).CopyTo(e, 8);
                    o.Write(x.Data, 0, x.Data.Length);
                    if (o.Length % 2 == 1) o.WriteByte(0);
                }
                list.Add(e);
            }
            list = list.OrderBy(e => tiff._bigEndian ? e[0] << 8 | e[1] : e[0] | e[1] << 8).ToList();
            int newIfd = (int)o.Length;
            o.Write(tiff.Bytes(list.Count, 2), 0, 2);
            foreach (byte[] e in list) o.Write(e, 0, 12);
            o.Write(tiff.Bytes(tiff.U32(ifd + 2 + 12 * n), 4), 0, 4);
            byte[] result = b.Take(start).Concat(o.ToArray()).ToArray();
            tiff.Bytes(newIfd, 4).CopyTo(result, start + 4);
            return result;
        }
    }
}
