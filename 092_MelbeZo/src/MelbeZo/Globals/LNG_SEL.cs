using System;
using System.Globalization;
using System.IO;
using System.Threading;

namespace MelbeZo.Globals
{
    /// <summary>Keeps the chosen UI language in the user's application-data folder and applies it.</summary>
    public static class LNG_SEL
    {
        public static string LanguageFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "P746_HMI_Language.ini");

        public static void SaveLanguageSettings(string strLanguage)
        {
            File.WriteAllText(LanguageFile, strLanguage);
            Thread.CurrentThread.CurrentUICulture = new CultureInfo(strLanguage);
        }

        /// <summary>Applies the saved language; English when none is saved.</summary>
        public static void UpdateLanguageSettings()
        {
            string strLanguage = File.Exists(LanguageFile) ? File.ReadAllText(LanguageFile).Trim() : LNG.ENGLISH;
            Thread.CurrentThread.CurrentUICulture = new CultureInfo(strLanguage);
        }
    }
}
