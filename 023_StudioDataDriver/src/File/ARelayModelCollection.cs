namespace Studio.Data.Driver.File
{
	using System.Reflection;

	/// <summary>
	/// Class that will contain the collection of the IModels interfaces
	/// </summary>
	[DefaultMember("Item")]
    public abstract class ARelayModelCollection : ALoadedCollectionWithParent<ARelayType, ARelayModel>
	{
		/// <summary>
		/// Constructor
		/// </summary>
        protected ARelayModelCollection(ARelayType pParent)
            : base(pParent)
		{
		}
	}
}
