/*
 * Returns a StorageProxy when the element is a DataStorage, and null for any other element or for
 * null. SupportedType reports the full DataStorage type name as its key.
 */
using Melrovex.Globalization;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Library
{
    public class StorageProxyFactory : IElementProxyFactory
    {
        #region Methods

        public IElementProxy Create(IElement element)
        {
            var configurationDataStorage = element as DataStorage;
            if (configurationDataStorage == null)
            {
                return null;
            }
            else
            {
                return new StorageProxy(configurationDataStorage);
            }
        }

        #endregion

        #region Properties

        public string SupportedType
        {
            get
            {
                return typeof(DataStorage).ToString();
            }

        }

        #endregion
    }
}
