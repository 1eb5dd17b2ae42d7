/*
 * Prints a single line of text in one colour at its origin, sized by measuring the text with the
 * page graphics, and moves whole to the next page when it does not fit.
 */
using System.Drawing;
using Melrovex.Print.Utills;

namespace Melrovex.Print.Components
{
    public class PrintableLabel: PrintComponent
    {
        #region Properties

        private readonly object LockFont = new object();
        private string mText;
        public string Text { get { return mText; } set { mText = value; } }

        private Font mFont;

        /// <summary>
        /// Without an assigned font, the shared static Tahoma 8 font is returned; the lock keeps a
        /// read from seeing a font that a concurrent set is disposing.
        /// </summary>
        public Font Font
        {
            get
            {
                lock (LockFont)
                {
                    if (mFont == null)
                        return DefaultFont;
                    return mFont;
                }
            }
            // The label owns the assigned font: replacing it disposes the previous one, so callers
            // must not keep using a font after handing in another.
            set
            {
                lock (LockFont)
                {
                    DisposeCurrentFont();
                    mFont = value;
                }
            }
        }
        private Color mColor = Color.Black;
        public Color TextColor { get { return mColor; } set { mColor = value; } }
        #endregion Properties
        #region Methods
        private void DisposeCurrentFont()
        {
            // The shared default font is never stored in mFont, so it is never disposed here.
            if (mFont == null)
                return;
            mFont.Dispose();
            mFont = null;
        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            if (disposing)
            {
                 DisposeCurrentFont();
            }
        }
        public override Size Size
        {
            get
            {
                // Reading Size outside an active print page throws, because MeasureText requires
                // the print context.
                return MeasureText(mText, Font);
            }
        }
        #endregion Methods

        #region Constructors

        public PrintableLabel()
        {
            IsShared = false;
        }

        #endregion Constructors

        #region Methods
        protected override void OnPaint(GraphicsProxy graphicsProxy)
        {
            if(!string.IsNullOrEmpty(mText))
                graphicsProxy.Graphics.DrawString(Text, Font, new SolidBrush(TextColor), 0, 0);
        }
        #endregion Methods

        private static readonly Font DefaultFont = new Font("Tahoma", 8);
    }
}
