/*
 * Free text box node, drawn with the common foreground pen, background fill and default font at
 * the default text size. ShowProperties opens a string dialog on the current text. On OK it
 * replaces the text and resizes the node to fit while keeping its height; on cancel nothing
 * changes.
 */
using MindFusion.Diagramming;
using System;
using System.Drawing;
using System.Windows.Forms;
using Studio.View.Module.Document.Dialogs;

namespace PSLLib.Symbols
{
    public class CPSLTextComponent : ShapeNode
    {
        protected IOSYMBOL m_type;

        //! ctor.
        public CPSLTextComponent(Diagram diag)
            : base(diag)
        {
            Pen = new MindFusion.Drawing.Pen(Common.ForegroundColor);
            Brush = new MindFusion.Drawing.SolidBrush(Common.BackgroundColor);
            Font = Common.DefaultTextFont;

            // Keeps the current location and resets the size to the default text dimensions.
            Bounds = new RectangleF(Bounds.Location, new SizeF(Common.DefaultTextWidth, Common.DefaultTextHeight));
            m_type = IOSYMBOL.IOSYMBOLID_TEXTBOX;
            Tag = this;
        }
        //! Create.
        public bool Create()
        {
            return true;
        }
        //! Set text.
        public void SetText(String text)
        {
            Text = text;
        }
        //! Show properties.
        public void ShowProperties()
        {
            using (DialogString dlg = new DialogString(string.Empty, Text, 256))
            {
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    SetText(dlg.NewString);
                    this.ResizeToFitText(FitSize.KeepHeight);
                }
            }
        }
    }
}
