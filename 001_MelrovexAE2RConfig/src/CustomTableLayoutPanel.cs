using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
using Melrovex.AE2RConfig.Toolbox;

namespace Melrovex.AE2RConfig
{
    /// <summary>
    /// Background painting is taken over by OnPaint, so the image or back color is drawn in the
    /// same double-buffered pass as the rest of the panel.
    /// </summary>
    public class CustomTableLayoutPanel : TableLayoutPanel
    {
        public CustomTableLayoutPanel()
        {
            // Enable double buffering and custom painting of the background image.
            this.SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
        }
        /// <summary>
        /// Left empty so the base background pass draws nothing; OnPaint paints the background
        /// instead.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
            // No need to call the base class method as we don't want the default background painting to occur.
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            try
            {
                if (!(this.BackgroundImage == null))
                {
                    // The image is drawn at its own size from the top-left and cut off at the
                    // client edge; BackgroundImageLayout has no effect here.
                    e.Graphics.DrawImageUnscaledAndClipped(this.BackgroundImage, this.ClientRectangle);
                }
                else
                {
                    e.Graphics.Clear(this.BackColor);
                }
            }
            finally
            {
                // In finally so Paint handlers and the base table painting still run if drawing
                // the background throws.
                base.OnPaint(e);
            }
        }
    }
}
