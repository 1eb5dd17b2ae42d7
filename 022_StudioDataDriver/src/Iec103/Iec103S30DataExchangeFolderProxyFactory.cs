/*
 * Creates the display proxy for data exchange folders. It registers that proxy under a type key
 * made of the base factory's key, the DataExchange enum value and a trailing ",3".
 */
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.Iec103
{
    public class Iec103S30DataExchangeFolderProxyFactory : AbstractFileFolderProxyFactory
    {
        #region Constructors
		
        public Iec103S30DataExchangeFolderProxyFactory()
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
            return folder != null ? new Iec103S30DataExchangeFolderProxy(folder) : null;
        }

        #endregion

        #region Public properties

        override public string SupportedType
        {
            get
            {
                // Three comma-separated parts; for example, a base key "T" and an enum value of 6
                // give "T,6,3".
                return string.Format("{0},{1},3", base.SupportedType, (int)FileFolderEnum.DataExchange);
            }
        }

        #endregion
    }
}
