/*
 * Creates the display proxy for BTC file folders. It registers that proxy under a type key made of
 * the base factory's key and the BTC folder enum value.
 */
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.Iec103
{
    public class Iec103BTCFolderProxyFactory : AbstractFileFolderProxyFactory
    {
        #region Constructors
		
        public Iec103BTCFolderProxyFactory()
        {
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Creates an instance of the ElementProxy.
        /// </summary>
        /// <param name="element"></param>
        /// <returns></returns>
        override public IElementProxy Create(IElement element)
        {
            DataFileFolder folder = element as DataFileFolder;

            // Any element that is not a DataFileFolder gives null instead of an exception.
            return folder != null ? new Iec103BTCFolderProxy(folder) : null;
        }

        #endregion

        #region Public properties

        override public string SupportedType
        {
            get
            {
                // The enum is cast to int so the key holds its number; for example, a base key "T"
                // and a value of 2 give "T,2".
                return string.Format("{0},{1}", base.SupportedType, (int)FileFolderEnum.BTC);
            }
        }

        #endregion
    }
}
