/*
 * Prints a report that compares two settings files. Before printing, it pulls the rows from the
 * compare view. The PrintHeader, PrintRow and PrintFooter overrides then draw the pages. The
 * header shows a logo, the title, the page number, the two file names from the presenter and the
 * print time, followed by a column heading built from the first row's visible columns. Each row
 * becomes one line of fixed-width fields padded by TabString and drawn in a small monospaced font,
 * so the heading and the rows line up character for character.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using Studio.View.Library.Print;
using System.Text;
using System.IO;
using Melrovex.Globalization;
using Studio.View.Module.Document.Properties;

namespace Studio.View.Module.Document
{
    public class ComparePrintDocument : GenericPrintDocumentWithHF<ICollection<DataGridViewRow>, DataGridViewRow>
    {
        #region Private members

        private IDocumentCompareView mView;
        private DocumentComparePresenter mPresenter;
        /// <summary>
        /// Horizontal step for each indent level: the row image is drawn at mIdent * 17 and the
        /// text one step further right.
        /// </summary>
        private static readonly int IDENT = 17;
        // Data column indexes
        private const int TYPE_IDX = 0;
        private const int ADDRESS_IDX = 1;
        private const int GROUPNAME_IDX = 2;
        private const int F1TEXT_IDX = 3;
        private const int F1STATE_IDX = 4; // Enabled, disabled, not supported, invalid, ...
        private const int F1VALUE_IDX = 5;
        private const int F2TEXT_IDX = 6;
        private const int F2STATE_IDX = 7; // Enabled, disabled, not supported, invalid, ...
        private const int F2VALUE_IDX = 8;
        #endregion

        #region Constructor

        public ComparePrintDocument(IDocumentCompareView view, DocumentComparePresenter presenter)
        {
            this.mView = view;
            this.mPresenter = presenter;
            // Nine header rows are reserved; PrintHeader draws on rows 0 to 6.
            mHeader.Rows = 9;
            this.DocumentName = Melrovex.Globalization.LanguageResources.GetString("SettingsFilesComparisonReport");
            // Settings comparison report font size set to 6 in order to improve readability
            mFontBody = new Font("Courier New", 6f, FontStyle.Regular);
        }
        #endregion

        #region Abstract inherit members implementation
        protected override void OnBeginPrint(PrintEventArgs e)
        {
            // The finally block makes base.OnBeginPrint run even when fetching the rows throws.
            try
            {
                // Passes true to the view when PrintSelection is false. Data has to be set here
                // because PrintTableHeader reads it when drawing the header.
                Data = mView.GetDataForPrint(PrintSelection == false);
            }
            finally
            {
                base.OnBeginPrint(e);
            }
        }

        // prints one DataGridViewRow: the type image of the first cell followed by the visible columns
        protected override bool PrintRow(Graphics graph, DataGridViewRow evt)
        {
            // NOTE: if more data will need to be printed, add here
            string str = string.Empty;
            // A null row leaves str empty, so nothing is drawn and the row counter does not
            // advance.
            if (null != evt)
            {
                StringBuilder sb = new StringBuilder();
                // The widths 8, 20, 20, 15, 40, 40, 15 and 20 match those in PrintTableHeader, so
                // the body lines up under the heading. Every visible cell needs a non-null Value,
                // because ToString is called on it.
                if (evt.Cells[ADDRESS_IDX].Visible)
                {
                    sb.Append(TabString(evt.Cells[ADDRESS_IDX].Value.ToString(), 8));
                }
                if (evt.Cells[GROUPNAME_IDX].Visible)
                {
                    sb.Append(TabString(evt.Cells[GROUPNAME_IDX].Value.ToString(), 20));
                }
                if (evt.Cells[F1TEXT_IDX].Visible)
                {
                    sb.Append(TabString(evt.Cells[F1TEXT_IDX].Value.ToString(), 20));
                }
                if (evt.Cells[F1STATE_IDX].Visible)
                {
                    sb.Append(TabString(evt.Cells[F1STATE_IDX].Value.ToString(), 15));
                }
                if (evt.Cells[F1VALUE_IDX].Visible)
                {
                    sb.Append(TabString(evt.Cells[F1VALUE_IDX].Value.ToString(), 40));
                }
                if (evt.Cells[F2TEXT_IDX].Visible)
                {
                    sb.Append(TabString(evt.Cells[F2TEXT_IDX].Value.ToString(), 40));
                }
                if (evt.Cells[F2STATE_IDX].Visible)
                {
                    sb.Append(TabString(evt.Cells[F2STATE_IDX].Value.ToString(), 15));
                }
                if (evt.Cells[F2VALUE_IDX].Visible)
                {
                    sb.Append(TabString(evt.Cells[F2VALUE_IDX].Value.ToString(), 20));
                }
                str = sb.ToString();
            }
            // A row with no visible data columns prints nothing and leaves mCurrentRow unchanged.
            if (string.IsNullOrEmpty(str) == false)
            {
                PrintTools.DrwaImage(graph, mBody, mIdent * IDENT, mCurrentRow, RowHeight, evt.Cells[TYPE_IDX].Value as Image);
                // The post-increment moves to the next body line only after both the image and the
                // text have used the current one.
                PrintTools.DrawText(graph, mBody, (mIdent + 1) * IDENT, mCurrentRow++, RowHeight, str, TextFormatFlags.Default, Brushes.Black, mFontBody);
            }
            // Returning true for every row, including null or empty ones, lets printing continue
            // through the whole collection.
            return true; // alwais continue
        }

        protected override void PrintHeader(Graphics graph)
        {
            Bitmap bmp = Studio.View.Module.Document.Properties.Resources.fennoza;
            bmp.MakeTransparent();
            // The logo is scaled into a square four rows high; all header text starts 5 units to
            // the right of it.
            Rectangle r = new Rectangle(mHeader.Bounds.Left, mHeader.Bounds.Top, 4 * RowHeight, 4 * RowHeight);
            graph.DrawImage(bmp, r);

            PrintTools.DrawText(graph, mHeader, r.Width + 5, 0, RowHeight, "Tortenor Studio", TextFormatFlags.Default, Brushes.Black, mFontTitle);
            // The page number shares row 0 with the product title but is right-aligned.
            PrintTools.DrawText(graph, mHeader, r.Width + 5, 0, RowHeight, string.Format("{0}: {1}", LanguageResources.GetString("Page"), mPageNumber.ToString()), TextFormatFlags.Right, Brushes.Black, mFontHeader);
            PrintTools.DrawText(graph, mHeader, r.Width + 5, 1, RowHeight, LanguageResources.GetString("SettingsFilesComparisonReport"), TextFormatFlags.Default, Brushes.Black, mFontHeader);
            PrintTools.DrawText(graph, mHeader, r.Width + 5, 2, RowHeight, string.Format("{0} 1: {1}", LanguageResources.GetString("File"), Path.GetFileName(mPresenter.ProxyA.Path)), TextFormatFlags.Default, Brushes.Black, mFontHeader);
            PrintTools.DrawText(graph, mHeader, r.Width + 5, 3, RowHeight, string.Format("{0} 2: {1}", LanguageResources.GetString("File"), Path.GetFileName(mPresenter.ProxyB.Path)), TextFormatFlags.Default, Brushes.Black, mFontHeader);

            PrintTools.DrawText(graph, mHeader, r.Width + 5, 4, RowHeight, string.Format("{0}: {1}", LanguageResources.GetString("PrintedOn"), mPrintDateTime.ToString()), TextFormatFlags.Default, Brushes.Black, mFontHeader);

            // Row 5 holds a light separator and row 6 the column heading, which is followed by
            // another line.
            PrintTools.DrawLine(graph, mHeader, 5, RowHeight, Pens.LightGray, TextFormatFlags.HorizontalCenter);
            string tableHeader = PrintTableHeader(graph);
            // With mIdent set to 1, the heading text starts at (1 + 1) * 17 = 34, the same offset
            // PrintRow uses for row text while mIdent stays 1.
            mIdent = 1;
            PrintTools.DrawText(graph, mHeader, (mIdent + 1) * IDENT, 6, RowHeight, tableHeader, TextFormatFlags.Default, Brushes.Black, mFontBody);
            PrintTools.DrawLine(graph, mHeader, 6, RowHeight);
        }

        // Print the table heading
        private string PrintTableHeader(Graphics graph)
        {
            // Column visibility for the heading follows the first row only. With no rows, a fixed
            // four-column heading is used instead.
            if (Data.Count > 0)
            {
                // ICollection has no indexer, so the rows are copied into an array to reach the
                // first one.
                DataGridViewRow[] arr = new DataGridViewRow[Data.Count];
                Data.CopyTo(arr, 0);
                DataGridViewRow firstRow = arr[0];
                StringBuilder sb = new StringBuilder();
                DataGridViewColumnCollection colCollection = firstRow.DataGridView.Columns;
                if (firstRow.Cells[ADDRESS_IDX].Visible)
                {
                    sb.Append(TabString(colCollection[ADDRESS_IDX].HeaderText, 8));
                }
                if (firstRow.Cells[GROUPNAME_IDX].Visible)
                {
                    sb.Append(TabString(colCollection[GROUPNAME_IDX].HeaderText, 20));
                }
                if (firstRow.Cells[F1TEXT_IDX].Visible)
                {
                    sb.Append(TabString(colCollection[F1TEXT_IDX].HeaderText, 20));
                }
                if (firstRow.Cells[F1STATE_IDX].Visible)
                {
                    sb.Append(TabString(colCollection[F1STATE_IDX].HeaderText, 15));
                }
                if (firstRow.Cells[F1VALUE_IDX].Visible)
                {
                    sb.Append(TabString(colCollection[F1VALUE_IDX].HeaderText, 40));
                }
                if (firstRow.Cells[F2TEXT_IDX].Visible)
                {
                    sb.Append(TabString(colCollection[F2TEXT_IDX].HeaderText, 40));
                }
                if (firstRow.Cells[F2STATE_IDX].Visible)
                {
                    sb.Append(TabString(colCollection[F2STATE_IDX].HeaderText, 15));
                }
                if (firstRow.Cells[F2VALUE_IDX].Visible)
                {
                    sb.Append(TabString(colCollection[F2VALUE_IDX].HeaderText, 20));
                }
                return sb.ToString();
            }
            else
            {
                // Negative alignments left-justify each title: Address is padded to 8 characters
                // and the others to 30, 40 and 40.
                return string.Format("{0,-8:C} {1,-30:C} {2,-40:C} {3,-40:C}",
                    LanguageResources.GetString("Address"),
                    LanguageResources.GetString("File1MenuText"),
                    LanguageResources.GetString("File1Value"),
                    LanguageResources.GetString("File2Value"));
            }
        }

        /// <summary>
        /// Right-pads str with spaces up to the given width; longer strings are kept whole, not
        /// cut. For example, "12" with width 8 becomes "12" plus six spaces, while a 25-character
        /// group name with width 20 stays 25 characters and shifts every later column.
        /// </summary>
        private string TabString(string str, int space)
        {
            StringBuilder sb = new StringBuilder(str);
            if (str.Length < space)
            {
                sb.Append(' ', space-str.Length);
            }
            return sb.ToString();
        }

        // Called after every page printed
        protected override void PrintFooter(Graphics graph)
        {
            // Draws a light gray rule and the report title, centered in gray, on footer row 0.
            PrintTools.DrawLine(graph, mFooter, 0, RowHeight, Pens.LightGray, TextFormatFlags.Default);
            PrintTools.DrawText(graph, mFooter, 0, 0, RowHeight, string.Format("- {0} -", LanguageResources.GetString("SettingsFilesComparisonReport")), TextFormatFlags.HorizontalCenter, Brushes.Gray, mFontFooter);
        }
        #endregion
    }
}
