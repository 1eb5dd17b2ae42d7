using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.Courier
{
	/// <summary>
	/// Builds the menu folder proxy. It shares DataFileFolder with the PSL and DNP factories, so
	/// only the number in the key tells them apart.
	/// </summary>
	public class CourierMenuFolderProxyFactory : AbstractFileFolderProxyFactory
    {
        /////////////////////////////////////////////////////////////////
        #region PUBLIC CONSTRUCTOR(s)
        /////////////////////////////////////////////////////////////////

        public CourierMenuFolderProxyFactory()
        {
        }

        /////////////////////////////////////////////////////////////////
        #endregion
        #region PUBLIC MEMBER FUNCTION(s)
        /////////////////////////////////////////////////////////////////

        #region Methods

        /// <summary>
        /// Create the element proxy for the given element
        /// </summary>
        /// <param name="element">the element from which we want to get the proxy</param>
        /// <returns>the resulting proxy</returns>
        public override IElementProxy Create(IElement element)
        {
            // Any file folder passes this cast, so the key alone decides which folders reach this
            // factory.
            DataFileFolder menuFolder = element as DataFileFolder;
            if (menuFolder != null)
            {
                return new CourierMenuFolderProxy(menuFolder);
            }

            return null;
        }

        #endregion
        #region Properties

        /// <summary>
        /// Gets the supported element type
        /// </summary>
        public override string SupportedType
        {
            // The suffix 5 must stay different from the 4 and 6 used by the other file folder
            // factories.
            get { return string.Format("{0},{1}", base.SupportedType, 5); }
        }
        #endregion

        /////////////////////////////////////////////////////////////////
        #endregion
    }
}
