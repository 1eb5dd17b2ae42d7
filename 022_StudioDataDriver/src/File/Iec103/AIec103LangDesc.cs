using System;

namespace Studio.Data.Driver.File.Iec103
{
    /// <summary>
    /// Language descriptor.
    /// </summary>
	public partial class AIec103LangDesc : ALangDesc
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="AIec103LangDesc"/> class.
		/// </summary>
		/// <param name="pParent">reference to the parent</param>
		public AIec103LangDesc(ARelayModel pParent) : base(pParent)
		{
		}
		
		/// <summary>
        /// Gets relay data model supplier.
        /// </summary>
        public override String DataModelSupplier
		{
			get
			{
				String str = String.Empty;
				if(Parent != null
                    && !String.IsNullOrEmpty(Parent.Name)
                    && Parent.Parent != null
                    && !String.IsNullOrEmpty(Parent.Parent.Name))
                {
                    String relayType = Parent.Parent.Name;
                    String relayModel = Parent.Name;
                    String lang = Name;
                    str = AIec103File.GetDataModelSupplierName(relayType, relayModel, lang);
                }
				return str;
			}
		}
	}
}
