namespace Studio.Data.Driver.File
{
	using System.Reflection;

	/// <summary>
	/// A Generic Loaded Collection to be used by all the Data Driver classes
	/// </summary>
	[DefaultMember("Item")]
	public abstract class ALoadedCollectionWithParent<TParent, TItem> : ALoadedCollection<TItem> 
																		where TParent : ANamedClass 
																		where TItem   : ANamedClass
	{

        #region Fields
        /// <summary>
        /// Parent of the collection instance
        /// </summary>
        private TParent m_pParent;

        #endregion Fields

        #region Properties

        /// <summary>
        /// Property for the parent of the object. (late binding pattern).
        /// </summary>
        public TParent Parent
        {
            // Read-only and fixed at construction. It may be null if the creator passed none.
            get { return this.m_pParent; }
        }

        #endregion Properties

        #region Constructors

        /// <summary>
        /// The Public Constructor of the Data Model
        /// </summary>
		/// <param name="pParent">The parent instance that instantiate the collection</param>
		protected ALoadedCollectionWithParent(TParent pParent)
        {
            // Set the parent instance
            this.m_pParent = pParent;
        }

        #endregion Constructors
	}
}
