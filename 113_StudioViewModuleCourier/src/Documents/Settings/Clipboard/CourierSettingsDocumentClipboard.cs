/*
 * Copies one setting onto another of the same type, choosing how to carry the value across by the
 * kind of setting. For indexed destinations, the source value is matched against the source's
 * index strings and the match position, as text, is written; with no match the raw value is
 * copied. Settings in the two multiplier formats are converted to a number, scaled by their base
 * multiplier and written in dot format. All other settings copy the value directly, and in every
 * case that passes the guard the description follows.
 */
using System;
using Studio.Data.Driver;
using Studio.View.Module.Document;
using Studio.View.Module.Document.SettingsDocumentClipboards;
using Studio.View.Controls;

namespace Studio.View.Module.Courier.Documents.Settings.Clipboard
{
    /// <summary>
    /// Represents courier clipboard.
    /// </summary>
    public class CourierSettingsDocumentClipboard : SettingsDocumentClipboard
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="CourierSettingsDocumentClipboard"/> class.
        /// </summary>
        public CourierSettingsDocumentClipboard()
        { }

        /// <summary>
        /// Copies a setting.
        /// </summary>
        /// <param name="destination">The destination.</param>
        /// <param name="source">The source.</param>
        /// <returns>Whether the <paramref name="source"/> has been copied or not.</returns>
        public override bool CopySetting(ISetting destination, ISetting source)
        {
            // Nothing is written when this guard fails, so a false result leaves the destination
            // untouched.
            if (source == destination || destination == null || source == null || destination.Type != source.Type || !destination.Enabled || !source.Enabled)
                return false;

            // Indexed setting.
            if (destination.IndexStrings != null && destination.IndexStrings.Count > 0)
            {
                string sIndex = null;
                int index = 0;
                // Positions are counted in the source's list and the first match after trimming
                // wins; for example, value " B" against ["A", "B"] yields "1".
                foreach (string param in source.IndexStrings)
                {
                    if (param.Trim() == source.Value.Trim())
                    {
                        sIndex = index.ToString();
                        break;
                    }
                    index++;
                }
                if (sIndex == null)
                    destination.Value = source.Value;
                else
                    destination.Value = sIndex;
            }
            // Multipler setting.
            else if (source.Type == ISetting.tagDataType.TYPE_SETTING_DATA_FORMAT_X101 ||
                     source.Type == ISetting.tagDataType.TYPE_SETTING_DATA_FORMAT_X103)
            {
                // A parse or conversion failure leaves the destination value unchanged, but the
                // description is still copied and true is returned.
                try
                {
                    double dValue = MultiplerParser.ToDouble(source.Value);
                    double sMultiplerValue = Conversions.ConvertToDouble(MultiplerParser.GetBaseValue(source.Value));
                    destination.Value = Conversions.ToDotFormat(dValue * sMultiplerValue);
                }
                catch { }
            }
            // Other setting.
            else
                destination.Value = source.Value;

            destination.Description = source.Description;

            return true;
        }
    }
}
