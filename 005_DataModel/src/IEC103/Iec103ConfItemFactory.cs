/*
 * Turns IEC-103 configuration rows into row items and builds new rows for insertion.
 * ParseRawDataIntoItem picks the digital or analog regex and matches it against both the user
 * string and the device string. It hands both matches to a constructor that fills the user values
 * first and then the device values, each through the same local helper. Data items are looked up
 * through Iec103OptionList, and a warning is logged when a found item carries a negative index.
 * CreateNewDigitalRow and CreateNewAnalogRow instead seed a new row from the previous row or from
 * default constants.
 */
using VelraBex.Common;
using VelraBex.Infrastructure.Common.Extensions;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using VelraBex.Infrastructure.Enums;

namespace DataModel.IEC103
{
    /// <summary>
    /// Factory class for constructing objects for a single item of IEC-103 config.
    /// </summary>
    public static class Iec103ConfItemFactory
    {
        /// <summary>
        /// Overload for callers that have only user data: it forwards string.Empty as the device
        /// data.
        /// </summary>
        public static Iec103DataConfRowItem ParseRawDataIntoItem(string rawUserData,
                                                                   List<Iec103OptionList> selectableItems,
                                                                   bool isDigital)
        {
            return ParseRawDataIntoItem(rawUserData, string.Empty, selectableItems, isDigital);
        }
        /// <summary>
        /// Parses raw user and device data into an IEC-103 row item.
        /// </summary>
        /// <param name="rawUserData">Raw user data.</param>
        /// <param name="rawDeviceData">Raw device data.</param>
        /// <param name="selectableItems">List of selectable items.</param>
        /// <param name="isDigital">If the parse is for digital values or not.</param>
        /// <returns>IEC-103 data item</returns>
        public static Iec103DataConfRowItem ParseRawDataIntoItem(string rawUserData,
                                                                 string rawDeviceData,
                                                                   List<Iec103OptionList> selectableItems,
                                                                   bool isDigital)
        {
            // "1=64\76\160\16\1\8,255,1" FAN analog
            // "1=255\16\1\1\A" FAN digital
            Iec103DataConfRowItem item = null;
            // Both branches follow the same shape and differ only in the pattern and the
            // constructor. The result is null when neither string matches, so callers must expect
            // a null row.
            if (isDigital)
            {
                string pattern = Iec103Constants.DIGITAL_ROW_ITEM_PATTERN;
                var userMatch = Regex.Match(rawUserData, pattern);
                var deviceMatch = Regex.Match(rawDeviceData, pattern);
                // A row is built when either side matches, so a row that exists only on the device
                // still produces an item.
                if (userMatch.Success || deviceMatch.Success)
                {
                    item = ConstructDigitalRowItemFromMatch(userMatch, deviceMatch, selectableItems);
                }
            }
            else
            {
                string pattern = Iec103Constants.ANALOG_ROW_ITEM_PATTERN;
                var userMatch = Regex.Match(rawUserData, pattern);
                var deviceMatch = Regex.Match(rawDeviceData, pattern);
                if (userMatch.Success || deviceMatch.Success)
                {
                    item = ConstructAnalogRowItemFromMatch(userMatch, deviceMatch, selectableItems);
                }
            }

            return item;
        }

        /// <summary>
        /// Parses values from regex group matches and creates IEC-103 analog data item.
        /// </summary>
        private static Iec103DataConfAnalogRowItem ConstructAnalogRowItemFromMatch(
            Match m,
            Match deviceMatch,
            List<Iec103OptionList> selectableItemLists)
        {
            // The row index comes from the user match when it succeeded and from the device match
            // otherwise. m.Success becomes the row's existing-item flag, so a device-only row is
            // created as not existing.
            var parsedItem = new Iec103DataConfAnalogRowItem(m.Success
                ? m.GetMatchValue(Iec103Constants.INDEX_KEY)
                : deviceMatch.GetMatchValue(Iec103Constants.INDEX_KEY), m.Success);
            // User values are set before device values. Each call to SetAnalogValuesItem passes
            // isUserValue so SetValues knows which side it fills.
            if (m.Success)
            {
                SetAnalogValuesItem(m, parsedItem, true);
            }
            if (deviceMatch.Success)
            {
                SetAnalogValuesItem(deviceMatch, parsedItem, false);
            }

            return parsedItem;

            void SetAnalogValuesItem(Match match, Iec103DataConfAnalogRowItem iec103DataConfAnalogRowItem, bool isUserValue)
            {
                // The measurands group is passed as one string, so a single row can resolve to
                // several data items within one option list.
                var analogConfigValues = new Iec103AnalogConfigValues
                {
                    FunctionNumber = match.GetMatchValueInt(Iec103Constants.FUNCTION_NUMBER_KEY),
                    InformationNumber = match.GetMatchValueInt(Iec103Constants.INFORMATION_NUMBER_KEY),
                    ASDU = GetASDUFromMatch(match),
                    DataItems = Iec103OptionList.FindDataItems(selectableItemLists,
                        match.GetMatchValueInt(Iec103Constants.LIST_INDEX_KEY),
                        match.GetMatchValue(Iec103Constants.MEASURANDS_KEY))
                };
                // A negative IntIndex or ListIndex on any returned item is treated as a failed
                // lookup and only logged. The values are still stored, so a row with unresolved
                // items stays in the model.
                if (analogConfigValues.DataItems.Any(dataItem => dataItem.IntIndex < 0) ||
                    analogConfigValues.DataItems.Any(dataItem => dataItem.ListIndex < 0))
                {
                    EPLogger.Current.Warn(LogPrefix.CommonGui,
                        $"{nameof(Iec103ConfItemFactory)}.{nameof(ParseRawDataIntoItem)}", null,
                        iec103DataConfAnalogRowItem.ToDeviceString(), selectableItemLists, true);
                }
                iec103DataConfAnalogRowItem.SetValues(analogConfigValues, isUserValue);
            }
        }
        /// <summary>
        /// Finds the ASDU by reverse lookup, matching the captured text against the values of
        /// AsduNames. When no value matches, FirstOrDefault yields a default pair, so the result is
        /// the enum's default value rather than an error.
        /// </summary>
        private static Iec103Constants.ASDU GetASDUFromMatch(Match m)
        {
            var asduString = m.GetMatchValue(Iec103Constants.ASDU_KEY);
            return Iec103Constants.AsduNames.FirstOrDefault(keyVal => keyVal.Value == asduString).Key;
        }

        /// <summary>
        /// Parses values from regex group matches and creates IEC-103 digital data item.
        /// </summary>
        private static Iec103DataConfDigitalRowItem ConstructDigitalRowItemFromMatch(Match m, Match deviceMatch, List<Iec103OptionList> selectableItems)
        {
            // Follows the same rule as the analog case: the index comes from the user match if it
            // succeeded, otherwise from the device match, and the existing-item flag follows the
            // user match.
            var parsedItem = new Iec103DataConfDigitalRowItem(m.Success
                ? m.GetMatchValue(Iec103Constants.INDEX_KEY)
                : deviceMatch.GetMatchValue(Iec103Constants.INDEX_KEY), m.Success);
            // The event flag text is read from both matches before the success checks. Each value
            // is used only by the call for its own matched side.
            var flagVal = m.GetMatchValue(Iec103Constants.EVENTS_KEY);
            var deviceFlagVal = deviceMatch.GetMatchValue(Iec103Constants.EVENTS_KEY);
            if (m.Success)
            {
                AddDigitalValueItem(m, parsedItem, flagVal, true);
            }
            if (deviceMatch.Success)
            {
                AddDigitalValueItem(deviceMatch, parsedItem, deviceFlagVal, false);
            }

            return parsedItem;

            void AddDigitalValueItem(Match match, Iec103DataConfDigitalRowItem iec103DataConfDigitalRowItem, string eventVal, bool isUserValue)
            {
                var digitalConfigValues = new Iec103DigitalConfigValues {
                    FunctionNumber = match.GetMatchValueInt(Iec103Constants.FUNCTION_NUMBER_KEY),
                    InformationNumber = match.GetMatchValueInt(Iec103Constants.INFORMATION_NUMBER_KEY)
                };

                // When the flag text does not parse, Flags keeps its default value instead of
                // failing the row.
                if (G5.IEC103.EventFlags.TryParse(eventVal, out var flags))
                {
                    digitalConfigValues.Flags = flags;
                }
                // Unlike the analog helper, this lookup uses the single MEASURAND_KEY group as an
                // integer, so a digital row refers to exactly one data item.
                digitalConfigValues.DataItem = Iec103OptionList.FindDataItem(
                    selectableItems,
                    match.GetMatchValueInt(Iec103Constants.LIST_INDEX_KEY),
                    match.GetMatchValueInt(Iec103Constants.MEASURAND_KEY));

                if (digitalConfigValues.DataItem.IntIndex < 0 || digitalConfigValues.DataItem.ListIndex < 0)
                {
                    EPLogger.Current.Warn(LogPrefix.CommonGui,
                        $"{nameof(Iec103ConfItemFactory)}.{nameof(ParseRawDataIntoItem)}", null,
                        iec103DataConfDigitalRowItem.ToDeviceString(), selectableItems, true);
                }
                iec103DataConfDigitalRowItem.SetValues(digitalConfigValues, isUserValue);
            }
        }

        /// <summary>
        /// Builds a new user-side digital row at position index that continues from previousItem
        /// when one exists.
        /// </summary>
        public static Iec103DataConfDigitalRowItem CreateNewDigitalRow(Iec103DataConfDigitalRowItem previousItem, Iec103DigitalDataItem dataItem, int index)
        {
            var item = new Iec103DataConfDigitalRowItem((index).ToLeftPadIndex(), true);
            var itemUserVals = item.DigitalUserValues;
            itemUserVals.DataItem = dataItem;
            if (previousItem != null)
            {
                var prevVals = previousItem.DigitalUserValues;
                // Display indexes continue one past the previous row. For example, a previous
                // UserDisplayIndex of "4" gives 5.
                item.SetDisplayIndex(Convert.ToInt32(previousItem.UserDisplayIndex) + 1);
                itemUserVals.FunctionNumber = prevVals.FunctionNumber;
                // The information number steps by one but is capped at byte.MaxValue. A previous
                // value of 254 gives 255, and a previous value of 255 stays 255.
                itemUserVals.InformationNumber = prevVals.InformationNumber < byte.MaxValue
                    ? prevVals.InformationNumber + 1
                    : byte.MaxValue;
                // Event flags are taken from the chosen data item only on this branch. A first row
                // keeps the default flags of its new config values.
                itemUserVals.Flags = dataItem.Flags;
            }
            else
            {
                // With no previous row, the new row is first in display order and uses the default
                // digital function and information numbers.
                item.SetDisplayIndex(0);
                itemUserVals.FunctionNumber = Iec103Constants.DEFAULT_DIGITAL_FUNCTION_NUMBER;
                itemUserVals.InformationNumber = Iec103Constants.DEFAULT_DIGITAL_INFORMATION_NUMBER;
            }

            return item;
        }
        /// <summary>
        /// Builds a new user-side analog row holding one data item. Unlike the digital variant, the
        /// caller supplies the display index.
        /// </summary>
        public static Iec103DataConfAnalogRowItem CreateNewAnalogRow(Iec103DataConfAnalogRowItem previousItem, int index, Iec103Constants.ASDU asdu, Iec103DataItem selectableItem, int displayIndex)
        {
            var item = new Iec103DataConfAnalogRowItem((index).ToLeftPadIndex(), true);
            var itemUserVals = item.AnalogUserValues;
            itemUserVals.ASDU = asdu;
            item.SetDisplayIndex(displayIndex);
            itemUserVals.DataItems.Add(selectableItem);

            if (previousItem != null)
            {
                var prevVals = previousItem.AnalogUserValues;
                itemUserVals.FunctionNumber = prevVals.FunctionNumber;
                // Uses the same capped increment as digital rows, so consecutive rows get
                // increasing information numbers up to 255.
                itemUserVals.InformationNumber = prevVals.InformationNumber < byte.MaxValue
                    ? prevVals.InformationNumber + 1
                    : byte.MaxValue;
            }
            else
            {
                // Only the first analog row gets the default function and information numbers;
                // later rows inherit them from their predecessor.
                itemUserVals.FunctionNumber = Iec103Constants.DEFAULT_ANALOG_FUNCTION_NUMBER;
                itemUserVals.InformationNumber = Iec103Constants.DEFAULT_ANALOG_INFORMATION_NUMBER;
            }

            return item;
        }
    }
}
