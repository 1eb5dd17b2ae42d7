using System;
using System.Collections.ObjectModel;

namespace Melrovex.Globalization
{
    /// <summary>
    /// Sets are keyed by SetId. Adding a second set with an existing SetId throws
    /// ArgumentException.
    /// </summary>
    public class LanguageSetsCollection : KeyedCollection<String, LanguageSet>
    {
        /// <summary>
        /// Clé identifiée de l'élément
        /// </summary>
        /// <param name="item">Elément concerné</param>
        /// <returns>Identifiant de l'élément</returns>
        protected override string GetKeyForItem(LanguageSet item)
        {
            return item.SetId;
        }
    }
}
