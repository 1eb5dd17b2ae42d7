/*
 * Dialog that lets the user browse, download and delete files on a connected device; the work is
 * done by a presenter, and this form only turns its data into list rows and turns user actions
 * into presenter calls. When the dialog is shown, the presenter reads the root folder and later
 * hands each folder's entries to FolderChanged. Each row's Tag holds its ExtPlatformDirectoryInfo,
 * except an untagged "up" row that appears below the root. The selection and activation handlers
 * and GetSelectedItems read those tags to decide which buttons are enabled and what the presenter
 * is asked to do.
 */
namespace Studio.View.Module.IEC103.Dialogs.ExtPlatformDownload
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Windows.Forms;
    using Melrovex.Globalization;
    using Studio.Data.Facade;
    using Studio.Data.Facade.FilesManagement;
    using Studio.Data.Library.Device;
    using Studio.Data.Library.Device.Connection;
    using Studio.Data.Model;
    using Studio.View.Library;

    /// <summary>
    /// A dialog to browse, extract and delete files on the device
    /// </summary>
    public partial class DialogDeviceDownloadExtPlatform : Form, IDialogDeviceDownloadExtPlatformView
    {
        /// <summary>
        /// Fixed at construction. It chooses the window title here and in OnChangeLanguage; a mode
        /// other than Default or Custom keeps the designer title.
        /// </summary>
        private ExtPlatformDownloadMode mOperationMode;

        // Create an instance of a ListView column sorter.
        private ListViewColumnSorter listViewSorter;

        /// <summary>
        /// Created last in the constructor, after the controls, the sorter and the localized texts
        /// are all in place.
        /// </summary>
        protected DialogDeviceDownloadExtPlatformPresenter mPresenter;

        public DialogDeviceDownloadExtPlatform(IDataFacade facade, IDeviceProxy device, IConnectionProxy conn, IFilesManager fileManager, ExtPlatformDownloadMode m)
        {
            this.InitializeComponent();
            this.listViewSorter = new ListViewColumnSorter();
            // The sorter is attached before any rows exist, so every row FolderChanged adds later
            // is ordered by it.
            this.ExplorerListView.ListViewItemSorter = this.listViewSorter;
            this.mOperationMode = m;
            if (this.mOperationMode == ExtPlatformDownloadMode.Default)
            {
                this.Text = LanguageResources.GetString("DefaultFiles");
                // In Default mode the delete button is only hidden; the selection handler still
                // enables and disables it, but it stays out of reach.
                this.mDeleteSelectedFilesButton.Visible = false;
            }
            else if (this.mOperationMode == ExtPlatformDownloadMode.Custom)
            {
                this.Text = LanguageResources.GetString("CustomizedFiles");
            }

            this.mDeleteSelectedFilesButton.Text = LanguageResources.GetString("Delete");
            this.mExtractSelectedFilesButton.Text = LanguageResources.GetString("ExtractSelectedFiles");
            this.mCloseWindowButton.Text = LanguageResources.GetString("Close");
            this.DescriptionColumnHeader.Text = LanguageResources.GetString("Description");
            this.FileSizeColumnHeader.Text = LanguageResources.GetString("Size");
            this.DateColumnHeader.Text = LanguageResources.GetString("Date");
            this.mPresenter = new DialogDeviceDownloadExtPlatformPresenter(this, facade, device, conn, fileManager, m);
        }

        /// <summary>
        /// Repeats the constructor's text lookups so a language switch relabels the title, buttons
        /// and headers; delete button visibility is left as it was.
        /// </summary>
        protected void OnChangeLanguage(IResourceManager rm)
        {
            if (this.mOperationMode == ExtPlatformDownloadMode.Default)
            {
                this.Text = LanguageResources.GetString("DefaultFiles");
            }
            else if (this.mOperationMode == ExtPlatformDownloadMode.Custom)
            {
                this.Text = LanguageResources.GetString("CustomizedFiles");
            }

            this.mDeleteSelectedFilesButton.Text = LanguageResources.GetString("Delete");
            this.mExtractSelectedFilesButton.Text = LanguageResources.GetString("ExtractSelectedFiles");
            this.mCloseWindowButton.Text = LanguageResources.GetString("Close");
            this.DescriptionColumnHeader.Text = LanguageResources.GetString("Description");
            this.FileSizeColumnHeader.Text = LanguageResources.GetString("Size");
            this.DateColumnHeader.Text = LanguageResources.GetString("Date");
        }

        private void mCloseWindowButton_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void mDeleteSelectedFilesButton_Click(object sender, EventArgs e)
        {
            this.mPresenter.DeleteFiles(this.GetSelectedItems());
        }

        /// <summary>
        /// Both buttons are enabled only when at least one row is selected and every selected row
        /// is tagged with a file entry. For example, selecting two files and one folder disables
        /// both, and so does selecting the up row.
        /// </summary>
        private void ExplorerListView_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.ExplorerListView.SelectedItems == null || this.ExplorerListView.SelectedItems.Count == 0)
            {
                this.mExtractSelectedFilesButton.Enabled = false;
                this.mDeleteSelectedFilesButton.Enabled = false;
                return;
            }

            foreach (ListViewItem item in this.ExplorerListView.SelectedItems)
            {
                // The up row added by FolderChanged is the only row created without a Tag.
                if (item.Tag == null)
                {
                    this.mExtractSelectedFilesButton.Enabled = false;
                    this.mDeleteSelectedFilesButton.Enabled = false;
                    return;
                }

                ExtPlatformDirectoryInfo itemTag = item.Tag as ExtPlatformDirectoryInfo;
                if (itemTag == null)
                {
                    this.mExtractSelectedFilesButton.Enabled = false;
                    this.mDeleteSelectedFilesButton.Enabled = false;
                    return;
                }

                if (!itemTag.IsFile)
                {
                    this.mExtractSelectedFilesButton.Enabled = false;
                    this.mDeleteSelectedFilesButton.Enabled = false;
                    return;
                }
            }

            this.mExtractSelectedFilesButton.Enabled = true;
            this.mDeleteSelectedFilesButton.Enabled = true;
            return;
        }

        /// <summary>
        /// Clicking the column already sorted flips its order; clicking a different column sorts it
        /// ascending with a comparison type chosen by its index.
        /// </summary>
        private void ExplorerListView_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            // Determine if clicked column is already the column that is being sorted.
            if (e.Column == this.listViewSorter.SortColumn)
            {
                // Reverse the current sort direction for this column.
                if (this.listViewSorter.Order == SortOrder.Ascending)
                {
                    this.listViewSorter.Order = SortOrder.Descending;
                }
                else
                {
                    this.listViewSorter.Order = SortOrder.Ascending;
                }
            }
            else
            {
                // Set the column number that is to be sorted; default to ascending.
                this.listViewSorter.SortColumn = e.Column;

                // Indexes follow the header order: 0 Description compares as text, 1 File size as
                // INT, 2 Date as DATE.
                if (e.Column == 1)
                {
                    this.listViewSorter.ColumnType = ListViewColumnType.INT;
                }
                else if (e.Column == 2)
                {
                    this.listViewSorter.ColumnType = ListViewColumnType.DATE;
                }
                else
                {
                    this.listViewSorter.ColumnType = ListViewColumnType.STRING;
                }

                this.listViewSorter.Order = SortOrder.Ascending;
            }

            // Perform the sort with these new sort options.
            this.ExplorerListView.Sort();
        }

        /// <summary>
        /// Acts on the first selected row only. An untagged row goes back up, a folder is entered,
        /// and a file starts a download.
        /// </summary>
        private void ExplorerListView_ItemActivate(object sender, EventArgs e)
        {
            ListViewItem item = this.ExplorerListView.SelectedItems[0];
            if (item == null)
            {
                return;
            }

            ExtPlatformDirectoryInfo itemTag = item.Tag as ExtPlatformDirectoryInfo;
            if (itemTag == null)
            {
                this.mPresenter.GoBack();
                return;
            }

            if (itemTag.IsFile)
            {
                // Passes the whole current selection, not just the activated row, so any other
                // tagged rows that are selected are downloaded along with it.
                this.mPresenter.DownloadFiles(this.GetSelectedItems());
            }
            else
            {
                // Only the activated folder is entered, even if other rows are selected as well.
                this.mPresenter.GoInto(itemTag);
            }

            return;
        }

        private void mExtractSelectedFilesButton_Click(object sender, EventArgs e)
        {
            this.mPresenter.DownloadFiles(this.GetSelectedItems());
        }

        private void DialogDeviceDownloadExtPlatform_Shown(object sender, EventArgs e)
        {
            // The root is read in Shown rather than in the constructor, so the dialog is already
            // visible when the presenter starts loading.
            this.mPresenter.InitializeAndReadRoot();
        }

        /// <summary>
        /// Returns the tags of the selected rows in selection order, skipping the untagged up row;
        /// folders are kept as well as files. With nothing selected it returns an empty list.
        /// </summary>
        private List<ExtPlatformDirectoryInfo> GetSelectedItems()
        {
            List<ExtPlatformDirectoryInfo> itemList = new List<ExtPlatformDirectoryInfo>();
            foreach (ListViewItem item in this.ExplorerListView.SelectedItems)
            {
                if (item.Tag != null)
                {
                    ExtPlatformDirectoryInfo itemTag = item.Tag as ExtPlatformDirectoryInfo;
                    if (itemTag != null)
                    {
                        itemList.Add(itemTag);
                    }
                }
            }

            return itemList;
        }

        #region IDialogDeviceDownloadExtPlatformView Members

        public void ChangeLanguage(IResourceManager rm)
        {
            this.OnChangeLanguage(rm);
        }

        /// <summary>
        /// Rebuilds the whole list on each call, so any earlier selection is lost. When the
        /// presenter's Level is not 0, an untagged up row with image 2 comes first. A null list
        /// then leaves only that row, or an empty list at the root.
        /// </summary>
        public void FolderChanged(List<ExtPlatformDirectoryInfo> list)
        {
            this.ExplorerListView.Items.Clear();
            ListViewItem item = null;
            if (this.mPresenter.Level != 0)
            {
                item = new ListViewItem(string.Empty);
                item.ImageIndex = 2;
                this.ExplorerListView.Items.Add(item);
            }

            if (list == null)
            {
                return;
            }

            foreach (ExtPlatformDirectoryInfo info in list)
            {
                item = new ListViewItem(info.Name);
                // Size and time are stored as their ToString text; the sorter's column type
                // decides how these strings are compared.
                item.SubItems.Add(info.Size.ToString());
                item.SubItems.Add(info.Time.ToString());
                item.Tag = info;
                if (info.IsFile)
                {
                    // Image indexes 0 and 1 match the image list keys file.png and folder.png; 2
                    // is up.png.
                    item.ImageIndex = 0;
                }
                else
                {
                    item.ImageIndex = 1;
                }

                this.ExplorerListView.Items.Add(item);
            }
        }

        /// <summary>
        /// Lets the presenter close the dialog, the same way the Close button does.
        /// </summary>
        public void CloseWindow()
        {
            this.Close();
        }

        #endregion
    }
}
