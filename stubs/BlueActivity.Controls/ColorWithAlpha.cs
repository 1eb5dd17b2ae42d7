// Stand-in for BlueActivity.Controls.ColorWithAlpha (outside code, not served): one colour of an
// AlphaGradientPanel's gradient, with its own alpha. Only the members the callers set.
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace BlueActivity.Controls
{
    public class ColorWithAlpha : Component
    {
        private int m_Alpha = 255;
        private Color m_Color = Color.White;

        public int Alpha
        {
            get { return m_Alpha; }
            set { m_Alpha = value; Invalidate(); }
        }

        public Color Color
        {
            get { return m_Color; }
            set { m_Color = value; Invalidate(); }
        }

        public Control Parent { get; set; }

        internal Color ToColor()
        {
            return Color.FromArgb(m_Alpha, m_Color);
        }

        private void Invalidate()
        {
            if (Parent != null)
            {
                Parent.Invalidate();
            }
        }
    }
}
