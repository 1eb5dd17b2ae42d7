// Stand-in for the WinForms panel BlueActivity.Controls.AlphaGradientPanel (outside code, not served):
// a panel that paints its colour list as a linear gradient inside an optionally rounded border, with an
// optional semi-transparent image. Only the members the callers set.
using System;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace BlueActivity.Controls
{
    [Flags]
    public enum Corner
    {
        None = 0,
        TopLeft = 1,
        TopRight = 2,
        BottomLeft = 4,
        BottomRight = 8,
        Left = TopLeft | BottomLeft,
        Right = TopRight | BottomRight,
        Top = TopLeft | TopRight,
        Bottom = BottomLeft | BottomRight,
        All = Left | Right
    }

    public enum ImagePosition
    {
        TopLeft, Top, TopRight, Left, Middle, Right, BottomLeft, Bottom, BottomRight
    }

    public class AlphaGradientPanel : Panel
    {
        private readonly Collection<ColorWithAlpha> m_Colors = new Collection<ColorWithAlpha>();

        public AlphaGradientPanel()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor, true);
        }

        public Collection<ColorWithAlpha> Colors { get { return m_Colors; } }
        public bool Border { get; set; }
        public Color BorderColor { get; set; }
        public Padding ContentPadding { get; set; }
        public int CornerRadius { get; set; }
        public Corner Corners { get; set; }
        public bool Gradient { get; set; }
        public LinearGradientMode GradientMode { get; set; }
        public float GradientOffset { get; set; }
        public Size GradientSize { get; set; }
        public WrapMode GradientWrapMode { get; set; }
        public bool Grayscale { get; set; }
        public Image Image { get; set; }
        public int ImageAlpha { get; set; }
        public Padding ImagePadding { get; set; }
        public ImagePosition ImagePosition { get; set; }
        public Size ImageSize { get; set; }
        public bool Rounded { get; set; }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Rectangle rect = new Rectangle(0, 0, Width - 1, Height - 1);
            if (rect.Width <= 0 || rect.Height <= 0)
            {
                return;
            }
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
            using (GraphicsPath path = Outline(rect))
            {
                if (m_Colors.Count > 0)
                {
                    using (Brush brush = FillBrush(rect))
                    {
                        e.Graphics.FillPath(brush, path);
                    }
                }
                if (Image != null)
                {
                    DrawImage(e.Graphics, rect);
                }
                if (Border)
                {
                    using (Pen pen = new Pen(BorderColor))
                    {
                        e.Graphics.DrawPath(pen, path);
                    }
                }
            }
        }

        private Brush FillBrush(Rectangle rect)
        {
            if (!Gradient || m_Colors.Count < 2)
            {
                return new SolidBrush(m_Colors[0].ToColor());
            }
            LinearGradientBrush brush = new LinearGradientBrush(rect, m_Colors[0].ToColor(), m_Colors[m_Colors.Count - 1].ToColor(), GradientMode);
            ColorBlend blend = new ColorBlend(m_Colors.Count);
            for (int i = 0; i < m_Colors.Count; i++)
            {
                blend.Colors[i] = m_Colors[i].ToColor();
                blend.Positions[i] = (float)i / (m_Colors.Count - 1);
            }
            brush.InterpolationColors = blend;
            brush.WrapMode = GradientWrapMode;
            return brush;
        }

        private GraphicsPath Outline(Rectangle rect)
        {
            GraphicsPath path = new GraphicsPath();
            int d = Math.Min(CornerRadius * 2, Math.Min(rect.Width, rect.Height));
            if (!Rounded || d <= 0)
            {
                path.AddRectangle(rect);
                return path;
            }
            AddCorner(path, Corner.TopLeft, new Rectangle(rect.Left, rect.Top, d, d), 180, rect.Left, rect.Top);
            AddCorner(path, Corner.TopRight, new Rectangle(rect.Right - d, rect.Top, d, d), 270, rect.Right, rect.Top);
            AddCorner(path, Corner.BottomRight, new Rectangle(rect.Right - d, rect.Bottom - d, d, d), 0, rect.Right, rect.Bottom);
            AddCorner(path, Corner.BottomLeft, new Rectangle(rect.Left, rect.Bottom - d, d, d), 90, rect.Left, rect.Bottom);
            path.CloseFigure();
            return path;
        }

        private void AddCorner(GraphicsPath path, Corner corner, Rectangle arc, float startAngle, int x, int y)
        {
            if ((Corners & corner) == corner)
            {
                path.AddArc(arc, startAngle, 90);
            }
            else
            {
                path.AddLine(x, y, x, y);
            }
        }

        private void DrawImage(Graphics g, Rectangle rect)
        {
            Size size = ImageSize.IsEmpty ? Image.Size : ImageSize;
            Rectangle inner = new Rectangle(rect.Left + ImagePadding.Left, rect.Top + ImagePadding.Top,
                rect.Width - ImagePadding.Horizontal, rect.Height - ImagePadding.Vertical);
            int col = (int)ImagePosition % 3;
            int row = (int)ImagePosition / 3;
            int x = inner.Left + (inner.Width - size.Width) * col / 2;
            int y = inner.Top + (inner.Height - size.Height) * row / 2;
            ColorMatrix matrix = new ColorMatrix();
            matrix.Matrix33 = ImageAlpha / 255f;
            using (ImageAttributes attributes = new ImageAttributes())
            {
                attributes.SetColorMatrix(matrix);
                g.DrawImage(Image, new Rectangle(x, y, size.Width, size.Height), 0, 0, Image.Width, Image.Height, GraphicsUnit.Pixel, attributes);
            }
        }
    }
}
