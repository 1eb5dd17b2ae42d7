namespace DataModel.G5.DependencyRules.Parameters
{
    /// <summary>
    /// Nominal modes of a digital input slot, as the rules compare them (upper case).
    /// </summary>
    public static class DigitalInputConfigurationNominalMode
    {
        public const string CustomDc = "CUSTOM DC";
        public const string CustomAc = "CUSTOM AC";
    }
}
