/*
 * Maps lowercase English language names to two-letter ISO 639-1 codes and back through one
 * two-column table, and picks a localized display name for a code. Both lookups scan the rows in
 * order and compare ignoring case with the invariant culture. The first row maps "lang_ind" to
 * itself, so that marker passes through either lookup unchanged.
 */
namespace TORVATRA.Driver.Common
{
    using System;

    public static class ISO6391LanguageCodes
    {
        /// <summary>
        /// Each row is {name, code}, and GetLength(0) gives the row count both loops use; a
        /// duplicate name or code would only ever be answered by its first row.
        /// </summary>
        private static string[,] mLangTagTable = new string[,]
        {
            { "lang_ind", "lang_ind" },
            { "english", "en" },
            { "german", "de" },
            { "french", "fr" },
            { "spanish", "es" },
            { "italian", "it" },
            { "russian", "ru" },
            { "albanian", "sq" },
            { "armenian", "hy" },
            { "basque", "eu" },
            { "bosnian", "bs" },
            { "breton", "br" },
            { "bulgarian", "bg" },
            { "burmese", "my" },
            { "chechen", "ce" },
            { "chinese", "zh" },
            { "croatian", "hr" },
            { "czech", "cs" },
            { "danish", "da" },
            { "dutch", "nl" },
            { "estonian", "et" },
            { "finnish", "fi" },
            { "georgian", "ka" },
            { "greek", "el" },
            { "hebrew", "he" },
            { "hungarian", "hu" },
            { "icelandic", "is" },
            { "latvian", "lv" },
            { "lithuanian", "lt" },
            { "macedonian", "mk" },
            { "norwegian", "no" },
            { "polish", "pl" },
            { "portuguese", "pt" },
            { "romanian", "ro" },
            { "serbian", "sr" },
            { "slovak", "sk" },
            { "slovenian", "sl" },
            { "swedish", "sv" },
            { "turkish", "tr" },
            { "turkmen", "tk" },
            { "ukrainian", "uk" },
            { "uzbek", "uz" },
            { "yiddish", "yi" }
        };

        /// <summary>
        /// For example, "German" matches the "german" row and returns "de", while a name not in the
        /// table returns "lang_ind" rather than failing. An empty string throws
        /// ArgumentNullException just as null does.
        /// </summary>
        public static string GetCodeFromLanguage(string language)
        {
            if (string.IsNullOrEmpty(language))
            {
                throw new ArgumentNullException("language");
            }

            for (int i = 0; i < mLangTagTable.GetLength(0); i++)
            {
                if (mLangTagTable[i, 0].Equals(language, StringComparison.InvariantCultureIgnoreCase))
                {
                    return mLangTagTable[i, 1];
                }
            }

            return "lang_ind";
        }

        /// <summary>
        /// The reverse lookup: "DE" returns "german", but an unknown code returns an empty string,
        /// not "lang_ind". Empty or null input throws ArgumentNullException.
        /// </summary>
        public static string GetLanguageFromCode(string language)
        {
            if (string.IsNullOrEmpty(language))
            {
                throw new ArgumentNullException("language");
            }

            for (int i = 0; i < mLangTagTable.GetLength(0); i++)
            {
                if (mLangTagTable[i, 1].Equals(language, StringComparison.InvariantCultureIgnoreCase))
                {
                    return mLangTagTable[i, 0];
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// The switch compares exactly, so only these eight lowercase codes get a localized name.
        /// Codes such as "DE" or "sv" fall through to the table and come back as the English name,
        /// "german" or "swedish". An unknown code gives an empty string, and null throws
        /// ArgumentNullException from the reverse lookup.
        /// </summary>
        public static string GetLanguageTranslationFromCode(string langCode)
        {
            switch (langCode)
            {
                case "en":
                    return Melrovex.Globalization.LanguageResources.GetString("English");
                case "de":
                    return Melrovex.Globalization.LanguageResources.GetString("German");
                case "fr":
                    return Melrovex.Globalization.LanguageResources.GetString("French");
                case "es":
                    return Melrovex.Globalization.LanguageResources.GetString("Spanish");
                case "it":
                    return Melrovex.Globalization.LanguageResources.GetString("Italian");
                case "ru":
                    return Melrovex.Globalization.LanguageResources.GetString("Russian");
                case "pl":
                    return Melrovex.Globalization.LanguageResources.GetString("Polish");
                case "zh":
                    return Melrovex.Globalization.LanguageResources.GetString("Chinese");
                default:
                    return GetLanguageFromCode(langCode); // no translation for other languages
            }
        }
    }
}
