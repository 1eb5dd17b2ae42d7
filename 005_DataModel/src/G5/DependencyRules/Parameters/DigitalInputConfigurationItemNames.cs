namespace DataModel.G5.DependencyRules.Parameters
{
    /// <summary>
    /// Database names of the digital input slot settings the custom rules check.
    /// </summary>
    public static class DigitalInputConfigurationItemNames
    {
        public const string SlotNamesItemName = "DI_SlotName";
        public const string SlotNominalOptionItemName = "DI_SlotNominal";
        public const string SlotNominalVoltageItemName = "DI_SlotNominalVoltage";
        public const string SlotPickUpRatioItemName = "DI_SlotPickUpRatio";
        public const string SlotDropOffRatioItemName = "DI_SlotDropOffRatio";
    }
}
