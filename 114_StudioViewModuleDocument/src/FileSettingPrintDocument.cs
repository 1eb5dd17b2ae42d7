/*
 * Prints a settings file report as pages with a header and footer, drawing one line per tree node
 * supplied by the settings view. The constructor captures the view and its image list, and
 * OnBeginPrint fetches the rows from the view and stamps the print time before handing over to the
 * base class. PrintHeader, PrintFooter and PrintRow are overrides that draw into the header,
 * footer and body areas. They rely on the row height, fonts, page number and current row counter
 * held by the base class.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Collections.Generic;
using System.Windows.Forms;

using Melrovex.Globalization;

using Studio.View.Library.Print;
using Studio.View.Library.Classes;
using Melrovex.TLV.Tree;

namespace Studio.View.Module.Document
{
    public class FileSettingPrintDocument : GenericPrintDocumentWithHF<ICollection<TreeNodeAdv>, TreeNodeAdv>
    {
        string mDeviceModel;

        ISettingsDocumentView mView;
        ImageList mImgList;
        public FileSettingPrintDocument(string fileName, string deviceModel, ISettingsDocumentView view)
            : base()
        {
            mDeviceModel = deviceModel;
            mView = view;
            mImgList = mView.DataImageList;
            DocumentName = fileName;
        }

        protected override void OnBeginPrint(PrintEventArgs e)
        {
            // Recording the time once per print job keeps the same timestamp on every page header
            // of that job.
            mPrintDateTime = DateTime.Now;
            // Rows are requested with the negation of PrintSelection; if that yields nothing, the
            // request is repeated with true (the argument used when PrintSelection is false), so
            // an empty result falls back to the other request.
            Data = mView.GetDataForPrint(!PrintSelection);
            if (Data == null || Data.Count == 0)

                Data = mView.GetDataForPrint(true);
            base.OnBeginPrint(e);
        }

        protected override void PrintHeader(Graphics graph)
        {
            Bitmap bmp = Document.Properties.Resources.fennoza;
            bmp.MakeTransparent();
            // The logo fills a square four rows tall at the header's top-left, and every text line
            // starts 5 units to its right; with RowHeight 20 the square is 80 wide and text starts
            // at offset 85.
            Rectangle rect = new Rectangle(mHeader.Bounds.Left, mHeader.Bounds.Top, 4 * RowHeight, 4 * RowHeight);
            graph.DrawImage(bmp, rect);

            PrintTools.DrawText(graph, mHeader, rect.Width + 5, 0, RowHeight, "Tortenor Studio", TextFormatFlags.Default, Brushes.Black, mFontTitle);
            // This is on the same row as the title but right-aligned, so the page number sits at
            // the right edge of row 0.
            PrintTools.DrawText(graph, mHeader, rect.Width + 5, 0, RowHeight, LanguageResources.GetString("Page") + ": " + mPageNumber.ToString(), TextFormatFlags.Right, Brushes.Black, mFontHeader);
            PrintTools.DrawText(graph, mHeader, rect.Width + 5, 1, RowHeight, LanguageResources.GetString("SettingsFileReport"), TextFormatFlags.Default, Brushes.Black, mFontHeader);
            PrintTools.DrawText(graph, mHeader, rect.Width + 5, 2, RowHeight, LanguageResources.GetString("File") + ": " + DocumentName, TextFormatFlags.Default, Brushes.Black, mFontHeader);
            // Row 3 holds only the print time when no device model is known; otherwise the model
            // is drawn left-aligned and the time right-aligned on that same row.
            if (string.IsNullOrEmpty(mDeviceModel))
                PrintTools.DrawText(graph, mHeader, rect.Width + 5, 3, RowHeight, LanguageResources.GetString("PrintedOn") + ": " + mPrintDateTime.ToString(), TextFormatFlags.Default, Brushes.Black, mFontHeader);
            else
            {
                PrintTools.DrawText(graph, mHeader, rect.Width + 5, 3, RowHeight, LanguageResources.GetString("DeviceModel") + ": " + mDeviceModel, TextFormatFlags.Default, Brushes.Black, mFontHeader);
                PrintTools.DrawText(graph, mHeader, rect.Width + 5, 3, RowHeight, LanguageResources.GetString("PrintedOn") + ": " + mPrintDateTime.ToString(), TextFormatFlags.Right, Brushes.Black, mFontHeader);
            }
            // The separator sits at row 4, just below the four text rows and the logo.
            PrintTools.DrawLine(graph, mHeader, 4, RowHeight, Pens.LightGray, TextFormatFlags.HorizontalCenter);
        }

        protected override void PrintFooter(Graphics graph)
        {
            PrintTools.DrawLine(graph, mFooter, 0, RowHeight, Pens.LightGray, TextFormatFlags.Default);
            PrintTools.DrawText(graph, mFooter, 0, 0, RowHeight, String.Format("- {0} -", LanguageResources.GetString("SettingsFileReport")), TextFormatFlags.HorizontalCenter, Brushes.Gray, mFontFooter);
        }

        protected override Boolean PrintRow(Graphics graph, TreeNodeAdv evt)
        {
            // Null input returns true without drawing anything or advancing mCurrentRow.
            if (evt == null || graph == null)
                return true;

            //- In Setting document settings view print layout new requirement
            // hence updating print description with index too with below changes
            string sText = string.Empty;
            Image image = null;

            SettingsDocumentBaseItem baseItem = evt.Tag as SettingsDocumentBaseItem;
            // Group rows show the name after a leading space and take image 4 when expanded or
            // image 3 when collapsed.
            if (baseItem is SettingsDocumentGroupItem)
            {
                sText = String.Format(" {0}", baseItem.Name);

                // Requiring more than four images guarantees that index 4, the higher of the two
                // used, exists.
                if (mImgList != null && 4 < mImgList.Images.Count)
                {
                    if (evt.IsExpanded)
                        image = mImgList.Images[4];
                    else
                        image = mImgList.Images[3];
                }
            }
            else
            {
                //- In Setting document settings view print layout new requirement
                // hence updating print description with index too.
                sText = String.Format("{0}: {1}:\t{2}", baseItem.Address, baseItem.Name, baseItem.Value);
                // An icon is drawn only when IconIdx is a valid index into the list; negative or
                // too large values leave the row without an image.
                if (mImgList != null && baseItem.IconIdx >= 0 && baseItem.IconIdx < mImgList.Images.Count)
                {
                    image = mImgList.Images[baseItem.IconIdx];
                }
            }

            if (String.IsNullOrEmpty(sText))
                return true;
            // Image and text share one row: the image sits at the node's indent, in steps of 17
            // units, and the text one step further; for example, mIdent 0 and Level 2 put the
            // image at 34 and the text at 51.
            if (image != null)
                PrintTools.DrwaImage(graph, mBody, (mIdent + evt.Level) * 17, mCurrentRow, RowHeight, image);


            // mCurrentRow advances only after the text is drawn, so each printed node takes
            // exactly one row.
            PrintTools.DrawText(graph, mBody, (mIdent + evt.Level + 1) * 17, mCurrentRow++, RowHeight, sText, TextFormatFlags.Default, Brushes.Black, UIHelper.ProturaFont);

            return true;
        }
    }
}
