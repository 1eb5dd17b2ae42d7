/*
 * Shows the external panel modules in a grid and lets the user add, edit, remove, save, reload,
 * install and uninstall them. A ModulesPagePresenter created in the constructor holds the module
 * list. UpdateView rebuilds every grid row from that list and stores each ModuleInfo in its row's
 * Tag, so handlers can map a row back to its entry. Cell edits are written into the tagged
 * ModuleInfo, validated, and checked against other entries with the same location. Deletions go to
 * the presenter before the row is removed and disposed, and control texts are localized when the
 * page loads.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Text;

using Melrovex.Globalization;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.View.Library.Panel;
using Studio.View.Library;
using Studio.Settings;
using Studio.View.Panel.Options.Properties;


namespace Studio.View.Panel.Options.Pages
{
    internal class ModulesPage : AbstractOptionsPage, IModulesPageView, Studio.View.Library.IView
    {
        #region static data members
        /// <summary>
        /// Category path returned by GetOptionsCategory, with two elements in order: parent
        /// category, then this page.
        /// </summary>
        private static readonly string[] OPTIONS_CATEGOTY = new string[] { "Advanced", "Modules" };
        #endregion static data members

        #region data members

        /// <summary>
        /// Created once in the constructor, after the controls exist; every grid and button handler
        /// passes its work to it.
        /// </summary>
        private ModulesPagePresenter mPresenter;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label lblLine;
        private System.Windows.Forms.TableLayoutPanel mHeaderTableLayoutPanel;
        private System.Windows.Forms.Label mInfoLabel;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.FlowLayoutPanel mEditorsFlowLayoutPanel;
        private System.Windows.Forms.Button mAddButton;
        private System.Windows.Forms.Button mDeleteButton;
        private System.Windows.Forms.Button mResetButton;
        private System.Windows.Forms.Button mSaveButton;
        private System.Windows.Forms.Button mReloadButton;
        private System.Windows.Forms.DataGridView mDataGridView;
        private DataGridViewTextBoxColumn mPathColumn;
        private DataGridViewCheckBoxColumn mLoadColumn;
        private DataGridViewCheckBoxColumn mInstalledColumn;
        private DataGridViewCheckBoxColumn mStatusColumn;
        private System.Windows.Forms.Button mLoadButton;
        private System.Windows.Forms.Button mUnloadButton;
        /// <summary>
        /// Filler column that the designer sets to Fill sizing with an empty header.
        /// AddModuleToList supplies only four values, so this cell stays empty.
        /// </summary>
        private DataGridViewTextBoxColumn Void;
        #endregion data members

        /// <summary>
        /// InitializeComponent runs first so that the controls already exist when the presenter
        /// receives this view.
        /// </summary>
        public ModulesPage(IOptionsPagesManager manager)
            : base(manager)
        {
            // This call is required by the designer.
            InitializeComponent();
            mPresenter = new ModulesPagePresenter(this);
        }

        /// <summary>
        /// Chains to the main constructor with a null manager.
        /// </summary>
        protected ModulesPage()
            : this(null)
        {
            // Do nothing
        }

        protected override void OnLoad(EventArgs e)
        {
            // The presenter loads before localization and before base.OnLoad raises the Load
            // event, so Load subscribers see a page that has its data and texts.
            mPresenter.Load();
            // Localization is skipped in the designer, where the resource lookup is not run.
            if (!this.DesignMode)
            {
                ChangeLanguage(LanguageResources.Manager);
            }

            base.OnLoad(e);
        }

        #region Methods
        #region AbstractOptionsPage Members

        public override string[] GetOptionsCategory()
        {
            return ModulesPage.OPTIONS_CATEGOTY;
        }

        #endregion
        #endregion Methods

        #region IPageView Members

        /// <summary>
        /// Every text comes from LanguageResources.GetString, including the column headers and the
        /// load column's tooltip. The restore button gets a trailing "..." because it opens a
        /// confirmation before acting.
        /// </summary>
        public void ChangeLanguage(IResourceManager rm)
        {
            mInfoLabel.Text = LanguageResources.GetString("PleaseSpecifyExternalModules");
            mResetButton.Text = string.Format("{0}...", LanguageResources.GetString("RestoreDefaults"));
            mReloadButton.Text = LanguageResources.GetString("&ReloadModulesPanel");
            mSaveButton.Text = LanguageResources.GetString("&Save");
            mAddButton.Text = LanguageResources.GetString("&Add");
            mLoadButton.Text = LanguageResources.GetString("ID_Install");
            mUnloadButton.Text = LanguageResources.GetString("ID_Uninstall");
            mDeleteButton.Text = LanguageResources.GetString("&Remove");

            mPathColumn.HeaderText = LanguageResources.GetString("Path");
            mLoadColumn.HeaderText = LanguageResources.GetString("LoadAtStartup");
            mLoadColumn.ToolTipText = LanguageResources.GetString("LoadModuleAtApplicationStartUp");
            mInstalledColumn.HeaderText = LanguageResources.GetString("IDInstalled");
            mStatusColumn.HeaderText = LanguageResources.GetString("Loaded");
        }
        #endregion

        #region IPage Action Handlers

        private void OnRestoreDefaults(object sender, EventArgs e)
        {
            // Button2 (No) is the default, so only an explicit Yes reaches the presenter's
            // RestoreDefaults.
            if (StudioMessageBox.Show(LanguageResources.GetString("RestoreDefaultSettingsForThisPage"), LanguageResources.GetString("RestoreDefaults"),
                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) != DialogResult.Yes)
            {
                return;
            }
            mPresenter.RestoreDefaults();
        }
        #endregion

        #region IModulesPageView Members

        /// <summary>
        /// Builds one detached row for a ModuleInfo. The Installed cell comes from the loaded
        /// module instance, or false when no instance is returned.
        /// </summary>
        private void AddModuleToList(ModuleInfo info)
        {
            bool installed = false;

            IPanelViewModule module = PanelsManager.Instance.GetModuleLoadedInstance(info);
            if (module != null)
            {
                installed = module.Installed;
            }

            DataGridViewRow row = new DataGridViewRow(); // don't use mDataGridView.Rows.Add because when we'll cancel current edit session, row won't be removed.
            row.CreateCells(mDataGridView);
            // The values follow the column order: path, load at startup, installed, loaded.
            row.SetValues(new object[] { info.AssemblyFile, info.LoadAtStartup, installed, info.Loaded });
            row.Tag = info;
            // The row still gets its error text when validation fails. A path that fails
            // validation is flagged in the path cell, not rejected.
            bool validationResult = info.Validate();
            // Hide StartUp.dll file in the list of panels
            if(info.AssemblyFile.Equals("Studio.View.Panel.Startup.dll",StringComparison.InvariantCultureIgnoreCase))
            {
                // The startup module keeps its row and its list entry; only the row's visibility
                // changes, so loops over Rows still visit it.
                row.Visible=false;
            }
            mDataGridView.Rows.Add(row);
            row.Cells[0].ErrorText = validationResult ? string.Empty : LanguageResources.GetString("PleaseSpecifyCorrectModuleName");
        }

        /// <summary>
        /// Calls from another thread are marshalled onto the grid's UI thread by invoking this same
        /// method, then return.
        /// </summary>
        public void UpdateView()
        {
            if (mDataGridView.InvokeRequired)
            {
                mDataGridView.Invoke(new MethodInvoker(UpdateView));
                return;
            }
            // The grid is fully rebuilt, so rows added but not yet saved are replaced by whatever
            // the presenter's list holds now.
            ModuleInfo[] info = mPresenter.GetModulesList();

            mDataGridView.Rows.Clear();

            foreach (ModuleInfo info1 in info)
            {
                AddModuleToList(info1);
            }
            // [DPM#651]: Keeps sorting of added external modules
            if(mDataGridView.SortedColumn!=null)
            {
                // Rebuilt rows are appended in list order, so an active sort on any column is
                // re-applied in its current direction.
                mDataGridView.Sort(mDataGridView.SortedColumn,
                    mDataGridView.SortOrder==SortOrder.Ascending?ListSortDirection.Ascending:ListSortDirection.Descending);
            }

        }
        #endregion

        #region Private Methods
        #region DataGridView handlers

        /// <summary>
        /// Rows whose path cell is empty are dropped from both the presenter and the grid before a
        /// new blank entry is added.
        /// </summary>
        private void OnAddEntry(object sender, EventArgs e)
        {
            foreach (DataGridViewRow row in mDataGridView.Rows)
            {
                if (string.IsNullOrEmpty((string)row.Cells[0].Value))
                {
                    mPresenter.DeleteModule(row.Tag as ModuleInfo);
                    mDataGridView.Rows.Remove(row);
                    row.Dispose();
                }
            }
            try
            {
                ModuleInfo extInfo = new ModuleInfo();
                mPresenter.AddModule(extInfo);
                // Rows.Add() creates an empty row. Tagging it with the new ModuleInfo lets
                // OnEditEnd write the typed path into that entry.
                int rowIndex = mDataGridView.Rows.Add();
                DataGridViewRow row = mDataGridView.Rows[rowIndex];
                row.Selected = true;
                row.Tag = extInfo;
                // The selection is cleared and the path cell is made current, so BeginEdit(true)
                // opens it for typing with its text selected.
                mDataGridView.ClearSelection();
                mDataGridView.CurrentCell = row.Cells[0];
                mDataGridView.BeginEdit(true);
            }
            catch
            {
            }
        }

        private void OnDeleteEntry(object sender, EventArgs e)
        {
            // The selected rows are copied first, because removing rows inside the loop changes
            // SelectedRows.
            DataGridViewRow[] selectedRows = new DataGridViewRow[mDataGridView.SelectedRows.Count];
            mDataGridView.SelectedRows.CopyTo(selectedRows, 0);
            if (mDataGridView.SelectedRows.Count <= 0)
            {
                return;
            }
            // One confirmation covers the whole selection; declining leaves every row and entry
            // unchanged.
            if (!this.UserConfirmed(selectedRows))
            {
                return;
            }
            try
            {
                foreach (DataGridViewRow selRow in selectedRows)
                {
                    if (selRow != null)
                    {
                        mPresenter.DeleteModule(selRow.Tag as ModuleInfo);
                        mDataGridView.Rows.Remove(selRow);
                        selRow.Dispose();
                    }
                }
            }
            catch (Exception ex)
            {
                // An exception stops the loop, so rows after the failing one stay in the grid; the
                // exception is logged.
                EventLogger.Instance.WriteException(ex);
            }
        }

        /// <summary>
        /// Writes the edited cell back into the row's ModuleInfo: column 0 is the path and column 1
        /// is load-at-startup. The other columns are read-only, so edits to them change nothing
        /// here.
        /// </summary>
        private void OnEditEnd(object sender, DataGridViewCellEventArgs e)
        {
            DataGridViewRow row = mDataGridView.Rows[e.RowIndex];
            ModuleInfo info = row.Tag as ModuleInfo;
            object value = row.Cells[e.ColumnIndex].Value;
            switch (e.ColumnIndex)
            {
                case 0:
                    if (value != null)
                    {
                        info.AssemblyFile = (string)value;
                    }
                    break;
                case 1:
                    if (value != null)
                    {
                        info.LoadAtStartup = (bool)value;
                    }
                    break;
            }
            // A valid path is then checked against the other entries. Example: entries A and B
            // share a Location and A is set to load at startup; checking B's box flags B and
            // clears it again.
            bool validationResult = info.Validate();
            row.Cells[0].ErrorText = validationResult ? string.Empty : LanguageResources.GetString("PleaseSpecifyCorrectModuleName");
            if (validationResult)
            {
                foreach (ModuleInfo extInfo in mPresenter.GetModulesList())
                {
                    if (!extInfo.Equals(info) && extInfo.Location.Equals(info.Location) && extInfo.LoadAtStartup)
                    {
                        validationResult = false;
                        break;
                    }
                }
                row.Cells[0].ErrorText = validationResult ? string.Empty : LanguageResources.GetString("ModuleCanNotBeLoadMoreThan");
            }
            // An invalid or duplicate entry never keeps load-at-startup, both in the ModuleInfo
            // and in the checkbox cell.
            if (!validationResult)
            {
                info.LoadAtStartup = false;
                row.Cells[1].Value = false;
            }
        }

        private void OnSave(object sender, EventArgs e)
        {
            // Blank rows are collected first and removed in a second pass, because removing them
            // during the foreach over Rows would break the enumeration.
            List<DataGridViewRow> rowsToDelete = new List<DataGridViewRow>();
            foreach (DataGridViewRow row in mDataGridView.Rows)
            {
                if (string.IsNullOrEmpty((string)row.Cells[0].Value))
                {
                    rowsToDelete.Add(row);
                }
            }
            foreach (DataGridViewRow row in rowsToDelete)
            {
                mPresenter.DeleteModule(row.Tag as ModuleInfo);
                mDataGridView.Rows.Remove(row);
                row.Dispose();
            }
            // Saving runs after the purge, so entries with an empty path are not saved.
            mPresenter.Save();
        }

        /// <summary>
        /// Handler for the reload button, separate from the OnLoad override that takes only
        /// EventArgs. It asks the presenter to load again.
        /// </summary>
        private void OnLoad(object sender, EventArgs e)
        {
            mPresenter.Load();
        }

        private void OnCancelRowEdit(object sender, QuestionEventArgs e)
        {
        }

        private void OnSelectionChanged(object sender, EventArgs e)
        {
            // The delete, install and uninstall buttons all act on the selection. The designer
            // starts them disabled, and they are enabled only while at least one row is selected.
            bool rowsSelected = mDataGridView.SelectedRows.Count > 0;
            this.mDeleteButton.Enabled = rowsSelected;
            this.mLoadButton.Enabled = rowsSelected;
            this.mUnloadButton.Enabled = rowsSelected;
        }

        /// <summary>
        /// Handles rows deleted from the keyboard. Declining the confirmation cancels the deletion
        /// and keeps the row.
        /// </summary>
        private void OnDeleting(object sender, DataGridViewRowCancelEventArgs e)
        {
            bool result = UserConfirmed(new DataGridViewRow[] { e.Row });
            e.Cancel = !result;
        }

        private void OnRowDeleted(object sender, DataGridViewRowEventArgs e)
        {
            // Guards against a missing row before reading its Tag.
            if (e == null || e.Row == null)
            {
                return;
            }
            ModuleInfo info = e.Row.Tag as ModuleInfo;
            if (info != null)
            {
                mPresenter.DeleteModule(info);
            }
            // The grid has already removed the row; its entry is removed from the presenter and
            // then the row is disposed.
            e.Row.Dispose();
        }

        /// <summary>
        /// Builds the prompt from the rows' ModuleInfo paths and skips rows without one. Returns
        /// true only when the user answers Yes; No is the default button.
        /// </summary>
        private bool UserConfirmed(DataGridViewRow[] rows)
        {
            StringBuilder str = new StringBuilder();
            if (rows != null)
            {
                foreach (DataGridViewRow row in rows)
                {
                    ModuleInfo info = row.Tag as ModuleInfo;
                    if (info != null)
                    {
                        // Each path goes on its own line after a dash. Example: rows a.dll and
                        // b.dll give "<newline>-a.dll<newline>-b.dll".
                        str.AppendFormat("{0}-{1}", Environment.NewLine, info.AssemblyFile);
                    }
                }
            }

            return
                StudioMessageBox.Show(
                    this,
                    string.Format("{0}{1}", LanguageResources.GetString("AreYouSureYouWantToDelete"), str.ToString()),
                    LanguageResources.GetString("Warning"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning,
                    MessageBoxDefaultButton.Button2) == DialogResult.Yes;
        }

        /// <summary>
        /// Installs each selected entry that passes validation. On success, the Installed cell is
        /// refreshed from the module instance (false when there is none) and the Loaded cell from
        /// the entry.
        /// </summary>
        private void OnLoadModule(object sender, EventArgs e)
        {
            DataGridViewRow[] selectedRows = new DataGridViewRow[mDataGridView.SelectedRows.Count];
            mDataGridView.SelectedRows.CopyTo(selectedRows, 0);
            if (mDataGridView.SelectedRows.Count <= 0)
            {
                return;
            }
            StringBuilder errInfo = new StringBuilder();

            foreach (DataGridViewRow selectedRow in selectedRows)
            {
                if (selectedRow != null)
                {
                    ModuleInfo info = selectedRow.Tag as ModuleInfo;
                    if ((info != null) && (info.Validate()))
                    {
                        if (mPresenter.InstallPanelModule(info))
                        {
                            // Success
                            IPanelViewModule module = PanelsManager.Instance.GetModuleInstance(info);

                            if (module != null)
                            {
                                selectedRow.Cells[2].Value = module.Installed;
                            }
                            else
                            {
                                selectedRow.Cells[2].Value = false;
                            }
                            selectedRow.Cells[3].Value = info.Loaded;
                        }
                        else
                        {
                            errInfo.AppendFormat("{0}{1}", Environment.NewLine, info.AssemblyFile);
                        }
                    }
                    else
                    {
                        // This message is shown once for each selected row that is invalid or has
                        // no ModuleInfo, inside the loop.
                        StudioMessageBox.Show(LanguageResources.GetString("InvalidEntryCannotLoadModule"),
                                              LanguageResources.GetString("Error"), MessageBoxButtons.OK,
                                              MessageBoxIcon.Error);
                    }
                }
            }
            // Failed installs are gathered and shown in one error box, with a localized heading
            // inserted in front of the list.
            if (errInfo.Length > 0)
            {
                errInfo.Insert(0, string.Format("{0}:", LanguageResources.GetString("MiCOMS1StudioCannotLoadModules")));
                StudioMessageBox.Show(errInfo.ToString(), LanguageResources.GetString("Error"), MessageBoxButtons.OK,
                                      MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Uninstalls only entries that are currently loaded. A selected entry that is not loaded
        /// gets the same invalid-entry message used by install.
        /// </summary>
        private void OnUnloadModule(object sender, EventArgs e)
        {
            DataGridViewRow[] selectedRows = new DataGridViewRow[mDataGridView.SelectedRows.Count];
            mDataGridView.SelectedRows.CopyTo(selectedRows, 0);
            if (mDataGridView.SelectedRows.Count <= 0)
            {
                return;
            }
            StringBuilder errInfo = new StringBuilder();

            foreach (DataGridViewRow selectedRow in selectedRows)
            {
                if (selectedRow != null)
                {
                    ModuleInfo info = selectedRow.Tag as ModuleInfo;
                    if ((info != null) && (info.Loaded))
                    {
                        if (mPresenter.UninstallPanelModule(info))
                        {
                            // Success
                            IPanelViewModule module = PanelsManager.Instance.GetModuleInstance(info);

                            if (module != null)
                            {
                                selectedRow.Cells[2].Value = module.Installed;
                            }
                            else
                            {
                                selectedRow.Cells[2].Value = false;
                            }
                            selectedRow.Cells[3].Value = info.Loaded;
                        }
                        else
                        {
                            errInfo.AppendFormat("{0}{1}", Environment.NewLine, info.AssemblyFile);
                        }
                    }
                    else
                    {
                        StudioMessageBox.Show(LanguageResources.GetString("InvalidEntryCannotLoadModule"),
                                              LanguageResources.GetString("Error"), MessageBoxButtons.OK,
                                              MessageBoxIcon.Error);
                    }
                }
            }
            if (errInfo.Length > 0)
            {
                // Failed uninstalls are reported together, after a localized heading.
                errInfo.Insert(0, string.Format("{0}:", LanguageResources.GetString("CannotUninstallModules")));
                StudioMessageBox.Show(errInfo.ToString(), LanguageResources.GetString("Error"), MessageBoxButtons.OK,
                                      MessageBoxIcon.Error);
            }
        }

        #endregion
        #endregion

        /// <summary>
        /// The designer's components container is disposed only on an explicit dispose, before the
        /// base class releases the control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblLine = new System.Windows.Forms.Label();
            this.mHeaderTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mInfoLabel = new System.Windows.Forms.Label();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.mEditorsFlowLayoutPanel = new System.Windows.Forms.FlowLayoutPanel();
            this.mAddButton = new System.Windows.Forms.Button();
            this.mDeleteButton = new System.Windows.Forms.Button();
            this.mResetButton = new System.Windows.Forms.Button();
            this.mReloadButton = new System.Windows.Forms.Button();
            this.mSaveButton = new System.Windows.Forms.Button();
            this.mLoadButton = new System.Windows.Forms.Button();
            this.mUnloadButton = new System.Windows.Forms.Button();
            this.mDataGridView = new System.Windows.Forms.DataGridView();
            this.mPathColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mLoadColumn = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.mInstalledColumn = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.mStatusColumn = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.Void = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mHeaderTableLayoutPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.mEditorsFlowLayoutPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mDataGridView)).BeginInit();
            this.SuspendLayout();
            // 
            // lblLine
            // 
            this.lblLine.BackColor = System.Drawing.SystemColors.Control;
            this.mHeaderTableLayoutPanel.SetColumnSpan(this.lblLine, 2);
            this.lblLine.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.lblLine.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.lblLine.Location = new System.Drawing.Point(3, 69);
            this.lblLine.Name = "lblLine";
            this.lblLine.Size = new System.Drawing.Size(659, 1);
            this.lblLine.TabIndex = 1;
            // 
            // mHeaderTableLayoutPanel
            // 
            this.mHeaderTableLayoutPanel.ColumnCount = 2;
            this.mHeaderTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 46F));
            this.mHeaderTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mHeaderTableLayoutPanel.Controls.Add(this.mInfoLabel, 0, 0);
            this.mHeaderTableLayoutPanel.Controls.Add(this.lblLine, 0, 1);
            this.mHeaderTableLayoutPanel.Controls.Add(this.pictureBox1, 0, 0);
            this.mHeaderTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.mHeaderTableLayoutPanel.Location = new System.Drawing.Point(0, 0);
            this.mHeaderTableLayoutPanel.Name = "mHeaderTableLayoutPanel";
            this.mHeaderTableLayoutPanel.RowCount = 2;
            this.mHeaderTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mHeaderTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mHeaderTableLayoutPanel.Size = new System.Drawing.Size(665, 48);
            this.mHeaderTableLayoutPanel.TabIndex = 0;
            // 
            // mInfoLabel
            // 
            this.mInfoLabel.BackColor = System.Drawing.Color.Transparent;
            this.mInfoLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mInfoLabel.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mInfoLabel.ForeColor = System.Drawing.Color.Gray;
            this.mInfoLabel.Location = new System.Drawing.Point(49, 0);
            this.mInfoLabel.Name = "mInfoLabel";
            this.mInfoLabel.Size = new System.Drawing.Size(613, 50);
            this.mInfoLabel.TabIndex = 0;
            this.mInfoLabel.Text = "Please specify external modules to load with application.";
            this.mInfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.pictureBox1.Image = global::Studio.View.Panel.Options.Properties.Resources.IconInfo32;
            this.pictureBox1.Location = new System.Drawing.Point(7, 9);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(32, 32);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pictureBox1.TabIndex = 10;
            this.pictureBox1.TabStop = false;
            // 
            // mEditorsFlowLayoutPanel
            // 
            this.mEditorsFlowLayoutPanel.AutoSize = true;
            this.mEditorsFlowLayoutPanel.BackColor = System.Drawing.SystemColors.Control;
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mAddButton);
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mDeleteButton);
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mResetButton);
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mReloadButton);
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mSaveButton);
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mLoadButton);
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mUnloadButton);
            this.mEditorsFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.mEditorsFlowLayoutPanel.Location = new System.Drawing.Point(0, 227);
            this.mEditorsFlowLayoutPanel.Name = "mEditorsFlowLayoutPanel";
            this.mEditorsFlowLayoutPanel.Size = new System.Drawing.Size(665, 33);
            this.mEditorsFlowLayoutPanel.TabIndex = 1;
            this.mEditorsFlowLayoutPanel.WrapContents = false;
            // 
            // mAddButton
            // 
            this.mAddButton.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mAddButton.AutoSize = true;
            this.mAddButton.Location = new System.Drawing.Point(3, 3);
            this.mAddButton.Margin = new System.Windows.Forms.Padding(3, 3, 0, 3);
            this.mAddButton.Name = "mAddButton";
            this.mAddButton.Size = new System.Drawing.Size(75, 27);
            this.mAddButton.TabIndex = 0;
            this.mAddButton.Text = "&Add";
            this.mAddButton.UseVisualStyleBackColor = true;
            this.mAddButton.Click += new System.EventHandler(this.OnAddEntry);
            // 
            // mDeleteButton
            // 
            this.mDeleteButton.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mDeleteButton.AutoSize = true;
            this.mDeleteButton.Enabled = false;
            this.mDeleteButton.Location = new System.Drawing.Point(81, 3);
            this.mDeleteButton.Margin = new System.Windows.Forms.Padding(3, 3, 0, 3);
            this.mDeleteButton.Name = "mDeleteButton";
            this.mDeleteButton.Size = new System.Drawing.Size(75, 27);
            this.mDeleteButton.TabIndex = 1;
            this.mDeleteButton.Text = "&Delete";
            this.mDeleteButton.UseVisualStyleBackColor = true;
            this.mDeleteButton.Click += new System.EventHandler(this.OnDeleteEntry);
            // 
            // mResetButton
            // 
            this.mResetButton.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mResetButton.AutoSize = true;
            this.mResetButton.Location = new System.Drawing.Point(159, 3);
            this.mResetButton.Margin = new System.Windows.Forms.Padding(3, 3, 0, 3);
            this.mResetButton.Name = "mResetButton";
            this.mResetButton.Size = new System.Drawing.Size(122, 27);
            this.mResetButton.TabIndex = 2;
            this.mResetButton.Text = "R&estore defaults";
            this.mResetButton.UseVisualStyleBackColor = true;
            this.mResetButton.Click += new System.EventHandler(this.OnRestoreDefaults);
            // 
            // mReloadButton
            // 
            this.mReloadButton.AutoSize = true;
            this.mReloadButton.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mReloadButton.Location = new System.Drawing.Point(296, 3);
            this.mReloadButton.Margin = new System.Windows.Forms.Padding(15, 3, 0, 3);
            this.mReloadButton.Name = "mReloadButton";
            this.mReloadButton.Size = new System.Drawing.Size(83, 27);
            this.mReloadButton.TabIndex = 4;
            this.mReloadButton.Text = "&Reload List";
            this.mReloadButton.UseVisualStyleBackColor = true;
            this.mReloadButton.Click += new System.EventHandler(this.OnLoad);
            // 
            // mSaveButton
            // 
            this.mSaveButton.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mSaveButton.AutoSize = true;
            this.mSaveButton.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mSaveButton.Location = new System.Drawing.Point(382, 3);
            this.mSaveButton.Margin = new System.Windows.Forms.Padding(3, 3, 0, 3);
            this.mSaveButton.Name = "mSaveButton";
            this.mSaveButton.Size = new System.Drawing.Size(75, 27);
            this.mSaveButton.TabIndex = 3;
            this.mSaveButton.Text = "&Save List";
            this.mSaveButton.UseVisualStyleBackColor = true;
            this.mSaveButton.Click += new System.EventHandler(this.OnSave);
            // 
            // mLoadButton
            // 
            this.mLoadButton.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mLoadButton.AutoSize = true;
            this.mLoadButton.Enabled = false;
            this.mEditorsFlowLayoutPanel.SetFlowBreak(this.mLoadButton, true);
            this.mLoadButton.Location = new System.Drawing.Point(472, 3);
            this.mLoadButton.Margin = new System.Windows.Forms.Padding(15, 3, 0, 3);
            this.mLoadButton.Name = "mLoadButton";
            this.mLoadButton.Size = new System.Drawing.Size(85, 27);
            this.mLoadButton.TabIndex = 5;
            this.mLoadButton.Text = "&Install";
            this.mLoadButton.UseVisualStyleBackColor = true;
            this.mLoadButton.Click += new System.EventHandler(this.OnLoadModule);
            // 
            // mUnloadButton
            // 
            this.mUnloadButton.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mUnloadButton.AutoSize = true;
            this.mUnloadButton.Enabled = false;
            this.mEditorsFlowLayoutPanel.SetFlowBreak(this.mUnloadButton, true);
            this.mUnloadButton.Location = new System.Drawing.Point(560, 3);
            this.mUnloadButton.Name = "mUnloadButton";
            this.mUnloadButton.Size = new System.Drawing.Size(98, 27);
            this.mUnloadButton.TabIndex = 6;
            this.mUnloadButton.Text = "&Uninstall";
            this.mUnloadButton.UseVisualStyleBackColor = true;
            this.mUnloadButton.Click += new System.EventHandler(this.OnUnloadModule);
            // 
            // mDataGridView
            // 
            this.mDataGridView.AllowUserToAddRows = false;
            this.mDataGridView.AllowUserToResizeColumns = false;
            this.mDataGridView.AllowUserToResizeRows = false;
            this.mDataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.ColumnHeader;
            this.mDataGridView.BackgroundColor = System.Drawing.SystemColors.Window;
            this.mDataGridView.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.mDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.mDataGridView.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.mPathColumn,
            this.mLoadColumn,
            this.mInstalledColumn,
            this.mStatusColumn,
            this.Void});
            this.mDataGridView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mDataGridView.GridColor = System.Drawing.SystemColors.Control;
            this.mDataGridView.Location = new System.Drawing.Point(0, 48);
            this.mDataGridView.Name = "mDataGridView";
            this.mDataGridView.RowHeadersWidth = 24;
            this.mDataGridView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            this.mDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.mDataGridView.Size = new System.Drawing.Size(665, 179);
            this.mDataGridView.TabIndex = 2;
            this.mDataGridView.UserDeletingRow += new System.Windows.Forms.DataGridViewRowCancelEventHandler(this.OnDeleting);
            this.mDataGridView.CancelRowEdit += new System.Windows.Forms.QuestionEventHandler(this.OnCancelRowEdit);
            this.mDataGridView.UserDeletedRow += new System.Windows.Forms.DataGridViewRowEventHandler(this.OnRowDeleted);
            this.mDataGridView.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.OnEditEnd);
            this.mDataGridView.SelectionChanged += new System.EventHandler(this.OnSelectionChanged);
            // 
            // mPathColumn
            // 
            this.mPathColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells;
            this.mPathColumn.HeaderText = "Path";
            this.mPathColumn.Name = "mPathColumn";
            this.mPathColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.mPathColumn.Width = 54;
            // 
            // mLoadColumn
            // 
            this.mLoadColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.mLoadColumn.HeaderText = "Load at startup";
            this.mLoadColumn.Name = "mLoadColumn";
            this.mLoadColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.mLoadColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.mLoadColumn.ToolTipText = "Load module at application start-up.";
            this.mLoadColumn.Width = 97;
            // 
            // mInstalledColumn
            // 
            this.mInstalledColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.mInstalledColumn.HeaderText = "Installed";
            this.mInstalledColumn.Name = "mInstalledColumn";
            this.mInstalledColumn.ReadOnly = true;
            this.mInstalledColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.mInstalledColumn.Width = 73;
            // 
            // mStatusColumn
            // 
            this.mStatusColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.mStatusColumn.FalseValue = "";
            this.mStatusColumn.HeaderText = "Loaded";
            this.mStatusColumn.Name = "mStatusColumn";
            this.mStatusColumn.ReadOnly = true;
            this.mStatusColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.mStatusColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.mStatusColumn.TrueValue = "";
            this.mStatusColumn.Width = 67;
            // 
            // Void
            // 
            this.Void.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.Void.HeaderText = "";
            this.Void.Name = "Void";
            // 
            // ModulesPage
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.AutoScrollMinSize = new System.Drawing.Size(665, 210);
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.mDataGridView);
            this.Controls.Add(this.mEditorsFlowLayoutPanel);
            this.Controls.Add(this.mHeaderTableLayoutPanel);
            this.Name = "ModulesPage";
            this.Size = new System.Drawing.Size(665, 260);
            this.mHeaderTableLayoutPanel.ResumeLayout(false);
            this.mHeaderTableLayoutPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.mEditorsFlowLayoutPanel.ResumeLayout(false);
            this.mEditorsFlowLayoutPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mDataGridView)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

    }
}
