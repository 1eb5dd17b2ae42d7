using System;
using System.Reflection;

namespace Studio.Data.Driver.File.Iec103
{
    /// <summary>
    /// Iec103 language descriptor collection.
    /// </summary>
    [DefaultMember("Item")]
    public class AIec103LangDescCollection : ALangDescCollection
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AIec103LangDescCollection"/> class.
        /// </summary>
        /// <param name="pParent">collection parent</param>
		public AIec103LangDescCollection(AIec103RelayModel pParent) : base(pParent)
        {}

        /// <summary>
        /// Loads languages collection.
        /// </summary>
        /// <returns>true on success, otherwise false.</returns>
        protected override Boolean LoadCollection()
        {
            Loaded = true;

            // Languages are geared to be defined at Model level.  
            // However, Iec103RelayModel may have its own list of languages.
            return true;
        }
    }
}
