namespace Studio.Data.Driver.Courier
{
    using Studio.Data.Driver.File;
    using System.Reflection;

    /// <summary>
    /// Relay type collection for the PSL feature, which is identified by feature ID 4 and the name
    /// "psl".
    /// </summary>
    [DefaultMember("Item")]
    public class ACourierPSLRelayTypeCollection : ARelayTypeCollection
    {
        public override int FeatureId
        {
            get
            {
                return 4;
            }
        }

        public virtual string FeatureName
        {
            get
            {
                return "psl";
            }
        }
    }
}
