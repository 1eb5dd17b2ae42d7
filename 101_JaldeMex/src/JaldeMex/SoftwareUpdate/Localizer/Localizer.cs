using System.Globalization;
using System.Resources;

namespace JaldeMex.SoftwareUpdate.Localizer
{
    /// <summary>
    /// The user interface texts (Localizer.resx, one file per language beside it).
    /// </summary>
    public static class Localizer
    {
        private static readonly ResourceManager resources = new ResourceManager(typeof(Localizer));

        /// <summary>
        /// The text in the current UI language; the key itself when no text exists.
        /// </summary>
        public static string GetString(string key)
        {
            return resources.GetString(key, CultureInfo.CurrentUICulture) ?? key;
        }
    }
}
