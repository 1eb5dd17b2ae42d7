using System.Collections.Generic;
using System.ComponentModel;

using DataModel.Utils;

namespace DataModel.IEC103
{
    /// <summary>
    /// Constants shared by the map-file and backup-file parsers and by the row writers.
    /// </summary>
    public class Iec103Constants
    {
        /// <summary>
        /// Data type identifiers
        /// </summary>
        public const string DIGITAL_TYPE = "DIGITAL";
        public const string ANALOG_FLOAT_TYPE = "ANALOG FLOAT";
        public const string ANALOG_INTEGER_TYPE = "ANALOG INTEGER";

        /// <summary>
        /// ASDU values
        /// </summary>
        #region ASDU
        [TypeConverter(typeof(EnumDescriptionTypeConverter))]
        public enum ASDU
        {
            /// <summary>
            /// Enum values are list positions, not ASDU numbers. For example, ASDU9 is 5 but shows
            /// as "9". Descriptions and AsduNames must give the same text.
            /// </summary>
            [Description("3.1")] ASDU3_1 = 0,
            [Description("3.2")] ASDU3_2 = 1,
            [Description("3.3")] ASDU3_3 = 2,
            [Description("3.4")] ASDU3_4 = 3,
            [Description("4")] ASDU4 = 4,
            [Description("9")] ASDU9 = 5,
        }
        #endregion

        /// <summary>
        /// Source data point types
        /// </summary>
        #region DataPointType
        public enum DataPointType
        {
            Digital,
            AnalogFloat,
            AnalogInteger
        }
        #endregion

        /// <summary>
        /// Attribute names
        /// </summary>
        public static readonly string PROT_CONF_NAME = "ProtConf";
        public static readonly int DATA_CONFIG_MAX_LENGTH = 200;
        /// <summary>
        /// These keys must equal the named groups in the patterns below.
        /// </summary>
        public static readonly string INDEX_KEY = "Index";
        public static readonly string FUNCTION_NUMBER_KEY = "FunctionNumber";
        public static readonly string INFORMATION_NUMBER_KEY = "InformationNumber";
        public static readonly string EVENTS_KEY = "Events";
        public static readonly string TYPE_KEY = "Type";
        public static readonly string LIST_INDEX_KEY = "ListIndex";
        public static readonly string MEASURAND_KEY = "Measurand";
        public static readonly string MEASURANDS_KEY = "Measurands";
        public static readonly string DESCRIPTION_KEY = "Description";
        public static readonly string ASDU_KEY = "ASDU";

        /// <summary>
        /// Attribute values
        /// </summary>
        public static readonly string DIGITAL_ITEM_TYPE_VALUE = "D";
        /// <summary>
        /// Single letter written after T=. The row patterns read it with \w, so it must stay one
        /// character.
        /// </summary>
        public static readonly string ANALOG_ITEM_TYPE_VALUE = "A";
        public static readonly string DIGITAL_SUBTITLE = "Digital";
        public static readonly string ANALOG_SUBTITLE = "Analog";

        /// <summary>
        /// Data item regular expression patterns to be found from MAP file
        /// </summary>
        public static readonly string ANALOG_DATA_ITEM_PATTERN = @"(?<Index>\d+): D=(?<Description>.+)";
        /// <summary>
        /// Digital map lines carry event flags before the description. Analog lines carry only a
        /// description.
        /// </summary>
        public static readonly string DIGITAL_DATA_ITEM_PATTERN = @"(?<Index>\d+): E=(?<Events>[\w-]+) D=(?<Description>.+)";
        /// <summary>
        /// Matches digital map lines that have flags but no description.
        /// </summary>
        public static readonly string PARTIAL_DIGITAL_DATA_ITEM_PATTERN = @"(?<Index>\d+): E=(?<Events>[\w-]+)";

        /// <summary>
        /// Row item regular expression patterns to be used to find rows from device backup file
        /// </summary>
        public static readonly string DIGITAL_ROW_ITEM_PATTERN = @"(?<Index>\d+): F=(?<FunctionNumber>\d+) I=(?<InformationNumber>\d+) T=(?<Type>\w) E=(?<Events>[\w-]+) D=(?<ListIndex>\d+)/(?<Measurand>\d+)";
        /// <summary>
        /// Analog rows carry an ASDU such as "3.1" and comma-separated measurands, as in "D=1/4,5".
        /// Keep both patterns in step with the two string formats below.
        /// </summary>
        public static readonly string ANALOG_ROW_ITEM_PATTERN = @"(?<Index>\d+): F=(?<FunctionNumber>\d+) I=(?<InformationNumber>\d+) T=(?<Type>\w) ASDU=(?<ASDU>[\d\.]+) D=(?<ListIndex>\d+)/(?<Measurands>[\d+\,]+)";

        /// <summary>
        /// Analog data item search string
        /// </summary>
        public static readonly string ANALOG_DATA_ITEM_SEARCH_STRING = ": D=";

        /// <summary>
        /// No event flags search string
        /// </summary>
        public static readonly string EVENT_FLAGS_PATTERN = "E=---";

        /// <summary>
        /// String format for digital row item
        /// </summary>
        public static readonly string DIGITAL_ROW_ITEM_STRING_FORMAT = "{0}: F={1} I={2} T={3} E={4} D={5}/{6}";

        /// <summary>
        /// String format for analog row item
        /// </summary>
        public static readonly string ANALOG_ROW_ITEM_STRING_FORMAT = "{0}: F={1} I={2} T={3} ASDU={4} D={5}/{6}";

        /// <summary>
        /// Default function number for digital type
        /// </summary>
        public static readonly int DEFAULT_DIGITAL_FUNCTION_NUMBER = 55;
        /// <summary>
        /// Default function number for analog type
        /// </summary>
        public static readonly int DEFAULT_ANALOG_FUNCTION_NUMBER = 160;

        /// <summary>
        /// Default information number for digital type
        /// </summary>
        public static readonly int DEFAULT_DIGITAL_INFORMATION_NUMBER = 161;

        /// <summary>
        /// Default information number for analog type
        /// </summary>
        public static readonly int DEFAULT_ANALOG_INFORMATION_NUMBER = 65;

        /// <summary>
        /// No analog event selected
        /// </summary>
        public static readonly string ANALOG_NONE_SELECTED_DESCRIPTION = "-";

        /// <summary>
        /// No analog event selected
        /// </summary>
        public static readonly int ANALOG_NONE_SELECTED_INDEX = 255;

        /// <summary>
        /// ASDU names used when storing default values for user to select
        /// </summary>
        public static Dictionary<ASDU, string> AsduNames { get; } = new Dictionary<ASDU, string>
        {
            { ASDU.ASDU3_1, "3.1" },
            { ASDU.ASDU3_2, "3.2" },
            { ASDU.ASDU3_3, "3.3" },
            { ASDU.ASDU3_4, "3.4" },
            { ASDU.ASDU4, "4" },
            { ASDU.ASDU9, "9" }
        };
        /// <summary>
        /// Asdu internal lengths corresponding to number of ints in memory based on what ASDU is used
        /// </summary>
        public static Dictionary<ASDU, int> AsduInternalLengths { get; } = new Dictionary<ASDU, int>
        {
            { ASDU.ASDU3_1, 1 },
            { ASDU.ASDU3_2, 2 },
            { ASDU.ASDU3_3, 2 },
            { ASDU.ASDU3_4, 2 },
            { ASDU.ASDU4, 1 },
            { ASDU.ASDU9, 3 }
        };

        /// <summary>
        /// Asdu measurand counts corresponding to number of data items based on what ASDU is used
        /// </summary>
        public static Dictionary<ASDU, int> AsduMeasurandCounts { get; } = new Dictionary<ASDU, int>
        {
            { ASDU.ASDU3_1, 1 },
            { ASDU.ASDU3_2, 2 },
            { ASDU.ASDU3_3, 4 },
            { ASDU.ASDU3_4, 2 },
            { ASDU.ASDU4, 1 },
            { ASDU.ASDU9, 9 }
        };

        /// <summary>
        /// Index length in device and data points
        /// </summary>
        public static readonly int INDEX_LENGTH = 3;
    }
}
