using System;

namespace Studio.Data.Driver.File.Iec103
{
    /// <summary>
    /// IEC103 Relay model
    /// </summary>
    public class AIec103RelayModel : ARelayModel
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AIec103RelayModel"/> class.
        /// </summary>
        /// <param name="pParent">reference to the parent</param>
		public AIec103RelayModel(ARelayType pParent) : base(pParent)
        {
            Boolean valid = false;
			
			try
            {
                // Creates a new collection.
                m_pLanguagesCollection = new AIec103LangDescCollection(this);
                valid = true;
            }
            finally
            {
                // Validate.
                if (!valid)
                    Dispose(true);
            }
        }
    }
}
