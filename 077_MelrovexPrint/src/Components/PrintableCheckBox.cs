/*
 * Prints a 10 by 10 box, crossed when Checked, followed by the text 12 units to its right; as a
 * non-shared component it is never split across pages.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using Melrovex.Print.Utills;

namespace Melrovex.Print.Components
{
    public class PrintableCheckBox: PrintComponent
    {
        private Font mFont = new Font("arial", 8);
        private string mText;
        public string Text{get {return mText;} set {mText = value;}}
        
        public Font Font{get {return mFont;} set {mFont = value;}}
        
        private bool mChecked;
        public bool Checked { get {return mChecked;} set {mChecked = value;} }
        
        public override Size Size
        {
            // Width is the measured text plus 12 for the box and gap, and height is the font
            // height; reading it needs an initialized print context because MeasureText does.
            get {return new Size(MeasureText(mText, mFont).Width + 12, mFont.Height);}
        }
        
        public PrintableCheckBox()
        {
            IsShared = false;
        }
        
        protected override void OnPaint(GraphicsProxy graphicsProxy)
        {
            Pen pen = new Pen(new SolidBrush(Color.Black));
            int shift = 0;
            if(mFont.Height > 10)
            {
                // Centres the box on taller fonts: a font height of 14 gives (14 - 10) / 2 = 2.
                shift = (mFont.Height - 10)/2;
            }
            //Нарисовать квадратик
            graphicsProxy.Graphics.DrawRectangle(pen, new Rectangle(0, shift, 10, 10));
            if(Checked)
            {
                graphicsProxy.Graphics.DrawLine(pen, new Point(0, shift), new Point(10, 10 + shift));
                graphicsProxy.Graphics.DrawLine(pen, new Point(10, shift), new Point(0, 10 + shift));    
            }
            graphicsProxy.Graphics.DrawString(Text, mFont, pen.Brush, new Point(12, 0));
        }
    }
}
