/*
 * Wraps one setting, addressed by file, group, column and cell ids, and reads its value, limits,
 * unit, flags and index strings from ACourierFileDll on every access; nothing is cached except the
 * name and an initial-value snapshot. ExportParameters turns these raw strings into an
 * ExportableParameters record chosen by data type, scaling numbers with SI prefixes into plain
 * base-unit figures. ImportParameters writes values back through the Value setter and then
 * re-reads them through IsEqualWithValue to report success. The #define DEBUG line keeps the
 * Debug.WriteLine and Debug.Assert calls in this file compiled in every build.
 */
#define DEBUG

using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Collections.ObjectModel;
using System.Globalization;
using Studio.Data.Model.Settings;

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// A setting element whose every property forwards the four stored ids to ACourierFileDll, so
    /// two instances with the same ids see the same native data.
    /// </summary>
    [Serializable]
    public class ACourierSetting : Studio.Data.Driver.File.ASettingElement, ISetting, IExportableSetting, IImportableSetting
    {
        /// <summary>
        /// The four ids are passed unchanged to each native call and never change after
        /// construction; the parameterless constructor sets them all to -1.
        /// </summary>
        int m_lFileId;
        int m_iGroupId;
        int m_iColumnId;
        int m_iCellId;
        /// <summary>
        /// Snapshot of Value taken by ResetInitialValue, used as the baseline for Modified.
        /// </summary>
        string m_InitialValue;

        /// <summary>
        /// Stores the ids before anything else, because both the name lookup and ResetInitialValue
        /// query the DLL with them.
        /// </summary>
        public ACourierSetting(int lFileId, int iGroupId, int iColumnId, int iCellId)
        {
            try
            {
                m_lFileId       = lFileId;
                m_iGroupId      = iGroupId;
                m_iColumnId     = iColumnId;
                m_iCellId       = iCellId;

                // Assigning Name runs the setter and stores the native name in the base field; the
                // getter reads it again from the DLL anyway.
                Name            = ACourierFileDll.CFWGetName(lFileId, iGroupId, iColumnId, iCellId);
                // Takes the starting value here, so Modified compares against the value present at
                // construction.
                ResetInitialValue();
            }
            catch
            {
                // If the name or value lookup throws, the base Dispose(true) runs before the
                // exception is rethrown to the caller.
                Dispose(true);
                throw;
            }
        }

        /// <summary>
        /// Leaves m_InitialValue null, so ResetInitialValue must run before Modified is read, or
        /// Equals is called on null.
        /// </summary>
        public ACourierSetting()
        {
            try
            {
                m_lFileId       = -1;
                m_iGroupId      = -1;
                m_iColumnId     = -1;
                m_iCellId       = -1;
            }
            catch
            {
                Dispose(true);
                throw;
            }
        }

        /// <summary>
        /// Maps the native type code to the interface enum on every read; CFW_TYPE_VALUE_INT and
        /// any unlisted code both give INVALID_TYPE.
        /// </summary>
        public virtual ISetting.tagDataType Type
        {
            get
            {
                switch ((CFWDataType)ACourierFileDll.CFWGetSettingType(m_lFileId, m_iGroupId, m_iColumnId, m_iCellId))
                {
                    case CFWDataType.CFW_TYPE_VALUE_INT : return ISetting.tagDataType.INVALID_TYPE; 
                    case CFWDataType.CFW_TYPE_VALUE_UBYTE: return ISetting.tagDataType.UBYTE;       
                    case CFWDataType.CFW_TYPE_VALUE_BYTE: return ISetting.tagDataType.BYTE;         
                    case CFWDataType.CFW_TYPE_VALUE_UDWORD: return ISetting.tagDataType.UDWORD;     
                    case CFWDataType.CFW_TYPE_VALUE_BIN: return ISetting.tagDataType.BIN;           
                    case CFWDataType.CFW_TYPE_VALUE_WEIGHT_MATRIXS: return ISetting.tagDataType.WEIGHT_MATRIXS; 
                    case CFWDataType.CFW_TYPE_VALUE_BIN_OBJECT: return ISetting.tagDataType.BIN_OBJECT; 
                    case CFWDataType.CFW_TYPE_VALUE_WORDS: return ISetting.tagDataType.WORDS;       
                    case CFWDataType.CFW_TYPE_VALUE_DWORDS: return ISetting.tagDataType.DWORDS;     
                    case CFWDataType.CFW_TYPE_VALUE_SDWORDS: return ISetting.tagDataType.SDWORDS;   
                    case CFWDataType.CFW_TYPE_VALUE_SBYTE: return ISetting.tagDataType.SBYTE;       
                    case CFWDataType.CFW_TYPE_VALUE_BYTES: return ISetting.tagDataType.BYTES;       
                    case CFWDataType.CFW_TYPE_VALUE_UWORD: return ISetting.tagDataType.UWORD;       
                    case CFWDataType.CFW_TYPE_VALUE_WORD: return ISetting.tagDataType.WORD;         
                    case CFWDataType.CFW_TYPE_VALUE_UDWORDS: return ISetting.tagDataType.UDWORDS;   
                    case CFWDataType.CFW_TYPE_VALUE_DWORDS_DYNAMIC: return ISetting.tagDataType.DWORDS_DYNAMIC;
                    case CFWDataType.CFW_TYPE_VALUE_SWORD: return ISetting.tagDataType.SWORD;       
                    case CFWDataType.CFW_TYPE_VALUE_SDWORD: return ISetting.tagDataType.SDWORD;     
                    case CFWDataType.CFW_TYPE_VALUE_DWORD: return ISetting.tagDataType.DWORD;       
                    case CFWDataType.CFW_TYPE_VALUE_FLOAT32: return ISetting.tagDataType.FLOAT32;   
                    case CFWDataType.CFW_TYPE_VALUE_FLOAT64: return ISetting.tagDataType.FLOAT64;   
                    default: return ISetting.tagDataType.INVALID_TYPE;
                }
            }
        }

        public override string Name
        {
            get
            {
                // Each read refreshes m_strName from the DLL, so a value stored through the setter
                // lasts only until the next get.
                string name     = ACourierFileDll.CFWGetName(m_lFileId, m_iGroupId, m_iColumnId, m_iCellId);
                m_strName       = name;
                return name;
            }
            set
            {
                m_strName = value;
            }
        }

        public virtual string Value 
        {
            get
            {
                return ACourierFileDll.CFWGetValue(m_lFileId, m_iGroupId, m_iColumnId, m_iCellId, CFWValueId.CFW_INFO_VALUE);
            }
            set
            {
                // The fixed block pins the string so the native call gets a stable char pointer; a
                // null string gives a null pointer and nothing is written.
                unsafe
                {
                    fixed (char* pValue = value) 
                    {
                        if (null != pValue) 
                        {
                            // Passes true as the last argument; SetValueWithoutReload makes the
                            // same call with false.
                            ACourierFileDll.CFWSetSettingValue(pValue, m_lFileId, m_iGroupId, m_iColumnId, m_iCellId, true);
                        }
                    }
                }
            }
        }

        public virtual string InitialValue
        {
            get
            {
                return m_InitialValue;
            }
        }

        /// <summary>
        /// Copies the current native value into the snapshot; call it after saving so that Modified
        /// goes back to false.
        /// </summary>
        public virtual void ResetInitialValue()
        {
            m_InitialValue = Value;
        }

        public virtual string ValuePresentation
        {
            get
            {
                return Value;
            }
        }

        public virtual string MaxValue
        {
            get
            {
                return ACourierFileDll.CFWGetValue(m_lFileId, m_iGroupId, m_iColumnId, m_iCellId, CFWValueId.CFW_INFO_MAX);
            }
            set
            {
             
            }
        }
        
        public virtual string MinValue
        {
            get
            {
                return ACourierFileDll.CFWGetValue(m_lFileId, m_iGroupId, m_iColumnId, m_iCellId, CFWValueId.CFW_INFO_MIN);
            }
            set
            {
                
            }
        }
        
        public virtual string StepSize
        {
            get
            {
                return ACourierFileDll.CFWGetValue(m_lFileId, m_iGroupId, m_iColumnId, m_iCellId, CFWValueId.CFW_INFO_STEP);
            }
            set
            {
                
            }
        }

        public override bool Visible
        {
            get
            {
                return (1 == ACourierFileDll.CFWGetSettingFlag(m_lFileId,m_iGroupId,m_iColumnId,m_iCellId, CFWFlagId.CFW_FLAG_VISIBLE));	
            }
        }

        public override bool Enabled
        {
            get 
            {
                return (1 == ACourierFileDll.CFWGetSettingFlag(m_lFileId,m_iGroupId,m_iColumnId,m_iCellId, CFWFlagId.CFW_FLAG_ENABLED));	
            }
        }

        public virtual bool EnabledFPC
        {
            get 
            {
				return true;
            }
        }

        /// <summary>
        /// Ordinal string comparison of the snapshot with a fresh native read, so "1.0" and "1.00"
        /// count as modified.
        /// </summary>
        public virtual bool Modified
        {
            get
            {
                return m_InitialValue.Equals(Value) ? false : true;
            }
        }

        /// <summary>
        /// Same pinned write as the Value setter, differing only in the final argument, which is
        /// false here.
        /// </summary>
        public void SetValueWithoutReload(string strValue)
        {
            unsafe
            {
                fixed (char* pValue = strValue) 
                {
                    if (null != pValue) 
                    {
                        ACourierFileDll.CFWSetSettingValue(pValue, m_lFileId, m_iGroupId, m_iColumnId, m_iCellId, false);
                    }
                }
            }
        }


		#region IExportableSetting Members

        /// <summary>
        /// Builds the export record in two stages: the common fields and the attribute flags, then
        /// type-specific Value, Unit, Min, Max, Step and item lists. Each property used re-queries
        /// the DLL, and numeric strings that cannot be parsed throw FormatException out of this
        /// method.
        /// </summary>
        public virtual ExportableParameters ExportParameters()
		{
			ExportableParameters ep = new ExportableParameters();

			string strValue;
			string strMinValue;
			string strMaxValue;
			string strStepValue;
			string strUnit;

            strValue        = null;
            strMinValue     = null;
            strMaxValue     = null;
            strStepValue    = null;
            strUnit         = null;
            string strIndex = null;
            strIndex        = null;

			ep.Name						= Name;
			ep.Column					= Column;
			ep.Row						= Row;
			// The hidden flag is the inverse of the native visible flag, which counts as visible
			// only when it equals 1.
			ep.IsHidden					= Visible == false ? true : false;
			ep.IsReadonly				= Modified == true ? false : true;
			ep.Description				= Description;

            // Set attributes of Settings
            switch (Column)
            {
                // These cell positions (column 0 rows 0x02, 0x0B, 0x10, and column 0xBF row 0x03)
                // are the same ones CapeExportable rejects.
                case 0:
                    switch(Row)
                    {
                        case 0x02:
                            ep.Attributes   |= SettingAttributes.MaskSetting;
                            break;
                        case 0x0B:
                            ep.Attributes   |= SettingAttributes.Lens;
                            break;
                        case 0x10:
                            ep.Attributes   |= SettingAttributes.Dpi;
                            break;
                    }
                    break;
                case 0xBF:
                    switch(Row)
                    {
                        case 0x03:
                            ep.Attributes   |= SettingAttributes.ContinuousLithographyEnabled;
                            break;
                    }
                    break;
            };
            // The DLL reports exclusion as 1; only that value adds the Recipe attribute, and the
            // flag is OR-ed onto any cell attribute already set.
            if (ACourierFileDll.CFWIsSettingExcluded(m_lFileId, m_iGroupId, m_iColumnId, m_iCellId) == 1)
            {
                ep.Attributes |= SettingAttributes.Recipe;
            }

            // strIndex collects the text following Min, Max and Step in the byte-array case and is
            // then thrown away.
            strIndex        = string.Empty;
            int exp         = 0;

            switch (Type)
			{
                case ISetting.tagDataType.INVALID_TYPE:
                    Debug.WriteLine(@" * ACOURIERSETTINGS ERROR : Invalid type settings");
                    break;

                case ISetting.tagDataType.UBYTE:
                case ISetting.tagDataType.BYTE:
                case ISetting.tagDataType.SBYTE:
                case ISetting.tagDataType.UWORD:
                case ISetting.tagDataType.WORD:
                case ISetting.tagDataType.SWORD:
                case ISetting.tagDataType.SDWORD:
                case ISetting.tagDataType.DWORD:
                    // Every integer width gets the same fixed limits of 0 to 255 with a step of 1;
                    // the native min, max and step are not read here.
                    ep.Type = SettingType.Int;
                    ep.Value = Value.Trim();
                    ep.Unit = Unit.Trim();
                    ep.Min = "0";
                    ep.Max = "255";
                    ep.Step = "1";
                    break;

                // Only Value and the MaskSetting attribute are set; Type, Unit and the limits keep
                // the defaults of a new ExportableParameters.
                case ISetting.tagDataType.UDWORD:
                    ep.Attributes |= SettingAttributes.MaskSetting;
                    ep.Value = Value.Trim();
                    break;

                case ISetting.tagDataType.BIN:

                    // For a binary mask, Value is a string of '0' and '1' characters, and its
                    // length sets the bit width of the formatted Min.
                    ep.Type = SettingType.BinMask;
                    ep.Value = Value.Trim();
                    ep.Unit = Unit.Trim();
                    ep.Step = StepSize.Trim();
                    
                    strMinValue = MinValue;
                    // Pads the decimal minimum out to the width of the value string. For example,
                    // a MinValue of "1" with a 4-character value becomes "0001".
                    FormatBinaryValue(ref strMinValue, ep.Value.Length);
                    ep.Min = strMinValue.Trim();

                    ReadOnlyCollection<string> strings = null;
                    // Max is the native maximum when the DLL lists no index strings; otherwise it
                    // is the number of those strings.
                    if (IndexStrings == null)
                    {
                        ep.Max = MaxValue.Trim();
                    }
                    else
                    {
                        strings = new ReadOnlyCollection<string>(IndexStrings);
                        ep.Max = Convert.ToString(strings.Count).Trim();
                    }

                    // Walks the bit string from its last character, so positions count from the
                    // right. For example, "0101" adds ValueItem(0) for the last character and
                    // ValueItem(2) for the second.
                    for (int i = Value.Length-1; i >= 0; i--)
                    {
                        if (Value[i] == '1')
                        {
                            ValueItem vi = new ValueItem(Value.Length-i-1);
                            ep.ValueItems.Add(vi);
                        }
                    }

                    if (strings != null) // we have strings to the index
                    {
                        for (int i = 0; i < strings.Count; i++) // set the names of the indexes
                        {
                            // string.Compare is culture-sensitive here, and a match needs the
                            // whole value to equal the label, so at most the matching label's
                            // position is added on top of the bit items.
                            if (string.Compare(Value, strings[i]) == 0) // we will not support multiple selection
                            {
                                ep.ValueItems.Add(new ValueItem(i));
                                ep.Value = Value.Trim();
                            }
                            // Items are added for every label, matched or not, so the list of
                            // items keeps the order of the labels.
                            ep.Items.Add(new Item(i,strings[i].Trim()));
                        }
                    }

                    break;

                case ISetting.tagDataType.WEIGHT_MATRIXS:
                case ISetting.tagDataType.BIN_OBJECT:
                    ep.Type = SettingType.ByteArray;
                    strValue = Value;
                    strUnit = Unit;
                    strMinValue = MinValue;
                    strMaxValue = MaxValue;
                    strStepValue= StepSize;

                    // A non-numeric tail on Value replaces Unit; when Value is all numeric,
                    // strUnit keeps the native unit. For example, "12 px" gives value "12" and
                    // unit "px".
                    SeparateValueAndNonValue(ref strValue, ref strUnit);
                    // The tails of Min, Max and Step all go into strIndex, so only their leading
                    // numbers are exported.
                    SeparateValueAndNonValue(ref strMinValue, ref strIndex);
                    SeparateValueAndNonValue(ref strMaxValue, ref strIndex);
                    SeparateValueAndNonValue(ref strStepValue, ref strIndex);

                    ep.Value = strValue.Trim();
                    ep.Unit = strUnit.Trim();
                    ep.Min = strMinValue.Trim();
                    ep.Max = strMaxValue.Trim();
                    ep.Step = strStepValue.Trim();
                    break;

                case ISetting.tagDataType.WORDS:
                case ISetting.tagDataType.DWORDS:
                case ISetting.tagDataType.SDWORDS:
					ep.Type = SettingType.Long;
					strValue		= Value;
					strUnit			= Unit;
					strMinValue		= MinValue;
					strMaxValue		= MaxValue;
					strStepValue	= StepSize;

					// Normalises Value and returns in exp the power of ten of its SI prefix; Min,
					// Max and Step are then rescaled to that same prefix so that one exp applies
					// to all four.
					FormatNumericValueAndUnit(ref strValue, ref strUnit, ref exp);
					FormatNumericValue(ref strMinValue, exp);
					FormatNumericValue(ref strMaxValue, exp);
					FormatNumericValue(ref strStepValue, exp);

					NumberFormatInfo nfi = new NumberFormatInfo();
					nfi.NumberDecimalSeparator = ".";
					// Parses with '.' as the separator because the Format helpers always write "e"
					// notation with '.'. Trace: Value "2.5 kHz" gives "2.500000e+000" and exp 3,
					// so ValueExp = 1000 * 2.5 = 2500. A Min of "500 Hz" becomes 0.5 relative to
					// kilo, so MinExp = 500.
					double NumValue = Convert.ToSingle(strValue.Trim(), nfi);
					float ValueExp  = (float)(Math.Pow(10, exp) * NumValue);
					double Min      = Convert.ToSingle(strMinValue.Trim(), nfi);
					float MinExp    = (float)(Math.Pow(10, exp) * Min);
					double Max      = Convert.ToSingle(strMaxValue.Trim(), nfi);
					float MaxExp    = (float)(Math.Pow(10, exp) * Max);
					double Step     = Convert.ToSingle(strStepValue.Trim(), nfi);
					float StepExp   = (float)(Math.Pow(10, exp) * Step);

					ep.Value		= Convert.ToString(ValueExp, nfi);
					// The unit comes from Unit with only a trim; the prefix split off Value is not
					// added back, because the numbers are already scaled to base units.
					ep.Unit			= strUnit.Trim();
					ep.Min			= Convert.ToString(MinExp, nfi);
					ep.Max			= Convert.ToString(MaxExp, nfi);
					ep.Step			= Convert.ToString(StepExp, nfi);
					break;

				case ISetting.tagDataType.BYTES:
					ep.Type = SettingType.Bytes;
					ep.Value		= Value.Trim();
					// Nothing to do with Min, Max and Step
					break;

                // Enumerations export their labels as Items, with Min 0, Step 1 and Max equal to
                // the label count minus one; without labels, Value and Max stay unset.
                case ISetting.tagDataType.UDWORDS:
				case ISetting.tagDataType.DWORDS_DYNAMIC:
					ep.Type = SettingType.BinEnum;
					ep.Min			= "0";
					ep.Step			= "1";
				    if (IndexStrings != null)
                    {
                        ReadOnlyCollection<string> indexes = new ReadOnlyCollection<string>(IndexStrings);
                        for (int i = 0; i < indexes.Count; i++) // set the names of the indexes
                        {
                            // Value is exported only when it equals one of the labels, so a value
                            // shown as a number rather than a label leaves ep.Value unset.
                            if (string.Compare(Value, indexes[i]) == 0) // we will not support multiple selection
                            {
                                ep.ValueItems.Add(new ValueItem(i));
                                ep.Value = Value.Trim();
                            }
                            ep.Items.Add(new Item(i,indexes[i].Trim()));
                        }
                        int max  = indexes.Count - 1;
                        ep.Max   = max.ToString().Trim();
                    }
					break;

                // Same prefix scaling as the integer-array case, but done in one expression per
                // field and computed in float precision.
                case ISetting.tagDataType.FLOAT32:
                case ISetting.tagDataType.FLOAT64:
					ep.Type = SettingType.Double;
					strValue		= Value;
					strUnit			= Unit;
					strMinValue		= MinValue;
					strMaxValue		= MaxValue;
					strStepValue	= StepSize;

					FormatNumericValueAndUnit(ref strValue, ref strUnit, ref exp);
					FormatNumericValue(ref strMinValue, exp);
					FormatNumericValue(ref strMaxValue, exp);
					FormatNumericValue(ref strStepValue, exp);

					NumberFormatInfo nfo = new NumberFormatInfo();
					nfo.NumberDecimalSeparator = ".";
					float fValue	= (float)(Math.Pow(10, exp) * Convert.ToSingle(strValue.Trim(), nfo));
					float fMinValue	= (float)(Math.Pow(10, exp) * Convert.ToSingle(strMinValue.Trim(), nfo));
					float fMaxValue	= (float)(Math.Pow(10, exp) * Convert.ToSingle(strMaxValue.Trim(), nfo));
					float fStepValue= (float)(Math.Pow(10, exp) * Convert.ToSingle(strStepValue.Trim(), nfo));

					ep.Value		= Convert.ToString(fValue, nfo);
					ep.Unit			= strUnit.Trim();
					ep.Min			= Convert.ToString(fMinValue, nfo);
					ep.Max			= Convert.ToString(fMaxValue, nfo);
					ep.Step			= Convert.ToString(fStepValue, nfo);
					break;

				default:
					// Assert is active because of the #define DEBUG at the top; in release code
					// paths this falls through and returns the partly filled record.
					Debug.Assert(false, @"ACOURIERSETTINGS EXPORTPARAMETERS ERROR : Not supported Courier type");
					break;
			};
			return ep;
        }

        /// <summary>
        /// Constant defaults, independent of the attributes and type that ExportParameters works
        /// out for this setting.
        /// </summary>
        public virtual SettingAttributes ExportAttributes
        {
            get
            {
                return SettingAttributes.Default;
            }
        }

        public virtual SettingType ExportType
        {
            get
            {
                return SettingType.None;
            }
        }

		#endregion

		#region IImportableSetting Members

        /// <summary>
        /// Returns true without writing when the current value already matches. Otherwise it writes
        /// and then reports whether the value read back from the DLL matches the imported one. Any
        /// SettingType not listed below, such as Bytes, asserts and returns false.
        /// </summary>
        public virtual bool ImportParameters(ImportableParameters importableParameters)
		{
            if (IsEqualWithValue(importableParameters.Value, importableParameters.Type))
            {
                // Nothing to do
                // Value is already set to this
                return true;
            }

            int index;

            switch(importableParameters.Type)
			{
                case SettingType.Int:
                case SettingType.ByteArray:
                case SettingType.BinMask:
                    // The raw imported string is passed to the DLL unchanged; any conversion is
                    // left to the native side, and the check below tells whether it was accepted.
                    Value = importableParameters.Value;
                    return IsEqualWithValue(importableParameters.Value, importableParameters.Type);

                case SettingType.Long:
                case SettingType.Double:
                    // Long and Double values arrive in base units (e.g. "2500"), and
                    // IsEqualWithValue compares them against the prefixed native value scaled the
                    // same way.
                    Value = importableParameters.Value;
                    return IsEqualWithValue(importableParameters.Value, importableParameters.Type);

                case SettingType.BinEnum:
                    // The imported label is trimmed and looked up to get its native index, which
                    // is written as a decimal string. An unknown label writes nothing, and the
                    // method returns false unless the current value already equals it.
                    Dictionary<string, int> indexDictionary = IndexStringsAsDictionary;
                    if (indexDictionary != null && indexDictionary.TryGetValue(importableParameters.Value.Trim(), out index))
                    {
                        Value = Convert.ToString(index); // index
                    }
                    // Succeeds only when the value read back equals the label text itself,
                    // compared ordinally.
                    return IsEqualWithValue(importableParameters.Value, importableParameters.Type);
            }

            Debug.Assert(false, @"ACOURIERSETTINGS IMPORTPARAMETERS ERROR : Not supported Courier type");
            return false;
        }

		#endregion

        /// <summary>
        /// Returns null when the DLL reports no strings, so callers must test for null and not for
        /// an empty list. Null entries are skipped, so a list position matches the native index
        /// only when no entry is null.
        /// </summary>
        public virtual ReadOnlyCollection<string> IndexStrings
        {
            get
            {
                int count = ACourierFileDll.CFWGetSettingIdxStrsCount(m_lFileId,
                                                                    m_iGroupId,
                                                                    m_iColumnId,
                                                                    m_iCellId);
                // A count of zero or a negative count both mean that the setting has no index
                // strings.
                if (count <= 0) return null;

                string index;
                List<string> result = new List<string>();
				
                for (int i = 0; i < count; i++) // set the names of the indexes
                {
                    index = ACourierFileDll.CFWGetIndexString(m_lFileId, m_iGroupId, m_iColumnId, m_iCellId, i);
                    if (index != null)
                        result.Add(index);
                }
                return result.AsReadOnly();
            }
        }

        public virtual string Unit
        {
            get 
            {
                // Asks for the unit of the current value (CFW_INFO_VALUE); the limits have no
                // separate unit lookup.
                return ACourierFileDll.CFWGetUnit(m_lFileId,m_iGroupId,m_iColumnId,m_iCellId, CFWValueId.CFW_INFO_VALUE);
            }
        }

        public override bool IsGroup
        {
            get { return false; }
        }

        /// <summary>
        /// Row and Column are the cell position reported by the DLL, which can differ from the ids
        /// stored at construction. The export attribute switch and CapeExportable use these values.
        /// </summary>
        public virtual int Row
        {
            get 
            {
				return ACourierFileDll.CFWGetSettingRow(m_lFileId, m_iGroupId, m_iColumnId, m_iCellId);
            }
        }
        
        public virtual int Column
        {
            get
            {
				return ACourierFileDll.CFWGetSettingColumn(m_lFileId, m_iGroupId, m_iColumnId, m_iCellId);
            }
        }

        /// <summary>
        /// Only the ten listed types can be exported, and even those are refused for the special
        /// cells and for excluded settings. Every refusal writes the cell as two hex digits for the
        /// column followed by two for the row, e.g. column 0xBF row 3 gives "[BF03]".
        /// </summary>
        public virtual bool CapeExportable
        {
            get
            {
                switch(Type)
                {
                    case ISetting.tagDataType.BYTE:
                    case ISetting.tagDataType.BIN:
                    case ISetting.tagDataType.WEIGHT_MATRIXS:
                    case ISetting.tagDataType.BIN_OBJECT:
                    case ISetting.tagDataType.WORDS:
                    case ISetting.tagDataType.DWORDS:
                    case ISetting.tagDataType.SDWORDS:
                    case ISetting.tagDataType.UDWORDS:
                    case ISetting.tagDataType.FLOAT32:
                    case ISetting.tagDataType.FLOAT64:
                        // Rejects exactly the cells that ExportParameters marks as MaskSetting,
                        // Lens, Dpi and ContinuousLithographyEnabled.
                        if (Column == 0)
                        {
                            if (Row == 0x02 || Row == 0x0B || Row == 0x10 )
                            {
                                Debug.WriteLine(@" * CAPE WARNING : Not exportable : Setting cell not supported [" + Column.ToString("X02") + Row.ToString("X02") + @"] " + Name);
                                return false;
                            }
                        }
                        else if (Column == 0xBF)
                        {
                            if (Row == 0x03)
                            {
                                Debug.WriteLine(@" * CAPE WARNING : Not exportable : Setting cell not supported [" + Column.ToString("X02") + Row.ToString("X02") + @"] " + Name);
                                return false;
                            }
                        }

                        // Excluded settings, which ExportParameters marks with the Recipe
                        // attribute, are not exportable here.
                        if (ACourierFileDll.CFWIsSettingExcluded(m_lFileId, m_iGroupId, m_iColumnId, m_iCellId) == 1)
                        {
                            Debug.WriteLine(@" * CAPE WARNING : Not exportable : Setting cell is excluded   [" + Column.ToString("X02") + Row.ToString("X02") + @"] " + Name);
                            return false;
                        }

                        return true;
                }
                // Reached by every type not in the case list, including the integer widths other
                // than BYTE.
                Debug.WriteLine(@" * CAPE WARNING : Not exportable : Setting type not supported [" + Column.ToString("X02") + Row.ToString("X02") + @"] " + Name + @" ( " + Type.ToString() + @" )" );
                return false;
            }
        }

        /// <summary>
        /// Display type of the cell in a CAPE export; the settings bridge gives none for Courier
        /// cells.
        /// </summary>
        public virtual string CapeType
        {
            get { return string.Empty; }
        }

        public virtual string GUID
        {
            // The identifier comes from the base class GenericId, not from the four native ids.
            get { return GenericId.ToString(); }
        }

        /// <summary>
        /// A new empty list is built on each call; this setting never reports dependents.
        /// </summary>
        public virtual ReadOnlyCollection<ISetting> DependentSettings
        {
            get 
            {
                List<ISetting> tempList = new List<ISetting>();
                return new ReadOnlyCollection<ISetting>(tempList);
            }
        }

        public virtual string DefaultValue 
        {
            get { return string.Empty; }
            set { }
        }

        #region Apply CFW Interface

        /// <summary>
        /// These accessors return the constructor ids unchanged; ParentRowId returns the cell id.
        /// </summary>
        internal int ParentGroupId
        {
            get { return m_iGroupId; }
        }

        internal int ParentColumnId
        {
            get { return m_iColumnId; }
        }
            
        internal int ParentRowId
        {
            get { return m_iCellId; }
        }
        #endregion

        /// <summary>
        /// Turns a decimal string into a binary string at least nBits wide, most significant bit
        /// first. Parse errors are logged and rethrown.
        /// </summary>
        private void FormatBinaryValue(ref string sValue, int nBits )
        {
            sValue	= sValue.Trim();
            uint nValue = 0;
            try
            {
                nValue	= Convert.ToUInt32(sValue);
            }
            catch(FormatException)
            {
                Debug.WriteLine(@" * ACOURIERSETTINGS ERROR : Format Exception");
                throw;
            }
            catch(OverflowException)
            {
                Debug.WriteLine(@" * ACOURIERSETTINGS ERROR : Overflow Exception");
                throw;
            }

			// When the value does not fit in nBits, the width is doubled from 2 until it fits or
			// reaches 32. Trace: "5" with nBits 2 gives mask 3 < 5, so the loop tries 2 (mask 3)
			// and then 4 (mask 15), stops, and the result is "0101".
			if( (uint)((1 << nBits) - 1) < nValue && nBits < 32 ) {
				nBits = 1;
				do {
					nBits *= 2;
				} while( (uint)((1 << nBits) - 1) < nValue && nBits < 32 );
			}

            char[] ret  = new char[nBits];
            // Fills from the last character backwards, taking the lowest bit each time, so ret[0]
            // holds the highest bit of the width.
            for (int i = nBits-1; i >= 0; i--)
            {
                ret[i]  = (char)((nValue & 1) + '0'); 
                nValue  = nValue >> 1;
            }
            sValue      = new string(ret);
        }

        /// <summary>
        /// Splits off the leading run of characters that can belong to a number (digits, sign, '.',
        /// ',', 'e' and space). sNonValue is assigned only when such a tail exists, so callers
        /// preset it. Trace: "12.5 mV" gives "12.5" and "mV".
        /// </summary>
        private void SeparateValueAndNonValue(ref string sValue, ref string sNonValue)
        {
            int i;
            for (i = 0; i<sValue.Length; i++)
            {
                // Because 'e' counts as numeric, "1e3" stays whole, but so does the 'e' of any
                // tail that begins with that letter.
                if (Char.IsDigit(sValue[i]) || sValue[i] == '+' || sValue[i] == '-' || sValue[i] == '.'
                    || sValue[i] == ','  || sValue[i] == 'e'	|| sValue[i] == ' ')
                {
                    continue;
                }
                break;
            }
            if (i < sValue.Length)
            {
                sNonValue	= sValue.Substring(i);
                sNonValue	= sNonValue.Trim();
                
                string result= sValue.Remove(i);
                sValue	    = result;
                sValue	    = result.Trim();
            }
        }

		/// <summary>
		/// Maps the first character of the text after a number to its SI power of ten; null, empty
		/// or unknown text gives 0. For example, "kHz" gives 3 and "mm" gives -3.
		/// </summary>
		private int GetNumericValueMultiplier(string sMultiplier)
		{
			int nMultiplier = 0;

			if (!String.IsNullOrEmpty(sMultiplier))
			{
				switch (sMultiplier[0])
				{
					case 'E':
						nMultiplier = 18;
						break;
					case 'G':
						nMultiplier = 9;
						break;
					case 'M':
						nMultiplier = 6;
						break;
					case 'P':
						// A 'P' followed by 'U' is treated as a plain unit with power 0, not as
						// the 15 prefix.
						if (sMultiplier.Length==1 || (sMultiplier.Length>1 && sMultiplier[1] != 'U'))
						{
							nMultiplier = 15;
						}
						break;
					case 'T':
						nMultiplier = 12;
						break;
					case 'Y':
						nMultiplier = 24;
						break;
					case 'Z':
						nMultiplier = 21;
						break;
					case 'a':
						nMultiplier = -18;
						break;
					case 'f':
						if (sMultiplier.Length==1 || (sMultiplier.Length>1 && sMultiplier[1] != 't'))
						{
							nMultiplier = -15;
						}
						break;
					case 'k':
						nMultiplier = 3;
						break;
					case 'm':
						// An 'm' followed by 'i', 't' or '/' gives 0, so only other text starting
						// with 'm' scales by -3.
						if (sMultiplier.Length==1 || (sMultiplier.Length>1 && sMultiplier[1]!='i' && sMultiplier[1]!='t' && sMultiplier[1]!='/'))
						{
							nMultiplier = -3;
						}
						break;
					case 'n':
						nMultiplier = -9;
						break;
					case 'p':
						nMultiplier = -12;
						break;
					case 'u':
						nMultiplier = -6;
						break;
					case 'y':
						if (sMultiplier.Length==1 || (sMultiplier.Length>1 && sMultiplier[1] != 'r'))
						{
							nMultiplier = -24;
						}
						break;
					case 'z':
						nMultiplier = -21;
						break;
				}
			}
			return nMultiplier;

		}

		/// <summary>
		/// Splits the SI prefix off sValue and returns its power in nBaseMultiplier without scaling
		/// the number. sValue is rewritten in '.'-separated "e" notation, e.g. "2,5 k" gives
		/// "2.500000e+000" and 3. sUnit is only trimmed.
		/// </summary>
		private void FormatNumericValueAndUnit(ref string sValue, ref string sUnit, ref int nBaseMultiplier)
		{
			sValue			= sValue.Trim();
			sUnit			= sUnit.Trim();

			string sMultiplier			= null;
			//	
			// Separate Value and the prefix which defines its multiplier in SIU units
			//
			sMultiplier = "";//Init before
			SeparateValueAndNonValue( ref sValue, ref sMultiplier);

			NumberFormatInfo nfo = new NumberFormatInfo();
			// A comma in the number makes ',' the decimal separator, so "1,5" parses as 1.5 and
			// not as 15.
			if (sValue.Contains(","))
			{
				nfo.NumberDecimalSeparator = ",";
			}
			else
			{
				nfo.NumberDecimalSeparator = ".";
			}

			nBaseMultiplier = GetNumericValueMultiplier(sMultiplier);
			
			double dValue;

			dValue = 0;
			try
			{
				dValue	= Convert.ToDouble(sValue, nfo);
			}
			catch(FormatException)
			{
				Debug.WriteLine(@" * ACOURIERSETTINGS ERROR : Format Exception");
				throw;
			}
			catch(OverflowException)
			{
				Debug.WriteLine(@" * ACOURIERSETTINGS ERROR : Overflow Exception");
				throw;
			}

			nfo.NumberDecimalSeparator = ".";
			sValue = dValue.ToString("e", nfo);

		}

		/// <summary>
		/// Like FormatNumericValueAndUnit, but it rescales the number to the base prefix. The own
		/// prefix power minus the base power gives the shift, so "500 Hz" against kilo (3) becomes
		/// 500 * 10^-3 = 0.5.
		/// </summary>
		private void FormatNumericValue(ref string sValue, int nBaseMultiplier)
		{

			sValue			= sValue.Trim();

			string sMultiplier			= null;
			//	
			// Separate Value and the prefix which defines its multiplier in SIU units
			//
			sMultiplier = "";//Init before
			SeparateValueAndNonValue(ref sValue, ref sMultiplier);

			NumberFormatInfo nfo = new NumberFormatInfo();
			if (sValue.Contains(","))
			{
				nfo.NumberDecimalSeparator = ",";
			}
			else
			{
				nfo.NumberDecimalSeparator = ".";
			}
			int nMultiplier = GetNumericValueMultiplier(sMultiplier);
			
			double dValue;

			dValue = 0;
			try
			{
				dValue	= Convert.ToDouble(sValue, nfo);

				// Subtracting the base power keeps every limit relative to the value's prefix, so
				// multiplying by 10^exp later brings all four fields to base units together.
				int nCorrectMultipler = nMultiplier - nBaseMultiplier; //make the correct value to the equation

				dValue	= Math.Pow(10, nCorrectMultipler) * dValue;
			}
			catch(FormatException)
			{
				Debug.WriteLine(@" * ACOURIERSETTINGS ERROR : Format Exception");
				throw;
			}
			catch(OverflowException)
			{
				Debug.WriteLine(@" * ACOURIERSETTINGS ERROR : Overflow Exception");
				throw;
			}

            nfo.NumberDecimalSeparator = ".";
            sValue = dValue.ToString("e", nfo);
		}

        /// <summary>
        /// Maps trimmed label to native index for import. Entries that are null or blank are
        /// skipped, and the first index wins for a duplicate label. It returns null only when the
        /// count is zero or below; it may return an empty dictionary.
        /// </summary>
        private Dictionary<string, int> IndexStringsAsDictionary
        {
            get
            {
                int count = ACourierFileDll.CFWGetSettingIdxStrsCount(m_lFileId,
                                                                    m_iGroupId,
                                                                    m_iColumnId,
                                                                    m_iCellId);
                if (count <= 0) return null;

                string index;
                Dictionary<string, int> result = new Dictionary<string, int>();

                for (int i = 0; i < count; i++) // set the names of the indexes
                {
                    index = ACourierFileDll.CFWGetIndexString(m_lFileId, m_iGroupId, m_iColumnId, m_iCellId, i);
                    if (index != null)
                    {
                        string trimedString = index.Trim();
                        if (!string.IsNullOrEmpty(trimedString) && ! result.ContainsKey(trimedString))
                        {
                            result.Add(trimedString, i);
                        }
                    }
                }
                return result;
            }
        }

        /// <summary>
        /// Compares the current native value with an imported string in the form used by the
        /// matching export type. Types not listed return false, and an imported Long or Double that
        /// cannot be parsed throws.
        /// </summary>
        private bool IsEqualWithValue(string valueToCompare, SettingType type)
        {
            string valueString = null;
            string unitString  = null;
            NumberFormatInfo nfo = new NumberFormatInfo();
            int exp ;
            double doubleValue;
            float valueFloat, valueToCompareFloat;

            switch (type)
            {
                // These types are not exponent
                case SettingType.Int                :
                case SettingType.ByteArray          :
                case SettingType.BinEnum            :
                case SettingType.BinMask            :
                    // Ordinal comparison after trimming both sides, so a difference in case or
                    // spacing inside the string counts as unequal.
                    return string.CompareOrdinal(Value.Trim(), valueToCompare.Trim()) == 0;

                // These type is exponent
				case SettingType.Long				:
				case SettingType.Double			    :
                    nfo.NumberDecimalSeparator = ".";
					exp = 0;
                    valueString = Value;
                    unitString = Unit;
					// Rebuilds the current value in base units the same way ExportParameters does.
					// For example, native "2.5 kHz" becomes 2500f, which equals an imported
					// "2500". The values are compared as exact floats, with no tolerance.
					FormatNumericValueAndUnit(ref valueString, ref unitString, ref exp);
					doubleValue     = Convert.ToSingle(valueString.Trim(), nfo);
                    valueFloat = (float)(Math.Pow(10, exp) * doubleValue);
                    valueToCompareFloat = Convert.ToSingle(valueToCompare.Trim(), nfo);
					return valueToCompareFloat == valueFloat;
                				
				default:
                    break;
            }

            // default type
            return false;
        }


    }
}
