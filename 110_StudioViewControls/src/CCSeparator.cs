/*
 * Draws a caption at the left padding with a horizontal rule that runs from the caption's right
 * edge to the control's right edge, both centred vertically. OnPaint measures the text, draws the
 * rule first and then paints the text over it. The LineThinness, LineColor and Text setters
 * repaint at once through Invalidate and then Update. A TextFlags change shows only on the next
 * paint.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Studio.View.Controls
{
  public class CCSeparator : Control
  {
    private float mLineThinness = 1f;
    private Color mLineColor = Color.LightGray;
    private TextFormatFlags mTextFlags = TextFormatFlags.WordEllipsis;

    public float LineThinness
    {
      get { return mLineThinness; }
      set { mLineThinness = value; Invalidate(); Update(); }
    }
    public Color LineColor
    {
      get { return mLineColor; }
      set { mLineColor = value; Invalidate(); Update(); }
    }
    public TextFormatFlags TextFlags
    {
      get { return mTextFlags; }
      set { mTextFlags = value; }
    }
    public override string Text
    {
      get { return base.Text; }
      set { base.Text = value; Invalidate(); Update(); }
    }

    public CCSeparator()
    {
      // SupportsTransparentBackColor has to be on before the transparent BackColor below is
      // assigned, because WinForms otherwise refuses that colour.
      SetStyle(ControlStyles.UserPaint |
                ControlStyles.ResizeRedraw |
                ControlStyles.SupportsTransparentBackColor |
                ControlStyles.AllPaintingInWmPaint |
                ControlStyles.OptimizedDoubleBuffer, true);
      BackColor = Color.FromKnownColor(KnownColor.Transparent);
    }

    protected override void OnPaint(PaintEventArgs e)
    {
      base.OnPaint(e);

      Size szText = TextRenderer.MeasureText(e.Graphics, Text, this.Font);

      int halfHeight = szText.Height / 2;

      // With a client height of 20 and a text height of 13, halfHeight is 6, the text top is 4 and
      // the rule sits at y 10.
      Point textPos = new Point(Padding.Left, (ClientRectangle.Height / 2) - halfHeight);

      int x1 = textPos.X + szText.Width;
      int y1 = textPos.Y + halfHeight;

      using (Pen pen = new Pen(LineColor, LineThinness))
      {
        e.Graphics.DrawLine(pen, x1, y1, this.ClientRectangle.Right, y1);
      }

      TextRenderer.DrawText(e.Graphics, Text, Font, new Rectangle(textPos, szText), ForeColor, mTextFlags);

    }
  }
}
