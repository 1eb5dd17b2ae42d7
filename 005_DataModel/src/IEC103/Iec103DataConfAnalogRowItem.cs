/*
 * Represents one analog IEC-103 configuration row holding two value sets: user values being edited
 * and device values read back, both created empty by the constructor. The row renders its user
 * values into the device string format. It reports changes by comparing the two sets field by
 * field and by their data item sequences, and checks validity on top of the base rules. Clone and
 * CopyValuesFrom copy values into new lists, so adding or removing items on the copy leaves the
 * source lists unchanged.
 */
using DataModel.G5.IEC103;
using VelraBex.Common;
using System;
using System.Linq;

using Parameter = DataModel.G5.Parameter;
using System.Collections.Generic;
using VelraBex.Common.Extensions;
using VelraBex.Infrastructure.Common.Extensions;

namespace DataModel.IEC103
{
    public class Iec103DataConfAnalogRowItem : Iec103DataConfRowItem
    {

        public Iec103DataConfAnalogRowItem(string userIndex, bool isExistingItem) :base(userIndex, isExistingItem)
        {
            UserValues = new Iec103AnalogConfigValues();
            DeviceValues = new Iec103AnalogConfigValues();
        }

        /// <summary>
        /// These casts give null if UserValues or DeviceValues is replaced with a non-analog type.
        /// Several members below guard against that null and others do not.
        /// </summary>
        public Iec103AnalogConfigValues AnalogUserValues => UserValues as Iec103AnalogConfigValues;
        public Iec103AnalogConfigValues AnalogDeviceValues => DeviceValues as Iec103AnalogConfigValues;

        public string UserDataItemNames => AnalogUserValues == null ? "" : string.Join(", ", AnalogUserValues.DataItems.Select(dataItem => dataItem.Description));
        /// <summary>
        /// Only the first data item's ListIndex is used, which assumes all items of a row share one
        /// option list. An empty or missing list gives 0.
        /// </summary>
        private int UserDataItemsListIndex => AnalogUserValues?.DataItems != null && AnalogUserValues.DataItems.Count > 0
            ? AnalogUserValues.DataItems[0].ListIndex
            : 0;
        /// <summary>
        /// Joins the item indexes with commas. Items 3 and 7 give "3,7", and an empty list gives
        /// "0", the same text as a single item with index 0.
        /// </summary>
        private string UserDataItemIndexes => AnalogUserValues?.DataItems != null && AnalogUserValues.DataItems.Count > 0
            ? string.Join(",", AnalogUserValues.DataItems.Select(item => item.IntIndex.ToString()))
            : "0";
        private string DeviceDataItemIndexes => AnalogDeviceValues?.DataItems != null && AnalogDeviceValues?.DataItems.Count > 0
            ? string.Join(",", AnalogDeviceValues?.DataItems.Select(item => item.IntIndex.ToString()))
            : "0";
        private int DeviceDataItemsListIndex => AnalogDeviceValues?.DataItems != null && AnalogDeviceValues?.DataItems.Count > 0
            ? AnalogDeviceValues.DataItems[0].ListIndex
            : 0;

        /// <summary>
        /// The internal length depends only on the user ASDU and is looked up in
        /// AsduInternalLengths.
        /// </summary>
        public override int InternalLength => Iec103Constants.AsduInternalLengths[AnalogUserValues.ASDU];

        public override string ToDeviceString()
        {
            // Only existing items produce a device string; new, unsaved items return null. The
            // function and information numbers are left-padded, followed by the item type
            // constant, the ASDU description, the list index and the joined item indexes.
            return IsExistingItem
                ? string.Format(Iec103Constants.ANALOG_ROW_ITEM_STRING_FORMAT,
                    Index, 
                    UserValues.FunctionNumber.ToLeftPadIndex(), 
                    UserValues.InformationNumber.ToLeftPadIndex(), 
                    Iec103Constants.ANALOG_ITEM_TYPE_VALUE, 
                    AnalogUserValues.ASDUString, 
                    UserDataItemsListIndex, 
                    UserDataItemIndexes)
                : null;
        }

        public override bool HasChanges()
        {
            var userVals = AnalogUserValues;
            var deviceVals = AnalogDeviceValues;
            // A change in any one field counts. The final SequenceEqual compares the item lists in
            // order using the items' Equals, and a null device list always counts as a change.
            return deviceVals.ASDU != userVals.ASDU ||
                   UserDataItemIndexes != DeviceDataItemIndexes ||
                   deviceVals.ASDUString != userVals.ASDUString ||
                   DeviceDataItemsListIndex != UserDataItemsListIndex ||
                   deviceVals.FunctionNumber != userVals.FunctionNumber ||
                   deviceVals.InformationNumber != userVals.InformationNumber ||
                   deviceVals.DataItems?.SequenceEqual(userVals.DataItems) != true;
        }

        /// <summary>
        /// On top of the base checks, a row needs an ASDU description and at least one data item,
        /// each taken from either the user side or the device side.
        /// </summary>
        public override bool IsValid()
        {
            return base.IsValid() &&
                   (!string.IsNullOrEmpty(AnalogDeviceValues.ASDUString) || !string.IsNullOrEmpty(AnalogUserValues.ASDUString))
                   && ((AnalogUserValues.DataItems?.Any() == true) || AnalogDeviceValues.DataItems?.Any() == true);
        }
        public static Iec103DataConfAnalogRowItem Clone(Iec103DataConfAnalogRowItem item)
        {
            // Copies the user function number, information number and ASDU, plus the user and
            // device data items. The new lists hold the same item objects as the source.
            var newItem = new Iec103DataConfAnalogRowItem(item.Index, item.IsExistingItem);
            newItem.UserValues.FunctionNumber = item.UserValues.FunctionNumber;
            newItem.UserValues.InformationNumber = item.UserValues.InformationNumber;

            newItem.AnalogUserValues.ASDU = item.AnalogUserValues.ASDU;
            newItem.AnalogUserValues.DataItems = new List<Iec103DataItem>();
            newItem.AnalogDeviceValues.DataItems = new List<Iec103DataItem>();

            if (item.AnalogUserValues?.DataItems != null)
            {
                foreach (var dataItem in item.AnalogUserValues.DataItems)
                {
                    newItem.AnalogUserValues.DataItems.Add(dataItem);
                }
            }

            if (item.AnalogDeviceValues.DataItems != null)
            {
                foreach (var dataItem in item.AnalogDeviceValues.DataItems)
                {
                    newItem.AnalogDeviceValues.DataItems.Add(dataItem);
                }
            }

            return newItem;
        }
        /// <summary>
        /// Copies only user-side values from otherItem's user values; this row's device values stay
        /// as they are.
        /// </summary>
        public void CopyValuesFrom(Iec103DataConfAnalogRowItem otherItem)
        {
            var userVal = AnalogUserValues;
            var otherVal = otherItem.AnalogUserValues;

            userVal.FunctionNumber = otherItem.AnalogUserValues.FunctionNumber;
            userVal.InformationNumber = otherVal.InformationNumber;
            userVal.ASDU = otherVal.ASDU;
            // A new list is created before copying, so later edits to either row's list do not
            // affect the other.
            userVal.DataItems = new List<Iec103DataItem>();

            otherVal.DataItems.ForEach(item =>
            {
                userVal.DataItems.Add(item);
            });
        }
    }
}
