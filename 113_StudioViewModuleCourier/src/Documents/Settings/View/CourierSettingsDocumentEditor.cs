/*
 * Edits one Courier setting at a time: it picks a dialog from the setting's data type and reports
 * which view needs refreshing. Magnitude and angle settings are edited together. The partner is
 * the next sibling for a magnitude and the previous sibling for an angle, and both settings go
 * through one complex dialog. Each edit method writes the dialog's values back only on OK, marks
 * the setting's ancestors as changed, and returns whether the text changed. IsValueChange compares
 * an old value with the current one using rules chosen by type: trimming, allowing for the unit
 * suffix, or ignoring everything from the first parenthesis.
 */
using System;
using System.Windows.Forms;
using Studio.Data.Driver.File;
using Studio.View.Module.Document;
using Studio.View.Module.Document.Dialogs;
using Studio.View.Module.Document.Editors;
using Studio.Data.Driver;
using Framework.WinForms.Specific;
using Studio.Data.Model;
using Studio.Data.Driver.Courier;
using System.Collections.Generic;

namespace Studio.View.Module.Courier.Documents.Settings.View
{
    public class CourierSettingsDocumentEditor : SettingsDocumentEditor
    {
        #region Constructors, Destructor

        /// <param name="settingsDocument">Settings document owner.</param>
        public CourierSettingsDocumentEditor(CourierSettingsDocument settingsDocument)
            : base(settingsDocument)
        {
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Editing selected item.
        /// </summary>
        /// <param name="sdItem">SettingsDocumentItem</param>
        /// <param name="allowEmptyValue">Allow empty value of setting</param>
        /// <returns>Change information - item value changed, value changed, ...</returns>
        public override RefreshViewType EditSelectedItem(SettingsDocumentItem sdItem, bool allowEmptyValue = true)
        {
            // Items without a setting and disabled settings return NoRefresh and open no dialog.
            ISetting setting = sdItem.Tag as ISetting;
            if (null == setting)
            {
                return RefreshViewType.NoRefresh;
            }
            if (!setting.Enabled)
            {
                return RefreshViewType.NoRefresh;
            }

            RefreshViewType res = RefreshViewType.NoRefresh;

            // The finally block is empty, so an exception thrown by a dialog reaches the caller.
            try
            {
                // Text, floating-point, time and float-or-default types ask for a tree view
                // refresh. Index, binary, bit-field and plain integer types ask for a list view
                // refresh.
                switch (setting.Type)
                {
                    case ISetting.tagDataType.StringASCIIHex:
                    case ISetting.tagDataType.StringASCII:
                    case ISetting.tagDataType.UnsignedLong:
                    case ISetting.tagDataType.Unsigned:
                    case ISetting.tagDataType.Float:
                    case ISetting.tagDataType.FloatWithDeadband:
                    case ISetting.tagDataType.Int64:
                    case ISetting.tagDataType.SingleWordAsHex:
                        if (EditString(setting))
                            res = RefreshViewType.TreeView;
                        break;
                    case ISetting.tagDataType.IndexNumeric:
                        if (EditIndexWithMinMaxValue(setting))
                            res = RefreshViewType.ListView;
                        break;
                    case ISetting.tagDataType.Index:
                    case ISetting.tagDataType.IndexScaled:
                        if (this.EditIndex(setting))
                            res = RefreshViewType.ListView;
                        break;
                    case ISetting.tagDataType.Binary:
                    case ISetting.tagDataType.Bitfield:
                        if (this.EditBinaryFlags(setting))
                            res = RefreshViewType.ListView;
                        break;
                    case ISetting.tagDataType.IEC870TimeDate:
                        if (this.EditIec870Td(setting))
                            res = RefreshViewType.TreeView;
                        break;
                    case ISetting.tagDataType.MillisecondTimeCode:
                        if (this.EditMillisecTc(setting))
                            res = RefreshViewType.TreeView;
                        break;
                    case ISetting.tagDataType.FloatValueOrDefaultInternalValue:
                    case ISetting.tagDataType.FloatValueOrDefaultInternalValueWithScale:
                    case ISetting.tagDataType.FloatValueOrDefaultInternalValueWithDeadband:
                    case ISetting.tagDataType.FloatValueOrDefaultInternalValueWithDeadbandAndScale:
                        if (this.EditNumericUnit(setting))
                            res = RefreshViewType.TreeView;
                        break;
                    case ISetting.tagDataType.IntegerValue:
                    case ISetting.tagDataType.IntegerValueWithScale:
                        if (this.EditNumericUnit(setting))
                            res = RefreshViewType.ListView;
                        break;
                    case ISetting.tagDataType.IntegerValueOrDefaultInternalValue:
                    case ISetting.tagDataType.IntegerValueOrDefaultInternalValueWithScale:
                    case ISetting.tagDataType.DoubleValueOrDefaultInternalValue:
                        if (this.EditNumeric(setting, true))
                            res = RefreshViewType.TreeView;
                        break;
                    // A magnitude pairs with the sibling right after it. With children [magnitude,
                    // angle], editing index 0 takes index 1. A magnitude in last place gets no
                    // partner and NoRefresh.
                    case ISetting.tagDataType.CourierDoubleValueMagnitude: //a change in the magnitude should effect a change in the angle value
                        {
                            #region Find angle setting

                            /*Find other courier setting based on index of current setting.*/
                            SettingsDocumentItem otherSetting = null;
                            // The loop ends once a partner is found. otherSetting stays null if
                            // the item has no following sibling or is not among its parent's
                            // children.
                            for (int i = 0; i < sdItem.Parent.Childrens.Count && otherSetting == null; i++)
                            {
                                if (sdItem.Parent.Childrens[i] == sdItem)
                                {
                                    if (i + 1 < sdItem.Parent.Childrens.Count)
                                    {
                                        otherSetting = sdItem.Parent.Childrens[i + 1] as SettingsDocumentItem;
                                    }
                                }
                            }

                            if (otherSetting == null)
                            {
                                break;
                            }
                            #endregion

                            // The partner must carry an ISetting in its Tag, or no dialog is
                            // shown.
                            ISetting settingAngle = otherSetting.Tag as ISetting;
                            if (settingAngle == null)
                            {
                                break;
                            }

                            if (this.EditComplex(setting, settingAngle))
                            {
                                res = RefreshViewType.TreeView;
                            }
                            break;
                        }
                    case ISetting.tagDataType.CourierDoubleValueAngle: //a change in the angle should effect a change in the magnitude value
                        {
                            #region Find magnitude setting

                            /*Find other courier setting based on index of current setting.*/
                            SettingsDocumentItem otherSetting = null;
                            // An angle pairs with the sibling right before it, so an angle at
                            // index 0 has no partner and nothing is edited.
                            for (int i = 0; i < sdItem.Parent.Childrens.Count && otherSetting == null; i++)
                            {
                                if (sdItem.Parent.Childrens[i] == sdItem)
                                {
                                    if (i - 1 >= 0)
                                    {
                                        otherSetting = sdItem.Parent.Childrens[i - 1] as SettingsDocumentItem;
                                    }
                                }
                            }

                            if (otherSetting == null)
                            {
                                break;
                            }
                            #endregion

                            ISetting settingMagnitude = otherSetting.Tag as ISetting;
                            if (settingMagnitude == null)
                            {
                                break;
                            }

                            // Magnitude always comes first in the arguments, whichever of the two
                            // was clicked.
                            if (this.EditComplex(settingMagnitude, setting))
                            {
                                res = RefreshViewType.TreeView;
                            }
                            break;
                        }
                    // Types not listed above, such as CourierSingle, open no dialog and return
                    // NoRefresh.
                    default:
                        {
                            break;
                        }
                }
            }
            finally
            {
            }

            return res;
        }

        /// <summary>
        /// Editing the courier complex angle and magnitude.
        /// </summary>
        /// <param name="settingMagnitude">setting Magnitude</param>
        /// <param name="settingAngle">setting Angle</param>
        /// <returns>Return true if changes was realized.</returns>
        protected Boolean EditComplex(ISetting settingMagnitude, ISetting settingAngle)
        {
            Boolean isValueChanged = false;
            string distortedSettingMagnitude = settingMagnitude.Value;
            string distortedSettingAngle = settingAngle.Value;

            // The dialog receives the name, value, limits, step size and unit of both settings, so
            // one dialog edits the pair.
            using (DialogComplex dialog = new DialogComplex(settingMagnitude.Name, settingMagnitude.Value, settingMagnitude.MinValue,
                settingMagnitude.MaxValue, settingMagnitude.StepSize, settingMagnitude.Unit, settingAngle.Name,
                settingAngle.Value, settingAngle.MinValue, settingAngle.MaxValue, settingAngle.StepSize, settingAngle.Unit))
            {
                dialog.ShowDialog(this.Owner);
                if (dialog.DialogResult == DialogResult.OK)
                {
                    #region edit setting magnitude
                    // Values are trimmed before comparing, so a change only in whitespace, such as
                    // "10 " to "10", does not count. Both settings are written and both sets of
                    // ancestors are marked even when only one value changed.
                    string oldDialogSettingMagnitude = settingMagnitude.Value.Trim();
                    settingMagnitude.Value = dialog.NewMagnitudeValue;
                    string newDialogSettingMagnitude = settingMagnitude.Value.Trim();

                    if (!oldDialogSettingMagnitude.Equals(newDialogSettingMagnitude))
                    {
                        isValueChanged = true;
                    }
                    this.IndicateValueChangesForAncestors(settingMagnitude);
                    #endregion
                    #region edit setting angle
                    string oldDialogSetting = settingAngle.Value.Trim();
                    settingAngle.Value = dialog.NewAngleValue;
                    string newDialogSetting = settingAngle.Value.Trim();

                    if (!oldDialogSetting.Equals(newDialogSetting))
                    {
                        isValueChanged = true;
                    }
                    this.IndicateValueChangesForAncestors(settingAngle);
                    #endregion
                }
            }

            return isValueChanged;
        }

        /// <summary>
        /// EditNumericUnit
        /// </summary>
        /// <param name="setting">setting</param>
        /// <returns>Return true if changes was realized.</returns>
        protected Boolean EditNumericUnit(ISetting setting)
        {
            Boolean isValueChanged = false;
            string distorted = setting.Value;

            // The dialog is given the setting's limits, step size and unit.
            using (DialogNumeric dialog = new DialogNumeric(setting.Name, setting.Value, setting.MinValue,
                setting.MaxValue, setting.StepSize, setting.Unit, true))
            {
                dialog.ShowDialog(this.Owner);
                if (dialog.DialogResult == DialogResult.OK)
                {
                    setting.Value = dialog.NewValue;
                    // Unlike EditComplex, the comparison here is untrimmed. Ancestors are marked
                    // on every OK, whether or not the value changed.
                    isValueChanged = !(distorted.Equals(setting.Value));

                    this.IndicateValueChangesForAncestors(setting);
                }
            }

            return isValueChanged;
        }

        /// <summary>
        /// EditIndexWithMinMaxValue
        /// </summary>
        /// <param name="setting">setting</param>
        /// <returns>Return true if changes was realized.</returns>
        protected Boolean EditIndexWithMinMaxValue(ISetting setting)
        {
            Boolean isValueChanged = false;

            // The dialog gets the setting's index strings together with its numeric limits and
            // step, and the result is read from NewSettingGlobal.
            using (DialogSetting dialog = new DialogSetting(setting.Name, setting.Value, setting.IndexStrings, setting.MinValue, setting.MaxValue, setting.StepSize))
            {
                dialog.ShowDialog(this.Owner);
                if (dialog.DialogResult == DialogResult.OK)
                {
                    string oldSetting = setting.Value;
                    setting.Value = dialog.NewSettingGlobal;
                    // The raw strings are compared, and ancestors are marked on every OK.
                    isValueChanged = !(oldSetting.Equals(setting.Value));

                    this.IndicateValueChangesForAncestors(setting);
                }
            }

            return isValueChanged;
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Check value changing - overrided from base SettingsDocumentEditor.
        /// </summary>
        /// <param name="setting">changed setting</param>
        /// <param name="oldValue">old value before change</param>
        /// <returns>true if the value changed</returns>
        protected override bool IsValueChange(ISetting setting, string oldValue)
        {
            // The flag holds "unchanged", and the method returns its inverse.
            bool notValueChange = true;
            switch (setting.Type)
            {
                case ISetting.tagDataType.Binary:
                case ISetting.tagDataType.Bitfield:
                case ISetting.tagDataType.IEC870TimeDate:
                case ISetting.tagDataType.MillisecondTimeCode:
                case ISetting.tagDataType.IntegerValueOrDefaultInternalValue:
                case ISetting.tagDataType.IntegerValueOrDefaultInternalValueWithScale:
                case ISetting.tagDataType.Float:
                case ISetting.tagDataType.FloatWithDeadband:
                case ISetting.tagDataType.Index:
                case ISetting.tagDataType.IndexNumeric:
                case ISetting.tagDataType.StringASCII:
                case ISetting.tagDataType.StringASCIIHex:
                case ISetting.tagDataType.Unsigned:
                case ISetting.tagDataType.Int64:
                case ISetting.tagDataType.UnsignedLong:
                case ISetting.tagDataType.SingleWordAsHex:
                    // These types count as changed only when their trimmed texts differ.
                    notValueChange = setting.Value.Trim().Equals(oldValue.Trim());
                    break;
                case ISetting.tagDataType.FloatValueOrDefaultInternalValue:
                case ISetting.tagDataType.FloatValueOrDefaultInternalValueWithDeadband:
                case ISetting.tagDataType.FloatValueOrDefaultInternalValueWithDeadbandAndScale:
                case ISetting.tagDataType.FloatValueOrDefaultInternalValueWithScale:
                case ISetting.tagDataType.IntegerValue:
                case ISetting.tagDataType.IntegerValueWithScale:
                case ISetting.tagDataType.IndexScaled:
                case ISetting.tagDataType.DoubleValueOrDefaultInternalValue:
                    // The old value may include the unit, with or without a space. Example: Value
                    // "5", Unit "V", oldValue "5 V". localValue "5V" matches neither "5 V" nor
                    // "5", but removing the first space from oldValue gives "5V", which matches,
                    // so this counts as no change.
                    string localValue = setting.Value + setting.Unit;
                    notValueChange = ((localValue.Equals(oldValue)) || setting.Value.Equals(oldValue));

                    if ((!notValueChange) && oldValue.Contains(" "))
                    {
                        notValueChange = (localValue).Equals(oldValue.Remove(oldValue.IndexOf(' '), 1));
                    }
                    break;
                case ISetting.tagDataType.CourierDoubleValueMagnitude:
                case ISetting.tagDataType.CourierDoubleValueAngle:
                    // Only text before the first "(" is compared; a value without "(" is
                    // compared whole.
                    string oldValueTmp = oldValue.IndexOf('(') < 0 ? oldValue : oldValue.Remove(oldValue.IndexOf('('));
                    // Example: old "1.0(a)" and new "1.0(b)" both reduce to "1.0" and count as
                    // unchanged.
                    string valueTmp = setting.Value.IndexOf('(') < 0 ? setting.Value : setting.Value.Remove(setting.Value.IndexOf('('));
                    notValueChange = oldValueTmp.Equals(valueTmp);
                    break;
                case ISetting.tagDataType.CourierSingle:
                    // CourierSingle settings are never reported as changed.
                    notValueChange = true;
                    break;
                default:
                    // Other types defer to the base comparison, inverted to fit the "unchanged"
                    // flag.
                    notValueChange = !(base.IsValueChange(setting, oldValue));
                    break;
            }

            return !notValueChange;
        }

        #endregion
    }
}
