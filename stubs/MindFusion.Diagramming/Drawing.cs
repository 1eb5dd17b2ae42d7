// Stand-in for MindFusion.Drawing (part of the commercial MindFusion Diagramming, not served): the brush,
// pen and graphics wrappers the PSL editor calls, each handing its work to System.Drawing (GDI+).
using System.Drawing;

namespace MindFusion.Drawing
{
    public abstract class Brush
    {
        public abstract System.Drawing.Brush CreateGdiBrush();
    }

    public class SolidBrush : Brush
    {
        public SolidBrush(Color color)
        {
            Color = color;
        }

        public Color Color { get; set; }

        public override System.Drawing.Brush CreateGdiBrush()
        {
            return new System.Drawing.SolidBrush(Color);
        }
    }

    public class Pen
    {
        public Pen(Color color) : this(color, 0)
        {
        }

        public Pen(Color color, float width)
        {
            Color = color;
            Width = width;
        }

        public Color Color { get; set; }

        public float Width { get; set; }

        public System.Drawing.Pen CreateGdiPen()
        {
            return new System.Drawing.Pen(Color, Width);
        }
    }

    /// <summary>
    /// The graphics surface an item draws on: a thin wrapper around a GDI+ Graphics.
    /// </summary>
    public interface IGraphics
    {
        Graphics Graphics { get; }

        void DrawEllipse(System.Drawing.Pen pen, float x, float y, float width, float height);

        void DrawLine(System.Drawing.Pen pen, float x1, float y1, float x2, float y2);

        void DrawLines(System.Drawing.Pen pen, Point[] points);

        void DrawRectangle(System.Drawing.Pen pen, Rectangle rect);

        void DrawString(string text, Font font, System.Drawing.Brush brush, PointF point);

        void DrawString(string text, Font font, System.Drawing.Brush brush, float x, float y);

        void DrawString(string text, Font font, System.Drawing.Brush brush, RectangleF rect, StringFormat format);

        void FillEllipse(System.Drawing.Brush brush, float x, float y, float width, float height);

        void FillPolygon(System.Drawing.Brush brush, Point[] points);

        void FillRectangle(System.Drawing.Brush brush, Rectangle rect);

        SizeF MeasureString(string text, Font font);
    }

    /// <summary>
    /// IGraphics over a GDI+ Graphics: every call goes straight to it.
    /// </summary>
    public class GdiGraphics : IGraphics
    {
        public GdiGraphics(Graphics graphics)
        {
            Graphics = graphics;
        }

        public Graphics Graphics { get; }

        public void DrawEllipse(System.Drawing.Pen pen, float x, float y, float width, float height)
        {
            Graphics.DrawEllipse(pen, x, y, width, height);
        }

        public void DrawLine(System.Drawing.Pen pen, float x1, float y1, float x2, float y2)
        {
            Graphics.DrawLine(pen, x1, y1, x2, y2);
        }

        public void DrawLines(System.Drawing.Pen pen, Point[] points)
        {
            Graphics.DrawLines(pen, points);
        }

        public void DrawRectangle(System.Drawing.Pen pen, Rectangle rect)
        {
            Graphics.DrawRectangle(pen, rect);
        }

        public void DrawString(string text, Font font, System.Drawing.Brush brush, PointF point)
        {
            Graphics.DrawString(text, font, brush, point);
        }

        public void DrawString(string text, Font font, System.Drawing.Brush brush, float x, float y)
        {
            Graphics.DrawString(text, font, brush, x, y);
        }

        public void DrawString(string text, Font font, System.Drawing.Brush brush, RectangleF rect, StringFormat format)
        {
            Graphics.DrawString(text, font, brush, rect, format);
        }

        public void FillEllipse(System.Drawing.Brush brush, float x, float y, float width, float height)
        {
            Graphics.FillEllipse(brush, x, y, width, height);
        }

        public void FillPolygon(System.Drawing.Brush brush, Point[] points)
        {
            Graphics.FillPolygon(brush, points);
        }

        public void FillRectangle(System.Drawing.Brush brush, Rectangle rect)
        {
            Graphics.FillRectangle(brush, rect);
        }

        public SizeF MeasureString(string text, Font font)
        {
            return Graphics.MeasureString(text, font);
        }
    }
}
