/*
 * Immutable width and height of one page band, handed to the header, body and footer printers as
 * the space they may fill.
 */
namespace Melrovex.Print.Document
{
    public class SectionDescription
    {
        private int mHeight;
        /// <summary>
        /// Высота
        /// </summary>
        public int Height { get {return mHeight;} private set {mHeight = value;} }
        
        private int mWidth;
        /// <summary>
        /// Ширина
        /// </summary>
        public int Width { get {return mWidth;} private set {mWidth = value;} }
        
        public SectionDescription(int width, int height)
        {
            Width = width;
            Height = height;
        }
    }
}
