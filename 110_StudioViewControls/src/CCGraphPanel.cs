/*
 * Draws a draggable point on a pixel grid and reports it as a complex value. The graph's origin is
 * the panel centre, and the vertical half-height minus a 20-pixel margin maps to MaxMagnitude.
 * OnPaint redraws the inset bounds, the allowed angle sector, the axes, the labels and the current
 * point. Mouse down starts a drag. Mouse moves update CurrentPoint only when the new value passes
 * CheckAngleAndMagnitude. Mouse up raises DataChange with CurrentValue. CurrentPoint is stored in
 * client pixels, and every value conversion goes through Center and PointMultiplier, so both
 * depend on the current Width and Height.
 */
using System;
using System.Globalization;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using System.Drawing;

using Studio.View.Library;

namespace Studio.View.Controls
{
    public class CCGraphPanel : UserControl
    {
        public event EventHandler<DataChangeEventArgs> DataChange;

        // PROPERTIES

        public int MaxMagnitude { get; set; }
        public int MinAngle { get; set; }
        public int MaxAngle { get; set; }
        /// <summary>
        /// Holds client pixel coordinates, not graph units. Setting it does not repaint the panel.
        /// </summary>
        public Point CurrentPoint { get; set; }

        public Complex CurrentValue
        {
            get
            {
                // Pixel offset from the centre is scaled to graph units, and y is negated because
                // screen y grows downward. For example, on a 250x250 panel with MaxMagnitude 300,
                // the point (135,125) gives (10*2.857, 0) = (28.57, 0).
                return new Complex((CurrentPoint.X - Center.X) * PointMultiplier, (Center.Y - CurrentPoint.Y) * PointMultiplier);
            }
        }

        public Complex CurrentPolarValue
        {
            get
            {
                // Elsewhere the result's Re is compared with MaxMagnitude and its Im with MinAngle
                // and MaxAngle, so Re is used as the magnitude and Im as the angle.
                return CurrentValue.ToPolar();
            }
        }

        // PRIVATE PROPERTIES

        private Point Center
        {
            get
            {
                // Integer division, so a 251-pixel-high panel still puts the centre row at 125.
                return new Point(Width / 2, Height / 2);
            }
        }

        private static int BoundLeft
        {
            get
            {
                return 20;
            }
        }

        private int BoundRight
        {
            get
            {
                return Width - 20;
            }
        }

        private static int BoundTop
        {
            get
            {
                return 20;
            }
        }

        private int BoundBottom
        {
            get
            {
                return Height - 20;
            }
        }

        private double PointMultiplier
        {
            get
            {
                // Units per pixel, based only on the vertical half-extent inside the margin. For
                // example, with Height 250 this is 300 / (125 - 20) = 300 / 105 ≈ 2.857.
                return MaxMagnitude / (double)(Height / 2 - BoundTop);
            }
        }

        // FIELDS
        
        private bool mDrawing = false;

        private Font smallFont = new Font("Tahoma", 6);
        private Font font = new Font("Tahoma", 8);
        
        // METHODS

        public CCGraphPanel()
        {
            this.InitializeComponent();
            // Must come after InitializeComponent, because ToGraphPoint needs the 250x250 size set
            // there to find the centre.
            this.InitValues();
            this.SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
        }

        public void InitValues()
        {
            MaxMagnitude = 300;
            MinAngle = 45;
            MaxAngle = 145;
            // These are raw pixel offsets from the centre, not graph units, giving client point
            // (135,105) on the default size.
            CurrentPoint = ToGraphPoint(10, 20);
        }

        /// <summary>
        /// Unlike the five-argument overload, this leaves CurrentPoint unchanged and raises no
        /// DataChange.
        /// </summary>
        public void InitValues(int maxMagn, int minAngle, int maxAngle)
        {
            MaxMagnitude = maxMagn;
            MinAngle = minAngle;
            MaxAngle = maxAngle;
        }
        public void InitValues(int maxMagn, int minAngle, int maxAngle, int curX, int curY)
        {
            MaxMagnitude = maxMagn;
            MinAngle = minAngle;
            MaxAngle = maxAngle;
            CurrentPoint = ToGraphPoint(curX, curY);

            if (DataChange != null)
                DataChange(this, new DataChangeEventArgs(CurrentValue));
        }

        /// <summary>
        /// Takes a value in graph units and converts it back to pixels. For example, px = 300 at a
        /// multiplier of 2.857 gives an offset of 105, which lands on the right bound; fractional
        /// pixels are truncated. No DataChange is raised.
        /// </summary>
        public void RefreshGraph(int px, int py)
        {
            Point point = ToGraphPoint((int)(px / PointMultiplier), (int)(py / PointMultiplier));
            CurrentPoint = point;
            Invalidate();
        }

        private Point ToGraphPoint(int x, int y)
        {
            // Flips y so that positive graph y is above the centre.
            return new Point(Center.X + x, Center.Y - y);
        }

        private Point ToGraphPoint(Point point)
        {
            return this.ToGraphPoint(point.X, point.Y);
        }

        private static Point ToPoint(Complex c)
        {
            // Adding 0.5 before the cast rounds non-negative values to nearest, e.g. 2.6 becomes
            // 3. For negatives the cast truncates toward zero, so -2.6 becomes -2.
            int x = (int)(c.Re + 0.5);
            int y = (int)(c.Im + 0.5);
            return new Point(x, y);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.SmoothingMode = SmoothingMode.HighQuality;
            // The draw order sets the layering: bounds first, axes over them, then labels, and the
            // current point on top.
            this.DrawBounds(e.Graphics);
            this.DrawAxes(e.Graphics);
            this.DrawNumbers(e.Graphics);
            this.DrawPoint(e.Graphics);
        }

        private void DrawAxes(Graphics g)
        {
            Pen penAxis = Pens.Black;
            Point left = new Point(0, Height / 2);
            Point right = new Point(Width, Height / 2);
            Point up = new Point(Width / 2, 0);
            Point down = new Point(Width / 2, Height);

            //Draw axis
            g.DrawLine(penAxis, left, right);
            g.DrawLine(penAxis, up, down);

            //Draw arrows
            g.DrawLine(penAxis, up.X - 3, up.Y + 8, up.X, up.Y);
            g.DrawLine(penAxis, up.X + 3, up.Y + 8, up.X, up.Y);
            g.DrawLine(penAxis, right.X - 8, right.Y - 3, right.X, right.Y);
            g.DrawLine(penAxis, right.X - 8, right.Y + 3, right.X, right.Y);
        }
        private void DrawBounds(Graphics g)
        {
            Pen penBounds = Pens.Silver;
            g.DrawRectangle(penBounds, BoundLeft, BoundTop, BoundRight - BoundLeft, BoundBottom - BoundTop);
            // GDI+ measures arc angles clockwise from the x-axis. Starting at 360 - MaxAngle and
            // sweeping MaxAngle - MinAngle therefore traces the counter-clockwise range
            // MinAngle..MaxAngle. With 45 and 145 that is a start of 215 and a sweep of 100.
            g.DrawArc(penBounds, BoundLeft, BoundTop, BoundRight - BoundLeft, BoundBottom - BoundTop, 360 - MaxAngle, MaxAngle - MinAngle);

            // Both radius lines use the vertical half-extent as their length, and ToGraphPoint
            // turns the rectangular offset into client pixels.
            Point pointMin = ToPoint(new Complex(Height / 2 - BoundTop, MinAngle).ToRectangular());
            g.DrawLine(penBounds, Center, ToGraphPoint(pointMin.X, pointMin.Y));

            Point pointMax = ToPoint(new Complex(Height / 2 - BoundTop, MaxAngle).ToRectangular());
            g.DrawLine(penBounds, Center, ToGraphPoint(pointMax.X, pointMax.Y));

        }
        private void DrawNumbers(Graphics g)
        {
            Brush brushNumbers = Brushes.Blue;
            Point pointNull = new Point(BoundLeft - 10, Height / 2 + 1);
            Point pointMax = new Point(BoundRight - 10, Height / 2 + 1);
            Point pointMaxV = new Point(Width / 2 + 1, BoundTop - 6);
            Point pointMaxVN = new Point(Width / 2 + 1, BoundBottom - 6);

            // These labels mark the ends of both axes at the inset bounds, with negative signs on
            // the left and bottom.
            g.DrawString(String.Format(CultureInfo.InvariantCulture, "-{0}", MaxMagnitude), font, brushNumbers, pointNull);
            g.DrawString(String.Format(CultureInfo.InvariantCulture, "{0}", MaxMagnitude), font, brushNumbers, pointMax);
            g.DrawString(String.Format(CultureInfo.InvariantCulture, "{0}", MaxMagnitude), font, brushNumbers, pointMaxV);
            g.DrawString(String.Format(CultureInfo.InvariantCulture, "-{0}", MaxMagnitude), font, brushNumbers, pointMaxVN);
        }
        private void DrawPoint(Graphics g)
        {
            Brush brushNumbers = Brushes.Green;
            Pen penPolar = Pens.LightSlateGray;

            g.DrawLine(penPolar, Center, CurrentPoint);
            // The "m" label sits at the midpoint of the centre-to-point line.
            g.DrawString("m", smallFont, brushNumbers, (float)((CurrentPoint.X + Center.X) / 2), (float)((CurrentPoint.Y + Center.Y) / 2));
            // A 20-pixel arc from the x-axis to the point's angle, using the same clockwise-angle
            // conversion as DrawBounds.
            g.DrawArc(penPolar, Center.X - 10, Center.Y - 10, 20, 20, (int)(360 - CurrentPolarValue.Im), (int)(CurrentPolarValue.Im));
            // The "a" label is placed 10 pixels out along half the angle. When the angle is
            // positive, it is raised a further 10 pixels, because ToGraphPoint flips y.
            Complex cc = new Complex(10, CurrentPolarValue.Im / 2);
            cc = cc.ToRectangular();
            int dx = (CurrentPolarValue.Im > 0 ? 1 : 0);

            Point nwP = new Point((int)cc.Re, (int)cc.Im + 10 * dx);
            g.DrawString("a", smallFont, brushNumbers, ToGraphPoint(nwP));

            // Short tick marks show the point's projections on the horizontal and vertical axes.
            g.DrawLine(penPolar, CurrentPoint.X, Height / 2 - 5, CurrentPoint.X, Height / 2 + 5);
            g.DrawLine(penPolar, Width / 2 - 5, CurrentPoint.Y, Width / 2 + 5, CurrentPoint.Y);
            // A 5x5 red square centred on the point.
            g.DrawRectangle(Pens.Red, CurrentPoint.X - 2, CurrentPoint.Y - 2, 5, 5);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            mDrawing = true;
            base.OnMouseDown(e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            // DataChange fires on every release, even when the drag was rejected or the point did
            // not move.
            mDrawing = false;

            if (DataChange != null)
                DataChange(this, new DataChangeEventArgs(CurrentValue));

            base.OnMouseUp(e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);

            if (mDrawing)
            {
                Point pointClientRef = new Point(Location.X, Location.Y);
                Point pBase = PointToClient(pointClientRef);
                // This works out to the mouse position in client coordinates. For example, with
                // the control at screen (400,300) and Location (10,10), pBase is (-390,-290), so
                // point = mouse - (400,300).
                Point point = new Point(Control.MousePosition.X + pBase.X - pointClientRef.X, Control.MousePosition.Y + pBase.Y - pointClientRef.Y);

                Complex newValue = new Complex((point.X - Center.X) * PointMultiplier, (Center.Y - point.Y) * PointMultiplier);

                // A rejected position keeps the previous point, but the panel still repaints.
                if (CheckAngleAndMagnitude(newValue))
                {
                    CurrentPoint = point;
                }

                Invalidate();
            }
        }

        /// <summary>
        /// Accepts a value only if its magnitude is at most MaxMagnitude and its angle lies within
        /// MinAngle..MaxAngle, both ends inclusive. For example, a drag 120 pixels from the centre
        /// at the default scale gives 120 * 2.857 ≈ 343, which is rejected.
        /// </summary>
        private bool CheckAngleAndMagnitude(Complex newValue)
        {
            var polarValue = newValue.ToPolar();

            //Magnitude
            if (polarValue.Re > MaxMagnitude)
            {
                return false;
            }

            //Angle
            if (polarValue.Im > MaxAngle)
            {
                return false;
            }
            else if (polarValue.Im < MinAngle)
            {
                return false;
            }

            return true;
        }

        // IDISPOSABLE METHODS

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        // designer created code

        #region Components

        private System.ComponentModel.IContainer components = null;

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // GraphPanel
            //           
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Name = "GraphPanel";
            this.Size = new System.Drawing.Size(250, 250);
            this.ResumeLayout(false);

        }

        #endregion Components
    }

}
