/*
 * Builds a Word document listing the devices found by a network scan and saves it to disk. The
 * constructor picks the table columns and the header labels from the connection's protocol and
 * port type. PrepareStructures then creates the document, fills the page header and footer, and
 * writes one table row per list item, checking a cancel flag after each row. After
 * PrepareStructures returns true, SaveFile writes the document to the chosen path. Progress and
 * warnings go out through virtual hooks that subclasses can override.
 */
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;
using Syncfusion.DocIO.DLS;
using Studio.Data.Model;
using Studio.Logger;
using System.Collections.Generic;
using System.Drawing;
using Melrovex.Globalization;
using Studio.Data.Model.Configuration;
using Studio.Settings.Properties;
using Studio.Data.Facade.Properties;

namespace Studio.Data.Facade.Settings.Export.Doc
{
    /// <summary>
    /// One instance holds a single document; calling PrepareStructures again replaces Document and
    /// Section.
    /// </summary>
    class DocExporter
    {
        public Syncfusion.DocIO.DLS.WordDocument Document { get; private set; }

        public Syncfusion.DocIO.DLS.IWSection Section { get; private set; }

        /// <summary>
        /// Localized header texts in table order; the count sets the table's column count and how
        /// many subitems are read from each list item.
        /// </summary>
        public List<string> mColumnNames;

        /// <summary>
        /// Set by CancelOperation and read after each data row is written; PrepareStructures clears
        /// it at the start of each run.
        /// </summary>
        internal bool OperationCancelled { get; private set; }

        /// <summary>
        /// Rows written so far in the current run; reset to zero by PrepareStructures.
        /// </summary>
        private int numberOfExportedDevice;

        private int numberOfDeviceToExport;

        /// <summary>
        /// Shown in brackets after the connection type, but only for serial ports.
        /// </summary>
        private string comPortNumber;

        private string mProtocolType;

        private string mPortType;

        private ListView.ListViewItemCollection mDeviceList;

        /// <summary>
        /// Target path for SaveFile and for the cleanup after a cancel; PrepareStructures replaces
        /// this default.
        /// </summary>
        public string mFileName = "ScanNetworkResult.doc";

        private readonly string ArialFontName = "Arial Unicode MS";

        private readonly string TimesNewRomanFontName = "Times New Roman";
      
        private bool mIsPrintVersion;

        private ProtocolTypeEnum protocolType;

        private PortTypeEnum portType;

        private string currentFontName;

        /// <summary>
        /// Column choice, worked through: Courier or IEC 103 gives five columns and Modbus gives
        /// three; a serial or Ethernet port then adds one more, and a modem adds none. So Courier
        /// over Ethernet gives six columns.
        /// </summary>
        public DocExporter(DataConnection connection, string comPort, bool isPrintVersion)
        {
            mColumnNames = new List<string>();

            mIsPrintVersion = isPrintVersion;

            protocolType = (ProtocolTypeEnum)connection.ProtocolType;            

            comPortNumber = comPort;

            // An unmatched protocol adds no columns and leaves mProtocolType null.
            switch ((ProtocolTypeEnum)connection.ProtocolType)
            {
                case ProtocolTypeEnum.Courier:
                    mColumnNames.Add(LanguageResources.GetString("Type"));                   
                    mColumnNames.Add(LanguageResources.GetString("Model"));
                    mColumnNames.Add(LanguageResources.GetString("SerialNumber"));
                    mColumnNames.Add(LanguageResources.GetString("SoftwareReference"));
                    mColumnNames.Add(LanguageResources.GetString("DeviceAddress"));
                    mProtocolType = LanguageResources.GetString("Courier");
                    break;                    
                case ProtocolTypeEnum.Iec103:
                    mColumnNames.Add(LanguageResources.GetString("Type"));
                    mColumnNames.Add(LanguageResources.GetString("Model"));
                    mColumnNames.Add(LanguageResources.GetString("SerialNumber"));
                    mColumnNames.Add(LanguageResources.GetString("SoftwareReference"));
                    mColumnNames.Add(LanguageResources.GetString("DeviceAddress"));
                    mProtocolType = LanguageResources.GetString("IEC_103");
                    break;
                case ProtocolTypeEnum.Modbus:
                    mColumnNames.Add(LanguageResources.GetString("Type"));
                    mColumnNames.Add(LanguageResources.GetString("Model"));
                    mProtocolType = LanguageResources.GetString("Modbus");
                    mColumnNames.Add(LanguageResources.GetString("DeviceAddress"));
                    break;
            }

            portType = connection.PortType;
            switch (connection.PortType)
            {               
                case PortTypeEnum.SerialComPort:
                    mPortType = LanguageResources.GetString("Serial");
                    // Strips ampersands, which WinForms labels use to mark access keys, so the
                    // label text reads cleanly as a column header.
                    mColumnNames.Add(LanguageResources.GetString("BaudRate_PageConnectionSetup").Replace("&", ""));
                    break;                    
                case PortTypeEnum.Ethernet:
                    mPortType = LanguageResources.GetString("Ethernet");
                    mColumnNames.Add(LanguageResources.GetString("DeviceIPAddress").Replace("&", ""));
                    break;
                case PortTypeEnum.Modem:
                    mPortType = LanguageResources.GetString("Modem");
                    break;
            }

            // Polish text uses Times New Roman; every other language uses Arial Unicode MS for all
            // text in the document.
            if (LanguageResources.Language.Equals("pl-PL"))
            {
                currentFontName = TimesNewRomanFontName;
               
            }
            else
            {
                currentFontName = ArialFontName;
            }
        }

        /// <param name="devicesList"> лист полученных устройств</param>
        /// <param name="fileName">full file name</param>
        public bool PrepareStructures(ListView.ListViewItemCollection devicesList, string fileName)
        {
            // The counters, the cancel flag and the list are all reset so that nothing carries
            // over from an earlier run.
            numberOfExportedDevice = 0;
            numberOfDeviceToExport = devicesList.Count;
            OperationCancelled = false;
            mDeviceList = devicesList;
            try
            {
                mFileName = fileName;
                Document = new Syncfusion.DocIO.DLS.WordDocument();
                Section = Document.AddSection();
               
                InsertPageHeaderFooter(Document, Section);
                // The header is built first so it is in place before the table; a false result
                // here means the user cancelled.
                if (InsertPageContent())
                {
                    return true;
                }
               
            }
            catch (Exception ex)
            {
                // IO errors raise a warning first; every exception is logged and then rethrown to
                // the caller.
                ExceptionOnExport(ex);
                throw ex;
            }
            return false;
        }

        /// <summary>
        /// Needs a prior successful PrepareStructures call; any failure, including a missing
        /// Document, is reported as false rather than thrown.
        /// </summary>
        public bool SaveFile()
        {
            try
            {
                Document.Save(mFileName);
            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Called after each data row that was not cancelled; this base version does nothing.
        /// </summary>
        protected virtual void OnProgressChanged()
        {
        }
        protected virtual void OnExportWarning(string message)
        {
        }
       
        /// <summary>
        /// Only IOException produces a user-facing warning, but every exception is logged.
        /// </summary>
        protected void ExceptionOnExport(Exception ex)
        {
            if (ex is IOException)
            {
                OnExportWarning(LanguageResources.GetString("ProcessError"));
            }

            EventLogger.Instance.WriteException(ex);
        }

        /// <summary>
        /// Only sets the flag; the export stops after the row that is in progress is finished.
        /// </summary>
        public void CancelOperation()
        {
            OperationCancelled = true;
        }

        private bool InsertPageContent()
        {
            //  Add a new table in the section,
            Syncfusion.DocIO.DLS.IWTable docTable = Section.Body.AddTable();
            // One header row plus one row per device, so an empty list still yields a header row.
            docTable.ResetCells(mDeviceList.Count + 1, mColumnNames.Count);
            //  Set the table borders type,
            docTable.TableFormat.Borders.BorderType = Syncfusion.DocIO.DLS.BorderStyle.Single;
            docTable.TableFormat.Borders.LineWidth = 1.3f;
            docTable.TableFormat.Borders.Color = Color.FromArgb(1, 105, 190);

            //append header row
            docTable.Rows[0].IsHeader = true;
            // Header cells are bold and have a thicker bottom border (1.5) than the other sides
            // (1.3), which sets them apart from the data.
            for (int letter = 0; letter < mColumnNames.Count; letter++)
            {
                docTable.Rows[0].Cells[letter].AddParagraph()
                    .AppendText(mColumnNames[letter])
                    .CharacterFormat.Font = new Font(currentFontName, 10, FontStyle.Bold);
               
                docTable.Rows[0].Cells[letter].CellFormat.BackColor = Color.White;
                docTable.Rows[0].Cells[letter].CellFormat.Borders.Color = Color.FromArgb(1, 105, 190);
                docTable.Rows[0].Cells[letter].CellFormat.Borders.BorderType = Syncfusion.DocIO.DLS.BorderStyle.Single;
                docTable.Rows[0].Cells[letter].CellFormat.Borders.Top.LineWidth = 1.3f;
                docTable.Rows[0].Cells[letter].CellFormat.Borders.Left.LineWidth = 1.3f;
                docTable.Rows[0].Cells[letter].CellFormat.Borders.Right.LineWidth = 1.3f;
                docTable.Rows[0].Cells[letter].CellFormat.Borders.Bottom.LineWidth = 1.5f;

            }

            float width = docTable.Width;
            // Runs once per device, for Rows.Count - 1 rows; table row row + 1 is filled from list
            // item row.
            for (int row = 0; row <= docTable.Rows.Count - 2; row++)
            {
                for (int label = 0; label < mColumnNames.Count; label++)
                {
                    // Each list item must have at least as many subitems as there are columns, in
                    // the same order as mColumnNames, or reading SubItems throws.
                    IWParagraph par = docTable.Rows[row + 1].Cells[label].AddParagraph();
                    if (mIsPrintVersion)
                    {
                        par.ParagraphFormat.BeforeSpacing = 3f;                      
                    }
                    //append existing table data
                    par.AppendText(mDeviceList[row].SubItems[label].Text)
                       .CharacterFormat.Font = new Font(currentFontName, 10, FontStyle.Regular);
                    
                    // Even indexes get light blue, so the first data row is blue and the rows
                    // alternate with white after it.
                    docTable.Rows[row + 1].Cells[label].CellFormat.BackColor = row % 2 == 0 ? Color.FromArgb(211, 234, 250) : Color.White;
                    docTable.Rows[row + 1].Cells[label].CellFormat.Borders.Color = Color.FromArgb(1, 105, 190);
                    docTable.Rows[row + 1].Cells[label].CellFormat.Borders.BorderType = Syncfusion.DocIO.DLS.BorderStyle.Single;
                    docTable.Rows[row + 1].Cells[label].CellFormat.Borders.LineWidth = 1.3f;
                    docTable.Rows[row + 1].Cells[label].CellFormat.VerticalAlignment = Syncfusion.DocIO.DLS.VerticalAlignment.Middle;

                }
                numberOfExportedDevice++;

                // On cancel, the method removes any file already at the target path and returns
                // false, so PrepareStructures also returns false.
                if (OperationCancelled)
                {
                    CleanUpOnCancelled();
                    return false;
                }
                
                OnProgressChanged();
            }

            // Column widths are set only after every cell has text, since they depend on text
            // length.
            FormatTableAfterInsert(docTable);
            return true;
        }

        /// <summary>
        /// Gives each column a share of the table width in proportion to its longest body text,
        /// plus a fixed 20 for padding.
        /// </summary>
        private void FormatTableAfterInsert(IWTable docTable)
        {
            var currentSize = 0;
            var maxWidthForRowCell = new int[docTable.Rows[0].Cells.Count];
            
            for (var letter = 0; letter < docTable.Rows[0].Cells.Count; letter++)
            {
                for (var row = 0; row < docTable.Rows.Count; row++)
                {
                    // Header cell text is never measured; only data cells are. Each length is
                    // raised to at least 10 so that short values don't shrink a column too far.
                    if (row != 0)
                    {
                        currentSize = docTable.Rows[row].Cells[letter].Paragraphs[0].Text.Length;
                        if (currentSize < 10)
                        {
                            currentSize = 10;
                        }
                    }
                    maxWidthForRowCell[letter] = currentSize > maxWidthForRowCell[letter] ?
                                                 currentSize :
                                                 maxWidthForRowCell[letter];
                }
            }
            
            // Sets aside 20 per column for the padding added back below.
            float availablaWidthAfterSeparatorsApplied = docTable.Width - 20 * docTable.Rows[0].Cells.Count;
            float sumOfMaxWidths = 0;
            for (int l = 0; l < docTable.Rows[0].Cells.Count; l++)
            {
                sumOfMaxWidths += maxWidthForRowCell[l];
            }

            for (var letter = 0; letter < docTable.Rows[0].Cells.Count; letter++)
            {
                for (var row = 0; row < docTable.Rows.Count; row++)
                {
                    // Worked example: a width of 500 with 3 columns leaves 440; column maxima of
                    // 10, 20 and 10 sum to 40, giving widths of 10/40*440+20=130, 240 and 130,
                    // which add back up to 500.
                    float maxWidthForCollumn = maxWidthForRowCell[letter] / sumOfMaxWidths * availablaWidthAfterSeparatorsApplied + 20.0f;

                    docTable.Rows[row].Cells[letter].Width = maxWidthForCollumn;
                }
            }
        }
       
        /// <summary>
        /// Deletes whatever file is at mFileName; a failed delete is logged and not rethrown.
        /// </summary>
        private void CleanUpOnCancelled()
        {
            if (System.IO.File.Exists(mFileName))
            {
                try
                {
                    System.IO.File.Delete(mFileName);
                }
                catch (Exception ex)
                {
                    EventLogger.Instance.WriteException(ex);
                }
            }
        }

        /// <summary>
        /// The header is a borderless 5x3 table with a gray bottom line: the logo is on the left,
        /// the report text in the middle, and the page number and print time on the right. The
        /// footer is a one-cell table that holds the configured footer text.
        /// </summary>
        private void InsertPageHeaderFooter(Syncfusion.DocIO.DLS.WordDocument doc, Syncfusion.DocIO.DLS.IWSection section)
        {
            //Set page margins.
            section.PageSetup.Margins.Right = 35f;
            section.PageSetup.Margins.Left = 45f;
            
            IWParagraph par = new Syncfusion.DocIO.DLS.WParagraph(doc);
            //Add header 
            Syncfusion.DocIO.DLS.IWTable headerTable = section.HeadersFooters.Header.AddTable();
            float width = headerTable.Width;
            headerTable.TableFormat.Borders.BorderType = Syncfusion.DocIO.DLS.BorderStyle.None;
            //Add a table with 5 rows and 3 columns for header section.
            headerTable.ResetCells(5, 3);
            headerTable.TableFormat.Borders.Bottom.LineWidth = 1.5f;
            headerTable.TableFormat.Borders.Bottom.Color = Color.Gray;
            // Merges rows 0 to 3 of column 0 so the logo takes up one tall cell.
            headerTable.ApplyVerticalMerge(0, 0, 3);
            headerTable[0, 0].CellFormat.VerticalAlignment = Syncfusion.DocIO.DLS.VerticalAlignment.Top;
            // Sets fixed widths of 70 for the logo column and 280 for the text column.
            headerTable[0, 0].Width = 70;
            headerTable[1, 0].Width = 70;
            headerTable[2, 0].Width = 70;
            headerTable[3, 0].Width = 70;
            headerTable[0, 1].Width = 280;
            headerTable[1, 1].Width = 280;
            headerTable[2, 1].Width = 280;
            headerTable[3, 1].Width = 280;

            //set logo
            WParagraph picParagraph = headerTable[0, 0].AddParagraph() as WParagraph;
            picParagraph.ParagraphFormat.HorizontalAlignment = Syncfusion.DocIO.DLS.HorizontalAlignment.Left;
            var settings = Studio.Settings.Properties.Settings.Default;
            Image logoBitmap = null;
            try
            {
                // Uses the built-in resource image when no custom image path is set or the file at
                // that path doesn't exist.
                if (String.IsNullOrEmpty(settings.SettingsPrintHeaderImagePath) ||
                    !System.IO.File.Exists(settings.SettingsPrintHeaderImagePath))
                {
                    logoBitmap = Properties.Resources.fennoza;
                }
                else
                {
                    logoBitmap = Image.FromFile(settings.SettingsPrintHeaderImagePath);
                }

                if (logoBitmap != null)
                {
                    var logoImgSize = (logoBitmap.GetThumbnailImage(70, 70, null, IntPtr.Zero)) as Bitmap;
                    if (logoImgSize != null)
                    {
                        logoImgSize.MakeTransparent();
                        picParagraph.AppendPicture(logoBitmap);
                    }
                }
            }
            catch
            {
            }
            finally
            {
                // Only an image loaded from a file is disposed here; the resource image is left
                // alone. Any failure while adding the logo is swallowed, so the header is still
                // built without it.
                if (logoBitmap != null && logoBitmap != Properties.Resources.fennoza)
                {
                    // No one references Resource.fennoza anymore, so we dispose of created copy
                    logoBitmap.Dispose();
                }
            }

            // Merges rows 0 to 3 of column 1 the same way, so the report text sits beside the
            // logo.
            headerTable.ApplyVerticalMerge(1, 0, 3);
            headerTable[0, 1].CellFormat.VerticalAlignment = Syncfusion.DocIO.DLS.VerticalAlignment.Middle;
            par = headerTable[0, 1].AddParagraph() as WParagraph;
            //Append text after picture.
            StringBuilder sb = new StringBuilder();

            sb.AppendLine(LanguageResources.GetString("ScanNetworkReport"));
            // Each AppendLine ends with a line break, so the report title, the protocol and the
            // connection type each take their own line.
            sb.AppendLine($"{LanguageResources.GetString("Protocol")}: {mProtocolType}");

            // Only serial connections add the COM port to the connection type.
            if (portType == PortTypeEnum.SerialComPort)
            {
                sb.AppendLine($"{LanguageResources.GetString("ConnectionType")}: {mPortType}({comPortNumber})");
            }
            else
            {
                sb.AppendLine($"{LanguageResources.GetString("ConnectionType")}: {mPortType}");
            }

            var textRange = par.AppendText(sb.ToString());
            textRange.CharacterFormat.Font = new Font(currentFontName, 10, FontStyle.Regular);
            par.ParagraphFormat.HorizontalAlignment = Syncfusion.DocIO.DLS.HorizontalAlignment.Left;

            // The page number goes in the top-right cell as a live page field, so Word updates it
            // on every page.
            if (settings.SettingsPrintIsPageNumbersEnable)
            {
                par = headerTable[0, 2].AddParagraph() as WParagraph;
                textRange = par.AppendText($"{LanguageResources.GetString("Page")}: ");
                var pageField = par.AppendField("Page", Syncfusion.DocIO.FieldType.FieldPage);
                pageField.CharacterFormat.Font = new Font(currentFontName, 10, FontStyle.Regular);
                par.ParagraphFormat.HorizontalAlignment = Syncfusion.DocIO.DLS.HorizontalAlignment.Right;
                textRange.CharacterFormat.Font = new Font(currentFontName, 10, FontStyle.Regular);
            }

            //set date
            if (settings.SettingsPrintIsPrintDateEnable)
            {
                // The print time is taken when the document is built, not when it is saved, and
                // goes in the right-hand cell of row 3.
                par = headerTable[3, 2].AddParagraph() as WParagraph;
                textRange = par.AppendText($"{LanguageResources.GetString("PrintedOn")}: {DateTime.Now.ToString("yyyy-MM-dd H:mm:ss")} ");
                par.ParagraphFormat.HorizontalAlignment = Syncfusion.DocIO.DLS.HorizontalAlignment.Right;
                textRange.CharacterFormat.Font = new Font(currentFontName, 10, FontStyle.Regular);
            }

            //Add Header space
            section.HeadersFooters.Header.AddParagraph().ParagraphFormat.BeforeSpacing = 10f;
            //Add Footer.
            section.HeadersFooters.Footer.AddParagraph().ParagraphFormat.BeforeSpacing = 5f;
            // The empty paragraph above adds space before the footer table; the table's gray top
            // border acts as a dividing line.
            Syncfusion.DocIO.DLS.IWTable footerTable = section.HeadersFooters.Footer.AddTable();
            footerTable.TableFormat.Borders.BorderType = Syncfusion.DocIO.DLS.BorderStyle.None;
            footerTable.ResetCells(1, 1);
            footerTable.TableFormat.Borders.Top.LineWidth = 1.5f;
            footerTable.TableFormat.Borders.Top.Color = Color.Gray;

            // Built on its own and added to the cell's paragraphs once its alignment and font are
            // set.
            Syncfusion.DocIO.DLS.WParagraph footerParagraph = new Syncfusion.DocIO.DLS.WParagraph(doc);
            
            textRange = footerParagraph.AppendText(settings.SettingsPrintFooterDisplayText);
            // Far maps to right and Near to left; Center and any other value fall back to center.
            switch (settings.SettingsPrintFooterTextAlign)
            {
                case StringAlignment.Far:
                    footerParagraph.ParagraphFormat.HorizontalAlignment = Syncfusion.DocIO.DLS.HorizontalAlignment.Right;
                    break;
                case StringAlignment.Near:
                    footerParagraph.ParagraphFormat.HorizontalAlignment = Syncfusion.DocIO.DLS.HorizontalAlignment.Left;
                    break;
                case StringAlignment.Center:
                default:
                    footerParagraph.ParagraphFormat.HorizontalAlignment = Syncfusion.DocIO.DLS.HorizontalAlignment.Center;
                    break;
            }
            // The footer uses a smaller 6-point font than the 10-point header and table text.
            textRange.CharacterFormat.Font = new Font(currentFontName, 6, FontStyle.Regular);
            ((footerTable[0, 0] as Syncfusion.DocIO.DLS.WTableCell).Paragraphs).Add(footerParagraph);

            // Page numbering restarts at 1 in Arabic numerals, which is what the header page field
            // shows.
            section.PageSetup.RestartPageNumbering = true;
            section.PageSetup.PageStartingNumber = Convert.ToInt32(1);
            section.PageSetup.PageNumberStyle = Syncfusion.DocIO.DLS.PageNumberStyle.Arabic;
        }
    }
}
