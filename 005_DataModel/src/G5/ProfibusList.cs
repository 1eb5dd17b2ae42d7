using System;

namespace DataModel.G5
{
    /// <summary>
    /// Remote profibus list connection
    /// </summary>
    public class ProfibusList
    {
        /// <summary>
        /// Contains the attribute names of the list
        /// </summary>
        public string[] AttributeNames { get; set; }

        /// <summary>
        /// Contains units of the attribute list
        /// </summary>
        public string[] Units { get; set; }

        /// <summary>
        /// Contains all entries of the profibus list
        /// </summary>
        public ProfibusListEntry[] Entries { get; set; }

        /// <summary>
        /// Delimiter used to delimit multiple lines of values
        /// </summary>
        public string Delimiter { get; set; }

        /// <summary>
        /// Contains the raw datacontainer of the parameter to which this list belongs
        /// </summary>
        public Parameter DataContainer { get; set; }

        /// <summary>
        /// Contains the start index as forwarded to the device
        /// </summary>
        public int StartIndex { get; set; } = -1;

        /// <summary>
        /// Parameterizable or display-only
        /// </summary>
        public bool ReadOnly { get; set; } = true;
    }

    /// <summary>
    /// One row of a profibus list, holding the raw and the reformatted value strings.
    /// </summary>
    public class ProfibusListEntry
    {
        /// <summary>
        /// Creation timestamp of the entry
        /// </summary>
        public DateTime Timestamp { get; set; }

        /// <summary>
        /// Value of a profibus list entry as 'ID|Value1|Value2..ValueN'
        /// </summary>
        public string[] OriginalValues { get; set; }

        /// <summary>
        /// Modified Strings to match the expected format
        /// </summary>
        public string[] Values { get; set; }

        /// <summary>
        /// ID value, retrieved from the value string
        /// </summary>
        public string ID { get; set; }

        /// <summary>
        /// Evaluates whether this is an option (FWS/SWT/RWT/LWT)
        /// </summary>
        public bool IsOption
        {
            get
            {
                // An option's first value starts with 'L', at least three digits and a colon; the
                // length check needs at least five characters.
                return Values != null
                    && Values.Length > 0
                    && Values[0].Length > 4
                    && System.Text.RegularExpressions.Regex.IsMatch(Values[0], "^L\\d{3,}:");
            }
        }

        public override string ToString()
        {
            // A single space rather than an empty string, so a row with no values still shows
            // something.
            if (Values == null)
            {
                return " ";
            }

            // Only the first value is shown; an empty, non-null Values array throws here.
            return Values[0];
        }
    }
}
