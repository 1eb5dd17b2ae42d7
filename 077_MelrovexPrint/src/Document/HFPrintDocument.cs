/*
 * Splits each printed page into header, body and footer bands inside the page margins and calls
 * the abstract printer for each band with its width and height. The page's Graphics is wrapped in
 * a GraphicsProxy and published through PrintContext while the page is drawn, then cleared. Only
 * the body decides whether more pages follow.
 */
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using Melrovex.Print.Utills;

namespace Melrovex.Print.Document
{
    public abstract class HFPrintDocument: BasePrintDocument
    {
        #region Properties

        private int mHeaderHeight = 100;
        public int HeaderHeight
        {
            get {return mHeaderHeight;}
            set
            {
                // Values of zero or less are ignored, and the previous height is kept.
                if(value > 0)
                    mHeaderHeight = value;
            }
        }
        
        private int mFooterHeight = 100;
        public int FooterHeight
        {
            get { return mFooterHeight; }
            set
            {
                if(value > 0)
                    mFooterHeight = value;
            }
        }
        
        private Padding mSectionMargin = new Padding(0, 0, 0, 5);
        public Padding SectionMargin{get {return mSectionMargin;} set {mSectionMargin = value;}}
        
        private int mPageNumber;
        /// <summary>
        /// Номер страницы
        /// </summary>
        public int PageNumber
        {
            get {return mPageNumber;}
        }
        #endregion Properties

        #region Fields
        #endregion Fields

        #region Constructors

        protected HFPrintDocument(){}
        #endregion Constructors

        #region Methods
        protected abstract void PrintFooter(SectionDescription sectionDescription);
        protected abstract void PrintHeader(SectionDescription sectionDescription);
        protected abstract bool PrintBody(SectionDescription sectionDescription);
        
        protected override void OnBeginPrint(PrintEventArgs e)
        {
            base.OnBeginPrint(e);
            // Pages are numbered from 1 for each job and counted up after every printed page.
            mPageNumber = 1;
        }
        
        protected override void OnPrintPage(PrintPageEventArgs e)
        {
            try
            {
                PrintPageInternal(e);
            }
            finally
            {
                // base.OnPrintPage runs in finally, so PrintPage handlers are raised after the
                // bands are drawn even if drawing throws.
                base.OnPrintPage(e);
            }
        }
        
        private void PrintPageInternal(PrintPageEventArgs e)
        {
            // e.Graphics belongs to the print controller and stays valid for PrintPage handlers.
            GraphicsProxy proxy = new GraphicsProxy(e.Graphics);
            {
                PrintContext.GraphicsProxy = proxy;
                // The context also needs the PageSettings stored in OnQueryPageSettings for this
                // page; if they are missing, nothing is drawn and HasMorePages stays false.
                if(PrintContext.IsInitialized)
                {
                    proxy.AddTransformation(new Point(e.MarginBounds.X, e.MarginBounds.Y));
					PrintHeader(new SectionDescription(e.MarginBounds.Width, HeaderHeight));
					proxy.RemoveLastTransformation();
					
					// Example: margin bounds starting at y 100 and 900 high, with header 110 and
					// footer 30, put the header at 100, the body at 210 with 760 rows, and the
					// footer at 970.
					int height = e.MarginBounds.Height - FooterHeight - HeaderHeight;
					proxy.AddTransformation(new Point(e.MarginBounds.X, HeaderHeight + e.MarginBounds.Y));
					
					e.HasMorePages = PrintBody(new SectionDescription(e.MarginBounds.Width, height));
					proxy.RemoveLastTransformation();

					proxy.AddTransformation(new Point(e.MarginBounds.X, e.MarginBounds.Y + e.MarginBounds.Height - FooterHeight));
					PrintFooter(new SectionDescription(e.MarginBounds.Width, FooterHeight));
					proxy.RemoveLastTransformation();
					mPageNumber++;
                }
            }
            // Cleared after the page is drawn so no component keeps the stale graphics.
            PrintContext.Clear();
        }
        #endregion Methods
    }
}
