using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Threading;
using System.Diagnostics;

namespace Melrovex.Globalization
{
    #region ILanguageSetInfo

    /// <summary>
    /// Interface définissant les informations de base sur un jeu de langues.
    /// </summary>
    public interface ILanguageSetInfo
    {
        /// <summary>
        /// Priorité du jeu de langues.
        /// </summary>
        int SetOrder { get; }

        /// <summary>
        /// Identifiant du jeu de langues.
        /// </summary>
        string SetId { get; }

        /// <summary>
        /// Chemin de base du jeu de langues à utliser.
        /// </summary>
        string SetPath { get; }

        /// <summary>
        /// Nom des fichiers de resources à utliser.
        /// </summary>
        string LangFileName { get; }

        /// <summary>
        /// Nom de la langue par défaut du jeu de langues.
        /// </summary>
        string LangDefault { get; }

        /// <summary>
        /// Nom de la clé correspondant à la désignation de la langue.
        /// </summary>
        string LangNameKey { get; }
    }

    #endregion

    #region LanguageResources

    /// <summary>
    /// Gestionnaire de ressources pour la gestion de la globalisation de l'application.
    /// </summary>
    public sealed class LanguageResources
    {
        /// <summary>
        /// Priorités nommées (SetOrder) d'un jeu de langues : IGNORE garde la priorité par défaut (0).
        /// </summary>
        public static class entrySelectionPolicies
        {
            public const int IGNORE = 0;
        }

        /// <summary>
        /// Objet générique pour la définition des locks dans la classe.
        /// </summary>
        private static readonly object LockObject = typeof(LanguageResources);

        /// <summary>
        /// Code de langue courant.
        /// </summary>
        private static string mLanguage = string.Empty;

        /// <summary>
        /// Code de langue par défaut.
        /// </summary>
        private static string mDefaultLanguage = "en-GB";

        /// <summary>
        /// Figuration d'une erreur fatale dans la classe.
        /// </summary>
        private static bool mFatalError = false;

        /// <summary>
        /// Informations portant sur le jeu de langues principal.
        /// </summary>
        private static ILanguageSetInfo mMainLangSetInfo;

        /// <summary>
        /// Collection des informations des jeux de langues.
        /// </summary>
        private static readonly LanguageSetInfosCollection mLanguageSetInfos = new LanguageSetInfosCollection();

        /// <summary>
        /// Informations sur la culture courante.
        /// </summary>
        private static CultureInfo mCultureInfo;

        /// <summary>
        /// Gestionnaire de jeux de langues.
        /// </summary>
        private static GlobalResourcesManager mResourceManager = null;

        /// <summary>
        /// Obtenir si une erreur fatale s'est produite dans la classe.
        /// </summary>
        public static bool FatalError
        {
            // Set only when falling back to the default language also fails. From then on Manager
            // returns null and GetString returns "TransError: " followed by the key.
            get { return mFatalError; }
        }

        /// <summary>
        /// Obtenir ou modifier la langue par défaut du système.
        /// </summary>
        public static string DefaultLanguage
        {
            get { return mDefaultLanguage; }
            // Affects only later fallbacks, and the first lazy load when no language was set. A
            // running manager is not reloaded.
            set { mDefaultLanguage = value; }
        }

        /// <summary>
        /// Constructeur privé de la classe.
        /// </summary>
        private LanguageResources()
        {
        }

        /// <summary>
        /// Modifier ou retourner la langue courante utilisée par le gestionnaire de ressources.
        /// </summary>
        public static string Language
        {
            // Before the manager exists this is the requested code. Afterwards it is the code the
            // highest-priority set actually uses.
            get { return mResourceManager == null ? mLanguage : mResourceManager.Language; }
            // A code equal to the current one is ignored.
            set { SetLanguage(value, false); }
        }

        /// <summary>
        /// Ajout d'informations sur un jeu de langues.
        /// </summary>
        /// <param name="setInfo">Jeu de langues à ajouter.</param>
        public static void AddLanguageSetInfo(ILanguageSetInfo setInfo)
        {
            // Infos are recorded even before the manager exists, so the first lazy load registers
            // them all. A duplicate SetId throws inside the collection and is swallowed, leaving
            // the earlier info in place.
            try
            {
                if (null == setInfo)
                    return;

                // Ajout du nuovel ensemble à la collection de base
                mLanguageSetInfos.Add(setInfo);

                // The first info added becomes the main set. It is cleared again if registering it
                // with a live manager fails.
                if (null == mMainLangSetInfo)
                    mMainLangSetInfo = setInfo;

                // Si le manager a déjà été créé, enregistrement du jeu
                if (null != mResourceManager)
                {
                    if (false == mResourceManager.RegisterSet(
                            setInfo.SetId,
                            setInfo.SetPath,
                            setInfo.LangFileName,
                            setInfo.LangDefault,
                            setInfo.SetOrder,
                            setInfo.LangNameKey))
                    {
                        if (null != mMainLangSetInfo && mMainLangSetInfo == setInfo)
                            mMainLangSetInfo = null;
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Obtenir les informations sur la culture courante.
        /// </summary>
        public static CultureInfo CultureInformation
        {
            get
            {
                return mCultureInfo;
            }
        }

        /// <summary>
        /// Obtenir le gestionnaire de ressources utilisé.
        /// </summary>
        public static ILanguageSetsManager Manager
        {
            get
            {
                // The lock serializes lazy creation, so concurrent first calls build a single
                // manager. An empty language at this point means DefaultLanguage is used.
                lock (LockObject)
                {
                    if (FatalError)
                    {
                        return null;
                    }

                    // Initialisation du manager
                    if (mResourceManager == null)
                    {
                        if (string.IsNullOrEmpty(mLanguage))
                        {
                            mLanguage = DefaultLanguage;
                        }

                        // On failure this reenters SetLanguage under the same lock to retry with
                        // DefaultLanguage. Monitor allows that on the same thread.
                        LoadResourcesManager(false);
                    }
                }
                return mResourceManager;
            }
        }


        /// <summary>
        /// Récupérer la chaine de caractère localisée correspondante à la clé en paramètre.
        /// </summary>
        /// <param name="key">Clé contenue dans le fichier de ressources.</param>
        /// <returns>La chaine de caractère localisée.</returns>
        public static string GetString(string key)
        {
            // Manager is null only after a fatal error. Each call to Manager may also trigger the
            // first lazy load.
            if (Manager == null)
            {
                return string.Format(CultureInfo.InvariantCulture, "TransError: {0}", key);
            }
            else
            {
                return Manager.GetString(key);
            }
        }

        /// <summary>
        /// Récupérer la chaine de caractère localisée correspondante à la clé en paramètre pour un jeu de langues donné.
        /// </summary>
        /// <param name="setId">Identifiant du jeu de langues.</param>
        /// <param name="key">Clé contenue dans le fichier de ressources.</param>
        /// <returns>La chaine de caractère localisée.</returns>
        public static string GetString(string setId, string key)
        {
            if (Manager == null)
            {
                return string.Format(CultureInfo.InvariantCulture, "TransError: {0}", key);
            }
            else
            {
                return Manager.GetString(setId, key);
            }
        }

        /// <summary>
        /// Chargement du gestionnaire de ressources avec une gestion d'erreurs.
        /// </summary>
        /// <param name="recovery">Utilisé pour afficher les fenêtres de dialogue lorsqu'il s'agit d'effectuer une correction.</param>
        private static void LoadResourcesManager(bool recovery)
        {
            string errorMessage = string.Empty;

            try
            {
                // An unknown code throws CultureNotFoundException here, before the manager is
                // created or changed, and control goes to the catch block. Only the calling
                // thread's CurrentCulture is changed.
                mCultureInfo = new CultureInfo(mLanguage);
                if (null != mCultureInfo)
                {
                    Thread.CurrentThread.CurrentCulture = mCultureInfo;
                }

                // Création du gestionnaire de jeux de langues
                if (null == mResourceManager)
                {
                    // Sets are registered in collection order, but lookup order comes from
                    // SetOrder, not from this loop. Registration failures are ignored.
                    mResourceManager = new GlobalResourcesManager(mLanguage);

                    // Ajoute tous les jeux de ressources
                    foreach (ILanguageSetInfo setInfo in mLanguageSetInfos)
                    {
                        mResourceManager.RegisterSet(
                            setInfo.SetId, 
                            setInfo.SetPath, 
                            setInfo.LangFileName, 
                            setInfo.LangDefault, 
                            setInfo.SetOrder, 
                            setInfo.LangNameKey);
                    }
                }
                else
                {
                    // An existing manager keeps its sets and only switches language.
                    mResourceManager.Language = mLanguage;
                }
            }
            catch (Exception ex)
            {
                // Any failure discards the whole manager, so the finally block sees null and takes
                // the fallback path.
                if (mResourceManager != null)
                {
                    mResourceManager.Dispose();
                    mResourceManager = null;
                }

                errorMessage = ex.Message;
            }
            finally
            {
                // Si aucun manager n'a été créé, on refuse le passage en paramètre et on reconstitue sur la langue par défaut
                if (mResourceManager == null)
                {
                    // recovery is true only on the retry with DefaultLanguage. If that also fails,
                    // the error is shown and the process is killed.
                    if (recovery)
                    {
                        TopMostMessageBox.Show(
                            string.Format(CultureInfo.InvariantCulture, "Cannot setup default language ({0})!{1}Application will be terminated now.{1}{2}", mLanguage, Environment.NewLine, errorMessage),
                            string.Format("{0} : Fatal Error", "Tortenor Studio Globalization"), 
                            MessageBoxButtons.OK, 
                            MessageBoxIcon.Error);

                        // Set before the process is killed. Manager returns null from then on.
                        mFatalError = true;

                        Process.GetCurrentProcess().Kill();
                    }
                    else
                    {
                        TopMostMessageBox.Show(
                            string.Format(CultureInfo.InvariantCulture, "Cannot setup {0} language!{2}A default language ({1}) will be used.{2}{3}", mLanguage, DefaultLanguage, Environment.NewLine, errorMessage),
                            string.Format("{0} : Error", "Tortenor Studio Globalization"),
                            MessageBoxButtons.OK, 
                            MessageBoxIcon.Error);

                        // recovery set to true forces a reload even when the default equals the
                        // code that just failed.
                        SetLanguage(DefaultLanguage, true);
                    }
                }
            }
        }

        /// <summary>
        /// Modification du langue courante
        /// </summary>
        /// <param name="lang">Nouvelle langue à utilier</param>
        /// <param name="recovery">Permet de modifier le comportement en cas d'erreur</param>
        private static void SetLanguage(string lang, bool recovery)
        {
            // Null or empty codes are ignored.
            if (string.IsNullOrEmpty(lang))
            {
                return;
            }

            // The same code is a no-op, except on the recovery path, which must reload.
            if (mLanguage.Equals(lang))
            {
                if (!recovery)
                {
                    return;
                }
            }

            lock (LockObject) // Vu que dans la méthode privée LoadResourcesManger; on a l'assignation de la variable Language, ceci permet de garder cohérence au niveau de la langue à charger
            {
                // mLanguage is assigned under the lock because LoadResourcesManager reads it to
                // build both the culture and the manager.
                mLanguage = lang;

                // Recharge le manager
                if (false == FatalError)
                {
                    // After a fatal error the code is stored, but nothing reloads.
                    LoadResourcesManager(recovery);
                }
            }
        }

        /// <summary>
        /// Informations sur les langues supportées.
        /// </summary>
        public static Dictionary<string, string> AvailableLanguages
        {
            // Before the manager exists, a new empty dictionary is returned on each call.
            // Afterwards this is the manager's own live dictionary.
            get { return mResourceManager == null ? new Dictionary<string, string>() : mResourceManager.AvailableLanguages; }
        }
    }

    #endregion
}
