/*
 * Declares a registry of extension-site objects keyed by name, with register, unregister, indexer
 * lookup and a Contains check.
 */
namespace Studio.Infrastructure
{
    #region IExtensionSiteManager

    /// <summary>
    /// Implemented by Extension Site Manager
    /// </summary>
    public interface IExtensionSiteManager
    {
        void RegisterSite(string name, object extensionSite);

        void UnregisterSite(string name);

        object this[string name]{get;}
        bool Contains(string name);
    }

    #endregion // IExtensionSiteManager
}
