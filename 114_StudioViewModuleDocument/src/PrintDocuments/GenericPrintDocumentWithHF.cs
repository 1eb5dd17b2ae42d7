using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;

namespace Studio.View.Module.Document
{
    /// <summary>
    /// Prints a collection row by row between a header and a footer on every page. Subclasses set
    /// Data in OnBeginPrint, draw the header and footer, and print one item per PrintRow call,
    /// advancing mCurrentRow by the rows they use.
    /// </summary>
    public abstract class GenericPrintDocumentWithHF<TCollection, TItem> : PrintDocument
        where TCollection : class, ICollection<TItem>
    {
        protected PrintArea mHeader = new PrintArea(5);
        protected PrintArea mBody = new PrintArea(0);
        protected PrintArea mFooter = new PrintArea(1);

        protected Font mFontTitle = new Font("Tahoma", 12f, FontStyle.Bold);
        protected Font mFontHeader = new Font("Tahoma", 8f, FontStyle.Regular);
        protected Font mFontBody = new Font("Tahoma", 8f, FontStyle.Regular);
        protected Font mFontFooter = new Font("Tahoma", 7f, FontStyle.Italic);

        protected int mPageNumber;
        protected DateTime mPrintDateTime = DateTime.Now;
        protected int mIdent;
        protected int mCurrentRow;

        private IEnumerator<TItem> mItems;
        private bool mItemPending;

        public TCollection Data { get; set; }

        public int RowHeight { get; set; } = 17;

        /// <summary>
        /// True when the user chose to print the selection only.
        /// </summary>
        public bool PrintSelection
        {
            get { return PrinterSettings.PrintRange == PrintRange.Selection; }
        }

        protected abstract void PrintHeader(Graphics graph);

        protected abstract void PrintFooter(Graphics graph);

        protected abstract bool PrintRow(Graphics graph, TItem item);

        protected override void OnBeginPrint(PrintEventArgs e)
        {
            base.OnBeginPrint(e);
            mPageNumber = 0;
            mItems = Data == null ? null : Data.GetEnumerator();
            mItemPending = mItems != null && mItems.MoveNext();
        }

        protected override void OnPrintPage(PrintPageEventArgs e)
        {
            base.OnPrintPage(e);
            mPageNumber++;

            Rectangle page = e.MarginBounds;
            int headerHeight = mHeader.Rows * RowHeight;
            int footerHeight = mFooter.Rows * RowHeight;
            mHeader.Bounds = new Rectangle(page.Left, page.Top, page.Width, headerHeight);
            mFooter.Bounds = new Rectangle(page.Left, page.Bottom - footerHeight, page.Width, footerHeight);
            mBody.Bounds = new Rectangle(page.Left, page.Top + headerHeight, page.Width, Math.Max(RowHeight, page.Height - headerHeight - footerHeight));
            mBody.Rows = mBody.Bounds.Height / RowHeight;

            PrintHeader(e.Graphics);
            PrintFooter(e.Graphics);

            mCurrentRow = 0;
            // An item is printed when at least one row is free; the page always takes one item so
            // printing moves on.
            while (mItemPending && (mCurrentRow == 0 || mCurrentRow < mBody.Rows))
            {
                if (!PrintRow(e.Graphics, mItems.Current))
                    break;
                mItemPending = mItems.MoveNext();
            }

            e.HasMorePages = mItemPending;
        }

        protected override void OnEndPrint(PrintEventArgs e)
        {
            if (mItems != null)
                mItems.Dispose();
            mItems = null;
            base.OnEndPrint(e);
        }
    }
}
