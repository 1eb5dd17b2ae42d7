using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Studio.View.Library
{
    /// <summary>
    /// A panel whose corners are rounded with the given radius.
    /// </summary>
    public class RoundedPanel : System.Windows.Forms.Panel
    {
        private int mRadius;

        [DefaultValue(0)]
        public int Radius
        {
            get { return mRadius; }
            set
            {
                mRadius = value;
                UpdateRegion();
            }
        }

        protected override void OnSizeChanged(System.EventArgs e)
        {
            base.OnSizeChanged(e);
            UpdateRegion();
        }

        private void UpdateRegion()
        {
            if (mRadius <= 0 || Width <= 0 || Height <= 0)
            {
                Region = null;
                return;
            }

            int diameter = mRadius * 2;
            using (GraphicsPath path = new GraphicsPath())
            {
                path.AddArc(0, 0, diameter, diameter, 180, 90);
                path.AddArc(Width - diameter, 0, diameter, diameter, 270, 90);
                path.AddArc(Width - diameter, Height - diameter, diameter, diameter, 0, 90);
                path.AddArc(0, Height - diameter, diameter, diameter, 90, 90);
                path.CloseFigure();
                Region = new Region(path);
            }
        }
    }
}
