namespace Studio.Data.Driver.File
{
	using System;

	/// <summary>
	/// Class that describes a control setting type, that is used by specific family drivers and features with additional values of the family settings
	/// </summary>
	public class ASettingCellEx : ASettingCell
	{
        /// <summary>
        /// The Array of strings with the indexes that correspond to the contais of the Cell 
        /// </summary>
        public string[] IndexStrings;

		/// <summary>
		/// boolean value which shows the cell is enabled, User can edit the value of the cell or not
		/// </summary>
		public ValueType Enabled;

		/// <summary>
		/// boolean value which help to performe before setting check for the value of the cell.
		/// Can be used in cases when there are some limitations for the value of cell depending on the
		/// another cells value.
		/// </summary>
		public ValueType CheckLimitations;

		/// <summary>
		/// The maximum value of the cell
		/// </summary>
		protected string m_maxValue;

		/// <summary>
		/// The minimum value of the cell
		/// </summary>
		protected string m_minValue;

		/// <summary>
		/// The unit of the cell
		/// </summary>
		protected string m_unit;

		/// <summary>
		/// The step size of the cell
		/// </summary>
		protected string m_stepSize;

		/// <summary>
		/// The multiplier of the cell
		/// </summary>
		protected string m_multiplier;

		/// <summary>
		/// The type of the cell
		/// </summary>
		protected Enum m_type;

        /// <summary>
        /// Constructor of an ASetting cell with Row and Column Attributes
        /// </summary>
        /// <param name="col">The cell's column number</param>
        /// <param name="row">The cell's row number</param>
        public ASettingCellEx(ValueType col, ValueType row) : base(col, row)
        {
        }

        /// <summary>
        /// Property to get and set the maximum value of the cell
        /// </summary>
        public string MaxValue
        {
            // These limits are kept as strings and are never compared or parsed in this class.
            get
            {
                // Null until assigned; the constructor leaves it unset.
                return this.m_maxValue;
            }
            set
            {
                // Null is stored as an empty string.
                this.m_maxValue = null == value ? string.Empty : value;
            }
        }

        /// <summary>
        /// Property to get and set the minimum value of the cell
        /// </summary>
        public string MinValue
        {
            get
            {
                return this.m_minValue;
            }
            set
            {
                // Null is stored as an empty string.
                this.m_minValue = null == value ? string.Empty : value;
            }
        }

        /// <summary>
        /// Property to get and set the unit of the cell
        /// </summary>
        public string Unit
        {
            get
            {
                return this.m_unit;
            }
            set
            {
                // Null is stored as an empty string.
                this.m_unit = null == value ? string.Empty : value;
            }
        }

        /// <summary>
        /// Property to get and set the step size of the cell
        /// </summary>
        public string StepSize
        {
            get
            {
                return this.m_stepSize;
            }

            set
            {
                // Null is stored as an empty string.
                this.m_stepSize = null == value ? string.Empty : value;
            }
        }

        /// <summary>
        /// Property to get and set the multiplier of the cell
        /// </summary>
        public string Multiplier
        {
            get
            {
                return this.m_multiplier;
            }
            set
            {
                // Null is stored as an empty string.
                this.m_multiplier = null == value ? string.Empty : value;
            }
        }

        /// <summary>
        /// Property to get and set the data type of the cell
        /// </summary>
        public Enum Type
        {
            get
            {
                // Null until first assigned, because the constructor does not set a type.
                return this.m_type;               
            }
            set
            {
                // Null becomes ISetting.tagDataType.eInvalidType, so after any assignment the type
                // is never null.
                this.m_type = null == value ? ISetting.tagDataType.eInvalidType : value;
            }
        }
	}
}
