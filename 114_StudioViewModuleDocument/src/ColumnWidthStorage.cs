namespace Studio.View.Module.Document
{
    using Melrovex.TLV.Tree;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;

    /// <summary>
    /// Singleton class used for keeping column width for all variants of documents
    /// </summary>
    public sealed class ColumnWidthStorage
    {
        private static ColumnWidthStorage instance = new ColumnWidthStorage();

        private Dictionary<string, List<int>> columnWidthStorage;

        private bool isLocked;

        /// <summary>
        /// Constructor
        /// </summary>
        private ColumnWidthStorage() 
        {
            this.columnWidthStorage = new Dictionary<string, List<int>>();
        }

        /// <summary>
        /// Gets the instance of the  Singleton class
        /// </summary>
        public static ColumnWidthStorage Instance
        {
            get
            {
                return instance;
            }
        }

        /// <summary>
        /// Set new column widths
        /// </summary>
        /// <param name="dictionaryType">Document name</param>
        /// <param name="cols">Columns whose widths are stored</param>
        private void SetDictionaryValues(string dictionaryType, Collection<TreeColumn> cols)
        {
            // While locked, new widths are ignored, so column resizes during that time are not
            // stored.
            if (!this.isLocked)
            {
                // Any earlier entry is replaced, not merged with the new widths.
                if (this.columnWidthStorage.ContainsKey(dictionaryType))
                {
                    this.columnWidthStorage.Remove(dictionaryType);
                }

                // Only the widths are copied; later changes to the columns do not change the
                // stored values.
                List<int> localStor = new List<int>();
                for (int i = 0; i < cols.Count; i++)
                {
                    localStor.Add(cols[i].Width);
                }

                this.columnWidthStorage.Add(dictionaryType, localStor);
            }
        }

        public void SetLock(bool eventLock)
        {
            this.isLocked = eventLock;
        }

        /// <summary>
        /// Store the column widths of a document
        /// </summary>
        public void SetColumnDefinition(string moduleName, Collection<TreeColumn> cols)
        {
            this.SetDictionaryValues(moduleName, cols);
        }

        /// <summary>
        /// Returns null when no widths have been stored for the name. The list returned is the
        /// stored one, so changing it changes what is kept.
        /// </summary>
        public List<int> GetColumnDefinition(string moduleName)
        {
            if (this.columnWidthStorage.ContainsKey(moduleName))
            {
                return this.columnWidthStorage[moduleName];
            }
            else
            {
                return null;
            }
        }
    }
}
