namespace Studio.Data.Driver.File
{
	using System.Reflection;

	/// <summary>
	/// Class that will contain the collection of the IRelayTypeWrapper interfaces
	/// </summary>
    [DefaultMember("Item")]
    public abstract class ARelayTypeCollection : ALoadedCollection<ARelayType>
	{
		/// <summary>
		/// Property for the Feature ID
		/// </summary>
		public abstract int FeatureId { get; }

		/// <summary>
		/// Constructor
		/// </summary>
		protected ARelayTypeCollection()
		{
		}
	}
}
