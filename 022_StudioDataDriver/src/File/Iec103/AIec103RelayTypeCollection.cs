using System;
using System.Reflection;
	
namespace Studio.Data.Driver.File.Iec103
{
    /// <summary>
    /// IEC103 Relay type collection.
    /// </summary>
    [DefaultMember("Item")]
    public partial class AIec103RelayTypeCollection : ARelayTypeCollection
    {
        /// <summary>
        /// Gets the feature identifier.
        /// </summary>
        /// <value>
        /// The feature identifier.
        /// </value>
        public override Int32 FeatureId
        {
            get
            {
                return 1;
            }
        }
    }
}
