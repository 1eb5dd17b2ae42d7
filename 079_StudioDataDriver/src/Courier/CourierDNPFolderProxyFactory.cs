using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.Courier
{
	/// <summary>
	/// Builds the DNP folder proxy for file folders registered under suffix 6.
	/// </summary>
	public class CourierDNPFolderProxyFactory : AbstractFileFolderProxyFactory
    {
        /////////////////////////////////////////////////////////////////
        #region PUBLIC CONSTRUCTOR(s)
        /////////////////////////////////////////////////////////////////

        public CourierDNPFolderProxyFactory()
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
            DataFileFolder dnpFolder = element as DataFileFolder;
            if (dnpFolder != null)
            {
                return new CourierDNPFolderProxy(dnpFolder);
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
            // The suffix 6 must not clash with the 4 or 5 of the sibling folder factories.
            get { return string.Format("{0},{1}", base.SupportedType, 6); }
        }
        #endregion

        /////////////////////////////////////////////////////////////////
        #endregion
    }
}
