/*
 * Parses selectable IEC-103 data items out of parameter value strings. ParseIec103DataItem routes
 * a value to the analog parser when it contains the analog search string and to the digital parser
 * otherwise. Both parsers build the item from regex groups and translate its description through
 * the parameter's translator. A value that fails to parse is logged and returned as null; the
 * digital parser first retries with a partial pattern.
 */
using System.Text.RegularExpressions;
using System;
using VelraBex.Infrastructure.Common.Extensions;
using DataModel.G5.IEC103;
using DataModel.G5;
using VelraBex.Common;
using VelraBex.Infrastructure.Enums;

namespace DataModel.IEC103
{
    /// <summary>
    /// Factory class for creating selectable items for IEC-103 configuration.
    /// </summary>
    public static class Iec103DataRowItemsFactory
    {
        public static Iec103DataItem ParseIec103DataItem(
            string value, int listIndex, Parameter parameter)
        {
            // The choice rests only on a substring test, so any value lacking the analog marker is
            // handled as digital.
            if (value.Contains(Iec103Constants.ANALOG_DATA_ITEM_SEARCH_STRING))
            {
                return ParseIec103AnalogDataItem(value, listIndex, parameter);
            }

            return ParseIecDigitalDataItem(value, listIndex, parameter);
        }

        private static Iec103DataItem ParseIec103AnalogDataItem(string value, int listIndex, Parameter parameter)
        {
            // 1=0|pe|Voltage (A)
            Iec103DataItem parsedItem = null;
            string pattern = Iec103Constants.ANALOG_DATA_ITEM_PATTERN;
            var m = Regex.Match(value, pattern);
            if (m.Success)
            {
                // With the new translator, Translate is asked for the Name attribute and falls
                // back to the raw text when it returns null. Otherwise TranslateDescription is
                // used with the Description attribute.
                var translator = parameter.ParameterDB.Translator;
                var rawDescription = m.GetMatchValue(Iec103Constants.DESCRIPTION_KEY);
                var raw = new Iec103DataItem {
                    ListIndex = listIndex,
                    Index = m.GetMatchValue(Iec103Constants.INDEX_KEY),
                    Description = translator.NewVersion
                        ? translator.Translate(rawDescription, parameter.ItemName, VelraBex.Infrastructure.Enums.ParameterAttributeType.Name) ?? rawDescription
                            : translator.TranslateDescription(rawDescription, parameter.ItemName, VelraBex.Infrastructure.Enums.ParameterAttributeType.Description)
                };
                parsedItem = raw;
            }
            else
            {
                // A non-matching analog value is logged together with its list index, and the
                // method returns null instead of throwing.
                EPLogger.Current.Warn(LogPrefix.CommonGui,
                    $"{nameof(Iec103DataRowItemsFactory)}.{nameof(ParseIec103AnalogDataItem)} " +
                    $" Failed to parse analog IEC-103 item: {value}", null,
                    value, listIndex);
            }

            return parsedItem;
        }

        /// <summary>
        /// Tries the full digital pattern first. If that yields nothing and the value contains the
        /// event flags text, it retries with the partial pattern. The result can still be null
        /// after both attempts.
        /// </summary>
        private static Iec103DataItem ParseIecDigitalDataItem(string value, int listIndex, Parameter parameter)
        {
            var raw = GetDataItem(value, listIndex,
                Iec103Constants.DIGITAL_DATA_ITEM_PATTERN, parameter);

            if (raw == null)
            {
                EPLogger.Current?.Warn(LogPrefix.CommonGui,
                    $"{nameof(Iec103DataRowItemsFactory)}.{nameof(ParseIecDigitalDataItem)} " +
                    $" Failed to parse digital IEC-103 item: {value}", null,
                    value, listIndex);
                // Here EVENT_FLAGS_PATTERN is used as a plain substring for Contains, not as a
                // regex.
                if(value.Contains(Iec103Constants.EVENT_FLAGS_PATTERN))
                {
                    raw = GetDataItem(value, listIndex, Iec103Constants.PARTIAL_DIGITAL_DATA_ITEM_PATTERN, parameter);
                }
            }
            
            return raw;
        }

        /// <summary>
        /// Returns an Iec103DigitalDataItem typed as the base item, or null when the pattern fails,
        /// the events group is missing, or the flags fail to parse.
        /// </summary>
        private static Iec103DataItem GetDataItem(string value, int listIndex, string pattern, Parameter parameter)
        {
            // 1=0|GI|Room_temperature_high
            // 1=65535|Digital_output_1 for digital that are failed to get parsed
            Iec103DigitalDataItem parsedItem = null;
            var m = Regex.Match(value, pattern);
            if (m.Success)
            {
                var events = m.GetMatchValue(Iec103Constants.EVENTS_KEY);
                // A missing events group is logged and rejected.
                if (events == null)
                {
                    EPLogger.Current.Warn(LogPrefix.CommonGui,
                        $"{nameof(Iec103DataRowItemsFactory)}.{nameof(ParseIecDigitalDataItem)} " +
                        $" Failed to parse digital IEC-103 item", null, listIndex);
                    return null;
                }
                // A flag text that does not parse returns null without its own warning here; the
                // caller's warning still covers it.
                if (DataModel.G5.IEC103.EventFlags.TryParse(events, out var flags))
                {
                    var translator = parameter.ParameterDB.Translator;
                    var rawDescription = m.GetMatchValue(Iec103Constants.DESCRIPTION_KEY);
                    var raw = new Iec103DigitalDataItem {
                        ListIndex = listIndex,
                        Index = m.GetMatchValue(Iec103Constants.INDEX_KEY),
                        Flags = flags,
                        Description = translator.NewVersion
                            ? translator.Translate(rawDescription, parameter.ItemName, VelraBex.Infrastructure.Enums.ParameterAttributeType.Name) ?? rawDescription
                            : translator.TranslateDescription(rawDescription, parameter.ItemName, VelraBex.Infrastructure.Enums.ParameterAttributeType.Description)
                    };
                    parsedItem = raw;
                }
            }

            return parsedItem;
        }
    }
}
