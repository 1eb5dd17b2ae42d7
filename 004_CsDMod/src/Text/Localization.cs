/*
 * Sets the current thread's UI culture from a culture name and recreates a resource manager for
 * the named resource set; any exception, such as an unknown culture name, is swallowed.
 */
using System;
using System.Resources;
using System.Reflection;
using System.Threading;
using System.Globalization;

namespace CsDMod.Text
{
    internal sealed class Localization
    {
        private static ResourceManager resMgr;

        public static void UpdateLanguage(string langID)
        {
            try
            {
                Thread.CurrentThread.CurrentUICulture = new CultureInfo(langID);
                resMgr = new ResourceManager("P30DME_Resources", Assembly.GetExecutingAssembly());
            }
            catch (Exception)
            {
            }
        }
    }
        
}
