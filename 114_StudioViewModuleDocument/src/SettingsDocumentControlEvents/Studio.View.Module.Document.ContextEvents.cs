/*
 * Handles the commands of a settings tree list view's context menu. Each handler starts from the
 * clicked ToolStripMenuItem and finds the target view through the menu's Tag in
 * TryExtractTreeListViewControl. If no view is found, the handler returns without doing anything.
 * Expand and collapse actions act on the view directly. Save-in-print-format goes to the
 * presenter. Edit, extract, send, copy, paste and template actions are passed to the shared
 * SettingsDocumentCommonEvents instance, so they behave the same as the other input paths.
 */
using System;
using System.Windows.Forms;
using Studio.Data.Library;
using Studio.MsgBox;
using Studio.View.Module.Document.SettingsDocumentTreeListViews;
using Studio.Data.Driver;
using Studio.Data.Security;

namespace Studio.View.Module.Document.SettingsDocumentControlEvents
{
    public class SettingsDocumentContextEvents
    {
        private readonly SettingsDocumentPresenter mPresenter;
        /// <summary>
        /// Shared handler object that the editing and clipboard commands are forwarded to.
        /// </summary>
        private SettingsDocumentCommonEvents mSettingsDocumentCommonEvents;

        protected SettingsDocumentPresenter Presenter
        {
            get { return mPresenter; }
        }

        public SettingsDocumentContextEvents(SettingsDocumentPresenter presenter,
                                             SettingsDocumentCommonEvents settingsDocumentCommonEvents)
        {
            mPresenter = presenter;
            mSettingsDocumentCommonEvents = settingsDocumentCommonEvents;
        }

        /// <summary>
        /// Walks from the menu item to its owning ContextMenuStrip and reads that strip's Tag. This
        /// works only if whoever builds the menu stores the SettingsDocumentTreeListView in the
        /// Tag. Returns null if any link in the chain has another type.
        /// </summary>
        protected virtual SettingsDocumentTreeListView TryExtractTreeListViewControl(object sender)
        {
            SettingsDocumentTreeListView tsdgrdvSettings = null;

            ToolStripMenuItem menuItem = sender as ToolStripMenuItem;
            if (menuItem != null)
            {
                ContextMenuStrip menu = menuItem.Owner as ContextMenuStrip;
                if (menu != null)
                {
                    tsdgrdvSettings = menu.Tag as SettingsDocumentTreeListView;
                }
            }

            return tsdgrdvSettings;
        }

        public void OnExpandAll(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView tsdgrdvSettings = TryExtractTreeListViewControl(sender);
            if (tsdgrdvSettings == null)
            {
                return;
            }

            // Processes pending window messages before a possibly long expansion of the whole
            // tree.
            Application.DoEvents();
            tsdgrdvSettings.ExpandAll();

            // Expanding every node can move the selected row out of view, so the view scrolls back
            // to it.
            Melrovex.TLV.Tree.TreeNodeAdv selectedNode = tsdgrdvSettings.SelectedNode;
            if (selectedNode != null)
            {
                tsdgrdvSettings.ScrollTo(selectedNode);
            }
        }

        public void OnExpand(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView tsdgrdvSettings = TryExtractTreeListViewControl(sender);
            if (tsdgrdvSettings == null)
            {
                return;
            }

            tsdgrdvSettings.ExpandSelected();
        }

        public void OnCollapseAll(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView tsdgrdvSettings = TryExtractTreeListViewControl(sender);
            if (tsdgrdvSettings == null)
            {
                return;
            }

            // Same order as in OnExpandAll: pending messages first, then the collapse, then
            // scrolling back to the selection.
            Application.DoEvents();
            tsdgrdvSettings.CollapseAll();
            Melrovex.TLV.Tree.TreeNodeAdv selectedNode = tsdgrdvSettings.SelectedNode;
            if (selectedNode != null)
            {
                tsdgrdvSettings.ScrollTo(selectedNode);
            }
        }

        public void OnCollapse(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView tsdgrdvSettings = TryExtractTreeListViewControl(sender);
            if (tsdgrdvSettings == null)
            {
                return;
            }

            tsdgrdvSettings.CollapseSelected();
        }

        /// <summary>
        /// Passes the view, not the menu item, as the sender, so the shared handler works on the
        /// same control whichever input path started the command.
        /// </summary>
        public void OnEditValue(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView tsdgrdvSettings = TryExtractTreeListViewControl(sender);
            if (tsdgrdvSettings == null)
            {
                return;
            }

            mSettingsDocumentCommonEvents.OnEditValue(tsdgrdvSettings, e);
        }

        public void OnEditDescription(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView tsdgrdvSettings = TryExtractTreeListViewControl(sender);
            if (tsdgrdvSettings == null)
            {
                return;
            }

            mSettingsDocumentCommonEvents.OnEditDescription(tsdgrdvSettings, e);
        }

        public void OnExtractElement(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView tsdgrdvSettings = TryExtractTreeListViewControl(sender);
            if (tsdgrdvSettings == null)
            {
                return;
            }

            mSettingsDocumentCommonEvents.OnExtractElement(tsdgrdvSettings, e);
        }

        public void OnSendElement(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView tsdgrdvSettings = TryExtractTreeListViewControl(sender);
            if (tsdgrdvSettings == null)
            {
                return;
            }

            mSettingsDocumentCommonEvents.OnSendElement(tsdgrdvSettings, e);
        }

        /// <summary>
        /// Takes only the selected elements from the tuple. The crumbs are discarded and an empty
        /// string is passed, unlike in OnSaveInPrintFormatWithUserNotes.
        /// </summary>
        public void OnSaveInPrintFormat(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView tsdgrdvSettings = TryExtractTreeListViewControl(sender);
            if (tsdgrdvSettings == null)
            {
                return;
            }

            var (element, nodeCrumbs) = tsdgrdvSettings.DataSelector.GetAllSelectedElements();
            mPresenter.SaveInPrintFormat(element, "");
        }

        /// <summary>
        /// Same selection query as OnSaveInPrintFormat, but the node crumbs are passed to the
        /// presenter as the second argument.
        /// </summary>
        public void OnSaveInPrintFormatWithUserNotes(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView tsdgrdvSettings = TryExtractTreeListViewControl(sender);
            if (tsdgrdvSettings == null)
            {
                return;
            }

            var (element, nodeCrumbs) = tsdgrdvSettings.DataSelector.GetAllSelectedElements();
            mPresenter.SaveInPrintFormat(element, nodeCrumbs);
        }

        public void OnCopy(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView tsdgrdvSettings = TryExtractTreeListViewControl(sender);
            if (tsdgrdvSettings == null)
            {
                return;
            }

            mSettingsDocumentCommonEvents.OnCopy(tsdgrdvSettings, e);
        }

        public void OnPaste(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView tsdgrdvSettings = TryExtractTreeListViewControl(sender);
            if (tsdgrdvSettings == null)
            {
                return;
            }

            mSettingsDocumentCommonEvents.OnPaste(tsdgrdvSettings, e);
        }

        /// <summary>
        /// Template tagging and untagging go through the shared handler, like copy and paste.
        /// </summary>
        public void OnTagAsTemplate(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView tsdgrdvSettings = TryExtractTreeListViewControl(sender);
            if (tsdgrdvSettings == null)
            {
                return;
            }

            mSettingsDocumentCommonEvents.OnTagAsTemplate(tsdgrdvSettings, e);
        }

        public void OnUntagTemplate(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView tsdgrdvSettings = TryExtractTreeListViewControl(sender);
            if (tsdgrdvSettings == null)
            {
                return;
            }

            mSettingsDocumentCommonEvents.OnUntagTemplate(tsdgrdvSettings, e);
        }
    }
}
