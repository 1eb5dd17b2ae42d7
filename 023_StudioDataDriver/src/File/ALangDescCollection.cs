namespace Studio.Data.Driver.File
{
	using System.Reflection;

	/// <summary>
	/// Class representing a collection of ALanguageDescription objects.
	/// </summary>
	[DefaultMember("Item")]
    public abstract class ALangDescCollection : ALoadedCollectionWithParent<ARelayModel, ALangDesc>
	{
		/// <summary>
		/// Constructor
		/// </summary>
		protected ALangDescCollection(ARelayModel pParent)
            : base(pParent)
		{
		}
	}
}
