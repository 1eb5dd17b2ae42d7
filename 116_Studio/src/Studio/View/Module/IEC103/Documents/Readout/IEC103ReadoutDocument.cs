/*
 * Shows a readout document for an IEC 103 device, with an extra toolbar that holds a template
 * combo box. When a file proxy is set, the combo box is filled with a default entry plus the
 * device's sub-files whose parent folder has type id 1, and a readout file wrapper is built for
 * the presenter. Picking a template stores its path on the wrapper and reloads the data, after
 * asking about unsaved changes. The presenter's save and load hooks append a "Template=" line to
 * the template file and later read it back to reselect that entry. The modifiedInside flag
 * swallows one selection-change event whenever the code moves the selection itself.
 */
using Melrovex.Globalization;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.MsgBox;
using Studio.View.Library;
using Studio.View.Module.Document.ReadoutDocument;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;

namespace Studio.View.Module.IEC103.Documents.Readout
{
    public class IEC103ReadoutDocument : DocumentReadout
    {
        #region Private Fields

        private static string propertiesmark = @"Template=";

        /// <summary>
        /// Last template the user settled on; a Cancel in the save prompt restores the combo box to
        /// it. While null, nothing is saved and LocalReadData may restore a template.
        /// </summary>
        private ComboBoxElement lastCmbxElement;

        private ToolStrip mIec103CmdsToolStrip;

        private ToolStripComboBox mTemplatesToolStripComboBox;

        private ToolStripLabel mTemplatesLabel;

        /// <summary>
        /// Set just before the code changes the combo selection, so the next SelectedIndexChanged
        /// only resets the buttons and does not reload.
        /// </summary>
        private bool modifiedInside;

        private bool isFileTransferMode;

        private IContainer components;

        #endregion Private Fields

        #region Constructors

        public IEC103ReadoutDocument()
        {
            modifiedInside = false;
            // Hooks the template-line persistence into the presenter's own save and load.
            Presenter.SaveExtender = LocalSaveData;
            Presenter.LoadExtender = LocalReadData;
            Presenter.EstablishConnectionOnCyclicRead = true;
            InitializeComponent();
            InitializeComponentEx();
            // The combo box has no items yet, so this yields null.
            lastCmbxElement = mTemplatesToolStripComboBox.SelectedItem as ComboBoxElement;
        }

        #endregion Constructors

        #region Protected Methods

        protected override void OnUpdateView()
        {
            base.OnUpdateView();
            // The template toolbar is locked while the presenter is busy, so the template cannot
            // change mid-read.
            mIec103CmdsToolStrip.Enabled = !Presenter.IsWorking;
        }

        protected override void OnSetViewState(bool enable, string message, bool theEnd)
        {
            try
            {
                // The finally block makes sure the base state update runs even if enabling the
                // toolbar throws.
                mIec103CmdsToolStrip.Enabled = enable;
            }
            finally
            {
                base.OnSetViewState(enable, message, theEnd);
            }
        }

        protected override void OnSetFileProxy(IFileProxy proxy)
        {
            // When the file has no parent device, no template list or wrapper is set up and only
            // the base handling runs.
            DataDevice device = proxy.TypedData.GetFirstParentByType<DataDevice>();
            if (device != null)
            {
                // Fills the combo box before the wrapper exists, so the initial index-0 selection
                // cannot reach reloadAfterChange.
                LoadSettingsFilesList(device);
                AIec103ReadoutFile fileWrapper = new AIec103ReadoutFile();
                fileWrapper.FilePath = Path.GetDirectoryName(proxy.Path);
                fileWrapper.FileName = Path.GetFileName(proxy.Path);
                fileWrapper.Language = device.Language;
                fileWrapper.Model = device.Model;
                fileWrapper.ModelID = -1;
                fileWrapper.Type = device.Type;
                Presenter.ReadoutFileWrapper = fileWrapper;
                isFileTransferMode = device.AllowFileTransferModeOperations;
            }

            base.OnSetFileProxy(proxy);
        }

        #endregion Protected Methods

        #region Private Methods

        private void InitializeComponentEx()
        {
            mTemplatesLabel = new ToolStripLabel();
            mTemplatesLabel.Text = $"{LanguageResources.GetString("Templates")}:";

            mTemplatesToolStripComboBox = new ToolStripComboBox();
            mTemplatesToolStripComboBox.Anchor = (AnchorStyles.Left | AnchorStyles.Right);
            mTemplatesToolStripComboBox.DropDownStyle = ComboBoxStyle.DropDownList;

            mIec103CmdsToolStrip = new ToolStrip();
            mIec103CmdsToolStrip.Padding = new Padding(3);
            mIec103CmdsToolStrip.Renderer = new BlackToolStripRenderer(0, 0);
            mIec103CmdsToolStrip.Dock = DockStyle.Top;
            mIec103CmdsToolStrip.GripStyle = ToolStripGripStyle.Hidden;
            mIec103CmdsToolStrip.Items.AddRange(new ToolStripItem[] { mTemplatesLabel, mTemplatesToolStripComboBox });
            mIec103CmdsToolStrip.Location = new System.Drawing.Point(0, 0);
            mIec103CmdsToolStrip.Name = "mIec103CmdsToolStrip";
            mIec103CmdsToolStrip.TabStop = true;
            mIec103CmdsToolStrip.Text = "Templates";
            // Recomputes the combo width on every toolbar layout pass, so the box stretches with
            // the document.
            mIec103CmdsToolStrip.Layout += OnToolStripLayout;
            Controls.Add(mIec103CmdsToolStrip);
        }

        private void OnToolStripLayout(object sender, LayoutEventArgs e)
        {
            // Gives the combo box whatever is left after padding, the label and a 10-pixel gap.
            // With a 400-pixel strip, 6 of padding and a 60-pixel label with 4 of margin, the
            // width is 400-6-4-60-10 = 320.
            mTemplatesToolStripComboBox.ComboBox.Width = mIec103CmdsToolStrip.Width - mIec103CmdsToolStrip.Padding.Horizontal - mTemplatesLabel.Margin.Horizontal - mTemplatesLabel.Width - 10;
        }

        /// <summary>
        /// isMod is true for a user selection and false when LocalReadData restores a saved
        /// template. Only a true value forces a save before the reload.
        /// </summary>
        private void reloadAfterChange(bool isMod)
        {
            bool usermod = isMod;
            bool justSaved = false;
            SetButtonsState(ButtonsModeEnum.OpenFromFile);
            if (Presenter.IsModified)
            {
                // On Yes, or any unexpected result, the caller's flag stays as it was. No skips
                // the forced save but still reloads with true. Cancel puts the old selection back
                // and stops.
                switch (StudioMessageBox.Show(iec103TemplateSaving, LanguageResources.GetString(@"Warning"), MessageBoxButtons.YesNoCancel))
                {
                    default:
                    case DialogResult.Yes:
                        break;

                    case DialogResult.Cancel:
                        {
                            // Flags the programmatic revert on the next line, so the handler it
                            // triggers does not prompt again.
                            modifiedInside = true;
                            mTemplatesToolStripComboBox.SelectedItem = lastCmbxElement;
                            return;
                        }

                    case DialogResult.No:
                        {
                            justSaved = true;
                            usermod = false;
                            break;
                        }
                }
            }
            if (usermod)
                Presenter.ForceSaveData();
            if (!(Presenter.ReadoutFileWrapper is AIec103ReadoutFile wrapper))
                return;
            if (!(mTemplatesToolStripComboBox.SelectedItem is ComboBoxElement element))
                return;
            wrapper.TemplatePath = element.Path;
            lastCmbxElement = element;

            // lastCmbxElement is updated before ReloadData, so a save during the reload writes the
            // new template path.
            lastCmbxElement = mTemplatesToolStripComboBox.SelectedItem as ComboBoxElement;
            ReloadData(usermod || justSaved);
        }

        private void OnTemplateSelectionChange(object sender, EventArgs e)
        {
            // This is a selection the code made itself; clear the flag and only restore the button
            // state.
            if (modifiedInside)
            {
                modifiedInside = false;
                SetButtonsState(ButtonsModeEnum.ModifyFile);
                return;
            }
            // Reselecting the current template needs no reload.
            if (mTemplatesToolStripComboBox.SelectedItem == lastCmbxElement)
            {
                SetButtonsState(ButtonsModeEnum.ModifyFile);
                return;
            }
            reloadAfterChange(true);
        }

        private void LoadSettingsFilesList(DataDevice device)
        {
            mTemplatesToolStripComboBox.Items.Clear();
            mTemplatesToolStripComboBox.Items.Add(new ComboBoxElement());
            mTemplatesToolStripComboBox.SelectedIndex = 0;
            // The handler is attached after index 0 is set, so filling the list does not fire it.
            mTemplatesToolStripComboBox.SelectedIndexChanged += OnTemplateSelectionChange;

            IList<IFileProxy> subFiles = Presenter.DataFacade.GetSubFiles(device);
            foreach (var template in subFiles)
            {
                if ((template.TypedData.Parent as DataFileFolder).FolderTypeId == 1)
                    mTemplatesToolStripComboBox.Items.Add(new ComboBoxElement(template.Path));
            }

            // With only the default entry there is nothing to choose, so the combo box is
            // disabled.
            if (mTemplatesToolStripComboBox.Items.Count <= 1)
                mTemplatesToolStripComboBox.Enabled = false;
        }

        private void LocalSaveData()
        {
            // Nothing is written until a template has been picked or restored.
            if (lastCmbxElement == null)
                return;

            // Opens in append mode, so the "Template=" line goes after the content the presenter
            // already wrote.
            StreamWriter writer = new StreamWriter(Presenter.TemplateFileProxy.Path, true);
            writer.WriteLine(propertiesmark + lastCmbxElement.Path);
            writer.Close();
        }

        private void LocalReadData()
        {
            // Loading may run off the UI thread, and this code touches the combo box, so it
            // re-runs itself on the UI thread.
            if (InvokeRequired)
            {
                Invoke(new MethodInvoker(() => { LocalReadData(); }));
                return;
            }

            StreamReader reader = new StreamReader(Presenter.TemplateFileProxy.Path, true);
            // Splitting on both '\r' and '\n' leaves empty entries between CRLF pairs. They never
            // start with the mark and are skipped.
            string[] lines = reader.ReadToEnd().Split(new char[] { '\r', '\n' });
            for (int i = 0; i < lines.Length; i++)
            {
                if (lines[i].StartsWith(propertiesmark))
                {
                    // words[1] is the text between the first and second '='. For
                    // "Template=C:\t\a.tpl" that is "C:\t\a.tpl".
                    string[] words = lines[i].Split(new char[] { '=' });
                    if (words.Length >= 2)
                    {
                        string path = words[1];
                        ComboBoxElement element = null;
                        foreach (ComboBoxElement item in mTemplatesToolStripComboBox.Items)
                        {
                            if (item.Path == path)
                            {
                                element = item;
                                break;
                            }
                        }
                        // Only the first matching line applies; once lastCmbxElement is set, later
                        // lines are ignored. A path not in the list changes nothing.
                        if (lastCmbxElement == null && element != null)
                        {
                            lastCmbxElement = element;
                            modifiedInside = true;
                            mTemplatesToolStripComboBox.SelectedItem = lastCmbxElement;
                            // Clears the modified flag first, so reloadAfterChange does not open
                            // the save prompt during loading.
                            Presenter.IsModified = false;
                            reloadAfterChange(false);
                        }
                    }
                }
            }
            reader.Close();
        }

        protected override void SetButtonsState(ButtonsModeEnum mode)
        {
            base.SetButtonsState(mode);

            if (Presenter == null)
                return;
            if (Presenter.ReadoutFileWrapper == null)
                return;
            // The base call runs first; when off the UI thread, the whole method is re-invoked
            // there, so the base runs again on that thread.
            if (mToolStripCmds.InvokeRequired)
            {
                object[] par = new object[] { mode };
                mToolStripCmds.Invoke(new Action<ButtonsModeEnum>(SetButtonsState), par);
                return;
            }

            // ANDing with the base result keeps read and cyclic read disabled for devices in
            // file-transfer mode, and leaves the base state alone otherwise.
            mTSBRead.Enabled = mTSBRead.Enabled && !isFileTransferMode;
            mTSBCyclic.Enabled = mTSBCyclic.Enabled && !isFileTransferMode;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new Container();
            AutoScaleMode = AutoScaleMode.Font;
            Text = "IEC103ReadoutDocument";
        }

        #endregion Private Methods

        #region Private Classes

        /// <summary>
        /// Combo box item that wraps a template path; a null path stands for the default entry.
        /// </summary>
        private class ComboBoxElement
        {
            #region Private Fields

            private string mPath;

            #endregion Private Fields

            #region Public Properties

            public string Path { get { return mPath; } }

            #endregion Public Properties

            #region Constructors

            public ComboBoxElement()
            {
            }

            public ComboBoxElement(string path)
            {
                mPath = path;
            }

            #endregion Constructors

            /// <summary>
            /// Sets the text shown in the combo box. A null or empty path shows the localized
            /// "Default", otherwise only the file name, so "C:\t\a.tpl" shows as "a.tpl".
            /// </summary>
            public override string ToString()
            {
                if (string.IsNullOrEmpty(mPath))
                    return LanguageResources.GetString(@"Default");

                return System.IO.Path.GetFileName(mPath);
            }
        }

        #endregion
    }
}
