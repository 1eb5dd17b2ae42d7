using System.Drawing;
using System.Drawing.Drawing2D;

namespace Studio.View.Controls
{
    /// <summary>
    /// A two-colour gradient that gives a brush for an area.
    /// </summary>
    public class ColorGradient
    {
        private readonly ColorTransparent mBegin;
        private readonly ColorTransparent mEnd;

        public ColorGradient(ColorTransparent begin, ColorTransparent end)
        {
            mBegin = begin;
            mEnd = end;
        }

        public LinearGradientBrush GetBrush(Rectangle area, LinearGradientMode mode)
        {
            return new LinearGradientBrush(area, mBegin.ToColor(), mEnd.ToColor(), mode);
        }
    }
}
