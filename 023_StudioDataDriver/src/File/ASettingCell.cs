namespace Studio.Data.Driver.File
{
    using System;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// Class that describes a control setting type, that is used by all Relay drivers, with specific values of the family settings
    /// </summary>
    [SuppressMessage("Microsoft.Globalization", "CA1303:DoNotPassLiteralsAsLocalizedParameters", MessageId="System.ArgumentOutOfRangeException.#ctor(System.String,System.String)" )]
    [SuppressMessage("Microsoft.Performance", "CA1804:RemoveUnusedLocals", MessageId = "ee")]
    public class ASettingCell
    {
        /// <summary>
        /// The Name of the cell
        /// </summary>
        protected string m_name;

        /// <summary>
        /// The address of the cell in the file
        /// </summary>
        protected ValueType m_address;

        /// <summary>
        /// The value of the cell
        /// </summary>
        protected string m_value;

        /// <summary>
        /// The default value of the cell
        /// </summary>
        protected string m_defaultValue;

        /// <summary>
        /// Constructor of an ASetting cell with Address, Name, and Value atttributes
        /// </summary>
        /// <param name="address">The address of the cell</param>
        /// <param name="name">The name of the cell</param>
        /// <param name="value">The value of the cell</param>
        public ASettingCell(ValueType address, string name, string value)
        {
            // These fields are stored as given, so a null name or value here stays null. Only the
            // property setters replace null with an empty string.
            this.m_address = address;
            this.m_value = value;
            this.m_name = name;
        }

        /// <summary>
        /// Constructor of an ASetting cell with Address and Value atttributes
        /// </summary>
        /// <param name="address">The address of the cell</param>
        /// <param name="value">The value of the cell</param>
        public ASettingCell(ValueType address, string value)
        {
            // The name stays null with this constructor until the Name property is set.
            this.m_address = address;
            this.m_value = value;
        }
 
        /// <summary>
        /// Constructor of an ASetting cell only with its address
        /// </summary>
        /// <param name="address">The address of the cell</param>
        public ASettingCell(ValueType address)
		{
			// Name and value both stay null until their properties are set.
			this.m_address = address;
		}

        /// <summary>
        /// Constructor of an ASetting cell only by taking into account the row and column as separate members
        /// </summary>
        /// <param name="col">The cell's column number</param>
        /// <param name="row">The cell's row number</param>
        [SuppressMessage("Microsoft.Usage", "CA2219:DoNotRaiseExceptionsInUnexpectedLocations", Justification = "Due to errors in Microsoft VS that are not corrected")]
        public ASettingCell(ValueType col, ValueType row)
		{
            // Packs the column into the upper bits and the row into the low 8 bits, e.g. col 3,
            // row 5 gives 3 << 8 | 5 = 773 (0x305). Both arguments must box an int, or the
            // unboxing cast throws InvalidCastException. A row above 255 overlaps the column bits.
            this.m_address = (int)col << 8 | (int)row;
        }

        /// <summary>
        /// Property to get and set the name of the cell
        /// </summary>
        public string Name
        {
            get
            {
                // Can still return null when the constructor did not set a name.
                return this.m_name;
            }
            set
            {
                // Null is stored as an empty string, so after any assignment the getter never
                // returns null.
                this.m_name = null == value ? string.Empty : value;
            }
        }

        /// <summary>
        /// Property to get and set the address of the cell
        /// </summary>
        public ValueType Address
        {
            get
            {
                return this.m_address;
            }
            set
            {
                // Stored as given, with no null check; the packed form from the col/row
                // constructor is not enforced.
                this.m_address = value;
            }
        }

        /// <summary>
        /// Property to get and set the value of the cell
        /// </summary>
        public string Value
        {
            get
            {
                return this.m_value;
            }
            set
            {
                // Null is normalised to an empty string, the same rule as Name.
                this.m_value = null == value ? string.Empty : value;
            }
        }

        /// <summary>
        /// The address as four hex digits, column then row (e.g. "0A02").
        /// </summary>
        public string AddressAsHexString()
        {
            return Convert.ToInt32(this.m_address).ToString("X4");
        }

        /// <summary>
        /// Property to get and set the default value of the cell
        /// </summary>
        public string DefaultValue
        {
            get
            {
                // Null until first assigned; no constructor sets a default value.
                return this.m_defaultValue;
            }
            set
            {
                // Null is normalised to an empty string.
                this.m_defaultValue = null == value ? string.Empty : value;
            }
        }
    }
}
