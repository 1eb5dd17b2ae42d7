using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Studio.View.Library
{
    /// <summary>
    /// Renders a tool/status strip as a dark title band with white text. The band leaves the given
    /// number of pixels free at the top and at the bottom of the strip.
    /// </summary>
    public class BlackToolStripRenderer : ToolStripProfessionalRenderer
    {
        private readonly int mTopMargin;
        private readonly int mBottomMargin;

        public BlackToolStripRenderer()
            : this(0, 0)
        {
        }

        public BlackToolStripRenderer(int topMargin, int bottomMargin)
        {
            mTopMargin = topMargin;
            mBottomMargin = bottomMargin;
            RoundedEdges = false;
        }

        protected override void OnRenderToolStripBackground(ToolStripRenderEventArgs e)
        {
            Rectangle area = e.AffectedBounds;
            e.Graphics.FillRectangle(SystemBrushes.Control, area);
            area = new Rectangle(area.X, area.Y + mTopMargin, area.Width, area.Height - mTopMargin - mBottomMargin);
            if (area.Width <= 0 || area.Height <= 0)
                return;
            using (LinearGradientBrush brush = new LinearGradientBrush(area, Color.FromArgb(64, 64, 64), Color.Black, LinearGradientMode.Vertical))
                e.Graphics.FillRectangle(brush, area);
        }

        protected override void OnRenderToolStripBorder(ToolStripRenderEventArgs e)
        {
        }

        protected override void OnRenderItemText(ToolStripItemTextRenderEventArgs e)
        {
            e.TextColor = e.Item.Enabled ? Color.White : Color.Gray;
            base.OnRenderItemText(e);
        }
    }
}
