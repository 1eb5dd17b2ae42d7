/*
 * One selectable data point from an option list, identified for equality by its description alone.
 */
using VelraBex.Common;
using System;

namespace DataModel.IEC103
{
    public class Iec103DataItem : IEquatable<Iec103DataItem>
    {
        public int ListIndex { get; set; }
        public string Index { get; set; }
        /// <summary>
        /// Parsed on every read and throws if Index is not numeric.
        /// </summary>
        public int IntIndex { get { return int.Parse(Index); } }
        public string Description { get; set; }

        public bool Equals(Iec103DataItem item)
        {
            if (item == null)
            {
                return false;
            }

            if (ReferenceEquals(this, item))
            {
                return true;
            }

            // ListIndex and Index are ignored, so two entries with the same description are equal;
            // GetHashCode matches this.
            return Description == item.Description;
        }

        public override int GetHashCode()
        {
            return Description?.GetHashCode() ?? 0;
        }

        public static Iec103DataItem BuildNoneSelectedItem(int listIndex, int measurand)
        {
            // Placeholder for a measurand not found in its list, marked by the "-" description but
            // keeping the list and measurand numbers.
            return new Iec103DataItem
            {
                Description = Iec103Constants.ANALOG_NONE_SELECTED_DESCRIPTION,
                Index = measurand.ToString(),
                ListIndex = listIndex
            };
        }

        public virtual bool IsValid()
        {
            return int.TryParse(Index, out int parsedIndex) && parsedIndex >= 0 && ListIndex >= 0 && !string.IsNullOrEmpty(Description);
        }
    }
}
