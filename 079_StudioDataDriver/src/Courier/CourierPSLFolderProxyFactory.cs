using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.Courier
{
	/// <summary>
	/// Builds the PSL folder proxy for file folders registered under suffix 4.
	/// </summary>
	public class CourierPSLFolderProxyFactory:AbstractFileFolderProxyFactory
	{
        /////////////////////////////////////////////////////////////////
        #region PUBLIC CONSTRUCTOR(s)
        /////////////////////////////////////////////////////////////////
        
        public CourierPSLFolderProxyFactory()
		{
		}

        /////////////////////////////////////////////////////////////////
        #endregion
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
            DataFileFolder pslFolder = element as DataFileFolder;
            if (pslFolder != null)
            {
                return new CourierPSLFolderProxy(pslFolder);
            }

            return null;
        }
        #endregion

        /////////////////////////////////////////////////////////////////
        #region Properties

        /// <summary>
        /// Gets the supported element type
        /// </summary>
        public override string SupportedType
        {
            // The suffix 4 must not clash with the 5 or 6 of the sibling folder factories.
            get { return string.Format("{0},{1}", base.SupportedType, 4); }
        }
        #endregion
    }
}
