using System.Drawing;

namespace Studio.View.Controls
{
    /// <summary>
    /// A colour with its own transparency: the alpha (0-255) applied to the base colour.
    /// </summary>
    public class ColorTransparent
    {
        public ColorTransparent(int alpha, Color color)
        {
            Alpha = alpha;
            Color = color;
        }

        public int Alpha { get; private set; }

        public Color Color { get; private set; }

        public Color ToColor()
        {
            return Color.FromArgb(Alpha, Color);
        }
    }
}
