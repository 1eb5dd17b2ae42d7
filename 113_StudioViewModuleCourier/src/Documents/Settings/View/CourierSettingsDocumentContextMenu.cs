/*
 * Extends the shared settings context menu with a "Copy to" sub-menu that copies a selected
 * copyable Courier group to one other group or to all other groups. The sub-menu is built once,
 * when RunTask receives the prepare-groups command that carries the document model. Refresh then
 * shows or hides the sub-menu and each of its entries for the current selection. RunTask with that
 * command must come before Refresh, because Refresh reads the sub-menu fields directly.
 * ChangeLanguage relabels the entries. IsSelectionRelated treats an angle and magnitude pair as
 * one related selection.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Framework.WinForms.Specific;
using Studio.Data.Driver;
using Studio.Data.Driver.Courier;
using Studio.Data.Driver.File;
using Studio.View.Module.Document;
using Studio.View.Module.Document.SettingsDocumentMenus;
using Studio.View.Module.Document.SettingsDocumentMenus.Params;
using Studio.View.Module.Document.SettingsDocumentTreeListViews;
using Studio.View.Module.Courier.Documents.Settings.View.Controls;
using Studio.View.Module.Document.SettingsDocumentControlEvents;

namespace Studio.View.Module.Courier.Documents.Settings.View
{
    /// <summary>
    /// Context menu for courier settings. 
    /// </summary>
    public partial class CourierSettingsDocumentContextMenu : SettingsDocumentContextMenu
    {
        #region Private Fields

        private ToolStripMenuItem mElementTSICopyTo;
        private ToolStripMenuItem mElementTSICopyToAllOtherGroups;
        /// <summary>
        /// This is the number of "Group n" entries. It is fixed when the sub-menu is built, and
        /// both Refresh and ChangeLanguage index the drop-down items against it.
        /// </summary>
        private int mGroupCount;
        /// <summary>
        /// One handler is shared by every copy item, and the clicked item's Tag tells the targets
        /// apart: a group number from 1 upward, or -1 for all other groups.
        /// </summary>
        private EventHandler mCopyToEvent;

        #endregion

        #region Constructors, Destructor

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="cmParentComponent">Parent component</param>
        /// <param name="eventsSource">Events source</param>
        public CourierSettingsDocumentContextMenu(IContainer cmParentComponent, SettingsDocumentContextEvents eventsSource)
            : base(cmParentComponent, eventsSource)
        {
            //assigns events of copy events
            mCopyToEvent = new EventHandler((eventsSource as CourierSettingsDocumentContextEvents).CopyToItemClicked);
        }

        /// <summary>
        /// The null check makes this run once, so repeated prepare commands keep the existing items
        /// and group count.
        /// </summary>
        private void InitalizeCourierCopyingGroupsMenu(SettingsDocumentModel model)
        {
            //initalize subMenu with groups of the model
            if (mElementTSICopyTo == null)
            {
                this.mElementTSICopyTo = new System.Windows.Forms.ToolStripMenuItem();
                this.mElementTSICopyToAllOtherGroups = new System.Windows.Forms.ToolStripMenuItem();

                this.mElementTSICopyTo.Name = "mElementTSICopyTo";
                this.mElementTSICopyTo.Text = "Copy to";

                this.mElementTSICopyToAllOtherGroups.Name = "mElementTSICopyToAllOtherGroups";
                this.mElementTSICopyToAllOtherGroups.Text = "All other groups";
                // -1 separates "all other groups" from the positive group numbers stored in the
                // per-group items.
                this.mElementTSICopyToAllOtherGroups.Tag = -1;
                this.mElementTSICopyToAllOtherGroups.Click += mCopyToEvent;

                // The group count comes only from the items returned for an empty tree path.
                mGroupCount = GetGroupAmount(model.GetChildren(new TreePath()));

                // For example, a highest copyable GroupId of 3 gives Group 1 to Group 3 at
                // drop-down indices 0 to 2 and "All other groups" at index 3. Refresh and
                // ChangeLanguage depend on this order.
                for (Int32 i = 1; i <= mGroupCount; i++)
                {
                    ToolStripMenuItem toolStripMenuItem = new ToolStripMenuItem();
                    toolStripMenuItem.Name = "mElementTSICopyToGroup" + i.ToString();
                    toolStripMenuItem.Text = "Group " + i.ToString();
                    toolStripMenuItem.Tag = i;
                    toolStripMenuItem.Click += mCopyToEvent;

                    this.mElementTSICopyTo.DropDownItems.Add(toolStripMenuItem);
                }

                this.mElementTSICopyTo.DropDownItems.Add(this.mElementTSICopyToAllOtherGroups);

                //moving the copy to context element to the correct place in the contextMenu
                int index = this.Items.IndexOfKey("mElementTSISaveInPrintFormat");
                // IndexOfKey returns -1 when no item has that key, so in that case the sub-menu is
                // inserted at index 0.
                index++;
                this.Items.Insert(index, this.mElementTSICopyTo);

                // Localized strings replace the English default texts set above.
                ChangeLanguage(LanguageResources.Manager);
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Refreshing current context menu for one or more nodes.
        /// </summary>
        /// <param name="treeListView">SettingsDocumentTreeListView tree list view.</param>
        /// <param name="presenter">SettingsDocumentPresenter presenter.</param>
        public override void Refresh(SettingsDocumentTreeListView treeListView, SettingsDocumentPresenter presenter)
        {
            base.Refresh(treeListView, presenter);

            List<TreeNodeAdv> selectedNodes = new List<TreeNodeAdv>(treeListView.SelectedNodes);

            // Despite its name, this flag is true for any non-empty selection; more than one node
            // is flagged separately below.
            bool singleSelection = selectedNodes.Count > 0;
            bool isSettingSelected = false;
            bool isMultiSelection = selectedNodes.Count > 1;

            if (singleSelection)
            {
                SettingsDocumentItem selectedItem = selectedNodes[0].Tag as SettingsDocumentItem;
                ISetting setting = null;

                if (selectedItem != null)
                {
                    setting = selectedItem.Tag as ISetting;
                }
                if (setting != null)
                {
                    bool isEnabled = setting.Enabled;
                }
                else //it is no setting
                {
                    // The flag is set only when the node is not a setting, for example a group
                    // node. The copy sub-menu is therefore offered only for such nodes.
                    isSettingSelected = true;
                }
            }

            // The sub-menu is hidden for an empty selection, a multiple selection, or a selected
            // setting.
            if (!isSettingSelected || isMultiSelection || (!singleSelection))
            {
                this.mElementTSICopyTo.Available = false;
                return;
            }

            // Only the first selected element is checked, and it must be a Courier group that
            // allows copying.
            ACourierSettingsGroup sdGroup = treeListView.DataSelector.GetSelectedElements()[0] as ACourierSettingsGroup;
            if (sdGroup == null || !sdGroup.IsGroupAllowingCopy)
            {
                this.mElementTSICopyTo.Available = false;
            }
            else
            {
                // With zero or one group there is no other group to copy to.
                if (mGroupCount <= 1)
                {
                    this.mElementTSICopyTo.Available = false;
                    return;
                }

                this.mElementTSICopyTo.Available = true;

                this.mElementTSICopyToAllOtherGroups.Available = true;

                // With exactly two groups, "all other groups" would be the same as the single
                // other entry, so only that entry is shown.
                if (mGroupCount <= 2)
                {
                    this.mElementTSICopyToAllOtherGroups.Available = false;
                }

                // For example, with mGroupCount 3 and a selected GroupId of 2, index 1 is hidden
                // and Group 1 and Group 3 stay visible.
                for (Int32 i = 0; i < mGroupCount; i++)
                {
                    bool enabled = !(i + 1 == sdGroup.GroupId);
                    this.mElementTSICopyTo.DropDownItems[i].Available = enabled;
                }
            }
        }

        /// <summary>
        /// The number of setting groups: the highest group number among the copyable groups at
        /// the top of the document.
        /// </summary>
        private int GetGroupAmount(System.Collections.IEnumerable items)
        {
            // The highest GroupId is used, not the number of groups. Copyable groups with ids 1
            // and 4 give 4, so entries are created for groups 2 and 3 as well. Non-copyable items
            // are skipped, and an empty list gives 0.
            int amount = 0;
            foreach (object item in items)
            {
                SettingsDocumentBaseItem sdItem = item as SettingsDocumentBaseItem;
                ACourierSettingsGroup group = (sdItem == null) ? null : sdItem.Data as ACourierSettingsGroup;
                if (group != null && group.IsGroupAllowingCopy)
                {
                    amount = Math.Max(amount, group.GroupId);
                }
            }
            return amount;
        }

        /// <summary>
        /// Changes context according specified language.
        /// </summary>
        /// <param name="rm">IResourceManager interface provide string by specific language.</param>
        public override void ChangeLanguage(IResourceManager rm)
        {
            base.ChangeLanguage(rm);

            if (mElementTSICopyTo != null)
            {
                mElementTSICopyTo.Text = rm.GetString("CopyTo");
                mElementTSICopyToAllOtherGroups.Text = rm.GetString("AllOtherGroups");

                // The loop stops one short of the count because the last drop-down item is "All
                // other groups". Item i is labelled with the number i + 1.
                for (Int32 i = 0; i < mElementTSICopyTo.DropDownItems.Count - 1; i++)
                {
                    mElementTSICopyTo.DropDownItems[i].Text = rm.GetString("Group") + " " + (i + 1).ToString();
                }
            }
        }

        /// <summary>
        /// Check if the selection declares change relation between.
        /// </summary>
        /// <param name="elements">elements</param>
        /// <returns>IsSelectionRelated</returns>
        protected override bool IsSelectionRelated(ASettingElement[] elements)
        {
            // Only a selection of exactly two Courier settings can be related, with the angle and
            // the magnitude in either order; every other selection returns false.
            if (2 == elements.Length)
            {
                //check order courier setting elements
                ACourierSetting X1 = elements[0] as ACourierSetting;
                ACourierSetting X2 = elements[1] as ACourierSetting;

                if (null != X1 && null != X2)
                {
                    return ((ISetting.tagDataType.CourierDoubleValueAngle == X1.Type && ISetting.tagDataType.CourierDoubleValueMagnitude == X2.Type) ||
                          (ISetting.tagDataType.CourierDoubleValueMagnitude == X1.Type && ISetting.tagDataType.CourierDoubleValueAngle == X2.Type));
                }
            }

            return false;
        }

        public override void RunTask(SettingsDocumentContextParams contextParams)
        {
            // Parameters that are not Courier parameters go straight to the base class.
            CourierSettingsDocumentContextParams ccContextParams = contextParams as CourierSettingsDocumentContextParams;
            if (ccContextParams != null)
            {
                if (ccContextParams.ContextCommand == CourierSettingsDocumentContextParams.CourierContextCommand.cccPrepareGroupsSubMenu)
                {
                    // The model is expected as the first element of the parameter collection, as
                    // LoadData in the document supplies it.
                    SettingsDocumentModel sdModel = ccContextParams.ContextParamsCollection[0] as SettingsDocumentModel;
                    if (sdModel != null)
                    {
                        this.InitalizeCourierCopyingGroupsMenu(sdModel);
                    }
                }
            }

            // The base RunTask runs for every parameter, including after the Courier command has
            // been handled.
            base.RunTask(contextParams);
        }

        #endregion
    }
}
