using System.Drawing;
using System.Windows.Forms;

namespace Melrovex.TLV.Helpers
{
    public static class TextHelper
    {
        public static StringAlignment TranslateAligment(HorizontalAlignment alignment)
        {
            if (alignment == HorizontalAlignment.Left)
            {
                return StringAlignment.Near;
            }
            else if (alignment == HorizontalAlignment.Right)
            {
                return StringAlignment.Far;
            }

            return StringAlignment.Center;
        }
    }
}
