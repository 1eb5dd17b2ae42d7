/*
 * Turns a settings collection into a tree of group and setting items and serves that tree to a
 * tree view through ITreeModel. BuildModelData discards the old items and then walks each
 * top-level group recursively, creating every item with its parent item. Root groups go into
 * ItemList, and every setting item also goes into FlatItemList, plus InvisibleItemList when
 * hidden. GetChildren and IsLeaf answer the view's queries, with GetChildren dropping elements
 * that are not visible or that fail the filter rules in IsApplicable. ModifyItem, ForceUpdate and
 * ForceUpdateItem raise the events that tell the view to refresh.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Melrovex.Common;
using Melrovex.TLV.Tree;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.View.Module.Documents.SettingsDocumentFormatters;

namespace Studio.View.Module.Document
{
    /// <summary>
    /// Implement ITreeModel for the settings document view
    /// </summary>
    public class SettingsDocumentModel : ITreeModel
    {
        /// <summary>
        /// Holds only the root items, the top-level groups added by BuildModelData; nested items
        /// are read from each item's Childrens.
        /// </summary>
        private readonly List<SettingsDocumentBaseItem> mItemList = new List<SettingsDocumentBaseItem>();
        public List<SettingsDocumentBaseItem> ItemList => mItemList;

        /// <summary>
        /// Holds every setting (non-group) item at any depth, in build order; groups never appear
        /// here.
        /// </summary>
        private readonly List<SettingsDocumentItem> mFlatItemList = new List<SettingsDocumentItem>();
        internal List<SettingsDocumentItem> FlatItemList => mFlatItemList;

        /// <summary>
        /// A subset of the flat list: settings whose Visible was false when the model was built.
        /// </summary>
        internal List<SettingsDocumentItem> InvisibleItemList { get; set; } = new List<SettingsDocumentItem>();


        #region Model

        /// <summary>
        /// The constructor sets both formatter properties to the same object, and both are passed
        /// to each setting item created.
        /// </summary>
        protected ICellAddressFormatter mCellAddressFormatter { get; private set; }
        private ICellValueFormatter mCellValueFormatter { get; set; }

        #region Events

        #region DataChanged

        /// <summary>
        /// Events that notify UI.
        /// </summary>
        public event EventHandler<TreeModelEventArgs> NodesChanged;
        public event EventHandler<TreeModelEventArgs> NodesInserted;
        public event EventHandler<TreeModelEventArgs> NodesRemoved;
        public event EventHandler<TreePathEventArgs> StructureChanged;

        #endregion DataChanged

        #endregion Events

        #endregion Model

        #region Filters

        private readonly FiltersCollection mFilters = new FiltersCollection();
        public FiltersCollection Filters => mFilters;

        #region IsModified

        /// <summary>
        /// True when any root item whose element is visible and editable reports one of the four
        /// modification flags; this loop inspects only the items in mItemList.
        /// </summary>
        public bool IsModified
        {
            get
            {
                foreach (SettingsDocumentBaseItem item in mItemList)
                {
                    ISettingElement element = item.Tag as ISettingElement;
                    if (element.Visible && item.IsEditable == true )
                        if (item.IsModified || item.IsModifiedSilent || item.IsTemplateModified || item.IsDescriptionModified)
                            return true;
                }

                return false;
            }
        }

        #endregion IsModified

        #endregion Filters

        #region Constructors

        public SettingsDocumentModel(SettingsDocumentFormatter settingsDocumentFormatter)
        {
            mCellAddressFormatter = settingsDocumentFormatter;
            mCellValueFormatter = settingsDocumentFormatter;

            // Add filters that don't need configuration:
            // OnlyVisibleSettingElementsFilter ( A setting with "Visible" to False is never showed... )
            Filters.Add(new OnlyVisibleSettingElementsFilter());

            // Add filters that show only modified settings or only editable settings
            Filters.Add(new OnlyModifiedSettingsFilter("OnlyModifiedSettings"));
            Filters.Add(new OnlyEditableSettingsFilter("OnlyEditableSettings"));
        }

        #endregion Constructors


        #region Public methods

        #region Private Path methods

        private TreePath GetPathForItem(SettingsDocumentBaseItem item)
        {
            if (item == null)
                return TreePath.Empty;

            var stack = new Stack<object>();
            while (item != null)
            {
                stack.Push(item);
                item = item.Parent;
            }

            return new TreePath(stack.ToArray());
        }

        #endregion Private Path methods

        #region ITreeModel Members

        public IEnumerable GetChildren(TreePath treePath)
        {
            List<SettingsDocumentBaseItem> list = new List<SettingsDocumentBaseItem>();
            List<SettingsDocumentBaseItem> childs = null;

            // An empty path is the view asking for the root level, so the root list is used.
            if (treePath.FirstNode == null)
            {
                childs = mItemList;
            }
            else
            {
                SettingsDocumentBaseItem parentItem = treePath.LastNode as SettingsDocumentBaseItem;
                if (parentItem != null)
                {
                    childs = parentItem.Childrens;
                }
            }

            if (childs != null)
            {
                foreach (SettingsDocumentBaseItem child in childs)
                {
                    ISettingElement element = child.Tag as ISettingElement;
                    // Hidden elements are dropped and the filters are applied on every call, since
                    // a new list is built each time, so a filter change takes effect on the next
                    // query.
                    if (element.Visible && IsApplicable(element))
                        list.Add(child);
                }
            }

            return list;
        }

        private void UpdateValues()
        {
            foreach (SettingsDocumentBaseItem item in mItemList)
                item.UpdateValues();
        }

        /// <summary>
        /// Each tree is detached recursively before the three lists are cleared, so no item keeps
        /// parent or child references into the discarded tree.
        /// </summary>
        private void ClearModel()
        {
            foreach (SettingsDocumentBaseItem item in mItemList)
                ClearModel(item);
            mItemList.Clear();
            mFlatItemList.Clear();
            InvisibleItemList.Clear();
        }

        private void ClearModel(SettingsDocumentBaseItem item)
        {
            if (item == null) return;

            // Children are detached first, then the item's own links are cut.
            foreach (SettingsDocumentBaseItem child in item.Childrens)
                ClearModel(child);

            item.Parent = null;
            item.Childrens.Clear();
        }

        #region Tables

        private SettingsDocumentGroupItem CreateGroupItem(SettingsDocumentBaseItem parent, ASettingsGroup group)
        {
            return new SettingsDocumentGroupItem(parent, group);
        }

        /// <summary>
        /// Recursively creates a group item, then one item per child, choosing group or setting by
        /// IsGroup.
        /// </summary>
        private void PerformGroup(SettingsDocumentBaseItem parent, ASettingsGroup group)
        {
            if (group == null)
                return;

            SettingsDocumentGroupItem gi = CreateGroupItem(parent, group);
            // Only groups without a parent are added to the root list.
            if (parent == null)
                mItemList.Add(gi);
            for (int i = 0; i < group.Count; ++i)
            {
                ISettingElement se = group.GetChild(i);
                // A child that does not cast to the expected type becomes null and is skipped by
                // the null check at the top of PerformGroup or PerformCell.
                if (se.IsGroup == true)
                    PerformGroup(gi, se as ASettingsGroup);
                else
                    PerformCell(gi, se as ISetting);
            }
        }

        #endregion Tables

        #region Cells

        private void PerformCell(SettingsDocumentBaseItem parent, ISetting setting)
        {
            if (setting == null)
                return;

            SettingsDocumentItem item = CreateSettingItem(parent, setting);
            if (parent == null)
                mItemList.Add(item);
            // Every setting lands in the flat list, including hidden ones, which are also recorded
            // in InvisibleItemList.
            mFlatItemList.Add(item);
            if (!setting.Visible)
                InvisibleItemList.Add(item);
        }

        /// <summary>
        /// Virtual so a derived model can supply its own setting item type.
        /// </summary>
        protected virtual SettingsDocumentItem CreateSettingItem(SettingsDocumentBaseItem parent, ISetting setting)
        {
            return new SettingsDocumentItem(parent, setting, mCellAddressFormatter, mCellValueFormatter);
        }

        #endregion Cells

        #region ITreeModel Members

        /// <summary>
        /// This counts all children, including ones GetChildren would hide, so a group whose
        /// children are all filtered out still reports that it is not a leaf.
        /// </summary>
        public bool IsLeaf(TreePath treePath)
        {
            SettingsDocumentBaseItem bi = treePath.LastNode as SettingsDocumentBaseItem;
            if (bi == null) return true;

            return (bi.Childrens.Count == 0);
        }

        #endregion ITreeModel Members

        #endregion Private methods

        #region Interfaces

        /// <summary>
        /// Recreate the tree model.
        /// </summary>
        /// <param name="settingsCollection">Data source</param>
        public void BuildModelData(ISettingsCollection settingsCollection)
        {
            // The model is cleared before the null check, so a null collection leaves it empty.
            ClearModel();
            // Any exception during the build is swallowed, leaving the items built up to that
            // point in place.
            try
            {
                if (settingsCollection != null)
                {
                    for (int i = 0; i < settingsCollection.Count; ++i)
                    {
                        ISettingElement se = settingsCollection.GetChild(i);
                        // Top-level elements that are not groups are ignored.
                        if (se.IsGroup == true)
                            PerformGroup(null, se as ASettingsGroup);
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Notify UI that an item has been modified.
        /// </summary>
        public void ModifyItem(SettingsDocumentBaseItem item)
        {
            // NodesChanged is raised at the parent's path (empty for a root item), then
            // StructureChanged at the item's own path.
            if (NodesChanged != null)
                NodesChanged(this, new TreeModelEventArgs(GetPathForItem(item.Parent), new object[] { item }));
            if (StructureChanged != null)
                StructureChanged(this, new TreePathEventArgs(GetPathForItem(item)));
        }

        /// <summary>
        /// Remove modify flags of all items.
        /// </summary>
        public void RemoveAllModifyFlags()
        {
            foreach (SettingsDocumentBaseItem item in mItemList)
                item.RemoveModifyFlag();
        }

        /// <summary>
        /// Force update of settings tables
        /// </summary>
        internal void ForceUpdate()
        {
            // Values are refreshed before the event fires, and the event is built without a path.
            UpdateValues();
            if (StructureChanged != null)
                StructureChanged(this, new TreePathEventArgs());
        }

        /// <summary>
        /// Refresh item with init values.
        /// </summary>
        internal void ForceUpdateItem(SettingsDocumentBaseItem item)
        {
            item.UpdateValues();
            if (StructureChanged != null)
                StructureChanged(this, new TreePathEventArgs(GetPathForItem(item)));
        }

        #endregion Interfaces

        #endregion Public methods


        /// <summary>
        /// Returns true for a null element or an empty filter set. Otherwise non-configurable
        /// filters gate every element: all exclusive ones must pass, and if any non-exclusive ones
        /// exist, at least one must pass. Groups that clear this gate are shown. A setting must
        /// also pass every enabled configurable exclusive filter, and when any configurable
        /// non-exclusive filter is present, at least one enabled one must pass. For example, with
        /// one enabled configurable non-exclusive filter returning false, a setting is rejected
        /// while its group is still returned.
        /// </summary>
        private bool IsApplicable(ISettingElement element)
        {
            if (element == null)
                return true;

            if (Filters.Count <= 0)
                return true;

            bool isPositiveExclusive = true;
            bool isPositive = false;
            bool isNegativeExclusive = true;

            bool isNegative = false;
            bool hasNegative = false;
            bool I_know_what_I_m_doing = false;
            bool hasNonExclusiveFilters = false;
            foreach (IFilter f in Filters)
            {
                // Disabled configurable filters are never evaluated, but a disabled non-exclusive
                // one still sets hasNonExclusiveFilters.
                if (f.Configurable == true)
                {
                    if (f.Enabled == true)
                    {
                        if (f.IsExclusive)
                            isNegativeExclusive &= f.IsApplicable(element);
                        else
                        {
                            isNegative |= f.IsApplicable(element);
                            hasNegative = true;
                            hasNonExclusiveFilters = true;
                        }
                    }
                    else
                    {
                        if (!f.IsExclusive)
                            hasNonExclusiveFilters = true;
                    }
                }
                else
                {
                    if (f.IsExclusive)
                        isPositiveExclusive &= f.IsApplicable(element);
                    else
                    {
                        isPositive |= f.IsApplicable(element);
                        I_know_what_I_m_doing = true;
                    }
                }
            }

            if (!isPositiveExclusive || (I_know_what_I_m_doing&&!isPositive))
                return false;

            // Groups return here, so configurable filters only ever hide settings, not groups.
            if (element as ASettingsGroup != null)
                return true;

            return (isNegativeExclusive && ((hasNegative && isNegative)||!hasNonExclusiveFilters));
        }
    }
}
