using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;

namespace Studio.View.Controls
{
    /// <summary>
    /// Drawing helpers of the owner-drawn controls.
    /// </summary>
    public static class GraphicsTools
    {
        /// <summary>A rectangle path whose corners are rounded with the given radius.</summary>
        public static GraphicsPath CreateRoundRectangle(Rectangle rect, int radius)
        {
            GraphicsPath path = new GraphicsPath();
            int d = radius * 2;
            if (d <= 0 || rect.Width < d || rect.Height < d)
            {
                path.AddRectangle(rect);
                return path;
            }
            path.AddArc(rect.X, rect.Y, d, d, 180, 90);
            path.AddArc(rect.Right - d, rect.Y, d, d, 270, 90);
            path.AddArc(rect.Right - d, rect.Bottom - d, d, d, 0, 90);
            path.AddArc(rect.X, rect.Bottom - d, d, d, 90, 90);
            path.CloseFigure();
            return path;
        }

        /// <summary>Draws a soft grey copy of the image one pixel right and down of (x, y).</summary>
        public static void DrawShadow(Graphics graph, Image image, int x, int y)
        {
            ColorMatrix matrix = new ColorMatrix(new float[][]
            {
                new float[] { 0, 0, 0, 0, 0 },
                new float[] { 0, 0, 0, 0, 0 },
                new float[] { 0, 0, 0, 0, 0 },
                new float[] { 0, 0, 0, 0.3f, 0 },
                new float[] { 0.2f, 0.2f, 0.2f, 0, 1 }
            });
            using (ImageAttributes attributes = new ImageAttributes())
            {
                attributes.SetColorMatrix(matrix);
                graph.DrawImage(image, new Rectangle(x + 1, y + 1, image.Width, image.Height), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes);
            }
        }
    }
}
