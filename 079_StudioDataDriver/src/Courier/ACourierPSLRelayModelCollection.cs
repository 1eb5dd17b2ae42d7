namespace Studio.Data.Driver.Courier
{
    using Studio.Data.Driver.File;
    using System.Reflection;

    /// <summary>
    /// Model collection bound to a PSL relay type. All behaviour comes from the base class.
    /// </summary>
    [DefaultMember("Item")]
    public class ACourierPSLRelayModelCollection : ARelayModelCollection
    {
        public ACourierPSLRelayModelCollection(ACourierPSLRelayType pParent) : base(pParent)
        {
        }
    }
}
