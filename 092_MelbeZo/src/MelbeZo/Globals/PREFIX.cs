namespace MelbeZo.Globals
{
    /// <summary>
    /// Node-name prefixes. The group type names identify the toolbox symbols (DW matches node names
    /// by prefix, the first match wins), so no entry is a prefix of another. The *_NODE_TEXT
    /// prefixes are the labels in the current UI language.
    /// </summary>
    public static class PREFIX
    {
        public static readonly string[] FDR_GRP_TYPE_NAMES =
        {
            "Feeder Group 01", "Feeder Group 02", "Feeder Group 03", "Feeder Group 04",
            "Feeder Group 05", "Feeder Group 06", "Feeder Group 07", "Feeder Group 08",
            "Feeder Group 09", "Feeder Group 10", "Feeder Group 11", "Feeder Group 12",
            "Feeder Group 13", "Feeder Group 14", "Feeder Group 15", "Feeder Group 16"
        };

        public static readonly string[] BB_GRP_TYPE_NAMES =
        {
            "Tie Group 1", "Tie Group 2", "Tie Group 3", "Tie Group 4", "Tie Group 5", "Tie Group 6"
        };

        public static string BUSBAR_NODE_TEXT, CB_NODE_TEXT, CT_NODE_TEXT, FEEDER_NODE_TEXT, ISOLATOR_NODE_TEXT, NODES_ZONE_TEXT;

        public static void ChangeLanguage()
        {
            BUSBAR_NODE_TEXT = MSG.Get("PREFIX_BUSBAR_NODE_TEXT");
            CB_NODE_TEXT = MSG.Get("PREFIX_CB_NODE_TEXT");
            CT_NODE_TEXT = MSG.Get("PREFIX_CT_NODE_TEXT");
            FEEDER_NODE_TEXT = MSG.Get("PREFIX_FEEDER_NODE_TEXT");
            ISOLATOR_NODE_TEXT = MSG.Get("PREFIX_ISOLATOR_NODE_TEXT");
            NODES_ZONE_TEXT = MSG.Get("PREFIX_NODES_ZONE_TEXT");
        }
    }
}
