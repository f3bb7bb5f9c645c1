/*
 * Builds the Annotations menu's arrange, unit, decimals, DPI, calibration, measurement and style
 * items on top of the shared Item, Command and Sub helpers, and passes each choice to _manager.
 * Unit and decimals choices only change state (the manager's unit, the _decimals field that
 * getDecimals returns), and the unit menu reads the current unit back each time it opens.
 * Calibrate turns a ruler's pixel length and a length typed in the current unit into a DPI. Ask
 * and AskColor are the small modal prompts the items share; each reports whether OK was pressed.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using Lead;
using Leadtools.Annotations;

namespace LeadExample
{
    /// <summary>
    /// The Annotations menu's arrange, measurement and style commands.
    /// </summary>
    public partial class MainWindow
    {
        /// <summary>
        /// Each text is shown in the menu and also passed to SetUnit, and the check mark compares
        /// it with GetUnit's result, so these labels must match the manager's unit names exactly.
        /// </summary>
        static readonly string[] Units = { "Micrometer (µm)", "Millimeter (mm)", "Centimeter (cm)", "Inch (in)", "Degree (º)", "Radian (rad)" };
        /// <summary>
        /// Each name is both the item text and the argument given to _manager.Align, and also the
        /// item's state name.
        /// </summary>
        static readonly string[] Aligns = { "BringToFront", "SendToBack", "BringToFirst", "SendToLast" };

        /// <summary>
        /// Number of decimals returned by getDecimals; starts at 2 and the Decimals submenu sets it
        /// to 0 through 4.
        /// </summary>
        int _decimals = 2;

        void AddAnnotationMenus(ToolStripMenuItem ann)
        {
            ToolStripMenuItem arrange = Sub(ann, "Arrange");
            foreach (string name in Aligns)
                Command(arrange, name, name, _manager.Align);
            Command(arrange, "Group", "Group", _manager.Group);
            // Command passes the item text, so Group receives "Ungroup" here and Lock receives
            // "Unlock" below.
            Command(arrange, "Ungroup", "Ungroup", _manager.Group);
            Command(arrange, "Lock", "Lock", _manager.Lock);
            Command(arrange, "Unlock", "Unlock", _manager.Lock);
            Item(arrange, "Flip Horizontal", "FlipAnn", delegate { _manager.FlipAnn(localizedString1("MainForm_btnFlipAnnHorizontal")); });
            Item(arrange, "Flip Vertical", "FlipAnn", delegate { _manager.FlipAnn("Flip Vertical"); });

            // SetUnit applies to the selected measurement and to the ones drawn after it
            ToolStripMenuItem unit = Sub(ann, "Unit");
            foreach (string name in Units)
                Command(unit, name, "Unit", _manager.SetUnit);
            // Re-checks the items every time the submenu opens, so the mark follows unit changes
            // made anywhere else.
            unit.DropDownOpening += delegate { foreach (ToolStripMenuItem item in unit.DropDownItems) item.Checked = item.Text == _manager.GetUnit(); };
            ToolStripMenuItem decimals = Sub(ann, "Decimals");
            for (int i = 0; i <= 4; i++)
                Command(decimals, i.ToString(), "Decimals", delegate(string d) { _decimals = int.Parse(d); _manager.Unit = _manager.Unit; });
            // The dialog starts at the value setDpi(0) returns; the new DPI is set only when OK is
            // pressed.
            Item(ann, "DPI...", "Unit", delegate { int dpi; if (Ask("DPI", _manager.setDpi(0), out dpi)) _manager.setDpi(dpi); });
            Item(ann, "Calibrate from ruler...", "Unit", Calibrate);
            Item(ann, "Measurements...", null, ShowMeasurements);

            ToolStripMenuItem style = Sub(ann, "Style");
            foreach (string family in new[] { "Arial", "Times New Roman", "Courier New" })
                Command(style, family, "FontFamily", delegate(string f) { _manager.FontFamily = f; });
            ToolStripMenuItem size = Sub(style, "Font size");
            foreach (string s in new[] { "8", "10", "12", "14", "24", "48" })
                Command(size, s, "FontSize", delegate(string v) { _manager.FontSize = v; });
            // the manager's font style setters switch the style over
            Item(style, "Bold", "FontBold", delegate { _manager.FontBold = !_manager.FontBold; });
            Item(style, "Italic", "FontItalic", delegate { _manager.FontItalic = !_manager.FontItalic; });
            Item(style, "Underline", "FontUnderline", delegate { _manager.FontUnderline = !_manager.FontUnderline; });
            Item(style, "Strikeout", "FontStrikeout", delegate { _manager.FontStrikeout = !_manager.FontStrikeout; });
            Item(style, "Text colour...", null, delegate { Color c; if (AskColor(_manager.TextColor, out c)) _manager.TextColor = c; });
            Item(style, "Fill colour...", null, delegate { Color c; if (AskColor(_manager.FillColor, out c)) _manager.FillColor = c; });
            Item(style, "No fill", null, delegate { _manager.FillColor = Color.Transparent; });
            Item(style, "Line colour...", null, delegate { Color c; if (AskColor(_manager.LineColor, out c)) _manager.LineColor = c; });
            ToolStripMenuItem weight = Sub(style, "Line weight");
            foreach (string w in new[] { "1", "2", "4", "8" })
                Command(weight, w, null, delegate(string v) { _manager.LineWeight = float.Parse(v); });
            ToolStripMenuItem dash = Sub(style, "Dash");
            foreach (DashStyle d in new[] { DashStyle.Solid, DashStyle.Dash, DashStyle.Dot, DashStyle.DashDot })
                Command(dash, d.ToString(), null, delegate(string v) { _manager.LineDash = (DashStyle)Enum.Parse(typeof(DashStyle), v); });
            ToolStripMenuItem startCap = Sub(style, "Start cap"), endCap = Sub(style, "End cap");
            foreach (LineCap cap in new[] { LineCap.Flat, LineCap.Round, LineCap.Triangle, LineCap.ArrowAnchor })
            {
                Command(startCap, cap.ToString(), null, delegate(string v) { _manager.StartCap = (LineCap)Enum.Parse(typeof(LineCap), v); });
                Command(endCap, cap.ToString(), null, delegate(string v) { _manager.EndCap = (LineCap)Enum.Parse(typeof(LineCap), v); });
            }
        }

        /// <summary>
        /// Adds an empty submenu to menu and returns it so items can be added to it.
        /// </summary>
        static ToolStripMenuItem Sub(ToolStripMenuItem menu, string text)
        {
            ToolStripMenuItem sub = new ToolStripMenuItem(text);
            menu.DropDownItems.Add(sub);
            return sub;
        }

        /// <summary>
        /// Sets the DPI so that the selected ruler is as long as the user says, in the current unit.
        /// </summary>
        void Calibrate()
        {
            double lengthPix;
            int factorPix, known;
            // Only factor-free pixel length is used below; without a selected ruler the user is
            // told to select one and nothing changes.
            if (!_manager.getCalibrationRulerPixLength(out lengthPix, out factorPix))
                MessageBox.Show(this, "Select a ruler of known length first.", "Calibrate");
            else if (Ask("Ruler length in " + _manager.GetUnit(), 1000, out known) && known > 0)
            {
                float inches = new AnnUnitConverter().ConvertHorizontal(known, _manager.Unit, AnnUnit.Inch);
                // Example: a 500 px ruler stated as 1000 µm is 1000 / 25400 ≈ 0.03937 in, so DPI =
                // 500 / 0.03937 ≈ 12700.
                _manager.setDpi((int)Math.Round(lengthPix / inches));
            }
        }

        /// <summary>
        /// Lists one row per measurement in a modeless window that does not block the main window.
        /// </summary>
        void ShowMeasurements()
        {
            ListView list = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true };
            list.Columns.Add("Comment", 100);
            list.Columns.Add("Value", 120);
            list.Columns.Add("Unit", 80);
            foreach (LeadManager.measData data in _manager.getMeasurementData())
                list.Items.Add(new ListViewItem(new[] { data.Comment, data.Value, data.Unit }));
            Form form = new Form { Text = "Measurements", Size = new Size(340, 300) };
            form.Controls.Add(list);
            form.Show(this);
        }

        /// <summary>
        /// value must lie within the control's 0 to 1000000 range. result is the integer shown when
        /// the dialog closes and is set even on cancel, so callers check the return value first.
        /// </summary>
        bool Ask(string caption, int value, out int result)
        {
            using (Form form = new Form { Text = caption, Size = new Size(260, 110), FormBorderStyle = FormBorderStyle.FixedDialog })
            {
                NumericUpDown number = new NumericUpDown { Maximum = 1000000, Value = value, Location = new Point(10, 12), Width = 120 };
                Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(140, 10) };
                form.Controls.AddRange(new Control[] { number, ok });
                form.AcceptButton = ok;
                bool answered = form.ShowDialog(this) == DialogResult.OK;
                result = (int)number.Value;
                return answered;
            }
        }

        /// <summary>
        /// result is the dialog's colour even when it was cancelled; only the return value says
        /// whether the user chose it.
        /// </summary>
        bool AskColor(Color color, out Color result)
        {
            using (ColorDialog dlg = new ColorDialog { Color = color })
            {
                bool answered = dlg.ShowDialog(this) == DialogResult.OK;
                result = dlg.Color;
                return answered;
            }
        }
    }
}
