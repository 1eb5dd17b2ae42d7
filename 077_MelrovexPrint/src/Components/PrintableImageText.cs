/*
 * Prints an optional image followed by the label text with a 3-unit gap, and centres vertically
 * whichever of the two is shorter. It inherits the label's font, colour and non-shared behaviour.
 * It measures text with TextRenderer rather than the page graphics, so Size can be read outside
 * printing.
 */
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Print.Utills;

namespace Melrovex.Print.Components
{
    public class PrintableImageText : PrintableLabel
    {
        #region Properties

        private Image mImage;
        /// <summary>
        /// True only when an image exists and is taller than the font; with no image the height
        /// counts as 0, so it is false.
        /// </summary>
        private bool TextSmaller { get { return (mImage == null ? 0 : mImage.Height) > Font.Height; } }
        public Image Image { get { return mImage; } set { mImage = value; } }
        public override Size Size
        {
            get
            {
                int sizeX;
                int sizeY;
                if (TextSmaller)
                {
                    // Example: a 20-high image with a 14-high font gives height 20 and width image
                    // + text + 3.
                    sizeX = mImage.Width + TextRenderer.MeasureText(Text, Font).Width + 3;
                    sizeY = mImage.Height;
                }
                else
                {
                    sizeX = (mImage != null ? mImage.Width : 0) + TextRenderer.MeasureText(Text, Font).Width + 3;
                    sizeY = Font.Height;
                }
                return new Size(sizeX, sizeY);
            }
        }
        #endregion Properties

        #region Constructors

        public PrintableImageText()
        {
        }

        #endregion Constructors

        #region Methods
        protected override void OnPaint(Melrovex.Print.Utills.GraphicsProxy graphicsProxy)
        {
            if (mImage != null)
            {
                int yShift = 0;
                if (!TextSmaller)
                {
                    // Centres a shorter image against the font: font 14 and image 10 give (14 -
                    // 10) / 2 = 2.
                    yShift = (Font.Height - mImage.Height) / 2;
                }
                graphicsProxy.Graphics.DrawImage(mImage, new Point(0, yShift));
            }

            using (Brush brush = new SolidBrush(TextColor))
            {
                if (TextSmaller)
                {
                    // Centres the text against the taller image: (20 - 14) / 2 = 3 for the 20-high
                    // image example.
                    int yShift = (mImage.Height - Font.Height) / 2;
                    graphicsProxy.Graphics.DrawString(Text, Font, brush, new Point(mImage.Width + 3, yShift));
                }
                else
                {
                    int yShift = 0;
                    if (mImage != null)
                        yShift = (Font.Height - mImage.Height) / 2;
                    graphicsProxy.Graphics.DrawString(Text, Font, brush, new Point(mImage == null ? 0 : mImage.Width + 3, yShift));
                }
            }
        }
        #endregion Methods
    }
}
