/*
 * One digital entry of the IEC 103 data configuration, holding user-edited and device-read values
 * side by side. Both start as fresh digital config values; comparing the pair detects edits, the
 * user set is what gets written out as a device row, and the remaining helpers copy or compare
 * user values between rows.
 */
using DataModel.G5.IEC103;
using VelraBex.Infrastructure.Common.Extensions;
using System;

namespace DataModel.IEC103
{
    public class Iec103DataConfDigitalRowItem : Iec103DataConfRowItem
    {
        public Iec103DataConfDigitalRowItem(string itemIndex, bool isExistingItem) : base(itemIndex, isExistingItem)
        {
            UserValues = new Iec103DigitalConfigValues();
            DeviceValues = new Iec103DigitalConfigValues();
        }

        /// <summary>
        /// Null when SetValues has replaced the values with a non-digital type.
        /// </summary>
        public Iec103DigitalConfigValues DigitalUserValues => UserValues as Iec103DigitalConfigValues;
        public Iec103DigitalConfigValues DigitalDeviceValues => DeviceValues as Iec103DigitalConfigValues;

        /// <summary>
        /// A flag is editable only when the selected data item is digital and has that same flag
        /// set, so the data item decides which flags may be changed.
        /// </summary>
        public bool IsGeneralInterrogationFlagEditable => DigitalUserValues.DataItem is Iec103DigitalDataItem digiDataItem && digiDataItem.GeneralInterrogationFlag;
        public bool IsEventFlagEditable => DigitalUserValues.DataItem is Iec103DigitalDataItem digiDataItem && digiDataItem.EventFlag;
        public bool IsControlFlagEditable => DigitalUserValues.DataItem is Iec103DigitalDataItem digiDataItem && digiDataItem.ControlFlag;

        public static Iec103DataConfDigitalRowItem Clone(Iec103DataConfDigitalRowItem item)
        {
            // The nested initializer sets numbers on the UserValues object the constructor created
            // rather than replacing it; device values are not copied, so the clone's DeviceValues
            // keep their defaults.
            Iec103DataConfDigitalRowItem clonedItem = new Iec103DataConfDigitalRowItem(item.Index, item.IsExistingItem)
            {
                UserValues =
                {
                    FunctionNumber = item.UserValues.FunctionNumber,
                    InformationNumber = item.UserValues.InformationNumber
                }
            };

            Iec103DigitalConfigValues itemDigitalUserValues = item.DigitalUserValues;
            Iec103DigitalConfigValues dynamicUserValues = clonedItem.DigitalUserValues;
            
            if (itemDigitalUserValues != null && dynamicUserValues != null)
            {
                dynamicUserValues.Flags = itemDigitalUserValues.Flags;
                // The data item reference is shared with the source, not duplicated.
                dynamicUserValues.DataItem = itemDigitalUserValues.DataItem;
            }

            return clonedItem;
        }

        public override string ToDeviceString()
        {
            // Rows without a selected data item, or marked removed by Remove, produce null instead
            // of a device string.
            if (DigitalUserValues?.DataItem == null || !IsExistingItem) return null;

            // Fills "Index: F= I= T=D E= D=list/measurand"; IntIndex parses the data item's Index
            // and throws if it is not numeric.
            return string.Format(
                Iec103Constants.DIGITAL_ROW_ITEM_STRING_FORMAT,
                Index,
                DigitalUserValues.FunctionNumber.ToLeftPadIndex(),
                DigitalUserValues.InformationNumber.ToLeftPadIndex(),
                Iec103Constants.DIGITAL_ITEM_TYPE_VALUE,
                DigitalUserValues.Flags.ToString(),
                DigitalUserValues.DataItem.ListIndex,
                DigitalUserValues.DataItem.IntIndex
            );
        }

        public override bool HasChanges()
        {
            // Different function or information numbers count as a change without further checks.
            if (DeviceValues.FunctionNumber == UserValues.FunctionNumber
                && DeviceValues.InformationNumber == UserValues.InformationNumber)
            {
                Iec103DigitalConfigValues deviceDigitalUserValues = DeviceValues as Iec103DigitalConfigValues;
                
                if (deviceDigitalUserValues != null)
                {
                    Iec103DigitalConfigValues userDigitalUserValues = UserValues as Iec103DigitalConfigValues;
                    if (userDigitalUserValues != null)
                    {
                        // Data items compare by Description; a null device data item always counts
                        // as changed, even when the user one is null too.
                        return deviceDigitalUserValues.ControlFlag != userDigitalUserValues.ControlFlag
                               || deviceDigitalUserValues.EventFlag != userDigitalUserValues.EventFlag
                               || deviceDigitalUserValues.GeneralInterrogationFlag != userDigitalUserValues.GeneralInterrogationFlag
                               || deviceDigitalUserValues.DataItem?.Equals(userDigitalUserValues.DataItem) != true;
                    }
                }
                // If either side is not digital, matching numbers mean no change.
                return false;
            }

            return true;
        }

        /// <summary>
        /// Copies only user values, and only when both rows hold digital values; the data item is
        /// shared, not copied.
        /// </summary>
        public void CopyValuesFrom(Iec103DataConfDigitalRowItem OtherItem)
        {
            Iec103DigitalConfigValues curUserValues = UserValues as Iec103DigitalConfigValues;
            if (curUserValues != null)
            {
                Iec103DigitalConfigValues otherUserValues = OtherItem.UserValues as Iec103DigitalConfigValues;
                if (otherUserValues != null)
                {
                    curUserValues.DataItem = otherUserValues.DataItem;
                    curUserValues.FunctionNumber = otherUserValues.FunctionNumber;
                    curUserValues.InformationNumber = otherUserValues.InformationNumber;
                    curUserValues.Flags = otherUserValues.Flags;
                }
            }
        }

        /// <summary>
        /// Returns true when any user-visible field differs (description, the three flags,
        /// information or function number), and false when either side is not digital.
        /// </summary>
        public bool CompareVisuals(Iec103DataConfDigitalRowItem otherItem)
        {
            if (otherItem.DigitalUserValues != null && DigitalUserValues != null)
            {
                return otherItem.DigitalUserValues.DataItem?.Description != DigitalUserValues.DataItem?.Description
                    || otherItem.DigitalUserValues.GeneralInterrogationFlag != DigitalUserValues.GeneralInterrogationFlag
                    || otherItem.DigitalUserValues.EventFlag != DigitalUserValues.EventFlag
                    || otherItem.DigitalUserValues.ControlFlag != DigitalUserValues.ControlFlag
                    || otherItem.DigitalUserValues.InformationNumber != DigitalUserValues.InformationNumber
                    || otherItem.DigitalUserValues.FunctionNumber != DigitalUserValues.FunctionNumber;
            }
            return false;
        }

        public override bool IsValid()
        {
            // Adds the requirement that a data item has been selected.
            return base.IsValid() && DigitalUserValues.DataItem != null;
        }
    }
}
