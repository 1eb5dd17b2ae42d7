/*
 * Models a table read from a Vampset file as an ordered list of columns, each headed by a
 * parameter and typed by VampsetFileTableColumnType. AddColumn appends columns, and AddCell routes
 * the following parameters into the latest column only while it is a Parameter column.
 * UpdateDisplayNames takes row labels from the label columns listed in a VampsetFileTableInfo and
 * applies them to the columns that follow. DumpNames and DumpIdentifiers render the table as
 * semicolon-separated text.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Lorvenia.SettingConverter.SettingFiles
{
    public class VampsetFileTable
    {
        #region Public static members

        public static readonly List<string> FalseStrings = new List<string> { "Off", "No", "Disabled", "ARoff", };
        public static readonly List<string> TrueStrings = new List<string> { "On", "Yes", "Enabled", "ARon" };

        #endregion

        #region Public members

        #region Properties

        /// <summary>
        /// Exposes the live list, so changes through it affect the table.
        /// </summary>
        public IList<VampsetFileTableColumn> Columns { get { return this.columns; } }

        #endregion

        # endregion

        #region Public methods

        public void AddColumn(VampsetFileParameter parameter, VampsetFileTableColumnType type)
        {
            VampsetFileTableColumn column = new VampsetFileTableColumn(parameter, type);
            this.columns.Add(column);
            // After a column of any other type, currentColumn is null, so AddCell drops parameters
            // until the next Parameter column is added.
            this.currentColumn = (type == VampsetFileTableColumnType.Parameter) ? column : null;
        }

        public void AddCell(VampsetFileParameter parameter)
        {
            if (this.currentColumn != null)
            {
                this.currentColumn.AddCell(parameter);
            }
        }

        public void UpdateDisplayNames(VampsetFileTableInfo tableInfo)
        {
            List<string> names = new List<string>();

            int index = 0;
            // names holds the labels from the most recent label column. Each later column is
            // relabelled from it until another label column replaces the labels.
            while (index < this.Columns.Count)
            {
                // Retrieve first column associated to the table identifier (it is assumed that column order 
                // is similar than the order in which table headers were written into the file) 
                VampsetFileTableColumn column = this.Columns[index++];
                int valuesCount;

                // A column whose header ItemFullName is listed in ColumnIds is a label source. It
                // is never renamed itself.
                if (tableInfo.ColumnIds.Any(x => x == column.Header.Id.ItemFullName))
                {
                    switch (column.Type)
                    {
                        case VampsetFileTableColumnType.Value:
                            {
                                SettingVectorProperty propValues = column.Header.GetVectorProperty("Value");
                                if (propValues == null)
                                {
                                    // A Value label column whose header has no Value vector is
                                    // skipped and leaves the previous labels in place.
                                    continue;
                                }
                                names.Clear();
                                names.AddRange(propValues.Values);
                            }

                            continue;

                        case VampsetFileTableColumnType.Parameter:
                            {
                                names.Clear();
                                // A Parameter label column supplies its cells' display names as
                                // labels.
                                names.AddRange(column.Cells.Select(x => x.DisplayName));
                            }

                            continue;
                    }
                }

                valuesCount = 0;
                switch (column.Type)
                {
                    case VampsetFileTableColumnType.Value:
                        {
                            // The count is the smaller of the label count and the header's value
                            // count. For example, 4 labels and 3 values give 3 names of the form
                            // "label -> header". Before any label column, names is empty, so only
                            // InitReportDisplayNames runs.
                            valuesCount = Math.Min(names.Count, column.Header.GetValueCount());
                            column.Header.InitReportDisplayNames();
                            for (int valueIndex = 0; valueIndex < valuesCount; valueIndex++)
                            {
                                string dispName = names[valueIndex] + " -> " + column.Header.DisplayName;
                                column.Header.AddReportDisplayName(valueIndex, dispName);
                            }

                            break;
                        }

                    case VampsetFileTableColumnType.Parameter:
                        {
                            // Only as many cells as there are labels are renamed.
                            valuesCount = Math.Min(names.Count, column.Cells.Count);

                            for (int cellIndex = 0; cellIndex < valuesCount; cellIndex++)
                            {
                                // With ReportNamesOnly, cell names stay as they are and each cell
                                // gets a single report name. Otherwise, for example, a cell with
                                // base name "Prot", label "I>" and header "Pick-up" becomes base
                                // "Prot -> I>" with display name "Pick-up".
                                if (tableInfo.ReportNamesOnly == true)
                                {
                                    string dispName = names[cellIndex] + " -> " + column.Header.DisplayName;
                                    column.Cells[cellIndex].InitReportDisplayNames();
                                    column.Cells[cellIndex].AddReportDisplayName(0, dispName);
                                }
                                else
                                {
                                    column.Cells[cellIndex].BaseDisplayName +=
                                        " -> " + names[cellIndex];
                                    column.Cells[cellIndex].DisplayName = column.Header.DisplayName;
                                }
                            }

                            break;
                        }
                }
            }
        }

        /// <summary>
        /// The row count is the longest column, measured by cells or by header Value entries. For
        /// example, 3 cells in one column and 5 values in another give 5 rows.
        /// </summary>
        private int GetRowCount()
        {
            if (Columns.Count == 0)
            {
                return 0;
            }

            // Columns is non-empty here, so Max does not throw.
            int maxCells = Columns.Max(x => x.Cells.Count);
            int maxValues = Columns.Max(x => x.Header.GetVectorProperty("Value")?.Values.Count ?? 0);

            return Math.Max(maxCells, maxValues);
        }

        public string DumpNames()
        {
            int rowCount = GetRowCount();

            string line = string.Empty;
            string line2 = string.Empty;
            // Each row starts null. Appending to it builds the row text field by field.
            string[] lines = new string[rowCount];

            // Dump column header name and setting names
            StringBuilder sb = new StringBuilder();
            if (Columns.Count > 0)
            {
                foreach (var column in Columns)
                {
                    // Add cell type
                    line += column.Type.ToString();
                    line += ";";

                    // Add header display name
                    line2 += column.Header.DisplayName;
                    line2 += ";";

                    // Add header value names
                    SettingVectorProperty values = column.Header.GetVectorProperty("Value");
                    // A header Value vector with more than one entry fills the rows. Otherwise the
                    // column lists its cells' display names.
                    if (values != null && values.Values.Count > 1)
                    {
                        int index = 0;

                        for (; index < values.Values.Count; index++)
                        {
                            lines[index] += values.Values[index];
                            lines[index] += ";";
                        }

                        // Padding keeps one field per column in every row, so the fields stay
                        // aligned.
                        for (; index < rowCount; index++)
                        {
                            lines[index] += ";";
                        }
                    }
                    else
                    {
                        int index = 0;
                        for (; index < column.Cells.Count; index++)
                        {
                            lines[index] += column.Cells[index].DisplayName;
                            lines[index] += ";";
                        }

                        for (; index < rowCount; index++)
                        {
                            lines[index] += ";";
                        }
                    }
                }

                // The first column's header Id is written as the table identifier, followed by the
                // type line, the header line and the rows.
                sb.AppendLine(Columns[0].Header.Id.ToString());  // add the table identifier at the beginning
                sb.AppendLine(line);
                sb.AppendLine(line2);

                foreach (string curLine in lines)
                {
                    sb.AppendLine(curLine);
                }
                // A blank line ends the table. An empty table returns an empty string.
                sb.AppendLine();
            }

            return sb.ToString();
        }

        /// <summary>
        /// Uses the same layout as DumpNames but writes the Name of headers and cells instead of
        /// their display names.
        /// </summary>
        public string DumpIdentifiers()
        {
            int rowCount = GetRowCount();

            string line = string.Empty;
            string line2 = string.Empty;
            string[] lines = new string[rowCount];

            // Dump column header name and setting names
            StringBuilder sb = new StringBuilder();
            if (Columns.Count > 0)
            {
                foreach (var column in Columns)
                {
                    // Add cell type
                    line += column.Type.ToString();
                    line += ";";

                    // Add header
                    line2 += column.Header.Name;
                    line2 += ";";

                    // Add header values
                    SettingVectorProperty values = column.Header.GetVectorProperty("Value");
                    // The same rule applies here: more than one Value entry replaces the cell list
                    // for this column.
                    if (values != null && values.Values.Count > 1)
                    {
                        int index = 0;

                        for (; index < values.Values.Count; index++)
                        {
                            lines[index] += values.Values[index];
                            lines[index] += ";";
                        }

                        for (; index < rowCount; index++)
                        {
                            lines[index] += ";";
                        }
                    }
                    else
                    {
                        int index = 0;
                        for (; index < column.Cells.Count; index++)
                        {
                            lines[index] += column.Cells[index].Name;
                            lines[index] += ";";
                        }

                        for (; index < rowCount; index++)
                        {
                            lines[index] += ";";
                        }
                    }
                }

                sb.AppendLine(Columns[0].Header.Id.ToString());  // add the table identifier at the beginning
                sb.AppendLine(line);
                sb.AppendLine(line2);

                foreach (string curLine in lines)
                {
                    sb.AppendLine(curLine);
                }
                sb.AppendLine();
            }


            return sb.ToString();
        }
        #endregion
        
        #region Private members

        private readonly List<VampsetFileTableColumn> columns = new List<VampsetFileTableColumn>();

        private VampsetFileTableColumn currentColumn;
        #endregion
    }

    public class VampsetFileTableColumn
    {
        #region Constructor

        public VampsetFileTableColumn(VampsetFileParameter parameter, VampsetFileTableColumnType type)
        {
            this.Header = parameter;
            this.Type = type;
        }
        #endregion

        #region Public members
        #region Properties

        public VampsetFileParameter Header { get; }

        public VampsetFileTableColumnType Type { get; }

        public IList<VampsetFileParameter> Cells { get { return this.cells; } }

        #endregion
        #endregion

        #region Public methods

        /// <summary>
        /// Cells are accepted only by Parameter columns. Columns of other types ignore them.
        /// </summary>
        public void AddCell(VampsetFileParameter parameter)
        {
            if (this.Type == VampsetFileTableColumnType.Parameter)
            {
                this.cells.Add(parameter);
            }
        }
        #endregion

        #region Private members

        private readonly List<VampsetFileParameter> cells = new List<VampsetFileParameter>();

        #endregion
    }

    public class VampsetFileTableInfo
    {
        #region Public members

        #region Properties
        public IEnumerable<string> ColumnIds { get; }
        public bool ReportNamesOnly { get; }

        #endregion
        #endregion

        #region Constructor

        public VampsetFileTableInfo(IEnumerable<string> columnsIds, bool reportNamesOnly)
        {
            // The ids are copied into a new list, so the source sequence is enumerated once here
            // and later changes to it are not seen.
            this.ColumnIds = new List<string>(columnsIds);
            this.ReportNamesOnly = reportNamesOnly;
        }
        #endregion
    }
}
