/*
 * Modbus editing rules for settings items. EditSelectedItem picks an editor from the setting's
 * data type and returns how much of the view to refresh. Binary flags use DialogValueForModbus,
 * and several float and scaled types use DialogNumeric with unit and multiplier controls.
 * IsValueChange decides whether a value really changed, tolerating unit suffixes and spaces for
 * some types.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Melrovex.Common;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.Document.Dialogs;
using Studio.View.Module.Document.Editors;
using Studio.Logger;
using Studio.View.Module.Document;
using Studio.View.Module.Modbus.Dialogs;

namespace Studio.View.Module.Modbus.Documents.Settings.View
{
  /// <summary>
  /// Implement the view of <see cref="ModbusSettingsDocument"/>
  /// </summary>
  internal class ModbusSettingsDocumentEditor : SettingsDocumentEditor
  {
    #region Constructors

    /// <summary>
    /// Initializes a new instance of the <see cref="ModbusSettingsDocumentEditor"/> class.
    /// </summary>
    /// <param name="settingsDocument">The settings document.</param>
    public ModbusSettingsDocumentEditor(ModbusSettingsDocument settingsDocument) :
      base(settingsDocument)
    {
    }

    #endregion

    #region Overridable methods

    /// <summary>
    /// Edits the selected item.
    /// </summary>
    /// <param name="item">The item.</param>
    /// <param name="allowEmptyValue">if set to <c>true</c> allow empty value.</param>
    /// <returns>Returns RefreshViewType.</returns>
    public override RefreshViewType EditSelectedItem(SettingsDocumentItem item, bool allowEmptyValue = true)
    {
      ISetting setting = item.Tag as ISetting;
      // Items without an ISetting tag, or marked non-editable, are ignored.
      if (setting == null || item.IsEditable == false)
      {
        return RefreshViewType.RefreshView_NoAction;
      }

      // The result stays NoAction if the dialog is cancelled or the value did not change.
      RefreshViewType refreshView = RefreshViewType.RefreshView_NoAction;

      try
      {
        // Text-like, flag, time and numeric edits refresh only the value, while index edits
        // request RefreshView_All. The two helpers defined below return true only when the stored
        // string changed.
        switch (setting.Type)
        {
          case ISetting.tagDataType.eString:
          case ISetting.tagDataType.ePassword:
          case ISetting.tagDataType.eMACAddress:
          case ISetting.tagDataType.ePath:
          case ISetting.tagDataType.eIPAddress:
          case ISetting.tagDataType.eDateISO:
          case ISetting.tagDataType.eSubnetMask:
          case ISetting.tagDataType.eFixedLength:
            if (EditString(setting))
            {
              refreshView = RefreshViewType.RefreshView_Value;
            }
            break;

          // eSignalDependingOfMark is edited as an index here, yet IsValueChange compares it like
          // a numeric value with a unit.
          case ISetting.tagDataType.eIndex:
          case ISetting.tagDataType.eIndexEditable:
          case ISetting.tagDataType.eSignalDependingOfMark:
            if (EditIndex(setting))
            {
              refreshView = RefreshViewType.RefreshView_All;
            }
            break;

          case ISetting.tagDataType.eBinaryFlags:
          case ISetting.tagDataType.eBinaryFlagsIndex:
            if (this.EditBinaryFlags(setting))
            {
              refreshView = RefreshViewType.RefreshView_Value;
            }
            break;

          case ISetting.tagDataType.eIec870TimesDate:
            if (EditIec870Td(setting))
            {
              refreshView = RefreshViewType.RefreshView_Value;
            }
            break;
          case ISetting.tagDataType.eMillisecTimes:
            if (EditMillisecTc(setting))
            {
              refreshView = RefreshViewType.RefreshView_Value;
            }
            break;
          case ISetting.tagDataType.eFloat:
          case ISetting.tagDataType.eFloatWithScaleFactors:
          case ISetting.tagDataType.eUdtFloatWithScaleFactors:
          case ISetting.tagDataType.eIntWithScaleFactors:
          case ISetting.tagDataType.eIntWithoutScaleFactorsVectorUnit2:

            if (EditNumericUnitWithoutMultipliers(setting))
            {
              refreshView = RefreshViewType.RefreshView_Value;
            }
            break;
          // These types go to the base EditNumeric with false as its second argument, unlike the
          // float and scaled types above.
          case ISetting.tagDataType.eInt:
          case ISetting.tagDataType.eBinaryFlagsNumeric:
          case ISetting.tagDataType.eObjectSize:
          case ISetting.tagDataType.eFloatWithMultipliersVectorParity:
            if (EditNumeric(setting, false))
            {
              refreshView = RefreshViewType.RefreshView_Value;
            }
            break;

          // Types not listed, such as eBinaryFlagsWithMultivalue, cannot be edited through this
          // method.
          default:
            return RefreshViewType.RefreshView_NoAction;
        }
      }
      finally
      {
      }
      return refreshView;
    }

    protected override bool EditBinaryFlags(ISetting setting)
    {
      bool valueChanged = false;
      string oldValue = setting.Value;
      // Only a MaxValue of exactly "1" turns on all options in the dialog; MinValue and the index
      // strings are passed through unchanged.
      bool allOptionsEnabled = setting.MaxValue.Equals("1");

      using (DialogValueForModbus dialog = new DialogValueForModbus(setting.Name, setting.Value, setting.IndexStrings, setting.MinValue, allOptionsEnabled))
      {
        dialog.ShowDialog(this.Owner);

        if (dialog.DialogResult == DialogResult.OK)
        {
          // Ancestors are notified whenever OK is pressed, even if the new value equals the old
          // one; only the return value reports a real change.
          setting.Value = dialog.NewValue;
          valueChanged = oldValue.Equals(setting.Value) == false;
          IndicateValueChangesForAncestors(setting);
        }
      }
      return valueChanged;
    }
    protected bool EditNumericUnitWithoutMultipliers(ISetting setting)
    {
      bool valueChanged = false;
      string oldValue = setting.Value;

      // The dialog shows multipliers chosen from the unit, a unit checkbox and a multipliers
      // checkbox, and hides the secondary value controls. The range and step size come from the
      // setting.
      using (DialogNumeric numericDialog = new DialogNumeric(setting.Name,
                                                                            setting.Value,
                                                                            setting.MinValue,
                                                                            setting.MaxValue,
                                                                            setting.StepSize,
                                                                            setting.Unit,
          showMultipliersAccordingToUnit: true,
          showUnitCheckbox: true,
          showSecundaryValueTextbox: false,
          showSecundaryValueCheckbox: false,
          showMultipliersCheckbox: true))
      {

        numericDialog.ShowDialog(this.Owner);

        if (numericDialog.DialogResult == DialogResult.OK)
        {
          // OK stores the dialog value and notifies ancestors; the result is true only when the
          // string differs from the one before the dialog opened.
          setting.Value = numericDialog.NewValue;
          valueChanged = oldValue.Equals(setting.Value) == false;
          IndicateValueChangesForAncestors(setting);
        }
      }
      return valueChanged;
    }

    #endregion

    #region Abstract methods

    protected override bool IsValueChange(ISetting setting, string oldValue)
    {
      // Computes whether the value is the same and returns the negation; types not listed defer to
      // the base method.
      bool isTheSameValue = true;

      switch (setting.Type)
      {
        case ISetting.tagDataType.eString:
        case ISetting.tagDataType.ePassword:
        case ISetting.tagDataType.eBinaryFlags:
        case ISetting.tagDataType.eInt:
        case ISetting.tagDataType.eObjectSize:
        case ISetting.tagDataType.eMillisecTimes:
        case ISetting.tagDataType.eIec870TimesDate:
        case ISetting.tagDataType.eMACAddress:
        case ISetting.tagDataType.eBinaryFlagsIndex:
        case ISetting.tagDataType.eIndex:
        case ISetting.tagDataType.eIndexEditable:
        case ISetting.tagDataType.ePath:
        case ISetting.tagDataType.eIPAddress:
        case ISetting.tagDataType.eDateISO:
        case ISetting.tagDataType.eSubnetMask:
        case ISetting.tagDataType.eFixedLength:
        case ISetting.tagDataType.eFloatWithMultipliersVectorParity:
          {
            // These types count as changed on any exact, case-sensitive string difference.
            isTheSameValue = setting.Value.Equals(oldValue);
            break;
          }
        case ISetting.tagDataType.eFloat:
        case ISetting.tagDataType.eFloatWithScaleFactors:
        case ISetting.tagDataType.eSignalDependingOfMark:
        case ISetting.tagDataType.eUdtFloatWithScaleFactors:
        case ISetting.tagDataType.eIntWithScaleFactors:
        case ISetting.tagDataType.eIntWithoutScaleFactorsVectorUnit2:
          // A value counts as unchanged if the old text equals the bare value, the value with its
          // unit appended, or, after removing the first space, the value with its unit. Example:
          // Value "10", Unit "ms", old "10 ms": "10ms" differs, removing the space gives "10ms",
          // so nothing changed.
          string numericValue = setting.Value + setting.Unit;
          isTheSameValue = numericValue.Equals(oldValue) || (setting.Value.Equals(oldValue));

          // try to check with removed space or without it
          if ((!isTheSameValue) && (oldValue.Contains(" ")))
          {
            isTheSameValue = numericValue.Equals(oldValue.Remove(oldValue.IndexOf(' '), 1));
          }

          break;
        case ISetting.tagDataType.eBinaryFlagsNumeric:
          string settingValue = setting.Value;
          // All spaces are ignored, so "0001 0010" and "00010010" are equal.
          oldValue = oldValue.Replace(" ", string.Empty);
          isTheSameValue = settingValue.Replace(" ", string.Empty).Equals(oldValue);
          break;
        case ISetting.tagDataType.eBinaryFlagsWithMultivalue:
        case ISetting.tagDataType.eBinaryFlagsWithMultivalueIndexEditable:
          // Only the text before the first "(" is compared, so "0101 (A)" and "0101 (B)" count as
          // the same.
          string oldFlagsValue = oldValue.Remove(oldValue.IndexOf('('));
          string settingFlagsValue = setting.Value.Remove(setting.Value.IndexOf('('));
          isTheSameValue = oldFlagsValue.Equals(settingFlagsValue);
          break;
        default:
          isTheSameValue = !(base.IsValueChange(setting, oldValue));
          break;
      }

      return isTheSameValue == false;
    }

    #endregion
  }
}
