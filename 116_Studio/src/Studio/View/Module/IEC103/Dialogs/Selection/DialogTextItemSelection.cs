using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.View.Module.Document.Dialogs;

namespace Studio.View.Module.IEC103.Dialogs
{
    /// <summary>
    /// Shows rows of texts in columns under a message and lets the user pick a row; the title,
    /// message and column headers are language keys. SelectedElement is the first text of the
    /// picked row.
    /// </summary>
    public class DialogTextItemSelection : DialogBase
    {
        private readonly DataGridView mGrid = new DataGridView
        {
            AllowUserToAddRows = false,
            AllowUserToDeleteRows = false,
            RowHeadersVisible = false,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect
        };

        public DialogTextItemSelection(string titleKey, string messageKey)
        {
            Text = LanguageResources.GetString(titleKey);
            AddRows(null, new Label { AutoSize = true, Text = LanguageResources.GetString(messageKey) }, null, mGrid);
            mGrid.CellDoubleClick += (sender, e) => OnOk();
            ClientSize = new System.Drawing.Size(420, 300);
        }

        public bool ColumnHeadersVisible
        {
            get { return mGrid.ColumnHeadersVisible; }
            set { mGrid.ColumnHeadersVisible = value; }
        }

        public bool MultiSelect
        {
            get { return mGrid.MultiSelect; }
            set { mGrid.MultiSelect = value; }
        }

        public void AddColumn(string headerKey, DataGridViewAutoSizeColumnMode autoSizeMode, bool readOnly)
        {
            DataGridViewTextBoxColumn column = new DataGridViewTextBoxColumn
            {
                Name = headerKey,
                HeaderText = LanguageResources.GetString(headerKey),
                AutoSizeMode = autoSizeMode,
                ReadOnly = readOnly
            };
            mGrid.Columns.Add(column);
        }

        public void AddElement(string[] values)
        {
            mGrid.Rows.Add(values);
        }

        public string SelectedElement
        {
            get
            {
                if (mGrid.SelectedRows.Count == 0)
                {
                    return null;
                }
                return mGrid.SelectedRows[0].Cells[0].Value as string;
            }
        }

        protected override void OnOk()
        {
            if (mGrid.SelectedRows.Count == 0)
            {
                return;
            }
            base.OnOk();
        }
    }
}
