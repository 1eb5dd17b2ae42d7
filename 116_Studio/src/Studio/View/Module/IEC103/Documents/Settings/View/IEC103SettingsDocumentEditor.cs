/*
 * Edits one IEC103 setting by opening a modal dialog chosen from the setting's numeric type code
 * and writing the confirmed value back. EditSelectedItem takes the setting from the item's Tag,
 * and EditSelectedSetting dispatches on the code. Each Edit helper shows its dialog, compares the
 * old and new values to report a change, and calls IndicateValueChangesForAncestors. The returned
 * RefreshViewType tells the caller whether to redraw nothing, one row or the whole view. Only
 * EditIec103Index sets the two mIsLogicVisible flags that EditLogic and EditLogicDNP read, so
 * those flags stay false until an index edit has set them.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Melrovex.Globalization;
using IEC103DotNetDriver.File.Iec103;
using IEC103DotNetDriver.File.Iec103.TypedSettings;
using Studio.Data.Driver;
using Studio.Data.Model.Configuration;
using Studio.MsgBox;
using Studio.View.Module.Document;
using Studio.View.Module.Document.Dialogs;
using Studio.View.Module.Document.Editors;
using Studio.View.Module.IEC103.Documents.Dialogs;

namespace Studio.View.Module.IEC103.Documents.Settings.View
{
    public partial class IEC103SettingsDocumentEditor : SettingsDocumentEditor
    {
        /// <summary>
        /// Kept as the IEC103-specific type so GetSettingById and ShowUnmanagedModalWindow can be
        /// reached. The same object is also handed to the base constructor.
        /// </summary>
        private IEC103SettingsDocument mSettingsDocument;
        /// <summary>
        /// Two flags written by EditIec103Index when one of two specific setting addresses is
        /// confirmed. Each flag holds whether that setting's value is "1", and both start false.
        /// </summary>
        private bool[] mIsLogicVisible = new bool[2];

        private bool IsLogicVisible
        {
            // True only when both flags are set. For example, flags true and false give false, so
            // the logic editors skip ReloadListBoxPossibleConfig.
            get { return this.mIsLogicVisible[0] && this.mIsLogicVisible[1]; }
        }

        public IEC103SettingsDocumentEditor(IEC103SettingsDocument settingsDocument) : base(settingsDocument)
        {
            this.mSettingsDocument = settingsDocument;
        }

        public override RefreshViewType EditSelectedItem(SettingsDocumentItem sdItem, bool allowEmptyValue = true)
        {
            // An item whose Tag is null or is not an ISetting is ignored and reports
            // RefreshViewType.Not.
            ISetting setting = sdItem.Tag as ISetting;
            if (setting == null) return RefreshViewType.Not;
            return this.EditSelectedSetting(setting, allowEmptyValue);
        }

        protected RefreshViewType EditSelectedSetting(ISetting setting, bool allowEmptyValue = true)
        {
            if (setting == null) return RefreshViewType.Not;
            // Disabled settings are never opened, whatever their type code.
            if (!setting.Enabled) return RefreshViewType.Not;

            RefreshViewType refreshViewType = RefreshViewType.Not;
            // The finally block below stops this timing on every exit path, including the return
            // from inside the default branch.
            EfficiencyMeter.MeterStartNew("EditSelectedSetting(): Starting");
            try
            {
                // Dispatches on the numeric value of setting.Type. Codes 34 to 38 report All and
                // the other editors report Row, in each case only when the helper says the value
                // changed. Case order does not affect matching, so 40 appearing before 39 has no
                // effect.
                switch ((int)setting.Type)
                {
                    case 30:
                        if (this.EditIec103Date(setting)) refreshViewType = RefreshViewType.Row;
                        break;
                    case 31:
                        if (this.EditIec103Time(setting)) refreshViewType = RefreshViewType.Row;
                        break;
                    case 32:
                        if (this.EditIpAddress(setting)) refreshViewType = RefreshViewType.Row;
                        break;
                    case 33:
                        if (this.EditIec103NumericUnit(setting)) refreshViewType = RefreshViewType.Row;
                        break;
                    case 34:
                        if (this.EditIec103Index(setting)) refreshViewType = RefreshViewType.All;
                        break;
                    case 35:
                        if (this.EditConfigTab(setting,allowEmptyValue)) refreshViewType = RefreshViewType.All;
                        break;
                    case 36:
                        if (this.EditLogic(setting,allowEmptyValue)) refreshViewType = RefreshViewType.All;
                        break;
                    case 37:
                        if (this.EditLogicOred(setting,allowEmptyValue)) refreshViewType = RefreshViewType.All;
                        break;
                    case 38:
                        if (this.EditLogicDNP(setting)) refreshViewType = RefreshViewType.All;
                        break;
                    case 40:
                        if (this.EditBinaryFlags(setting)) refreshViewType = RefreshViewType.Row;
                        break;
                    case 39:
                        // Code 39 opens no editor; it only shows an information message and leaves
                        // the refresh at Not.
                        StudioMessageBox.Show(this.Owner, LanguageResources.GetString("ResetingOnlyForThisValue"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        break;
                    case 41:
                        // Any exception from the padded-string editor, such as one raised while
                        // computing its limit, becomes an error message and leaves the refresh at
                        // Not.
                        try
                        {
                            // Pads with a space character up to the limit worked out in
                            // EditIEC103StringPadded.
                            if (this.EditIEC103StringPadded(setting, ' ')) refreshViewType = RefreshViewType.Row;
                        }

                        catch (Exception)
                        {
                            StudioMessageBox.Show(Owner, LanguageResources.GetString("CannotChangeDescription"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                        break;
                    default:
                        // Enabled was already checked at the top, so in practice only Visible
                        // filters unknown type codes here.
                        if (setting.Visible && setting.Enabled)
                        {
                            string previousValue = setting.Value;
                            // The document's handler runs on a BackgroundWorker thread, and this
                            // method does not wait for it before continuing.
                            BackgroundWorker bgw = new BackgroundWorker();
                            bgw.DoWork += mSettingsDocument.ShowUnmanagedModalWindow;
                            bgw.RunWorkerAsync();
                            // The value is cleared straight after the worker starts, and the
                            // change is reported against the value saved before clearing.
                            setting.Value = string.Empty;
                            IndicateValueChanges(setting, previousValue);
                            // Reports All whenever this branch runs, even if the previous value
                            // was already empty.
                            refreshViewType = RefreshViewType.All;
                        }
                        // Returns the refresh type set above, which stays Not when the setting was
                        // not edited.
                        return refreshViewType;
                }
            }
            finally
            {
                EfficiencyMeter.MeterStop("Called EditSelectedSetting(...)");
            }

            // Reached by every case except default, which returns from inside the try; the finally
            // block has already run by this point.
            return refreshViewType;
        }

        protected bool EditIec103Index(ISetting setting)
        {
            bool result = false;
            string oldValue = setting.Value;
            int idx = 0;
            // If the value does not parse, TryParse leaves idx at 0, so the dialog opens on the
            // first index.
            Int32.TryParse(setting.Value, out idx);
            using (DialogSetting dlg = new DialogSetting(setting.Name, setting.ValuePresentation, idx, setting.IndexStrings))
            {
                // Timing is paused while the dialog is open and resumed after it closes; most
                // helpers below follow the same pattern.
                EfficiencyMeter.MeterStop("EditIec103Index()");

                dlg.ShowDialog(this.Owner);

                EfficiencyMeter.MeterStart("EditIec103Index()");

                if (dlg.DialogResult == DialogResult.OK)
                {
                    // Only an AIec103Setting can be checked for blocking. For any other setting,
                    // an OK result is discarded and false is returned.
                    if (!(setting is AIec103Setting iecSetting))
                        return false;

                    // If the new index is refused, the value is left unchanged and the result
                    // stays false. A warning is shown only when BlockedCellNumber resolves to a
                    // setting.
                    if (!iecSetting.CanBeValueChanged(dlg.NewSetting))
                    {
                        int blockedCellNumber = iecSetting.BlockedCellNumber;
                        ISetting blockedSetting = this.mSettingsDocument.GetSettingById(blockedCellNumber);
                        if (blockedSetting != null)
                        {
                            // The blocking setting's address is shown as column.row, each padded
                            // to three digits, followed by its parent's name and its trimmed name.
                            // For example, column 5 and row 12 give "005.012".
                            string newText = string.Format(LanguageResources.GetString("GroupCannotBeDesactivatedBecausIsBeingUsedByFirstChangeThisSetting"), setting.Name,
                                string.Format("{0:D3}.{1:D3} {2} {3}", blockedSetting.Column, blockedSetting.Row, blockedSetting.Parent.Name, blockedSetting.Name.Trim()));
                            StudioMessageBox.Show(Owner, newText, LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        }
                    }
                    else
                    {
                        // Written only after CanBeValueChanged accepts the choice. The comparison
                        // reads the value back through the setter, so what is compared is what the
                        // setting actually stored.
                        setting.Value = dlg.NewSetting;
                        string newValue = setting.Value;
                        result = (!oldValue.Equals(newValue));
                        EfficiencyMeter.MeterLog("EditIec103Index(): value changed");

                        IndicateValueChangesForAncestors(setting);

                        // Confirming either of these two addresses updates one visibility flag,
                        // even when the value did not change. The logic editors read the flags the
                        // next time they open.
                        if (setting.Column == 56 && setting.Row == 17)
                        {
                            this.mIsLogicVisible[0] = (setting.Value.Equals("1"));
                        }
                        else if (setting.Column == 31 && setting.Row == 99)
                        {
                            this.mIsLogicVisible[1] = (setting.Value.Equals("1"));
                        }
                    }
                }
            }
            return result;
        }

        protected bool EditIec103Date(ISetting setting)
        {
            bool result = false;
            string oldValue = setting.Value;
            using (DialogDateForIec103 dlg = new DialogDateForIec103(setting.Name, setting.Value))
            {
                EfficiencyMeter.MeterStop("EditIec103Date()");

                dlg.ShowDialog(this.Owner);

                EfficiencyMeter.MeterStart("EditIec103Date()");

                if (dlg.DialogResult == DialogResult.OK)
                {
                    // On OK, ancestors are notified even when the date is unchanged, but the
                    // method then returns false.
                    setting.Value = dlg.StringDate;
                    string newValue = setting.Value;
                    result = (!oldValue.Equals(newValue));
                    EfficiencyMeter.MeterLog("EditIec103Date(): Value changed");
                    IndicateValueChangesForAncestors(setting);
                }
            }
            return result;
        }

        protected bool EditIec103Time(ISetting setting)
        {
            bool result = false;
            string oldValue = setting.Value;
            using (DialogTimeForIec103 dlg = new DialogTimeForIec103(setting.Name, setting.Value))
            {
                EfficiencyMeter.MeterStop("EditIec103Time()");

                dlg.ShowDialog(this.Owner);

                EfficiencyMeter.MeterStart("EditIec103Time()");

                if (dlg.DialogResult == DialogResult.OK)
                {
                    // Same pattern as the date editor: the value is written on OK, and the result
                    // is true only if the stored string differs from the old one.
                    setting.Value = dlg.StringTime;
                    string newValue = setting.Value;
                    result = (!oldValue.Equals(newValue));
                    EfficiencyMeter.MeterLog("EditIec103Time(): Value changed");
                    IndicateValueChangesForAncestors(setting);
                }
            }
            return result;
        }


        protected bool EditIec103NumericUnit(ISetting setting)
        {
            bool result = false;

            var oldValue = setting.Value;
            var iecSetting = setting as AIec103Setting;
            var dpAnalogSetting = setting as Iec103DpAnalogSetting;

            // Blocking is offered only for an AIec103Setting whose CanBlock is true; other
            // settings get a dialog without the block option.
            var isBlockedCangeable = iecSetting != null && iecSetting.CanBlock;
            // For a currently blocked value, the dialog starts from the dp-analog setting's
            // PreviousValue unless that text is the localized "Blocked" label. Otherwise it starts
            // from MinValue, so the dialog never opens on the blocked text itself.
            if (iecSetting != null && isBlockedCangeable && iecSetting.ValueBlocked)
            {
                if (dpAnalogSetting != null && dpAnalogSetting.PreviousValue.Trim() != LanguageResources.GetString("Blocked"))
                {
                    oldValue = dpAnalogSetting.PreviousValue;
                }
                else
                {
                    oldValue = setting.MinValue;
                }
            }

            // Commas in the unit are replaced by dots before it is passed to the dialog. A null or
            // empty unit is passed unchanged, which avoids calling Replace on null.
            using (DialogNumericForIec103 dlg = new DialogNumericForIec103(setting.Name, oldValue, setting.MinValue, setting.MaxValue, setting.StepSize, string.IsNullOrEmpty(setting.Unit) ? setting.Unit : setting.Unit.Replace(',', '.'), isBlockedCangeable, setting.IsUnitSymbol))
            {
                if (iecSetting != null)
                {
                    dlg.ValueBlocked = iecSetting.ValueBlocked;
                }
                EfficiencyMeter.MeterStop("EditIec103NumericUnit()");

                dlg.ShowDialog(this.Owner);

                EfficiencyMeter.MeterStart("EditIec103NumericUnit()");

                if (dlg.DialogResult == DialogResult.OK)
                {
                    if (iecSetting != null)
                    {
                        // Records whether the blocked state changed; an unblocked result below
                        // adds the value comparison to this.
                        result = (!(iecSetting.ValueBlocked == dlg.ValueBlocked));
                        iecSetting.ValueBlocked = dlg.ValueBlocked;
                    }

                    // A blocked result leaves setting.Value untouched, so only the new block state
                    // is stored.
                    if (!dlg.ValueBlocked)
                    {
                        // Short-circuits when the block state already changed. Otherwise it
                        // compares trimmed strings, so values that differ only in surrounding
                        // spaces, such as "5 " and "5", count as unchanged.
                        result = result || (!setting.Value.Trim().Equals(dlg.NewValue.Trim()));
                        setting.Value = dlg.NewValue;
                        if (dpAnalogSetting != null)
                        {
                            // Records the last unblocked value so that a later edit of a blocked
                            // value can start the dialog from it.
                            dpAnalogSetting.PreviousValue = setting.Value;
                        }
                    }

                    EfficiencyMeter.MeterLog("EditIec103NumericUnit(): Value changed");
                    IndicateValueChangesForAncestors(setting);
                }
            }

            return result;
        }

        protected bool EditConfigTab(ISetting setting, bool allowEmptyValue = true)
        {
            bool result = false;
            string oldValue = setting.Value;
            AIec103Setting configTabSetting = setting as AIec103Setting;
            // Settings other than AIec103Setting cannot be edited here and report no change.
            if (configTabSetting == null) return false;

            DialogConfigTab dlgEmpty = null;
            try
            {
                // Any exception while building the dialog makes the method report no change, with
                // no message shown.
                dlgEmpty = new DialogConfigTab(setting.Name, configTabSetting.IndexStrings_AsPossibleLogicItems());
            }
            catch (Exception)
            {
                return false;
            }

            // When allowEmptyValue is false, the dialog is told to refuse an empty selection.
            if (!allowEmptyValue)
                dlgEmpty.DisallowEmptyValue();

            dlgEmpty.SelectedIndexes = configTabSetting.ValueByIndex;
            EfficiencyMeter.MeterStop("EditConfigTab()");

            dlgEmpty.ShowDialog(Owner);

            EfficiencyMeter.MeterStart("EditConfigTab()");
            if (dlgEmpty.DialogResult == DialogResult.OK)
            {
                // SequenceEqual is order-sensitive, so the same indexes in a different order count
                // as a change. The comparison runs before the new indexes are assigned on the next
                // line.
                result = (!dlgEmpty.SelectedIndexes.SequenceEqual(configTabSetting.ValueByIndex));
                configTabSetting.ValueByIndex = dlgEmpty.SelectedIndexes;
                EfficiencyMeter.MeterLog("EditIec103NumericUnit(): Value changed");
                IndicateValueChangesForAncestors(setting);
            }
            // Disposed on both the OK path and the cancel path.
            dlgEmpty.Dispose();
            return result;
        }

        protected bool EditLogicOred(ISetting setting, bool allowEmptyValue = true)
        {
            bool result = false;
            string oldValue = setting.Value;
            AIec103Setting logicOredSetting = setting as AIec103Setting;
            if (logicOredSetting == null) return false;

            DialogLogicOred dlgEmpty = null;
            try
            {
                // Convert.ToInt32 throws on non-numeric MaxValue text. The catch below turns that
                // into a silent false.
                dlgEmpty = new DialogLogicOred(setting.Name, logicOredSetting.IndexStrings_AsPossibleLogicItems(),
                    Convert.ToInt32(setting.MaxValue));
            }
            catch (Exception)
            {
                return false;
            }

            if (!allowEmptyValue)
                dlgEmpty.DisallowEmptyValue();

            dlgEmpty.SelectedIndexes = logicOredSetting.ValueByIndex;
            EfficiencyMeter.MeterStop("EditLogicOred()");

            dlgEmpty.ShowDialog(Owner);

            EfficiencyMeter.MeterStart("EditLogicOred()");
            if (dlgEmpty.DialogResult == DialogResult.OK)
            {
                result = (!dlgEmpty.SelectedIndexes.SequenceEqual(logicOredSetting.ValueByIndex));
                logicOredSetting.ValueByIndex = dlgEmpty.SelectedIndexes;
                EfficiencyMeter.MeterLog("EditLogicOred(): Value changed");
                IndicateValueChangesForAncestors(setting);
            }
            dlgEmpty.Dispose();
            return result;
        }

        protected bool EditLogic(ISetting setting, bool allowEmptyValue = true)
        {
            bool result = false;
            string oldValue = setting.Value;
            AIec103Setting logicSetting = setting as AIec103Setting;
            if (logicSetting == null) return false;

            DialogLogic dlgEmpty = null;
            try
            {
                dlgEmpty = new DialogLogic(setting.Name, logicSetting.IndexStrings_AsPossibleLogicItems(),
                    Convert.ToInt32(setting.MaxValue));

                // The possible-items list is reloaded only when both visibility flags set by
                // EditIec103Index are true.
                if (this.IsLogicVisible)
                    dlgEmpty.ReloadListBoxPossibleConfig(this.IsLogicVisible);
            }
            catch (Exception)
            {
                return false;
            }

            if (!allowEmptyValue)
                dlgEmpty.DisallowEmptyValue();

            // Preloads the dialog with the setting's current logic items so the user edits the
            // existing expression.
            dlgEmpty.SetSelectedLogicItemsList(logicSetting.ValueByLogicItemList);
            EfficiencyMeter.MeterStop("EditLogic()");

            dlgEmpty.ShowDialog(Owner);

            EfficiencyMeter.MeterStart("EditLogic()");
            if (dlgEmpty.DialogResult == DialogResult.OK)
            {
                var LogicItemList = dlgEmpty.GetSelectedLogicItemsList();
                // Each item is flattened to an array of Idx, Operator and LClass so that
                // IsLogicValueModified can compare the new list with the stored value. That
                // comparison runs before the new list is assigned.
                List<int[]> arrList = new List<int[]>();
                for (int i = 0; i < LogicItemList.Count; i++)
                {
                    arrList.Add(new int[] { LogicItemList[i].Idx, (int)LogicItemList[i].Operator, (int)LogicItemList[i].LClass });
                }
                result = logicSetting.IsLogicValueModified(arrList);
                logicSetting.ValueByLogicItemList = LogicItemList;


                EfficiencyMeter.MeterLog("EditLogic(): Value changed");
                IndicateValueChangesForAncestors(setting);
            }
            dlgEmpty.Dispose();
            return result;
        }

        protected bool EditLogicDNP(ISetting setting)
        {
            bool result = false;
            string oldValue = setting.Value;
            AIec103Setting logicSetting = setting as AIec103Setting;
            if (logicSetting == null) return false;

            DialogLogicDNP dlgEmpty = null;
            try
            {
                // Unlike EditLogic, this also passes IndexStrings. It has no allowEmptyValue
                // parameter and never calls DisallowEmptyValue.
                dlgEmpty = new DialogLogicDNP(setting.Name, logicSetting.IndexStrings_AsPossibleLogicItems(),
                    Convert.ToInt32(logicSetting.MaxValue), logicSetting.IndexStrings);

                if (this.IsLogicVisible)
                    dlgEmpty.ReloadListBoxPossibleConfig(this.IsLogicVisible);
            }
            catch (Exception)
            {
                return false;
            }

            dlgEmpty.SetSelectedLogicItemsList(logicSetting.ValueByLogicItemList);
            EfficiencyMeter.MeterStop("EditLogicDNP()");

            dlgEmpty.ShowDialog(Owner);

            EfficiencyMeter.MeterStart("EditLogicDNP()");
            if (dlgEmpty.DialogResult == DialogResult.OK)
            {
                var LogicItemList = dlgEmpty.GetSelectedLogicItemsList();
                List<int[]> arrList = new List<int[]>();
                for (int i = 0; i < LogicItemList.Count; i++)
                {
                    arrList.Add(new int[] { LogicItemList[i].Idx, (int)LogicItemList[i].Operator, (int)LogicItemList[i].LClass });
                }
                // Same change check as EditLogic: the new list is flattened and compared before it
                // replaces the stored list.
                result = logicSetting.IsLogicValueModified(arrList);
                logicSetting.ValueByLogicItemList = LogicItemList;

                EfficiencyMeter.MeterLog("EditLogicDNP(): Value changed");
                IndicateValueChangesForAncestors(setting);
            }
            dlgEmpty.Dispose();
            return result;
        }

        protected bool EditIEC103StringPadded(ISetting setting, char paddingChar)
        {
            string oldValue = setting.Value;
            int limit = 0;
            // The limit comes from MaxValue when that parses to a positive number, otherwise from
            // the current value's length, otherwise 20. For example, MaxValue "abc" with Value
            // "Feeder" gives 6, and both empty gives 20.
            int.TryParse(setting.MaxValue, out limit);
            if (limit <= 0) { limit = setting.Value.Length; }
            if (limit <= 0) { limit = 20; }

            return EditIEC103LimitedStringPadded(setting, limit, paddingChar);
        }

        protected bool EditIEC103LimitedStringPadded(ISetting setting, int limit, char paddingChar)
        {
            bool result = false;
            string oldValue = setting.Value;
            // Unlike most other helpers, no EfficiencyMeter pause and resume surrounds this
            // dialog.
            using (DialogString dlg = new DialogString(setting.Name, setting.Value, limit, paddingChar, true))
            {
                dlg.ShowDialog(Owner);
                if (dlg.DialogResult == DialogResult.OK)
                {
                    // Stores the dialog's padded string, so padding characters become part of the
                    // value and of the comparison with the old value.
                    setting.Value = dlg.NewStringPadded;
                    string newValue = setting.Value;
                    result = (!oldValue.Equals(newValue));
                    EfficiencyMeter.MeterLog("LimitedStringPadded(): Value changed");
                    IndicateValueChangesForAncestors(setting);
                }
            }
            return result;
        }

        protected bool EditIpAddress(ISetting setting)
        {
            bool result = false;
            string oldValue = setting.Value;
            using (DialogIpAddress dlg = new DialogIpAddress(setting.Name, setting.Value))
            {
                EfficiencyMeter.MeterStop("EditIpAddress()");

                dlg.ShowDialog(Owner);

                EfficiencyMeter.MeterStart("EditIpAddress()");

                if (dlg.DialogResult == DialogResult.OK)
                {
                    // The result is true only when the stored address string differs from the old
                    // one; ancestors are notified on every OK.
                    setting.Value = dlg.NewValue;
                    string newValue = setting.Value;
                    result = (!oldValue.Equals(newValue));
                    EfficiencyMeter.MeterLog("EditIpAddress(): Value changed");
                    IndicateValueChangesForAncestors(setting);
                }
            }
            return result;
        }

        protected override bool IsValueChange(ISetting setting, string oldValue)
        {
            // A setting counts as changed if it is flagged Modified or its displayed
            // ValuePresentation differs from oldValue after both are trimmed. For example, "10 "
            // against "10" counts as unchanged unless Modified is set.
            return setting.Modified || !setting.ValuePresentation.Trim().Equals(oldValue.Trim());
        }
    }
}
