// Stand-in for the LEADTOOLS sample-program sources (Leadtools.Demos: Messager, WaitCursor, DemosGlobal,
// AnnotationsSaveFormatDialog, PaintPropertiesDialog, and the annotation demo's ZoomDialog) that 002_Lead
// compiles with: only the members it calls, as small working dialogs and helpers. DemoFormBase is the
// shared layout of every stand-in dialog (label + field rows, OK/Cancel).
using System;
using System.Drawing;
using System.IO;
using System.Resources;
using System.Windows.Forms;
using Leadtools;
using Leadtools.Annotations;

namespace Leadtools.Demos
{
    public static class Messager
    {
        private static string Caption { get { return Application.ProductName; } }

        public static void ShowError(IWin32Window owner, Exception ex)
        {
            ShowError(owner, ex.Message);
        }

        public static void ShowError(IWin32Window owner, string message)
        {
            MessageBox.Show(owner, message, Caption, MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        public static void ShowWarning(IWin32Window owner, string message)
        {
            MessageBox.Show(owner, message, Caption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        public static DialogResult ShowQuestion(IWin32Window owner, string message, MessageBoxButtons buttons)
        {
            return MessageBox.Show(owner, message, Caption, buttons, MessageBoxIcon.Question);
        }

        public static void ShowFileSaveError(IWin32Window owner, string fileName, Exception ex)
        {
            ShowError(owner, "Error saving file:" + Environment.NewLine + fileName + Environment.NewLine + ex.Message);
        }
    }

    /// <summary>Shows the wait cursor until disposed.</summary>
    public class WaitCursor : IDisposable
    {
        private readonly Cursor _old;

        public WaitCursor()
        {
            _old = Cursor.Current;
            Cursor.Current = Cursors.WaitCursor;
        }

        public void Dispose()
        {
            Cursor.Current = _old;
        }
    }

    public static class DemosGlobal
    {
        /// <summary>The user's pictures folder, or the current folder when there is none.</summary>
        public static string ImagesFolder
        {
            get
            {
                string dir = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures);
                return Directory.Exists(dir) ? dir : Directory.GetCurrentDirectory();
            }
        }
    }

    /// <summary>Dialog of labelled value rows with OK and Cancel (layout shared by the stand-in dialogs).</summary>
    public class DemoFormBase : Form
    {
        private readonly TableLayoutPanel _table = new TableLayoutPanel();
        private readonly FlowLayoutPanel _buttons = new FlowLayoutPanel();

        protected DemoFormBase(string title)
        {
            Text = title;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            _table.ColumnCount = 2;
            _table.AutoSize = true;
            _table.Padding = new Padding(8);
            _buttons.FlowDirection = FlowDirection.RightToLeft;
            _buttons.AutoSize = true;
            _buttons.Anchor = AnchorStyles.Right;
            Button cancel = AddButton("Cancel", DialogResult.Cancel);
            AcceptButton = AddButton("OK", DialogResult.OK);
            CancelButton = cancel;
            FlowLayoutPanel outer = new FlowLayoutPanel();
            outer.FlowDirection = FlowDirection.TopDown;
            outer.AutoSize = true;
            outer.Controls.Add(_table);
            outer.Controls.Add(_buttons);
            Controls.Add(outer);
        }

        protected Button AddButton(string text, DialogResult result)
        {
            Button b = new Button();
            b.Text = text;
            b.DialogResult = result;
            _buttons.Controls.Add(b);
            return b;
        }

        protected T AddRow<T>(string label, T control) where T : Control
        {
            Label l = new Label();
            l.Text = label;
            l.AutoSize = true;
            l.Anchor = AnchorStyles.Left;
            _table.Controls.Add(l);
            _table.Controls.Add(control);
            return control;
        }

        protected NumericUpDown AddNumber(string label, decimal min, decimal max, decimal value)
        {
            NumericUpDown n = new NumericUpDown();
            n.Minimum = min;
            n.Maximum = max;
            n.Value = Math.Max(min, Math.Min(max, value));
            return AddRow(label, n);
        }

        protected CheckBox AddCheck(string label, bool value)
        {
            CheckBox c = new CheckBox();
            c.Checked = value;
            return AddRow(label, c);
        }

        /// <summary>A drop-down of the given values; SelectedItem is the value itself.</summary>
        protected ComboBox AddChoice(string label, Array values, object selected)
        {
            ComboBox c = new ComboBox();
            c.DropDownStyle = ComboBoxStyle.DropDownList;
            c.Width = 200;
            foreach (object v in values)
                c.Items.Add(v);
            Select(c, selected);
            return AddRow(label, c);
        }

        protected ComboBox AddEnum(string label, Type enumType)
        {
            return AddChoice(label, Enum.GetValues(enumType), null);
        }

        protected static void Select(ComboBox c, object value)
        {
            int i = value == null ? -1 : c.Items.IndexOf(value);
            c.SelectedIndex = i >= 0 ? i : (c.Items.Count > 0 ? 0 : -1);
        }

        /// <summary>A button showing a colour; a click picks another one.</summary>
        protected Button AddColor(string label, Color value)
        {
            Button b = new Button();
            b.BackColor = value;
            b.Click += delegate
            {
                using (ColorDialog dlg = new ColorDialog())
                {
                    dlg.Color = b.BackColor;
                    if (dlg.ShowDialog(this) == DialogResult.OK) b.BackColor = dlg.Color;
                }
            };
            return AddRow(label, b);
        }

        protected static RasterColor ColorOf(Button b)
        {
            return RasterColor.FromGdiPlusColor(b.BackColor);
        }
    }

    public class AnnotationsSaveFormatDialog : DemoFormBase
    {
        private readonly ComboBox _format, _tagFormat;
        private readonly CheckBox _tiffTags;

        public AnnotationsSaveFormatDialog(ResourceManager resourceManager) : base("Annotations Save Format")
        {
            _format = AddEnum("Annotations file format", typeof(AnnCodecsFormat));
            _tiffTags = AddCheck("Save in TIFF tag", false);
            _tagFormat = AddEnum("Tag format", typeof(AnnCodecsTagFormat));
        }

        public AnnCodecsFormat SaveFormat
        {
            get { return (AnnCodecsFormat)_format.SelectedItem; }
            set { Select(_format, value); }
        }

        public bool TiffTags
        {
            get { return _tiffTags.Checked; }
            set { _tiffTags.Checked = value; }
        }

        public AnnCodecsTagFormat TagFormat
        {
            get { return (AnnCodecsTagFormat)_tagFormat.SelectedItem; }
            set { Select(_tagFormat, value); }
        }
    }

    /// <summary>Paint settings; Apply (and OK) raise the Apply event with the current values.</summary>
    public class PaintPropertiesDialog : DemoFormBase
    {
        private readonly ComboBox _engine;
        private RasterPaintProperties _properties;

        public event EventHandler Apply;

        public PaintPropertiesDialog(ResourceManager resourceManager) : base("Paint Properties")
        {
            _engine = AddEnum("Paint engine", typeof(RasterPaintEngine));
            AddButton("Apply", DialogResult.None).Click += delegate { OnApply(); };
        }

        public RasterPaintProperties PaintProperties
        {
            get { _properties.PaintEngine = (RasterPaintEngine)_engine.SelectedItem; return _properties; }
            set { _properties = value; Select(_engine, value.PaintEngine); }
        }

        private void OnApply()
        {
            if (Apply != null) Apply(this, EventArgs.Empty);
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            if (DialogResult == DialogResult.OK) OnApply();
            base.OnFormClosing(e);
        }
    }
}

namespace Leadtools.Demos.Annotations
{
    // Placeholder: 002_Lead imports this namespace but uses nothing from it.
    internal static class NamespacePlaceholder { }
}

namespace Leadtools.Demos.Image
{
    // Placeholder: 002_Lead imports this namespace but uses nothing from it.
    internal static class NamespacePlaceholder { }
}

namespace Lead.AutomationDemo
{
    /// <summary>Asks for a zoom percentage within MinimumValue..MaximumValue.</summary>
    public class ZoomDialog : Leadtools.Demos.DemoFormBase
    {
        private readonly NumericUpDown _value;

        public ZoomDialog(ResourceManager resourceManager) : base("Zoom")
        {
            _value = AddNumber("Zoom (%)", 1, 100000, 100);
        }

        public int MinimumValue { get; set; } = 1;
        public int MaximumValue { get; set; } = 100000;
        public int Value { get; set; } = 100;

        protected override void OnLoad(EventArgs e)
        {
            _value.Minimum = MinimumValue;
            _value.Maximum = Math.Max(MinimumValue, MaximumValue);
            _value.Value = Math.Max(_value.Minimum, Math.Min(_value.Maximum, Value));
            base.OnLoad(e);
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            Value = (int)_value.Value;
            base.OnFormClosing(e);
        }
    }
}
