namespace Studio.View.Panel.Search
{
    using System;
    using System.Collections.Generic;
    using System.Windows.Forms;
    using Studio.Data.Library;
    using Studio.Data.Model.Configuration;
    using Studio.View.Library;
    using WinFormsUI.Docking;

    /// <summary>
    /// Class that implements the IPanelSearchView for elements resulted from a search operation.
    /// </summary>
    public partial class PanelSearch : DockContent, IPanelSearchView, IView
    {
        #region Declarations

        private PanelSearchPresenter mPresenter;

        #endregion Declarations

        #region Constructors

        /// <summary>
        /// Default constructor.
        /// </summary>
        public PanelSearch()
        {
            InitializeComponent();

            // The presenter must exist before EndSearch and ChangeLanguage, because the title
            // reads its SearchString.
            mPresenter = new PanelSearchPresenter(this);

            // This puts the toolbar into its idle state: cancel and progress hidden, textbox
            // editable.
            EndSearch();

            // If not in design-mode, do the translation of the texts to the new language
            if (!this.DesignMode)
            {
                ChangeLanguage(Melrovex.Globalization.LanguageResources.Manager);
            }

            // EndSearch enabled the search button, but the textbox is still empty here.
            // TextChanged enables it again once text is entered.
            mTSBRefresh.Enabled = false;
        }

        /// <summary>
        /// Constructs a <see cref="PanelSearch"/> object.
        /// </summary>
        /// <param name="search">
        /// The new text to search.
        /// </param>
        public PanelSearch(string search)
            : this()
        {
            // This runs after the default constructor, so the textbox, the title and the button
            // state follow the given text. It does not start a search.
            SearchString = search;
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Gets or sets the text to search.
        /// </summary>
        public string SearchString
        {
            get
            {
                return mPresenter.SearchString;
            }

            set
            {
                mPresenter.SearchString = value;
                mTSTBSearch.Text = value;

                UpdateWindowText();
            }
        }

        #endregion Properties

        /// <summary>
        /// Method that updates the text of the panel and tab.
        /// </summary>
        private void UpdateWindowText()
        {
            // The title reads "<SearchResults> [text]". With an empty search it ends in "[]".
            this.Text = String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0} [{1}]", Melrovex.Globalization.LanguageResources.GetString("SearchResults"), mPresenter.SearchString);
            this.TabText = this.Text;
            this.ToolTipText = this.Text;
        }

        #region Methods

        /// <summary>
        /// Method to create the list items inside the listview control.
        /// </summary>
        /// <param name="item">
        /// The data object.
        /// </param>
        /// <param name="storage">
        /// The hierarchical folder element.
        /// </param>
        /// <returns>
        /// A <see cref="ListViewItem"/> representing the search result.
        /// </returns>
        private ListViewItem CreateListViewEntry(IElementProxy item, IElementProxy storage)
        {
            // The order of the cells must match the column order in the designer: Type, Object,
            // Comment, Storage, Path. The sorter also indexes by this position.
            ListViewItem listViewItem = new ListViewItem(new List<string> { item.TypeName, item.Name, item.Description, storage.Data.Name, FileUtilities.GetFullPath(item.Data) }.ToArray());
            // The keys must match the names given to imageListSmall. Types that are not mapped get
            // "Go".
            listViewItem.ImageKey = ImageKey(item.Data);
            listViewItem.Tag = item;

            return listViewItem;
        }

        /// <summary>
        /// Method to get the image associated with every element.
        /// </summary>
        /// <param name="obj">
        /// The element to get the icon for.
        /// </param>
        /// <returns>
        /// The image key from the image list.
        /// </returns>
        private static string ImageKey(object obj)
        {
            // The first matching check decides the icon, so a type derived from a later one must
            // be tested before it.
            if (obj is DataSubStation)
            {
                return "Substation";
            }

            if (obj is DataVoltageLevel)
            {
                return "Voltage";
            }

            if (obj is DataBay)
            {
                return "Bay";
            }

            if (obj is DataStorage)
            {
                return "System";
            }

            if (obj is DataFileFolder)
            {
                return "Folder";
            }

            if (obj is DataFile)
            {
                return "File";
            }

            return "Go"; // Object not mapped
        }

        /// <summary>
        /// Method that implements the sorting of the list each time a column is clicked.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="e">
        /// The event information.
        /// </param>
        private void listView_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            // Sorting starts as None, so the first click sorts ascending. Every click flips the
            // direction, even when a different column is clicked.
            if (listView.Sorting == SortOrder.Ascending)
            {
                listView.Sorting = SortOrder.Descending;
            }
            else
            {
                listView.Sorting = SortOrder.Ascending;
            }

            // Assigning a new sorter re-sorts the existing rows at once.
            listView.ListViewItemSorter = new ListViewItemSorter(e.Column, listView.Sorting);
        }

        /// <summary>
        /// Method used to change the language of all strings in this view.
        /// </summary>
        /// <param name="rm">
        /// The current resource manager.
        /// </param>
        public void ChangeLanguage(Melrovex.Globalization.IResourceManager rm)
        {
            if (rm == null)
            {
                return;
            }

            this.Text = rm.GetString("SearchResults") + " [" + mPresenter.SearchString + "]";
            this.TabText = this.Text;
            this.ToolTipText = this.Text;

            columnHeaderType.Text = rm.GetString("Type");
            columnHeaderDescription.Text = rm.GetString("Comment");
            columnHeaderObject.Text = rm.GetString("Object");
            columnHeaderPath.Text = rm.GetString("Path");
            columnHeaderStorage.Text = rm.GetString("System");

            mTSBRefresh.ToolTipText = rm.GetString("SearchAgain");

            toolStripLabel1.Text = rm.GetString("Search");
        }

        /// <summary>
        /// Inserts a new item in the view.
        /// </summary>
        /// <param name="entry">
        /// The result to be added.
        /// </param>
        /// <param name="storage">
        /// The parent storage of the result to be added.
        /// </param>
        public void InsertResult(object entry, object storage)
        {
            // If the call is from another thread, marshal the call to the UI thread
            if (this.listView.InvokeRequired)
            {
                object[] args = { entry, storage };
                // Invoke is synchronous, so the search thread waits here until the row has been
                // added on the UI thread. The rows therefore appear in the order they were found.
                this.listView.Invoke(new PanelSearchPresenter.DelegatePobjectPobjectRvoid(InsertResult), args);
                return;
            }

            IElementProxy data = entry as IElementProxy;
            // A null or non-proxy entry or storage is dropped without adding a row.
            if (data == null)
            {
                return;
            }

            IElementProxy dataStorage = storage as IElementProxy;
            if (dataStorage == null)
            {
                return;
            }

            ListViewItem listViewItem = null;
            listViewItem = this.CreateListViewEntry(data, dataStorage);

            if (listViewItem != null)
            {
                listView.BeginUpdate();
                listView.Items.Add(listViewItem);
                listView.EndUpdate();
            }
        }

        /// <summary>
        /// Starts the update of the view.
        /// </summary>
        public void BeginSearch()
        {
            // The text is locked while a search runs, so it keeps matching the string being
            // searched. Focus moves to the cancel button.
            mTSTBSearch.ReadOnly = true;
            mTSProgressBar.Visible = true;
            mTSBCancel.Visible = true;
            mTSBCancel.Select();
            mTSBRefresh.Enabled = false;
        }

        /// <summary>
        /// Finishes the update of the view.
        /// </summary>
        public void EndSearch()
        {
            mTSTBSearch.ReadOnly = false;
            mTSBRefresh.Enabled = true;
            mTSProgressBar.Visible = false;
            mTSBCancel.Visible = false;

            // The columns are resized once per finished search, not for each inserted row.
            listView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize);
        }

        /// <summary>
        /// Clears the results of the view.
        /// </summary>
        public void ClearResults()
        {
            listView.BeginUpdate();
            listView.Items.Clear();
            listView.EndUpdate();
        }

        /// <summary>
        /// Method used to start the search.
        /// </summary>
        public void StartSearch()
        {
            if (mPresenter != null)
            {
                mPresenter.StartSearch();
            }
        }

        /// <summary>
        /// Method used to cancel the search.
        /// </summary>
        public void CancelSearch()
        {
            if (mPresenter != null)
            {
                mPresenter.CancelSearch();
            }
        }

        #endregion Methods

        #region Events

        /// <summary>
        /// Method that handles the double click on a search item.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="e">
        /// The event information.
        /// </param>
        private void listView_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            // MultiSelect is off, so the double-clicked row is the only selected item.
            if (e.Button == MouseButtons.Left)
            {
                // Get clicked object from item position:
                IElementProxy data = this.listView.SelectedItems[0].Tag as IElementProxy;
                if (data != null)
                {
                    // Setting the facade's selection is what selects the element in the
                    // application.
                    mPresenter.DataFacade.SelectedElement = data;
                }
            }
        }

        /// <summary>
        /// Event handler when user clicks the start search button.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="e">
        /// The event information.
        /// </param>
        private void mTSBRefresh_Click(object sender, EventArgs e)
        {
            if (this.IsStartSearch() == true)
            {
                // This copies the textbox into the presenter and the title before the search
                // starts.
                this.SearchString = this.mTSTBSearch.Text;
                this.StartSearch();
            }
            else
            {
                if (this.listView.Items.Count == 0)
                {
                    // This bypasses the SearchString property on purpose. The setter would also
                    // write an empty string into the textbox and erase what the user is typing.
                    this.mPresenter.SearchString = String.Empty;
                    this.UpdateWindowText();
                }
            }
        }

        /// <summary>
        /// Event handler when user clicks the cancel search button.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="e">
        /// The event information.
        /// </param>
        private void mTSBCancel_Click(object sender, EventArgs e)
        {
            this.CancelSearch();
        }

        /// <summary>
        /// Function that handles the keydown event for the search textbox.
        /// </summary>
        /// <param name="sender">
        /// The sender of the event.
        /// </param>
        /// <param name="e">
        /// The event arguments.
        /// </param>
        private void OnKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter && this.IsStartSearch() == true)
            {
                this.SearchString = this.mTSTBSearch.Text;
                this.StartSearch();
            }
            else
            {
                // This runs for every key except an Enter that starts a search. While the list is
                // empty, the title is reset to empty brackets.
                if (this.listView.Items.Count == 0)
                {
                    this.mPresenter.SearchString = String.Empty;
                    this.UpdateWindowText();
                }
            }
        }

        /// <summary>
        /// Function that handles the textbox changed event nad enables the button to start search
        /// only when text is placed, otherwise it is disabled.
        /// </summary>
        /// <param name="sender">
        /// The sender of the event.
        /// </param>
        /// <param name="e">
        /// The event arguments.
        /// </param>
        private void mTSTBSearch_TextChanged(object sender, EventArgs e)
        {
            // The button is enabled only for text that is not blank.
            this.mTSBRefresh.Enabled = this.IsStartSearch();
        }

        /// <summary>
        /// Function that checks to see if the text is not empty.
        /// </summary>
        /// <returns>
        /// True if the text is not empty, false otherwise.
        /// </returns>
        private bool IsStartSearch()
        {
            // Whitespace counts as empty, so "   " does not start a search.
            return !string.IsNullOrEmpty(this.mTSTBSearch.Text.Trim());
        }

        #endregion Events
    }
}
