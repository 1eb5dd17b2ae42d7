/*
 * Print document for a DNP3 file report, laid out as one row per tree node taken from the view.
 * Before printing it fixes the print time and fetches the nodes; each page then gets a header with
 * a logo, page number, file name, optional device model and print time, a centred footer title,
 * and body rows indented by tree level with the node's icon and text.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using Melrovex.Globalization;
using Melrovex.TreeListView;
using Studio.View.Library;
using Studio.View.Library.Print;
using Studio.View.Module.Document.Properties;

namespace Studio.View.Module.Document
{
    public class FileDnp3PrintDocument : GenericPrintDocumentWithHF<ICollection<TreeListNode>, TreeListNode>
    {
        private string mDeviceModel;
        private IDocumentDNP3View mView;

        public FileDnp3PrintDocument(string fileName, string deviceModel, IDocumentDNP3View view)
            : base()
        {
            mDeviceModel = deviceModel;
            mView = view;
            DocumentName = fileName;
        }

        /// <summary>
        /// Fixes the print time once so every page header shows the same value, then asks the view
        /// for the rows to print.
        /// </summary>
        protected override void OnBeginPrint(PrintEventArgs e)
        {
            mPrintDateTime = DateTime.Now;
            Data = mView.GetDataForPrint(!PrintSelection);
            // If the first request yields no rows, the rows are requested again with true.
            if (Data == null || Data.Count == 0)
            {
                Data = mView.GetDataForPrint(true);
            }

            base.OnBeginPrint(e);
        }

        protected override void PrintHeader(Graphics graph)
        {
            Bitmap bmpFENNOZA = Resources.fennoza;
            bmpFENNOZA.MakeTransparent();

            // The logo is a square four rows high; every header line starts 5 units to the right
            // of it.
            Rectangle rectDraw = new Rectangle(mHeader.Bounds.Left, mHeader.Bounds.Top, (4 * RowHeight), (4 * RowHeight));
            graph.DrawImage(bmpFENNOZA, rectDraw);
            PrintTools.DrawText(graph, mHeader, rectDraw.Width + 5, 0, RowHeight, "Tortenor Studio", TextFormatFlags.Default, Brushes.Black, mFontTitle);
            PrintTools.DrawText(graph, mHeader, rectDraw.Width + 5, 0, RowHeight, LanguageResources.GetString("Page") + ": " + mPageNumber.ToString(), TextFormatFlags.Right, Brushes.Black, mFontHeader);
            PrintTools.DrawText(graph, mHeader, rectDraw.Width + 5, 1, RowHeight, LanguageResources.GetString("DNP3FileReport"), TextFormatFlags.Default, Brushes.Black, mFontHeader);
            PrintTools.DrawText(graph, mHeader, rectDraw.Width + 5, 2, RowHeight, LanguageResources.GetString("File") + ": " + this.DocumentName, TextFormatFlags.Default, Brushes.Black, mFontHeader);
            // Without a device model, row 3 holds only the print time; with one, the model is on
            // the left and the time is right-aligned on the same row.
            if (string.IsNullOrEmpty(mDeviceModel))
            {
                PrintTools.DrawText(graph, mHeader, rectDraw.Width + 5, 3, RowHeight, LanguageResources.GetString("PrintedOn") + ": " + mPrintDateTime.ToString(), TextFormatFlags.Default, Brushes.Black, mFontHeader);
            }
            else
            {
                PrintTools.DrawText(graph, mHeader, rectDraw.Width + 5, 3, RowHeight, LanguageResources.GetString("DeviceModel") + ": " + mDeviceModel, TextFormatFlags.Default, Brushes.Black, mFontHeader);
                PrintTools.DrawText(graph, mHeader, rectDraw.Width + 5, 3, RowHeight, LanguageResources.GetString("PrintedOn") + ": " + mPrintDateTime.ToString(), TextFormatFlags.Right, Brushes.Black, mFontHeader);
            }
            // A separator line is drawn under the four header rows, at row 4.
            PrintTools.DrawLine(graph, mHeader, 4, RowHeight, Pens.LightGray, TextFormatFlags.HorizontalCenter);
        }

        protected override void PrintFooter(Graphics graph)
        {
            PrintTools.DrawLine(graph, mFooter, 0, RowHeight, Pens.LightGray, TextFormatFlags.Default);
            PrintTools.DrawText(graph, mFooter, 0, 0, RowHeight, string.Format("- {0} -", LanguageResources.GetString("DNP3FileReport")), TextFormatFlags.HorizontalCenter, Brushes.Gray, mFontFooter);
        }

        protected override bool PrintRow(Graphics graph, TreeListNode evt)
        {
            string strMessage = string.Empty;

            if (evt != null)
            {
                strMessage = string.Format("{0}", evt.SubItems[0].Text);
            }

            int lineCount = 1;
            // Indentation is 17 units per level, the icon at (mIdent + Level) * 17 and the text
            // one step further. With mIdent 0 and level 2 the text starts at 51, so a message
            // wider than the body width minus 51 gets a double-height row.
            if ((int)graph.MeasureString(strMessage, evt.Font).Width + ((mIdent + evt.Level + 1) * 17) > mBody.Bounds.Width)
            {
                lineCount = 2;
            }

            // Search Image.
            ImageList iml = evt.ImageList;
            // Walks up the parents until one has an image list, so child nodes use the icons of
            // their nearest ancestor's list.
            for (TreeListNode parent = evt.Parent; iml == null && parent != null; iml = parent.ImageList, parent = parent.Parent) { }
            if (iml != null)
            {
                PrintTools.DrwaImage(graph, mBody, (mIdent + evt.Level) * 17, mCurrentRow, RowHeight, iml.Images[evt.ImageIndex]);
            }

            Brush brText = Brushes.Black;
            // Nodes shown in gray text in the tree are printed in gray as well.
            if (evt.ForeColor == SystemColors.GrayText)
            {
                brText = Brushes.Gray;
            }

            int lineHeight = RowHeight;
            if (lineCount > 1)
            {
                lineHeight *= 2;
            }

            PrintTools.DrawText(graph, mBody, (mIdent + evt.Level + 1) * 17, mCurrentRow, lineHeight, strMessage, TextFormatFlags.Default, brText, evt.Font);
            // The row counter moves by one or two to match the height used, and the row is always
            // reported as printed.
            mCurrentRow += lineCount;
            return true;
        }

    }
}
