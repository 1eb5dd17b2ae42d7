using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Text;
using System.Windows.Forms;
using Studio.Classes;
using Studio.Tools.CCT.Properties;
using System.Drawing.Drawing2D;
using UserCurveTool.Languages;

namespace Studio.Tools.CCT.SplashForms
{
    public partial class SplashForm : Form
    {
        /// <summary>
        /// Localized module names, filled in the constructor and painted one per row in insertion
        /// order.
        /// </summary>
        private readonly List<string> mProtocolList =
            new List<string>();

        /// <summary>
        /// Corner radius in pixels, used both for the window region and for the painted outline.
        /// </summary>
        private static int mArc = 5;
        private static Font mProtocolFont = new Font("Tahoma", 9.0f);
        private static Font mCCTListHeaderFont = new Font("Tahoma", 12.0f, FontStyle.Bold);
        private static Font mCopyrightInfoFont = new Font("Tahoma", 7.25f, FontStyle.Bold);
        private static Font mCopyrightWarningFont = new Font("Tahoma", 7.0f);
        private static Font mTitleFont = new Font("Tahoma", 10.0f, FontStyle.Bold);
        
        /// <summary>
        /// These start as key names and are overwritten in the constructor. Because they are
        /// static, every SplashForm instance shares whatever the latest constructor wrote.
        /// </summary>
        private static string CopyrightWarning = "CopyrightWarning";
        private static string CopyrightInfo = "CopyrightInfo";
        private static string ToolLabel = "ToolLabel";
        private static string VersionInfo = "VersionInfo";

        /// <summary>
        /// Constructor
        /// </summary>
        public SplashForm()
        {
            InitializeComponent();
            // The region uses the full Width and Height, so pixels outside the rounded corners are
            // not part of the window. With a radius of 5, each corner is cut by a 10 by 10 arc.
            using (GraphicsPath mGp = GetGraphicsPath(0, 0, Width, Height, mArc))
            {
                Region = new Region(mGp);
            }// End of using

            #region Add Items to List
            StudioResourceManager rm = LanguageResources.Manager;
            AddItemToModuleList(rm.GetString("CurveLabel"));
            AddItemToModuleList(rm.GetString("UploadLabel"));
            AddItemToModuleList(rm.GetString("SpreadSheetLabel"));
            #endregion

            this.Text = rm.GetString("FennoZaPx40UserProgrammableCurveTool");
            ToolLabel = rm.GetString("EngineeringToolForFennoZaPx40");
			// Produces a version line such as 2.1 Release: the short release version, a space,
			// then the build configuration.
			VersionInfo = string.Format(CultureInfo.InvariantCulture, "{0} {1}", 
											   ApplicationInfo.AssemblyReleaseVersionShort, 
                                               ApplicationInfo.AssemblyConfiguration);
            CopyrightInfo = rm.GetString("Copyright") + ApplicationInfo.AssemblyCopyright.Replace("Copyright", string.Empty);
            CopyrightWarning = rm.GetString("CopyrightWarning");
        }// End of Constructor "SplashForm"

        /// <summary>
        /// Fügt ein neues Item zur Liste der Module hinzu
        /// </summary>
        private void AddItemToModuleList(string protocol)
        {
            mProtocolList.Add(protocol);
        }// End of Method "AddItemToModuleList"

        /// <summary>
        /// Überschreibt die Methode "OnPaint".
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            // Any exception thrown while drawing is ignored, and the finally block still passes
            // the event to the base class.
            try
            {
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
                // Width - 1 and Height - 1 place the outline's right and bottom edges on the last
                // pixel column and row inside the window.
                using (GraphicsPath mGp = GetGraphicsPath(0, 0, Width - 1, Height - 1, mArc))
                {
                    // The gradient runs top to bottom, from light gray at the top to maroon at the
                    // bottom edge.
                    using (LinearGradientBrush mBrush = new LinearGradientBrush(new Point(0, 0),
                                                                            new Point(0, Height - 1),
                                                                            Color.LightGray, Color.Maroon))
                    {
                        using (Pen mPen = new Pen(mBrush, 1.0f))
                        {
                            mPen.LineJoin = LineJoin.Round;
                            e.Graphics.DrawPath(mPen, mGp);
                        }// End of using
                    }// End of using
                }// End of using

                #region Draw Header
                // The header box starts at x 120 and y 100, is 30 pixels high, and wraps words
                // inside it.
                int xp = 120;
                TextRenderer.DrawText(e.Graphics,
                                      ToolLabel,
                                      mCCTListHeaderFont,
                                      new Rectangle(xp, 100, Width - 90, 30),
                                      Color.White,
                                      TextFormatFlags.NoPrefix | TextFormatFlags.WordBreak);
                #endregion

                #region List all known modules
                // yp starts at 1 and grows by one per module, so each row is 20 pixels lower. With
                // three modules, the 5 by 5 bullets sit at x 140 and y 130, 150 and 170, and the
                // text starts at x 150, 5 pixels higher than each bullet.
                int yp = 1;
                foreach (string protocol in mProtocolList)
                {
                    int delta = 110;
                    e.Graphics.DrawRectangle(Pens.White, xp + 20, delta + (yp * 20), 5, 5);
                    e.Graphics.DrawString(protocol,
                                          mProtocolFont,
                                          Brushes.White,
                                          xp + 30,
                                          (delta - 5) + (yp++ * 20),
                                          StringFormat.GenericDefault);
                }// End of foreach

                #endregion

                #region Draw copyright info
                int xofs = 30;
                // The warning is measured within the width less 30 pixels on each side and at most
                // 40 pixels high. That measured height lets it be placed with its bottom edge 40
                // pixels above the form's bottom.
                Size size = TextRenderer.MeasureText(e.Graphics,
                                                     CopyrightWarning,
                                                     mCopyrightWarningFont,
                                                     new Size(Width - xofs - xofs, 40),
                                                     TextFormatFlags.NoPrefix | TextFormatFlags.WordBreak);
                TextRenderer.DrawText(e.Graphics,
                                     CopyrightWarning,
                                     mCopyrightWarningFont,
                                      new Rectangle(xofs, Height - size.Height - 40, size.Width, size.Height),
                                      Color.FromArgb(192, 0, 0),
                                      TextFormatFlags.NoPrefix | TextFormatFlags.WordBreak);
                #endregion

                xofs = 10;
                TextRenderer.DrawText(e.Graphics,
                                      CopyrightInfo,
                                      mCopyrightInfoFont,
                                      new Rectangle(xofs, Height - 22, Width - xofs - xofs, 40),
                                      Color.White,
                                      TextFormatFlags.NoPrefix | TextFormatFlags.Right);
                #region Show version info
                // The version is right-aligned within the same margins, 60 pixels from the top.
                TextRenderer.DrawText(e.Graphics,
                                      VersionInfo,
                                      mProtocolFont,
                                      new Rectangle(xofs, 60, Width - xofs - xofs, 20),
                                      Color.White,
                                      TextFormatFlags.NoPrefix | TextFormatFlags.Right);
                #endregion
            }
            catch (Exception)
            {
            }
            finally
            {
                base.OnPaint(e);
            }// End of finaly
        }// End of Method "OnPaint"

        /// <summary>
        /// Überschreibt die Methode "CreateParams"
        /// </summary>
        protected override CreateParams CreateParams
        {
            get
            {
                // Read when the window handle is created. Because && binds tighter than ||, the
                // style is added for version 5.1 and above but not for 5.0 or earlier.
                CreateParams mCP = base.CreateParams;

                if (Environment.OSVersion.Version.Major == 5 &&
                    Environment.OSVersion.Version.Minor > 0 ||
                    Environment.OSVersion.Version.Major > 5)
                {
                    mCP.ClassStyle |= 0x00020000; // Drop Shadow
                }// End of if

                return mCP;
            }// End of Get
        }// End of Property "CreateParams"

        /// <summary>
        /// Erzeugt aus den übergebenen Parameter einen Greaphics-Pfad
        /// </summary>
        /// <param name="x">X-Koordinate</param>
        /// <param name="y">Y-Koordinate</param>
        /// <param name="width">Breite</param>
        /// <param name="height">Höhe</param>
        /// <param name="radius">Radius</param>
        public static GraphicsPath GetGraphicsPath(int x, int y, int width,
                                                   int height, int radius)
        {
            // Worked for the constructor call (0, 0, 528, 309, 5): r2 is 10, the top edge runs
            // from x 5 to 523, and the right edge runs from y 5 to 304 at x 528. The right-hand
            // arcs have their 10 by 10 boxes at x 517 and the bottom arcs at y 298.
            int xw = x + width;
            int yh = y + height;
            int xwr = xw - radius;
            int yhr = yh - radius;
            int xr = x + radius;
            int yr = y + radius;
            int r2 = radius * 2;
            int xwr2 = xw - r2 - 1;
            int yhr2 = yh - r2 - 1;
            GraphicsPath gp = new GraphicsPath();
            // Arcs and lines alternate clockwise from the top-left corner. Each AddArc starts at
            // its corner's angle and sweeps 90 degrees, and CloseFigure joins the last line back
            // to the first arc.
            gp.StartFigure();
            gp.AddArc(x, y, r2, r2, 180, 90);
            gp.AddLine(xr, y, xwr, y);
            gp.AddArc(xwr2, y, r2, r2, 270, 90);
            gp.AddLine(xw, yr, xw, yhr);
            gp.AddArc(xwr2, yhr2, r2, r2, 0, 90);
            gp.AddLine(xwr, yh, xr, yh);
            gp.AddArc(x, yhr2, r2, r2, 90, 90);
            gp.AddLine(x, yhr, x, yr);
            gp.CloseFigure();
            return gp;
        }// End of Methode "GetGraphicsPath"

        /// <summary>
        /// Überschreibt die Metohde "Dispose"
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer container only when called with disposing true.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }// End of Method " Dispose"
    }// End of Class "SplashForm"
}// End of NameSpave
