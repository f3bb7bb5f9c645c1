/*
 * Lets the user retype a text annotation in place in a LEADTOOLS viewer. A double-click only sets
 * a flag; the next mouse-up on a text annotation clears it and lays a borderless multiline TextBox
 * over the annotation, sized and placed with the viewer's scale factor. Leaving the box writes its
 * text back to the annotation.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Leadtools.Annotations;
using Leadtools.WinForms;

namespace Insight.Objects.Lead
{
    public class TextEditDesigner : AnnRectangleEditDesigner
    {

        /// <summary>
        /// Set by DoubleClick and cleared only by a MouseUp whose edit object is an AnnTextObject,
        /// so the box opens on the mouse-up after a double-click.
        /// </summary>
        private bool doubleClick = false;
        public override bool MouseUp(MouseEventArgs e)
        {
            AnnContainer container = Container;

            if (EditObject is AnnTextObject)
            {
                AnnTextObject annObj = EditObject as AnnTextObject;
                if (doubleClick)
                {
                    // Cleared before the box is built, so one double-click opens at most one box.
                    doubleClick = false;
                    if (EditObject is AnnTextObject)
                    {
                        RasterImageViewer view = Owner as RasterImageViewer;
                        AnnRectangle containerRect = Container.Bounds;
                        AnnTransformer transformer = new AnnTransformer(Container.UnitConverter, Container.Transform);
                        containerRect = transformer.RectangleToPhysical(containerRect);

                        TextBox txt = new TextBox();
                        txt.Text = annObj.Text;

                        // A new Font is built from the annotation font's family, size and style,
                        // and is disposed with the box in the Leave handler.
                        Font textBoxFont = new Font(annObj.Font.FamilyName, annObj.Font.Size.Value, annObj.Font.Style);
                        txt.Font = textBoxFont;
                        txt.ForeColor = annObj.TextColor;
                        txt.BorderStyle = BorderStyle.None;
                        txt.Multiline = true;
                        AnnRectangle rect = annObj.Bounds;
                        AnnTransformer annotationTransformer = new AnnTransformer(Container.UnitConverter, annObj.Transform);
                        rect = annotationTransformer.RectangleToPhysical(rect);
                        float scale = (float)view.ScaleFactor;
                        Int32 x = (Int32)rect.X;
                        Int32 y = (Int32)rect.Y;
                        Int32 w = (Int32)((AnnRectangleObject)annObj).Bounds.Width;
                        Int32 h = (Int32)((AnnRectangleObject)annObj).Bounds.Height;

                        x = (Int32)containerRect.Left;
                        y = (Int32)containerRect.Top;

                        // The box size is the annotation's logical bounds times the viewer scale;
                        // for example, 100 by 20 at scale 1.5 gives 150 by 30.
                        w = (Int32)(((AnnRectangleObject)annObj).Bounds.Width * scale);
                        h = (Int32)(((AnnRectangleObject)annObj).Bounds.Height * scale);

                        // The box opens over the text: the image's place in the viewer plus the
                        // text's place in the image, scaled.
                        x = (Int32)(containerRect.Left + rect.X * scale);
                        y = (Int32)(containerRect.Top + rect.Y * scale);
                        txt.SetBounds(x, y, w, h);
                        txt.Margin = new Padding(0);
                        // Parenting to the viewer puts the box in the viewer's client coordinates,
                        // which is where x and y were computed.
                        txt.Parent = view;
                        // Leaving the box writes its text back to the annotation and disposes the
                        // box and its font, so each edit ends with one write.
                        txt.Leave += delegate(object sender, EventArgs ea)
                        {
                            TextBox control = sender as TextBox;
                            annObj.Text = control.Text;
                            control.Dispose();
                            textBoxFont.Dispose();
                        };
                        txt.Show();

                        txt.Focus();
                    }
                }
            }

            // The base handling runs on every mouse-up, whether or not a box was opened.
            return base.MouseUp(e);
        }
        public override bool DoubleClick(EventArgs e)
        {
            // Only the flag is set here; the box is opened from MouseUp.
            doubleClick = true;

            return false;
        }
    }
}
