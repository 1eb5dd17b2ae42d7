using System;
using System.Collections.Generic;
using System.IO;
using System.Resources;

namespace Melrovex.Globalization
{
    #region LanguageSet

    /// <summary>
    /// Jeu de langues représenté par un ResourceManager et un jeu de fichiers correspondant aux langues supportés.
    /// </summary>
    public class LanguageSet : IDisposable, ILanguageSetInfo
    {
        /// <summary>
        /// Objet contenu dans le jeu de ressources correspondant à la langue courante.
        /// </summary>
        private ResXResourceSet mCurrentResXSet;

        /// <summary>
        /// Objet contenu dans le jeu de ressources correspondant à la langue par défaut.
        /// </summary>
        private ResXResourceSet mDefaultResXSet;

        /// <summary>
        /// Priorité du jeu de langues par rapport aux autres jeux présents dans le gestionnaire.
        /// </summary>
        private int mSetOrder;

        /// <summary>
        /// Représentation sous forme de chaine de caractère de du jeu de langues.
        /// </summary>
        private string mSetId;

        /// <summary>
        /// Chemin du répertoire de base du jeu de langue.
        /// </summary>
        private string mSetPath;

        /// <summary>
        /// Nom des fichiers de langues contenus dans chaque sous-répertoire (ie: Language.ui).
        /// </summary>
        private string mLangFileName;

        /// <summary>
        /// Nom de la langue par défaut.
        /// </summary>
        private string mLangDefault;

        /// <summary>
        /// Nom de la langue courante.
        /// </summary>
        private string mCurrentLangCode;

        /// <summary>
        /// Clé du fichier de langues de chaque sous-répertoire correspondant au Label qui sera utilisé dans les listes de langues.
        /// </summary>
        private string mLangNameKey;

        /// <summary>
        /// Indique si l'objet est prêt à être utilisé ou non.
        /// </summary>
        private bool mIsSetReady;

        /// <summary>
        /// Indique l'état de l'objet.
        /// </summary>
        public bool IsInitialized { get { return mIsSetReady; } }


        /// <summary>
        /// Modifier ou retourner la langue courante.
        /// </summary>
        public string LangCurrent
        {
            get
            {
                // This can hold the default code instead of the requested one when no folder
                // matched the request.
                return mCurrentLangCode;
            }

            set
            {
                // Ignored on a set that failed to initialize. Otherwise the code is stored, then
                // replaced by the default code if no folder matches it.
                if (false == mIsSetReady)
                    return;

                mCurrentLangCode = value;
                SetCurrentLanguage();
            }
        }

        /// <summary>
        /// Retourne la représentation localisée d'une chaine à partir de la clé passée en paramètre.
        /// </summary>
        /// <param name="key">Clé contenue dans le ResourceManager.</param>
        /// <returns>Représentation localisée de la chaine.</returns>
        public string GetString(string key)
        {
            // The current-language file is tried first, then the default-language file. The result
            // is null when neither file has the key or neither loaded, and the manager then moves
            // on to the next set. A null key must not reach here; the manager filters out empty
            // keys first.
            string res = null;

            // Tente de récupérer la traduction dans le fichier de la langue courante
            if (null != mCurrentResXSet)
            {
                res = mCurrentResXSet.GetString(key);
            }

            // Sinon on tente de récupérer la traduction dans la langue par défaut
            if (null == res && null != mDefaultResXSet)
            {
                res = mDefaultResXSet.GetString(key);
            }
            
            return res;
        }

        /// <summary>
        /// Dictionnaire des langues disponibles dans le langueSet.
        /// </summary>
        /// <remarks>Chaque entrée du dictionnaire utilise le code de langue comme clé. Chaque valeur stockée en tant que 
        /// valeur désigne le code de langue dans la langue de l'utilisateur.</remarks>
        public Dictionary<string, string> AvailableLanguages
        {
            // Keys are folder names such as "en-GB". Values are the text under LangNameKey in that
            // folder's file, or the folder name when that text is empty.
            get { return mAvailableLanguages; }
        }

        /// <summary>
        /// Liste des langues disponibles dans le langueSet associé à leur nom dans la langue courante.
        /// </summary>
        private Dictionary<string, string> mAvailableLanguages = new Dictionary<string, string>();

        /// <summary>
        /// Retourne le nom du langage courant localisé dans la langue de l'utilisateur.
        /// </summary>
        /// <param name="langName">Code de la langue à prendre en compte.</param>
        /// <returns>Nom de la langue localisé.</returns>
        public string LangLocalizedName(string langName)
        {
            // An unknown code comes back unchanged.
            if (mAvailableLanguages.ContainsKey(langName))
                return mAvailableLanguages[langName];
            else
                return langName;
        }

        /// <summary>
        /// Indique qu'une langue est supportée dans le langueSet.
        /// </summary>
        /// <param name="languageCode">Code de langue à tester.</param>
        /// <returns>Vrai si la langue en entrée est supportée, Faux sinon.</returns>
        
        public bool IsLanguageSupported(string languageCode)
        {
            // The comparison is ordinal and case-sensitive, so "fr-fr" does not match "fr-FR".
            return mAvailableLanguages.ContainsKey(languageCode);
        }
 
        /// <summary>
        /// Constructeur des jeux de langues.
        /// </summary>
        /// <param name="setId">Identifiant du jeu de langue qui sera utilisé par le langueSet.</param>
        /// <param name="setPath">Chemin correspondant au répertoire de base du jeu de langues à utiliser.</param>
        public LanguageSet(string setId, string setPath) : this(setId, setPath, "Language.ui")
        {
        }

        /// <summary>
        /// Constructeur des jeux de langues.
        /// </summary>
        /// <param name="setId">Identifiant du jeu de langue qui sera utilisé par le langueSet.</param>
        /// <param name="setPath">Chemin correspondant au répertoire de base du jeu de langues à utiliser.</param>
        /// <param name="langFileName">Nom des fichiers de langues dans chaque répertoire.</param>
        public LanguageSet(string setId, string setPath, string langFileName) : this(setId, setPath, langFileName, "en-GB")
        {
        }

        /// <summary>
        /// Constructeur des jeux de langues.
        /// </summary>
        /// <param name="setId">Identifiant du jeu de langue qui sera utilisé par le langueSet.</param>
        /// <param name="setPath">Chemin correspondant au répertoire de base du jeu de langues à utiliser.</param>
        /// <param name="langFileName">Nom des fichiers de langues dans chaque répertoire.</param>
        /// <param name="langDefault">Nom de la langue à utiliser par défaut.</param>
        public LanguageSet(string setId, string setPath, string langFileName, string langDefault) : 
            this(setId, setPath, langFileName, langDefault, langDefault)
        {
        }

        /// <summary>
        /// Constructeur des jeux de langues.
        /// </summary>
        /// <param name="setId">Identifiant du jeu de langue qui sera utilisé par le langueSet.</param>
        /// <param name="setPath">Chemin correspondant au répertoire de base du jeu de langues à utiliser.</param>
        /// <param name="langFileName">Nom des fichiers de langues dans chaque répertoire.</param>
        /// <param name="langDefault">Nom de la langue à utiliser par défaut</param>
        /// <param name="langCurrent">Nom de la langue courante.</param>
        public LanguageSet(string setId, string setPath, string langFileName, string langDefault, string langCurrent) :
            this(setId, setPath, langFileName, langDefault, langCurrent, 0)
        {
        }

        /// <summary>
        /// Constructeur des jeux de langues.
        /// </summary>
        /// <param name="setId">Identifiant du jeu de langue qui sera utilisé par le langueSet.</param>
        /// <param name="setPath">Chemin correspondant au répertoire de base du jeu de langues à utiliser.</param>
        /// <param name="langFileName">Nom des fichiers de langues dans chaque répertoire.</param>
        /// <param name="langDefault">Nom de la langue à utiliser par défaut.</param>
        /// <param name="langCurrent">Nom de la langue courante.</param>
        /// <param name="setOrder">Ensemble des jeux de langues à utiliser à appliquer par ordre d'importance.</param>
        public LanguageSet(string setId, string setPath, string langFileName, string langDefault, string langCurrent, int setOrder) : 
            this(setId, setPath, langFileName, langDefault, langCurrent, setOrder, "LanguageNameNative")
        {
        }

        /// <summary>
        /// Constructeur des jeux de langues.
        /// </summary>
        /// <param name="setId">Identifiant du jeu de langue qui sera utilisé par le langueSet.</param>
        /// <param name="setPath">Chemin correspondant au répertoire de base du jeu de langues à utiliser.</param>
        /// <param name="langFileName">Nom des fichiers de langues dans chaque répertoire.</param>
        /// <param name="langDefault">Nom de la langue à utiliser par défaut.</param>
        /// <param name="langCurrent">Nom de la langue courante.</param>
        /// <param name="setOrder">Ensemble des jeux de langues à utiliser à appliquer par ordre d'importance.</param>
        /// <param name="langNameKey">Clé du fichier de langues de chaque soustype correspondant au label de la langue.</param>
        public LanguageSet(string setId, string setPath, string langFileName, string langDefault, string langCurrent, int setOrder, string langNameKey)
        {
            // A missing folder or file never shows up as an exception here; it shows as
            // IsInitialized being false, which callers must check. A ready set needs an existing
            // base folder with at least one language folder that holds the file. The ready flag
            // does not depend on the default or current file actually loading.
            mIsSetReady = false;
            
            // Paramètres d'initialisation
            mSetId = setId;
            mSetPath = setPath;
            mLangFileName = langFileName;
            mLangDefault = langDefault;
            mCurrentLangCode = langCurrent;
            mSetOrder = setOrder;
            mLangNameKey = langNameKey;
            // A null or empty key reverts to "LanguageNameNative".
            if (string.IsNullOrEmpty(mLangNameKey))
                mLangNameKey = "LanguageNameNative";

            // Liste des langues disponiblesles folders du multilangues
            if (false == ListAvailableLanguages() || mAvailableLanguages.Count == 0)
            {
                return;
            }

            // The default must be loaded first. SetCurrentLanguage falls back to mLangDefault,
            // which LoadDefaultLanguage may have replaced with an available code.
            LoadDefaultLanguage();
            SetCurrentLanguage();

            mIsSetReady = true;
        }

        /// <summary>
        /// Modification de la langue par défaut interne du gestionnaire.
        /// </summary>
        /// <returns>Renvoi vrai en cas de succès, faux sinon.</returns>
        private bool LoadDefaultLanguage()
        {
            if (mAvailableLanguages.Count == 0)
            {
                return false;
            }

            // Vérifie que la langue est supportée
            if (mDefaultResXSet != null) mDefaultResXSet.Close();

            // Fallback sur la première langue connue
            if (string.IsNullOrEmpty(mLangDefault) || false == mAvailableLanguages.ContainsKey(mLangDefault))
            {
                // If the default is empty or has no folder, the first entry the dictionary
                // enumerates becomes the default. The count check above guarantees MoveNext finds
                // one.
                Dictionary<string, string>.Enumerator enumerator = mAvailableLanguages.GetEnumerator();
                enumerator.MoveNext(); 
                mLangDefault = enumerator.Current.Key;
            }

            // Charge le bon fichier resx
            mDefaultResXSet = LoadLanguageFile(mLangDefault);

            // False when the file fails to load. GetString then has no fallback file.
            return mDefaultResXSet != null;
        }

        /// <summary>
        /// Modification de la langue courante.
        /// </summary>
        /// <returns>Renvoi vrai en cas de succès, faux sinon.</returns>
        private bool SetCurrentLanguage()
        {
            if (mAvailableLanguages.Count == 0)
            {
                return false;
            }

            // Vérifie que la langue est supportée
            if (mCurrentResXSet != null) mCurrentResXSet.Close();
            // The previous file is closed and cleared before any early return. After a failed
            // switch no current file remains, and lookups use the default file only.
            mCurrentResXSet = null;

            // An unsupported code is replaced by the default code, so LangCurrent reports what is
            // actually served.
            if (string.IsNullOrEmpty(mCurrentLangCode) || false == mAvailableLanguages.ContainsKey(mCurrentLangCode))
            {
                mCurrentLangCode = mLangDefault;
                return false;
            }

            // Charge le bon fichier resx
            mCurrentResXSet = LoadLanguageFile(mCurrentLangCode);

            return mCurrentResXSet != null;
        }

        /// <summary>
        /// Récupère la liste des dossiers de langues disponibles.
        /// </summary>
        /// <returns>Renvoi vrai en cas de succès, faux sinon.</returns>
        private bool ListAvailableLanguages()
        {
            // Cleared first so a rescan never keeps languages from an earlier scan.
            mAvailableLanguages.Clear();

            if (string.IsNullOrEmpty(mSetPath))
                return false;

            if (string.IsNullOrEmpty(mLangFileName))
                return false;

            // Ajoute toutes les langues disponibles à partir des répertoires
            try
            {
                if (!Directory.Exists(mSetPath))
                    return false;

                // Ajoute toutes les langues supportées en accord avec les répertoires
                string[] folders = Directory.GetDirectories(mSetPath, "*-*");
                // Only subfolders whose name contains a hyphen are scanned, such as "fr-FR". A
                // folder named "fr" is never listed.
                foreach (string folder in folders)
                {
                    try
                    {
                        DirectoryInfo directory = new DirectoryInfo(folder);
                        string lang = directory.Name;

                        // Verifie la présence du fichier dans le répertoire (echec silencieux si le fichier n'existe pas)
                        string langFile = Path.Combine(folder, mLangFileName);
                        // Folders without the file are skipped silently.
                        if (File.Exists(langFile))
                        {
                            // The file is opened only to read its display name, then closed. The
                            // real loads happen in LoadLanguageFile. A bad file is caught below,
                            // and only that folder is skipped.
                            ResXResourceSet tempSet = new ResXResourceSet(langFile);
                            string languageName = tempSet.GetString(mLangNameKey);
                            if (string.IsNullOrEmpty(languageName)) languageName = lang;
                            tempSet.Close();

                            // Ajout à la liste des langues supportées
                            mAvailableLanguages.Add(lang, languageName);
                        }
                    }
                    // Remarque : Certains répertoires peuvent ne pas avoir de langue correspondante pour le moment
                    // on capture les erreurs ici, et on passe sur le prochain répertoire 
                    catch { }
                }
            }
            catch
            {
                // If the base folder cannot be enumerated, the whole set is reported as unusable.
                return false;
            }

            // Returns true even when no language was found; the constructor checks the count
            // separately.
            return true;
        }

        /// <summary>
        /// Charge le fichier de langue resx d'une langue déterminée.
        /// </summary>
        /// <param name="languageCode">Code de langue à utiliser.</param>
        /// <returns>Retourne le jeu de ressources chargé à partir d'un fichier resx (Null en cas d'erreur).</returns>
        private ResXResourceSet LoadLanguageFile(string languageCode)
        {
            // Only codes found by the scan are loaded, so the path always points into a scanned
            // folder.
            if (false == mAvailableLanguages.ContainsKey(languageCode))
            {
                return null;
            }

            ResXResourceSet set = null;
            try
            {
                // Any load error gives null rather than an exception.
                set = new ResXResourceSet(Path.Combine(Path.Combine(mSetPath, languageCode), mLangFileName));
            }
            catch
            {
            }
            return set;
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
            if (dispose)
            {
                // Both fields are nulled after disposal, so a repeated Dispose does nothing. The
                // language list and the ready flag are left unchanged.
                if (null != mCurrentResXSet)
                {
                    mCurrentResXSet.Dispose();
                    mCurrentResXSet = null;
                }
                if (null != mDefaultResXSet)
                {
                    mDefaultResXSet.Dispose();
                    mDefaultResXSet = null;
                }
            }
        }

        #endregion

        /// <summary>
        /// Priorité du jeu de langues par rapport aux autres jeux présents dans le gestionnaire.
        /// </summary>
        public int SetOrder
        {
            // The manager searches lower values first.
            get { return mSetOrder; }
        }

        /// <summary>
        /// Identifiant du jeu de langues.
        /// </summary>
        public string SetId
        {
            get { return mSetId; }
        }

        /// <summary>
        /// Chemin de base du jeu de langues à utliser.
        /// </summary>
        public string SetPath
        {
            get { return mSetPath; }
        }

        /// <summary>
        /// Nom des fichiers de langues à utliser.
        /// </summary>
        public string LangFileName
        {
            get { return mLangFileName; }
        }

        /// <summary>
        /// Nom de la langue par défaut du jeu de langues.
        /// </summary>
        public string LangDefault
        {
            get { return mLangDefault; }
        }

        /// <summary>
        /// Clé du fichier de langues utliser pour les noms de langues
        /// </summary>
        public string LangNameKey
        {
            get { return mLangNameKey; }
        }
    }
    #endregion
}
