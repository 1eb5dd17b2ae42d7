/*
 * Prints an image unscaled at its top-left corner; Size follows the image's pixel size, and as a
 * shared component a tall image may continue on later pages.
 */
using System.Drawing;
using Melrovex.Print.Utills;

namespace Melrovex.Print.Components
{
    public class PrintableImage : PrintComponent
    {
        #region Properties

        private Image mImage;
        public Image Image { get { return mImage; } set { mImage = value; if (mImage != null) Size = new Size(mImage.Size.Width, mImage.Size.Height); } }
        #endregion Properties

        #region Constructors

        /// <summary>
        /// The image must not be null, since its width and height are read before the body runs.
        /// </summary>
        public PrintableImage(Image image)
            : base(image.Width, image.Height)
        {
            IsShared = true;
            mImage = image;
        }

        #endregion Constructors

        protected override void OnPaint(GraphicsProxy graphicsProxy)
        {
            graphicsProxy.Graphics.DrawImageUnscaled(mImage, new Point(0, 0));
        }
    }
}
