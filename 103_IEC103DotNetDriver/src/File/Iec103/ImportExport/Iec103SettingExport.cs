/*
 * Turns one driver setting into an ExportableParameters record. Make first branches on the
 * setting's Type to a helper that fills in the type-specific parts: the setting type, the
 * min/max/step range, the selectable Items and the chosen ValueItems. It then adds the fields
 * every setting shares. Some helpers cast the setting to its concrete class. The logic-style
 * helpers share InsertIndexStringsAsPossibleLogicItems, which builds the item table and the table
 * id.
 */
namespace IEC103DotNetDriver.File.Iec103.ImportExport
{
    using IEC103DotNetDriver.File.Iec103.TypedSettings;
    using IEC103DotNetDriver.Module;
    using Studio.Data.Driver;
    using Studio.Data.Model.Settings;
    using System;
    using System.Collections.Generic;

    internal class Iec103SettingExport
    {
        /// <summary>
        /// The setting being exported. It is read again on each Make call, so the result reflects
        /// the setting's state at that moment.
        /// </summary>
        private AIec103Setting mIec103Setting;

        public Iec103SettingExport(AIec103Setting iec103Setting)
        {
            this.mIec103Setting = iec103Setting;
        }

        /// <summary>
        /// Builds a fresh parameters object on each call. The type-specific step runs before the
        /// common fields because Value is copied only when that step left it empty.
        /// </summary>
        public ExportableParameters Make()
        {
            ExportableParameters parameters = new ExportableParameters();
            switch (this.mIec103Setting.Type)
            {
                case ISetting.tagDataType.SETTING_TYPE_TEXT:
                    this.InsertTextSettingParameters(parameters);
                    break;
                case ISetting.tagDataType.SETTING_TYPE_MP_TIME:
                    this.InsertTimeSettingParameters(parameters);
                    break;
                case ISetting.tagDataType.SETTING_TYPE_MP_IP_ADDR:
                    this.InsertIpAddressSettingParameters(parameters);
                    break;
                case ISetting.tagDataType.SETTING_TYPE_DP_ANALOG:
                    this.InsertDPAnalogSettingParameters(parameters);
                    break;
                case ISetting.tagDataType.SETTING_TYPE_DP_SELECTION_TAB:
                    this.InsertSelectionTabParameters(parameters);
                    break;
                case ISetting.tagDataType.SETTING_TYPE_DP_CONFIG_TAB:
                    this.InsertConfigTabSettingParameters(parameters);
                    break;
                case ISetting.tagDataType.SETTING_TYPE_DP_LOGIC:
                    this.InsertLogicSettingParameters(parameters);
                    break;
                case ISetting.tagDataType.SETTING_TYPE_DP_LOGIC_ORED:
                    this.InsertLogicOredSettingParameters(parameters);
                    break;
                case ISetting.tagDataType.SETTING_TYPE_DP_LOGIC_DNP:
                    this.InsertLogicDNPSettingParameters(parameters);
                    break;
                case ISetting.tagDataType.SETTING_TYPE_RESET:
                    this.InsertResetSettingParameters(parameters);
                    break;
                case ISetting.tagDataType.SETTING_TYPE_MP_BIT_STREAM:
                    this.InsertBitStreamSettingParameters(parameters);
                    break;
                case ISetting.tagDataType.SETTING_TYPE_MP_DATE:
                    this.InsertDateSettingParameters(parameters);
                    break;
                // Any type not listed here is exported as Undefined and gets only the common
                // fields.
                default:
                    this.InsertUndefinedSettingParameters(parameters);
                    break;
            }
            parameters.Name = this.mIec103Setting.Name.Trim();
            // DP analog and selection-tab exports set their own Value, such as the number without
            // its unit or the presentation text. The setting's raw trimmed Value fills in only
            // when that step left Value null or empty.
            if (string.IsNullOrEmpty(parameters.Value))
                parameters.Value = this.mIec103Setting.Value.Trim();
            parameters.Column = this.mIec103Setting.Column;
            parameters.Row = this.mIec103Setting.Row;
            parameters.IsHidden = !this.mIec103Setting.Visible;
            parameters.IsReadonly = !this.mIec103Setting.Enabled;
            parameters.Attributes = this.mIec103Setting.GetSettingAttributes();
            parameters.Description = this.mIec103Setting.Description;
            // DefaultValue is cut at its trailing terminal characters with
            // NativeMethods.TrimEndTerminalChars, not with Trim.
            parameters.DefaultValue = NativeMethods.TrimEndTerminalChars(this.mIec103Setting.DefaultValue.ToCharArray());
            return parameters;
        }

        private void InsertTextSettingParameters(ExportableParameters parameters)
        {
            parameters.Type = SettingType.Text;
            parameters.Min = "0";
            parameters.Max = "0";
            parameters.Step = "1";
        }

        private void InsertUndefinedSettingParameters(ExportableParameters parameters)
        {
            parameters.Type = SettingType.Undefined;
        }

        /// <summary>
        /// If the setting is not an Iec103DpAnalogSetting, this method fills in nothing and Make
        /// supplies only the common fields.
        /// </summary>
        private void InsertDPAnalogSettingParameters(ExportableParameters parameters)
        {
            Iec103DpAnalogSetting dpAnalog = this.mIec103Setting as Iec103DpAnalogSetting;
            if (null != dpAnalog)
            {
                parameters.Type = dpAnalog.ImportExportType;
                parameters.Min = dpAnalog.MinValue.Trim();
                parameters.Max = dpAnalog.MaxValue.Trim();
                parameters.Step = dpAnalog.StepSize.Trim();
                // Value is set here only when a unit exists, with the unit text removed. For
                // example, Value "5.0 ms" and Unit "ms" give Value "5.0" and Unit "ms". Without a
                // unit, Make's fallback copies the whole Value.
                if (false == string.IsNullOrEmpty(dpAnalog.Unit.Trim()))
                {
                    parameters.Value = dpAnalog.Value.Replace(dpAnalog.Unit,string.Empty).Trim();
                    parameters.Unit = dpAnalog.Unit.Trim();
                }
            }
        }

        /// <summary>
        /// If the cast fails, nothing here is filled in. Each index string becomes an Item whose id
        /// is its position.
        /// </summary>
        private void InsertSelectionTabParameters(ExportableParameters parameters)
        {
            Iec103DpSelectionTabSetting selection = this.mIec103Setting as Iec103DpSelectionTabSetting;
            if (null != selection)
            {
                parameters.Type = selection.ImportExportType;
                parameters.Value = selection.ValuePresentation.Trim();

                var itemIndexList = new List<string>(selection.IndexStrings);
                for (int i = 0; i < itemIndexList.Count; i++)
                {
                    parameters.Items.Add(new Item(i, itemIndexList[i].Trim()));
                }
                int idx;
                // A Value that is not an integer is recorded as the selected index -1.
                if (false == int.TryParse(selection.Value, out idx))
                    idx = -1;
                parameters.ValueItems.Add(new ValueItem(idx));
                parameters.Min = "0";
                // Max is the last valid index. Three index strings give "2"; an empty list gives
                // "-1".
                parameters.Max = Convert.ToString(itemIndexList.Count - 1);
                parameters.Step = "1";
            }
        }

        private void InsertTimeSettingParameters(ExportableParameters parameters)
        {
            parameters.Type = SettingType.Time;
        }

        /// <summary>
        /// Dates are exported with the same SettingType.Time as time settings.
        /// </summary>
        private void InsertDateSettingParameters(ExportableParameters parameters)
        {
            parameters.Type = SettingType.Time;
        }

        private void InsertIpAddressSettingParameters(ExportableParameters parameters)
        {
            parameters.Type = SettingType.IP;
        }

        /// <summary>
        /// The single selected index is the first entry of ValueByIndex, or -1 when that list is
        /// empty. For example, ValueByIndex [4, 7] exports only 4.
        /// </summary>
        private void InsertConfigTabSettingParameters(ExportableParameters parameters)
        {
            parameters.Type = SettingType.SingleSelection;

            this.InsertIndexStringsAsPossibleLogicItems(parameters);

            parameters.Min = "0";
            parameters.Max = Convert.ToString(this.mIec103Setting.IndexStrings.Count - 1);
            parameters.Step = "1";

            var indexList = this.mIec103Setting.ValueByIndex;
            int firstVisibleIdx = indexList.Count > 0 ? indexList[0] : -1;
            parameters.ValueItems.Add(new ValueItem(firstVisibleIdx));
        }

        /// <summary>
        /// Each logic term becomes a ValueItem with its item index and its operator text. A null
        /// term list returns early, after the items and the table id are already added.
        /// </summary>
        private void InsertLogicSettingParameters(ExportableParameters parameters)
        {
            parameters.Type = SettingType.MultiLogic;

            this.InsertIndexStringsAsPossibleLogicItems(parameters);

            LogicItemList logicItem = this.mIec103Setting.ValueByLogicItemList;
            if (null == logicItem)
                return;

            foreach (var item in logicItem)
            {
                var valueItem = new ValueItem(item.Idx);
                valueItem.OperatorName = item.ToStringOperator;
                parameters.ValueItems.Add(valueItem);
            }
        }

        /// <summary>
        /// Every index in ValueByIndex becomes its own ValueItem, so several choices can be
        /// selected together.
        /// </summary>
        private void InsertLogicOredSettingParameters(ExportableParameters parameters)
        {
            parameters.Type = SettingType.MultiSelection;
            this.InsertIndexStringsAsPossibleLogicItems(parameters);

            var indexList = this.mIec103Setting.ValueByIndex;
            for (int i = 0; i < indexList.Count; i++)
            {
                var valueItem = new ValueItem(indexList[i]);
                parameters.ValueItems.Add(valueItem);
            }
            parameters.Min = "0";
            parameters.Max = "0";
            parameters.Step = "1";
        }

        /// <summary>
        /// Same as the logic export, but each term carries its class text instead of an operator.
        /// </summary>
        private void InsertLogicDNPSettingParameters(ExportableParameters parameters)
        {
            parameters.Type = SettingType.MultiLogicDnp;
            this.InsertIndexStringsAsPossibleLogicItems(parameters);

            LogicItemList logicItem = this.mIec103Setting.ValueByLogicItemList;
            if (null == logicItem)
                return;

            foreach (var item in logicItem)
            {
                var valueItem = new ValueItem(item.Idx);
                valueItem.ClassName = item.ToStringWithClass;
                parameters.ValueItems.Add(valueItem);                
            }
        }

        /// <summary>
        /// Shared by the config-tab, logic, logic-ored and DNP exports. CellAddress must have the
        /// form "a.b" with integer parts. "4.7" passes 4 and 7 to Item. A part that is not numeric
        /// makes Convert.ToInt32 throw FormatException. An address without a dot makes the [1]
        /// index throw.
        /// </summary>
        private void InsertIndexStringsAsPossibleLogicItems(ExportableParameters parameters)
        {
            foreach (var logicItem in this.mIec103Setting.IndexStrings_AsPossibleLogicItems())
            {
                var item = new Item(
                    logicItem.Idx,
                    logicItem.Name.Trim(),
                    Convert.ToInt32(logicItem.CellAddress.Split('.')[0]),
                    Convert.ToInt32(logicItem.CellAddress.Split('.')[1]),
                    logicItem.Group.Trim(),
                    !logicItem.Visible);

                parameters.Items.Add(item);
            }
            // The table id joins the start and end indices with an underscore; start 10 and end 25
            // give "10_25".
            parameters.ItemsTableId = string.Format("{0}_{1}",
                                                    this.mIec103Setting.GetItemsTableStartIndex(),
                                                    this.mIec103Setting.GetItemsTableEndIndex());
        }

        private void InsertResetSettingParameters(ExportableParameters parameters)
        {
            parameters.Type = SettingType.Button;
        }

        /// <summary>
        /// Every '1' character in ValuePresentation adds its position as a ValueItem, scanning from
        /// the end. For example, "0101" adds 3 and then 1.
        /// </summary>
        private void InsertBitStreamSettingParameters(ExportableParameters parameters)
        {
            parameters.Type = SettingType.Bitmask;
            for (int i = this.mIec103Setting.ValuePresentation.Length - 1; i >= 0; i--)
            {
                if (this.mIec103Setting.ValuePresentation[i].Equals('1'))
                    parameters.ValueItems.Add(new ValueItem(i));
            }
            // The bit names are exported as Items numbered by their position, independent of which
            // bits are set.
            var itemIndexList = new List<string>(this.mIec103Setting.IndexStrings);
            for (int i = 0; i < itemIndexList.Count; i++)
            {
                parameters.Items.Add(new Item(i, itemIndexList[i].Trim()));
            }
        }
    }
}
