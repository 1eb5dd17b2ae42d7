using System;
using System.Collections.Generic;
using System.Globalization;
using System.Resources;
using System.Threading;

namespace UserCurveTool.Languages
{
    /// <summary>
    /// The curve tool's language strings (Languages/UserCurveTool.resx, satellite assemblies for other
    /// languages) and the language the user chose.
    /// </summary>
    public static class LanguageResources
    {
        public const string DefaultLanguage = "en-GB";

        private static readonly StudioResourceManager mManager =
            new StudioResourceManager("UserCurveTool.Languages.UserCurveTool", typeof(LanguageResources).Assembly);

        private static string mLanguage = DefaultLanguage;

        public static StudioResourceManager Manager
        {
            get { return mManager; }
        }

        /// <summary>
        /// The language code; setting it also makes it the UI culture that Manager reads with.
        /// </summary>
        public static string Language
        {
            get { return mLanguage; }
            set
            {
                mLanguage = string.IsNullOrEmpty(value) ? DefaultLanguage : value;
                Thread.CurrentThread.CurrentUICulture = new CultureInfo(mLanguage);
            }
        }

        /// <summary>
        /// Language code and native name of each language that has strings: the default one and each
        /// culture whose satellite assembly lies beside the program.
        /// </summary>
        public static Dictionary<string, string> AvailableLanguages
        {
            get
            {
                Dictionary<string, string> languages = new Dictionary<string, string>();
                languages.Add(DefaultLanguage, new CultureInfo(DefaultLanguage).NativeName);
                string folder = System.IO.Path.GetDirectoryName(typeof(LanguageResources).Assembly.Location);
                string satellite = typeof(LanguageResources).Assembly.GetName().Name + ".resources.dll";
                foreach (string dir in System.IO.Directory.GetDirectories(folder))
                {
                    string name = System.IO.Path.GetFileName(dir);
                    if (languages.ContainsKey(name) || !System.IO.File.Exists(System.IO.Path.Combine(dir, satellite)))
                        continue;
                    try
                    {
                        languages.Add(name, new CultureInfo(name).NativeName);
                    }
                    catch (CultureNotFoundException)
                    {
                    }
                }
                return languages;
            }
        }

        /// <summary>
        /// The string of the chosen language.
        /// </summary>
        public static string GetString(string name)
        {
            return mManager.GetString(name, new CultureInfo(mLanguage));
        }
    }
}
