/*
 * A flow layout panel that paints normally when enabled; when disabled, it covers its area with a
 * translucent veil in the system control colour and centres, in dark gray, the localized string
 * stored under the OperationInProgress key.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Studio.View.Module.Security.Dialogs
{
    public class GlassFlowLayoutPanel : FlowLayoutPanel
    {
        public GlassFlowLayoutPanel()
        {
            // With user painting, all painting in WM_PAINT and double buffering, the veil and the
            // text are drawn in one buffered pass.
            this.SetStyle(
                ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer,
                true);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);

            // The panel's Enabled state alone decides whether the veil and message are drawn.
            if (!Enabled)
            {
                // Alpha 160 of 255 leaves the child controls faintly visible beneath the veil.
                using (Brush brush = new SolidBrush(Color.FromArgb(160, Color.FromKnownColor(KnownColor.Control))))
                {
                    e.Graphics.FillRectangle(brush, e.ClipRectangle);
                }
                var measureString = Melrovex.Globalization.LanguageResources.GetString("OperationInProgress");
                var messageSize = e.Graphics.MeasureString(measureString, Font);
                // The text is centred on the clip rectangle, so a 200-pixel-wide clip with
                // 80-pixel text puts it at x = 60.
                PointF point = new PointF(e.ClipRectangle.Size.Width/2 - messageSize.Width/2,
                    e.ClipRectangle.Size.Height/2 - messageSize.Height/2);
                using (Brush brush = new SolidBrush(Color.DarkGray))
                {
                    e.Graphics.DrawString(measureString, Font, brush, point);
                }
            }
        }
    }
}
