using System.Linq;
using DataModel.G5;
using RelayCom.VepsetStack;

namespace RelayCom.VS4Codecs
{
    /// <summary>
    /// Decodes a Profibus list item: value 0 is the delimiter, each further value one entry
    /// whose attributes are separated by it; the attribute names are the item's range options.
    /// </summary>
    public static class ProfibusListCodec
    {
        /// <summary>
        /// Null when the item holds no delimiter.
        /// </summary>
        public static ProfibusList ParseNewList(DBItem item)
        {
            var values = item?.GetUserValueArray();
            if (values == null || values.Length == 0 || string.IsNullOrEmpty(values[0]))
            {
                return null;
            }

            string delimiter = values[0];
            return new ProfibusList
            {
                Delimiter = delimiter,
                AttributeNames = item.RangeOptions ?? new string[0],
                DataContainer = item.Parameter,
                StartIndex = 1,
                ReadOnly = !item.Parameter.CanBeWritten,
                Entries = values.Skip(1).Select((v, i) =>
                {
                    var parts = (v ?? string.Empty).Split(new[] { delimiter }, System.StringSplitOptions.None);
                    return new ProfibusListEntry { ID = (i + 1).ToString(), Values = parts, OriginalValues = (string[])parts.Clone() };
                }).ToArray()
            };
        }
    }
}
