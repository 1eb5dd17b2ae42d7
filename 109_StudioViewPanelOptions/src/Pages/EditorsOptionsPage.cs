using System;

namespace Studio.View.Panel.Options.Pages
{
    /// <summary>
    /// A settings options page for Editors that are, or can be, associated with each Open File in Studio.
    /// </summary>
    public partial class EditorsOptionsPage : AbstractOptionsPage, Library.IView
    {
        /// <summary>
        /// The same array instance is returned by GetOptionsCategory and used as the lock in
        /// UpdatePage.
        /// </summary>
        private static readonly string[] OPTIONS_CATEGOTY = { "Editors", "ExternalEditors" };
        private EditorsOptionsPagePresenter mPresenter;

        /// <summary>
        /// Raised when the editors list has been modified.
        /// </summary>
        public event EventHandler EditorsCollectionChanged;

        /// <summary>
        ///  This is the EditorsOptionsPage's constructor. This constructor instantiates all of the components that comprise the 
        ///  page's user interface. The constructor also instantiates the EditorsOptionsPage's corresponding Presenter instance.
        /// </summary>
        public EditorsOptionsPage(IOptionsPagesManager manager) : base(manager)
        {
            InitializeComponent();

            // Replaces the designer's fixed texts with localized ones before the page is shown.
            UpdateStrings();

            mPresenter = new EditorsOptionsPagePresenter(this);
            // The list refreshes after the data is loaded and after every save, including saves
            // made by this page.
            mPresenter.FilesManager.Initialized += OnDataChange;
            mPresenter.FilesManager.Saved += OnDataChange;
        }

        /// <summary>
        /// Called to populate the available external editors in the UI list view.
        /// </summary>
        private void PopulateEditorsList()
        {
            int order = 0;
            mEditorsListView.Items.Clear();

            bool needSave = false;

            if (mPresenter.FilesManager.Editors.Count > 0)
            {
                foreach (Data.Facade.FilesManagement.IFileEditor fileEditor in mPresenter.FilesManager.Editors.SortedList)
                {
                    Data.Facade.FilesManagement.FileExternalEditor filesEditor = fileEditor as Data.Facade.FilesManagement.FileExternalEditor;

                    if(filesEditor != null)
                    {
                        // The counter is 1-based and advances only for FileExternalEditor entries.
                        // Other IFileEditor kinds are not shown and take no order slot.
                        order++;

                        string filesEditorName = filesEditor.Name;
                        string filesEditorPath = filesEditor.Path;
                        string filesEditorArguments = filesEditor.Arguments;
                        // Yes and No are localized when the list is filled, so a language change
                        // shows up only after the next fill.
                        string filesEditorLockStudio = filesEditor.LockStudio ? Melrovex.Globalization.LanguageResources.GetString("Yes") : Melrovex.Globalization.LanguageResources.GetString("No");
                        
                        // Image 0 marks an editor that is faultless, and image 1 marks one that is
                        // not.
                        System.Windows.Forms.ListViewItem item = new System.Windows.Forms.ListViewItem(filesEditorName, ((filesEditor.IsFaultless)? 0 : 1));
                        item.SubItems.Add(filesEditorPath);
                        item.SubItems.Add(filesEditorArguments);
                        item.SubItems.Add(filesEditorLockStudio);
                        // The tag holds the editor object itself. Every handler reads it back from
                        // here, so the tag must stay a FileExternalEditor.
                        item.Tag = filesEditor;
                        
                        mEditorsListView.Items.Add(item);

                        if (filesEditor.Order != order)
                        {
                            needSave = true;
                        }
                    }
                }
            }
            // Columns are sized to their headers after the rows are added.
            mEditorsListView.AutoResizeColumns(System.Windows.Forms.ColumnHeaderAutoResizeStyle.HeaderSize);

            if (needSave)
            {
                // If the sorted list skipped or repeated an order value, every external editor is
                // renumbered 1..n in its displayed order and saved. A second fill then finds the
                // orders already matching, so needSave stays false and the save is not repeated.
                // For example, orders 1, 3, 4 become 1, 2, 3.
                order = 0;
                foreach (object item in mEditorsListView.Items)
                {
                    Data.Facade.FilesManagement.FileExternalEditor filesEditor =
                        ((System.Windows.Forms.ListViewItem)item).Tag as Data.Facade.FilesManagement.FileExternalEditor;
                    if (filesEditor != null)
                    {
                        filesEditor.Order = ++order;
                    }
                }
                mPresenter.FilesManager.Save();
            }
        }

        /// <summary>
        /// Called by the underlying framework when the user clicks the Add button on the UI.
        /// This event handler is responsible for adding a new external editor to the UI external editors list.
        /// </summary>
        /// <param name="sender">The object that sent the click event.</param>
        /// <param name="e">The argument passed along with the click event.</param>
        private void OnEditorAddClick(object sender, EventArgs e)
        {
            using (Dialogs.DialogEditorsEdit dialog = new Dialogs.DialogEditorsEdit())
            {
                if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    string editorName = dialog.EditorName;
                    string editorPath = dialog.EditorPath;
                    string editorArgs = dialog.EditorArguments;
                    bool lockStudio = dialog.LockStudio;
                    bool createShortcut = dialog.CreateShortcut;

                    // Names must be unique. A duplicate name is refused and nothing is saved.
                    if (!mPresenter.FilesManager.Editors.Contains(editorName))
                    {
                        Data.Facade.FilesManagement.FileExternalEditor newFilesEditor =
                            mPresenter.FilesManager.Editors.Add(System.Guid.NewGuid().ToString(), editorName,
                            editorPath, editorArgs, lockStudio) as Data.Facade.FilesManagement.FileExternalEditor;
                        if (newFilesEditor != null)
                        {
                            newFilesEditor.AddShortcut = createShortcut;
                            // Puts the new editor last, assuming the rows hold orders 1..n. For
                            // example, with 3 rows it gets 4.
                            newFilesEditor.Order = mEditorsListView.Items.Count + 1;
                        }

                        mPresenter.FilesManager.Save();

                        BroadcastEditorsCollectionChanged();
                    }
                    else
                    {
                        ItemExistMsg();
                    }
                }
            }
        }

        /// <summary>
        /// Called by the underlying framework when the user clicks the Edit button on the UI.
        /// This event handler is responsible for opening a Dialog, so the user can edit the chosen external editor.
        /// </summary>
        /// <param name="sender">The object that sent the click event.</param>
        /// <param name="e">The argument passed along with the click event.</param>
        private void OnEditorEditClick(object sender, EventArgs e)
        {
            if (mEditorsListView.SelectedItems.Count <= 0)
            {
                NoItemSelectedMsg();
                return;
            }

            // The list view is single-select, so this runs at most once.
            foreach (System.Windows.Forms.ListViewItem item in mEditorsListView.SelectedItems)
            {
                ModifyExternalEditor(item.Tag as Data.Facade.FilesManagement.FileExternalEditor);
            }
        }

        /// <summary>
        /// Opens a dialog to edit the given external editor and saves the changes.
        /// </summary>
        /// <param name="sel">The external editor to edit.</param>
        private void ModifyExternalEditor(Data.Facade.FilesManagement.FileExternalEditor sel)
        {
            // Null tags and editors that are not editable are ignored silently, with no message.
            if(sel == null || !sel.IsEditable)
            {
                return;
            }

            Dialogs.DialogEditorsEdit dialog = new Dialogs.DialogEditorsEdit(sel.Name, sel.Path, sel.Arguments, sel.AddShortcut, sel.LockStudio);
            if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                string editorName = dialog.EditorName;
                string editorPath = dialog.EditorPath;
                string editorArgs = dialog.EditorArguments;
                bool createShortcut = dialog.CreateShortcut;
                bool lockStudio = dialog.LockStudio;

                // Keeping the current name is allowed. A new name must not belong to another
                // editor.
                if (editorName == sel.Name || !mPresenter.FilesManager.Editors.Contains(editorName))
                {
                    // The remove comes before any field changes and the add after all of them, so
                    // the collection only ever sees the entry with its old values or its new ones.
                    mPresenter.FilesManager.Editors.Remove(sel);

                    sel.Name = editorName;
                    sel.Path = editorPath;
                    sel.Arguments = editorArgs;
                    sel.AddShortcut = createShortcut;
                    sel.LockStudio = lockStudio;

                    mPresenter.FilesManager.Editors.Add(sel);

                    mPresenter.FilesManager.Save();

                    BroadcastEditorsCollectionChanged();
                }
                else
                {
                    ItemExistMsg();
                }
            }
        }

        /// <summary>
        /// Called by the underlying framework when the user clicks the Remove button on the UI.
        /// This event handler is responsible for removing a a given external editor.
        /// </summary>
        /// <param name="sender">The object that sent the click event.</param>
        /// <param name="e">The argument passed along with the click event.</param>
        private void OnEditorRemoveClick(object sender, EventArgs e)
        {
            if (mEditorsListView.SelectedItems.Count <= 0)
            {
                NoItemSelectedMsg();
                return;
            }

            // Button2 is the default, so pressing Enter answers No and deletes nothing.
            if (StudioMessageBox.Show(string.Format("{0}", Melrovex.Globalization.LanguageResources.GetString("AreYouSureYouWantToDelete")),
                Melrovex.Globalization.LanguageResources.GetString("DeleteConfirmation"),
                System.Windows.Forms.MessageBoxButtons.YesNo,
                System.Windows.Forms.MessageBoxIcon.Question,
                System.Windows.Forms.MessageBoxDefaultButton.Button2) != System.Windows.Forms.DialogResult.Yes)
            {
                return;
            }

            // The count is taken before any editor is removed.
            int count = mEditorsListView.SelectedItems.Count;
            foreach (System.Windows.Forms.ListViewItem item in mEditorsListView.SelectedItems)
            {
                RemoveEditor(item.Tag as Data.Facade.FilesManagement.IFileEditor);
            }
            if (count > 0)
            {
                // RemoveEditor already saves per editor. This save and the single broadcast cover
                // the whole batch.
                mPresenter.FilesManager.Save();
                BroadcastEditorsCollectionChanged();
            }
        }

        /// <summary>
        /// Called by the underlying framework when the user clicks the Start button on the UI.
        /// This event handler is responsible for launching a external editor.
        /// </summary>
        /// <param name="sender">The object that sent the click event.</param>
        /// <param name="e">The argument passed along with the click event.</param>
        private void OnEditorStartClick(object sender, EventArgs e)
        {
            if (mEditorsListView.SelectedItems.Count <= 0)
            {
                NoItemSelectedMsg();
                return;
            }

            foreach (object item in mEditorsListView.SelectedItems)
            {
                Data.Facade.FilesManagement.FileExternalEditor editor =
                    ((System.Windows.Forms.ListViewItem)item).Tag as Data.Facade.FilesManagement.FileExternalEditor;
                if (editor != null)
                {
                    mPresenter.FilesManager.LaunchExternalEditor(editor, "");
                }
            }
        }

        /// <summary>
        /// Called by the OnEditorRemoveClick event handler. This method removes the given editor from the editors list
        /// and from the related editors of every file type.
        /// </summary>
        ///  <param name="editor">The editor that will be removed.</param>
        private void RemoveEditor(Data.Facade.FilesManagement.IFileEditor editor)
        {
            if (editor == null)
            {
                return;
            }

            // The editor is detached from every file type before it leaves the editors collection,
            // so no file type keeps a reference to a deleted editor.
            foreach (Data.Facade.FilesManagement.FileType type in mPresenter.FilesManager.Types)
            {
                if (type.RelatedEditors.Contains(editor))
                {
                    type.RelatedEditors.Remove(editor);
                }
            }
            if (mPresenter.FilesManager.Editors.Contains(editor))
            {
                mPresenter.FilesManager.Editors.Remove(editor);
            }
            mPresenter.FilesManager.Save();
        }

        /// <summary>
        /// Called by the underlying framework when the user double clicks the Editors list view on the UI.
        /// This event handler is responsible for opening the edit dialog for the selected external editor.
        /// </summary>
        /// <param name="sender">The object that sent the double click event.</param>
        /// <param name="e">The argument passed along with the double click event.</param>
        private void OnMouseDoubleClick(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (sender != mEditorsListView)
            {
                return;
            }

            // A double-click with no row selected does nothing, rather than showing the
            // no-selection message.
            if (mEditorsListView.SelectedIndices.Count > 0)
            {
                OnEditorEditClick(sender, e);
            }
        }

        /// <summary>
        /// Launches a operator Dialog informing the user that no item have been selected.
        /// </summary>
        private void NoItemSelectedMsg()
        {
            StudioMessageBox.Show(Melrovex.Globalization.LanguageResources.GetString("ElementMustBeSelectedFirst"),
                Melrovex.Globalization.LanguageResources.GetString("Options"), 
                System.Windows.Forms.MessageBoxButtons.OK, 
                System.Windows.Forms.MessageBoxIcon.Asterisk);
        }

        /// <summary>
        /// Launches a operator Dialog informing the user that the selected item already exist.
        /// </summary>
        private void ItemExistMsg()
        {
            StudioMessageBox.Show("Element already exist",
                Melrovex.Globalization.LanguageResources.GetString("Options"), 
                System.Windows.Forms.MessageBoxButtons.OK, 
                System.Windows.Forms.MessageBoxIcon.Asterisk);
        }

        /// <summary>
        /// Called by the underlying framework when the options page manager needs to know
        /// just what option category(ies) the current options page inherits.
        /// </summary>
        /// <returns>The options category that the current options page corresponds to.</returns>
        public override string[] GetOptionsCategory()
        {
            return OPTIONS_CATEGOTY;
        }

        /// <summary>
        /// Called to refresh the contents of the external editors list, after it is modified.
        /// </summary>
        public override void UpdatePage()
        {
            // Files manager events may arrive off the UI thread. Invoke re-enters this method
            // synchronously on the control's thread before the list is touched.
            if (mEditorsListView.InvokeRequired)
            {
                mEditorsListView.Invoke(new System.Windows.Forms.MethodInvoker(this.UpdatePage));
                return;
            }

            // The lock is a static array, so every instance of this page shares it.
            lock (OPTIONS_CATEGOTY)
            {
                PopulateEditorsList();

                mPresenter.InstallToolsShortcuts();
                mPresenter.InstallToolsShortcutsStartPage();
                UpdateButtons();
            }
        }

        /// <summary>
        /// Raises the EditorsCollectionChanged event to let listeners know that
        /// the editors list has been modified.
        /// </summary>
        private void BroadcastEditorsCollectionChanged()
        {
            // A failing listener is only traced. The change has already been saved, and the
            // exception does not reach the caller.
            try
            {
                if (EditorsCollectionChanged != null)
                {
                    EditorsCollectionChanged(this, EventArgs.Empty);
                }
            }
            catch (System.Exception e)
            {
                System.Diagnostics.Trace.WriteLine(e.Message, "Exception");
            }
        }

        /// <summary>
        /// Handles changes of data in the files manager.
        /// </summary>
        /// <param name="sender">The parameter is not used.</param>
        /// <param name="e">The parameter is not used.</param>
        private void OnDataChange(object sender, EventArgs e)
        {
            UpdatePage();
        }

        /// <summary>
        /// Called to restore the external editors list to its default values.
        /// </summary>
        /// <param name="sender">The object that triggers the click event.</param>
        /// <param name="e">The arguments that go with the click event.</param>
        private void OnResetClick(object sender, EventArgs e)
        {
            if (StudioMessageBox.Show(Melrovex.Globalization.LanguageResources.GetString("RestoreDefaultSettingsForThisPage"), 
                Melrovex.Globalization.LanguageResources.GetString("RestoreDefaults"), 
                System.Windows.Forms.MessageBoxButtons.YesNo, 
                System.Windows.Forms.MessageBoxIcon.Question, 
                System.Windows.Forms.MessageBoxDefaultButton.Button2) == System.Windows.Forms.DialogResult.Yes)
            {
                // Only FileExternalEditor entries get an order, and other editor kinds are left as
                // they are.
                foreach(Data.Facade.FilesManagement.IFileEditor editor in mPresenter.FilesManager.Editors)
                {
                    Data.Facade.FilesManagement.FileExternalEditor fe = editor as Data.Facade.FilesManagement.FileExternalEditor;
                    if(fe != null)
                    {
                        // Marking every external editor with -1 before Repair and
                        // AddNonDefaultEditors lets the later loop tell which entries those calls
                        // left without an order.
                        fe.Order = -1;
                    }
                }

                mPresenter.FilesManager.Repair(true);
                mPresenter.FilesManager.AddNonDefaultEditors(true);

                // Editors still at -1 are appended after the highest existing order, in
                // RevertedList sequence. For example, with a maximum of 3 they get 4, 5 and so on.
                // If MaximumOrder yields -1, numbering starts at 0, and the next fill renumbers
                // the list to 1..n.
                int order = mPresenter.FilesManager.Editors.MaximumOrder()+1;

                foreach (Data.Facade.FilesManagement.IFileEditor fe in mPresenter.FilesManager.Editors.RevertedList)
                {
                    Data.Facade.FilesManagement.FileExternalEditor efe = fe as Data.Facade.FilesManagement.FileExternalEditor;
                    if(efe != null)
                    {
                        // Editors that kept a real order keep it, and only the unnumbered ones are
                        // appended.
                        if (efe.Order == -1)
                        {
                            efe.Order = order++;
                        }
                    }
                }

                mPresenter.FilesManager.Save();

                BroadcastEditorsCollectionChanged();
            }
        }

        private void OnSelectedIndexChanged(object sender, EventArgs e)
        {
            UpdateButtons();
        }

        private void UpdateButtons()
        {
            // With no selection, every button that acts on a row is disabled. Add and Restore
            // defaults stay available.
            if(mEditorsListView.SelectedItems.Count <= 0)
            {
                mEditorsEditBtn.Enabled = false;
                mEditorsRemoveBtn.Enabled = false;
                mEditorsStart.Enabled = false;
                mMoveUpBtn.Enabled = false;
                mMoveDownBtn.Enabled = false;
            }
            else
            {
                // When the tag is not a FileExternalEditor, the buttons keep their previous state.
                Data.Facade.FilesManagement.FileExternalEditor sel = mEditorsListView.SelectedItems[0].Tag as Data.Facade.FilesManagement.FileExternalEditor;
            
                if(sel != null)
                {
                    mEditorsEditBtn.Enabled = sel.IsEditable;
                    mEditorsRemoveBtn.Enabled = (sel.IsRemovable);
                    mEditorsStart.Enabled = true;
                    // These checks assume the orders run 1..n, matching the row count, as
                    // PopulateEditorsList keeps them. Only the first selected row is considered.
                    mMoveUpBtn.Enabled = (sel.Order > 1);
                    mMoveDownBtn.Enabled = (sel.Order < mEditorsListView.Items.Count);
                }
            }
        }

        /// <summary>
        /// Loads and caches the globalized text.
        /// </summary>
        public void ChangeLanguage(Melrovex.Globalization.IResourceManager rm)
        {
            // The resource manager argument is not used. Texts come from the static
            // LanguageResources.
            UpdateStrings();
        }

        /// <summary>
        /// Loads and caches the localized text.
        /// </summary>
        private void UpdateStrings()
        {
            mNameELVCH.Text = Melrovex.Globalization.LanguageResources.GetString("Name");
            mPathELVCH.Text = Melrovex.Globalization.LanguageResources.GetString("Path");
            mArgsELVCH.Text = Melrovex.Globalization.LanguageResources.GetString("Arguments");
            mLockStudioELVCH.Text = Melrovex.Globalization.LanguageResources.GetString("LockStudio");
            mEditorsAddBtn.Text = Melrovex.Globalization.LanguageResources.GetString("Add");
            mEditorsRemoveBtn.Text = Melrovex.Globalization.LanguageResources.GetString("Delete");
            // The trailing "..." marks buttons that open a dialog or confirmation first.
            mResetBtn.Text = string.Format("{0}...", Melrovex.Globalization.LanguageResources.GetString("RestoreDefaults"));
            mEditorsEditBtn.Text = string.Format("{0}...", Melrovex.Globalization.LanguageResources.GetString("Edit"));
            mEditorsStart.Text = Melrovex.Globalization.LanguageResources.GetString("Launch");

            mInfoLabel.Text = Melrovex.Globalization.LanguageResources.GetString("HereYouCanEnterAndMaintainExternalEditors");
            mMoveUpBtn.Text = Melrovex.Globalization.LanguageResources.GetString("Move&Up");
            mMoveDownBtn.Text = Melrovex.Globalization.LanguageResources.GetString("Move&Down");
        }

        private void OnMoveUpBtnClick(object sender, EventArgs e)
        {
            if (mEditorsListView.SelectedItems.Count <= 0)
            {
                NoItemSelectedMsg();
                return;
            }

            Studio.Data.Facade.FilesManagement.FileExternalEditor sel = mEditorsListView.SelectedItems[0].Tag as Studio.Data.Facade.FilesManagement.FileExternalEditor;

            // A row without a FileExternalEditor tag cannot be moved.
            if (sel == null)
            {
                return;
            }

            Data.Facade.FilesManagement.FileExternalEditor closest = null;
            // Finds the editor with the largest Order below the selected one. That is its
            // neighbour above even when the orders have gaps.
            foreach (Studio.Data.Facade.FilesManagement.IFileEditor fileEditor in mPresenter.FilesManager.Editors)
            {
                Studio.Data.Facade.FilesManagement.FileExternalEditor filesEditor = fileEditor as Studio.Data.Facade.FilesManagement.FileExternalEditor;

                if (filesEditor != null && filesEditor.Order < sel.Order)
                {
                    if(closest != null)
                    {
                        if (filesEditor.Order > closest.Order)
                        {
                            closest = filesEditor;
                        }
                    }
                    else
                    {
                        closest = filesEditor;
                    }
                }
            }

            if(sel == null || closest == null)
            {
                return;
            }

            // Swapping the two order values moves the selection one place. For example, sel 3 and
            // closest 2 become sel 2 and closest 3.
            int order = closest.Order;
            closest.Order = sel.Order;
            sel.Order = order;

            mPresenter.FilesManager.Save();

            BroadcastEditorsCollectionChanged();

            // The row is found again by its new order, because the list view may have been
            // refilled since the save.
            SelectItemByOrder(sel.Order);
        }

        private void OnMoveDownBtnClick(object sender, EventArgs e)
        {
            if (mEditorsListView.SelectedItems.Count <= 0)
            {
                NoItemSelectedMsg();
                return;
            }

            Studio.Data.Facade.FilesManagement.FileExternalEditor sel = mEditorsListView.SelectedItems[0].Tag as Studio.Data.Facade.FilesManagement.FileExternalEditor;

            if (sel == null)
            {
                return;
            }

            Data.Facade.FilesManagement.FileExternalEditor closest = null;
            // Finds the editor with the smallest Order above the selected one. That is its
            // neighbour below.
            foreach (Studio.Data.Facade.FilesManagement.IFileEditor fileEditor in mPresenter.FilesManager.Editors)
            {
                Studio.Data.Facade.FilesManagement.FileExternalEditor filesEditor = fileEditor as Studio.Data.Facade.FilesManagement.FileExternalEditor;

                if (filesEditor != null && filesEditor.Order > sel.Order)
                {
                    if (closest != null)
                    {
                        if (filesEditor.Order < closest.Order)
                        {
                            closest = filesEditor;
                        }
                    }
                    else
                    {
                        closest = filesEditor;
                    }
                }
            }

            // When closest is null the selection is already last, so nothing is saved or
            // broadcast.
            if (sel == null || closest == null)
            {
                return;
            }

            int order = closest.Order;
            closest.Order = sel.Order;
            sel.Order = order;

            mPresenter.FilesManager.Save();

            BroadcastEditorsCollectionChanged();

            SelectItemByOrder(sel.Order);
        }

        private void SelectItemByOrder(int order)
        {
            foreach (System.Windows.Forms.ListViewItem listviewItem in mEditorsListView.Items)
            {
                Studio.Data.Facade.FilesManagement.FileExternalEditor filesEditor =
                    listviewItem.Tag as Studio.Data.Facade.FilesManagement.FileExternalEditor;

                // Only the first row with a matching order is selected. If none matches, nothing
                // is selected.
                if(filesEditor != null && filesEditor.Order == order)
                {
                    listviewItem.Selected = true;
                    return;
                }
            }
        }
    }
}
