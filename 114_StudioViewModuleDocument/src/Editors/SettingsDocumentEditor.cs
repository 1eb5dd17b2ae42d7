/*
 * Provides the shared editing logic behind settings document editors: subclasses implement
 * EditSelectedItem and call the protected Edit helpers. Each helper opens a modal dialog on the
 * current value, writes the result back only when the user presses OK, and reports whether the
 * text actually differs. After every accepted edit, description change or template tag,
 * IndicateValueChangesForAncestors walks up the group chain and recomputes each parent's modified
 * and template flags from its direct children, stopping at the first parent whose flags already
 * match. Template tagging recurses down through groups, so one call on a group can change many
 * settings and all their ancestors.
 */
using System;
using System.Windows.Forms;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.View.Module.Document.Dialogs;

using Studio.Data.Driver.Courier;
using Studio.View.Module.Document.Efficiency;

namespace Studio.View.Module.Document.Editors
{
    public abstract class SettingsDocumentEditor
    {
        /// <summary>
        /// Tells the caller how much of the view to redraw after an edit. The aliases share three
        /// integers, so RefreshView_All, TreeView and All all equal 1 and can be compared
        /// interchangeably, while visiblilityChangedRefresh (3) has no alias.
        /// </summary>
        public enum RefreshViewType
        {
            noSettingsRefresh = 0,
            allSettingsRefresh = 1,
            singleSettingRefresh = 2,
            visiblilityChangedRefresh = 3,
            // Names the Modbus settings editor uses
            RefreshView_NoAction = noSettingsRefresh,
            RefreshView_All = allSettingsRefresh,
            RefreshView_Value = singleSettingRefresh,
            // Names the Courier settings editor uses: nothing, the whole tree, the edited row
            NoRefresh = noSettingsRefresh,
            TreeView = allSettingsRefresh,
            ListView = singleSettingRefresh,
            // Names the IEC 103 settings editor uses: nothing, the edited row, the whole tree
            Not = noSettingsRefresh,
            None = noSettingsRefresh,
            Row = singleSettingRefresh,
            All = allSettingsRefresh
        }

        #region Fields (2)

        // The efficiency meter is used by the editors to help them understand when they should break.
        private MeterWatch mEfficiencyMeter;
        /// <summary>
        /// Window passed as owner to the value dialogs so they open modally over it; the
        /// description dialog is shown without it.
        /// </summary>
        private IWin32Window mOwner;

        #endregion Fields

        #region Properties (2)

        protected IWin32Window Owner
        {
           get
           {
              return mOwner;
           }
        }

        protected MeterWatch EfficiencyMeter
        {
            get
            {
                return mEfficiencyMeter;
            }
        }

        #endregion Properties

        #region Constructors (1)

        /// <summary>
        /// Each editor instance creates its own MeterWatch, which subclasses reach through
        /// EfficiencyMeter.
        /// </summary>
        public SettingsDocumentEditor(IWin32Window owner)
        {
            mEfficiencyMeter = new MeterWatch();
            mOwner = owner;
        }

        #endregion Constructors

        #region Public Methods (3)

        /// <summary>
        /// Implemented by each concrete editor; allowEmptyValue defaults to true, and the returned
        /// RefreshViewType tells the caller which part of the view must be redrawn.
        /// </summary>
        public abstract RefreshViewType EditSelectedItem(SettingsDocumentItem item, bool allowEmptyValue = true);

        /// <summary>
        /// This updates the template calibration status of the specified item.
        /// If the item is a group, all settings within it, including those in subgroups, are tagged.
        /// </summary>
        /// <param name="item"></param>
        /// <param name="setTemplate"></param>
        /// <returns></returns>
        public bool TagAsTemplate(SettingsDocumentBaseItem item, bool setTemplate)
        {
            bool changesMade = false;

            // A group is handled by recursion over its children, and every child is visited even
            // after one reports a change, so the whole subtree is tagged; the result is true if
            // any descendant changed. A group whose Childrens is null falls to the else branch and
            // changes only if it is also a SettingsDocumentItem.
            SettingsDocumentGroupItem groupItem = item as SettingsDocumentGroupItem;
            if (groupItem != null && groupItem.Childrens != null)
            {
                foreach (SettingsDocumentBaseItem child in groupItem.Childrens)
                {
                    if (TagAsTemplate(child, setTemplate))
                    {
                        changesMade = true;
                    }
                }
            }
            else
            {
                SettingsDocumentItem setting = item as SettingsDocumentItem;
                if (setting != null && TagSettingAsTemplate(setting, setTemplate))
                {
                    changesMade = true;
                }
            }
            return changesMade;
        }


        /// <summary>
        /// Tags a setting to be or to not be a template setting.
        /// Returns true if changes were made, else false.
        /// </summary>
        /// <param name="item"></param>
        /// <param name="setTemplate"></param>
        /// <returns></returns>
        private bool TagSettingAsTemplate(SettingsDocumentItem item, bool setTemplate)
        {
            // The setting is left alone, returning false, when it is not editable, its Tag is not
            // an ISettingElement, it is hidden, or it already has the requested template state;
            // the last check stops repeated tagging from flipping IsTemplateModified again.
            if (item.IsEditable == false)
            {
                return false;
            }
            ISettingElement settingElement = item.Tag as ISettingElement;
            if (settingElement == null)
            {
                return false;
            }
            if (settingElement.Visible == false)
            {
                return false;
            }
            if (setTemplate == settingElement.IsTemplate)  // No change
            {
                return false;
            }

            settingElement.IsTemplate = setTemplate;
            settingElement.IsModified = true;
            // Toggling means a round trip cancels out: a flag starting false becomes true when the
            // setting is tagged and false again when it is untagged, so only a net change stays
            // marked.
            settingElement.IsTemplateModified = !settingElement.IsTemplateModified; // If this is true, then make it false. If this is false, make it true.
            // Parents are refreshed after the child's flags are set, because their flags are
            // recomputed from the children's current values.
            IndicateValueChangesForAncestors(settingElement);
            return true;
        }

        /// <summary>
        /// Edits the description of currently selected item and updates the IsModified flag.
        /// </summary>
        /// <returns>true if  modified changes were made.</returns>
        public bool EditSelectedItemDescription(SettingsDocumentItem item)
        {
            bool isSettingModified = false;

            ISettingElement element = item.Tag as ISettingElement;
            if (element == null)
            {
                return false;
            }

            // Cancel leaves the description, the flags and the ancestors untouched and returns
            // false.
            using (PanelDescription panelDescription = new PanelDescription())
            {
                panelDescription.Value = element.Description;

                if (panelDescription.ShowDialog() == DialogResult.OK)
                {
                    string oldDescription = element.Description;

                    element.Description = panelDescription.Value;
                    // IsDescriptionModified is set whenever OK is pressed, even if the text is
                    // unchanged; only the return value tells a real change apart.
                    item.IsDescriptionModified = true;
                    isSettingModified = IndicateDescriptionChanges(element, oldDescription);
                    IndicateValueChangesForAncestors(element);
                }
            }
            return isSettingModified;
        }

        private bool IndicateDescriptionChanges(ISettingElement element, string oldDescription)
        {
            if (element == null)
            {
                return false;
            }
            bool changesMade = false;
            // Null and empty count as the same description: old null with new empty is no change,
            // while old "A" with new null is a change because Equals against null is false.
            // IsModified is only raised here, never cleared.
            if (string.IsNullOrEmpty(oldDescription))
            {
                if (!string.IsNullOrEmpty(element.Description))
                {
                    changesMade = true;   // They were not the same.
                }
            }
            else if (!oldDescription.Equals(element.Description))
            {
                changesMade = true;  // They were not the same.
            }
            if (changesMade == true && element.IsModified == false)
            {
                element.IsModified = true;
            }

            return changesMade;
        }
        #endregion Public Methods

        #region Protected Methods (8)

        /// <summary>
        /// The limit comes from MaxValue when it parses to a positive number. Otherwise the current
        /// value's length is used, and if that is also zero the limit is 20. For example, MaxValue
        /// "abc" with value "hello" gives 5, and both empty gives 20.
        /// </summary>
        protected bool EditString(ISetting setting)
        {
            // For some reason Courier settings do not always have a MaxValue.
            int maxValue = 0;

            Int32.TryParse(setting.MaxValue, out maxValue);

            if (maxValue <= 0)
            {
                maxValue = setting.Value.Length;
            }

            if (maxValue <= 0)
            {
                maxValue = 20;
            }

            return EditLimitedString(setting, maxValue);
        }

        protected bool EditLimitedString(ISetting setting, int limit)
        {
            bool isModified = false;
            string oldString = setting.Value;

            using (DialogString dialogString = new DialogString(setting.Name, setting.Value, limit))
            {
                // For Courier settings we have additional checks and requirements.
                if (setting is ACourierSetting)
                {
                    // The first characters of MinValue and MaxValue become the lowest and highest
                    // allowed characters; an empty bound leaves that limit unset here.
                    dialogString.LimitCharsToCourierChars = true;

                    if (!string.IsNullOrEmpty(setting.MinValue))
                    {
                        dialogString.MinChar = setting.MinValue[0];
                    }

                    if (!string.IsNullOrEmpty(setting.MaxValue))
                    {
                        dialogString.MaxChar = setting.MaxValue[0];
                    }    
                }

                // The setting is written only on OK; Cancel returns false without touching the
                // setting or its ancestors. This and the other Edit helpers do not set the
                // setting's own IsModified flag; they only report the change through the return
                // value.
                dialogString.ShowDialog(mOwner);
                if (dialogString.DialogResult == DialogResult.OK)
                {
                    setting.Value = dialogString.NewString;
                    // Ordinal, case-sensitive comparison, so a change only in case or spacing
                    // still counts as a modification.
                    isModified = !oldString.Equals(setting.Value);
                    // Ancestors are refreshed on any OK, even when the value is unchanged; their
                    // flags are rewritten only if the recomputed values differ.
                    IndicateValueChangesForAncestors(setting);
                }
            }

            return isModified;
        }

        protected bool EditIndex(ISetting setting)
        {
            bool isModified = false;
            string oldSetting = setting.Value;

            // Same OK-only write-back as EditLimitedString, with the new value chosen from the
            // setting's IndexStrings.
            using (DialogSetting dialogSetting = new DialogSetting(setting.Name, setting.Value, setting.IndexStrings))
            {
                dialogSetting.ShowDialog(mOwner);
                if (dialogSetting.DialogResult == DialogResult.OK)
                {
                    setting.Value = dialogSetting.NewSetting;
                    isModified = !oldSetting.Equals(setting.Value);
                    IndicateValueChangesForAncestors(setting);
                }
            }

            return isModified;
        }

        /// <summary>
        /// Virtual so an editor can replace the flags dialog; IndexStrings and MinValue are passed
        /// to the dialog along with the current value.
        /// </summary>
        protected virtual bool EditBinaryFlags(ISetting setting)
        {
            bool isModified = false;
            string oldValue = setting.Value;

            using (DialogValue dialogValue = new DialogValue(setting.Name, setting.Value, setting.IndexStrings, setting.MinValue))
            {
                dialogValue.ShowDialog(mOwner);
                if (dialogValue.DialogResult == DialogResult.OK)
                {
                    setting.Value = dialogValue.NewValue;
                    isModified = !oldValue.Equals(setting.Value);
                    IndicateValueChangesForAncestors(setting);
                }
            }

            return isModified;
        }

        protected bool EditIec870Td(ISetting setting)
        {
            bool isModified = false;
            string oldDate = setting.Value;

            using (DialogDate dialogDate = new DialogDate(setting.Name, setting.Value))
            {
                dialogDate.ShowDialog(mOwner);
                if (dialogDate.DialogResult == DialogResult.OK)
                {
                    setting.Value = dialogDate.StringDate;
                    isModified = !oldDate.Equals(setting.Value);
                    IndicateValueChangesForAncestors(setting);
                }

            }

            return isModified;
        }

        protected bool EditMillisecTc(ISetting setting)
        {
            bool isModified = false;
            string oldTime = setting.Value;

            using (DialogTime dialogTime = new DialogTime(setting.Name, setting.Value))
            {
                dialogTime.ShowDialog(mOwner);
                if (dialogTime.DialogResult == DialogResult.OK)
                {
                    setting.Value = dialogTime.StringTime;
                    isModified = !oldTime.Equals(setting.Value);
                    IndicateValueChangesForAncestors(setting);
                }
            }

            return isModified;
        }

        /// <summary>
        /// MinValue, MaxValue and StepSize go to the numeric dialog as strings, with an empty sixth
        /// argument and showFour passed straight through.
        /// </summary>
        protected bool EditNumeric(ISetting setting, bool showFour)
        {
            bool isModified = false;
            string oldValue = setting.Value;

            using (DialogNumeric dialogNumeric = new DialogNumeric(setting.Name, setting.Value, setting.MinValue, setting.MaxValue, setting.StepSize, string.Empty, showFour))
            {
                dialogNumeric.ShowDialog(mOwner);
                if (dialogNumeric.DialogResult == DialogResult.OK)
                {
                    setting.Value = dialogNumeric.NewValue;
                    isModified = !oldValue.Equals(setting.Value);
                    IndicateValueChangesForAncestors(setting);
                }
            }

            return isModified;
        }

        /// <summary>
        /// Marks the setting modified only when IsValueChange sees a difference. It never clears
        /// IsModified, and a null setting or a null value returns false before any comparison.
        /// </summary>
        protected bool IndicateValueChanges(ISetting setting, string oldValue)
        {
            if (setting == null || setting.Value == null)
            {
                return false;
            }
            if (!IsValueChange(setting, oldValue))  // Have the values changed?
            {
                return false;
            }

            setting.IsModified = true;

            return true;
        }

        /// <summary>
        /// Recomputes the parent's three flags from its direct children only, and recurses upward
        /// only when at least one flag changed. Propagation therefore stops at the first ancestor
        /// that is already consistent, or at a parent that is not an ASettingsGroup. For example,
        /// untagging the only template child clears the parent's IsTemplate, which may then clear
        /// the grandparent's.
        /// </summary>
        public void IndicateValueChangesForAncestors(ISettingElement setting)
        {
            ASettingsGroup parent = setting.Parent as ASettingsGroup;
            if (parent == null)
            {
                return;
            }

            bool parentIsModified = GroupContainsModifiedElement(parent);
            bool parentIsTemplate = GroupContainsTemplateElement(parent);
            bool parentIsTemplateModified = GroupContainsModifiedTemplateElement(parent);
            if (parent.IsModified != parentIsModified
                || parent.IsTemplate != parentIsTemplate
                || parent.IsTemplateModified != parentIsTemplateModified)
            {
                parent.IsModified = parentIsModified;
                parent.IsTemplate = parentIsTemplate;
                parent.IsTemplateModified = parentIsTemplateModified;
                IndicateValueChangesForAncestors(parent);
            }
        }

        /// <summary>
        /// Both template scans look only at children that cast to ISetting and return on the first
        /// match; GroupContainsModifiedElement also counts ISettingsCollection children.
        /// </summary>
        private bool GroupContainsTemplateElement(ASettingsGroup group)
        {
            for (int i = 0; i < group.Count; i++)
            {
                ISetting setting = group.GetChild(i) as ISetting;
                if (setting != null)
                {
                    if (setting.IsTemplate)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        private bool GroupContainsModifiedTemplateElement(ASettingsGroup group)
        {
            for (int i = 0; i < group.Count; i++)
            {
                ISetting setting = group.GetChild(i) as ISetting;
                if (setting != null)
                {
                    if (setting.IsTemplateModified)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Checks ISetting.Modified rather than IsModified, and also accepts a modified
        /// ISettingsCollection child, so a nested collection's modified state reaches this group.
        /// </summary>
        private bool GroupContainsModifiedElement(ASettingsGroup group)
        {
            for (int i = 0; i < group.Count; i++)
            {
                ISetting setting = group.GetChild(i) as ISetting;
                if (setting != null)
                {
                    if (setting.Modified)
                    {
                        return true;
                    }
                }
                ISettingsCollection settingCollection = group.GetChild(i) as ISettingsCollection;
                if (settingCollection != null)
                {
                    if (settingCollection.IsModified)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Virtual so an editor can apply its own rule. A noType setting never counts as changed;
        /// otherwise only the current value is trimmed, so old "5" against new " 5 " is no change.
        /// </summary>
        virtual protected bool IsValueChange(ISetting setting, string oldValue)
        {
            if (setting.Type == ISetting.tagDataType.noType)
            {
                return false;
            }
            return !setting.Value.Trim().Equals(oldValue);
        }
        #endregion Protected Methods
    }
}
