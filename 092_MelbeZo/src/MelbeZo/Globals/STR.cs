namespace MelbeZo.Globals
{
    /// <summary>
    /// Display strings of the current UI language ("STR_" + name in the Language resources) and
    /// the names of modes, models and versions.
    /// </summary>
    public static class STR
    {
        public const int NO_OF_COMM_ERRORS = 44;

        public static string COMM_SETTINGS_PREFIX, CONNECTED, DEVICE_ADDRESS_PREFIX, DEV_STATUS_CONNECTED, DEV_STATUS_DISCONNECTED,
            DISABLED, DeviceIED, DeviceMode, IP_ADDR_PREFIX, NOT_CONNECTED, P746, P746_MODE_PREFIX, PHASE_A, PHASE_B, PHASE_C,
            SCHEME_MODE_NODE_TEXT_PREFIX, STATUS, SchemeIED, SchemeMode, TCP_PORT_PREFIX, ONE_BOX_MODE, THREE_BOX_MODE,
            VT_ZONE_1, VT_ZONE_2, VT_ZONE_PREFIX;

        public const string Version_1_0 = "1.0";
        public const string Version_2_0 = "2.0";

        public static string[] gCommErrStrList = new string[NO_OF_COMM_ERRORS];

        public static void ChangeLanguage()
        {
            COMM_SETTINGS_PREFIX = MSG.Get("STR_COMM_SETTINGS_PREFIX");
            CONNECTED = MSG.Get("STR_CONNECTED");
            DEVICE_ADDRESS_PREFIX = MSG.Get("STR_DEVICE_ADDRESS_PREFIX");
            DEV_STATUS_CONNECTED = MSG.Get("STR_DEV_STATUS_CONNECTED");
            DEV_STATUS_DISCONNECTED = MSG.Get("STR_DEV_STATUS_DISCONNECTED");
            DISABLED = MSG.Get("STR_DISABLED");
            DeviceIED = MSG.Get("STR_DeviceIED");
            DeviceMode = MSG.Get("STR_DeviceMode");
            IP_ADDR_PREFIX = MSG.Get("STR_IP_ADDR_PREFIX");
            NOT_CONNECTED = MSG.Get("STR_NOT_CONNECTED");
            P746 = MSG.Get("STR_P746");
            P746_MODE_PREFIX = MSG.Get("STR_P746_MODE_PREFIX");
            PHASE_A = "A";
            PHASE_B = "B";
            PHASE_C = "C";
            SCHEME_MODE_NODE_TEXT_PREFIX = MSG.Get("STR_SCHEME_MODE_NODE_TEXT_PREFIX");
            STATUS = MSG.Get("STR_STATUS");
            SchemeIED = MSG.Get("STR_SchemeIED");
            SchemeMode = MSG.Get("STR_SchemeMode");
            TCP_PORT_PREFIX = MSG.Get("STR_TCP_PORT_PREFIX");
            ONE_BOX_MODE = MSG.Get("STR_Mode_1_Box");
            THREE_BOX_MODE = MSG.Get("STR_Mode_3_Box");
            VT_ZONE_1 = MSG.Get("STR_Zone_1");
            VT_ZONE_2 = MSG.Get("STR_Zone_2");
            VT_ZONE_PREFIX = MSG.Get("STR_VT_ZONE_PREFIX");
            InitialzeCommErr();
        }

        /// <summary>Fills the communication error texts, indexed by the Courier error code.</summary>
        public static void InitialzeCommErr()
        {
            for (int i = 0; i < NO_OF_COMM_ERRORS; i++)
            {
                gCommErrStrList[i] = MSG.Get(string.Format("STR_COMM_ERROR_{0:00}", i));
            }
        }

        public static string ToCustomString(teP746Mode eMode)
        {
            return eMode == teP746Mode.One_Box_Mode ? ONE_BOX_MODE : THREE_BOX_MODE;
        }

        public static string ToCustomString(teIED eIED)
        {
            switch (eIED)
            {
                case teIED.P746_1K_IED: return "P746 1K";
                case teIED.P746_1M_IED: return "P746 1M";
                case teIED.P746_2M_IED: return "P746 2M";
                default: return eIED.ToString();
            }
        }
    }
}
