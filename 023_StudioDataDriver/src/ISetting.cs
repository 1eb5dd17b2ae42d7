using System;
using System.Collections.ObjectModel;
using System.Runtime.InteropServices;

namespace Studio.Data.Driver
{
	/// <summary>
	/// A single configurable setting whose value, limits, default and initial value are all held as
	/// strings, typed by the Type enum.
	/// </summary>
	public interface ISetting : ISettingElement
	{
		#region Methods

		void ResetInitialValue();

		#endregion

		#region Properties

		string DefaultValue
		{
			get;
			set;
		}

		bool Enabled
		{
			// U1 marshals the bool as a single byte, matching a one-byte boolean across the
			// interop boundary rather than the four-byte default.
			[return:
				MarshalAs(UnmanagedType.U1)]
			get;
		}

		bool EnabledFPC
		{
			[return:
				MarshalAs(UnmanagedType.U1)]
			get;
		}

		string GUID
		{
			get;
		}

		string InitialValue
		{
			get;
		}

		ReadOnlyCollection<string> IndexStrings
		{
			get;
		}

		bool IsUnitSymbol
		{
			[return:
				MarshalAs(UnmanagedType.U1)]
			get;
		}

		string MaxValue
		{
			get;
		}

		string MinValue
		{
			get;
		}

		bool Modified
		{
			[return:
				MarshalAs(UnmanagedType.U1)]
			get;
		}

		string StepSize
		{
			get;
		}

		string Unit
		{
			get;
		}

		bool CapeExportable
		{
			[return:
				MarshalAs(UnmanagedType.U1)]
			get;
		}

		string CapeType
		{
			get;
		}

		/// <summary>
		/// Value stays a string for every data type, so callers parse it according to Type.
		/// </summary>
		string Value
		{
			get;
			set;
		}

		string ValuePresentation
		{
			get;
		}

		ReadOnlyCollection<ISetting> DependentSettings
		{
			get;
		}

		ISetting.tagDataType Type
		{
			get;
		}

		int Row
		{
			get;
		}

		int Column
		{
			get;
		}

		#endregion

		#region Nested types

		/// <summary>
		/// Members after eInvalidType take implicit sequential values, so inserting or reordering
		/// entries shifts every later number.
		/// </summary>
		public enum tagDataType
		{
			/// <summary>
			/// Zero is the default of an uninitialised field, so an unset Type reads as invalid.
			/// </summary>
			eInvalidType = 0,
			eCommand,
			eAsciiText,
			eAsciiPassword,
			eBinaryFlags,
			eUnsignedInt,
			eSignedInt,
			eNumeric,
			eExtNumeric,
			eIeeeFloat,
			eMillisecTc,
			eIec870Td,
			eMenuLoc,
			eReplayCode,
			eStringIndex,
			eNumericIndex,
			eBlockXfer,
			eForeignData,
			eModemString,
			eComplexMagnitude,
			eComplexAngle,
			eMeasurementValue,
			eModbusText,
			eModbusReal,
			eModbusSignedInt,
			eModbusUnsignedInt,
			eModbusBits,
			eModbusCorrespondance,
			eModbusDecBinary,
			eModbusMeasure,
			eIec103MPDate,
			eIec103MPTime,
			eIec103MPIpAddr,
			eIec103DPAnalog,
			eIec103DPSelectionTab,
			eIec103DPConfigTab,
			eIec103DPLogic,
			eIec103DPLogicOred,
			eIec103DPLogicDNP,
			eIec103DPReset,
			eIec103DPBitStream,
			eIec103DPText,
			eCourierDNP3Invalid,
			eCourierDNP3Node,
			eCourierDNP3BinaryInput,
			eCourierDNP3BinaryOutput,
			eCourierDNP3Counter,
			eCourierDNP3AnalogInput,
			eCourierDNP3IntegerScaling,
			eCourierDNP3DefaultVariations,
			eCourierDNP3NodeBinaryInputs,
			eCourierDNP3NodeBinaryOutputs,
			eCourierDNP3NodeCounters,
			eCourierDNP3NodeAnalogInputs,
			eCourierDNP3EthIpAddress,
			eCourierDNP3EthUnsignedInt,
			eCourierDNP3EthStringIndex,
			// Setting types the settings export names
			eAlphanumeric,
			eCheckBox,
			eClockTime,
			eComboBoxOrTab,
			eEnum,
			eEnumOrTab,
			eIec103FunctionTab,
			eIntegerNumeric,
			eIntegratedUnit,
			eIpSubnetMask,
			eIpV4Address,
			eLineEdit,
			eLineEditAndUnit,
			eMacAddress,
			eNumber,
			eNumericV,
			eNumericValue,
			eNumericValueAndUnit,
			ePasswordField,
			eScaleProportion,
			eTextualStringValue,
			eUnhandled,
			// Names the IEC 103 file code uses for the IEC 103 types above
			SETTING_TYPE_MP_DATE = eIec103MPDate,
			SETTING_TYPE_MP_TIME = eIec103MPTime,
			SETTING_TYPE_MP_IP_ADDR = eIec103MPIpAddr,
			SETTING_TYPE_DP_ANALOG = eIec103DPAnalog,
			SETTING_TYPE_DP_SELECTION_TAB = eIec103DPSelectionTab,
			SETTING_TYPE_DP_CONFIG_TAB = eIec103DPConfigTab,
			SETTING_TYPE_DP_LOGIC = eIec103DPLogic,
			SETTING_TYPE_DP_LOGIC_ORED = eIec103DPLogicOred,
			SETTING_TYPE_DP_LOGIC_DNP = eIec103DPLogicDNP,
			SETTING_TYPE_RESET = eIec103DPReset,
			SETTING_TYPE_MP_BIT_STREAM = eIec103DPBitStream,
			SETTING_TYPE_TEXT = eIec103DPText,
			tagDataType_Tod = eIec103MPTime,
			tagDataType_Ipaddr = eIec103MPIpAddr,
			tagDataType_Analog = eIec103DPAnalog,
			tagDataType_DPSelectionTab = eIec103DPSelectionTab,
			tagDataType_DPConfigTab = eIec103DPConfigTab,
			tagDataType_Lva = eIec103DPLogic,
			tagDataType_Vvs = eIec103DPLogicOred,
			tagDataType_Vbs = eIec103DPLogicDNP,
			tagDataType_Button = eIec103DPReset,
			tagDataType_Enum = eIec103DPBitStream,
			tagDataType_String = eIec103DPText,
			// Names the IEC 103 settings clipboard uses
			ConfigTab = eIec103DPConfigTab,
			LogicItem = eIec103DPLogic,
			LogicORItem = eIec103DPLogicOred,
			FourLogicItem = eIec103DPLogicDNP,
			// Names the Courier driver uses: the invalid type, the storage types of the settings
			// bridge, the DNP 3 prompt types and the readout cells
			INVALID_TYPE = eInvalidType,
			BIN = eUnhandled + 1,
			BIN_OBJECT,
			BYTE,
			BYTES,
			SBYTE,
			UBYTE,
			WORD,
			WORDS,
			SWORD,
			UWORD,
			DWORD,
			DWORDS,
			DWORDS_DYNAMIC,
			SDWORD,
			SDWORDS,
			UDWORD,
			UDWORDS,
			FLOAT32,
			FLOAT64,
			WEIGHT_MATRIXS,
			PROMPT_IEC870TIME,
			PROMPT_ENUMERATED,
			PROMPT_BINARYFLAGS,
			PROMPT_IEC870CLASS,
			PROMPT_DNPXFORM,
			PROMPT_DNPFROZENTYPE,
			PROMPT_DNPSLAVEADDR,
			PROMPT_DNPSTACKID,
			PROMPT_DNPLASTRBELEVEL,
			Readout,
			// Names the Modbus driver uses: the types of its settings cells and its measure cells
			eASCII,
			eBinary,
			eFloat,
			eFloatWithSetting,
			eHex,
			eInt,
			eIPAddress,
			COMPOUND,
			// Names the Courier transfer's setting check uses: the cell types of the Courier data
			// models
			DateISO,
			TimeISO,
			Password,
			ASCII_UTF16,
			StringEnum,
			PrimTransf,
			Dimension,
			SecTransf,
			None,
			Channel,
			Index,
			Flags,
			FlagEnum,
			TimeStamp,
			UnsignedWord,
			SignedWord,
			Time,
			MultipleWords,
			Double,
			// Names the settings document uses: the tap number, whose change updates the view, and
			// the bit types printed as one checkbox line per bit
			eDT_TAP_NUMBER,
			Bit,
			BitEnum,
			TimeBit,
			TimeBitEnum,
			BitField,
			BitFieldEnum,
			// Names the Modbus settings editor and compare document use: the kinds of value a cell is
			// edited as, and the index type whose cells are left out of the compare
			MBErr_Index,
			eString,
			ePassword,
			eMACAddress,
			ePath,
			eDateISO,
			eSubnetMask,
			eFixedLength,
			eIndex,
			eIndexEditable,
			eSignalDependingOfMark,
			eBinaryFlagsIndex,
			eIec870TimesDate,
			eMillisecTimes,
			eFloatWithScaleFactors,
			eUdtFloatWithScaleFactors,
			eIntWithScaleFactors,
			eIntWithoutScaleFactorsVectorUnit2,
			eBinaryFlagsNumeric,
			eObjectSize,
			eFloatWithMultipliersVectorParity,
			eBinaryFlagsWithMultivalue,
			eBinaryFlagsWithMultivalueIndexEditable,
			// The Modbus settings item's names for its binary types: bit ranges and the driver's binary cells
			STL2_TYPE_BITSETRANGE,
			STL2_TYPE_BIN = eBinary,
			// The settings document's names for the untyped setting and the DNP 3 IP address
			noType = eInvalidType,
			IPADDRESS = eCourierDNP3EthIpAddress,
			DT_Modbus_Measure = eModbusMeasure,
			// The numeric box's name for the double values its text boxes hold
			DataTypeDouble = Double,
			// The PSL editor's names for the IEC 103 settings its blocks stand for: the 1-out-of-N
			// configuration table, the M-out-of-N (ORed) logic table and the logic table
			LogicParam_1OoN = eIec103DPConfigTab,
			LogicParam_MoN = eIec103DPLogicOred,
			LogicParam_Logik = eIec103DPLogic,
			typeprg_1n = eIec103DPConfigTab,
			typeprg_mn = eIec103DPLogicOred,
			typeprg_logic = eIec103DPLogic,
			// The Courier DNP 3 document's and converter's names for the DNP 3 item types
			DNP3PointsBinInputs = eCourierDNP3NodeBinaryInputs,
			DNP3PointsBinOutputs = eCourierDNP3NodeBinaryOutputs,
			DNP3PointsCounters = eCourierDNP3NodeCounters,
			DNP3PointsAnalogInputs = eCourierDNP3NodeAnalogInputs,
			IPAddress = eCourierDNP3EthIpAddress,
			Numeric = eCourierDNP3EthUnsignedInt,
			IndexGlobal = eCourierDNP3EthStringIndex,
			NumericUnit = eCourierDNP3IntegerScaling,
			IRGsub1 = eCourierDNP3DefaultVariations,
			TYPE_BINARY_INPUT = eCourierDNP3NodeBinaryInputs,
			TYPE_BINARY_OUTPUT = eCourierDNP3NodeBinaryOutputs,
			TYPE_COUNTER = eCourierDNP3NodeCounters,
			TYPE_ANALOG_INPUT = eCourierDNP3NodeAnalogInputs,
			TYPE_NUMERIC = eCourierDNP3EthUnsignedInt,
			TYPE_COMBOBOX = eCourierDNP3EthStringIndex,
			TYPE_VIEW_COMBOBOX = eCourierDNP3DefaultVariations,
			TYPE_BITMAP = STL2_TYPE_BITSETRANGE + 1,
			TYPE_HELP,
			DNP3PointsBinInputsCPI,
			DNP3PointsBinInputsMPI,
			// The Courier settings document's names for the data formats of its cells
			StringASCII,
			StringASCIIHex,
			Unsigned,
			UnsignedLong,
			Int64,
			SingleWordAsHex,
			Float,
			FloatWithDeadband,
			IndexNumeric,
			IndexScaled,
			Binary,
			Bitfield,
			IEC870TimeDate,
			MillisecondTimeCode,
			FloatValueOrDefaultInternalValue,
			FloatValueOrDefaultInternalValueWithScale,
			FloatValueOrDefaultInternalValueWithDeadband,
			FloatValueOrDefaultInternalValueWithDeadbandAndScale,
			IntegerValue,
			IntegerValueWithScale,
			IntegerValueOrDefaultInternalValue,
			IntegerValueOrDefaultInternalValueWithScale,
			DoubleValueOrDefaultInternalValue,
			CourierDoubleValueMagnitude,
			CourierDoubleValueAngle,
			CourierSingle,
			TYPE_SETTING_DATA_FORMAT_X101,
			TYPE_SETTING_DATA_FORMAT_X103,
			DTl2Float,
			DTl2FC4,
			ASCII_SEPARATOR_TIME,
			NUMERIC_SIGNED,
			TP_ENUM_REVERSE,
			TACH_I_PERC,
			TACH_I_PRI_SEC,
			ASCII_MODIFY_PASSWORD,
			ASCII_I_P4C
		}

		#endregion
	}
}
