using System; 
using System.Collections.Generic;

namespace Studio.View.Module.Document
{
    /// <summary>
    /// Class holding information about differences between 2 settings files
    /// </summary>
    public class CompareInfo
    {
        private int mColumn = -1;
        /// <summary>
        /// Column of the setting that will be compared with
        /// <see cref="Row"/>
        /// </summary>
        public int Column
        {
            get { return mColumn; }
            set { mColumn = value; }
        }

        private int mRow = -1;
        /// <summary>
        /// Row of the setting that will be compared with
        /// <see cref="Column"/>
        /// </summary>
        public int Row
        {
            get { return mRow; }
            set { mRow = value; }
        }

        private string mGroupName = string.Empty;
        /// <summary>
        /// Group in which setting is displayed
        /// </summary>
        public string GroupName
        {
            get { return mGroupName; }
            set { mGroupName = value; }
        }

        /// <summary>
        /// Address that will be displayed in the compare comp
        /// </summary>
        public string Address { get { return GetAddress(mColumn, mRow); } }

        /// <summary>
        /// Get the compare address <see cref="Address"/> based on column - row
        /// </summary>
        /// <param name="column"></param>
        /// <param name="row"></param>
        /// <returns></returns>
        public static string GetAddress(int column, int row)
        {
            // Decimal column.row. This is also the key in CompareInfoCollection, so two settings
            // with the same column and row share one entry even if their groups differ. Example: 3
            // and 14 give "3.14".
            return string.Format("{0}.{1}", column, row);
        }

        private string mNameA = string.Empty;
        /// <summary>
        /// Setting name in value A
        /// </summary>
        public string NameA
        {
            get { return mNameA; }
            set { mNameA = value; }
        }

        private string mNameB = string.Empty;
        /// <summary>
        /// Setting name in value B
        /// </summary>
        public string NameB
        {
            get { return mNameB; }
            set { mNameB = value; }
        }

        private string mValueA = string.Empty;
        /// <summary>
        /// First found setting value
        /// </summary>
        public string ValueA
        {
            get { return mValueA; }
        }

        private string mValueB = string.Empty;
        /// <summary>
        /// Second found setting value
        /// </summary>
        public string ValueB
        {
            get { return mValueB; }
        }

        /// <summary>
        /// Is the settings being compared conflicting, different
        /// </summary>
        public bool IsConflict
        {
            get
            {
                // A setting shown on only one side is reported through IsOnlyOptionA or
                // IsOnlyOptionB, never as a conflict.
                if ((this.IsOnlyOptionA == true) || (this.IsOnlyOptionB == true))
                {
                    return false;
                }

                bool isConflict = false;

                if ( (this.IsVisibleA == false) && (this.IsVisibleB == false) )
                {
                    //they do not conflict if they are invisible one and the another (both)
                    isConflict = false;
                }
                else
                {
                    // Two single-value settings are compared by their first value, using an
                    // ordinal, case-sensitive comparison.
                    if ( (this.IsMultivaluedA == false) && (this.IsMultivaluedB == false) )
                    {
                        //normal settings - compare value
                        isConflict = ( string.Equals( mValueA, mValueB, System.StringComparison.InvariantCulture ) == false );
                    }
                    else
                    {
                        // A multi-valued setting against a single-valued one is always a conflict,
                        // whatever the values are.
                        if ( (this.IsMultivaluedA == true) && (this.IsMultivaluedB == false) )
                        {
                            //logic in file A - conflict
                            isConflict = true;
                        }
                        else if ( (this.IsMultivaluedA == false) && (this.IsMultivaluedB == true) )
                        {
                            //logic in file B - conflict
                            isConflict = true;
                        }
                        else if ( (this.IsMultivaluedA == true) && (this.IsMultivaluedB == true) )
                        {
                            //logic in both files - compare value list
                            if ( this.ValuesListA.Count != this.valuesListB.Count )
                            {
                                //different number of values
                                isConflict = true;
                            }
                            else
                            {
                                // Lists of equal length are compared position by position, so the
                                // same values in a different order still conflict.
                                for ( int i = 0 ; i < this.ValuesListA.Count ; i++ )
                                {
                                    if ( this.ValuesListA[i].Equals( this.valuesListB[i], System.StringComparison.InvariantCulture ) == false )
                                    {
                                        //there is at least a values that does not match
                                        isConflict = true;
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
                 
                return isConflict;
            }
        }

        /// <summary>
        /// Is the setting present only in setting A
        /// </summary>
        public bool IsOnlyOptionA
        {
            get
            {
                return ( (this.IsVisibleB == false) && (this.IsVisibleA == true) );
            }
        }

        /// <summary>
        /// Is the setting present only in setting B
        /// </summary>
        public bool IsOnlyOptionB
        {
            get
            {
                return ( (this.IsVisibleA == false) &&  (this.IsVisibleB == true) );
            }
        }

        private bool mVisibleA = false;
        /// <summary>
        /// Is the setting present in setting A
        /// </summary>
        public bool IsVisibleA 
        {
            get { return this.mVisibleA; }
            set { this.mVisibleA = value; }
        }

        private bool mVisibleB = false;
        /// <summary>
        /// Is the setting present in setting B
        /// </summary>
        public bool IsVisibleB 
        {
            get { return this.mVisibleB; }
            set { this.mVisibleB = value; }
        }
        public bool IsVisible
        {
            get { return this.mVisibleA || this.mVisibleB; }
        }

        private bool mEnabledA = false;
        public bool IsEnabledA
        {
            get { return this.mEnabledA; }
            set { this.mEnabledA = value; }
        }

        private bool mEnabledB = false;
        public bool IsEnabledB
        {
            get { return this.mEnabledB; }
            set { this.mEnabledB = value; }
        }
        
        private bool mEnabledAFP = false;
        public bool IsEnabledAFP
        {
            get { return this.mEnabledAFP; }
            set { this.mEnabledAFP = value; }
        }

        private bool mEnabledBFP = false;
        public bool IsEnabledBFP
        {
            get { return this.mEnabledBFP; }
            set { this.mEnabledBFP = value; }
        }
        /// <summary>
        /// Is the settings work in multivalued mode for setting A
        /// </summary>
        public bool IsMultivaluedA
        {
            get
            {
                //setting is considered to work in multivalue mode if we have at least 2 different values
                if ( ( this.valuesListA == null ) || ( this.valuesListA.Count <= 1 ) )
                {
                    return false;
                }
                return true;
            }
        }

        /// <summary>
        /// Is the settings work in multivalued mode for setting B
        /// </summary>
        public bool IsMultivaluedB
        {
            get
            {
                //setting is considered to work in multivalue mode if we have at least 2 different values
                if ( ( this.valuesListB == null ) || ( this.valuesListB.Count <= 1 ) )
                {
                    return false;
                }
                return true;
            }
        }

        private List<string> valuesListA = null;
        /// <summary>
        /// List of values of the setting if this one is multivalued (logics)
        /// </summary>
        public List<string> ValuesListA
        {
            get { return this.valuesListA; }
            set
            {
                // Setting the list also resets ValueA to its first entry, or to null when the list
                // is null or empty.
                this.valuesListA = value;

                this.mValueA = null;
                if ( (this.valuesListA != null) && (this.valuesListA.Count > 0) )
                {
                    this.mValueA = valuesListA[0];
                }
            }
        }

        private List<string> valuesListB = null;
        /// <summary>
        /// List of values of the setting if this one is multivalued (logics)
        /// </summary>
        public List<string> ValuesListB
        {
            get { return this.valuesListB; }
            set
            {
                // Setting the list also resets ValueB to its first entry, or to null when the list
                // is null or empty.
                this.valuesListB = value;

                this.mValueB = null;
                if ( (this.valuesListB != null) && (this.valuesListB.Count > 0) )
                {
                    this.mValueB = valuesListB[0];
                }
            }
        }

	private string mTypeA;
	public string TypeA
	{
	    get
	    {
		return mTypeA;
	    }

	    set
	    {
		mTypeA = value;
	    }
	}

	private string mTypeB;
	public string TypeB
	{
	    get
	    {
		return mTypeB;
	    }

	    set
	    {
		mTypeB = value;
	    }
	}

	private string mDescriptionA;

	/// <summary>
	/// Description of the setting in file A.
	/// </summary>
	public string DescriptionA
	{
	    get
	    {
		return mDescriptionA;
	    }

	    set
	    {
		mDescriptionA = value;
	    }
	}

	private string mDescriptionB;

	/// <summary>
	/// Description of the setting in file B.
	/// </summary>
	public string DescriptionB
	{
	    get
	    {
		return mDescriptionB;
	    }

	    set
	    {   
		mDescriptionB = value;
	    }
	}

        /// <summary>
        /// Init Constructor
        /// </summary>
        public CompareInfo() : this(-1, -1)
        {
        }

        /// <summary>
        /// Init constructor
        /// </summary>
        public CompareInfo(int column, int row) : this(column, row, string.Empty)
        {
        }

        /// <summary>
        /// Init constructor
        /// </summary>
        public CompareInfo(int column, int row, string groupName) : this(column, row, groupName, string.Empty, string.Empty, string.Empty, string.Empty, null, null)
        {
        }

        /// <summary>
        /// Init constructor
        /// </summary>
        /// <param name="column"></param>
        /// <param name="row"></param>
        /// <param name="groupName"></param>
        /// <param name="nameA"></param>
        /// <param name="nameB"></param>
        /// <param name="valueA"></param>
        /// <param name="valueB"></param>
        /// <param name="valuesListA"></param>
        /// <param name="valuesListB"></param>
        public CompareInfo(int column, int row, string groupName, string nameA, string nameB, string valueA, string valueB, List<string> valuesListA, List<string> valuesListB) 
        {
            // The list fields are set directly, so valueA and valueB are kept as given and not
            // taken from the lists.
            mColumn = column;
            mRow = row;
            mGroupName = groupName;
            mNameA = nameA;
            mNameB = nameB;
            mValueA = valueA;
            mValueB = valueB;
            this.valuesListA = valuesListA;
            this.valuesListB = valuesListB;
        }
    }

    /// <summary>
    /// Collection of data for a compare operation
    /// </summary>
    public class CompareInfoCollection : System.Collections.ObjectModel.KeyedCollection<string, CompareInfo>
    {
        /// <summary>
        /// Left/rigt selection of view
        /// </summary>
        public enum Side
        {
            /// <summary>
            /// Left side info
            /// </summary>
            FileLeft,
            /// <summary>
            /// Right side info
            /// </summary>
            FileRight
        }

        /// <summary>
        /// Construtor
        /// </summary>
        public CompareInfoCollection()
        {
        }

        /// <summary>
        /// Extract unique key for <see cref="CompareInfo"/>
        /// </summary>
        /// <param name="item"></param>
        /// <returns></returns>
        protected override string GetKeyForItem(CompareInfo item)
        {
            // Items are keyed by column.row only; adding a second item with the same address
            // throws.
            return item.Address;
        }

        /// <summary>
        /// Extract the <see cref="CompareInfo"/> based on col - row
        /// </summary>
        /// <param name="col">Column of the setting</param>
        /// <param name="row">Row of the setting</param>
        /// <param name="groupName">Group that the setting is placed</param>
        /// <returns></returns>
        private CompareInfo GetItem(int col, int row, string groupName)
        {
            string key = CompareInfo.GetAddress(col, row);
            if (this.Contains(key))
            {
                return this[key];
            }
            else
            {
                // Address not seen yet: a new entry is created and added. The group name is used
                // only at this point.
                CompareInfo item = new CompareInfo(col, row, groupName);
                this.Add(item);
                return item;
            }
        }

        /// <summary>
        /// Utility function to set metadata about settings to be compared
        /// </summary>
        /// <param name="option"></param>
        /// <param name="col"></param>
        /// <param name="row"></param>
        /// <param name="groupName"></param>
        /// <param name="name"></param>
        /// <param name="valuesList"></param>
        public void SetItem(Side option, int col, int row, string groupName, string name, List<string> valuesList, bool visible, bool enabled, bool fpenabled, string type, string description)
        {
            CompareInfo comp = this.GetItem(col, row, groupName);

            // Names are trimmed; a null name is stored as empty.
            string trimmedName = (string.IsNullOrEmpty(name) ? string.Empty : name.Trim());
            
            switch (option)
            {
                case Side.FileLeft:
                    comp.NameA         = trimmedName; 
                    comp.ValuesListA   = valuesList; 
                    // Visibility can only be switched on: once one call marks the side visible,
                    // later calls for that address keep it visible. The name, values and other
                    // fields are overwritten on each call.
                    comp.IsVisibleA    = (!comp.IsVisibleA ? visible   : true );
                    comp.IsEnabledA    = enabled;
                    comp.IsEnabledAFP  = fpenabled; 
		    comp.TypeA         = type;
	            comp.DescriptionA  = description; 

                    break;
                case Side.FileRight:
                    comp.NameB         = trimmedName; 
                    comp.ValuesListB   = valuesList; 
                    comp.IsVisibleB    = (!comp.IsVisibleB ? visible   : true );
                    comp.IsEnabledB    = enabled;
                    comp.IsEnabledBFP  = fpenabled;
		    comp.TypeB         = type; 
		    comp.DescriptionB  = description;

                    break;
            }
        }
    }
}
