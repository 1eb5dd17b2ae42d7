using System;
using System.Collections.Generic;

namespace Melrovex.Globalization
{
    /// <summary>
    /// Manages several registered language sets and switches all of them to one language together.
    /// </summary>
    public interface ILanguageSetsManager : IResourceManager
    {
        #region Events

        /// <summary>
        /// Raised after the current language changes so open views can reload their texts.
        /// </summary>
        event EventHandler LanguageChanged;

        /// <summary>
        /// Raised when sets are registered or unregistered.
        /// </summary>
        event EventHandler LanguageSetsCollectionChanged;

        #endregion

        /// <summary>
        /// La liste des langues
        /// </summary>
        Dictionary<string, string> AvailableLanguages { get; }

        /// <summary>
        /// The code is expected to be a language folder name, as in "fr" or "en".
        /// </summary>
        void ChangeLanguage(string languageCode);

        /// <summary>
        /// registers a set
        /// </summary>
        /// <param name="setId">The Identification of the set to register</param>
        /// <param name="setPath">The path of the set to register</param>
        /// <param name="langFileName">The path of the language file in the language sub-directory</param>
        /// <returns>Whether the registration was successful or not</returns>
        bool RegisterSet(string setId, string setPath, string langFileName, string langDefault, int setOrder, string langNameKey);

        /// <summary>
        /// Unregisters a set
        /// </summary>
        void UnregisterSet(string setId);

        /// <summary>
        /// Looks up a key in the set registered under the given identifier, instead of across all
        /// sets.
        /// </summary>
        string GetString(string setId, string key);
    }
}
