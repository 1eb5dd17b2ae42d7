/*
 * Registers the Studio language set from the Globalization\Studio folder beside the executable,
 * then sets the active language from the registry setting, or from the application default when
 * that is null or empty. Any exception is logged instead of thrown.
 */
using System;
using System.IO;
using Melrovex.Globalization;
using Studio.Logger;

namespace Studio.Globalization
{
    public sealed class Language
    {
        /// <summary>
        /// The private constructor blocks instantiation, so only the static Setup is used.
        /// </summary>
        private Language()
        {
        }

        public static void Setup()
        {
            try
            {
                string rootPath = Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath);

                LanguageResources.AddLanguageSetInfo(
                    new LanguageSetInfo(
                        "Studio",
                        Path.Combine(rootPath, @"Globalization\Studio"),
                        "Studio.ui",
                        "en-GB",
                        0,
                        "LanguageNameNative"));

                string culture = Registry.Settings.Instance.Language;
                if (string.IsNullOrEmpty(culture))
                {
                    culture = Settings.Properties.Settings.Default.Language;
                }

                LanguageResources.Language = (culture);

                // The value stored is what LanguageResources holds after assignment, and the
                // registry is written only when it differs from the default.
                if (LanguageResources.Language != Settings.Properties.Settings.Default.Language)
                {
                    Registry.Settings.Instance.Language = (LanguageResources.Language);
                }
            }
            catch (Exception error)
            {
                // A failure at any step skips the remaining steps.
                EventLogger.Instance.WriteException(error);
            }
        }
    }
}
