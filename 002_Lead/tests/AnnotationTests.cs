/*
 * Tests the annotation tools on a 600 by 400, 24-bit image at 100 dpi, so one pixel is 254 µm and
 * 100 px is one inch. Input is simulated by calling Control's protected mouse handlers on the
 * viewer through reflection. Points are given in image coordinates and mapped through the viewer's
 * transform, so they still hit the same spot after a zoom. Each drawing helper picks a tool and
 * then returns to "Select", so later Select and Mouse calls edit objects instead of drawing new
 * ones. Results are read from the measurement list only after a forced paint.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Lead.Objects;
using LeadExample;
using Leadtools;
using Leadtools.Annotations;
using Leadtools.WinForms;
using Xunit;

namespace Lead.Tests
{
    /// <summary>
    /// Annotation tools, units and calibration, the measurement list, styles and editing
    /// commands through LeadManager, drawing with mouse input on the viewer of a 100 dpi image
    /// in the example window.
    /// </summary>
    public class AnnotationTests : ExampleWindowTests
    {
        /// <summary>
        /// Captured once in the constructor from the control the new form makes active; every
        /// helper sends its events here.
        /// </summary>
        readonly RasterImageViewer _viewer;

        public AnnotationTests()
        {
            RasterImage image = new RasterImage(RasterMemoryFlags.Conventional, 600, 400, 24, RasterByteOrder.Bgr, RasterViewPerspective.TopLeft, null, IntPtr.Zero, 0);
            // Every expected value below rests on this resolution: for example a 100 px ruler
            // reads 25400.00 µm, 1.00 in or 25.40 mm.
            image.XResolution = image.YResolution = 100;
            _manager.NewAnnotationForm(image, null, Color.White);
            _manager.SizeMode("Normal");
            _viewer = _manager.ActiveAnnotationsControl.Viewer;
        }

        /// <summary>
        /// Read through the active control on each use rather than kept in a field.
        /// </summary>
        AnnAutomation Automation { get { return _manager.ActiveAnnotationsControl.Automation; } }

        void Mouse(string name, float x, float y)
        {
            // The image point is mapped by the viewer transform into control coordinates and
            // rounded to whole pixels, as a real mouse event would carry.
            PointF[] p = { new PointF(x, y) };
            using (Matrix m = _viewer.Transform) m.TransformPoints(p);
            MouseEventArgs e = new MouseEventArgs(MouseButtons.Left, 1, (int)Math.Round(p[0].X), (int)Math.Round(p[0].Y), 0);
            // Always a single left-button press with no wheel delta, so the cancel path for other
            // buttons in the draw designers is never taken here.
            typeof(Control).GetMethod("On" + name, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(_viewer, new object[] { e });
        }

        /// <summary>Clicks each image point in turn with the tool; a double-click ends a polyline.</summary>
        void Click(string tool, bool doubleClick, params float[] xy)
        {
            // The values in xy are read as x,y pairs in image pixels.
            _manager.CurrentObject(tool);
            for (int i = 0; i < xy.Length; i += 2)
            {
                // The move comes before the press so the designer sees the pointer at the point
                // first, as TwoLineDrawDesigner drags its unfixed point on MouseMove before the
                // click fixes it.
                Mouse("MouseMove", xy[i], xy[i + 1]);
                Mouse("MouseDown", xy[i], xy[i + 1]);
                Mouse("MouseUp", xy[i], xy[i + 1]);
            }
            if (doubleClick)
                typeof(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(_viewer, new object[] { EventArgs.Empty });
            _manager.CurrentObject("Select");
        }

        /// <summary>
        /// One press, one move and one release, so the object spans exactly the two points:
        /// Drag("Ruler", 100, 100, 200, 100) gives a 100 px ruler.
        /// </summary>
        void Drag(string tool, float x1, float y1, float x2, float y2)
        {
            _manager.CurrentObject(tool);
            Mouse("MouseDown", x1, y1);
            Mouse("MouseMove", x2, y2);
            Mouse("MouseUp", x2, y2);
            _manager.CurrentObject("Select");
        }

        void Select(float x, float y)
        {
            // With the Select tool a press and release at one point picks the object under it.
            Mouse("MouseDown", x, y);
            Mouse("MouseUp", x, y);
        }

        /// <summary>The list after a paint: the custom objects place their rulers when drawn.</summary>
        string[] Rows()
        {
            _viewer.Refresh();
            // Rows keep the container's object order; "µm " becomes "µm" after Trim.
            return _manager.getMeasurementData().Select(d => d.Value + " " + d.Unit.Trim()).ToArray();
        }

        [Fact]
        public void Tools_DrawTheCustomMeasurementsFromTheirClicks()
        {
            _manager.SetUnit("Millimeter (mm)");          // nothing selected: the unit stays
            Assert.Equal(AnnUnit.Micrometer, _manager.Unit);
            // Setting the property directly changes the unit even with no selection.
            _manager.Unit = AnnUnit.Millimeter;
            Click("P3Circle", false, 100, 150, 150, 200, 100, 250);            // centre (100,200), r 50 px
            Click("TwoP3Circle", false, 350, 250, 400, 300, 350, 350, 250, 280, 300, 330, 350, 280);
            Click("PointLine", false, 500, 50, 500, 150, 550, 100);            // 50 px from the line
            Click("TwoLine", false, 100, 300, 200, 300, 100, 300, 170, 230);   // 45 degrees
            Drag("Ellipse", 350, 150, 450, 250);                               // a circle of r 50 px
            // P3Circle gives the diameter, 100 px = 25.40 mm; PointLine gives 50 px = 12.70 mm;
            // the angle's lines run right and up-right at 45 degrees; the ellipse area is pi ×
            // 12.7² = 506.71 mm².
            Assert.Equal(new[] { "25.40 mm", "13.68 mm", "12.70 mm", "45.00 Degree (º)", "506.71 mm²" }, Rows());
            // Index 3 because objects are stored in creation order and the angle was the fourth.
            Assert.IsType<TwoLineObject>(Automation.Container.Objects[3]);

            // a handle drags the circle's second point: through (100,150) (170,200) (100,250)
            Select(150, 200);
            Assert.IsType<P3CircleEditDesigner>(Automation.CurrentDesigner);
            // Dragging (150,200) to (170,200): the centre moves to x = 117.14 on y = 200, r =
            // 52.86 px, diameter 105.71 px × 0.254 = 26.85 mm.
            Mouse("MouseDown", 150, 200);
            Mouse("MouseMove", 170, 200);
            Mouse("MouseUp", 170, 200);
            Assert.Equal("26.85 mm", Rows()[0]);
        }

        [Fact]
        public void Tools_PointsOnOneRowOrPastTheSegmentsEnd_GiveNoCircleAndARulerToTheEnd()
        {
            _manager.Unit = AnnUnit.Millimeter;
            // Three points on one row fix no circle, so the diameter is reported as zero.
            Click("P3Circle", false, 100, 200, 200, 200, 200, 200);           // one row, the last two the same
            Click("TwoP3Circle", false, 350, 250, 400, 300, 350, 350, 250, 280, 300, 280, 300, 280);
            Click("PointLine", false, 500, 50, 500, 150, 550, 250);            // below a vertical line's end
            // The foot of the perpendicular falls past the segment, so the distance is to the end
            // point: sqrt(50² + 100²) = 111.80 px = 28.40 mm.
            Assert.Equal(new[] { "0.00 mm", "0.00 mm", "28.40 mm" }, Rows());  // (550,250) to (500,150)
        }

        [Fact]
        public void TextEdit_AtZoom_TheBoxCoversTheScaledText()
        {
            Drag("Text", 50, 20, 200, 60);
            // The 150 by 40 text box doubles to 300 by 80 at 200 percent, which the editor box
            // must match.
            _manager.Zoom = 200;
            Select(100, 40);
            Mouse("MouseDown", 100, 40);
            // The double-click comes between press and release, the order in which a real
            // double-click reaches the viewer.
            typeof(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(_viewer, new object[] { EventArgs.Empty });
            Mouse("MouseUp", 100, 40);
            TextBox box = _viewer.Controls.OfType<TextBox>().Single();
            Assert.Equal(new Size(300, 80), box.Size);
            Assert.Equal("Text", box.Text);
        }

        [Fact]
        public void Units_DecimalsAndCalibrationRescaleTheMeasurements()
        {
            Drag("Ruler", 100, 100, 200, 100);                 // 100 px at 100 dpi
            Drag("Ellipse", 300, 100, 400, 200);
            // A 100 px ellipse has r = 12700 µm, so its area is about pi × 12700² µm².
            Assert.Equal(new[] { "25400.00 µm", "506707500.00 µm²" }, Rows());

            // The ruler must be selected for SetUnit to take effect.
            Select(150, 100);
            _manager.SetUnit("Inch (in)");
            Assert.Equal("Inch (in)", _manager.GetUnit());
            Assert.Equal("1.00 in", Rows()[0]);
            // The private decimal count is set through reflection, then the unit is reassigned so
            // the list is rebuilt with three decimals.
            typeof(MainWindow).GetField("_decimals", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(_window, 3);
            _manager.Unit = _manager.Unit;                    // the example's Decimals command
            Assert.Equal("1.000 in", Rows()[0]);

            double lengthPix;
            int factorPix;
            Assert.True(_manager.getCalibrationRulerPixLength(out lengthPix, out factorPix));
            // The selected ruler acts as calibration ruler, 100 px long.
            Assert.Equal(100, lengthPix, 3);
            // At 200 dpi the same 100 px read as half an inch.
            Assert.Equal(100, _manager.setDpi(200));          // the ruler is 1/2 inch now
            Assert.Equal("0.500 in", Rows()[0]);
            Assert.StartsWith("12667", Rows()[1]);            // pi * (0.25 in = 6350 µm)²

            // 200 px at 200 dpi is one inch.
            Drag("Ruler", 0, 300, 200, 300);                  // new rulers measure in the unit chosen
            Assert.Equal("1.000 in", Rows()[2]);

            // a custom measurement stays on the image and reads the new DPI
            Click("P3Circle", false, 400, 100, 450, 150, 400, 200);   // diameter 100 px
            Assert.Equal("0.500 in", Rows()[3]);
            _manager.setDpi(100);
            // Back at 100 dpi the 100 px diameter reads one inch again.
            Assert.Equal("1.000 in", Rows()[3]);
        }

        [Fact]
        public void MeasurementList_PolygonsGiveAreaAndPerimeter_AnglesTheirUnit()
        {
            // A 50 px side at 100 dpi is 12700 µm: area 161290000 µm², perimeter 50800 µm.
            Click("Polygon", true, 250, 150, 300, 150, 300, 200, 250, 200);   // 1/2 inch square
            Click("Polyline", true, 20, 20, 80, 20, 80, 60);
            Click("Protractor", false, 420, 350, 380, 380, 450, 390);
            // an open polyline is listed by its closed outline, but shows no label
            Assert.Equal(new[] { "161290000.00 µm²", "50800.00 µm", "77419204.52 µm²", "43716.20 µm", "45.00 Degree (º)" }, Rows());
            AnnObject polygon = Automation.Container.Objects[0], polyline = Automation.Container.Objects[1];
            // The polygon's label carries both values and is shown; the polyline and protractor
            // keep empty names.
            Assert.StartsWith("a: 161290000.00 µm² p: 50800.00 µm", polygon.Name);
            Assert.True(polygon.NameVisible);
            Assert.Equal("", polyline.Name);
            Assert.Equal("", Automation.Container.Objects[2].Name);
        }

        [Fact]
        public void FlipAnn_ReflectsTheAnglesPoints_ItsValueStaysAndItsLabelIsNotMirrored()
        {
            Click("TwoLine", false, 100, 300, 200, 300, 100, 300, 170, 230);   // 45 degrees, x 100..200
            Select(150, 300);
            // Mirroring within the angle's own bounds, x 100..200, maps x to 300 − x: 100 becomes
            // 200 and 170 becomes 130.
            _manager.FlipAnn(_window.localizedString1("MainForm_btnFlipAnnHorizontal"));
            TwoLineObject angle = (TwoLineObject)Automation.Container.Objects[0];
            AnnUnitConverter converter = Automation.Container.UnitConverter;
            Assert.Equal(200, angle.FirstLineFirstPoint.ConvertTo(converter, AnnUnit.Pixel).X, 2);
            Assert.Equal(130, angle.SecondLineSecondPoint.ConvertTo(converter, AnnUnit.Pixel).X, 2);
            // The flip moves the stored points instead of keeping a transform, which is why the
            // label is not mirrored.
            Assert.True(angle.Transform.IsIdentity);
            Assert.Equal(new[] { "45.00 Degree (º)" }, Rows());
        }

        [Fact]
        public void SaveAndReopen_KeepsTheAngleAndEllipseUnitAndPrecision()
        {
            typeof(MainWindow).GetField("_decimals", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(_window, 3);
            _manager.Unit = AnnUnit.Millimeter;
            Click("TwoLine", false, 100, 300, 250, 300, 100, 300, 200, 230);
            Drag("Ellipse", 300, 100, 400, 200);
            Assert.Equal(new[] { "34.992 Degree (º)", "506.708 mm²" }, Rows());

            // A fresh directory per run, removed in finally even when an assert fails.
            string dir = Path.Combine(Path.GetTempPath(), "leadfix-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            try
            {
                Assert.True(_manager.SaveAsEx(Path.Combine(dir, "a.png"), RasterImageFormat.Png, 0, false, true, false));
                _manager.FileOpenRecentDocument(Path.Combine(dir, "a.png"));
                // After reopening, the unit, the three decimals and both values read the same.
                Assert.Equal(new[] { "34.992 Degree (º)", "506.708 mm²" }, Rows());
            }
            finally { Directory.Delete(dir, true); }
        }

        [Fact]
        public void Styles_ApplyToTheSelectedObjectAndTheNewOnes()
        {
            Drag("Text", 50, 20, 200, 60);
            Drag("Text", 300, 20, 450, 60);
            AnnObject a = Automation.Container.Objects[0], b = Automation.Container.Objects[1];
            Select(100, 40);
            // Font size and bold go to the selected first text only.
            _manager.FontSize = "24";
            _manager.FontBold = !_manager.FontBold;
            Select(350, 40);
            _manager.FontStrikeout = !_manager.FontStrikeout;
            // Set while the second text is selected, so the first keeps its red pen.
            _manager.LineColor = Color.Blue;
            _manager.LineWeight = 4;
            _manager.LineDash = DashStyle.Dash;
            Assert.Equal(24, a.Font.Size.Value);
            Assert.Equal(FontStyle.Bold, a.Font.Style);
            Assert.Equal(FontStyle.Strikeout, b.Font.Style);
            Assert.Equal(Color.Red, a.Pen.Color);
            Assert.Equal(Color.Blue, b.Pen.Color);

            Drag("Rectangle", 100, 200, 200, 300);
            AnnObject rect = Automation.Container.Objects[2];
            // The last pen settings also become the defaults for objects drawn afterwards.
            Assert.Equal(Color.Blue, rect.Pen.Color);
            Assert.Equal(4, rect.Pen.Width.Value);
            Assert.Equal(DashStyle.Dash, rect.Pen.DashStyle);
            Select(100, 250);
            _manager.FillColor = Color.Lime;
            Assert.Equal(Color.Lime, ((AnnSolidBrush)rect.Brush).Color);
        }

        [Fact]
        public void Editing_UndoRedoClipboardArrangeGroupLock_AndTheirCommandState()
        {
            Drag("Rectangle", 50, 50, 150, 150);
            Drag("Line", 60, 200, 250, 200);
            var objects = Automation.Container.Objects;
            // CheckEnabled gives false for Undo and null for Delete at this point, and the asserts
            // tell the two apart.
            Assert.True(_manager.CheckEnabled("Undo") == false);
            Assert.Null(_manager.CheckEnabled("Delete"));

            // Pressing on the rectangle's top edge selects it and drags it 20 px down, so its top
            // goes from 50 to 70.
            Mouse("MouseDown", 100, 50);                       // select the rectangle, then move it
            Mouse("MouseMove", 120, 70);
            Mouse("MouseUp", 120, 70);
            Assert.Equal(70, objects[0].BoundingRectangle.Top, 1);
            _manager.Undo();
            Assert.Equal(50, objects[0].BoundingRectangle.Top, 1);
            _manager.Redo();
            Assert.Equal(70, objects[0].BoundingRectangle.Top, 1);

            Select(200, 200);                                  // the line: copy, paste, delete, undo
            Assert.True(_manager.CheckEnabled("SendToBack") == false);
            // The line moves to index 0.
            _manager.Align("SendToBack");
            Assert.IsType<AnnLineObject>(objects[0]);
            _manager.Copy();
            _manager.Paste();
            // Paste adds a third object, which Delete removes and Undo restores.
            Assert.Equal(3, objects.Count);
            _manager.Delete();
            Assert.Equal(2, objects.Count);
            _manager.Undo();
            Assert.Equal(3, objects.Count);

            _manager.SelectAll();
            Assert.True(_manager.CheckEnabled("Group") == false);
            _manager.Group("Group");
            Assert.IsType<AnnGroupObject>(Automation.CurrentEditObject);
            Assert.Null(_manager.CheckEnabled("Group"));
            _manager.Lock("Lock");
            Assert.Null(_manager.CheckEnabled("Lock"));
            RectangleF before = objects[0].BoundingRectangle.ToRectangleF();
            // Pressing on the group and dragging 60 px down leaves its bounds unchanged while it
            // is locked.
            Mouse("MouseDown", 60, 200);                       // a locked group does not move
            Mouse("MouseMove", 60, 260);
            Mouse("MouseUp", 60, 260);
            Assert.Equal(before, objects[0].BoundingRectangle.ToRectangleF());
            _manager.Lock("Unlock");
            _manager.Group("Ungroup");
            // Ungrouping gives back the three separate objects.
            Assert.Equal(3, objects.Count);
            _manager.SelectNone();
            Assert.Null(_manager.CheckEnabled("Properties"));
        }
    }
}
