// Stand-in for the third-party gProgressCircle control: a busy spinner of spokes drawn around a
// circle, the lit spoke moving on while Active is set. Only the members its callers use.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace gProgressCircle
{
    public class gProgressCircle : Control
    {
        public enum StylePresets
        {
            CIRCULAR_1,
            CIRCULAR_2
        }

        private readonly Timer timer = new Timer();
        private int position;
        private StylePresets style;

        public gProgressCircle()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw |
                     ControlStyles.SupportsTransparentBackColor | ControlStyles.UserPaint, true);
            Color = Color.DarkGray;
            Spokes = 12;
            SpokeThickness = 2;
            InnerCircleRadius = 5;
            OuterCircleRadius = 11;
            RotationSpeed = 80;
            timer.Tick += (s, e) => { position = (position + 1) % Math.Max(Spokes, 1); Invalidate(); };
        }

        /// <summary>Runs the spinner.</summary>
        [DefaultValue(false)]
        public bool Active
        {
            get { return timer.Enabled; }
            set { timer.Enabled = value; Invalidate(); }
        }

        public Color Color { get; set; }
        public int InnerCircleRadius { get; set; }
        public int OuterCircleRadius { get; set; }
        public int Spokes { get; set; }
        public int SpokeThickness { get; set; }

        /// <summary>Milliseconds between two steps of the spinner.</summary>
        public int RotationSpeed
        {
            get { return timer.Interval; }
            set { timer.Interval = Math.Max(value, 1); }
        }

        /// <summary>A preset sets the shape: CIRCULAR_1 a few wide spokes, CIRCULAR_2 a ring of thin ones.</summary>
        public StylePresets Style
        {
            get { return style; }
            set
            {
                style = value;
                if (value == StylePresets.CIRCULAR_1)
                {
                    Spokes = 12; SpokeThickness = 2; InnerCircleRadius = 5; OuterCircleRadius = 11;
                }
                else
                {
                    Spokes = 24; SpokeThickness = 4; InnerCircleRadius = 6; OuterCircleRadius = 7;
                }
                Invalidate();
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
            PointF centre = new PointF(Width / 2f, Height / 2f);
            for (int i = 0; i < Spokes; i++)
            {
                // The lit spoke is drawn in full colour, the ones behind it fade out.
                int age = (position - i + Spokes) % Spokes;
                int alpha = Active ? 255 - (200 * age / Spokes) : 60;
                double angle = 2 * Math.PI * i / Spokes;
                using (Pen pen = new Pen(Color.FromArgb(alpha, Color), SpokeThickness) { StartCap = LineCap.Round, EndCap = LineCap.Round })
                {
                    e.Graphics.DrawLine(pen,
                        centre.X + (float)(InnerCircleRadius * Math.Cos(angle)), centre.Y + (float)(InnerCircleRadius * Math.Sin(angle)),
                        centre.X + (float)(OuterCircleRadius * Math.Cos(angle)), centre.Y + (float)(OuterCircleRadius * Math.Sin(angle)));
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                timer.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
