// Stand-in for the microscope camera (a device) that the 002 example host takes its live frames and
// stills from. It has no sensor: each frame is the picture named by LEAD_CAMERA_IMAGE (or, without
// one, a drawn scene of dots) tiled over the frame and moved a few pixels further on every grab, at the
// size and bits per pixel the caller asks, in the DIB layout camera drivers hand over (blue first,
// rows bottom-up, each row padded to 4 bytes).
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace Camera
{
    public class StandInCamera : IDisposable
    {
        private readonly Image _scene;
        private int _frame;

        public StandInCamera(string imageFile)
        {
            if (!string.IsNullOrEmpty(imageFile) && System.IO.File.Exists(imageFile))
                _scene = Image.FromFile(imageFile);
            else
            {
                Bitmap scene = new Bitmap(320, 240);
                using (Graphics g = Graphics.FromImage(scene))
                {
                    g.Clear(Color.WhiteSmoke);
                    for (int i = 0; i < 12; i++)
                        g.FillEllipse(Brushes.DarkSlateBlue, 15 + (i % 4) * 80, 15 + (i / 4) * 80, 20 + i * 3, 20 + i * 3);
                }
                _scene = scene;
            }
        }

        public uint Id { get { return 1; } }
        public string Name { get { return "Stand-in camera"; } }
        public int Dpi { get { return 150; } }

        public static int Stride(int width, int bitsPerPixel)
        {
            return (width * bitsPerPixel / 8 + 3) & ~3;
        }

        /// <summary>
        /// Writes the next frame into buffer, which holds Stride(width, bitsPerPixel) * height
        /// bytes; bitsPerPixel is 24 or 32.
        /// </summary>
        public void GrabFrame(int width, int height, int bitsPerPixel, IntPtr buffer)
        {
            PixelFormat format = bitsPerPixel == 32 ? PixelFormat.Format32bppArgb : PixelFormat.Format24bppRgb;
            int stride = Stride(width, bitsPerPixel);
            using (Bitmap bmp = new Bitmap(width, height, format))
            {
                using (Graphics g = Graphics.FromImage(bmp))
                using (TextureBrush brush = new TextureBrush(_scene, WrapMode.Tile))
                {
                    brush.TranslateTransform(4 * _frame % _scene.Width, 3 * _frame % _scene.Height);
                    g.FillRectangle(brush, 0, 0, width, height);
                }
                _frame++;
                BitmapData data = bmp.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadOnly, format);
                byte[] row = new byte[stride];
                for (int y = 0; y < height; y++)
                {
                    Marshal.Copy(data.Scan0 + y * data.Stride, row, 0, Math.Min(stride, Math.Abs(data.Stride)));
                    Marshal.Copy(row, 0, buffer + (height - 1 - y) * stride, stride);
                }
                bmp.UnlockBits(data);
            }
        }

        public void Dispose()
        {
            _scene.Dispose();
        }
    }
}
