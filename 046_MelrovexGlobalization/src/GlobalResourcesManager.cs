using System;
using System.Collections.Generic;
using System.Text;
using System.Resources;
using System.Collections.ObjectModel;

namespace Melrovex.Globalization
{
    // Built from IResourceManager.cs and ILanguageSetsManager.cs, the copies ResXResourceManager and the callers need.
#if false
    #region IResourceManager

    /// <summary>
    /// Interface de gestion des resources.
    /// </summary>
    public interface IResourceManager
    {
        /// <summary>
        /// Retourne la représentation localisée d'une chaine à partir de la clé passée en paramètre.
        /// </summary>
        /// <param name="key">Clé contenu dans le fichier de ressources qui est utilisé.</param>
        /// <returns>Représentation localisée de la chaine.</returns>
        string GetString(string key);

        /// <summary>
        /// Retourne la représentation localisée d'une chaine à partir de la clé passée en paramètre
        /// contenue dans un ensemble de langue précisé en paramètre.
        /// </summary>
        /// <param name="setId">Identifiant de l'ensemble de langues.</param>
        /// <param name="key">Clé contenue dans le ResourceManager.</param>
        /// <returns>Représentation localisée de la chaine.</returns>
        string GetString(string setId, string key);

        /// <summary>
        /// Evènement levé lorsque la langue est modifiée.
        /// </summary>
        event EventHandler LanguageChanged;

        /// <summary>
        /// Dictionnaire de langues disponibles dans chaque jeu de langues.
        /// </summary>
        /// <remarks>Chaque entrée du dictionnaire utilise le code de langue comme clé. Chaque valeur stockée en tant que 
        /// valeur désigne le code de langue dans la langue de l'utilisateur.</remarks>
        Dictionary<string, string> AvailableLanguages { get; }
    }

    #endregion
#endif


    #region ILanguageSetsManager

#if false
    /// <summary>
    /// Gestionnaire de jeux de langue (plusieurs jeux de fichiers de langue contenus dans des répertoires différents).
    /// Permet de fusionner plusieurs jeux de fichiers de langues.
    /// </summary>
    public interface ILanguageSetsManager : IResourceManager, IDisposable
    {
        #region Evénements

        /// <summary>
        /// Evénement déclenché lorsque la liste des jeux de langues est modifiée.
        /// </summary>
        event EventHandler LanguageSetsCollectionChanged;

        #endregion

        #region Propriétés

        /// <summary>
        /// Liste des jeux de langues.
        /// </summary>
        ReadOnlyCollection<LanguageSet> LanguageSets { get; }

        #endregion
    }
#endif

    /// <summary>
    /// Gestion des jeux de langues.
    /// Permet de spécifier une liste de jeu de langue ayant chacun un niveau de priorité (SetOrder).
    /// </summary>
    public class GlobalResourcesManager : ILanguageSetsManager
    {
        /// <summary>
        /// Collection des différents jeux de langues.
        /// </summary>
        LanguageSetsCollection mLanguageSets = new LanguageSetsCollection();

        /// <summary>
        /// Liste des jeux de langues triés par rapport à l'ordre de priorité prédéfinie.
        /// </summary>
        List<LanguageSet> mOrderedLanguageSets = new List<LanguageSet>();

        /// <summary>
        /// Dictionnaire des langues disponibles.
        /// </summary>
        /// <remarks>Chaque entrée du dictionnaire utilise le code de langue comme clé. Chaque valeur stockée en tant que 
        /// valeur désigne le code de langue dans la langue de l'utilisateur.</remarks>
        private Dictionary<string, string> mAvailableLanguages = new Dictionary<string, string>();

        /// <summary>
        /// Code de langue courant du gestionnaire
        /// </summary>
        string mLanguage;

        /// <summary>
        /// Evènement levé lorsque la langue est modifiée.
        /// </summary>
        public event EventHandler LanguageChanged;

        /// <summary>
        /// Evénement déclenché lorsque la liste des jeux de langues est modifiée.
        /// </summary>
        public event EventHandler LanguageSetsCollectionChanged;

        /// <summary>
        /// Dictionnaire de langues disponibles dans chaque jeu de langues.
        /// </summary>
        /// <remarks>Chaque entrée du dictionnaire utilise le code de langue comme clé. Chaque valeur stockée en tant que 
        /// valeur désigne le code de langue dans la langue de l'utilisateur.</remarks>
        public Dictionary<string, string> AvailableLanguages
        {
            // This is the manager's own dictionary, and PrepareAvailableLanguagesList rebuilds it
            // in place, so holders of the reference see later changes.
            get { return mAvailableLanguages; }
        }

        /// <summary>
        /// Langue courante du gestionnaire.
        /// </summary>
        public string Language
        {
            get
            {
                // Once sets are loaded, this reports the current code of the highest-priority set.
                // That can differ from the requested code, because a set without that language
                // folder falls back to its default.
                if (mOrderedLanguageSets.Count > 0)
                {
                    return mOrderedLanguageSets[0].LangCurrent;
                }
                return mLanguage;
            }
            set
            {
                // Null is ignored. An empty string is stored, but ChangeLanguage then does
                // nothing.
                if (null != value)
                {
                    mLanguage = value;
                    ChangeLanguage(value);
                }
            }
        }

        /// <summary>
        /// Liste pré-ordonnée des jeux de langues.
        /// </summary>
        public ReadOnlyCollection<LanguageSet> LanguageSets
        {
            get { return mOrderedLanguageSets.AsReadOnly(); }
        }

        /// <summary>
        /// Constructeur par défaut du gestionnaire de jeux de langues.
        /// </summary>
        /// <remarks>Base sur la langue anglaise par défaut.</remarks>
        public GlobalResourcesManager() : this("en-GB")
        {
        }

        /// <summary>
        /// Constructeur du gestionnaire de jeux de langues.
        /// </summary>
        /// <param name="languageCode">Langue par défaut du gestionnaire.</param>
        public GlobalResourcesManager(string languageCode)
        {
            // Used as the starting language for sets registered later, and as Language while no
            // set is loaded.
            mLanguage = languageCode;
        }

        /// <summary>
        /// Retourne la représentation localisée d'une chaine à partir de la clé passée en paramètre.
        /// </summary>
        /// <param name="key">Clé contenue dans le ResourceManager.</param>
        /// <returns>Représentation localisée de la chaine.</returns>
        public string GetString(string key)
        {
            // A null or empty key gives an empty string, never the key.
            if (string.IsNullOrEmpty(key))
                return string.Empty;

            string localizedString = null;
            // With no sets loaded the raw key is returned, the same result as a key that is
            // missing everywhere.
            if (mOrderedLanguageSets.Count == 0)
                return key;

            // Sets are searched by priority, lowest SetOrder first. An empty translation counts as
            // missing, so a lower-priority set can still supply the text. If nothing matches, the
            // key itself is returned.
            foreach (LanguageSet langSet in mOrderedLanguageSets)
            {
                localizedString = langSet.GetString(key);
                if (!string.IsNullOrEmpty(localizedString))
                    return localizedString;
            }

            return key;
        }

        /// <summary>
        /// Retourne la représentation localisée d'une chaine à partir de la clé passée en paramètre
        /// contenue dans un ensemble de langue précisé en paramètre.
        /// </summary>
        /// <param name="setId">Identifiant de l'ensemble de langues.</param>
        /// <param name="key">Clé contenue dans le ResourceManager.</param>
        /// <returns>Représentation localisée de la chaine.</returns>
        public string GetString(string setId, string key)
        {
            if (string.IsNullOrEmpty(key))
                return string.Empty;
            // An empty or unknown setId falls back to the priority search across all sets.
            if (string.IsNullOrEmpty(setId) || !mLanguageSets.Contains(setId))
                return GetString(key);

            string localizedString = mLanguageSets[setId].GetString(key);
            // A missing or empty translation in the named set also falls back to the full search.
            // The named set is preferred, not exclusive.
            if (string.IsNullOrEmpty(localizedString))
                return GetString(key);

            return localizedString;
        }

        /// <summary>
        /// Changement de la langue courante du gestionnaire de jeux de langues.
        /// </summary>
        /// <param name="languageCode">Nouvelle langue à utiliser.</param>
        public void ChangeLanguage(string languageCode)
        {
            // A null or empty code leaves every set unchanged and raises no event.
            if (string.IsNullOrEmpty(languageCode))
                return;

            // Each set applies the code on its own. A set without that language folder keeps
            // serving its default language, so sets can end up in different languages.
            foreach (LanguageSet langSet in mLanguageSets)
            {
                langSet.LangCurrent = languageCode;
            }

            // Raised even when no set had a folder for the requested code.
            if (null != LanguageChanged)
                LanguageChanged(this, EventArgs.Empty);
        }

        /// <summary>
        /// Enregistre un nouveau jeu de langues
        /// </summary>
        /// <param name="setId">Identifiant du jeu de langues.</param>
        /// <param name="setPath">Chemin du répertoire de base du jeu de langues.</param>
        /// <param name="langFileName">Nom du fichier de langue (optionnel, ie. : Language.ui).</param>
        /// <param name="langDefault">Langue par défaut à utiliser (optionnel).</param>
        /// <param name="setOrder">Entier correspondant à l'ordre de priorité du jeu de langue par rapport aux autres.</param>
        /// <param name="langNameKey">Nom de la clé correspondant au nom du jeu de langue dans chaque fichier (optionnel : @Language).</param>
        /// <returns>Renvoi vrai si l'ajout à été correctement effectué, Faux sinon.</returns>
        public bool RegisterSet(string setId, string setPath, string langFileName, string langDefault, int setOrder, string langNameKey)
        {
            LanguageSet langSet = null;
            // An empty id or path is rejected before anything is loaded. Re-registering an
            // existing id loads nothing. It returns true only when the path matches, ignoring
            // case, so an identical repeated call reports success.
            if (string.IsNullOrEmpty(setId) || string.IsNullOrEmpty(setPath))
                return false;
            
            // Vérifie que le jeu n'a pas déjà été créé
            if (mLanguageSets.Contains(setId))
                return mLanguageSets[setId].SetPath.Equals(setPath, StringComparison.OrdinalIgnoreCase);

            // Chargement du fichier de langue
            string setLang = mLanguage;
            // The manager's language wins. langDefault becomes the starting language only when the
            // manager was built with no language.
            if (string.IsNullOrEmpty(setLang))
                setLang = langDefault;

            // Création du jeu de langues
            langSet = new LanguageSet(setId, setPath, langFileName, langDefault, setLang, setOrder, langNameKey);
            // A set whose folder is missing or holds no language file is disposed and never added.
            if (false == langSet.IsInitialized)
            {
                langSet.Dispose();
                return false;
            }
            // Ajoute éventuellement un autre jeu de langues en prenant en compte la priorité
            return AddLanguageSet(langSet);
        }

        /// <summary>
        /// Désenregistrement d'un jeu de langues.
        /// </summary>
        /// <param name="setId">Identifiant du jeu de langues à retirer.</param>
        public void UnregisterSet(string setId)
        {
            // Vérification de l'existence"
            if (false == mLanguageSets.Contains(setId))
                return;

            // Suppression et retrait de la mémoire
            LanguageSet set = mLanguageSets[setId];
            // The set is removed from both the keyed and the ordered collection, so neither
            // lookups nor Language see it. Disposing it closes its resource files.
            mLanguageSets.Remove(set);
            mOrderedLanguageSets.Remove(set);
            set.Dispose();

            // The list is rebuilt because removing a set can widen the intersection of languages.
            PrepareAvailableLanguagesList();

            // Raffraichissement applicatif
            if (null != LanguageSetsCollectionChanged) LanguageSetsCollectionChanged(this, EventArgs.Empty);
        }

        /// <summary>
        /// Ajoute un nouveau jeu de langues au gestionnaire.
        /// </summary>
        /// <param name="set">Jeu de langues à ajouter.</param>
        /// <returns>Renvoi vrai en cas de succès, faux sinon.</returns>
        private bool AddLanguageSet(LanguageSet set)
        {
            if (null == set)
                return false;

            if (false == set.IsInitialized)
                return false;

            // Any exception in these steps is caught and reported as false. That includes a
            // duplicate SetId in the keyed collection and an exception thrown by an event handler.
            try
            {
                // Ajoute le jeu de langues
                mLanguageSets.Add(set);

                // Prend en compte le jeu de langues dans la liste des jeu de langues ordonnée
                AddLanguageSetToOrderedList(set);

                // Met à jour la liste des langues disponibles
                PrepareAvailableLanguagesList();

                // Raffraichissement applicatif
                if (null != LanguageSetsCollectionChanged) LanguageSetsCollectionChanged(this, EventArgs.Empty);

                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Ajoute un jeu de langues à la liste ordonnée des jeux de langues.
        /// </summary>
        /// <param name="set">Jeu de langues à ajouter.</param>
        private void AddLanguageSetToOrderedList(LanguageSet set)
        {
            // Keeps mOrderedLanguageSets sorted by ascending SetOrder. A new set goes after every
            // set with an equal or lower SetOrder, so among equal orders the earlier registration
            // is searched first. Example: with orders 0, 5, 5, 10, a new 5 gets index 3, just
            // before the 10.
            if (null == set)
                return;
            // A set already in the list is not inserted twice.
            if (mOrderedLanguageSets.Contains(set))
                return;

            if (0 == mOrderedLanguageSets.Count)
            {
                mOrderedLanguageSets.Add(set);
                return;
            }
            else
            {
                int idx = 0;
                foreach (LanguageSet ls in mOrderedLanguageSets)
                {
                    if (ls.SetOrder > set.SetOrder)
                        break;
                    ++idx;
                }

                // idx equals Count when no existing set has a higher SetOrder, so the set is
                // appended.
                if (idx >= mOrderedLanguageSets.Count)
                    mOrderedLanguageSets.Add(set);
                else
                    mOrderedLanguageSets.Insert(idx, set);
            }
        }

        /// <summary>
        /// Prépare la liste des langues disponibles à partir de l'ensemble des jeux de langues contenus dans le gestionnaire.
        /// </summary>
        /// <remarks>Cette méthode peut être utilisée pour rafraichir la liste des langues disponibles si un jeu de langue a été
        /// ajouté puis désinstallé.</remarks>
        private void PrepareAvailableLanguagesList()
        {
            // The result is the intersection of the languages of all sets: a language is offered
            // only if every set has a folder for it. Display names come from the highest-priority
            // set. Example: {en-GB, fr-FR} and {en-GB, de-DE} give {en-GB}. With no sets the
            // dictionary stays empty.
            mAvailableLanguages.Clear();
            bool firstPass = true;

            foreach (LanguageSet langSet in mOrderedLanguageSets)
            {
                // Première passe : Ajout de toutes les langues
                if (firstPass)
                {
                    firstPass = false;
                    foreach (KeyValuePair<string, string> entry in langSet.AvailableLanguages)
                    {
                        mAvailableLanguages.Add(entry.Key, entry.Value);
                    }
                }
                // Deuxième passe -> Intersection avec les langues déjà définis
                // Si on retrouve une langue qui n'est pas encore dans la liste, on la supprime
                else
                {
                    // Removals are collected first because a Dictionary cannot be changed while it
                    // is being enumerated.
                    List<string> languagesToBeDeleted = new List<string>();
                    foreach (KeyValuePair<string, string> entry in mAvailableLanguages)
                    {
                        if (!langSet.AvailableLanguages.ContainsKey(entry.Key))
                        {
                            languagesToBeDeleted.Add(entry.Key);
                        }
                    }

                    foreach (string entry in languagesToBeDeleted)
                    {
                        mAvailableLanguages.Remove(entry);
                    }
                }
            }
        }
        #region IDisposable Members

        /// <summary>
        /// Méthode de destruction de l'objet ResourceManager.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Récupération de la mémoire consommée par l'objet GlobalizedObject.
        /// </summary>
        /// <param name="dispose">Si à false : record automatique de la mémoire (garbage collector).</param>
        private void Dispose(bool dispose)
        {
            // Only the true branch does any work, since the class has no finalizer.
            if (dispose)
            {
                // Each owned set is disposed before the collections are cleared. A second Dispose
                // call then finds nothing left to dispose.
                foreach (LanguageSet set in mLanguageSets)
                {
                    set.Dispose();
                }

                // Destruction de la collection des sets de langues
                mLanguageSets.Clear();
                mOrderedLanguageSets.Clear();
                mAvailableLanguages.Clear();
            }
        }

        #endregion
    }
    #endregion
}
