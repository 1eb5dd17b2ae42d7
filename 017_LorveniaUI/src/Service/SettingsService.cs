/*
 * Reads and writes application settings by name and saves each write at once.
 */
using Lorvenia.MVVM.Interface.Services;

namespace Lorvenia.UI.Service
{
    public class SettingsService : ISettingsService
    {
        public object Get(string propertyName)
        {
            try
            {
                return Properties.Settings.Default[propertyName];
            }
            catch
            {
                // Any failure during lookup, such as an unknown setting name, gives null instead
                // of an exception.
                return null;
            }
        }

        public void Set(string propertyName, object item)
        {
            Properties.Settings.Default[propertyName] = item;
            // The value is saved to storage first, then the in-memory settings are reloaded from
            // that stored state.
            Properties.Settings.Default.Save();
            Properties.Settings.Default.Reload();
        }
    }
}
