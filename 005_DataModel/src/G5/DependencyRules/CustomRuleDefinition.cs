namespace DataModel.G5.DependencyRules
{
    /// <summary>
    /// A rule that the program itself defines for an item rather than the device.
    /// </summary>
    public class CustomRuleDefinition : ICustomRule
    {
        public string ItemName { get; set; }

        public Parameter Item { get; private set; }

        public void Init(IParameterDB parameterDb)
        {
            Item = parameterDb.FindParameter(ItemName);
        }
    }
}
