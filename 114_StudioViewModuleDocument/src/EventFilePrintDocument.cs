/*
 * Prints an events tree as a paged report in which each node becomes a "Parameter: Value" line
 * indented by its depth, with the item's icon in the column before the text. OnBeginPrint picks
 * the nodes from the view before the base class starts paging. The header and footer overrides
 * draw the logo, titles, page number, file, device model and print date.
 */
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Studio.View.Library.Print;
using Studio.View.Module.Document.EventsDocument;
using Studio.View.Module.Document.Properties;

namespace Studio.View.Module.Document
{
    public class EventFilePrintDocument : GenericPrintDocumentWithHF<System.Collections.Generic.ICollection<TreeNodeAdv>, TreeNodeAdv>
    {
        /// <summary>
        /// One static font is shared by every instance; a fixed-width face keeps the printed values
        /// lined up.
        /// </summary>
        private static Font MainFont = new Font("Courier New", 8, FontStyle.Regular);
        string mDeviceModel;

        IDocumentEventsView mView;

        public EventFilePrintDocument(string fileName, string deviceModel, IDocumentEventsView view)
        {
            mDeviceModel = deviceModel;
            mView = view;
            DocumentName = fileName;
        }

        protected override bool PrintRow(Graphics graph, TreeNodeAdv evt)
        {
            // A missing node or missing graphics prints nothing but is still reported as handled.
            if (evt == null || graph == null)
                return true;

            string text = string.Empty;
            BaseItem item = evt.Tag as BaseItem;
            text = string.Format("{0}: {1}", item.Parameter, item.Value);

            if (!string.IsNullOrEmpty(text))
            {
                if (item.Icon != null)
                {
                    // Each depth level shifts the output by 19 units: with mIdent 1 and Level 2,
                    // the icon sits at 57 and the text at 76.
                    PrintTools.DrwaImage(graph, mBody, (mIdent + evt.Level) * 19, mCurrentRow, RowHeight, item.Icon);
                }

                // Only drawn text advances mCurrentRow, so the icon shares the row of its text.
                PrintTools.DrawText(graph, mBody, (mIdent + evt.Level + 1) * 19, mCurrentRow++, RowHeight,
                    text, TextFormatFlags.Default, Brushes.Black, MainFont);
            }

            return true;
        }


        protected override void OnBeginPrint(PrintEventArgs e)
        {
            // The argument is the inverse of PrintSelection. A null or empty result is retried
            // with true so the report is not left without rows.
            Data = mView.GetDataForPrint(!PrintSelection);
            if (Data == null || Data.Count == 0)
            {
                Data = mView.GetDataForPrint(true);
            }

            base.OnBeginPrint(e);
        }

        protected override void PrintHeader(Graphics graph)
        {
            Bitmap fennoza = Resources.fennoza;
            fennoza.MakeTransparent();
            Rectangle logoRect = new Rectangle(
                mHeader.Bounds.Left,
                mHeader.Bounds.Top,
                4 * RowHeight,
                4 * RowHeight);
            graph.DrawImage(fennoza, logoRect);

            // The parentheses hold the lower-case selected-data label when a selection is printed
            // and stay empty otherwise.
            string printMode = string.Format("{0}: {1} ({2})",
                LanguageResources.GetString("File"), DocumentName, PrintSelection ? LanguageResources.GetString("SelectedData").ToLower() : string.Empty);

            PrintTools.DrawText(graph, mHeader, logoRect.Width + 5, 0, RowHeight, "Tortenor Studio",
                TextFormatFlags.Default, Brushes.Black, mFontTitle);

            PrintTools.DrawText(graph, mHeader, logoRect.Width + 5, 0, RowHeight,
                LanguageResources.GetString("Page") + ": " + mPageNumber.ToString(),
                TextFormatFlags.Right, Brushes.Black, mFontHeader);

            PrintTools.DrawText(graph, mHeader, logoRect.Width + 5, 1, RowHeight, LanguageResources.GetString("EventsReport"),
                TextFormatFlags.Default, Brushes.Black, mFontHeader);

            PrintTools.DrawText(graph, mHeader, logoRect.Width + 5, 2, RowHeight, printMode,
                TextFormatFlags.Default, Brushes.Black, mFontHeader);

            // Header row 3 holds either the print date alone, or the device model on the left with
            // the date right-aligned on the same row.
            if (string.IsNullOrEmpty(mDeviceModel))
            {
                PrintTools.DrawText(graph, mHeader, logoRect.Width + 5, 3, RowHeight,
                    LanguageResources.GetString("PrintedOn") + ": " + mPrintDateTime.ToString(),
                    TextFormatFlags.Default, Brushes.Black, mFontHeader);
            }
            else
            {
                PrintTools.DrawText(graph, mHeader, logoRect.Width + 5, 3, RowHeight,
                    LanguageResources.GetString("DeviceModel") + ": " + mDeviceModel,
                    TextFormatFlags.Default, Brushes.Black, mFontHeader);

                PrintTools.DrawText(graph, mHeader, logoRect.Width + 5, 3, RowHeight,
                    LanguageResources.GetString("PrintedOn") + ": " + mPrintDateTime.ToString(),
                    TextFormatFlags.Right, Brushes.Black, mFontHeader);
            }
            // Separator drawn at row 4, under the four text rows.
            PrintTools.DrawLine(graph, mHeader, 4, RowHeight, Pens.LightGray, TextFormatFlags.HorizontalCenter);
        }

        protected override void PrintFooter(Graphics graph)
        {
            // A light line and the centered gray report title make up the footer.
            PrintTools.DrawLine(graph, mFooter, 0, RowHeight, Pens.LightGray, TextFormatFlags.Default);
            PrintTools.DrawText(graph, mFooter, 0, 0, RowHeight, string.Format("- {0} -", LanguageResources.GetString("EventsReport")),
                TextFormatFlags.HorizontalCenter, Brushes.Gray, mFontFooter);
        }
    }
}
