/*
 * Edits several .resx resource files side by side in one grid, with one column per loaded file and
 * one row per resource key. AddFile reads entries into allLanguagesDictionary, a sorted map from
 * key to a list of values indexed by file slot, while fileNamesDictionary maps each file name to
 * its full path. CreateDataTable turns both maps into a DataTable with ID and Keys columns
 * followed by one column per file, and SetDataGrid binds the grid to that table's DefaultView. A
 * leading "*" on a stored path marks the file as unsaved: CellEndEdit adds it and SaveLanguage
 * strips it after a successful write. Hidden rows are copied into two undo tables with the main
 * table's schema, and the Show methods add them back and re-apply the current sort.
 */
namespace Melrovex.Globalization.LanguageEditor
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Data;
    using System.Drawing;
    using System.Globalization;
    using System.IO;
    using System.Resources;
    using System.Windows.Forms;

    public class ResXEditorControl : UserControl
    {
        /// <summary>
        /// Name of the first grid column, which holds a four-digit running number per key and is
        /// the default sort column.
        /// </summary>
        private const string idColumnName = "ID";
        private const string keysColumnName = "Keys";
        /// <summary>
        /// Direction words appended after a column name to build a DataView.Sort expression such as
        /// "ID ASC".
        /// </summary>
        private const string ascending = "ASC";
        private const string descending = "DESC";


        /// <summary>
        /// When false, ContainsSubstring lowercases both strings before comparing, so search and
        /// hide-by-search ignore case.
        /// </summary>
        private bool caseSensitive;
        private bool highlightEmpty;
        private bool highlightEqual;
        private bool highlightSearch;
        /// <summary>
        /// Highlight styles are copies of the grid's default style that differ only in back color;
        /// CellFormatting picks one per cell.
        /// </summary>
        private DataGridViewCellStyle equalCellStyle;
        private DataGridViewCellStyle searchCellStyle;
        private DataGridViewCellStyle emptyCellStyle;
        /// <summary>
        /// Column name and direction of the active sort, kept so that rebuilding the table after
        /// hiding, restoring or closing columns can re-apply the same order.
        /// </summary>
        private string currSortColumnName = "";
        private string currSortDirection = "";
        /// <summary>
        /// Search text shared by FindNextString, HideAllButSearch and the search highlight in
        /// CellFormatting.
        /// </summary>
        private string currSearch = string.Empty;
        
        /// <summary>
        /// Maps each loaded file's name, without its path, to its full path; the file name is also
        /// the DataTable column name, and a leading "*" on the path means unsaved changes.
        /// </summary>
        private readonly Dictionary<string, string> fileNamesDictionary = new Dictionary<string, string>();
        /// <summary>
        /// Maps each resource key, kept in sorted order, to its values, one per file slot; a slot
        /// is the file's position among fileNamesDictionary's entries, and lists may be shorter
        /// than the file count, with missing entries meaning empty.
        /// </summary>
        private readonly SortedDictionary<string, List<string>> allLanguagesDictionary = new SortedDictionary<string, List<string>>();

        public int LanguagesInDictionary
        {
            // Number of loaded files, which is also the number of language columns in the table.
            get { return this.fileNamesDictionary == null ? 0 : this.fileNamesDictionary.Count; }
        }
     
        /// <summary>
        /// True as soon as any stored path carries the "*" unsaved marker.
        /// </summary>
        public bool FilesNeedSaving
        {
            get
            {
                foreach (string tmpFileName in this.fileNamesDictionary.Values)
                {
                    if (tmpFileName.StartsWith("*"))
                        return true;
                }

                return false;
            }
        }

        public string CurrentSearchString
        {
            get { return this.currSearch; }
            set { this.currSearch = value; }
        }

        /// <summary>
        /// Returns the distinct language column names under the selected cells, or every language
        /// column when nothing is selected; columns 0 and 1 (ID and Keys) are never included, and
        /// an empty list comes back before any table exists.
        /// </summary>
        public ReadOnlyCollection<string> FileNamesToSaveAs
        {
            get
            {
                List<string> fileNames = new List<string>();

                if(this.dataGridView == null || this.dataTable == null)
                    return fileNames.AsReadOnly();

                if (this.dataGridView.SelectedCells.Count > 0)
                {
                    foreach (DataGridViewCell tmpCell in this.dataGridView.SelectedCells)
                    {
                        string tmpColumnName = this.dataTable.Columns[tmpCell.ColumnIndex].ColumnName;
                        if (tmpCell.ColumnIndex >= 2 && !fileNames.Contains(tmpColumnName))
                            fileNames.Add(tmpColumnName);
                    }
                }
                else
                {
                    foreach (DataColumn tmpColumn in this.dataTable.Columns)
                    {
                        string tmpColumnName = tmpColumn.ColumnName;
                        if (this.dataTable.Columns.IndexOf(tmpColumnName) >= 2 && !fileNames.Contains(tmpColumnName))
                            fileNames.Add(tmpColumnName);
                    }
                }                

                return fileNames.AsReadOnly();
            }
        }

        /// <summary>
        /// Undo stores for hidden rows: one for rows removed by HideAllButSearch, the other for
        /// rows removed by HideCurrentRow or HideCompleteRows; CreateDataTable replaces both with
        /// empty clones of the new table's schema.
        /// </summary>
        DataTable deletedRowsbySearch = new DataTable();
        DataTable deletedRowsBySelectionOrComplete = new DataTable();

        /// <summary>
        /// Each highlight style is copied from the default style after InitializeComponent has set
        /// that style up, so font and alignment match and only the back color changes: red for
        /// equal, green for empty, yellow for search hits.
        /// </summary>
        public ResXEditorControl()
        {
            this.InitializeComponent();
            this.dataGridView.RowUnshared += new DataGridViewRowEventHandler(DataGridView_RowUnshared);
            equalCellStyle = new DataGridViewCellStyle(this.dataGridView.DefaultCellStyle);
            equalCellStyle.BackColor = Color.Red;
            emptyCellStyle = new DataGridViewCellStyle(this.dataGridView.DefaultCellStyle);
            emptyCellStyle.BackColor = Color.Green;
            searchCellStyle = new DataGridViewCellStyle(this.dataGridView.DefaultCellStyle);
            searchCellStyle.BackColor = Color.Yellow;
        }

        private void DataGridView_RowUnshared(object sender, DataGridViewRowEventArgs e)
        {
            // Writes the row index to the console whenever the grid unshares a row.
            Console.WriteLine(e.Row.Index.ToString());
        }

        public void CaseSensitive(bool value)
        {
            // Stored only; the new setting takes effect on the next search, hide or repaint.
            caseSensitive = value;
        }

        public void HighlightEmpty(bool highlight)
        {
            this.highlightEmpty = highlight;
            // Refresh repaints the grid so CellFormatting runs again with the new flag; the same
            // holds for the two setters below.
            this.dataGridView.Refresh();
        }

        public void HighlightEqual(bool highlight)
        {
            this.highlightEqual = highlight;
            this.dataGridView.Refresh();
        }

        public void HighlightSearch(bool highlight)
        {
            this.highlightSearch = highlight;
            this.dataGridView.Refresh();
        }

        public void ReverseColors()
        {
            // Swaps the default fore and back colors; the three highlight styles were copied at
            // construction and keep their earlier colors.
            Color tmpColor = this.dataGridView.DefaultCellStyle.ForeColor;
            this.dataGridView.DefaultCellStyle.ForeColor = this.dataGridView.DefaultCellStyle.BackColor;
            this.dataGridView.DefaultCellStyle.BackColor = tmpColor;
        }

        public void HideCurrentColumn()
        {
            if (this.dataGridView.SelectedCells.Count == 0)
                return;

            foreach (DataGridViewCell cell in this.dataGridView.SelectedCells)
            {
                // Only language columns are hidden; ID and Keys stay visible even when one of
                // their cells is selected.
                if (cell.ColumnIndex >= 2)
                    this.dataGridView.Columns[cell.ColumnIndex].Visible = false;
            }
        }

        public void HideCurrentRow()
        {
            // Forcing cell selection makes SelectedCells report individual cells, whose row
            // indexes are then collected.
            this.dataGridView.SelectionMode = DataGridViewSelectionMode.CellSelect;

            if (this.dataGridView.SelectedCells.Count == 0)
                return;

            // Auto-sizing of the ID column is switched off while rows change and switched back on
            // at the end.
            this.dataGridView.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.None;

            List<int> rowsToDelete = new List<int>();

            dataTable.BeginLoadData();

            // A row is listed once even when several of its cells are selected.
            foreach (DataGridViewCell cell in this.dataGridView.SelectedCells)
            {
                if (!rowsToDelete.Contains(cell.RowIndex))
                    rowsToDelete.Add(cell.RowIndex);
            }

            this.dataGridView.CurrentCell = null;
            // Sorting ascending and deleting from the highest index down keeps the lower indexes
            // still to be deleted pointing at the same rows.
            rowsToDelete.Sort();

            for (int i = rowsToDelete.Count - 1; i >= 0; i--)
            {
                //undo functionality
                deletedRowsBySelectionOrComplete.Rows.Add(this.dataTable.Rows[rowsToDelete[i]].ItemArray);
                // The row's values were first copied into the undo table so ShowAllRows can add
                // them back.
                this.dataTable.Rows[rowsToDelete[i]].Delete();            
            }

            dataTable.EndLoadData();
            dataGridView.DataSource = dataTable.DefaultView;

            // Moves the current cell to the row that took the first deleted row's place or to the
            // row just above it; rowsToDelete[0] is the smallest deleted index after the sort.
            if (dataGridView.RowCount > rowsToDelete[0])
                dataGridView.CurrentCell = dataGridView.Rows[rowsToDelete[0]].Cells[0];
            else if (dataGridView.RowCount > rowsToDelete[0] - 1 && rowsToDelete[0] - 1 >= 0)
                dataGridView.CurrentCell = dataGridView.Rows[rowsToDelete[0] - 1].Cells[0];

            this.dataGridView.CurrentCell = null;
            this.dataGridView.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCellsExceptHeader;
        }

        public void HideCompleteColumns()
        {
            bool emptyFound = false;

            // A language column is hidden only when none of its rows is blank after trimming, so a
            // column with just one empty value stays visible.
            for (int i = 2; i < this.dataTable.Columns.Count; i++)
            {
                emptyFound = false;
                for (int j = 0; j < this.dataTable.Rows.Count; j++)
                {
                    if (string.IsNullOrEmpty(this.dataTable.Rows[j][i].ToString().Trim()))
                    {
                        emptyFound = true;
                        break;
                    }
                }

                if (!emptyFound)
                    this.dataGridView.Columns[i].Visible = false;
            }
        }

        /// <summary>
        /// Removes each row whose cells are all non-blank, counting ID and Keys too, and keeps a
        /// copy of it for ShowAllRows.
        /// </summary>
        public void HideCompleteRows()
        {
            this.dataGridView.SelectionMode = DataGridViewSelectionMode.CellSelect;

            this.dataGridView.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
            int emptyCols = 0;
            this.dataGridView.CurrentCell = null;

            dataTable.BeginLoadData();

            for (int i = 0; i < dataTable.Rows.Count; i++)
            {
                emptyCols = 0;
                // emptyCols counts leading non-blank cells and stops at the first blank one, so it
                // equals the column count only for a fully filled row.
                for (int j = 0; j < dataTable.Columns.Count; j++)
                {
                    if (string.IsNullOrEmpty(dataTable.Rows[i][j].ToString().Trim()))
                        break;
                    emptyCols++;
                }
                if (emptyCols == dataTable.Columns.Count)
                {
                    //undo functionality
                    deletedRowsBySelectionOrComplete.Rows.Add(this.dataTable.Rows[i].ItemArray);                    
                    this.dataTable.Rows[i].Delete();            
                    // The index steps back after a delete so that, when the row leaves the
                    // collection, the row that moves into position i is examined next.
                    i--;
                }
            }

            dataTable.EndLoadData();
            dataGridView.DataSource = dataTable.DefaultView;
            this.dataGridView.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCellsExceptHeader;
        }

        /// <summary>
        /// Removes each row in which no cell, ID and Keys included, contains the search text; with
        /// an empty search text every cell matches, since any string contains the empty string, so
        /// no row is removed.
        /// </summary>
        public void HideAllButSearch()
        {
            this.dataGridView.SelectionMode = DataGridViewSelectionMode.CellSelect;

            this.dataGridView.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
            this.dataGridView.CurrentCell = null;

            dataTable.BeginLoadData();         

            for (int i = 0; i < dataTable.Rows.Count; i++)
            {
                bool contains = false;
                for (int j = 0; j < dataTable.Columns.Count; j++)
                {
                    if (ContainsSubstring(dataTable.Rows[i][j].ToString().Trim(), this.currSearch))
                    {
                        contains = true;
                        break;
                    }
                }

                if (!contains)
                {
                    //undo functionality
                    deletedRowsbySearch.Rows.Add(this.dataTable.Rows[i].ItemArray);
                    this.dataTable.Rows[i].Delete();                    
                    i--;
                }
            }

            dataTable.EndLoadData();
            dataGridView.DataSource = dataTable.DefaultView;
            this.dataGridView.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCellsExceptHeader;
        }

        public void ShowHiddenSearch() {
            this.dataGridView.SelectionMode = DataGridViewSelectionMode.CellSelect;

            this.dataGridView.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
            this.dataGridView.CurrentCell = null;

            dataTable.BeginLoadData();

            foreach (DataRow tr in deletedRowsbySearch.Rows)
            {
                // Restored rows go to the end of the table, so the current sort is applied again
                // below to put them back in order.
                this.dataTable.Rows.Add(tr.ItemArray);
            }

            dataTable.DefaultView.Sort = this.currSortColumnName + " " + this.currSortDirection;
            // ToTable makes a new sorted table and the field then refers to that copy.
            dataTable = dataTable.DefaultView.ToTable();
            
            dataTable.EndLoadData();
            // Emptying the store prevents a later ShowAllRows from adding the same rows a second
            // time.
            deletedRowsbySearch.Clear();
            this.dataGridView.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCellsExceptHeader;
            this.dataGridView.CurrentCell = null;
        }

        public void ShowAllColumns()
        {
            foreach (DataGridViewColumn tmpColumn in this.dataGridView.Columns)
            {
                tmpColumn.Visible = true;
            }

            this.dataGridView.CurrentCell = null;
        }

        /// <summary>
        /// Adds back rows from both undo stores, re-sorts, and clears both stores; rows hidden by
        /// selection and by completeness are restored together.
        /// </summary>
        public void ShowAllRows()
        {
            this.dataGridView.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
            this.dataGridView.CurrentCell = null;

            dataTable.BeginLoadData();

            foreach (DataRow tr in deletedRowsbySearch.Rows)
            {
                this.dataTable.Rows.Add(tr.ItemArray);
            }

            foreach (DataRow tr in deletedRowsBySelectionOrComplete.Rows)
            {
                this.dataTable.Rows.Add(tr.ItemArray);
            }

            dataTable.DefaultView.Sort = this.currSortColumnName + " " + this.currSortDirection;
            dataTable = dataTable.DefaultView.ToTable();
            
            dataTable.EndLoadData();
            deletedRowsbySearch.Clear();
            deletedRowsBySelectionOrComplete.Clear();
            this.dataGridView.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCellsExceptHeader;
            this.dataGridView.CurrentCell = null;
        }

        public void ShowAll()
        {
            // Columns are made visible before rows are restored.
            this.ShowAllColumns();
            this.ShowAllRows();
        }

        /// <summary>
        /// Creates an empty resource file on disk and then loads it as a new column; it does
        /// nothing unless exactly one path is given, and stops after showing an error if the file
        /// cannot be written.
        /// </summary>
        public void NewFile(string[] fileNames)
        {
            if (fileNames == null || fileNames.Length != 1)
                return;

            ResXResourceWriter writer = null;

            try
            {
                writer = new ResXResourceWriter(fileNames[0]);
                // Generate writes the resource header with no entries, leaving a valid but empty
                // .resx file.
                writer.Generate();
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message, fileNames[0], MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            finally
            {
                if (writer != null)
                    writer.Close();
            }

            this.AddFiles(fileNames);
        }

        /// <summary>
        /// Replaces the current set of files: both maps are emptied before the new files are read,
        /// and AddFiles rebuilds the table.
        /// </summary>
        public void OpenFiles(string[] allFileNames)
        {
            if (allFileNames == null)
                return;

            this.fileNamesDictionary.Clear();
            this.allLanguagesDictionary.Clear();
            this.AddFiles(allFileNames);
        }

        /// <summary>
        /// Loads files next to those already open; a path whose file name is already loaded is
        /// skipped, even if it lies in another folder, and the table is rebuilt once after all
        /// files are read.
        /// </summary>
        public void AddFiles(string[] allFileNames)
        {
            if (allFileNames == null)
                return;

            // valueInd is the slot each file's values take in the value lists of
            // allLanguagesDictionary. It starts after the files already loaded and moves up by one
            // per file that is not skipped.
            int valueInd = this.fileNamesDictionary.Count;
            for (int i = 0; i < allFileNames.Length; i++)
            {
                if (!this.fileNamesDictionary.ContainsKey(Path.GetFileName(allFileNames[i])))
                {
                    // AddFile returns valueInd minus one when the file fails, so the increment
                    // below leaves the failed slot free for the next file.
                    valueInd = this.AddFile(allFileNames[i], valueInd);

                    valueInd++;
                }
            }

            this.CreateDataTable();
        }

        /// <summary>
        /// Reads one .resx file into the shared maps using valueInd as this file's slot and returns
        /// the slot it used, or that slot minus one on error. Example: with file A in slot 0 and
        /// file B in slot 1, a key found only in B becomes ["", "valueFromB"], and a key found only
        /// in A stays ["valueFromA"] until CreateDataTable fills the missing slot with an empty
        /// string.
        /// </summary>
        private int AddFile(string filePath, int valueInd)
        {
            int curValueInd = valueInd;

            ResXResourceReader reader = null;
            try
            {
                reader = new ResXResourceReader(filePath);
                // Calling GetEnumerator first makes the reader load the file, so a file that
                // cannot be parsed throws before its name is registered below.
                reader.GetEnumerator();
                fileNamesDictionary.Add(Path.GetFileName(filePath), filePath);
                foreach (DictionaryEntry tmpEntry in reader)
                {
                    List<string> valueList;
                    if (this.allLanguagesDictionary.TryGetValue(tmpEntry.Key.ToString(), out valueList))
                    {
                        // Pads the key's list with empty strings for earlier files that lack this
                        // key, so the new value lands at index valueInd.
                        while (valueList.Count < valueInd)
                            valueList.Add(string.Empty);

                        valueList.Add(tmpEntry.Value.ToString());
                    }
                    else
                    {
                        valueList = new List<string>();

                        while (valueList.Count < valueInd)
                            valueList.Add(string.Empty);

                        valueList.Add(tmpEntry.Value.ToString());
                        this.allLanguagesDictionary.Add(tmpEntry.Key.ToString(), valueList);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message, Path.GetFileName(filePath), MessageBoxButtons.OK, MessageBoxIcon.Error);
                // Returning one less cancels the caller's increment, so the next file reuses this
                // slot.
                curValueInd--;
                return curValueInd;
            }
            finally
            {
                if (reader != null)
                    reader.Close();
            }
                        
            return curValueInd;
        }

        /// <summary>
        /// Saves only the unsaved language columns under the selected cells; a column with several
        /// selected cells is written once, since the first save clears its "*" marker.
        /// </summary>
        public void SaveCurrent()
        {
            if (this.dataGridView.SelectedCells.Count == 0)
                return;

            foreach (DataGridViewCell tmpCell in this.dataGridView.SelectedCells)
            {
                string tmpColumnName = this.dataTable.Columns[tmpCell.ColumnIndex].ColumnName;
                if (tmpCell.ColumnIndex >= 2 && this.fileNamesDictionary[tmpColumnName].StartsWith("*"))
                    this.SaveLanguage(tmpColumnName);
            }
        }

        /// <summary>
        /// Points a language column at a new path and writes it there: the old entry is dropped,
        /// the new name is added marked unsaved, and the DataTable column, grid column name and
        /// header are renamed to the new file name before SaveLanguage runs.
        /// </summary>
        public void SaveAsFile(string columnName, string[] fileNames)
        {
            if (fileNames == null || fileNames.Length != 1 || !this.dataTable.Columns.Contains(columnName))
                return;

            fileNamesDictionary.Remove(columnName);
            // The "*" marks the new entry unsaved, so SaveLanguage strips it to find the path and
            // clears it after a successful write.
            string fileName = "*" + fileNames[0];
            string fileNameWithoutPath = Path.GetFileName(fileName);
            fileNamesDictionary.Add(fileNameWithoutPath, fileName);
            int tmpTableIndex = dataTable.Columns.IndexOf(columnName);
            this.dataGridView.Columns[tmpTableIndex].Name = this.dataTable.Columns[tmpTableIndex].ColumnName = fileNameWithoutPath;
            this.dataGridView.Columns[tmpTableIndex].HeaderText = "*" + fileNameWithoutPath;
            columnName = this.dataTable.Columns[tmpTableIndex].ColumnName;
            this.SaveLanguage(columnName);
        }

        /// <summary>
        /// Writes every language column whose file is marked unsaved; columns with no changes are
        /// not rewritten.
        /// </summary>
        public void SaveAll()
        {
            foreach (DataColumn tmpColumn in this.dataTable.Columns)
            {
                string tmpColumnName = tmpColumn.ColumnName;
                if (this.dataTable.Columns.IndexOf(tmpColumnName) >= 2 && this.fileNamesDictionary[tmpColumnName].StartsWith("*"))
                    this.SaveLanguage(tmpColumnName);
            }
        }

        /// <summary>
        /// Closes the language files under the selected cells; RemoveColumns may ask to save
        /// unsaved ones first and stops if the user cancels.
        /// </summary>
        public void CloseCurrent()
        {
            if (this.dataGridView.SelectedCells.Count < 1)
                return;

            List<string> columnsToRemove = new List<string>();

            foreach (DataGridViewCell tmpCell in this.dataGridView.SelectedCells)
            {
                string tmpColumnName = this.dataTable.Columns[tmpCell.ColumnIndex].ColumnName;
                if (tmpCell.ColumnIndex >= 2 && !columnsToRemove.Contains(tmpColumnName))
                    columnsToRemove.Add(tmpColumnName);
            }

            this.RemoveColumns(columnsToRemove);
        }

        /// <summary>
        /// Closes every language column, starting at index 2 so ID and Keys stay.
        /// </summary>
        public void CloseAll()
        {
            List<string> columnsToRemove = new List<string>();

            for (int i = 2; i < this.dataTable.Columns.Count; i++)
            {
                if (!columnsToRemove.Contains(this.dataTable.Columns[i].ColumnName))
                    columnsToRemove.Add(this.dataTable.Columns[i].ColumnName);
            }

            this.RemoveColumns(columnsToRemove);
        }

        /// <summary>
        /// Searches the table cell by cell for the current search text, row by row and across
        /// columns within each row, moving right when forward is true and left otherwise. Returns
        /// an empty string when it comes back to the starting cell without a match, and a status
        /// message otherwise.
        /// </summary>
        public string FindNextString(bool restart, bool forward)
        {
            // Unless exactly one cell is selected, the search starts over from the table's corner
            // instead of the selection.
            if (this.dataGridView.SelectedCells.Count != 1)
                restart = true;

            int i = 0;
            int j = 0;
            int indexRule = 0;

            if (forward)
                indexRule = 1;
            else
                indexRule = -1;

            // On restart the start position is set one step before the first cell to check.
            // Forward: i becomes -1, wraps to the last column, and j wraps from -1 to the last
            // row, so the first cell checked is (0, 0). Backward: i becomes 1 in row 0, so again
            // (0, 0) is checked first.
            if (restart)
            {
                j = 0;
                i = 0 - indexRule;
                if (i < 0)
                {
                    i = dataTable.Columns.Count - 1;
                    j--;
                }

                if (i == dataTable.Columns.Count)
                {
                    i = 0;
                    j++;
                }

                if (j < 0)
                    j = this.dataTable.Rows.Count - 1;

                if (j == this.dataTable.Rows.Count)
                    j = 0;
            }
            else
            {
                i = this.dataGridView.SelectedCells[0].ColumnIndex;
                j = this.dataGridView.SelectedCells[0].RowIndex;
            }

            string reachEndOfPageMessage = "Search found";

            // Takes one step away from the start cell, wrapping past a row end into the next or
            // previous row and past the table's first or last row to the other end; the loop below
            // repeats the same wrapping on every step.
            int iTemp = i + indexRule;
            int jTemp = j;

            if (iTemp < 0)
            {
                iTemp = this.dataTable.Columns.Count - 1;
                jTemp--;
            }

            if (iTemp == this.dataTable.Columns.Count)
            {
                iTemp = 0;
                jTemp++;
            }

            if (jTemp < 0)
                jTemp = this.dataTable.Rows.Count - 1;

            if (jTemp == this.dataTable.Rows.Count)
                jTemp = 0;
               

            do
            {
                if (iTemp < 0)
                {
                    iTemp = this.dataTable.Columns.Count - 1;
                    jTemp--;
                }

                if (iTemp == this.dataTable.Columns.Count)
                {
                    iTemp = 0;
                    jTemp++;
                }

                if (jTemp < 0)
                    jTemp = this.dataTable.Rows.Count - 1;

                // Only a forward wrap from the last row to the first row, taken inside the loop,
                // changes the message returned with the next match.
                if (jTemp == this.dataTable.Rows.Count)
                {
                    jTemp = 0;
                    reachEndOfPageMessage = "Reached end of page, continued from top";
                }

                // Returning to the start cell means every other cell has been checked without a
                // match.
                if (iTemp == i && jTemp == j)
                {
                    this.dataGridView.Refresh();
                    return "";
                }

                // Hidden columns are skipped, so matches in them are never selected.
                if (this.dataGridView.Columns[iTemp].Visible && ContainsSubstring(this.dataTable.Rows[jTemp][iTemp].ToString(), this.currSearch))
                {
                    this.dataGridView.ClearSelection();
                    // The match becomes the only selected cell and the current cell, which scrolls
                    // it into view; the next call then continues from it.
                    this.dataGridView.CurrentCell = this.dataGridView[iTemp, jTemp];
                    this.dataGridView[iTemp, jTemp].Selected = true;
                    this.dataGridView.Refresh();
                    return reachEndOfPageMessage;
                }

                iTemp += indexRule;
            }
            while (true);
        }
        
        /// <summary>
        /// Builds a new DataTable from the two maps: ID and Keys columns, then one text column per
        /// file in the order fileNamesDictionary lists them, and one row per key in sorted key
        /// order.
        /// </summary>
        private void CreateDataTable()
        {
            DataTable tmpDataTable = new DataTable("My ResX Dictionary");

            DataColumn idColumn = new DataColumn(idColumnName, typeof(string));
            tmpDataTable.Columns.Add(idColumn);

            DataColumn keysColumn = new DataColumn(keysColumnName, typeof(string));
            tmpDataTable.Columns.Add(keysColumn);

            DataColumn[] allColumns = new DataColumn[this.fileNamesDictionary.Count];

            int j = 0;
            foreach (string tmpColumn in this.fileNamesDictionary.Keys)
            {
                allColumns[j] = new DataColumn(tmpColumn, typeof(string));
                tmpDataTable.Columns.Add(allColumns[j++]);                    
            }

            // The undo stores are reset to empty clones of this schema, so any rows hidden in the
            // old table are dropped.
            deletedRowsbySearch = tmpDataTable.Clone();
            deletedRowsBySelectionOrComplete = tmpDataTable.Clone();

            int ind = 1;
            foreach (KeyValuePair<string, List<string>> tmpKeyValuesPair in this.allLanguagesDictionary)
            {
                DataRow tmpRow = tmpDataTable.NewRow();
                // ID is the key's 1-based position in sorted order, padded to four digits; the
                // third key becomes "0003".
                tmpRow[idColumn] = string.Format("{0:0000}", ind++);
                tmpRow[keysColumn] = tmpKeyValuesPair.Key;

                for (int tt = 0; tt < allColumns.Length; tt++)
                {
                    // A value list shorter than the file count leaves the later files' cells
                    // empty.
                    if (tt < tmpKeyValuesPair.Value.Count)
                        tmpRow[allColumns[tt]] = tmpKeyValuesPair.Value[tt];
                    else
                        tmpRow[allColumns[tt]] = string.Empty;
                }

                tmpDataTable.Rows.Add(tmpRow);
            }

            this.dataTable = tmpDataTable;
            this.SetDataGrid();
        }       

        /// <summary>
        /// Binds the grid to the table's default view, makes ID and Keys read-only, resets the sort
        /// to ID ascending and marks unsaved files in the column headers.
        /// </summary>
        private void SetDataGrid()
        {
            this.dataGridView.SelectionMode = DataGridViewSelectionMode.CellSelect;

            // Clearing the data source first makes the grid regenerate its columns for the new
            // table.
            this.dataGridView.DataSource = null;
            this.dataGridView.DataSource = this.dataTable.DefaultView;
            this.dataGridView.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCellsExceptHeader;
            this.dataGridView.Columns[0].ReadOnly = true;
            this.dataGridView.Columns[1].ReadOnly = true;
            this.currSortColumnName = idColumnName;
            this.currSortDirection = ResXEditorControl.ascending;
            this.dataTable.DefaultView.Sort = this.currSortColumnName + " " + this.currSortDirection;
            this.dataTable = this.dataTable.DefaultView.ToTable();
            // Each handler is removed before it is added, so repeated calls do not attach it more
            // than once.
            this.dataGridView.SelectionChanged -= new EventHandler(this.DataGridView_SelectionChanged);
            this.dataGridView.ColumnHeaderMouseClick -= new DataGridViewCellMouseEventHandler(DataGridView_ColumnHeaderMouseClick);
            this.dataGridView.SelectionChanged += new EventHandler(this.DataGridView_SelectionChanged);
            this.dataGridView.ColumnHeaderMouseClick += new DataGridViewCellMouseEventHandler(DataGridView_ColumnHeaderMouseClick);

            foreach (DataColumn dc in this.dataTable.Columns)
            {
                // Headers of files whose paths carry "*" show the same marker.
                if (this.fileNamesDictionary.ContainsKey(dc.ColumnName) && this.fileNamesDictionary[dc.ColumnName].StartsWith("*"))
                    this.dataGridView.Columns[dc.ColumnName].HeaderText = "*" + dc.ColumnName;
            }
        }

        private void DataGridView_SelectionChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Clicking a new column header sorts by it ascending; clicking the current sort column
        /// again flips between ascending and descending.
        /// </summary>
        private void DataGridView_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (!this.currSortColumnName.Equals(this.dataTable.Columns[e.ColumnIndex].ColumnName))
            {
                this.currSortColumnName = this.dataTable.Columns[e.ColumnIndex].ColumnName;
                this.currSortDirection = ResXEditorControl.ascending;
            }
            else
            {
                if (this.currSortDirection.Equals(ResXEditorControl.ascending))
                    this.currSortDirection = ResXEditorControl.descending;
                else
                    this.currSortDirection = ResXEditorControl.ascending;
            }

            this.dataTable.DefaultView.Sort = this.currSortColumnName + " " + this.currSortDirection;
            this.dataTable = this.dataTable.DefaultView.ToTable();
        }
      
        private void DataGridView_KeyDown(object sender, KeyEventArgs e)
        {
            // Raises the control's own KeyDown, so key presses in the grid reach handlers attached
            // to this control.
            this.OnKeyDown(e);
        }

        /// <summary>
        /// Writes one language column back to its .resx file: the "*" marker is stripped to get the
        /// path, the file is created or truncated, and each row with a non-blank value is written
        /// under its key. Rows whose value is blank or only white space are left out of the file.
        /// Only a successful write clears the "*" marker and header mark; on error a message is
        /// shown and the marker stays.
        /// </summary>
        private void SaveLanguage(string cellColumnName)
        {
            ResXResourceWriter writer = null;
            string tmpColumnName = null;
            string tmpFileName = null;

            tmpFileName = null;
            tmpColumnName = null;

            tmpColumnName = cellColumnName;

            if (string.IsNullOrEmpty(tmpColumnName))
                return;

            // Throws if the column name has no entry in fileNamesDictionary; callers pass only
            // language column names.
            tmpFileName = this.fileNamesDictionary[tmpColumnName];
            if (string.IsNullOrEmpty(tmpFileName))
                return;

            if (tmpFileName.StartsWith("*"))
                tmpFileName = tmpFileName.Remove(0, 1);

            try
            {             
                writer = new ResXResourceWriter(new FileStream(tmpFileName, FileMode.Create, FileAccess.ReadWrite, FileShare.None));

                for (int i = 0; i < this.dataTable.Rows.Count; i++)
                {
                    if (!string.IsNullOrEmpty(this.dataTable.Rows[i][cellColumnName].ToString().Trim()))
                        writer.AddResource(this.dataTable.Rows[i][keysColumnName].ToString(), dataTable.Rows[i][cellColumnName].ToString());
                }

                writer.Generate();
                this.dataGridView.Columns[cellColumnName].HeaderText = cellColumnName;
                // Storing the path without "*" marks the file as saved for FilesNeedSaving and the
                // save methods.
                this.fileNamesDictionary[tmpColumnName] = tmpFileName;
            }
            catch (UnauthorizedAccessException)
            {
                string errorMessage = "Unable to modify file “{0}”. You do not have required privileges, file is used by another process or the path is write protected. Please choose another location to store data.";
                MessageBox.Show(this, string.Format(CultureInfo.InvariantCulture, errorMessage, tmpFileName), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message, tmpFileName, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                if (writer != null)
                    writer.Close();
            }
        }

        /// <summary>
        /// Removes language columns after offering to save unsaved ones. The prompt appears for
        /// each unsaved column still marked when it is reached: Yes saves every marked column in
        /// the list, so no further prompts follow; No leaves it unsaved and moves on; Cancel stops
        /// without removing anything.
        /// </summary>
        private void RemoveColumns(List<string> columnNamesToRemove)
        {
            DialogResult diaRes = DialogResult.Cancel;
            foreach (string colname in columnNamesToRemove)
            {
                if (this.fileNamesDictionary[colname].StartsWith("*"))
                {
                    diaRes = MessageBox.Show(this, "Would you like to save changes before Exit?", "Changes not saved", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning);

                    if (diaRes == DialogResult.Cancel)
                        return;

                    if (diaRes == DialogResult.Yes)
                    {
                        foreach (string colname1 in columnNamesToRemove)
                        {
                            if (this.fileNamesDictionary[colname1].StartsWith("*"))
                                SaveLanguage(colname1);
                        }
                    }
                }
            }

            this.dataGridView.CurrentCell = null;

            dataTable.BeginLoadData();

            foreach (string curColumnName in columnNamesToRemove)
            {
                // The index is read before removal so the matching column in each undo table,
                // which has the same layout, can be removed at that same position.
                int curColumnIndex = this.dataTable.Columns.IndexOf(curColumnName);
                this.dataTable.Columns.Remove(curColumnName);
                this.deletedRowsbySearch.Columns.RemoveAt(curColumnIndex);
                this.deletedRowsBySelectionOrComplete.Columns.RemoveAt(curColumnIndex);
                // Also drops this file's slot from every value list and from fileNamesDictionary,
                // so the remaining slots match their files.
                this.RemoveFileSlot(curColumnName);
            }

            // When the sort column itself was closed, the sort falls back to ID ascending.
            if (!this.dataTable.Columns.Contains(this.currSortColumnName))
            {
                this.currSortColumnName = ResXEditorControl.idColumnName;
                this.currSortDirection = ResXEditorControl.ascending;
            }

            this.dataTable.DefaultView.Sort = this.currSortColumnName + " " + this.currSortDirection;
            this.dataTable = this.dataTable.DefaultView.ToTable();
            this.dataGridView.DataSource = this.dataTable.DefaultView;

            this.dataTable.EndLoadData();
        }

        /// <summary>
        /// Drops one file from fileNamesDictionary and removes its slot from every key's value
        /// list. Example: with files A, B and C, removing B uses slot 1, so ["a", "b", "c"] becomes
        /// ["a", "c"], while ["a"] is left as is because it is shorter than the slot.
        /// </summary>
        private void RemoveFileSlot(string columnName)
        {
            List<KeyValuePair<string, string>> remainingFiles = new List<KeyValuePair<string, string>>();
            int slot = -1;
            foreach (KeyValuePair<string, string> tmpPair in this.fileNamesDictionary)
            {
                // The slot is the number of entries seen before the match, which is the file's
                // position in the order the entries are listed.
                if (tmpPair.Key.Equals(columnName))
                    slot = remainingFiles.Count;
                else
                    remainingFiles.Add(tmpPair);
            }

            // An unknown name leaves both maps unchanged.
            if (slot < 0)
                return;

            foreach (List<string> tmpValues in this.allLanguagesDictionary.Values)
            {
                if (slot < tmpValues.Count)
                    tmpValues.RemoveAt(slot);
            }

            // Re-adding in the same order keeps each file's position equal to its value slot.
            this.fileNamesDictionary.Clear();
            foreach (KeyValuePair<string, string> tmpPair in remainingFiles)
                this.fileNamesDictionary.Add(tmpPair.Key, tmpPair.Value);
        }

        /// <summary>
        /// Case-insensitive matching lowercases both strings with the current culture; an empty
        /// search string matches every cell.
        /// </summary>
        private bool ContainsSubstring(string cellString, string searchString)
        {
            if (this.caseSensitive)
                return cellString.Contains(searchString);
            return cellString.ToLower().Contains(searchString.ToLower());
        }

        private string cellPrevValue = "";

        private void DataGridView_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            // The value before editing is kept so CellEndEdit can tell whether anything changed.
            this.cellPrevValue = dataTable.Rows[e.RowIndex][e.ColumnIndex].ToString();
        }
        /// <summary>
        /// Copies the edited value into the table and into the key's value list, then marks the
        /// affected file or files unsaved if the value differs from the one before the edit.
        /// </summary>
        private void DataGridView_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            dataTable.Rows[e.RowIndex][e.ColumnIndex] = dataGridView[e.ColumnIndex, e.RowIndex].Value.ToString();

            IEnumerator<string> enumerator = this.fileNamesDictionary.Keys.GetEnumerator();

            // i becomes the edited column's slot, found by walking fileNamesDictionary's keys in
            // order until one equals the column name.
            int i = 0;
            for (; i < fileNamesDictionary.Keys.Count; i++)
            {
                if (!enumerator.MoveNext())
                {
                    i = -1;
                    break;
                }

                if (enumerator.Current.Equals(this.dataTable.Columns[e.ColumnIndex].ColumnName))
                    break;
            }

            if (i != -1)
            {
                // The key's value list is padded with empty strings until the slot exists, since
                // lists may be shorter than the file count.
                while (this.allLanguagesDictionary[this.dataTable.Rows[e.RowIndex][keysColumnName].ToString()].Count <= i)
                {
                    this.allLanguagesDictionary[this.dataTable.Rows[e.RowIndex][keysColumnName].ToString()].Add(string.Empty);
                }
            }

            this.allLanguagesDictionary[dataTable.Rows[e.RowIndex][keysColumnName].ToString()][i] = dataTable.Rows[e.RowIndex][e.ColumnIndex].ToString();

            // A value equal to the one before the edit leaves the unsaved markers as they are.
            if (this.dataTable.Rows[e.RowIndex][e.ColumnIndex].ToString().Equals(this.cellPrevValue))
                return;

            string curLang;

            // For an edit in the Keys column, every file that has a non-blank value in this row is
            // marked unsaved.
            if (this.dataTable.Columns[e.ColumnIndex].ColumnName.Equals(ResXEditorControl.keysColumnName))
            {
                for (int colIndex = 2; colIndex < this.dataTable.Columns.Count; colIndex++)
                {
                    if (!string.IsNullOrEmpty(this.dataTable.Rows[e.RowIndex][colIndex].ToString().Trim()))
                    {
                        curLang = this.dataTable.Columns[colIndex].ColumnName;
                        if (!this.fileNamesDictionary[curLang].StartsWith("*"))
                        {
                            this.fileNamesDictionary[curLang] = "*" + this.fileNamesDictionary[curLang];
                            this.dataGridView.Columns[colIndex].HeaderText = "*" + curLang;
                        }
                    }
                }
                return;
            }

            if (!this.dataGridView.Columns[e.ColumnIndex].Name.StartsWith("*"))
            {
                curLang = this.dataTable.Columns[e.ColumnIndex].ColumnName;
                // Marks the edited column's file unsaved in both the path map and the header, once
                // only.
                if (!this.fileNamesDictionary[curLang].StartsWith("*"))
                {
                    this.fileNamesDictionary[curLang] = "*" + this.fileNamesDictionary[curLang];
                    this.dataGridView.Columns[e.ColumnIndex].HeaderText = "*" + curLang;
                }
            }
        }

        /// <summary>
        /// Chooses a style per cell in order of precedence: search hit (yellow), then ID and Keys
        /// columns in the default style, then blank values (green), then values shared with another
        /// language column in the same row (red), else default.
        /// </summary>
        private void DataGridView_CellFormatting(
                                object sender,
                                DataGridViewCellFormattingEventArgs e)
        {
            if (!string.IsNullOrEmpty(this.currSearch) && this.highlightSearch && ContainsSubstring(e.Value.ToString(), this.currSearch))
            {
                e.CellStyle = searchCellStyle;
                return;
            }

            if (e.ColumnIndex < 2)
            {
                e.CellStyle = dataGridView.DefaultCellStyle;
                return;
            }

            // When highlightEmpty is off, a blank cell goes on to the equality check and turns red
            // if another language column in the row is blank too.
            if (String.IsNullOrEmpty(e.Value.ToString().Trim()) && this.highlightEmpty)
            {
                e.CellStyle = this.emptyCellStyle;
                return;
            }

            int rowInd = e.RowIndex;
            int colInd = e.ColumnIndex;
            bool paintCell = false;

            // Compares the trimmed value with every other language column in the row, ignoring
            // case; "OK" and "ok" in two columns make both cells red.
            for (int j = 2; j < dataGridView.Columns.Count; j++)
            {
                if (j != colInd && this.highlightEqual &&
                    dataTable.Rows[rowInd][colInd].ToString().Trim().Equals(dataTable.Rows[rowInd][j].ToString().Trim(), StringComparison.InvariantCultureIgnoreCase))
                {
                    e.CellStyle = this.equalCellStyle;
                    paintCell = true;
                }                
            }

            if (!paintCell)
                e.CellStyle = this.dataGridView.DefaultCellStyle;
        }

        /// <summary>
        /// Double-clicking a cell sets its row to the height its wrapped content needs.
        /// </summary>
        private void dataGridView_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex >= 0 && e.RowIndex < this.dataGridView.Rows.Count)
                this.dataGridView.Rows[e.RowIndex].Height = this.dataGridView.Rows[e.RowIndex].GetPreferredHeight(e.RowIndex, DataGridViewAutoSizeRowMode.AllCellsExceptHeader, true);
        }

        protected override void Dispose(bool disposing)
        {
            // Disposes the designer's component container before the base control cleans up.
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private IContainer components;
        /// <summary>
        /// The grid shows dataTable through its DefaultView, and its column indexes are used as
        /// dataTable column indexes throughout.
        /// </summary>
        private DataGridView dataGridView;
        /// <summary>
        /// Current key-by-file table; many methods replace it with a freshly built or sorted copy.
        /// </summary>
        private DataTable dataTable;

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            DataGridViewCellStyle dataGridViewCellStyle2 = new DataGridViewCellStyle();
            this.dataGridView = new System.Windows.Forms.DataGridView();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView)).BeginInit();
            this.SuspendLayout();
            // 
            // dataGridView
            // 
            this.dataGridView.AllowUserToAddRows = false;
            this.dataGridView.AllowUserToDeleteRows = false;
            this.dataGridView.AllowUserToOrderColumns = true;
            this.dataGridView.AllowUserToResizeRows = false;
            this.dataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Tahoma", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.NullValue = null;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dataGridView.DefaultCellStyle = dataGridViewCellStyle2;
            this.dataGridView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dataGridView.Location = new System.Drawing.Point(0, 0);
            this.dataGridView.Name = "dataGridView";
            this.dataGridView.RowHeadersVisible = false;
            this.dataGridView.RowTemplate.Height = 24;
            this.dataGridView.Size = new System.Drawing.Size(507, 434);
            this.dataGridView.TabIndex = 0;
            this.dataGridView.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(DataGridView_CellBeginEdit);
            this.dataGridView.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridView_CellDoubleClick);
            this.dataGridView.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.DataGridView_CellFormatting);
            this.dataGridView.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(DataGridView_CellEndEdit);
            this.dataGridView.KeyDown += new System.Windows.Forms.KeyEventHandler(DataGridView_KeyDown);
            // 
            // ResXEditorControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.dataGridView);
            this.Name = "ResXEditorControl";
            this.Size = new System.Drawing.Size(507, 434);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
