namespace Melrovex.Globalization
{
    /// <summary>
    /// Resource Manager Interface
    /// </summary>
    public interface IResourceManager
    {
        /// <summary>
        /// Gets the localized string associated to the key
        /// </summary>
        /// <param name="key">The key to retrieve the localized string</param>
        /// <returns>The localized string associated to the key</returns>
        string GetString(string key);
    }
}
