/*
 * Represents a group node named after its settings group, whose state is aggregated from its child
 * nodes. UpdateValues and RemoveModifyFlag both recurse depth-first through Childrens.
 */
#region namespaces
using Studio.Data.Driver.File;
#endregion

namespace Studio.View.Module.Document
{
    public class SettingsDocumentGroupItem : SettingsDocumentBaseItem
    {
        #region internal members
        internal SettingsDocumentGroupItem(SettingsDocumentBaseItem parent, ASettingsGroup settingsGroup):
            base(parent, settingsGroup)
        {
            Name = Data.Name;
        }
        #endregion

        #region public overided methods
        /// <summary>
        /// Keeps the base index while at least one child's Tag, which must be an ASettingElement,
        /// is visible; an empty group or one with all children hidden gets 9.
        /// </summary>
        public override int IconIdx
        {
            get
            {
                //Parameter visible
                foreach (var item in Childrens)
                {
                    if (((ASettingElement)item.Tag).Visible)
                        return base.IconIdx;
                }
                return 9;
            }
            protected set
            {
                base.IconIdx = value;
            }
        }

        /// <summary>
        /// Refreshes each child first, then ORs the group's own modified flag with every child's;
        /// IsModifiedSilent only accumulates here.
        /// </summary>
        public override void UpdateValues()
        {
            if (Childrens.Count > 0)
            {
                var modifiedFlag = Data.IsModified;
                foreach (SettingsDocumentBaseItem child in Childrens)
                {
                    child.UpdateValues();
                    modifiedFlag |= child.IsModified;
                    IsModifiedSilent |= child.IsModifiedSilent;
                }
                Data.IsModified = modifiedFlag;
            }
        }
        #endregion

        #region public virtual methos
        /// <summary>
        /// Does not call ResetInitialValue on the group's element, and also clears IsModifiedSilent
        /// before recursing.
        /// </summary>
        public override void RemoveModifyFlag()
        {
            Data.IsModified = false;
            IsDescriptionModified = false;
            IsTemplateModified = false;
            IsModifiedSilent = false;
            foreach (SettingsDocumentBaseItem child in Childrens)
            {
                child.RemoveModifyFlag();
            }
        }
        #endregion
    }
}
