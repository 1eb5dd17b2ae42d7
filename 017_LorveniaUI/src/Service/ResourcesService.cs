/*
 * Looks up a localized string by name in the application's generated resources.
 */
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.UI.Properties;

namespace Lorvenia.UI.Service
{
    public class ResourcesService : IResourceService
    {
        public string Get(string propertyName)
        {
            return Resources.ResourceManager.GetString(propertyName);
        }
    }
}
