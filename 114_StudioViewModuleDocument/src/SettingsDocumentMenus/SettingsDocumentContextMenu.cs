/*
 * Builds the right-click menu for the settings tree once, in its constructor, and wires every
 * item's Click to a SettingsDocumentContextEvents handler. Refresh is called against the current
 * tree view and presenter. It reads the selection, the presenter's send, extract and print
 * permissions, the clipboard's paste status and whether the owning device is a template, then
 * shows, hides, enables or disables the items. Template tagging is enabled by a recursive scan of
 * the selected settings and groups. ChangeLanguage swaps the item texts, and the virtual members
 * let derived menus change selection rules or add tasks.
 */
namespace Studio.View.Module.Document.SettingsDocumentMenus
{
    using Melrovex.Globalization;
    using Melrovex.TLV.Tree;
    using Studio.Data.Driver.File;
    using Studio.Data.Library;
    using Studio.Data.Model.Configuration;
    using Studio.View.Module.Document.Editors;
    using Studio.View.Module.Document.Properties;
    using Studio.View.Module.Document.SettingsDocumentClipboards;
    using Studio.View.Module.Document.SettingsDocumentCollections;
    using Studio.View.Module.Document.SettingsDocumentControlEvents;
    using Studio.View.Module.Document.SettingsDocumentMenus.Params;
    using Studio.View.Module.Document.SettingsDocumentTreeListViews;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    public class SettingsDocumentContextMenu :
        ContextMenuStrip
    {
        private ToolStripMenuItem mElementTSIEditValue;
        private ToolStripMenuItem mElementTSIEditDescription;
        private ToolStripSeparator mElementTSS1;
        private ToolStripSeparator mElementTSS2;
        private ToolStripSeparator mElementTSS3;
        private ToolStripMenuItem mElementTSICollapse;
        private ToolStripMenuItem mElementTSIExpand;
        private ToolStripMenuItem mElementTSICollapseAll;
        private ToolStripMenuItem mElementTSIExpandAll;
        private ToolStripMenuItem mElementTSICopy;
        private ToolStripMenuItem mElementTSIPaste;
        /// <summary>
        /// These two items are protected, unlike the others, so derived menus can reach them.
        /// </summary>
        protected ToolStripMenuItem mElementTSIExtract;
        protected ToolStripMenuItem mElementTSISend;
        private ToolStripMenuItem mElementTSISaveInPrintFormat;
        private ToolStripMenuItem mElementTSISaveInPrintFormatWithUserNotes;
        private ToolStripMenuItem mElementTSITagAsTemplate;
        private ToolStripMenuItem mElementTSIUntagTemplate;

        /// <summary>
        /// The container passed to the base ContextMenuStrip constructor takes ownership of the
        /// menu for disposal. All items are created and wired here, before Refresh is ever called.
        /// </summary>
        public SettingsDocumentContextMenu(IContainer cmParentComponent, SettingsDocumentContextEvents eventsSource)
            : base(cmParentComponent)
        {
            this.InitializeContextMenu(eventsSource);
        }

        #region Context menu initialization
        /// <summary>
        /// The creation order of the items does not matter. Display order comes only from the
        /// AddRange array below.
        /// </summary>
        private void InitializeContextMenu(SettingsDocumentContextEvents eventsSource)
        {
            this.mElementTSIEditValue = new ToolStripMenuItem();
            this.mElementTSIEditDescription = new ToolStripMenuItem();
            this.mElementTSICollapse = new ToolStripMenuItem();
            this.mElementTSIExpand = new ToolStripMenuItem();
            this.mElementTSICollapseAll = new ToolStripMenuItem();
            this.mElementTSIExpandAll = new ToolStripMenuItem();
            this.mElementTSICopy = new ToolStripMenuItem();
            this.mElementTSIPaste = new ToolStripMenuItem();
            this.mElementTSIExtract = new ToolStripMenuItem();
            this.mElementTSISend = new ToolStripMenuItem();
            this.mElementTSISaveInPrintFormat = new ToolStripMenuItem();
            this.mElementTSISaveInPrintFormatWithUserNotes = new ToolStripMenuItem();
            this.mElementTSITagAsTemplate = new ToolStripMenuItem();
            this.mElementTSIUntagTemplate = new ToolStripMenuItem();
            this.mElementTSS1 = new ToolStripSeparator();
            this.mElementTSS2 = new ToolStripSeparator();
            this.mElementTSS3 = new ToolStripSeparator();

            // Array order is menu order: edit and transfer items first, then copy and paste, then
            // collapse and expand, then template tagging. Change Description appears second even
            // though it is configured later.
            this.Items.AddRange(new ToolStripItem[]
            {
                this.mElementTSIEditValue,
                this.mElementTSIEditDescription,
                this.mElementTSIExtract,
                this.mElementTSISend,
                this.mElementTSISaveInPrintFormat,
                this.mElementTSISaveInPrintFormatWithUserNotes,
                this.mElementTSS1,
                this.mElementTSICopy,
                this.mElementTSIPaste,
                this.mElementTSS2,
                this.mElementTSICollapse,
                this.mElementTSIExpand,
                this.mElementTSS3,
                this.mElementTSICollapseAll,
                this.mElementTSIExpandAll,
                this.mElementTSITagAsTemplate,
                this.mElementTSIUntagTemplate
            });

            // EditValue
            this.mElementTSIEditValue.Image = Resources.EditTableHS;
            this.mElementTSIEditValue.ImageTransparentColor = Color.White;
            this.mElementTSIEditValue.Name = "mElementTSIEditValue";
            this.mElementTSIEditValue.Text = "Edit";
            this.mElementTSIEditValue.ShortcutKeyDisplayString = "Enter";
            this.mElementTSIEditValue.Click += eventsSource.OnEditValue;

            // ExtractSettings
            this.mElementTSIExtract.Image = Resources.DownloadHS;
            this.mElementTSIExtract.ImageTransparentColor = Color.White;
            this.mElementTSIExtract.Name = "mElementTSIExtract";
            this.mElementTSIExtract.Text = "Extract";
            this.mElementTSIExtract.ShortcutKeyDisplayString = "Ctrl+Up";
            // The flags combine as 2|4|32 = 38, which is the value of Keys.Up, so the shortcut is
            // Ctrl+Up, matching the display string.
            this.mElementTSIExtract.ShortcutKeys = Keys.RButton | Keys.MButton | Keys.Space | Keys.Control;
            this.mElementTSIExtract.Click += eventsSource.OnExtractElement;

            // SendSettings
            this.mElementTSISend.Image = Resources.UploadHS;
            this.mElementTSISend.ImageTransparentColor = Color.White;
            this.mElementTSISend.Name = "mElementTSISend";
            this.mElementTSISend.Text = "Send";
            this.mElementTSISend.ShortcutKeyDisplayString = "Ctrl+Down";
            // The flags combine as 8|32 = 40, which is the value of Keys.Down, giving Ctrl+Down.
            this.mElementTSISend.ShortcutKeys = Keys.Back | Keys.Space | Keys.Control;
            this.mElementTSISend.Click += eventsSource.OnSendElement;

            //Save in Print File
            this.mElementTSISaveInPrintFormat.Image = Resources.saveHS;
            this.mElementTSISaveInPrintFormat.ImageTransparentColor = Color.White;
            this.mElementTSISaveInPrintFormat.Name = "mElementTSISaveInPrintFormat";
            this.mElementTSISaveInPrintFormat.Text = "Save in Print File";
            this.mElementTSISaveInPrintFormat.Click += eventsSource.OnSaveInPrintFormat;

            //Save in Print File with User Notes
            this.mElementTSISaveInPrintFormatWithUserNotes.Image = Resources.saveHS;
            this.mElementTSISaveInPrintFormatWithUserNotes.ImageTransparentColor = Color.White;
            this.mElementTSISaveInPrintFormatWithUserNotes.Name = "mElementTSISaveInPrintFormatWithUserNotes";
            this.mElementTSISaveInPrintFormatWithUserNotes.Text = "Save in Print File (with User notes)";
            this.mElementTSISaveInPrintFormatWithUserNotes.Click += eventsSource.OnSaveInPrintFormatWithUserNotes;


            //Edit Description
            this.mElementTSIEditDescription.Image = Resources.EditTableHS;
            this.mElementTSIEditDescription.ImageTransparentColor = Color.White;
            this.mElementTSIEditDescription.Name = "mElementTSIEditValue";
            this.mElementTSIEditDescription.Text = "Change description";
            this.mElementTSIEditDescription.ShortcutKeyDisplayString = "Ctrl+Enter";
            this.mElementTSIEditDescription.Click += eventsSource.OnEditDescription;

            // Collapse
            this.mElementTSICollapse.Name = "mElementTSICollapse";
            this.mElementTSICollapse.Text = "Collapse";
            this.mElementTSICollapse.Click += eventsSource.OnCollapse;

            // Expand
            this.mElementTSIExpand.Name = "mElementTSIExpand";
            this.mElementTSIExpand.Text = "Expand";
            this.mElementTSIExpand.Click += eventsSource.OnExpand;

            // CollapseAll
            this.mElementTSICollapseAll.Name = "mElementTSICollapseAll";
            this.mElementTSICollapseAll.Text = "Collapse all";
            this.mElementTSICollapseAll.Click += eventsSource.OnCollapseAll;
            // Refresh never sets Collapse all or Expand all, so these two items stay visible in
            // every state.
            this.mElementTSICollapseAll.Available = true;

            // ExpandAll
            this.mElementTSIExpandAll.Name = "mElementTSIExpandAll";
            this.mElementTSIExpandAll.Text = "Expand all";
            this.mElementTSIExpandAll.Click += eventsSource.OnExpandAll;
            this.mElementTSIExpandAll.Available = true;

            // Copy
            this.mElementTSICopy.Image = Resources.CopyHS;
            this.mElementTSICopy.Name = "mElementTSICopy";
            this.mElementTSICopy.Text = "Copy selection";
            this.mElementTSICopy.ShortcutKeyDisplayString = "Ctrl+C";
            this.mElementTSICopy.Click += eventsSource.OnCopy;
            this.mElementTSICopy.ShortcutKeys = Keys.C | Keys.Control;

            // Paste
            this.mElementTSIPaste.Image = Resources.PasteHS;
            this.mElementTSIPaste.Name = "mElementTSIPaste";
            this.mElementTSIPaste.Text = "Paste";
            this.mElementTSIPaste.ShortcutKeyDisplayString = "Ctrl+V";
            this.mElementTSIPaste.Click += eventsSource.OnPaste;
            this.mElementTSIPaste.ShortcutKeys = Keys.V | Keys.Control;

            // TagAsTemplate
            this.mElementTSITagAsTemplate.Name = "mElementTSITagAsTemplate";
            this.mElementTSITagAsTemplate.Text = "Tag as Template";
            this.mElementTSITagAsTemplate.Click += eventsSource.OnTagAsTemplate;
            // Visible only at start; Refresh resets both template items to whether the owning
            // device is a template.
            this.mElementTSITagAsTemplate.Available = true;

            // UntagTemplate
            this.mElementTSIUntagTemplate.Name = "mElementTSIUntagTemplate";
            this.mElementTSIUntagTemplate.Text = "Untag Template";
            this.mElementTSIUntagTemplate.Click += eventsSource.OnUntagTemplate;
            this.mElementTSIUntagTemplate.Available = true;
        }
        #endregion

        /// <summary>
        /// Recomputes every item's visibility and enabled state from the current selection and
        /// presenter. Returns without changes if either argument is null.
        /// </summary>
        public virtual void Refresh(SettingsDocumentTreeListView treeListView, SettingsDocumentPresenter presenter)
        {
            if( treeListView == null || presenter == null)
            {
                return;
            }

            List<TreeNodeAdv> selectedNodes;
            bool elementSelected;
            bool elementRelated;
            bool settingsSend;
            bool settingsExtract;
            bool expanded;
            bool collapsed;
            bool isElementEnabled;
            bool isGroup;
            bool isTree;
            bool isRelated;

            //-----------------------------------------------------------------
            selectedNodes = new List<TreeNodeAdv>(treeListView.SelectedNodes);

            // More than one selected node counts as a multi-selection (elementRelated). Such a
            // selection always also counts as elementSelected.
            elementSelected = selectedNodes.Count > 0;
            isGroup = false;
            elementRelated = selectedNodes.Count > 1;
            expanded = false;
            collapsed = false;

            isElementEnabled = false;
            isRelated = false;

            isTree = false;

            ASettingElement[] elements;
            elements = treeListView.DataSelector.GetSelectedElements();

            // Only the first selected node decides the enabled, group and tree flags, even when
            // several nodes are selected.
            if (elementSelected)
            {
                // check node type
                TreeNodeAdv tNode;
                tNode = selectedNodes[0];

                SettingsDocumentItem sdItem;
                sdItem = tNode.Tag as SettingsDocumentItem;
                // A setting item counts as enabled only if it wraps an ISetting whose Enabled is
                // true. Group items leave isElementEnabled false but set isGroup.
                if (sdItem != null)
                {
                    Studio.Data.Driver.ISetting setting;
                    setting = sdItem.Tag as Studio.Data.Driver.ISetting;
                    if (setting != null)
                    {
                        isElementEnabled = setting.Enabled;
                    }
                }
                else
                {
                    if (tNode.Tag is SettingsDocumentGroupItem)
                    {
                        isGroup = true;
                    }
                }

                // Any node with children counts as a tree, and exactly one of expanded or
                // collapsed is then true.
                if (!(tNode.IsLeaf))
                {
                    isTree = true;

                    if (tNode.IsExpanded)
                    {
                        expanded = true;
                    }
                    else
                    {
                        collapsed = true;
                    }
                }
            }

            //-----------------------------------------------------------------
            if (elementRelated)
            {
                // The base IsSelectionRelated always returns false, so in this class a
                // multi-selection hides Edit, Change description and the first separator.
                isRelated = this.IsSelectionRelated(elements);
            }

            //-----------------------------------------------------------------
            settingsSend = presenter.AllowSettingsSend(elements);
            settingsExtract = presenter.AllowSettingsExtract(elements);

            bool isTemplateDevice = false;

            // The template flag comes from the first DataDevice ancestor of the file data. Without
            // such an ancestor it stays false.
            DataDevice device = presenter.FileProxy.Data.GetFirstParentByType<DataDevice>();
            if (device != null)
            {
                isTemplateDevice = device.IsTemplate;
            }

            // Because a multi-selection implies a selection, this reduces to "something selected
            // and extract allowed". The next line then hides the item on template devices.
            this.mElementTSIExtract.Available = (((!elementRelated) && (elementSelected) && settingsExtract) || (elementRelated && settingsExtract));
            this.mElementTSIExtract.Available = this.mElementTSIExtract.Available && !isTemplateDevice;

            // A single selection also needs the first node to be an enabled setting or a group,
            // while a multi-selection needs only the presenter's permission. For example, one
            // disabled setting selected leaves Send hidden.
            this.mElementTSISend.Available = (((!elementRelated) && (elementSelected) && settingsSend && (isElementEnabled || isGroup)) ||
                (elementRelated && settingsSend));
            this.mElementTSISend.Available = this.mElementTSISend.Available && !isTemplateDevice;

            // Both print-file items share one rule: any selection plus the presenter's
            // single-setting print permission.
            this.mElementTSISaveInPrintFormat.Available = elementSelected && presenter.AllowSaveInPrintFileSingleSetting;
            this.mElementTSISaveInPrintFormatWithUserNotes.Available = elementSelected && presenter.AllowSaveInPrintFileSingleSetting;

            //-----------------------------------------------------------------
            this.mElementTSIEditValue.Available = isElementEnabled && (!elementRelated || isRelated);
            this.mElementTSIEditDescription.Available = elementSelected && (!elementRelated || isRelated);
            //-----------------------------------------------------------------
            this.mElementTSS1.Available = elementSelected && (!elementRelated || isRelated);
            this.mElementTSICopy.Available = elementSelected;

            // Paste Options
            SettingsCopyCollection copyCollection = treeListView.DataSelector.GetSelectedData(presenter.FileProxy, true) as SettingsCopyCollection;
            SettingsDocumentClipboard.ClipboardSelectionMatchStatus singleItemMatch = presenter.Clipboard.CanPasteSingle(copyCollection);
            SettingsDocumentClipboard.ClipboardSelectionMatchStatus blockItemMatch = presenter.Clipboard.CanPasteBlock(copyCollection);
            string tooltip = presenter.Clipboard.GetPasteToolTip((copyCollection.Count > 1 ? blockItemMatch : singleItemMatch));
            this.mElementTSIPaste.Enabled = (singleItemMatch == SettingsDocumentClipboard.ClipboardSelectionMatchStatus.Matching ||
                blockItemMatch == SettingsDocumentClipboard.ClipboardSelectionMatchStatus.Matching);
            this.mElementTSIPaste.ToolTipText = (this.mElementTSIPaste.Enabled ? string.Empty : tooltip);

            //-----------------------------------------------------------------
            this.mElementTSS2.Available = ((isTree && expanded) || (isTree && collapsed));

            this.mElementTSICollapse.Available = isTree && expanded;
            this.mElementTSIExpand.Available = isTree && collapsed;

            // The separator before Collapse all is always hidden.
            this.mElementTSS3.Available = false;

            // Both template items show only on template devices. Tag is enabled when at least one
            // selected element is not yet a template, and Untag when at least one already is.
            this.mElementTSITagAsTemplate.Available = isTemplateDevice;
            this.mElementTSIUntagTemplate.Available = isTemplateDevice;
            this.mElementTSITagAsTemplate.Enabled = CheckForIsTemplateValueElements(selectedNodes, false);
            this.mElementTSIUntagTemplate.Enabled = CheckForIsTemplateValueElements(selectedNodes, true);
        }

        /// <summary>
        /// Returns true at the first selected node that has something to change. That is either a
        /// setting item wrapping an enabled ISetting whose IsTemplate equals checkedValue, or a
        /// group with child nodes holding at least one matching item anywhere below it. A null list
        /// or no match gives false.
        /// </summary>
        private bool CheckForIsTemplateValueElements(List<TreeNodeAdv> selectedNodes, bool checkedValue)
        {
            if (selectedNodes == null)
            {
                return false;
            }
            foreach (TreeNodeAdv node in selectedNodes)
            {
                //check node type
                SettingsDocumentItem sdItem;
                sdItem = node.Tag as SettingsDocumentItem;
                // Setting items are judged by the wrapped ISetting's Enabled and IsTemplate. Group
                // contents are judged by the item's own IsEditable, Data.Visible and IsTemplate.
                if (sdItem != null && sdItem.Tag is Studio.Data.Driver.ISetting)
                {
                    if ((sdItem.Tag as Studio.Data.Driver.ISetting) != null &&
                        (sdItem.Tag as Studio.Data.Driver.ISetting).Enabled &&
                        (sdItem.Tag as Studio.Data.Driver.ISetting).IsTemplate == checkedValue)
                    {
                        return true;
                    }
                }
                else
                {
                    SettingsDocumentGroupItem sdGroup;
                    sdGroup = node.Tag as SettingsDocumentGroupItem;
                    // The group is scanned only if its tree node has children. The scan itself
                    // walks the group item's Childrens collection.
                    if (sdGroup != null && node.Children != null && node.Children.Count > 0)
                    {
                        int countOfTemplateElement = CountIsTempalteElements(sdGroup, checkedValue);
                        if (countOfTemplateElement > 0)
                        {
                            return true;
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Counts, recursively through nested groups, the items that are editable, have visible
        /// Data and have IsTemplate equal to checkedValue. For example, a group with two such
        /// items, one tagged, inside a subgroup gives 1 for true and 1 for false.
        /// </summary>
        private int CountIsTempalteElements(SettingsDocumentGroupItem group, bool checkedValue)
        {
            int count = 0;
            foreach (SettingsDocumentBaseItem childItem in group.Childrens)
            {
                SettingsDocumentGroupItem sdGroup = childItem as SettingsDocumentGroupItem;
                if (sdGroup != null)
                {
                    count += CountIsTempalteElements(sdGroup, checkedValue);
                }
                else
                {
                    SettingsDocumentItem sdItem = childItem as SettingsDocumentItem;
                    // Children that are neither groups nor SettingsDocumentItem, and items failing
                    // any of these tests, add nothing to the count.
                    if (sdItem != null && sdItem.IsEditable && sdItem.Data != null && sdItem.Data.Visible && sdItem.IsTemplate == checkedValue)
                    {
                        count++;
                    }
                }
            }
            return count;
        }

        /// <summary>
        /// Replaces the text of each of the fourteen menu items with the string for its resource
        /// key. Some keys differ from the item names, such as ChangeUserNote for Change
        /// description.
        /// </summary>
        public virtual void ChangeLanguage(IResourceManager rm)
        {
            this.mElementTSIEditValue.Text = rm.GetString("EditValue");
            this.mElementTSICollapse.Text = rm.GetString("Collapse");
            this.mElementTSIExpand.Text = rm.GetString("Expand");
            this.mElementTSISend.Text = rm.GetString("SendDataToDevice");
            this.mElementTSISaveInPrintFormat.Text = rm.GetString("SaveInPrintFile");
            this.mElementTSISaveInPrintFormatWithUserNotes.Text = rm.GetString("SaveInPrintFileWithUserNotes");
            this.mElementTSIExtract.Text = rm.GetString("ExtractSettingsFromDevice");
            this.mElementTSIExpandAll.Text = rm.GetString("ExpandAll");
            this.mElementTSICollapseAll.Text = rm.GetString("CollapseAll");
            this.mElementTSIEditDescription.Text = rm.GetString("ChangeUserNote");
            this.mElementTSICopy.Text = rm.GetString("CopySelection");
            this.mElementTSIPaste.Text = rm.GetString("Paste");
            this.mElementTSITagAsTemplate.Text = rm.GetString("TagAsTemplate");
            this.mElementTSIUntagTemplate.Text = rm.GetString("UntagTemplate");
        }

        /// <summary>
        /// Decides whether a multi-selection may still use Edit and Change description. The base
        /// returns false for any input, so derived menus must override it to allow that.
        /// </summary>
        protected virtual bool IsSelectionRelated(ASettingElement [] elements)
        {
            return false;
        }
        /// <summary>
        /// An empty virtual hook that receives a SettingsDocumentContextParams. Derived menus can
        /// override it; the base does nothing with the parameters.
        /// </summary>
        public virtual void RunTask(SettingsDocumentContextParams contextParams)
        {

        }
    }
}
