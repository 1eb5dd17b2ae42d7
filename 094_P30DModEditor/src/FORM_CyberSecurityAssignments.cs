/*
 * Shows the cyber security assignments of a loaded dataModel in up to six tab pages and lets the
 * user change the CS object of each parameter. Changes can be made in the flat parameter list or
 * in the grid filled from the selected tree node. Every pending choice lives in m_DictMPCSObjects,
 * keyed by parameter record index, and in the per-row "X" list m_lstCSObjParamChanged; tab
 * switches copy these back into whichever grid becomes visible. The constructor fills the grids
 * behind a shared progress bar, Close writes the pending values to the model, and Cancel discards
 * them. The same grids also feed the Excel, PDF and CSV exports and the address or description
 * search, whose resume positions are kept in fields between calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using CsDMod;
using System.IO;
using System.Text.RegularExpressions;
using P30DModEditor.Utils;
using System.Diagnostics;
using System.Drawing;
using System.Resources;

using Microsoft.Office.Interop.Excel;
using MigraDocCore.DocumentObjectModel;
using MigraDocCore.DocumentObjectModel.IO;
using MigraDocCore.DocumentObjectModel.Tables;
using MigraDocCore.DocumentObjectModel.Shapes;
using MigraDocCore.DocumentObjectModel.MigraDoc.DocumentObjectModel.Shapes;
using MigraDocCore.Rendering;
using PdfSharpCore.Pdf;

namespace P30DModEditor
{
    public partial class FORM_CyberSecurityAssignments : Form
    {
#region *** DECLARATIONS ***************************************

        /// <summary>
        /// Simplifies the file evaluation by a constant separator
        /// </summary>
        private const char cSeparator = ';';
        /// <summary>
        /// Owner form for every progress bar and message box this form opens; its position and size
        /// also place the print dialog.
        /// </summary>
        private Form m_frmParent;
        /// <summary>
        /// Set only by the dirty-state handler and cleared by the first CellValueChanged that
        /// follows, so only a value the user picks updates the change symbol and the pending
        /// dictionary; values the code writes into the combo column leave both alone.
        /// </summary>
        private bool m_bOnEditAssignChangeSymbol;
        /// <summary>
        /// One entry per row of dgvCSAforParameters, in row order: "X" when the row's pending CS
        /// object differs from the model, "" otherwise. The exports read it by row index to fill
        /// their first column, so it must stay the same length as the grid.
        /// </summary>
        private List<string> m_lstCSObjParamChanged;
        /// <summary>
        /// Set to null by assignTableOperations; the exports treat a null list as "no row changed".
        /// </summary>
        private List<string> m_lstCSObjOperChanged;
        /// <summary>
        /// Set to null by assignTableActions; passed to the exports as the change list of the
        /// actions lookup table.
        /// </summary>
        private List<string> m_lstCSActionsChanged;
        /// <summary>
        /// Set to null by assignTableCSObjects; passed to the exports as the change list of the CS
        /// object lookup table.
        /// </summary>
        private List<string> m_lstCSObjChanged;
        private dataModel m_DMod;

        /// <summary>
        /// Filled by m_DModGUI.createDModTree and looked up by setFocusInDModTree with keys built
        /// by getMPKeys as chapter number, "/", and function group text.
        /// </summary>
        private Dictionary<string, CsDMod.Uti.MenuNode> m_DictTreeNodes = new Dictionary<string, CsDMod.Uti.MenuNode>();
#region used for saving cyber security object assignments
#pragma warning disable 0649
        /// <summary>
        /// Value type: reading an entry from m_DictMPCSObjects gives a copy, so every update in
        /// this form reads the entry, changes the copy and stores it back under the same key.
        /// </summary>
        private struct TMPCSObject
        {
            /// <summary>
            /// Parameter record index in the model; also the dictionary key of this entry.
            /// </summary>
            public int iMPRecNr;
            /// <summary>
            /// Address text as returned by getMPAText, e.g. two numbers joined by a dot.
            /// </summary>
            public string strMPA;
            /// <summary>
            /// Trimmed CS object name pending for this parameter; starts as the model's current
            /// value.
            /// </summary>
            public string strCSObject;
            /// <summary>
            /// True only while the pending name differs from the model; tab switches use it to
            /// restore the change symbol.
            /// </summary>
            public bool bValueAssigned;
        }
        #pragma warning restore 0649
        /// <summary>
        /// Filled by assignTableParameter with one entry per row of the parameter list. It is read
        /// by the tree grid callback, the tab switch handler, the save on Close and the CSV export.
        /// </summary>
        private Dictionary<int, TMPCSObject> m_DictMPCSObjects = new Dictionary<int, TMPCSObject>();
#endregion
        private const string m_cDefaultfont = "Protura Mono";
        /// <summary>
        /// Font applied by initView to every grid and the tree; the constructor falls back to the
        /// default constant when an empty name is passed.
        /// </summary>
        private string m_FontName = m_cDefaultfont;
        /// <summary>
        /// When false, all CS object combos are read-only and the restore and cancel buttons are
        /// hidden, and saveParameterObjects returns without writing.
        /// </summary>
        private bool m_bShowRnDSupport = false;
        /// <summary>
        /// When true, the operations and actions tabs are kept and filled, and the Excel export
        /// adds their two worksheets.
        /// </summary>
        private bool m_bShowRnDSupportComplete = false;
        /// <summary>
        /// Language index used for the first description column; index 1 is always used for the
        /// second column.
        /// </summary>
        private int m_DModLng = 0;
        public ResourceManager LocRM = new ResourceManager("P30DModEditor.P30DMEdt", typeof(FORM_Main).Assembly); // extended for multiple languages
        /// <summary>
        /// Last result of comparing a chosen CS object with the model's value, written by both
        /// CellValueChanged handlers.
        /// </summary>
        private bool m_bMPAccessObjectChanged;
        private CDModGUI m_DModGUI;
        /// <summary>
        /// Row of the last description hit in the parameter list; the next description search
        /// starts one row after it, and 0 makes it start at row 0.
        /// </summary>
        private int m_iLastParameterIdx = 0;
        /// <summary>
        /// Kind of the last search run from the dialog, replayed by SearchContinue; _enUndefined
        /// makes F3 do nothing.
        /// </summary>
        private FORM_DlgSearchMPA.TenSearchType m_lastSearchType = FORM_DlgSearchMPA.TenSearchType._enUndefined;
        private string m_strLastMPA = "";
        private string m_strLastMPDescription = "";
        /// <summary>
        /// Last searched address parts, prefilled into the next search dialog and reused by
        /// SearchContinue.
        /// </summary>
        private int m_iLastMPx = 0;
        private int m_iLastMPy = 0;
        private FORM_ProgressBar m_frmProgressBar;
        /// <summary>
        /// Value shown by the next argument-less setProgressBar call, reset to 0 whenever a new
        /// progress bar starts.
        /// </summary>
        private int m_iProgressCounter;
        /// <summary>
        /// Record index where the next description search in the tree tab starts: 0 after each new
        /// dialog search, one past the previous hit otherwise.
        /// </summary>
        private int m_iRecNrMP4Search;
        /// <summary>
        /// Same role as m_bOnEditAssignChangeSymbol, but for the combo column of the tree-driven
        /// grid dgvMPAObjects.
        /// </summary>
        private bool m_bOnEditAssignChangeSymbolMPTree;

        /// <summary>
        /// Chooses the column layout in createTableColumns and, for enTabCatFctnGrp, the
        /// model-backed body in DefineTables.
        /// </summary>
        public enum TenCSTables
        {
            enNotAssigned = 0,
            enTabCSParam,
            enTabCSOper,
            enTabCSActions,
            enTabCSObjects,
            enTabCatFctnGrp
        }
        /// <summary>
        /// Selects the model table written by the second fillCSWorksheet overload; only
        /// enFctnGrpCategoryTable is handled.
        /// </summary>
        private enum TenDModTable
        {
            enNotAssigned = 0,
            enFctnGrpCategoryTable
        }
#endregion *******************************************************
#region *** EXCEL print file ***************************************
        /// <summary>
        /// Writes one semicolon-separated line per pending dictionary entry. Each line holds the
        /// two address parts, the five-digit record index, two function group/description pairs,
        /// the CS object and a Y/N read-only flag. Each pending CS object is also written into the
        /// model through setCspObjectMP while the file is produced.
        /// </summary>
        public void printAsCsvFileForCS(string _strPrintFileSpec, dataModel _DMod)
        {
            // An empty dictionary means assignTableParameter found no CS parameter objects; no
            // file is written and no message is shown.
            if (m_DictMPCSObjects.Count <= 0) // no information saved
            {
                return;
            }

            if (string.IsNullOrEmpty(_strPrintFileSpec))
            {
                // Not to be translated should not interfere with file evaluation
                showMsg(LocRM.GetString("MSGNoPrintFileDefined"));
                return;
            }

            // The writer below opens in append mode, so the old file is deleted first to start
            // from an empty file; clearing the attributes to Archive lets a read-only file be
            // deleted. A failure is only reported, and writing is still attempted.
            try
            {
                // first delete exisiting file
                if (File.Exists(_strPrintFileSpec))
                {
                    File.SetAttributes(_strPrintFileSpec, FileAttributes.Archive);
                    File.Delete(_strPrintFileSpec);
                }
            }
            catch (Exception ex)
            {
                showMsg(ex.Message);
            }
            
            try
            {
                // Append mode with ISO-8859-1, so the file gets one byte per character and no byte
                // order mark.
                StreamWriter fsFile = new StreamWriter(
                   _strPrintFileSpec, true,
                   System.Text.Encoding.GetEncoding("ISO-8859-1"));

                int iMPRecNr = 0;
                string strLine = "";
                string strCSObject = "";
                // One progress step per dictionary entry, including entries that are skipped
                // below.
                startProgressBar(m_DictMPCSObjects.Count, m_frmParent, LocRM.GetString("MSGSavingCyberSecAssignments"));
                // write header
                writeHeader(fsFile);

                foreach(KeyValuePair<int, TMPCSObject> item in m_DictMPCSObjects)
                {
                    setProgressBar();
                    iMPRecNr = item.Value.iMPRecNr;
                    strCSObject = item.Value.strCSObject;
                    // Writes the pending value into the model, so the model matches the exported
                    // file even before the dialog is closed.
                    m_DMod.setCspObjectMP(iMPRecNr, strCSObject);
                    // Address text such as "12.34" splits into "12" and "34"; any other number of
                    // dot-separated parts skips the entry.
                    string[] split = m_DMod.getMPAText(iMPRecNr).Split('.');
                    // Hidden parameters are left out of the file even though their pending value
                    // was written to the model above.
                    if ((split.Length == 2)
                        && (m_DMod.isMPHidden(iMPRecNr) == false))
                    {
                        strLine = split[0] + cSeparator + split[1];
                        // Record index padded to five digits: record 7 becomes "00007", so the
                        // column sorts as text.
                        strLine += cSeparator + iMPRecNr.ToString("00000");
                        strLine += cSeparator + m_DMod.getFktGrpText(iMPRecNr, 0);
                        strLine += cSeparator + m_DMod.getDescrText(iMPRecNr, 0);
                        strLine += cSeparator + m_DMod.getFktGrpText(iMPRecNr, 1);
                        strLine += cSeparator + m_DMod.getDescrText(iMPRecNr, 1);
                        strLine += cSeparator + strCSObject;
                        // check if readonly: write Y if read only and N if readwrite
                        string strReadOnly = (m_DMod.isMPReadOnly(iMPRecNr) || m_DMod.isMPReadOnlyFPC(iMPRecNr)) ? "Y" : "N";
                        strLine += cSeparator + strReadOnly;
                        fsFile.WriteLine(strLine);        // write line
                    }
                }
  
            // The progress bar closes only on success; an exception jumps to the catch, which
            // reports the message.
            closeProgressBar();
            fsFile.Flush();
            fsFile.Close();
            }
            catch (Exception ex)
            {
                showMsg(ex.Message);
            }
        }
        /// <summary>
        /// Writes the header row whose columns match the data lines of printAsCsvFileForCS; returns
        /// 0 on success and -1 if the write throws.
        /// </summary>
        private int writeHeader(StreamWriter _fsFile)
        {
            int iReturn = 0;
            // The two leading header cells are fixed text; the others come from the resource file
            // in the current UI language.
            string strHeaderLine = "xxx" + cSeparator + "yyy";
            strHeaderLine += cSeparator + LocRM.GetString("STR_Index");
            strHeaderLine += cSeparator + LocRM.GetString("STR_FctnGrp");
            strHeaderLine += cSeparator + LocRM.GetString("STR_RefDescription");
            strHeaderLine += cSeparator + LocRM.GetString("STR_FctnGrp");
            strHeaderLine += cSeparator + LocRM.GetString("STR_RegLanguage");
            strHeaderLine += cSeparator + LocRM.GetString("STR_CsObject");
            strHeaderLine += cSeparator + LocRM.GetString("STR_ReadOnly");
            try
            {
                _fsFile.WriteLine(strHeaderLine);
            }
            catch(Exception)
            {
                iReturn = -1;
            }
            
            return iReturn;
        }
        /// <summary>
        /// Makes a string usable as an Excel worksheet name, which is limited to 31 characters. A
        /// 40-character name keeps its first 29 characters plus "..", giving 31; then square
        /// brackets and the characters \ ~ # % &amp; * { } / : &lt; &gt; ? | " are each replaced
        /// with "-". The replacement keeps the length unchanged.
        /// </summary>
        public static string SanitizeWorkSheetName(string strName)
        {
            const string InvalidWorkSheetCharPattern = "[\\\\~#%&*{}/:<>?|\"]";
            // A character class holding ']' and '['; a ']' right after the opening '[' is taken
            // literally.
            const string InvalidWorkSheetEndCharPattern =  "[][]";
            const string ReplaceWith = "-";

            // Cut only above 31 so names that already fit stay untouched.
            if (strName.Length > 31)
            {
                strName = strName.Remove(29);
                strName += "..";
            }
            Regex InvalidWorkSheetChar = new Regex(InvalidWorkSheetEndCharPattern);
            Regex InvalidWorkSheetStChar = new Regex(InvalidWorkSheetCharPattern);
            strName = InvalidWorkSheetChar.Replace(strName, ReplaceWith);
            strName = InvalidWorkSheetStChar.Replace(strName, ReplaceWith);
            return strName;
        }
        /// <summary>
        /// Matches any single character from : \ / ? * [ ], escaped with Regex.Escape so they are
        /// literal inside the class.
        /// </summary>
        private static readonly Regex InvalidWorkSheetNameRegex = new Regex(
            string.Format("[{0}]", Regex.Escape(@":\/?*[]")));

        /// <summary>
        /// Starts Excel through COM, builds a workbook with one worksheet per grid plus the
        /// function group categories, and saves it in the classic workbook format. It quits Excel
        /// and releases the COM references afterwards.
        /// </summary>
        private void printAsExcelFileForCS(string _strPrintFileSpec)
        {
            if (string.IsNullOrEmpty(_strPrintFileSpec))
            {
                // Not to be translated should not interfere with file evaluation
                showMsg(LocRM.GetString("MSGNoPrintFileDefined"));
                return;
            }
            // The wait cursor stays until the end of the method, where Cursors.Default is
            // restored.
            Cursor.Current = Cursors.WaitCursor;

            // first delete exisiting file
            try
            {
                if (File.Exists(_strPrintFileSpec))
                {
                    File.SetAttributes(_strPrintFileSpec, FileAttributes.Archive);
                    File.Delete(_strPrintFileSpec);
                }
            }
            catch (Exception ex)
            {
                showMsg(ex.Message);
            }

            object oMissing = System.Reflection.Missing.Value;
            Microsoft.Office.Interop.Excel.Sheets xlSheets = null;
            Microsoft.Office.Interop.Excel.Worksheet xlWorkSheet1 = null;
            Microsoft.Office.Interop.Excel.Worksheet xlWorkSheetCsAssP = null;
            Microsoft.Office.Interop.Excel.Worksheet xlWorkSheetCsAssO = null;
            Microsoft.Office.Interop.Excel.Worksheet xlWorkSheetCsAssA = null;
            Microsoft.Office.Interop.Excel.Worksheet xlWorkSheetCsActn = null;
            Microsoft.Office.Interop.Excel.Worksheet xlWorkSheetCsObj = null;

            // Create an instance of Excel.
            Microsoft.Office.Interop.Excel.Application oXL = new Microsoft.Office.Interop.Excel.Application();
            // Get a new workbook.
            Microsoft.Office.Interop.Excel.Workbook oWB = oXL.Workbooks.Add(oMissing);
            // delete all sheets and create new sheets
            xlSheets = oWB.Sheets;
            int ixi = 1;
            // A new workbook may start with several sheets depending on Excel settings; deleting
            // sheet 1 until one remains gives a known start.
            while (xlSheets.Count > 1)
            {
                xlSheets[1].Delete();
                ixi++;
            }
            xlSheets = oWB.Sheets;
            xlWorkSheet1 = xlSheets[1];
            // Each Add inserts before the current first sheet, so the final order is reversed from
            // the call order: parameters, P30 actions, optionally operations and actions, CS
            // objects, then the original sheet with the categories.
            xlWorkSheetCsObj = (Microsoft.Office.Interop.Excel.Worksheet)xlSheets.Add(xlSheets[1], oMissing, oMissing, oMissing);
            if (m_bShowRnDSupportComplete)
            {
                xlWorkSheetCsActn = (Microsoft.Office.Interop.Excel.Worksheet)xlSheets.Add(xlSheets[1], oMissing, oMissing, oMissing);
                xlWorkSheetCsAssO = (Microsoft.Office.Interop.Excel.Worksheet)xlSheets.Add(xlSheets[1], oMissing, oMissing, oMissing);
                setProgressBar();
            }
            xlWorkSheetCsAssA = (Microsoft.Office.Interop.Excel.Worksheet)xlSheets.Add(xlSheets[1], oMissing, oMissing, oMissing);
            xlWorkSheetCsAssP = (Microsoft.Office.Interop.Excel.Worksheet)xlSheets.Add(xlSheets[1], oMissing, oMissing, oMissing);
            // The parameter grid has an image first column, so its change list fills the "changed"
            // column with "X" marks.
            fillCSWorksheet(xlWorkSheetCsAssP, LocRM.GetString("STR_CSObj2Param"), LocRM.GetString("STR_AssignCSObj2Param"),
                dgvCSAforParameters, m_lstCSObjParamChanged);
            // This grid starts with a text column, so the change list passed here is never read.
            fillCSWorksheet(xlWorkSheetCsAssA, LocRM.GetString("STR_CSAforP30Actions"), LocRM.GetString("STR_Assignment4AccessActions"),
                dgvCSAforP30Actions, m_lstCSObjOperChanged);
            if (m_bShowRnDSupportComplete)
            {
                fillCSWorksheet(xlWorkSheetCsAssO, LocRM.GetString("STR_CSObj2Operations"), LocRM.GetString("STR_AssignCSObj2Oper"),
                    dgvCSAforOperations, m_lstCSObjOperChanged);
                fillCSWorksheet(xlWorkSheetCsActn, LocRM.GetString("STR_LoolUpTableCSActions"), LocRM.GetString("STR_LookUpTableCSActions"),
                    dgvCSAforActions, m_lstCSActionsChanged);
            }
            fillCSWorksheet(xlWorkSheetCsObj, LocRM.GetString("STR_DefCSObj"), LocRM.GetString("STR_LookUpTableCSObj"),
                dgvCSObjetcs, m_lstCSObjChanged);
            // The remaining original sheet receives the categories, which come from the model
            // instead of a grid.
            fillCSWorksheet(xlWorkSheet1, LocRM.GetString("STR_CatFctnGrp"), LocRM.GetString("STR_FctnGrpCategories"),
                TenDModTable.enFctnGrpCategoryTable);

            try
            {
                // Gridlines are turned off for the active window only; fillCSWorksheet does the
                // same per sheet.
                oXL.Application.ActiveWindow.DisplayGridlines = false;
                oWB.Application.ActiveWindow.DisplayGridlines = false;
                // Prompts and alerts are suppressed only around SaveAs so no message box blocks
                // the automation; they are switched back afterwards.
                oWB.DoNotPromptForConvert = true;
                oXL.DisplayAlerts = false;
                oWB.CheckCompatibility = false;
                // xlWorkbookNormal with exclusive access; if SaveAs throws, the message is shown
                // and the workbook is still closed below.
                oWB.SaveAs(_strPrintFileSpec, XlFileFormat.xlWorkbookNormal,
                    oMissing, oMissing, oMissing, oMissing,
                     Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlExclusive, oMissing, oMissing, oMissing, oMissing, oMissing);
                oXL.DisplayAlerts = true;
                oWB.DoNotPromptForConvert = false;
                oWB.CheckCompatibility = true;
            }
            catch (Exception ex)
            {
                showMsg(ex.Message);
            }
            // The workbook was already saved above, so closing with SaveChanges true does not ask
            // for a file name again.
            oWB.Close(true, oMissing, oMissing);
            oXL.Quit();
            // guarantee a removal of the excel application
            releaseObject(xlWorkSheetCsAssP);
            releaseObject(xlWorkSheetCsObj);
            releaseObject(xlSheets);
            releaseObject(oWB);
            releaseObject(oXL);
            Cursor.Current = Cursors.Default;
            showMsg(LocRM.GetString("MSGPrintFileCreated") + ":  " + _strPrintFileSpec);
        }
        /// <summary>
        /// Releases one COM reference; null is ignored. A failure is reported in a plain message
        /// box, and the finally block collects garbage in every case so released wrappers are
        /// finalised at once.
        /// </summary>
        private void releaseObject(object obj)
        {
            if (obj == null)
            {
                return;
            }
            try
            {
                Marshal.ReleaseComObject(obj);
                obj = null;
            }
            catch (Exception ex)
            {
                obj = null;
                MessageBox.Show("Exception Occured while releasing object " + ex.ToString());
            }
            finally
            {
                GC.Collect();
            }
        }
        /// <summary>
        /// Method to fill a specified excel worksheet.
        /// It build the header from the HeaderText of columns in the defining datagridview
        /// and fills the worksheet line by line
        /// Depending on the worksheet a different data grid view is transferred for the header and the body.
        /// </summary>
        /// <param name="_Worksheet"></param>
        /// <param name="_WorksheetName"></param>
        /// <param name="_WorksheetTitle"></param>
        /// <param name="dgvTable"></param>
        /// <param name="_lstChanged"></param>
        private void fillCSWorksheet(Microsoft.Office.Interop.Excel.Worksheet _Worksheet, string _WorksheetName,
            string _WorksheetTitle, DataGridView dgvTable, List<string> _lstChanged)
        {
            // Layout: the title goes to row 1, the header to row 3 and the body from row 4, so
            // grid row i lands on sheet row i + 4. The grid must contain at least one row, because
            // cell [0,0] is read to detect the image column.
            int iRow = 1;
            int iColumn = 1;
            _WorksheetName = SanitizeWorkSheetName(_WorksheetName);
            try
            {
                // Renaming throws for a name already used in the workbook; the sheet then keeps
                // its default name.
                _Worksheet.Name = _WorksheetName;
            }
            catch(Exception)
            {}
            int iShift = iRow;
            iRow += 2;
            string strWriteEntry = "";
            string strNewRange = "";
            DataGridViewCell dgvCell = (DataGridViewCell)dgvTable[0, 0];
            // An image cell in the first column marks a grid whose first column shows the change
            // symbol; that column is exported as "X" or empty text.
            bool bCheckForCheckBoxCell = dgvCell.GetType() == typeof(DataGridViewImageCell);
            // write header
            for (iColumn = 0; iColumn <= dgvTable.ColumnCount - 1; iColumn++)
            {
                // The image column has no useful header text, so it gets the localized "changed"
                // heading.
                if (bCheckForCheckBoxCell && (iColumn == 0))
                {
                    strWriteEntry = LocRM.GetString("STR_Changed");
                }
                else
                {
                    strWriteEntry = dgvTable.Columns[iColumn].HeaderText;
                }
                _Worksheet.Cells[iRow, iColumn + 1] = strWriteEntry;
            }
            string strTo = "";
            // Row 3 across all columns, e.g. "A3" to "G3" for a seven-column grid.
            string strFrom = this.RangeAddress(_Worksheet.Cells[iRow, 1]);
            strTo = this.RangeAddress(_Worksheet.Cells[iRow, dgvTable.ColumnCount]);
            strNewRange = String.Format("{0}:{1}", strFrom, strTo);
            Microsoft.Office.Interop.Excel.Range NewRange = _Worksheet.get_Range(strFrom, strTo);
            // format table header
            NewRange.EntireRow.Font.Bold = true;
            NewRange.Interior.Color = System.Drawing.Color.LightGreen;
            NewRange.Cells.Borders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous;
            NewRange.Cells.Borders.Weight = 2.0d;
            // write body of table
            int iBeginBodyRow = iRow + 1;
            // One progress step per grid row of this sheet; it replaces any progress bar still
            // open.
            startProgressBar(dgvTable.RowCount, m_frmParent, LocRM.GetString("MSGCreatePrintFile"));
            for (iRow = 0; iRow <= dgvTable.RowCount - 1; iRow++)
            {
                setProgressBar();
                for (iColumn = 0; iColumn <= dgvTable.ColumnCount - 1; iColumn++)
                {
                    if (bCheckForCheckBoxCell && iColumn == 0)
                    {
                        // The change list is indexed by grid row, so it must have one entry per
                        // row whenever it is not empty.
                        if ((_lstChanged != null) && (_lstChanged.Count > 0) 
                            && (_lstChanged[iRow] == "X"))
                        {
                            _Worksheet.Cells[iRow + iBeginBodyRow, iColumn + 1] = "X";
                        }
                        else
                        {
                            _Worksheet.Cells[iRow + iBeginBodyRow, iColumn + 1] = "";
                        }
                    }
                    else
                    {
                        // write as text to excel no automatic conversion to date or float
                        dgvCell = (DataGridViewCell)dgvTable[iColumn, iRow];
                        // The leading apostrophe makes Excel keep the value as text, so indexes
                        // such as "00007" and hex telegram IDs are not converted to numbers or
                        // dates.
                        _Worksheet.Cells[iRow + iBeginBodyRow, iColumn + 1] = "'" + dgvCell.Value.ToString();
                    }
                }
            }
            // After the loop iRow equals the row count, so the bottom row is count + 3: ten grid
            // rows give the body range A4:G13 for seven columns. Here strTo holds the top-left and
            // strFrom the bottom-right corner.
            strTo = this.RangeAddress(_Worksheet.Cells[iBeginBodyRow, 1]);
            strFrom = this.RangeAddress(_Worksheet.Cells[iRow + iBeginBodyRow - 1, dgvTable.ColumnCount]);
            strNewRange = String.Format("{0}:{1}", strTo, strFrom);
            NewRange = _Worksheet.get_Range(strTo, strFrom);
            NewRange.Cells.Borders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous;
            NewRange.Cells.Borders.Weight = 2.0d;
            NewRange.Cells.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft;
            // special handling for worksheet  Cyber Security dependent P30 actions
            string strFrontName = LocRM.GetString("STR_CSAforP30Actions");
            // Compares the sanitized sheet name with the start of the localized title; Remove
            // keeps the first Math.Min(28, length - 1) characters. A match centres columns C to F,
            // the telegram ID, second byte, FUN and INF values of the P30 actions grid.
            if (_WorksheetName.StartsWith(strFrontName.Remove(Math.Min(28, strFrontName.Length - 1))))
            {
                strTo = "C" + iBeginBodyRow.ToString();
                strFrom = "F" + System.Convert.ToString(dgvTable.RowCount + iBeginBodyRow - 1);
                _Worksheet.get_Range(strTo, strFrom).Cells.HorizontalAlignment = XlHAlign.xlHAlignCenter;
            }
            // special handling for worksheet  CSObjects
            strFrontName = LocRM.GetString("STR_DefCSObj");
            // Same check for the CS objects sheet, keeping Math.Min(28, length) - 1 characters; a
            // match centres the object IDs in column A.
            if (_WorksheetName.StartsWith(strFrontName.Remove(Math.Min(28, strFrontName.Length) - 1)))
            {
                strTo = "A" + iBeginBodyRow.ToString();
                strFrom = "A" + System.Convert.ToString(dgvTable.RowCount + iBeginBodyRow - 1);
                _Worksheet.get_Range(strTo, strFrom).Cells.HorizontalAlignment = XlHAlign.xlHAlignCenter;
            }
            closeProgressBar();

            // format columns
            for (iColumn = 0; iColumn <= dgvTable.ColumnCount - 1; iColumn++)
            {
                strTo = RangeAddress(_Worksheet.Cells[iRow, iColumn + 1]);
                _Worksheet.get_Range(strTo).EntireColumn.AutoFit();
            }
            // The title is written last into A1, above the blank row 2.
            _Worksheet.Cells[iShift, 1] = _WorksheetTitle;
            _Worksheet.PageSetup.Application.ActiveWindow.DisplayGridlines = false;
            _Worksheet.Application.ActiveWindow.DisplayGridlines = false;
        }
        /// <summary>
        /// Returns a relative A1-style address, e.g. the cell at row 3, column 2 gives "B3"; the
        /// callers build ranges from these strings.
        /// </summary>
        public string RangeAddress(Range rng)
        {
            return rng.get_Address(
                               false // RowAbsolute
                               , false // ColumnAbsolute
                               , XlReferenceStyle.xlA1  // ReferenceStyle
                               , System.Type.Missing  // External
                               , System.Type.Missing  // RelativeTo
                               );
        }
        private void fillCSWorksheet(Microsoft.Office.Interop.Excel.Worksheet _Worksheet, string _WorksheetName,
            string _WorksheetTitle, TenDModTable _DMTable2Process)
        {
            // Only the function group category table has a model source here; any other value
            // returns without touching the sheet.
            if (_DMTable2Process != TenDModTable.enFctnGrpCategoryTable)
            {
                return;
            }
            int iRow = 1;
            int iColumn = 1;
            try
            {
                _Worksheet.Name = SanitizeWorkSheetName(_WorksheetName);
            }
            catch(Exception)
            {}
            int iShift = iRow;
            iRow += 2;
            string strNewRange = "";
            // Abbreviation, description and category, matching the three header cells.
            int iMaxColums = 3;
            // write header
            _Worksheet.Cells[iRow, 1] = LocRM.GetString("STR_Abbrevation");
            _Worksheet.Cells[iRow, 2] = LocRM.GetString("STR_Description");
            _Worksheet.Cells[iRow, 3] = LocRM.GetString("STR_Category");
            string strFrom = RangeAddress(_Worksheet.Cells[iRow, 1]);
            string strTo = RangeAddress(_Worksheet.Cells[iRow, 3]);
            strNewRange = String.Format("{0}:{1}", strFrom, strTo);
            Microsoft.Office.Interop.Excel.Range NewRange = _Worksheet.get_Range(strFrom, strTo);
            // format table header
            NewRange.EntireRow.Font.Bold = true;
            NewRange.Interior.Color = System.Drawing.Color.LightGreen;
            NewRange.Cells.Borders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous;
            NewRange.Cells.Borders.Weight = 2.0d;
            // write body of table
            int iBeginBodyRow = iRow + 1;
            // Category entries come from the model as single strings, one per item.
            int iMaxItems = m_DMod.getAnzListFctGrpCategories;
            startProgressBar(iMaxItems, m_frmParent, LocRM.GetString("MSGCreatePrintFile"));
            for (iRow = 0; iRow < iMaxItems - 1; iRow++)
            {
                setProgressBar();
                string strLine = m_DMod.getItemFctGrpCategory(iRow);
                // An entry like "AB;text;cat" fills columns A to C; an entry with fewer than three
                // parts is written whole into column A.
                string[] split = strLine.Split(cSeparator);
                if (split.Length < 3)
                {
                    _Worksheet.Cells[iRow + iBeginBodyRow, 1] = strLine;
                }
                else
                {
                    _Worksheet.Cells[iRow + iBeginBodyRow, 1] = split[0];
                    _Worksheet.Cells[iRow + iBeginBodyRow, 2] = split[1];
                    _Worksheet.Cells[iRow + iBeginBodyRow, 3] = split[2];
                }
            }
            // Border range from row 4 to the last written row over the three columns.
            strFrom = RangeAddress(_Worksheet.Cells[iBeginBodyRow, 1]);
            strTo = RangeAddress(_Worksheet.Cells[iRow + iBeginBodyRow - 1, iMaxColums]);
            strNewRange = String.Format("{0}:{1}", strFrom, strTo);
            NewRange = _Worksheet.get_Range(strFrom, strTo);
            NewRange.Cells.Borders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous;
            NewRange.Cells.Borders.Weight = 2.0d;
            closeProgressBar();

            // format columns
            for (iColumn = 0; iColumn <= iMaxColums - 1; iColumn++)
            {
                strNewRange = RangeAddress(_Worksheet.Cells[iRow, iColumn + 1]);
                _Worksheet.get_Range(strNewRange).EntireColumn.AutoFit();
            }
            _Worksheet.Cells[iShift, 1] = _WorksheetTitle;
            _Worksheet.PageSetup.Application.ActiveWindow.DisplayGridlines = false;
            _Worksheet.Application.ActiveWindow.DisplayGridlines = false;
        }
#endregion *******************************************************
#region *** PDF print **************************************************
        /// <summary>
        /// Builds a MigraDoc document with a cover, a contents page and five tables, each table
        /// starting on a new page. It also writes the document model as DDL next to the PDF,
        /// renders and saves the PDF, and opens it with the associated viewer.
        /// </summary>
        private void printAsPdfFileForCS(string _strPrintFileSpec, dataModel _DMod)
        {
            if (string.IsNullOrEmpty(_strPrintFileSpec))
            {
                // Not to be translated should not interfere with file evaluation
                showMsg(LocRM.GetString("MSGNoPrintFileDefined"));
                return;
            }
            try
            {
                // first delete exisiting file
                if (File.Exists(_strPrintFileSpec))
                {
                    File.SetAttributes(_strPrintFileSpec, FileAttributes.Archive);
                    File.Delete(_strPrintFileSpec);
                }
            }
            catch (Exception ex)
            {
                showMsg(ex.Message);
            }
            // Styles, cover and contents are created before any table, since DefineTables appends
            // to the document's last section.
            MigraDocCore.DocumentObjectModel.Document document = CreateDocument();
            DefineTables(document, TenCSTables.enTabCSParam, dgvCSAforParameters, m_lstCSObjParamChanged, LocRM.GetString("STR_AssignCSObj2Param"));
            DefineTables(document, TenCSTables.enTabCSOper, dgvCSAforOperations, m_lstCSObjOperChanged, LocRM.GetString("STR_AssignCSObj2Oper"));
            DefineTables(document, TenCSTables.enTabCSActions, dgvCSAforActions, m_lstCSActionsChanged, LocRM.GetString("STR_LookUpTableCSActions"));
            DefineTables(document, TenCSTables.enTabCSObjects, dgvCSObjetcs, m_lstCSObjChanged, LocRM.GetString("STR_LookUpTableCSObj"));
            // No grid and no change list: the category rows come from the model inside
            // DefineTables.
            DefineTables(document, TenCSTables.enTabCatFctnGrp, null, null, LocRM.GetString("STR_FctnGrpCategories"));
            // Same path with the extension replaced, e.g. "cs.pdf" gives "cs.mdddl"; the file
            // holds the document in MigraDoc's DDL text form.
            DdlWriter.WriteToFile(document, Path.ChangeExtension(_strPrintFileSpec, ".mdddl"));

            // The true argument makes the renderer embed fonts with Unicode encoding.
            MigraDocCore.Rendering.PdfDocumentRenderer pdfRenderer = new MigraDocCore.Rendering.PdfDocumentRenderer(true)
                {
                    Document = document
                };
            // Render document
            pdfRenderer.RenderDocument();
            // Save document
            pdfRenderer.PdfDocument.Save(_strPrintFileSpec);
            // Opens the saved file with the application registered for PDF files.
            Process.Start(_strPrintFileSpec);  // open pdf file
        }
        // ----------------------------------------------------------------------------
        public Document CreateDocument()
        {
            // Sets the document metadata and adds styles, cover and contents. The cover's section
            // is the only one created, so all later tables go into it.
            MigraDocCore.DocumentObjectModel.Document document = new Document();
            document.Info.Title = "P30 Cyber Security Documentation";
            document.Info.Subject = "Assignments and Lookup Tables";
            document.Info.Author = "Documentation Team";
            DefineStyles(document);
            DefineCover(document);
            DefineTableOfContents(document);
            return document;
        }

        // ----------------------------------------------------------------------------
        public void DefineStyles(MigraDocCore.DocumentObjectModel.Document document)
        {
            // Get the predefined style Normal.
            document.Styles["Normal"].Font.Name = "Times New Roman";
            // Heading1 starts a new page, so each table heading added by DefineTables begins on a
            // fresh page.
            MigraDocCore.DocumentObjectModel.Style style = document.Styles["Heading1"];
            style.Font.Name = "Tahoma";
            style.Font.Size = 14;
            style.Font.Bold = true;
            style.Font.Color = MigraDocCore.DocumentObjectModel.Colors.DarkBlue;
            style.ParagraphFormat.PageBreakBefore = true;
            style.ParagraphFormat.SpaceAfter = 6;

            // Heading2: for a new paragraph heading i.e. different functinal group
            style = document.Styles["Heading2"];
            // Heading2 keeps the flow on the same page, for headings inside a table chapter.
            style.Font.Size = 12;
            style.Font.Bold = true;
            style.ParagraphFormat.PageBreakBefore = false;
            style.ParagraphFormat.SpaceBefore = 6;
            style.ParagraphFormat.SpaceAfter = 6;

            style = document.Styles["Heading3"];
            style.Font.Size = 10;
            style.Font.Bold = true;
            style.Font.Italic = true;
            style.ParagraphFormat.SpaceBefore = 6;
            style.ParagraphFormat.SpaceAfter = 3;

            // Right-aligned tab at 16 cm for header text and a centred tab at 8 cm for footer
            // text.
            document.Styles["Header"].ParagraphFormat.AddTabStop(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(16),
                MigraDocCore.DocumentObjectModel.TabAlignment.Right);
            document.Styles["Footer"].ParagraphFormat.AddTabStop(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(8),
                MigraDocCore.DocumentObjectModel.TabAlignment.Center);

            // A justified paragraph style with a 2.5 point border, 3 points padding and sky-blue
            // shading, derived from Normal.
            MigraDocCore.DocumentObjectModel.Style styleTB = document.Styles.AddStyle("TextBox", "Normal");
            styleTB.ParagraphFormat.Alignment = MigraDocCore.DocumentObjectModel.ParagraphAlignment.Justify;
            styleTB.ParagraphFormat.Borders.Width = 2.5;
            styleTB.ParagraphFormat.Borders.Distance = MigraDocCore.DocumentObjectModel.Unit.FromPoint(3);
            styleTB.ParagraphFormat.Shading.Color = MigraDocCore.DocumentObjectModel.Colors.SkyBlue;

            // Contents entries get a right tab at 16 cm with a dot leader, so page numbers line up
            // at the right margin.
            MigraDocCore.DocumentObjectModel.Style styleTOC = document.Styles.AddStyle("TOC", "Normal");
            styleTOC.ParagraphFormat.AddTabStop(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(16),
                MigraDocCore.DocumentObjectModel.TabAlignment.Right, MigraDocCore.DocumentObjectModel.TabLeader.Dots);
            styleTOC.ParagraphFormat.Font.Color = MigraDocCore.DocumentObjectModel.Colors.Blue;
        }

        // ----------------------------------------------------------------------------
        public void DefineCover(MigraDocCore.DocumentObjectModel.Document document)
        {

            // The cover is the first and only section; later pages are separated by page breaks
            // inside it.
            MigraDocCore.DocumentObjectModel.Section section = document.AddSection();
            MigraDocCore.DocumentObjectModel.Paragraph paragraph;

            paragraph = section.AddParagraph();
            paragraph.Format.SpaceAfter = "3cm";

            // The cover image is loaded from the process's current directory, not from the
            // executable's folder.
            string strImage = Environment.CurrentDirectory + "\\MivoLia_01.bmp";
            // the served MigraDoc port loads images through PdfSharpCore's ImageSharp source
            if (ImageSource.ImageSourceImpl == null) { ImageSource.ImageSourceImpl = new PdfSharpCore.Utils.ImageSharpImageSource<SixLabors.ImageSharp.PixelFormats.Rgba32>(); }
            MigraDocCore.DocumentObjectModel.Shapes.Image image = section.AddImage(ImageSource.FromFile(strImage));
            image.Width = "5cm";

            // Line breaks inside the string become line breaks in the cover paragraph.
            paragraph = section.AddParagraph("Assignment of Cyber Security Objects\n"
                        + "to Parameters and Interface Operations\n"
                        + "Lookup Tables Showing Cyber Security Objects and Actions");
            paragraph.Format.Font.Size = 16;
            paragraph.Format.Font.Color = MigraDocCore.DocumentObjectModel.Colors.DarkRed;
            paragraph.Format.SpaceBefore = "8cm";
            paragraph.Format.SpaceAfter = "3cm";
            
            paragraph = section.AddParagraph("Created: ");
            // The date field is filled at render time, so it shows the day the PDF was created.
            paragraph.AddDateField();
        }
        public void DefineTableOfContents(MigraDocCore.DocumentObjectModel.Document document)
        {
            // Continues in the cover's section after a page break; OutlineLevel 1 makes the
            // heading appear as a bookmark in the PDF.
            MigraDocCore.DocumentObjectModel.Section section = document.LastSection;
            section.AddPageBreak();
            MigraDocCore.DocumentObjectModel.Paragraph paragraph = section.AddParagraph("Table of Contents");
            paragraph.Format.Font.Size = 14;
            paragraph.Format.Font.Bold = true;
            paragraph.Format.SpaceAfter = 24;
            paragraph.Format.OutlineLevel = OutlineLevel.Level1;

            paragraph = section.AddParagraph();
            paragraph.Style = "TOC";
            // The link target and the page reference both use the bookmark name "Tables".
            MigraDocCore.DocumentObjectModel.Hyperlink hyperlink = paragraph.AddHyperlink("Tables");
            hyperlink.AddText("Tables\t");
            hyperlink.AddPageRefField("Tables");
        }
        // ----------------------------------------------------------------------------
        public void DefineTables(MigraDocCore.DocumentObjectModel.Document document, TenCSTables _CSTableType,
                                    DataGridView _dgvTable, List<string> _lstChanged, string _WorksheetTitle)
        {
            // The Heading1 style forces a page break, so every table starts on a new page.
            document.LastSection.AddParagraph(_WorksheetTitle, "Heading1");
            MigraDocCore.DocumentObjectModel.Tables.Table table = new MigraDocCore.DocumentObjectModel.Tables.Table();
            table.Borders.Width = 0.75;
            int iRow = 0;
            // A layout with no columns (enNotAssigned) leaves only the heading on the page.
            int iMaxColums = createTableColumns(table, _CSTableType, _dgvTable);
            if (iMaxColums < 1)
            {
                return;
            }
            iRow++;
            // if page is full of entries a new page has to be defined
            MigraDocCore.DocumentObjectModel.Tables.Row tableRow;
            int iColumn = 0;
            int iBodyRow = 0;
            // After 54 body rows the table so far, header included, is closed and a new page
            // starts; 120 rows give parts of 54, 54 and 12.
            int iMaxEntriesPerPage = 54;
            int iEntriesPerPage = 0;
            if (_dgvTable != null)
            {
                iEntriesPerPage = 0;
                // An image first column means the grid's first column shows the change symbol and
                // is exported from the change list instead.
                bool bCheckForCheckBoxCell = _dgvTable.Columns[0].CellType == typeof(DataGridViewImageCell);
                string strTableBodyContent = "";
                for (iBodyRow = 0; iBodyRow <= _dgvTable.RowCount - 1; iBodyRow++)
                {
                    tableRow = table.AddRow();
                    iEntriesPerPage++;
                    for (iColumn = 0; iColumn <= iMaxColums - 1; iColumn++)
                    {
                        if (bCheckForCheckBoxCell && iColumn == 0)
                        {
                            // The change list is read by body row, so it needs one entry per grid
                            // row whenever it is not null.
                            if ((_lstChanged != null) && (_lstChanged[iBodyRow] == "X"))
                            {
                                strTableBodyContent = "X";
                            }
                            else
                            {
                                strTableBodyContent = "";
                            }
                        }
                        else
                        {
                            // Cell values are converted with ToString, so every exported cell must
                            // hold a value.
                            strTableBodyContent = _dgvTable[iColumn, iBodyRow].Value.ToString();
                        }
                        tableRow.Cells[iColumn].AddParagraph(strTableBodyContent);
                    }
                    if (iEntriesPerPage >= iMaxEntriesPerPage)
                    {
                        // Each finished part gets a 1.5 point outer box before it is added.
                        table.SetEdge(0, 0, table.Columns.Count, table.Rows.Count,
                            Edge.Box, MigraDocCore.DocumentObjectModel.BorderStyle.Single, 1.5, MigraDocCore.DocumentObjectModel.Colors.Black);
                        // The clone is added because the same table object is cleared and reused
                        // for the next page.
                        document.LastSection.Add(table.Clone());
                        // start new page
                        document.LastSection.AddPageBreak();
                        // recreate table
                        table.Rows.Clear();
                        // Columns are cleared too, because createTableColumns adds the fixed
                        // columns and the header row again.
                        table.Columns.Clear();
                        iMaxColums = createTableColumns(table, _CSTableType, _dgvTable);
                        iRow = 1;
                        iEntriesPerPage = 0;
                    }
                }
            }
            else if (_CSTableType == TenCSTables.enTabCatFctnGrp)
            {
                // Category strings from the model, split on the same separator as the Excel
                // export.
                int iMaxItems = m_DMod.getAnzListFctGrpCategories;
                for (iBodyRow = 0; iBodyRow < iMaxItems - 1; iBodyRow++)
                {
                    tableRow = table.AddRow();
                    string strLine = m_DMod.getItemFctGrpCategory(iBodyRow);
                    string[] split = strLine.Split(cSeparator);
                    // Unlike the Excel export, a line with fewer than three parts goes whole into
                    // the middle description column.
                    if (split.Length < 3)
                    {
                        tableRow.Cells[1].AddParagraph(strLine);
                    }
                    else
                    {
                        tableRow.Cells[0].AddParagraph(split[0]);
                        tableRow.Cells[1].AddParagraph(split[1]);
                        tableRow.Cells[2].AddParagraph(split[2]);
                    }
                }
            }
            iRow += iBodyRow;
            // Boxes the last (or only) part, including a table that holds just its header row.
            table.SetEdge(0, 0, table.Columns.Count, table.Rows.Count,
                        Edge.Box, MigraDocCore.DocumentObjectModel.BorderStyle.Single, 1.5, MigraDocCore.DocumentObjectModel.Colors.Black);
            document.LastSection.Add(table);
        }
        // ----------------------------------------------------------------------------
        private int createTableColumns(MigraDocCore.DocumentObjectModel.Tables.Table _table, TenCSTables _CSTableType, DataGridView _dgvTable)
        {
            // Adds the fixed column widths for the table type, centres the first column, and
            // returns the number of columns the body will use.
            int iMaxColums = 0;
            switch (_CSTableType)
            {
                case TenCSTables.enTabCSParam:
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(1.8)).Format.Alignment
                       = MigraDocCore.DocumentObjectModel.ParagraphAlignment.Center;
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(1.3));
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(1.7));
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(5.7));
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(2.9));
                    // At least five columns, or the grid's column count if larger; the
                    // seven-column parameter grid gets the five fixed widths plus two 2 cm columns
                    // by the loop below.
                    iMaxColums = Math.Max(5, _dgvTable.ColumnCount);
                    break;
                case TenCSTables.enTabCSOper:
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(3.2)).Format.Alignment
                       = MigraDocCore.DocumentObjectModel.ParagraphAlignment.Center;
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(3.0));
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(1.8));
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(1.7));
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(2.7));
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(2.9));
                    // The operations grid has six columns, so the fixed layout covers it exactly.
                    iMaxColums = Math.Max(6, _dgvTable.ColumnCount);
                    break;
                case TenCSTables.enTabCSActions:
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(3.5)).Format.Alignment
                       = MigraDocCore.DocumentObjectModel.ParagraphAlignment.Center;
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(1.3));
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(1.9));
                    // The actions grid has three columns, matching the three fixed widths.
                    iMaxColums = Math.Max(3, _dgvTable.ColumnCount);
                    break;
                case TenCSTables.enTabCSObjects:
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(1.7)).Format.Alignment
                       = MigraDocCore.DocumentObjectModel.ParagraphAlignment.Center;
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(3.5));
                    // The CS objects grid has ID and name, matching the two fixed widths.
                    iMaxColums = Math.Max(2, _dgvTable.ColumnCount);
                    break;
                case TenCSTables.enTabCatFctnGrp:
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(2.5)).Format.Alignment
                       = MigraDocCore.DocumentObjectModel.ParagraphAlignment.Center;
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(9.0));
                    _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(2.5));
                    // Categories always use three columns: abbreviation, description and category.
                    iMaxColums = 3;
                    break;
            }
            // a grid with more columns than the fixed layout gets a column for each further grid column
            while (_dgvTable != null && _table.Columns.Count < iMaxColums) { _table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromCentimeter(2.0)); }
            // Header row built from the grid's column headers, shaded light green like the Excel
            // header.
            if ((iMaxColums >= 1) && _dgvTable != null)
            {
                string strHeader = "";
                DataGridViewCell dgvCell = _dgvTable.Columns[0].CellTemplate;
                // Here the check uses the column's cell template, while DefineTables checks the
                // column's CellType; both detect the image column.
                bool bCheckForCheckBoxCell = dgvCell.GetType() == typeof(DataGridViewImageCell);
                MigraDocCore.DocumentObjectModel.Tables.Row tableRow = _table.AddRow();
                tableRow.Shading.Color = MigraDocCore.DocumentObjectModel.Colors.LightGreen;
                int iColumn = 0;
                for (iColumn = 0; iColumn <= iMaxColums - 1; iColumn++)
                {
                    if (bCheckForCheckBoxCell && iColumn == 0)
                    {
                        strHeader = LocRM.GetString("STR_Changed");
                    }
                    else
                    {
                        strHeader = _dgvTable.Columns[iColumn].HeaderText;
                    }
                    tableRow.Cells[iColumn].AddParagraph(strHeader);
                }
            }
            else if ((iMaxColums >= 1) && _CSTableType == TenCSTables.enTabCatFctnGrp)
            {
                MigraDocCore.DocumentObjectModel.Tables.Row tableRow = _table.AddRow();
                tableRow.Shading.Color = MigraDocCore.DocumentObjectModel.Colors.LightGreen;
                tableRow.Cells[0].AddParagraph(LocRM.GetString("STR_Abbrevation"));
                tableRow.Cells[1].AddParagraph(LocRM.GetString("STR_Description"));
                tableRow.Cells[2].AddParagraph(LocRM.GetString("STR_Category"));
            }
            return iMaxColums;
        }
#endregion *******************************************************
#region *** Init classs members *****************************************

        /// <summary>
        /// Inits the class and shows the representation of cyber secucity objects to P30 parameters
        /// </summary>
        public FORM_CyberSecurityAssignments()
        {
            // Without a model the grids stay empty; this form only works through the other
            // constructor.
            InitializeComponent();
            MyInitializeComponent();
        }
        public FORM_CyberSecurityAssignments(dataModel _DMod, CDModGUI _DModGUI, Form _f, string _FontName,
            bool _bShowRnDSupport, bool _bShowRnDSupportComplete)
        {
            // The designer must create the controls first, because MyInitializeComponent attaches
            // handlers and tooltips to them.
            InitializeComponent();

            //Add any constructor code after InitializeComponent call
            MyInitializeComponent();

            // init parent form; parent form has to be released if form is closed to ensure run time protection
            m_DMod = _DMod;
            // The GUI helper supplies the DMod file spec, the tree building and the change symbols
            // used by every grid.
            m_DModGUI = _DModGUI;
            m_frmParent = _f;
            m_bShowRnDSupport = _bShowRnDSupport;
            m_bShowRnDSupportComplete = _bShowRnDSupportComplete;
            // assure default font
            if (string.IsNullOrEmpty(_FontName))
            {
                _FontName = m_cDefaultfont;
            }
            // The chosen font is applied by initView inside each assignTable method below, so it
            // must be set before they run.
            m_FontName = _FontName;
            Cursor.Current = Cursors.WaitCursor;
            // One progress step per item filled below, e.g. 100 parameter objects, 20 operation
            // objects and 8 CS objects give 128; with m_bShowRnDSupport and 15 actions another 20
            // + 15 are added, giving 163.
            int iMaxItemsToBeOperated = getNumberMaxItemsToBeOperated();
            startProgressBar(iMaxItemsToBeOperated, m_frmParent, LocRM.GetString("MSGLoadingCSAssignments"));
            // prepare table for view based on datagridview control
            assignTableParameterTree();
            assignTableParameter();
            // Sets the item lists of the operation and access action combos; a combo cell shows a
            // value only if it is in its list, so this must run before the tables that write into
            // those columns.
            assignTableCSObjects();
            assignTableAccessActions();
            // Both reduced modes remove the operations and actions tabs; only the full mode below
            // keeps and fills them.
            if (!m_bShowRnDSupport)
            {
                // Classic 30 DModEditor: Remove tab pages not needed and delete them from the collection
                foreach (TabPage tabPage in tcCyberSecAssignments.TabPages)
                {
                    if (tabPage.Name.Equals(tpOperObjects.Name))
                    {
                        tcCyberSecAssignments.TabPages.Remove(tpOperObjects);
                    }
                    if (tabPage.Name.Equals(tpOperActions.Name))
                    {
                        tcCyberSecAssignments.TabPages.Remove(tpOperActions);
                    }
                }
            }
            else if (!m_bShowRnDSupportComplete)
            {
                // show parameter only: Remove tab pages not needed and delete them from the collection
                foreach (TabPage tabPage in tcCyberSecAssignments.TabPages)
                {
                    if (tabPage.Name.Equals(tpOperObjects.Name))
                    {
                        tcCyberSecAssignments.TabPages.Remove(tpOperObjects);
                    }
                    if (tabPage.Name.Equals(tpOperActions.Name))
                    {
                        tcCyberSecAssignments.TabPages.Remove(tpOperActions);
                    }
                }
            }
            else
            {
                // prepare full presentation of variants (operand of action 1s position controler and table of actions )
                dgvCSAforOperations.Enabled = true;
                dgvCSAforOperations.Visible = true;
                // Runs after assignTableCSObjects, so the CS object combo of this grid already has
                // its item list.
                assignTableOperations();
                dgvCSAforActions.Enabled = true;
                dgvCSAforActions.Visible = true;
                assignTableActions();
            }
            closeProgressBar();
            // The wait cursor set above covers the whole loading phase.
            Cursor.Current = Cursors.Default;
            // This is used to block the open call by the parent classic 30 Editor
            FORM_Main.bDialogueToClose = true;
        }
        // ----------------------------------------------------------------------------
        private void MyInitializeComponent()
        {
            dgvCSAforParameters.CellValueChanged += new DataGridViewCellEventHandler(
                 this.dgvCSAforParameters_CellValueChanged);
            dgvMPAObjects.CellValueChanged += new DataGridViewCellEventHandler(
                 this.dgvMPAObjects_CellValueChanged);

            dgvCSAforParameters.CurrentCellDirtyStateChanged += new EventHandler(
                this.dgvCSAforParameters_CurrentCellDirtyStateChanged);
            dgvMPAObjects.CurrentCellDirtyStateChanged += new EventHandler(
                this.dgvMPAObjects_CurrentCellDirtyStateChanged);

            m_bMPAccessObjectChanged = false;
            m_iLastParameterIdx = 0;
            m_lastSearchType = FORM_DlgSearchMPA.TenSearchType._enUndefined;

            toolTipClose.SetToolTip(this.btnClose, LocRM.GetString("INFOSaveAndCloseCS"));
            toolTipSearch.SetToolTip(this.btnSearch, LocRM.GetString("INFOSearchParam"));
            toolTipSearchCont.SetToolTip(this.btnSearchContinue, LocRM.GetString("INFOSearchContinue"));
            toolTipResetSel.SetToolTip(this.btnRestoreSelection, LocRM.GetString("INFOResetSel"));
            toolTipResetAll.SetToolTip(this.btnRestoreAll, LocRM.GetString("INFOResetAll"));
            toolTipResetDefault.SetToolTip(this.btnRestoreDefault, LocRM.GetString("INFOResetToDefault"));
            toolTipPrintAll.SetToolTip(this.btnPrintAll, LocRM.GetString("INFOPrintAllCSitems"));
            tbcCspParamListMPAttrib.ToolTipText = LocRM.GetString("INFOMpAttributeLegend");
            tbcCspMPAttrib.ToolTipText = LocRM.GetString("INFOMpAttributeLegend");
            toolTipLookUpTable.SetToolTip(tcCyberSecAssignments.TabPages[1], "lookup table...");
        }

        /// <summary>
        /// allow immediate assignment of check symbol
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgvCSAforParameters_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            // Committing at once turns the combo choice into CellValueChanged while the list is
            // still open, so the change symbol updates immediately; the flag marks the change as
            // coming from the user.
            if (dgvCSAforParameters.IsCurrentCellDirty)
            {
                m_bOnEditAssignChangeSymbol = true;
                // This fires the cell value change event
                // Then the change symbol can be assigned
                dgvCSAforParameters.CommitEdit(DataGridViewDataErrorContexts.Commit);
            }
        }
        /// <summary>
        /// Compares the chosen CS object with the model's value for that parameter. A difference
        /// sets the change symbol, the "X" mark and the pending dictionary value; choosing the
        /// model value again clears the symbol and the mark and sets the pending value back.
        /// </summary>
        private void dgvCSAforParameters_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Header cells report row -1 and carry no parameter.
            if (e.RowIndex < 0)
            {
                return;
            }
            DataGridViewComboBoxCell combo
                 = (DataGridViewComboBoxCell)dgvCSAforParameters.Rows[e.RowIndex].Cells[cbcCspObjectMP.Index];
            if (combo.Value != null)
            {
                dgvCSAforParameters.Rows[e.RowIndex].Cells[cbcCspObjectMP.Index].Value = combo.Value;
                // address list contains mp address
                string strMPAddr = dgvCSAforParameters.Rows[e.RowIndex].Cells[tbcCspMPAddrList.Index].Value.ToString();
                // The row index is passed as a guess for the record index; checkMPIndex falls back
                // to the address text when the guess is wrong.
                int iMPIdx = checkMPIndex(strMPAddr, e.RowIndex);
                if (iMPIdx >= 0)
                {
                    dataModel.CRecMPAccessObject csMpAccessObject = m_DMod.getCsMPAccessObject(iMPIdx);
                    // Compares enum values, so a name that maps to the model's current object
                    // counts as unchanged even if the text differs.
                    m_bMPAccessObjectChanged = (csMpAccessObject.AccessObject != m_DMod.getEnumAccessObject(combo.Value.ToString()));
                    // The flag is consumed here, so a later programmatic write to this column does
                    // not repeat the update.
                    if (m_bOnEditAssignChangeSymbol)
                    {
                        m_bOnEditAssignChangeSymbol = false;
                        if (m_bMPAccessObjectChanged)
                        {
                            m_DModGUI.assignChangeSymbol(dgvCSAforParameters, e.RowIndex);
                            m_lstCSObjParamChanged[e.RowIndex] = "X";
                            // The entry is expected to exist because every row of this grid was
                            // added together with its dictionary entry in assignTableParameter; a
                            // missing key would throw.
                            TMPCSObject tmpCSObject = m_DictMPCSObjects[iMPIdx];
                            tmpCSObject.strCSObject = combo.Value.ToString();
                            tmpCSObject.bValueAssigned = true;
                            m_DictMPCSObjects[iMPIdx] = tmpCSObject;
                        }
                        else
                        {
                            m_DModGUI.resetChangeSymbol(dgvCSAforParameters, e.RowIndex);
                            m_lstCSObjParamChanged[e.RowIndex] = "";
                            TMPCSObject tmpCSObject = m_DictMPCSObjects[iMPIdx];
                            tmpCSObject.strCSObject = combo.Value.ToString();
                            tmpCSObject.bValueAssigned = false;
                            m_DictMPCSObjects[iMPIdx] = tmpCSObject;
                        }
                    }
                }
            }
        }
        private int getNumberMaxItemsToBeOperated()
        {
            // Counts the items the constructor fills, to size the loading progress bar.
            int iMaxItems = m_DMod.getNumberOfCSMPObjects()
                            + m_DMod.getNumberOfCSOperObjects()
                            + m_DMod.getNumberOfCSObjects();
            if (m_bShowRnDSupport)
            {
                iMaxItems += m_DMod.getNumberOfCSOperObjects() + m_DMod.getNumberOfCSActions();
            }
            return iMaxItems;
        }
        private List<string> getListOfCsObjects()
        {
            // One name per CS object in model order; the same trimmed names are written into the
            // combo cells, so each value matches a list item.
            List<string> lstCsObjects = new List<string>();
            int iNrOfCsObjects = m_DMod.getNumberOfCSObjects();
            for (int idxCsObject = 0; idxCsObject < iNrOfCsObjects; idxCsObject++)
            {
                string strCsObject = m_DMod.getCSObjectName(idxCsObject);
                lstCsObjects.Add(strCsObject.Trim()); // to avoid hidden offset in combo box
            }
            return lstCsObjects;
        }
        /// <summary>
        /// Shows the complete P30 tree [f ]
        /// </summary>
        private void assignTableParameterTree()
        {
            // prepare table for view
            initView(tvDModTree);
            // The font is applied even if no DMod is loaded, so the empty controls look
            // consistent.
            initView(dgvMPAObjects);
            // ---------------
            if (string.IsNullOrEmpty(m_DModGUI.getDModSpec()))
            {
                return; // if P30 DMod is not loaded to give a list to fill in is made no sense and makes work difficult
            }
            // ---------------
            cbcCspObjectMPTree.DataSource = getListOfCsObjects();
            // Without m_bShowRnDSupport all four CS object combos become read-only and the restore
            // and cancel buttons are hidden, leaving Close as the only exit.
            if (m_bShowRnDSupport == false)
            {
                cbcCspObjectMPTree.ReadOnly = true;
                cbcCspObjectMP.ReadOnly = true;
                cbcCSObjectOper.ReadOnly = true;
                cbcCsObjAcsActn.ReadOnly = true;
                btnRestoreSelection.Visible = false;
                btnRestoreAll.Visible = false;
                btnRestoreDefault.Visible = false;
                btnCancel.Visible = false;
            }
            else
            {
                cbcCspObjectMPTree.ReadOnly = false;
                cbcCspObjectMP.ReadOnly = false;
                cbcCSObjectOper.ReadOnly = false;
                cbcCsObjAcsActn.ReadOnly = false;
                btnRestoreSelection.Visible = true;
                btnRestoreAll.Visible = true;
                btnRestoreDefault.Visible = true;
                btnCancel.Visible = true;
            }
            // Builds the tree and fills m_DictTreeNodes; the node names become the section keys
            // passed to createParamAddressList.
            m_DModGUI.createDModTree(tvDModTree, m_DictTreeNodes, m_bShowRnDSupport, CDModGUI.TenParamTypeSelector.enAll);
            // Keeps the selected node highlighted while the grid next to it has focus.
            tvDModTree.HideSelection = false;
        }
        private void assignTableParameter()
        {
            // prepare table for view
            initView(dgvCSAforParameters);
            // With no CS parameter objects the dictionary keeps its previous content and the CSV
            // export may find nothing to write.
            if (m_DMod.getNumberOfCSMPObjects() <= 0)
            {
                return;
            }
            if (m_DictMPCSObjects == null)
            {
                m_DictMPCSObjects = new Dictionary<int, TMPCSObject>();
            }
            // Cleared before filling because Add below throws on a key that is already present.
            m_DictMPCSObjects.Clear(); // reset old values container for CS object values
            // The combo list must be set before the cells receive values from it.
            cbcCspObjectMP.DataSource = getListOfCsObjects();
            if (m_lstCSObjParamChanged == null)
            {
                m_lstCSObjParamChanged = new List<string>();
            }
            m_lstCSObjParamChanged.Clear();
            dataModel.CRecMPAccessObject csAccessObject;
            TMPCSObject newCsObject = new TMPCSObject();
            // Walks the model's CS parameter objects; each one that passes the filter adds one
            // grid row, one change-list entry and one dictionary entry, in step.
            for (int idxMP = 0; idxMP < m_DMod.getNumberOfCSMPObjects(); idxMP++)
            {
                setProgressBar();
                // && binds tighter than ||: a row is shown with m_bShowRnDSupport, or else only if
                // it is neither service info nor hidden.
                if (m_bShowRnDSupport
                        || !m_DMod.isMPServiceInfo(idxMP) && !m_DMod.isMPHidden(idxMP))
                {
                    csAccessObject = m_DMod.getCsMPAccessObject(idxMP);
                    if (csAccessObject != null)
                    {
                        int idxAdd = dgvCSAforParameters.Rows.Add();
                        DataGridViewRow dgvRow = dgvCSAforParameters.Rows[idxAdd];
                        // memory access object tree header
                        int iMPIndx = m_DMod.getMPIndex(csAccessObject.VOBx, csAccessObject.VOBy);
                        string strMPA = m_DMod.getMPAText(iMPIndx);
                        dgvRow.Cells[tbcCspMPAddrList.Index].Value = strMPA;
                        string strRefDescrptn = m_DMod.getFktGrpText(iMPIndx, m_DModLng) + " "
                                        + m_DMod.getDescrText(iMPIndx, m_DModLng);
                        dgvRow.Cells[tbcCspRefDescrptnList.Index].Value = strRefDescrptn;
                        strRefDescrptn = m_DMod.getFktGrpText(iMPIndx, 1) + " "
                                        + m_DMod.getDescrText(iMPIndx, 1);
                        dgvRow.Cells[tbcCspRegDescrptnList.Index].Value = strRefDescrptn;
                        // The access object enum value is used as the index of the CS object name.
                        string strCSObject = m_DMod.getCSObjectName((int)csAccessObject.AccessObject);
                        dgvRow.Cells[cbcCspObjectMP.Index].Value = strCSObject.Trim();
                        // Padded to five digits; the search and the tab handler convert it back
                        // with Convert.ToInt32, so "00042" matches record 42.
                        dgvRow.Cells[tbcCspIndexList.Index].Value = iMPIndx.ToString("00000");
                        // Example: a read-only parameter in the full view that is service info and
                        // not hidden gets "R  S _"; a writable hidden one gets "RW _ H".
                        string strMPAttrib = (m_DMod.isMPReadOnly(iMPIndx) || m_DMod.isMPReadOnlyFPC(iMPIndx)) ? "R " : "RW";
                        if (m_bShowRnDSupport)
                        {
                            strMPAttrib += m_DMod.isMPServiceInfo(iMPIndx) ? " S" : " _";
                            strMPAttrib += m_DMod.isMPHidden(iMPIndx) ? " H" : " _";
                        }
                        dgvRow.Cells[tbcCspParamListMPAttrib.Index].Value = strMPAttrib;
                        // Every row starts without a change symbol, matching the "" entry added
                        // next.
                        m_DModGUI.resetChangeSymbol(dgvCSAforParameters, idxAdd);
                        m_lstCSObjParamChanged.Add("");
                        newCsObject.iMPRecNr = iMPIndx;
                        newCsObject.strMPA = strMPA;
                        newCsObject.strCSObject = strCSObject.Trim();
                        newCsObject.bValueAssigned = false;
                        // Dictionary.Add throws if two CS parameter objects resolve to the same
                        // record index.
                        m_DictMPCSObjects.Add(iMPIndx, newCsObject);
                    }
                }
            }
        }
        private void assignTableAccessActions()
        {
            // prepare table for view
            initView(dgvCSAforP30Actions);
            // The access action grid needs both operation objects and CS actions; if either count
            // is zero the grid stays empty.
            if (m_DMod.getNumberOfCSOperObjects() <= 0)
            {
                return;
            }
            if (m_DMod.getNumberOfCSActions() <= 0)
            {
                return;
            }
            dataModel.CRecCSOperObject csOperObject;
            int iNrOfOperObjects = m_DMod.getNumberOfCSOperObjects(); // also store access actions
            int iNrOfCSActions = m_DMod.getNumberOfCSActions(); // also store access actions
            for (int idxOO = 0; idxOO < iNrOfOperObjects; idxOO++)
            {
                setProgressBar();
                csOperObject = m_DMod.getCSOperObject(idxOO);
                if (csOperObject != null)
                {
                    int idxAdd = dgvCSAforP30Actions.Rows.Add();
                    DataGridViewRow dgvRow = dgvCSAforP30Actions.Rows[idxAdd];
                    // Access Action
                    string strDescription = LocRM.GetString(csOperObject.FctName);
                    if (string.IsNullOrEmpty(strDescription))
                    {
                        strDescription = "";
                    }
                    dgvRow.Cells[tbcDescriptionAcsActn.Index].Value = strDescription;
                    dgvRow.Cells[tbcP30ActnAcsActn.Index].Value = csOperObject.ApplActnName;
                    // A zero telegram ID is shown blank; other values are hex, e.g. 200 becomes
                    // "C8". FUN and INF below stay decimal.
                    if (csOperObject.ASDU != 0)
                    {
                        dgvRow.Cells[tbcTlgrIDAcsActn.Index].Value = csOperObject.ASDU.ToString("X");
                    }
                    else
                    {
                        dgvRow.Cells[tbcTlgrIDAcsActn.Index].Value = "";
                    }
                    if (csOperObject.TlgrByte2 != 0)
                    {
                        dgvRow.Cells[tbcTlgrByte2AcsActn.Index].Value = csOperObject.TlgrByte2.ToString("X");
                    }
                    else
                    {
                        dgvRow.Cells[tbcTlgrByte2AcsActn.Index].Value = "";
                    }
                    if (csOperObject.FUN != 0)
                    {
                        dgvRow.Cells[tbcFUNAcsActn.Index].Value = csOperObject.FUN;
                    }
                    else
                    {
                        dgvRow.Cells[tbcFUNAcsActn.Index].Value = "";
                    }
                    if (csOperObject.INF != 0)
                    {
                        dgvRow.Cells[tbcINFAcsActn.Index].Value = csOperObject.INF;
                    }
                    else
                    {
                        dgvRow.Cells[tbcINFAcsActn.Index].Value = "";
                    }
                    // The CS object name must be in the combo's list set by assignTableCSObjects,
                    // or the grid cannot display it.
                    dgvRow.Cells[cbcCsObjAcsActn.Index].Value = csOperObject.CSObject;
                    // The CS action column is looked up by the P30 action name and left blank when
                    // none is found.
                    dataModel.CRecCSAction csAction = m_DMod.findAccessAction(csOperObject.ApplActnName);
                    if (csAction != null)
                    {
                        dgvRow.Cells[tbcCSActAcsActn.Index].Value = csAction.CSAction;
                    }
                    else
                    {
                        dgvRow.Cells[tbcCSActAcsActn.Index].Value = "";
                    }
                }
            }
        }
        /// <summary>
        /// Unlike the access action grid, this grid shows the raw values, zeros included, and only
        /// exists in the full view.
        /// </summary>
        private void assignTableOperations()
        {
            // prepare table for view
            initView(dgvCSAforOperations);
            if (m_DMod.getNumberOfCSOperObjects() <= 0)
            {
                return;
            }
            m_lstCSObjOperChanged = null;
            dataModel.CRecCSOperObject csOperObject;
            int iNrOfOperObjects = m_DMod.getNumberOfCSOperObjects();
            for (int idxOO = 0; idxOO < iNrOfOperObjects; idxOO++)
            {
                setProgressBar();
                csOperObject = m_DMod.getCSOperObject(idxOO);
                if (csOperObject != null)
                {
                    int idxAdd = dgvCSAforOperations.Rows.Add();
                    DataGridViewRow dgvRow = dgvCSAforOperations.Rows[idxAdd];
                    dgvRow.Cells[tbcFunctionName.Index].Value = csOperObject.FctName;
                    dgvRow.Cells[tbcTlgrID.Index].Value = csOperObject.ASDU;
                    dgvRow.Cells[tbcFUN.Index].Value = csOperObject.FUN;
                    dgvRow.Cells[tbcINF.Index].Value = csOperObject.INF;
                    dgvRow.Cells[tbcP30Actn.Index].Value = csOperObject.ApplActnName;
                    dgvRow.Cells[cbcCSObjectOper.Index].Value = csOperObject.CSObject;
                }
            }
        }
        /// <summary>
        /// Here, the CyberSecurity actions to be performed by P30 interface actions are presented
        /// </summary>
        private void assignTableActions()
        {
            // prepare table for view
            initView(dgvCSAforActions);
            // Each row shows one CS action with its action name and ASDU value as stored in the
            // model.
            if (m_DMod.getNumberOfCSActions() <= 0)
            {
                return;
            }
            m_lstCSActionsChanged = null;
            dataModel.CRecCSAction csActions;
            int iNrOfActions = m_DMod.getNumberOfCSActions();
            for (int idxOO = 0; idxOO < iNrOfActions; idxOO++)
            {
                setProgressBar();
                csActions = m_DMod.getCSAction(idxOO);
                if (csActions != null)
                {
                    int idxAdd = dgvCSAforActions.Rows.Add();
                    DataGridViewRow dgvRow = dgvCSAforActions.Rows[idxAdd];
                    dgvRow.Cells[tbcP30ActionOperObj.Index].Value = csActions.ActionName;
                    dgvRow.Cells[tbcASDUAction.Index].Value = csActions.ASDU;
                    dgvRow.Cells[tbcCSAction.Index].Value = csActions.CSAction;
                }
            }
        }
        /// <summary>
        /// This function shows the list of possible cs objects with there short description
        /// </summary>
        private void assignTableCSObjects()
        {
            // prepare table for view
            initView(dgvCSObjetcs);
            // Also supplies the combo lists of the operations and access actions grids, so it runs
            // before they are filled.
            if (m_DMod.getNumberOfCSObjects() <= 0)
            {
                return;
            }
            m_lstCSObjChanged = null;
            // fill combo box for CS Objects at tab pages
            cbcCSObjectOper.DataSource = getListOfCsObjects();
            cbcCsObjAcsActn.DataSource = getListOfCsObjects();
            dataModel.CRecCSObject csObjects;
            int iNrOfCsObjects = m_DMod.getNumberOfCSObjects();
            for (int idxOO = 0; idxOO < iNrOfCsObjects; idxOO++) // length of types of cyber security objects
            {
                setProgressBar();
                csObjects = m_DMod.getCSObject(idxOO);
                if (csObjects != null)
                {
                    dgvCSObjetcs.Rows.Add();
                    int iLastRow = dgvCSObjetcs.RowCount - 1;
                    dgvCSObjetcs.Rows[iLastRow].Cells[tbcObjectID.Index].Value = csObjects.ObjID;
                    // The name is looked up by the object's ID, not by the loop index.
                    string strObjectName = m_DMod.getCSObjectName(csObjects.ObjID);
                    dgvCSObjetcs.Rows[iLastRow].Cells[tbcObjectName.Index].Value = strObjectName.Trim();
                }
            }
        }
        /// <summary>
        /// Format data grid view tables to a common writing type.
        /// This is now P30 true type dependent, should be changed to variable selected font
        /// </summary>
        /// <param name="_dgvX"></param>
        private void initView(DataGridView _dgvX)
        {
            // apply font
            _dgvX.Font = new System.Drawing.Font(m_FontName, _dgvX.Font.Size);
            // apply font to headers
            _dgvX.ColumnHeadersDefaultCellStyle.Font = new System.Drawing.Font(m_FontName,
                                            _dgvX.Font.Size * 1.2F, System.Drawing.FontStyle.Bold);
        }
        /// <summary>
        /// The second assignment replaces the first: the tree ends up in the chosen font, bold, at
        /// 1.2 times the previous size, e.g. 8.25 points become 9.9.
        /// </summary>
        private void initView(TreeView _tvX)
        {
            // apply font
            _tvX.Font = new System.Drawing.Font(m_FontName, _tvX.Font.Size);
            // apply font to headers
            _tvX.Font = new System.Drawing.Font(m_FontName,
                                            _tvX.Font.Size * 1.2F, System.Drawing.FontStyle.Bold);
        }
        /// <summary>
        /// Writes every pending parameter value to the model, changed or not. Each row of the P30
        /// actions grid whose combo is not "Not Assigned" is then written by P30 action name; any
        /// failure of setCSObjectOper turns the final result into an error message.
        /// </summary>
        private void saveParameterObjects()
        {
            bool bNoErrorFound = true;
            int iMPIdx = 0;
            // In the read-only view nothing could have changed, so nothing is written.
            if (!m_bShowRnDSupport) // no assignment modification allowed!
            {
                return;
            }
            if (m_DictMPCSObjects.Count > 0)
            {
                startProgressBar(m_DictMPCSObjects.Count + dgvCSAforOperations.Rows.Count, m_frmParent, LocRM.GetString("MSGSavingCyberSecAssignments"));
                foreach (KeyValuePair<int, TMPCSObject> item in m_DictMPCSObjects)
                {
                    iMPIdx = item.Value.iMPRecNr;
                    string strCSObject = item.Value.strCSObject;
                    m_DMod.setCspObjectMP(iMPIdx, strCSObject);
                    setProgressBar();
                }

                foreach (DataGridViewRow dgvRow in dgvCSAforP30Actions.Rows)
                {
                    string strCSObject = dgvRow.Cells[cbcCsObjAcsActn.Index].Value.ToString();
                    setProgressBar();
                    // "Not Assigned" is the text the tree grid shows for parameters without a
                    // pending entry; such rows are left unchanged in the model.
                    if (strCSObject == "Not Assigned")
                    {
                        continue;
                    }
                    // The model matches by P30 action name; the result of each call is ANDed, so
                    // one failure is enough to show the message.
                    string strPSObjectName = dgvRow.Cells[tbcP30ActnAcsActn.Index].Value.ToString();
                    // memory array could be altered because double entries have same name but different access number
                    bNoErrorFound &= m_DMod.setCSObjectOper(strPSObjectName, strCSObject);
                }
                closeProgressBar();
            }
            // The message adds the tooltip text of the fourth parameter column as extra
            // information.
            if (!bNoErrorFound)
            {
                showMsg(LocRM.GetString("MSGMPNotFoundItemNotSaved") + System.Environment.NewLine
                                        + dgvCSAforParameters.Columns[3].ToolTipText);
            }
        }
        /// <summary>
        /// Writes the CS object shown in each row of the parameter list directly to the model. Rows
        /// whose address cannot be resolved are skipped and reported once at the end.
        /// </summary>
        private void saveParameterObjectsFromMPObjects()
        {
            bool bErrorFound = false;
            int idxParam = 0;
            if (dgvCSAforParameters.RowCount > 0)
            {
                startProgressBar(dgvCSAforParameters.RowCount, m_frmParent, LocRM.GetString("MSGSavingCyberSecAssignments"));
                foreach (DataGridViewRow dgvRow in dgvCSAforParameters.Rows)
                {
                    setProgressBar();
                    // Deselecting each row as it is processed leaves no selection behind after the
                    // save.
                    dgvRow.Selected = false;
                    // address list contains mp address
                    string strMPAddr = dgvRow.Cells[tbcCspMPAddrList.Index].Value.ToString();
                    idxParam = checkMPIndex(strMPAddr, dgvRow.Index);
                    if (idxParam < 0)
                    {
                        bErrorFound = true;
                        continue;
                    }
                    string strCSObjectMP = dgvRow.Cells[cbcCspObjectMP.Index].Value.ToString();
                    // memory array could be altered because double entries have same name but different access number
                    m_DMod.setCspObjectMP(idxParam, strCSObjectMP);
                }
                closeProgressBar();
            }
            if (bErrorFound)
            {
                showMsg(LocRM.GetString("MSGMPNotFoundItemNotSaved") + System.Environment.NewLine
                                        + dgvCSAforParameters.Columns[3].ToolTipText);
            }
        }
        /// <summary>
        /// _iMPIdx may serve or may not serve as an input!
        /// It can save time in case the index is available
        /// but, 
        /// The _strMPAddr must serve as correct variable
        /// </summary>
        /// <param name="_strMPAddr"></param>
        /// <param name="_iMPIdx"></param>
        /// <returns>the correct MPIndex probably found by input arguments </returns>
        private int checkMPIndex(string _strMPAddr, int _iMPIdx)
        {
            // first check if the assumtion (row idx = MP Idx) holds
            string strCheck = m_DMod.getMPAText(_iMPIdx);
            // Fast path: if the guessed index has exactly this address text, it is used as is.
            if (strCheck == _strMPAddr)
            {
                return _iMPIdx;
            }
            // no there seems to be an difference between expectation and available entries in DMod
            // cross check the parameter address
            string[] split = _strMPAddr.Split('.');
            // The address must split into at least two dot-separated parts, e.g. "12.34"; anything
            // shorter returns -1.
            if (split.Length < 2)
            {
                return -1;
            }
            if (string.IsNullOrEmpty(split[0].Trim()))
            {
                return -1;
            }
            if (string.IsNullOrEmpty(split[1].Trim()))
            {
                return -1;
            }
            // call function with expectation
            return m_DMod.getMPIndex(
                        System.Convert.ToInt32(split[0]), System.Convert.ToInt32(split[1]), _iMPIdx);
        }
#endregion ***************************************************
#region ** message handling - use 30Medit resource file ***

        private void showMsg(string _strMsg)
        {
            // Every information message uses the parent form as owner and the localized info
            // title.
            MyMsgBox setDevelopper = new MyMsgBox(m_frmParent);
            setDevelopper.Show(_strMsg, LocRM.GetString("MSGInfo"), MessageBoxIcon.Information);
        }
        private DialogResult queryMsg(string msg)
        {
            // Returns OK or Cancel; the reset handlers go on only with OK.
            MyMsgBox queryResetAll = new MyMsgBox(m_frmParent);
            return queryResetAll.Show(msg, LocRM.GetString("MSG_Undo"),
                                        MessageBoxIcon.Warning, MessageBoxButtons.OKCancel);
        }
#endregion ***************************************************
#region ********* progress bar
        private void startProgressBar(int _iNrOfItems, Form _frmParent, string _strUsage)
        {
            // An open bar is closed first, so only one progress bar exists at a time.
            if (m_frmProgressBar != null)
            {
                m_frmProgressBar.Close();
                m_frmProgressBar = null;
            }
            m_frmProgressBar = new FORM_ProgressBar(_iNrOfItems, _frmParent);
            m_frmProgressBar.setUsage(_strUsage);
            // The argument-less setProgressBar starts counting from 0 again.
            m_iProgressCounter = 0;
        }
        /// <summary>
        ///  this adds the additional cache to the max value to allow for dgv sort
        /// </summary>
        /// <param name="_Max"></param>
        private void Add2ProgressbarMaximum(int _Max)
        {
            // Raises the maximum of the current bar; there is no null check, so a bar must be
            // open.
            m_frmProgressBar.AddToMaximum(_Max);
        }
        private void setProgressBar(int _Value)
        {
            // Does nothing when no bar was started, so callers need not check.
            if (m_frmProgressBar == null)
            {
                return;
            }
            m_frmProgressBar.setProgress(_Value);
        }
        private void setProgressBar()
        {
            if (m_frmProgressBar == null)
            {
                return;
            }
            // Shows the current count, then increments it, so the first call shows 0.
            m_frmProgressBar.setProgress(m_iProgressCounter);
            m_iProgressCounter++;
        }
        private void closeProgressBar()
        {
            if (m_frmProgressBar == null)
            {
                return;
            }
            // The field keeps its reference after closing; the next startProgressBar closes it
            // again before replacing it.
            m_frmProgressBar.Close();
        }
        #endregion
#region *** Dialogue - Save to disc or do not save to disc ***

        private void btnClose_Click(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;
            // The pending values are written to the model before the form is closed and disposed.
            saveParameterObjects();
            Cursor.Current = Cursors.Default;

            // close the dialogue - no save of table procedure only close function
            this.Close();
            this.Dispose();

            // These lines open the dialogue if a P30 DMod is loaded and
            // the CS objects are enabled
            FORM_Main.bDialogueToClose = false;
            FORM_Main.FormEdtDMod.Update();
        }
        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Nothing is written to the model here; all pending choices are lost if the user
            // confirms.
            MyMsgBox setDevelopper = new MyMsgBox(m_frmParent);
            DialogResult bDialogResult = setDevelopper.Show(LocRM.GetString("MSGDialogueToCloseAndCancel"), LocRM.GetString("DLGMainTitle"),
                                            MessageBoxIcon.Warning, MessageBoxButtons.OKCancel);
            if (bDialogResult == DialogResult.OK)
            {
                // close the dialogue - no save of table procedure only close function
                this.Close();
                this.Dispose();
                FORM_Main.bDialogueToClose = false;
            }
        }
        private void FORM_CyberSecurityAssignments_Load(object sender, EventArgs e)
        {
        }
        #endregion ***************************************************
#region ********** Reset selection , all or all cyber object assignments *******
        private void btnRestoreSelection_Click(object sender, EventArgs e)
        {
            int iCurrentRow = 0;
            try
            {
                // Without a current cell CurrentCell is null and the access throws; the catch
                // treats that as nothing to restore.
                iCurrentRow = dgvCSAforParameters.CurrentCell.RowIndex;
            }
            catch
            {
                return; // line is not valid
            }

            string strMPAddr = dgvCSAforParameters.Rows[iCurrentRow].Cells[tbcCspMPAddrList.Index].Value.ToString();
            // Resolves the record from the row's address, using the row index as a guess.
            int idxParam = checkMPIndex(strMPAddr, iCurrentRow);
            dataModel.CRecMPAccessObject csAccessObject = m_DMod.getCsMPAccessObject(idxParam);
            string strCSObject = m_DMod.getCSObjectName((int)csAccessObject.AccessObject);
            // Writing the cell fires CellValueChanged, but the edit flag is not set, so the change
            // list and the dictionary are updated explicitly below.
            dgvCSAforParameters.Rows[iCurrentRow].Cells[cbcCspObjectMP.Index].Value = strCSObject;
            m_DModGUI.resetChangeSymbol(dgvCSAforParameters, iCurrentRow);
            m_lstCSObjParamChanged[iCurrentRow] = "";
            TMPCSObject tmpCSObject = m_DictMPCSObjects[idxParam];
            tmpCSObject.strCSObject = strCSObject.Trim();
            tmpCSObject.bValueAssigned = false;
            m_DictMPCSObjects[idxParam] = tmpCSObject;
        }
        private void btnRestoreAll_Click_TestVariante(object sender, EventArgs e)
        {
            // Resets all rows without asking, passing each row index to the progress bar
            // explicitly.
            int iLines = dgvCSAforParameters.RowCount;
            Cursor.Current = Cursors.WaitCursor;
            startProgressBar(iLines, m_frmParent, LocRM.GetString("MSGResettingAllCSAssignments"));
            // execute the replace procedure
            for (int i = 0; i < iLines; i++)
            {
                setProgressBar(i);
                DataGridViewRow dgvRow = dgvCSAforParameters.Rows[i];
                resetCSAforParametersRow(dgvRow, i);
            }
            closeProgressBar();
            Cursor.Current = Cursors.Default;
        }
        private void btnRestoreAll_Click(object sender, EventArgs e)
        {
            // Asks first, because every pending change in the parameter list is lost.
            DialogResult bDialogResult = queryMsg(LocRM.GetString("MSGQueryResetAll"));
            if (bDialogResult != DialogResult.OK)
            {
                return;
            }
            // Rows are counted in the same order as the change list, so i matches each row's
            // change-list index.
            int iLines = dgvCSAforParameters.Rows.Count;
            int i = 0;
            Cursor.Current = Cursors.WaitCursor;
            startProgressBar(iLines, m_frmParent, LocRM.GetString("MSGResettingAllCSAssignments"));
            // execute the replace procedure
            foreach (DataGridViewRow dgvRow in dgvCSAforParameters.Rows)
            {
                setProgressBar(i);
                resetCSAforParametersRow(dgvRow, i);
                i++;
           }
            closeProgressBar();
            Cursor.Current = Cursors.Default;
        }
        public void resetCSAforParametersRow(DataGridViewRow row, int iRow)
        {
            // Restores one row to the model value: combo cell, change symbol, change-list entry
            // and pending dictionary entry.
            string strMPAddr = row.Cells[tbcCspMPAddrList.Index].Value.ToString();
            int idxParam = checkMPIndex(strMPAddr, iRow);
            dataModel.CRecMPAccessObject csAccessObject = m_DMod.getCsMPAccessObject(idxParam);
            // The combo receives the untrimmed name while the dictionary below receives the
            // trimmed one.
            string strCSObject = m_DMod.getCSObjectName((int)csAccessObject.AccessObject);
            row.Cells[cbcCspObjectMP.Index].Value = strCSObject;
            m_DModGUI.resetChangeSymbol(dgvCSAforParameters, iRow);
            m_lstCSObjParamChanged[iRow] = "";
            // The pending value follows the reset, so saveParameterObjects keeps the model value.
            TMPCSObject tmpCSObject = m_DictMPCSObjects[idxParam];
            tmpCSObject.strCSObject = strCSObject.Trim();
            tmpCSObject.bValueAssigned = false;
            m_DictMPCSObjects[idxParam] = tmpCSObject;
        }

        private void btnRestoreDefault_Click(object sender, EventArgs e)
        {
            // Asks before overwriting the model's CS settings with defaults.
            DialogResult bDialogResult = queryMsg(LocRM.GetString("MSGQueryResetToDefault"));
            if (bDialogResult != DialogResult.OK)
            {
                return;
            }
            // All four model tables return to their defaults before the grid is reset from the
            // model.
            m_DMod.reassignDefaultCyberSecSettings();
            m_DMod.reassignDefaultCSOperObjects();
            m_DMod.reassignDefaultCSObjects();
            m_DMod.reassignDefaultCSActions();
            // The grid reset goes through the restore-all handler, which shows its own
            // confirmation, so the user is asked twice.
            btnRestoreAll_Click(sender, e);
        }
        #endregion **************************************************************
#region *** Print of table ***

        private void btnPrintAll_Click(object sender, EventArgs e)
        {
            // The print dialog starts in the folder of the loaded DMod file.
            string strDefaultDir = System.IO.Path.GetDirectoryName
                                        (m_DModGUI.getDModSpec());
            string strCurrentDir = saveFileDialog1.InitialDirectory; 
            // Position and size of the parent form, used to place the print dialog.
            Position frmPos = new Position(m_frmParent.Location.X, m_frmParent.Location.Y, 
                                            m_frmParent.Width, m_frmParent.Height);
            FORM_PrintFile dlgPrintData = new FORM_PrintFile(strDefaultDir,
                                            strCurrentDir, "", false, frmPos);
            if (dlgPrintData.ShowDialog() != DialogResult.OK)
            {
                return;
            }
            if (dlgPrintData.isPrintFileDefined() == false)
            {
                return;
            }
            string strPrintFileSpec = dlgPrintData.PrintFile;
            // The chosen file type selects the exporter; an unlisted type does nothing.
            switch(dlgPrintData.PrintFileType)
            {
                case FORM_PrintFile.TenPrintFileType._enExcelFile:
                    printAsExcelFileForCS(strPrintFileSpec);
                    break;
                case FORM_PrintFile.TenPrintFileType._enPdfFile:
                    printAsPdfFileForCS(strPrintFileSpec, m_DMod);
                    break;
                case FORM_PrintFile.TenPrintFileType._enCsvFile:
                    printAsCsvFileForCS(strPrintFileSpec, m_DMod);
                    break;
            }
        }

#endregion ***********************************************************************
#region *** Search parameter **************************************
        private int getRowIndexInDgvCSAforParameters(int _iRecNrMP)
        {
            // A negative record number means the search found nothing, so there is no row either.
            if (_iRecNrMP < 0) // nothing found by description
            {
                return -1;
            } 
            int iRowIndex = -1;
            // Fast path: row n often holds record n; its index column is parsed and compared.
            if (_iRecNrMP < dgvCSAforParameters.Rows.Count)
            {
                try
                {
                iRowIndex = System.Convert.ToInt32(
                     dgvCSAforParameters.Rows[_iRecNrMP].Cells[tbcCspIndexList.Index].Value);
                }
                catch
                {
                    return -1;
                }
                if (iRowIndex == _iRecNrMP)
                {
                    return iRowIndex;
                }
                iRowIndex = -1;
            }
            // Slow path: a linear scan, e.g. record 42 shown in row 40 is found there after the
            // fast check at row 42 fails.
            foreach(DataGridViewRow dgvrow in dgvCSAforParameters.Rows)
            {
                int iRecNr = System.Convert.ToInt32(
                     dgvrow.Cells[tbcCspIndexList.Index].Value);
                if (_iRecNrMP == iRecNr)
                {
                    iRowIndex = dgvrow.Index;
                    break;
                }
            }
            return iRowIndex;
        }
        private void setFocusInDModTree(int _iRecNrMP)
        {
            // Uses the chapter number and function group text to find the tree node.
            string strKey = "";
            string strKapNr = "";
            getMPKeys(_iRecNrMP, out strKey, out strKapNr);
            if (string.IsNullOrEmpty(strKey) || string.IsNullOrEmpty(strKapNr))
            {
                return;
            }
            // Split string every two characters to get (nested) index at tree
            List<string> iSections = Enumerable.Range(0, strKapNr.Length).GroupBy(
                x => x / 2).Select(x => new string(x.Select(
                y => strKapNr[y]).ToArray())).ToList();

            // remove trailing zeros
            int ii = 0;
            // Counts down from the last group past trailing "00" groups: for "03","02","00" the
            // loop stops at ii = 2, the nesting depth.
            ii = iSections.Count;
            for (; ii >= 0; ii--)
            {
                if (System.Convert.ToInt16(iSections[ii - 1]) != 0)
                {
                    break;
                }
            }
            CsDMod.Uti.MenuNode xTreeNode;
            m_DictTreeNodes.TryGetValue(strKey, out xTreeNode);
            // The depth selects how many levels to descend; with ii = 2 and "03" the node is
            // Nodes[3].Nodes[SequenceNrInSection]. Levels below the top subtract 1 from their
            // group number.
            switch (ii)
            {
                case 1:
                    tvDModTree.SelectedNode = tvDModTree.Nodes[xTreeNode.SequenceNrInSection];
                    break;
                case 2:
                    tvDModTree.SelectedNode = tvDModTree.Nodes[
                        System.Convert.ToInt16(iSections[0])].Nodes[xTreeNode.SequenceNrInSection];
                    break;
                case 3:
                    tvDModTree.SelectedNode = tvDModTree.Nodes[System.Convert.ToInt16(iSections[0])].Nodes[
                        System.Convert.ToInt16(iSections[1]) - 1].Nodes[xTreeNode.SequenceNrInSection];
                    break;
                case 4:
                    tvDModTree.SelectedNode = tvDModTree.Nodes[System.Convert.ToInt16(iSections[0])].Nodes[
                        System.Convert.ToInt16(iSections[1]) - 1].Nodes[System.Convert.ToInt16(iSections[2]) - 1].Nodes[xTreeNode.SequenceNrInSection];
                    break;
            }
            // Repaints so the new selection shows while focus stays elsewhere.
            tvDModTree.Refresh();
        }
        private void getMPKeys(int _iRecNrMP, out string _strKey, out string _strKapNr)
        {
            // Empty outputs signal that no key could be built; both callers return early then.
            _strKey = "";
            _strKapNr = "";
            string strMPDescribtn = m_DMod.getFktGrpText(_iRecNrMP, 0);
            int iMenuTabIdx = m_DMod.lookupMenuTabIndex(_iRecNrMP);
            _strKapNr = m_DMod.getMenuKapitelNr(iMenuTabIdx);
            // Same key format as in m_DictTreeNodes: chapter number, "/", function group text.
            _strKey = _strKapNr + @"/" + strMPDescribtn;
        }
        private void setFocusInDataGridView(DataGridView _dgvObject, int _iRecNrMP)
        {
            string strKey = "";
            string strKapNr = "";
            getMPKeys(_iRecNrMP, out strKey, out strKapNr);
            if (string.IsNullOrEmpty(strKey) || string.IsNullOrEmpty(strKapNr))
            {
                return;
            }

            // An empty grid is first filled for the parameter's tree section, using the same cell
            // callback as a tree selection.
            if ((dgvMPAObjects == null) || (dgvMPAObjects.Rows.Count == 0))
            {
                m_DModGUI.createParamAddressList(strKey, dgvMPAObjects, m_DictTreeNodes, createAndAssignCellValues, m_bShowRnDSupport);
                dgvMPAObjects.Refresh();
            }
            int iRowIdx = -1;
            // The index column holds the plain record number, so it is compared as a number.
            for (int iRow = 0; iRow < dgvMPAObjects.Rows.Count; iRow++)
            {
                if (System.Convert.ToInt16(dgvMPAObjects.Rows[iRow].Cells[
                                                tbcCspMPIndexMPTree.Index].Value) == _iRecNrMP)
                {
                    iRowIdx = iRow;
                    break;
                }
            }
            if ((iRowIdx >= 0) && (iRowIdx < dgvMPAObjects.Rows.Count))
            {
                dgvMPAObjects.ClearSelection();
                dgvMPAObjects.Rows[iRowIdx].Selected = true;
                dgvMPAObjects.Refresh();
                dgvMPAObjects.CurrentCell = dgvMPAObjects.Rows[iRowIdx].Cells[1];
                int iMaxDisplayedRows = dgvMPAObjects.DisplayedRowCount(true);
                // Scrolls so the hit sits mid-view: row 50 with 20 visible rows makes row 40 the
                // first displayed, never below 0.
                dgvMPAObjects.FirstDisplayedScrollingRowIndex = Math.Max(0, (iRowIdx - iMaxDisplayedRows / 2));
            }
        }
        /// <summary>
        /// Procedure to handle position selection of data grid view of isolated parameters. 
        /// In addition the tree view could also navigate to the designated parameter.
        /// </summary>
        /// <param name="_iMPx"></param>
        /// <param name="_iMPy"></param>
        private void selectParameter(int _iMPx, int _iMPy)
        {
            // find in complete DMod tree data base
            int iRecNrMP = m_DMod.getMPIndex(_iMPx, _iMPy);
            // Unknown addresses are reported in three-digit parts, e.g. 12 and 34 give "012.034".
            if (iRecNrMP < 0)
            {
                showMsg(LocRM.GetString("MSGNotFound") + ": " + _iMPx.ToString("000")
                                                        + @"." + _iMPy.ToString("000"));

                return;
            }
            // The search target depends on the tab: the tree tab moves the tree and its grid, the
            // list tab only the parameter list.
            string strTabName = tcCyberSecAssignments.SelectedTab.Name;
            if (strTabName == tpMPObjectsTree.Name)
            {
                setFocusInDModTree(iRecNrMP);
                setFocusInDataGridView(dgvMPAObjects, iRecNrMP);
            }
            else if (strTabName == tpMPObjects.Name)
            {
                // find in reduced MP tree == Parameter Objects
                int iRowIdx = getRowIndexInDgvCSAforParameters(iRecNrMP);
                // A parameter not shown in the list, e.g. a hidden one in the reduced view, is
                // reported as not found.
                if (iRowIdx < 0)
                {
                    showMsg(LocRM.GetString("MSGNotFound") + ": " + _iMPx.ToString("000")
                                                            + @"." + _iMPy.ToString("000"));
                    return;
                }
                dgvCSAforParameters.ClearSelection();
                dgvCSAforParameters.Rows[iRowIdx].Selected = true;
                dgvCSAforParameters.Refresh();
                // Setting CurrentCell to column 1 scrolls the grid so the row is visible.
                dgvCSAforParameters.CurrentCell = dgvCSAforParameters.Rows[iRowIdx].Cells[1];
                // set focus to the first displayed row on DataGridView
                int iMaxDisplayedRows = dgvCSAforParameters.DisplayedRowCount(true);
                // The order is important here. Otherwise there is problem to show the row indexes 
                dgvCSAforParameters.FirstDisplayedScrollingRowIndex = Math.Max(0, (iRowIdx - iMaxDisplayedRows / 2));
            }
        }
        private void selectParameter(string _MPDescription, int _iLanguage)
        {
            // Description search: in the tree tab the model searches from m_iRecNrMP4Search; in
            // the list tab a case-insensitive substring search runs over the grid rows.
            string strTabName = tcCyberSecAssignments.SelectedTab.Name;
            if (strTabName == tpMPObjectsTree.Name)
            {
                // find in complete DMod tree data base
                int iRecNrMP = m_DMod.findParamWithDescr(_MPDescription, m_iRecNrMP4Search, _iLanguage);
                if (iRecNrMP < 0)
                {
                    showMsg(LocRM.GetString("MSGNotFound") + ": " + _MPDescription);
                    return;
                }
                // The next search resumes one record past this hit.
                m_iRecNrMP4Search = iRecNrMP + 1; // for next loop if required
                setFocusInDModTree(iRecNrMP);
                setFocusInDataGridView(dgvMPAObjects, iRecNrMP);
            }
            else if (strTabName == tpMPObjects.Name)
            {
                // find in reduced MP tree == Parameter Objects
                int iRowIdxStart = m_iLastParameterIdx == 0 ? 0 : m_iLastParameterIdx + 1;
                string strTmpDescription = "";
                // Both sides are lower-cased, so "Volt" matches "voltage".
                _MPDescription = _MPDescription.ToLower();
                int iAnzMpRows = dgvCSAforParameters.Rows.Count;
                int iRowIdx = -1;
                for (int idx = iRowIdxStart; idx < iAnzMpRows && (iRowIdx < 0); idx++)
                {
                    // True only for language 1, which searches the second description column;
                    // every other value searches the first.
                    if ((_iLanguage != 0) && (_iLanguage == 1))
                    {
                        strTmpDescription = dgvCSAforParameters.Rows[idx].Cells[
                                                    tbcCspRegDescrptnList.Index].Value.ToString();
                    }
                    else
                    {
                        strTmpDescription = dgvCSAforParameters.Rows[idx].Cells[
                                                    tbcCspRefDescrptnList.Index].Value.ToString();
                    }
                    strTmpDescription = strTmpDescription.ToLower();
                    if (strTmpDescription.Contains(_MPDescription))
                    {
                        iRowIdx = idx;
                        break;
                    }
                }
                if (iRowIdx < 0)
                {
                    showMsg(LocRM.GetString("MSGNotFound") + ": " + _MPDescription);
                    return;
                }
                // Stored so F3 or search-continue goes on after this row.
                m_iLastParameterIdx = iRowIdx;
                dgvCSAforParameters.ClearSelection();
                dgvCSAforParameters.Rows[iRowIdx].Selected = true;
                dgvCSAforParameters.Refresh();
                dgvCSAforParameters.CurrentCell = dgvCSAforParameters.Rows[iRowIdx].Cells[1];
                // set focus to the first displayed row on DataGridView
                int iMaxDisplayedRows = dgvCSAforParameters.DisplayedRowCount(true);
                // The order is important here. Otherwise there is problem to show the row indexes 
                dgvCSAforParameters.FirstDisplayedScrollingRowIndex = Math.Max(0, (iRowIdx - iMaxDisplayedRows / 2));
            }
        }
        private void dgvCSAforParameters_CellContentDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            // The search dialog opens only on a double-click on the address or first description
            // column.
            if (e.RowIndex < 0)
            {
                return;
            }
            if ((e.ColumnIndex != tbcCspMPAddrList.Index)
                && (e.ColumnIndex != tbcCspRefDescrptnList.Index))
            {
                return;
            }
            getSearchArguments();
        }
        private void getSearchArguments()
        {
            // The dialog is prefilled with the last search, so a repeated search needs no typing.
            FORM_DlgSearchMPA dlgSearchMPA = new FORM_DlgSearchMPA();
            dlgSearchMPA.StartPosition = FormStartPosition.CenterParent;
            dlgSearchMPA.iMPx = m_iLastMPx;
            dlgSearchMPA.iMPy = m_iLastMPy;
            dlgSearchMPA.MPRefDescription = m_strLastMPDescription;
            dlgSearchMPA.MPRegDescription = m_strLastMPDescription;
            dlgSearchMPA.Refresh();
            dlgSearchMPA.SearchTargetSet(tcCyberSecAssignments.SelectedTab.Text);
            DialogResult dlgResult = dlgSearchMPA.ShowDialog();
            switch (dlgResult)
            {
                // OK starts a new search and Retry continues; only OK resets the list resume row,
                // while both reset the tree resume record.
                case DialogResult.OK:
                case DialogResult.Retry:
                    if (dlgResult != DialogResult.Retry)
                    {
                        m_iLastParameterIdx = 0; // for dgv
                    }
                    m_iRecNrMP4Search = 0; // for tree
                    m_lastSearchType = dlgSearchMPA.isSearchType;
                    switch (dlgSearchMPA.isSearchType)
                    {
                        case FORM_DlgSearchMPA.TenSearchType._enMPAddress:
                            m_strLastMPA = dlgSearchMPA.MPAddress;
                            m_iLastMPx = dlgSearchMPA.iMPx;
                            m_iLastMPy = dlgSearchMPA.iMPy;
                            selectParameter(dlgSearchMPA.iMPx, dlgSearchMPA.iMPy);
                            break;
                        case FORM_DlgSearchMPA.TenSearchType._enMPRefDescription:
                            m_strLastMPDescription = dlgSearchMPA.MPRefDescription;
                            selectParameter(dlgSearchMPA.MPRefDescription, 0);
                            break;
                        case FORM_DlgSearchMPA.TenSearchType._enMPRegDescription:
                            m_strLastMPDescription = dlgSearchMPA.MPRegDescription;
                            selectParameter(dlgSearchMPA.MPRegDescription, 1);
                            break;
                        default:
                            break;
                    }
                    dlgSearchMPA.Dispose();
                    return;
            }
            // Reached when the dialog returns anything other than OK or Retry; no search runs.
            dlgSearchMPA.Dispose();
        }
        private void dgvCSAforParameters_KeyDown(object sender, KeyEventArgs e)
        {
            // Escape ends here without starting a search.
            if (e.KeyCode == Keys.Escape)
            {
                // the cancel event handler don't fire!
                return;
            }
            // Ctrl+F opens the search dialog and F3 repeats the last search, as in common editors.
            if (e.KeyCode == Keys.F && (ModifierKeys & Keys.Control) == Keys.Control)
            {
                getSearchArguments();
            }
            else if (e.KeyCode == Keys.F3)
            {
                SearchContinue();
            }
        }
        private void SearchContinue()
        {
            // Replays the last search: an address search selects the same parameter again, while
            // description searches go on from their stored resume positions.
            switch (m_lastSearchType)
            {
                case FORM_DlgSearchMPA.TenSearchType._enMPAddress:
                    selectParameter(m_iLastMPx, m_iLastMPy);
                    break;
                case FORM_DlgSearchMPA.TenSearchType._enMPRefDescription:
                    selectParameter(m_strLastMPDescription, 0);
                    break;
                case FORM_DlgSearchMPA.TenSearchType._enMPRegDescription:
                    selectParameter(m_strLastMPDescription, 1);
                    break;
                case FORM_DlgSearchMPA.TenSearchType._enUndefined:
                default:
                    break;
            }
        }
        private void btnSearch_Click(object sender, EventArgs e)
        {
            // The search button, the context menu entries and Ctrl+F all open the same dialog.
            getSearchArguments();
        }
        private void btnSearchContinue_Click(object sender, EventArgs e)
        {
            // The button, the context menu and F3 all continue the last search.
            SearchContinue();
        }
        private void searchToolStripMenuItem_Click(object sender, EventArgs e)
        {
            getSearchArguments();
        }
        private void searchContinueToolStripMenuItem_Click(object sender, EventArgs e)
        {
            SearchContinue();
        }
#endregion **********************************************************
#region data grid view value changed MP tree view
        private void tvDModTree_AfterSelect(object sender, TreeViewEventArgs e)
        {
            // Reads the selected node instead of the event data, so the tab handler can call this
            // with null arguments.
            TreeNode tNode = tvDModTree.SelectedNode;
            if (tNode == null)
            {
                return;
            }
            // The wait cursor covers the rebuild of the grid for the selected section.
            System.Windows.Forms.Application.UseWaitCursor = true;
            string strSec = tNode.Name;
            // The node name is the section key; the helper fills dgvMPAObjects row by row through
            // createAndAssignCellValues.
            m_DModGUI.createParamAddressList(strSec, dgvMPAObjects, m_DictTreeNodes, createAndAssignCellValues, m_bShowRnDSupport);
            System.Windows.Forms.Application.UseWaitCursor = false;
        }
        public int createAndAssignCellValues(dataModel _DMod, int _idx, DataGridView _dgv, int _iRowIdx)
        {
            // Callback for one grid row: the pending dictionary value is shown when the record has
            // one, "Not Assigned" otherwise. The method always returns 0.
            string strCSObjectMP = "Not Assigned";
            if (m_DictMPCSObjects != null)
            {
                TMPCSObject mpCSObject;
                if (m_DictMPCSObjects.TryGetValue(_idx, out mpCSObject))
                {
                    strCSObjectMP = mpCSObject.strCSObject;
                    m_DictMPCSObjects[_idx] = mpCSObject;
                }
            }
            DataGridViewRow dgvRow = _dgv.Rows[_iRowIdx];
            // address tree header
            dgvRow.Cells[tbcCspMPAddress.Index].Value = _DMod.getMPAText(_idx);
            // The first description column uses m_DModLng and the second always language 1, like
            // the parameter list.
            string strMPDescribtn = _DMod.getFktGrpText(_idx, m_DModLng) + " " + _DMod.getDescrText(_idx , m_DModLng);
            dgvRow.Cells[tbcCspRefDescription.Index].Value = strMPDescribtn;
            strMPDescribtn = _DMod.getFktGrpText(_idx, 1) + " " + _DMod.getDescrText(_idx, 1);
            dgvRow.Cells[tbcCspRegDescription.Index].Value = strMPDescribtn;
            dgvRow.Cells[cbcCspObjectMPTree.Index].Value = strCSObjectMP.Trim();
            // Stored without padding; the search and the tab handler convert it back to a number
            // before comparing.
            dgvRow.Cells[tbcCspMPIndexMPTree.Index].Value = _idx.ToString();
            // Same attribute text as in the parameter list, e.g. "RW _ H" for a writable hidden
            // parameter in the full view.
            string strMPAttrib = (_DMod.isMPReadOnly(_idx) || _DMod.isMPReadOnlyFPC(_idx)) ? "R " : "RW";
            if (m_bShowRnDSupport)
            {
                strMPAttrib += _DMod.isMPServiceInfo(_idx) ? " S" : " _";
                strMPAttrib += _DMod.isMPHidden(_idx) ? " H" : " _";
            }
            dgvRow.Cells[tbcCspMPAttrib.Index].Value = strMPAttrib;
            return 0;
        }
        private void fillChangeDialog(int iRowIndex)
        {
        }
#endregion data grid view value changed MP tree view
#region MP Tree Objects dgv events
        private void dgvMPAObjects_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            // Same immediate commit as for the parameter list, using the tree grid's own flag.
            if (dgvMPAObjects.IsCurrentCellDirty)
            {
                m_bOnEditAssignChangeSymbolMPTree = true;
                // This fires the cell value change event
                // Then the change symbol can be assigned
                dgvMPAObjects.CommitEdit(DataGridViewDataErrorContexts.Commit);
            }
        }
        private void dgvMPAObjects_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex < 0)
            {
                return;
            }
            // Combo changes in the tree grid are taken only when the GUI helper has development
            // support set.
            if (!m_DModGUI.bDevelopmentSupport)
            {
                return;
            }
            DataGridViewComboBoxCell combo
                 = (DataGridViewComboBoxCell)dgvMPAObjects.Rows[e.RowIndex].Cells[cbcCspObjectMPTree.Index];
            if (combo.Value != null)
            {
                dgvMPAObjects.Rows[e.RowIndex].Cells[cbcCspObjectMPTree.Index].Value = combo.Value;
                // address list contains mp address
                string strMPAddr = dgvMPAObjects.Rows[e.RowIndex].Cells[tbcCspMPAddress.Index].Value.ToString();
                // The row index of this grid is only a guess; checkMPIndex falls back to the
                // address text.
                int iMPIdx = checkMPIndex(strMPAddr, e.RowIndex);
                // The change list follows the parameter-list rows, not the rows of this grid.
                int iParamRow = getRowIndexInDgvCSAforParameters(iMPIdx);
                // Every dictionary key was created together with a parameter list row, so a known
                // key also gives a valid iParamRow.
                if (iMPIdx >= 0 && m_DictMPCSObjects.ContainsKey(iMPIdx))
                {
                    dataModel.CRecMPAccessObject csMpAccessObject = m_DMod.getCsMPAccessObject(iMPIdx);
                    m_bMPAccessObjectChanged = (csMpAccessObject.AccessObject != m_DMod.getEnumAccessObject(combo.Value.ToString()));
                    if (m_bOnEditAssignChangeSymbolMPTree)
                    {
                        m_bOnEditAssignChangeSymbolMPTree = false;
                        if (m_bMPAccessObjectChanged)
                        {
                            m_DModGUI.assignChangeSymbol(dgvMPAObjects, e.RowIndex);
                            // The "X" mark goes to the row in the parameter list, so the exports
                            // see it regardless of which grid was edited.
                            m_lstCSObjParamChanged[iParamRow] = "X";
                            TMPCSObject tmpCSObject = m_DictMPCSObjects[iMPIdx];
                            tmpCSObject.strCSObject = combo.Value.ToString();
                            tmpCSObject.bValueAssigned = true;
                            m_DictMPCSObjects[iMPIdx] = tmpCSObject;
                        }
                        else
                        {
                            m_DModGUI.resetChangeSymbol(dgvMPAObjects, e.RowIndex);
                            m_lstCSObjParamChanged[iParamRow] = "";
                            TMPCSObject tmpCSObject = m_DictMPCSObjects[iMPIdx];
                            tmpCSObject.strCSObject = combo.Value.ToString();
                            tmpCSObject.bValueAssigned = false;
                            m_DictMPCSObjects[iMPIdx] = tmpCSObject;
                        }
                    }
                }
            }
        }
        #endregion MP Tree Objects dgv events
#region *** Save data grid views *****************************************
        private void tcCyberSecAssignments_Selected(object sender, TabControlEventArgs e)
        {
            TabControl objTabControl = (TabControl)sender;
            TMPCSObject tmpCSObject;
            // Matches both text and tab index, so a renamed page or a page moved by removing tabs
            // is recognised by both.
            if ((objTabControl.SelectedTab.Text == tpMPObjects.Text)
                    && objTabControl.SelectedTab.TabIndex == tpMPObjects.TabIndex)
            {
                // Probes keys 0 to Count - 1 and copies every assigned pending value into the grid
                // row with the same record index, adding the change symbol.
                for (int i = 0; i < m_DictMPCSObjects.Count; i++)
                {
                    if (m_DictMPCSObjects.TryGetValue(i, out tmpCSObject))
                    {
                        if (tmpCSObject.bValueAssigned)
                        {
                            int iRows = dgvCSAforParameters.Rows.Count;
                            for (int iRow = 0; iRow < iRows; iRow++)
                            {
                                if (System.Convert.ToInt32(dgvCSAforParameters.Rows[iRow].Cells[tbcCspIndexList.Index].Value)
                                        == tmpCSObject.iMPRecNr)
                                {
                                    // Writing the cell fires CellValueChanged, but the edit flag
                                    // is not set, so the dictionary is not touched again.
                                    dgvCSAforParameters.Rows[iRow].Cells[cbcCspObjectMP.Index].Value = tmpCSObject.strCSObject;
                                    if (tmpCSObject.bValueAssigned)
                                    {
                                        m_DModGUI.assignChangeSymbol(dgvCSAforParameters, iRow);
                                    }
                                    break; // found entry in dependend tree
                                }
                            }
                        }
                    }
                }
                dgvCSAforParameters.Refresh();
            }
            else if ((objTabControl.SelectedTab.Text == tpMPObjectsTree.Text)
                    && objTabControl.SelectedTab.TabIndex == tpMPObjectsTree.TabIndex)
            {
                // Rebuilds the tree grid for the selected node before the pending values are laid
                // over it.
                tvDModTree_AfterSelect(null, null);
                for (int i = 0; i < m_DictMPCSObjects.Count; i++)
                {
                    if (m_DictMPCSObjects.TryGetValue(i, out tmpCSObject))
                    {
                        if (tmpCSObject.bValueAssigned)
                        {
                            int iRows = dgvMPAObjects.Rows.Count;
                            for (int iRow = 0; iRow < iRows; iRow++)
                            {
                                // The tree grid's index column is unpadded, but numeric comparison
                                // matches it the same way.
                                if (System.Convert.ToInt32(dgvMPAObjects.Rows[iRow].Cells[tbcCspMPIndexMPTree.Index].Value)
                                        == tmpCSObject.iMPRecNr)
                                {
                                    dgvMPAObjects.Rows[iRow].Cells[cbcCspObjectMPTree.Index].Value = tmpCSObject.strCSObject;
                                    if (tmpCSObject.bValueAssigned)
                                    {
                                        m_DModGUI.assignChangeSymbol(dgvMPAObjects, iRow);
                                    }
                                    break; // found entry in dependend tree
                                }
                            }
                        }
                    }
                }
                dgvMPAObjects.Refresh();
            }
        }

        private void dgvMPAObjects_CellMouseUp(object sender, DataGridViewCellMouseEventArgs e)
        {
            // A right-click in the tree grid only gives an audible hint.
            if (e.Button == MouseButtons.Right)
            {
                System.Media.SystemSounds.Asterisk.Play();
            }
        }
        private void dgvMPAObjects_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            // The attribute legend appears only over the attribute column.
            if (e.ColumnIndex != tbcCspMPAttrib.Index)
            {
                return;
            }
            // Without a current cell there is no size to centre the tooltip, so nothing is shown.
            DataGridViewCell currentCell = tbcCspMPAttrib.DataGridView.CurrentCell;
            if (currentCell == null)
                return;
            System.Drawing.Rectangle cellDisplayRectangle = tbcCspMPAttrib.DataGridView.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, false);
            // Shows the legend for R, RW, S and H at the centre of the hovered cell for two
            // seconds; the grid's own cell tooltips stay off so they do not overlap.
            this.toolTipMPAttribute.Show(LocRM.GetString("INFOMpAttributeLegend"), tbcCspMPAttrib.DataGridView,
                cellDisplayRectangle.X + currentCell.Size.Width / 2, cellDisplayRectangle.Y + currentCell.Size.Height / 2, 2000);
            dgvMPAObjects.ShowCellToolTips = false;
        }
        private void dgvCSAforParameters_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            if (e.ColumnIndex != tbcCspParamListMPAttrib.Index)
            {
                return;
            }
            DataGridViewCell currentCell = tbcCspParamListMPAttrib.DataGridView.CurrentCell;
            if (currentCell == null)
                return;
            // Same legend tooltip for the attribute column of the parameter list.
            System.Drawing.Rectangle cellDisplayRectangle = tbcCspParamListMPAttrib.DataGridView.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, false);
            this.toolTipMPAttribute.Show(LocRM.GetString("INFOMpAttributeLegend"), tbcCspParamListMPAttrib.DataGridView,
                cellDisplayRectangle.X + currentCell.Size.Width / 2, cellDisplayRectangle.Y + currentCell.Size.Height / 2, 2000);
            dgvCSAforParameters.ShowCellToolTips = false;
        }
        private void tpMPObjectsTree_Enter(object sender, EventArgs e)
        {
            // Search is offered only on the two parameter tabs; all other tabs hide both search
            // buttons.
            btnSearch.Visible = true;
            btnSearchContinue.Visible = true;
        }

        private void tpMPObjects_Enter(object sender, EventArgs e)
        {
            btnSearch.Visible = true;
            btnSearchContinue.Visible = true;
        }

        private void tpP30Actions_Enter(object sender, EventArgs e)
        {
            // No search runs on the P30 actions tab, so the buttons are hidden.
            btnSearch.Visible = false;
            btnSearchContinue.Visible = false;
        }

        private void tpCSObjects_Enter(object sender, EventArgs e)
        {
            // The CS object lookup table has no search, so the buttons are hidden.
            btnSearch.Visible = false;
            btnSearchContinue.Visible = false;
        }

        private void tpOperObjects_Enter(object sender, EventArgs e)
        {
            // The operations table has no search, so the buttons are hidden.
            btnSearch.Visible = false;
            btnSearchContinue.Visible = false;
        }

        private void tpOperActions_Enter(object sender, EventArgs e)
        {
            // The actions lookup table has no search, so the buttons are hidden.
            btnSearch.Visible = false;
            btnSearchContinue.Visible = false;
        }
        private void dgvMPAObjects_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {

        }
#endregion **********************************************************
    }
}
