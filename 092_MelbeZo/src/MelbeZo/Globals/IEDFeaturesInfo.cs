namespace MelbeZo.Globals
{
    /// <summary>What each relay model supports: the 2M model has four zones, the 1M and 2M models have VTs.</summary>
    public static class IEDFeaturesInfo
    {
        public static bool Is4ZonesSupported(teIED eIED)
        {
            return eIED == teIED.P746_2M_IED;
        }

        public static bool IsVTsSupported(teIED eIED)
        {
            return eIED == teIED.P746_1M_IED || eIED == teIED.P746_2M_IED;
        }
    }
}
