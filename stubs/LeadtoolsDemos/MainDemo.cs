// Stand-in for the LEADTOOLS "Main" sample-program sources (namespace MainDemo: the value, geometry and
// effect dialogs, CommandProgressDialog, ImageInformationDialog, ImagePreviewCtrl, Constants) that
// 002_Lead compiles with: only the members it calls, as small dialogs that ask for and return their values.
using System;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;
using Leadtools;
using Leadtools.Demos;
using Leadtools.ImageProcessing;
using Leadtools.ImageProcessing.Color;
using Leadtools.ImageProcessing.Core;
using Leadtools.ImageProcessing.Effects;

namespace MainDemo
{
    /// <summary>
    /// Small WinForms dialogs and a preview control that ask the user for image-command settings
    /// and hand them back as typed properties. Most dialogs build their inputs in the constructor
    /// through the DemoFormBase helpers, and the caller reads the getters after the dialog closes.
    /// ValueDialog takes its label, range and default from a row of Ranges picked by the enum's
    /// position. BalanceColorsDialog copies its three weight sets into the inputs on load and
    /// writes them back only when the dialog closes with OK. CommandProgressDialog runs Command on
    /// Image as soon as it is shown, moves its bar on progress events, and closes when the run
    /// ends. ImagePreviewCtrl paints the image either fitted or panned, with the pan offset clamped
    /// to the image.
    /// </summary>
    public static class Constants
    {
        public static string GetNameFromValue(Type type, object value)
        {
            return Enum.GetName(type, value) ?? Convert.ToString(value);
        }
    }

    /// <summary>Asks for the one value of a command (TypeConstants tells which).</summary>
    public class ValueDialog : DemoFormBase
    {
        public enum TypeConstants { AutoCrop, Average, Sharpen, Solarize, Posterize, Hue, HistoContrast, Median, Max, Min }

        // label, minimum, maximum, default for each TypeConstants value, in its order
        private static readonly object[][] Ranges =
        {
            new object[] { "Threshold", 0, 255, 0 }, new object[] { "Dimension", 1, 100, 3 },
            new object[] { "Sharpness", -1000, 1000, 500 }, new object[] { "Threshold", 0, 255, 128 },
            new object[] { "Levels", 2, 64, 8 }, new object[] { "Angle", -360, 360, 90 },
            new object[] { "Contrast", -1000, 1000, 500 }, new object[] { "Dimension", 1, 100, 3 },
            new object[] { "Dimension", 1, 100, 3 }, new object[] { "Dimension", 1, 100, 3 }
        };

        private readonly NumericUpDown _value;

        public ValueDialog(TypeConstants type, ResourceManager resourceManager) : base(type.ToString())
        {
            object[] r = Ranges[(int)type];
            _value = AddNumber((string)r[0], (int)r[1], (int)r[2], (int)r[3]);
        }

        public int Value { get { return (int)_value.Value; } }
    }

    public class CropDialog : DemoFormBase
    {
        private readonly NumericUpDown _left, _top, _width, _height;

        public CropDialog(int width, int height, ResourceManager resourceManager) : base("Trim")
        {
            _left = AddNumber("Left", 0, width, 0);
            _top = AddNumber("Top", 0, height, 0);
            _width = AddNumber("Width", 1, width, width);
            _height = AddNumber("Height", 1, height, height);
        }

        public int CropLeft { get { return (int)_left.Value; } }
        public int CropTop { get { return (int)_top.Value; } }
        public int CropWidth { get { return (int)_width.Value; } }
        public int CropHeight { get { return (int)_height.Value; } }
    }

    public class DeskewDialog : DemoFormBase
    {
        private readonly Button _fill;
        private readonly ComboBox _flags;

        public DeskewDialog(ResourceManager resourceManager) : base("Deskew")
        {
            _fill = AddColor("Fill color", Color.White);
            _flags = AddEnum("Flags", typeof(DeskewCommandFlags));
        }

        public RasterColor FillColor { get { return ColorOf(_fill); } }
        public DeskewCommandFlags Flags { get { return (DeskewCommandFlags)_flags.SelectedItem; } }
    }

    public class FlipDialog : DemoFormBase
    {
        private readonly CheckBox _horizontal;

        public FlipDialog(ResourceManager resourceManager) : base("Flip")
        {
            _horizontal = AddCheck("Horizontal (mirror)", false);
        }

        public bool Horizontal { get { return _horizontal.Checked; } }
    }

    public class RotateDialog : DemoFormBase
    {
        private readonly NumericUpDown _angle;
        private readonly ComboBox _flags;
        private readonly Button _fill;

        public RotateDialog(ResourceManager resourceManager) : base("Rotate")
        {
            _angle = AddNumber("Angle (1/100 degree)", -36000, 36000, 9000);
            _flags = AddEnum("Flags", typeof(RotateCommandFlags));
            _fill = AddColor("Fill color", Color.White);
        }

        public int Angle { get { return (int)_angle.Value; } }
        public RotateCommandFlags Flags { get { return (RotateCommandFlags)_flags.SelectedItem; } }
        public RasterColor FillColor { get { return ColorOf(_fill); } }
    }

    public class ResizeDialog : DemoFormBase
    {
        private readonly NumericUpDown _width, _height;
        private readonly ComboBox _flags;

        public ResizeDialog(int width, int height, ResourceManager resourceManager) : base("Resize")
        {
            _width = AddNumber("Width", 1, 100000, width);
            _height = AddNumber("Height", 1, 100000, height);
            _flags = AddEnum("Method", typeof(RasterSizeFlags));
        }

        public int ImageWidth { get { return (int)_width.Value; } }
        public int ImageHeight { get { return (int)_height.Value; } }
        public RasterSizeFlags Flags { get { return (RasterSizeFlags)_flags.SelectedItem; } }
    }

    public class ShearDialog : DemoFormBase
    {
        private readonly NumericUpDown _angle;
        private readonly CheckBox _horizontal;
        private readonly Button _fill;

        public ShearDialog(ResourceManager resourceManager) : base("Shear")
        {
            _angle = AddNumber("Angle (1/100 degree)", -4500, 4500, 1500);
            _horizontal = AddCheck("Horizontal", true);
            _fill = AddColor("Fill color", Color.White);
        }

        public int Angle { get { return (int)_angle.Value; } }
        public bool Horizontal { get { return _horizontal.Checked; } }
        public RasterColor FillColor { get { return ColorOf(_fill); } }
    }

    /// <summary>Runs Command on Image when shown, with a progress bar; Cancel tells whether the user cancelled.</summary>
    public class CommandProgressDialog : Form
    {
        private readonly ProgressBar _bar = new ProgressBar();

        public CommandProgressDialog(ResourceManager resourceManager)
        {
            Text = "Processing...";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            ControlBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(320, 70);
            _bar.SetBounds(10, 10, 300, 20);
            Button cancel = new Button();
            cancel.Text = "Cancel";
            cancel.SetBounds(235, 38, 75, 25);
            cancel.Click += delegate { Cancel = true; };
            Controls.Add(_bar);
            Controls.Add(cancel);
        }

        public IRasterCommand Command { get; set; }
        public RasterImage Image { get; set; }
        public bool Cancel { get; private set; }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            RasterCommand command = Command as RasterCommand;
            if (command != null) command.Progress += OnProgress;
            try
            {
                Command.Run(Image);
            }
            finally
            {
                if (command != null) command.Progress -= OnProgress;
                Close();
            }
        }

        private void OnProgress(object sender, RasterCommandProgressEventArgs e)
        {
            _bar.Value = Math.Max(0, Math.Min(100, e.Percent));
            Application.DoEvents();
        }
    }

    public class ImageInformationDialog : DemoFormBase
    {
        public ImageInformationDialog(ResourceManager resourceManager) : base("Image Information")
        {
        }

        public RasterImage Image
        {
            set
            {
                AddRow("Width x height", Info(value.Width + " x " + value.Height + " pixels"));
                AddRow("Bits per pixel", Info(value.BitsPerPixel.ToString()));
                AddRow("Bytes per line", Info(value.BytesPerLine.ToString()));
                AddRow("Resolution", Info(value.XResolution + " x " + value.YResolution + " dpi"));
                AddRow("Original format", Info(value.OriginalFormat.ToString()));
            }
        }

        private static Label Info(string text)
        {
            Label l = new Label();
            l.Text = text;
            l.AutoSize = true;
            return l;
        }
    }

    public class MotionBlurDialog : DemoFormBase
    {
        private readonly NumericUpDown _dimension, _angle;
        private readonly CheckBox _uni;

        public MotionBlurDialog(ResourceManager resourceManager) : base("Motion Blur")
        {
            _dimension = AddNumber("Dimension", 1, 1000, 10);
            _angle = AddNumber("Angle (1/100 degree)", -36000, 36000, 0);
            _uni = AddCheck("One direction", false);
        }

        public int Dimension { get { return (int)_dimension.Value; } }
        public int Angle { get { return (int)_angle.Value; } }
        public bool UniDirectional { get { return _uni.Checked; } }
    }

    public class AntiAliasDialog : DemoFormBase
    {
        private readonly NumericUpDown _threshold, _dimension;
        private readonly ComboBox _filter;

        public AntiAliasDialog(int bitsPerPixel, ResourceManager resourceManager) : base("Anti-Alias")
        {
            _threshold = AddNumber("Threshold", 0, bitsPerPixel > 24 ? 65535 : 255, 25);
            _dimension = AddNumber("Dimension", 1, 100, 3);
            _filter = AddEnum("Filter", typeof(AntiAliasingCommandType));
        }

        public int Threshold { get { return (int)_threshold.Value; } }
        public int Dimension { get { return (int)_dimension.Value; } }
        public AntiAliasingCommandType Filter { get { return (AntiAliasingCommandType)_filter.SelectedItem; } }
    }

    public class UnsharpMaskDialog : DemoFormBase
    {
        private readonly NumericUpDown _amount, _radius, _threshold;
        private readonly ComboBox _colorSpace;

        public UnsharpMaskDialog(ResourceManager resourceManager) : base("Unsharp Mask")
        {
            _amount = AddNumber("Amount", 0, 1000, 200);
            _radius = AddNumber("Radius", 1, 100, 2);
            _threshold = AddNumber("Threshold", 0, 255, 0);
            _colorSpace = AddEnum("Color space", typeof(UnsharpMaskCommandColorType));
        }

        public int Amount { get { return (int)_amount.Value; } }
        public int Radius { get { return (int)_radius.Value; } }
        public int Threshold { get { return (int)_threshold.Value; } }
        public UnsharpMaskCommandColorType ColorSpace { get { return (UnsharpMaskCommandColorType)_colorSpace.SelectedItem; } }
    }

    public class GrayScaleDialog : DemoFormBase
    {
        private readonly ComboBox _bpp;

        public GrayScaleDialog(ResourceManager resourceManager) : base("Grayscale")
        {
            _bpp = AddChoice("Bits per pixel", new[] { 8, 12, 16 }, 8);
        }

        public int BitsPerPixel { get { return (int)_bpp.SelectedItem; } }
    }

    public class IntensityDetectDialog : DemoFormBase
    {
        private readonly NumericUpDown _low, _high;
        private readonly Button _in, _out;
        private readonly ComboBox _channel;

        public IntensityDetectDialog(ResourceManager resourceManager) : base("Intensity Detect")
        {
            _low = AddNumber("Low", 0, 255, 128);
            _high = AddNumber("High", 0, 255, 255);
            _in = AddColor("Color inside the range", Color.White);
            _out = AddColor("Color outside the range", Color.Black);
            _channel = AddEnum("Channel", typeof(IntensityDetectCommandFlags));
        }

        public int Low { get { return (int)_low.Value; } }
        public int High { get { return (int)_high.Value; } }
        public RasterColor InColor { get { return ColorOf(_in); } }
        public RasterColor OutColor { get { return ColorOf(_out); } }
        public IntensityDetectCommandFlags Channel { get { return (IntensityDetectCommandFlags)_channel.SelectedItem; } }
    }

    /// <summary>One signed amount (brightness, saturation, gamma ...).</summary>
    public class AmountDialog : DemoFormBase
    {
        private readonly NumericUpDown _amount;

        protected AmountDialog(string title, string label, int min, int max, int value) : base(title)
        {
            _amount = AddNumber(label, min, max, value);
        }

        protected int Amount { get { return (int)_amount.Value; } }
    }

    public class BrightnessDialog : AmountDialog
    {
        public BrightnessDialog(RasterImage image, ResourceManager resourceManager) : base("Brightness", "Brightness", -1000, 1000, 0) { }
        public int Brightness { get { return Amount; } }
    }

    public class SaturationDialog : AmountDialog
    {
        public SaturationDialog(RasterImage image, ResourceManager resourceManager) : base("Saturation", "Saturation", -1000, 1000, 0) { }
        public int Saturation { get { return Amount; } }
    }

    public class GammaAdjustmentDialog : AmountDialog
    {
        public GammaAdjustmentDialog(RasterImage image, ResourceManager resourceManager) : base("Gamma", "Gamma (1/100)", 1, 500, 100) { }
        public int Gamma { get { return Amount; } }
    }

    /// <summary>How much of each channel goes to red, green and blue; the weights are read when shown and written on OK.</summary>
    public class BalanceColorsDialog : DemoFormBase
    {
        private readonly NumericUpDown[] _w = new NumericUpDown[9];

        public BalanceColorsDialog(RasterImage image, ResourceManager resourceManager) : base("Balance Colors")
        {
            string[] names = { "Red", "Green", "Blue" };
            for (int i = 0; i < 9; i++)
            {
                _w[i] = AddNumber(names[i / 3] + " to " + names[i % 3].ToLower(), -10, 10, 0);
                _w[i].DecimalPlaces = 2;
                _w[i].Increment = 0.05m;
            }
        }

        public BalanceColorsCommandFactor RedWeights { get; } = new BalanceColorsCommandFactor();
        public BalanceColorsCommandFactor GreenWeights { get; } = new BalanceColorsCommandFactor();
        public BalanceColorsCommandFactor BlueWeights { get; } = new BalanceColorsCommandFactor();

        protected override void OnLoad(EventArgs e)
        {
            BalanceColorsCommandFactor[] f = { RedWeights, GreenWeights, BlueWeights };
            for (int i = 0; i < 3; i++)
            {
                _w[3 * i].Value = (decimal)f[i].ToRed;
                _w[3 * i + 1].Value = (decimal)f[i].ToGreen;
                _w[3 * i + 2].Value = (decimal)f[i].ToBlue;
            }
            base.OnLoad(e);
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            if (DialogResult == DialogResult.OK)
            {
                BalanceColorsCommandFactor[] f = { RedWeights, GreenWeights, BlueWeights };
                for (int i = 0; i < 3; i++)
                {
                    f[i].ToRed = (double)_w[3 * i].Value;
                    f[i].ToGreen = (double)_w[3 * i + 1].Value;
                    f[i].ToBlue = (double)_w[3 * i + 2].Value;
                }
            }
            base.OnFormClosing(e);
        }
    }

    public class HalftoneDialog : DemoFormBase
    {
        private readonly ComboBox _type;
        private readonly NumericUpDown _angle, _dimension;

        public HalftoneDialog(ResourceManager resourceManager) : base("Halftone")
        {
            _type = AddEnum("Type", typeof(HalfToneCommandType));
            _angle = AddNumber("Angle", -360, 360, 0);
            _dimension = AddNumber("Dimension", 1, 255, 8);
        }

        public HalfToneCommandType Type { get { return (HalfToneCommandType)_type.SelectedItem; } }
        public int Angle { get { return (int)_angle.Value; } }
        public int Dimension { get { return (int)_dimension.Value; } }
    }

    public class ColorResolutionDialog : DemoFormBase
    {
        private readonly ComboBox _bpp, _order, _dither, _palette;

        public ColorResolutionDialog(RasterImage image, ResourceManager resourceManager) : base("Color Resolution")
        {
            _bpp = AddChoice("Bits per pixel", new[] { 1, 2, 3, 4, 5, 6, 7, 8, 12, 16, 24, 32, 48, 64 }, 24);
            _order = AddEnum("Byte order", typeof(RasterByteOrder));
            _dither = AddEnum("Dithering", typeof(RasterDitheringMethod));
            _palette = AddEnum("Palette", typeof(ColorResolutionCommandPaletteFlags));
        }

        public int BitsPerPixel
        {
            get { return (int)_bpp.SelectedItem; }
            set { Select(_bpp, value); }
        }

        public RasterByteOrder Order { get { return (RasterByteOrder)_order.SelectedItem; } }
        public RasterDitheringMethod DitheringMethod { get { return (RasterDitheringMethod)_dither.SelectedItem; } }
        public ColorResolutionCommandPaletteFlags PaletteFlags { get { return (ColorResolutionCommandPaletteFlags)_palette.SelectedItem; } }
    }

    public class GrayScaleFactorDialog : DemoFormBase
    {
        private readonly NumericUpDown _red, _green, _blue;

        public GrayScaleFactorDialog(ResourceManager resourceManager) : base("Grayscale Factors")
        {
            _red = AddNumber("Red (1/1000)", 0, 1000, 300);
            _green = AddNumber("Green (1/1000)", 0, 1000, 590);
            _blue = AddNumber("Blue (1/1000)", 0, 1000, 110);
        }

        public int RedFactor { get { return (int)_red.Value; } }
        public int GreenFactor { get { return (int)_green.Value; } }
        public int BlueFactor { get { return (int)_blue.Value; } }
    }

    public class HistogramEqualizeDialog : DemoFormBase
    {
        private readonly ComboBox _type;

        public HistogramEqualizeDialog(ResourceManager resourceManager) : base("Histogram Equalize")
        {
            _type = AddEnum("Color space", typeof(HistogramEqualizeType));
        }

        public HistogramEqualizeType ColorSpace { get { return (HistogramEqualizeType)_type.SelectedItem; } }
    }

    public class SwapColorsDialog : DemoFormBase
    {
        private readonly ComboBox _type;

        public SwapColorsDialog(ResourceManager resourceManager) : base("Swap Colors")
        {
            _type = AddEnum("Swap", typeof(SwapColorsCommandType));
        }

        public SwapColorsCommandType Type { get { return (SwapColorsCommandType)_type.SelectedItem; } }
    }

    public class AddNoiseDialog : DemoFormBase
    {
        private readonly NumericUpDown _range;
        private readonly ComboBox _channel;

        public AddNoiseDialog(ResourceManager resourceManager) : base("Add Noise")
        {
            _range = AddNumber("Range", 0, 1000, 500);
            _channel = AddEnum("Channel", typeof(RasterColorChannel));
        }

        public int Range { get { return (int)_range.Value; } }
        public RasterColorChannel Channel { get { return (RasterColorChannel)_channel.SelectedItem; } }
    }

    /// <summary>Builds a 256-entry intensity curve from a gamma value, optionally inverted.</summary>
    public class RemapIntensityDialog : DemoFormBase
    {
        private readonly ComboBox _flags;
        private readonly NumericUpDown _gamma;
        private readonly CheckBox _invert;

        public RemapIntensityDialog(ResourceManager resourceManager) : base("Remap Intensity")
        {
            _flags = AddEnum("Channel", typeof(RemapIntensityCommandFlags));
            _gamma = AddNumber("Gamma (1/100)", 1, 500, 100);
            _invert = AddCheck("Invert", false);
        }

        public RemapIntensityCommandFlags Flags { get { return (RemapIntensityCommandFlags)_flags.SelectedItem; } }

        public int[] LookupTable
        {
            get
            {
                int[] table = new int[256];
                double exponent = 100.0 / (double)_gamma.Value;
                for (int i = 0; i < 256; i++)
                {
                    int v = (int)Math.Round(255 * Math.Pow(i / 255.0, exponent));
                    table[i] = _invert.Checked ? 255 - v : v;
                }
                return table;
            }
        }
    }

    public class PanImageEvent : EventArgs
    {
        public PanImageEvent(Point offset) { Offset = offset; }
        public Point Offset { get; private set; }
    }

    /// <summary>Shows an image, fitted or at 1:1; dragging with the left button pans it and raises PanImage.</summary>
    public class ImagePreviewCtrl : Control
    {
        private RasterImage _image;
        private bool _fitView;
        private Point _offset, _dragStart, _dragOffset;

        public event EventHandler<PanImageEvent> PanImage;

        public ImagePreviewCtrl(RasterImage image, Point location, Size size)
        {
            _image = image;
            Location = location;
            Size = size;
            DoubleBuffered = true;
            BackColor = SystemColors.ControlDark;
        }

        public RasterImage Image
        {
            get { return _image; }
            set { _image = value; Invalidate(); }
        }

        public bool FitView
        {
            set { _fitView = value; OffsetImage(Point.Empty); }
        }

        public Point Offset { get { return _offset; } }

        public void OffsetImage(Point offset)
        {
            if (_image != null && !_fitView)
                offset = new Point(Math.Max(0, Math.Min(offset.X, _image.Width - Width)), Math.Max(0, Math.Min(offset.Y, _image.Height - Height)));
            else
                offset = Point.Empty;
            _offset = offset;
            Invalidate();
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            _dragStart = e.Location;
            _dragOffset = _offset;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (e.Button != MouseButtons.Left || _fitView) return;
            OffsetImage(new Point(_dragOffset.X + _dragStart.X - e.X, _dragOffset.Y + _dragStart.Y - e.Y));
            if (PanImage != null) PanImage(this, new PanImageEvent(_offset));
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (_image == null) return;
            Rectangle dest = new Rectangle(-_offset.X, -_offset.Y, _image.Width, _image.Height);
            if (_fitView)
            {
                double scale = Math.Min((double)Width / _image.Width, (double)Height / _image.Height);
                int w = (int)(_image.Width * scale), h = (int)(_image.Height * scale);
                dest = new Rectangle((Width - w) / 2, (Height - h) / 2, w, h);
            }
            _image.Paint(e.Graphics, dest, RasterPaintProperties.Default);
        }
    }
}
