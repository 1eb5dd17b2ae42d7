using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.Iec103
{
    /// <summary>
    /// Maps disturbance-log folders to log-record proxies.
    /// </summary>
    public class Iec103LogFolderProxyFactory : AbstractFileFolderProxyFactory
    {
        #region Constructors
		
        public Iec103LogFolderProxyFactory()
        {
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Creates an instance of the ElementProxy.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <returns>The element proxy.</returns>
        override public IElementProxy Create(IElement element)
        {
            DataFileFolder folder = element as DataFileFolder;

            // Any element that is not a DataFileFolder yields null.
            return folder != null ? new Iec103LogFolderProxy(folder) : null;
        }

        #endregion

        #region Public properties

        override public string SupportedType
        {
            get
            {
                // The registered type is the Log folder, the folder type the driver reports as
                // supported for logs.
                return string.Format("{0},{1}", base.SupportedType, (int)FileFolderEnum.Log);
            }
        }

        #endregion
    }
} 
