using System;

namespace Studio.Data.Driver.File.Iec103
{
    /// <summary>
    /// IEC103 Relay
    /// </summary>
    public class AIec103RelayType : ARelayType
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AIec103RelayType"/> class.
        /// </summary>
		public AIec103RelayType() 
        {
            Boolean valid = false;
            try
            {
                // Creates a new collection.
                m_pModelsCollection = new AIec103RelayModelCollection(this);
                valid = true;
            }
            finally
            {
                // Validate.
                if (!valid)
                    Dispose(true);
            }
        }

        /// <summary>
        /// Gets the protocol type.
        /// </summary>
        public override Int32 ProtocolType
        {
            get
            {
                return 3;
            }
        }
    }
}
