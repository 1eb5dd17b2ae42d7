/*
 * Extends the standard print preview with mouse-wheel scrolling that rolls over to the next or
 * previous page, a running page count and a PageChange event, and repaints pages itself by reading
 * and writing the base control's non-public fields, properties and methods through reflection.
 * Setting Document resets the count and hooks OnPrintPage. The first OnPaint with no cached pages
 * posts CalculatePageInfo, which calls ComputePreview. ComputePreview prints the document into a
 * preview controller, so OnPrintPage counts each page, and then it freezes the count. MoveToPage
 * and PerformScrollVertical then move StartPage within that count and raise PageChange.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Reflection;
using System.Windows.Forms;

namespace Studio.View.Library.Print
{
    internal class ScrollPrintPreviewControl : PrintPreviewControl
    {
        /// <summary>
        /// Height of one line of 12-point Arial as measured in the constructor; GetScrollAmount
        /// uses it as the distance for one wheel scroll line.
        /// </summary>
        private float mLineHeight;
        /// <summary>
        /// Set once ComputePreview has printed, so that later PrintPage events on the same document
        /// do not add to PageCount. The Document setter clears it.
        /// </summary>
        private bool mStopCountingPage;

        #region ScrollPreviewControl членыг тусгах талаар 

        /// <summary>
        /// Fixed to the base type rather than GetType(), because a lookup with NonPublic and
        /// Instance on the derived type does not return private fields declared on a base class.
        /// </summary>
        private Type mType = typeof(PrintPreviewControl);
        private BindingFlags mFlags = BindingFlags.Instance | BindingFlags.NonPublic;

        /// <summary>
        /// The base control's cached page images. Null means not computed yet, and OnPaint then
        /// schedules CalculatePageInfo. An empty array means the document produced no pages. Every
        /// accessor here looks up the member by name on each call.
        /// </summary>
        private PreviewPageInfo[] pageInfo
        {
            get
            {
                return (PreviewPageInfo[]) mType.GetField("pageInfo", mFlags).GetValue(this);
            }
            set
            {
                mType.GetField("pageInfo", mFlags).SetValue(this, value);
            }
        }

        /// <summary>
        /// Reentrancy guard read and written only by CalculatePageInfo.
        /// </summary>
        private bool pageInfoCalcPending
        {
            get
            {
                return (bool) mType.GetField("pageInfoCalcPending", mFlags).GetValue(this);
            }
            set
            {
                mType.GetField("pageInfoCalcPending", mFlags).SetValue(this, value);
            }
        }

        /// <summary>
        /// Set by CalculatePageInfo when ComputePreview throws; OnPaint then draws the error text
        /// instead of scheduling another calculation.
        /// </summary>
        private bool exceptionPrinting
        {
            get
            {
                return (bool) mType.GetField("exceptionPrinting", mFlags).GetValue(this);
            }
            set
            {
                mType.GetField("exceptionPrinting", mFlags).SetValue(this, value);
            }
        }

        /// <summary>
        /// When false, OnPaint calls ComputeLayout before placing pages.
        /// </summary>
        private bool layoutOk
        {
            get
            {
                return (bool) mType.GetField("layoutOk", mFlags).GetValue(this);
            }
            set
            {
                mType.GetField("layoutOk", mFlags).SetValue(this, value);
            }
        }

        /// <summary>
        /// When true, OnPaint recomputes zoom so that the grid of pages fits the client area.
        /// </summary>
        private bool autoZoom
        {
            get
            {
                return (bool) mType.GetField("autoZoom", mFlags).GetValue(this);
            }
            set
            {
                mType.GetField("autoZoom", mFlags).SetValue(this, value);
            }
        }

        private int rows
        {
            get
            {
                return (int) mType.GetField("rows", mFlags).GetValue(this);
            }
            set
            {
                mType.GetField("rows", mFlags).SetValue(this, value);
            }
        }

        private int columns
        {
            get
            {
                return (int) mType.GetField("columns", mFlags).GetValue(this);
            }
            set
            {
                mType.GetField("columns", mFlags).SetValue(this, value);
            }
        }

        /// <summary>
        /// Written by OnPaint under autoZoom and read there to size each page image.
        /// </summary>
        private double zoom
        {
            get
            {
                return (double) mType.GetField("zoom", mFlags).GetValue(this);
            }
            set
            {
                mType.GetField("zoom", mFlags).SetValue(this, value);
            }
        }

        /// <summary>
        /// Screen resolution used by the pixel and physical conversions below.
        /// </summary>
        private Point screendpi
        {
            get
            {
                return (Point) mType.GetField("screendpi", mFlags).GetValue(this);
            }
            set
            {
                mType.GetField("screendpi", mFlags).SetValue(this, value);
            }
        }

        /// <summary>
        /// OnPaint stores the origin of the page grid here, already shifted by the scroll position.
        /// </summary>
        private Point lastOffset
        {
            get
            {
                return (Point) mType.GetField("lastOffset", mFlags).GetValue(this);
            }
            set
            {
                mType.GetField("lastOffset", mFlags).SetValue(this, value);
            }
        }

        private Size imageSize
        {
            get
            {
                return (Size) mType.GetField("imageSize", mFlags).GetValue(this);
            }
            set
            {
                mType.GetField("imageSize", mFlags).SetValue(this, value);
            }
        }

        /// <summary>
        /// Base scroll position in pixels. PerformScrollVertical compares it before and after a
        /// move to detect that an edge was reached.
        /// </summary>
        private Point Position
        {
            get
            {
                return (Point) mType.GetProperty("Position", mFlags).GetValue(this, null);
            }
            set
            {
                mType.GetProperty("Position", mFlags).SetValue(this, value, null);
            }
        }

        private Size VirtualSize
        {
            get
            {
                return (Size) mType.GetProperty("VirtualSize", mFlags).GetValue(this, null);
            }
            set
            {
                mType.GetProperty("VirtualSize", mFlags).SetValue(this, value, null);
            }
        }

        private void ComputeLayout()
        {
            mType.GetMethod("ComputeLayout", mFlags).Invoke(this, null);
        }

        private void SetPositionNoInvalidate(Point point)
        {
            mType.GetMethod("SetPositionNoInvalidate", mFlags).Invoke(this, new object[] {point});
        }

        #endregion

        /// <summary>
        /// Hooks the wheel handler and measures the line height once, with a temporary Graphics of
        /// this control.
        /// </summary>
        public ScrollPrintPreviewControl()
        {
            MouseWheel += OnMouseWheel;
            using (var graNew = CreateGraphics())
            {
                using (var font = new Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Point))
                {
                    var stringSize = graNew.MeasureString("A", font);
                    mLineHeight = stringSize.Height;
                }
            }
        }

        /// <summary>
        /// Хуудас солигдоход дуудагдана
        /// </summary>
        [Browsable(true)]
        public event EventHandler PageChange;

        /// <summary>Current total page count</summary>
        public int PageCount { get; private set; }

        /// <summary>ResetCount</summary>
        internal void ResetCount()
        {
            PageCount = 0;
        }

        /// <summary>Document</summary>
        public new PrintDocument Document
        {
            get
            {
                return base.Document;
            }
            set
            {
                // Changing documents restarts counting: the count is zeroed and counting is
                // re-enabled before the new document's PrintPage is hooked.
                base.Document = value;
                ResetCount();
                mStopCountingPage = false;

                // Шинээр 'тоолуур' эвэнт холбох

                if (base.Document != null)
                {
                    base.Document.PrintPage += OnPrintPage;
                }
            }
        }

        /// <summary>Зоригтой хуудасны дугаар руу үсрэх</summary>
        /// <param name="pageNumber">Одоогийн хуудасны дугаар</param>
        /// <returns>хуудсын дугаар Preview-н нийт хуудасны дугаараас том бол буцаах</returns>
        public bool MoveToPage(int pageNumber)
        {
            // Only numbers above PageCount are rejected. PageChange is raised only after StartPage
            // has been set and a repaint requested.
            if (pageNumber > PageCount)
            {
                return false;
            }

            StartPage = pageNumber;

            Invalidate();

            if (PageChange != null)
            {
                PageChange(this, System.EventArgs.Empty);
            }

            return true;
        }

        /// <summary>Хуудсан дээрээ болж буй үйлдэл</summary>
        private void OnPrintPage(object sender, PrintPageEventArgs e)
        {
            // Зурагтай зөв ажиллах үүднээс өмнөх дугаарт түдэв эсэх шалгав

            if (!mStopCountingPage)
            {
                // Runs once for each page printed while counting is still enabled, including pages
                // printed by ComputePreview's Document.Print call.
                PageCount++;
            }
        }

        /// <summary>Mouse wheel үйлдэл</summary>
        private void OnMouseWheel(Object sender, MouseEventArgs e)
        {
            // Wheel input is ignored until a document is set.
            if (Document == null)
            {
                return;
            }

            // Any exception from the reflection calls or from scrolling is swallowed, so a wheel
            // event cannot raise an error.
            try
            {
                var amount = GetScrollAmount(e.Delta);

                PerformScrollVertical(amount);
            }
            catch (Exception)
            {
                // ignored
            }
        }

        /// <summary>Хэр хурдан scroll хийхийг тодорхойлно GetScrollAmount функц</summary>
        /// <param name="delta">Scroll хийсэн хэмжээ</param>
        /// <returns>Болох хэмжээ</returns>
        private int GetScrollAmount(int delta)
        {
            // With the usual delta of 120 per notch, a delta of 60 gives half a notch and a
            // delta of 240 gives 2 notches.
            float fRet = (float) Math.Abs(delta) / SystemInformation.MouseWheelScrollDelta;

            // Example: delta 120, scroll delta 120, 3 lines per notch, line height 20 and Zoom 1.0
            // give 1 × 3 × 20 × 1.0 = 60.
            fRet *= SystemInformation.MouseWheelScrollLines;

            fRet *= mLineHeight;

            fRet *= (float) Zoom;

            // Truncates to whole pixels. A positive delta returns a negative amount, which lowers
            // Position.Y, so the 60 above becomes -60.
            return (delta >= 0) ? -(int) fRet : (int) fRet;
        }

        /// <summary>Босоогоор scroll хийнэ, хуудасны төгсгөлд хүрвэл дараагийн эсвэл өмнөх хуудас руу шилжинэ</summary>
        /// <param name="amount">Хэр scroll болох</param>
        public void PerformScrollVertical(int amount)
        {
            var previousPossition = Position;

            // The base setter may leave Y unchanged when the move goes past an edge; the check
            // below relies on that.
            SetPositionNoInvalidate(new Point(previousPossition.X, previousPossition.Y + amount));

            // An unchanged Y means the view was already at the top or bottom of the current page,
            // so the page is switched instead.
            if (Position.Y == previousPossition.Y)
            {
                if (amount > 0)
                {
                    // Moves forward only when another counted page follows and a single row is
                    // shown. The new page is shown from its top, at Y = 0.
                    if ((StartPage + 1 < PageCount) && (Rows <= 1))
                    {
                        StartPage++;
                        SetPositionNoInvalidate(new Point(previousPossition.X, 0));

                        if (PageChange != null)
                        {
                            PageChange(this, System.EventArgs.Empty);
                        }
                    }
                }
                else if (amount < 0)
                {
                    // Moving back shows the previous page from its bottom by asking for Y =
                    // VirtualSize.Height. An amount of 0 changes nothing.
                    StartPage--;
                    SetPositionNoInvalidate(new Point(previousPossition.X, VirtualSize.Height));

                    if (PageChange != null)
                    {
                        PageChange(this, System.EventArgs.Empty);
                    }
                }
            }
        }

        /// <summary>Finds out how many pages the document placed at the PrintDocument property will produce and caches them.</summary>
        internal void ComputePreview()
        {
            // Kept so that StartPageChanged is raised only if computing the preview moved
            // StartPage.
            var oldStartPage = StartPage;
            if (Document == null)
            {
                pageInfo = new PreviewPageInfo[0];
            }
            else
            {
                // Use our own controller to get the pages because we
                // need to restore previous controller afterwards
                var controller = Document.PrintController;

                // Тухайн сонгогдсон UnderlyingController-н агууллыг харуулна
                var previewController = new PreviewPrintController {UseAntiAlias = UseAntiAlias};

                // The preview controller records each page as an image; wrapping it adds the
                // status dialog while Print runs every PrintPage handler.
                Document.PrintController = new PrintControllerWithStatusDialog(previewController);

                // Note: Document.Print() calls PrintController methods in following order:
                // 1. OnStartPrint()
                // 2. OnStartPage()
                // 3. OnEndPage()
                // repeats steps 2-3 for each printed page
                // 4. OnEndPrint()
                Document.Print();

                // Зөвхөн харагдаж байгаа зурагыг л авч байгаа
                // Нүүж буй үед дахин дахин авч тоолоход үнэн зөв тооцоолол гардаггүй
                // Current Page = 11, Document.Pages.Count = 9... гэх зэргээр гарна
                pageInfo = previewController.GetPreviewPageInfo();
                // Freezes PageCount at the number of pages just printed, so later printing of the
                // same document leaves it unchanged.
                mStopCountingPage = true;

                // Дахин сэргээж байгаа нь
                Document.PrintController = controller;
            }

            if (oldStartPage != StartPage)
            {
                OnStartPageChanged(EventArgs.Empty);
            }
        }

        /// <summary>Хуудасны мэдээлэл байхгүй бол дахин тооцоолж, зурагыг шинэчилнэ</summary>
        private void CalculatePageInfo()
        {
            // A calculation already running, for example one re-entered while Print runs, returns
            // at once.
            if (pageInfoCalcPending)
            {
                return;
            }

            pageInfoCalcPending = true;
            try
            {
                // Recomputes only when nothing is cached; an empty array counts as cached.
                if (pageInfo == null)
                {
                    try
                    {
                        ComputePreview();
                    }
                    catch
                    {
                        // Records the failure for OnPaint before passing the exception on.
                        exceptionPrinting = true;
                        throw;
                    }
                    finally
                    {
                        // Repaints whether or not the computation succeeded, so the next paint
                        // shows either the pages or the error text.
                        Invalidate();
                    }
                }
            }
            finally
            {
                // Cleared in every case, so a later call can try again.
                pageInfoCalcPending = false;
            }
        }

        protected override void OnPaint(PaintEventArgs pevent)
        {
            using (Brush shadowBrush = new SolidBrush(BackColor))
            {
                // With no pages there are three cases: an exception shows the error text, an empty
                // array shows the no-pages text, and null with no exception schedules a
                // calculation.
                if ((pageInfo == null) || (pageInfo.Length == 0))
                {
                    pevent.Graphics.FillRectangle(shadowBrush, ClientRectangle);

                    if ((pageInfo != null) || exceptionPrinting)
                    {
                        using (var format = new StringFormat
                        {
                            Alignment = StringAlignment.Center,
                            LineAlignment = StringAlignment.Center
                        })
                        {
                            using (var brushFore = new SolidBrush(ForeColor))
                            {
                                if (exceptionPrinting)
                                {
                                    pevent.Graphics.DrawString("PrintPreviewExceptionPrinting", Font, brushFore, ClientRectangle, format);
                                }
                                else
                                {
                                    pevent.Graphics.DrawString("PrintPreviewNoPages", Font, brushFore, ClientRectangle, format);
                                }
                            }
                        }
                    }
                    else
                    {
                        // Posted with BeginInvoke so that printing the whole document happens
                        // after this paint returns rather than inside it.
                        BeginInvoke(new MethodInvoker(CalculatePageInfo));
                    }
                }
                else
                {
                    var location = new Point(0, 0);

                    // Maintain layout reactivity

                    if (!layoutOk)
                    {
                        ComputeLayout();
                    }

                    // Client size in hundredths of an inch. For example, 800 px at 96 dpi gives
                    // 800 × 100 / 96 = 833.
                    var clientSize = new Size(PixelsToPhysical(new Point(Size), screendpi));

                    // Center horizontally
                    Point virtualSize = new Point(VirtualSize);
                    // Centers the grid when the control is larger than the virtual area. For
                    // example, width 1000 and virtual width 800 give (1000 - 800) / 2 = 100; the
                    // scroll position is then subtracted.
                    location = new Point(Math.Max(0, (Size.Width - virtualSize.X)/2), Math.Max(0, (Size.Height - virtualSize.Y)/2)) {X = location.X - Position.X, Y = location.Y - Position.Y};

                    // Used by MouseHandler
                    lastOffset = location;

                    // Gap around each page in hundredths of an inch; at 96 dpi this becomes
                    // (int)(10 × 96 / 100) = 9 px.
                    const int passpartout = 10;
                    int passhorz = PhysicalToPixels(passpartout, screendpi.X);
                    int passvert = PhysicalToPixels(passpartout, screendpi.Y);
                    Region oldClip = pevent.Graphics.Clip;
                    // One rectangle for each visible grid cell, indexed from StartPage.
                    var pageBounds = new Rectangle[Rows*Columns];
                    var offset = Point.Empty;
                    var maxRowHeightPixels = 0;
                    try
                    {
                        // Paint all visible page images
                        for (int row = 0; row < Rows; row++)
                        {
                            offset.X = 0;
                            // Each row starts below the tallest page seen so far multiplied by the
                            // row number.
                            offset.Y = maxRowHeightPixels*row;
                            for (int column = 0; column < Columns; column++)
                            {
                                int index = StartPage + column + row*Columns;
                                if (index < pageInfo.Length)
                                {
                                    Size pagePhysicalSize = pageInfo[index].PhysicalSize;

                                    // Compute the zoom factor, optionally to fit one page in the client area
                                    if (autoZoom)
                                    {
                                        // Сонгогдсон page-н зурагны хэмжээ болон цонхны хэмжээг харьцуулан магнифаи хийж байна
                                        var hratio = (double) (clientSize.Width - passpartout*(Columns + 1))/(Columns*pagePhysicalSize.Width);
                                        // Example: client width 833, one column and a page 850
                                        // wide give (833 - 20) / 850 ≈ 0.956. The smaller of the
                                        // horizontal and vertical ratios is kept, so the page fits
                                        // both ways.
                                        var vratio = (double) (clientSize.Height - passpartout*(Rows + 1))/(Rows*pagePhysicalSize.Height);
                                        zoom = Math.Min(hratio, vratio);
                                    }

                                    // Image size stays in physical units and is converted to
                                    // pixels for placement.
                                    imageSize = new Size((int) (zoom*pagePhysicalSize.Width), (int) (zoom*pagePhysicalSize.Height));
                                    var pageSizePixels = PhysicalToPixels(new Point(imageSize), screendpi);

                                    int left = location.X + passhorz*(column + 1) + offset.X,
                                        top = location.Y + passvert*(row + 1) + offset.Y;
                                    offset.X += pageSizePixels.X;
                                    maxRowHeightPixels = Math.Max(maxRowHeightPixels, pageSizePixels.Y);
                                    // Subtracting StartPage turns the document page index into the
                                    // cell slot, starting at 0.
                                    pageBounds[index - StartPage] = new Rectangle(left, top, pageSizePixels.X, pageSizePixels.Y);

                                    // Exclude page area from clip
                                    pevent.Graphics.ExcludeClip(pageBounds[index - StartPage]);
                                }
                            }
                        }

                        // Draw background
                        pevent.Graphics.FillRectangle(shadowBrush, ClientRectangle);
                    }
                    finally
                    {
                        // Restored even if layout throws, so later drawing is not clipped to the
                        // page gaps.
                        pevent.Graphics.Clip = oldClip;
                    }

                    // page border
                    for (int i = 0; i < pageBounds.Length; i++)
                    {
                        // Cells after the last page hold empty rectangles and are not drawn.
                        if (i + StartPage >= pageInfo.Length)
                        {
                            break;
                        }

                        Rectangle bound = pageBounds[i];
                        pevent.Graphics.DrawRectangle(Pens.Black, bound);

                        // Fills the page with ForeColor before its image is drawn over it.
                        pevent.Graphics.FillRectangle(new SolidBrush(ForeColor), bound);

                        // The image goes one pixel inside the outer border.
                        bound.Inflate(-1, -1);
                        if (pageInfo[i + StartPage].Image != null)
                        {
                            pevent.Graphics.DrawImage(pageInfo[i + StartPage].Image, bound);
                        }

                        // Shrinks the rectangle by one because DrawRectangle covers width + 1 and
                        // height + 1 pixels; this keeps the inner border inside the image area.
                        bound.Width -= 1;
                        bound.Height -= 1;
                        pevent.Graphics.DrawRectangle(Pens.Black, bound);
                    }
                }
            }

            base.OnPaint(pevent);
        }

        #region Координатын тооцоолол хийдэг

        private static Point PhysicalToPixels(Point physical, Point dpi)
        {
            return new Point(PhysicalToPixels(physical.X, dpi.X), PhysicalToPixels(physical.Y, dpi.Y));
        }

        private static Size PhysicalToPixels(Size physicalSize, Point dpi)
        {
            return new Size(PhysicalToPixels(physicalSize.Width, dpi.X), PhysicalToPixels(physicalSize.Height, dpi.Y));
        }

        private static int PhysicalToPixels(int physicalSize, int dpi)
        {
            // Physical units are hundredths of an inch. For example, 850 at 96 dpi gives (int)(850
            // × 96 / 100.0) = 816 px, with the fraction truncated.
            return (int) (physicalSize*dpi/100.0);
        }

        private static Point PixelsToPhysical(Point pixels, Point dpi)
        {
            return new Point(PixelsToPhysical(pixels.X, dpi.X), PixelsToPhysical(pixels.Y, dpi.Y));
        }

        private static Size PixelsToPhysical(Size pixels, Point dpi)
        {
            return new Size(PixelsToPhysical(pixels.Width, dpi.X), PixelsToPhysical(pixels.Height, dpi.Y));
        }

        private static int PixelsToPhysical(int pixels, int dpi)
        {
            // Inverse of PhysicalToPixels, also truncated, so converting there and back can lose a
            // unit.
            return (int) (pixels*100.0/dpi);
        }

        #endregion Координатын тооцоолол хийдэг
    }
}
