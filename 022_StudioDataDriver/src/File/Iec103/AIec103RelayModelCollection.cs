using System;
using System.Reflection;

namespace Studio.Data.Driver.File.Iec103
{
    /// <summary>
    /// IEC103 Relay model collection.
    /// </summary>
	[DefaultMember("Item")]
	public class AIec103RelayModelCollection : ARelayModelCollection
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AIec103RelayModelCollection"/> class.
        /// </summary>
        /// <param name="pParent">collection parent</param>
		public AIec103RelayModelCollection(AIec103RelayType pParent ) : base(pParent)
        {}

        /// <summary>
        /// Loads the collection.
        /// </summary>
        /// <returns>true on success.</returns>
        protected override Boolean LoadCollection()
        {
            Loaded = true;

            return true;
		}
	}
}
