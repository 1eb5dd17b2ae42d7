using System.Collections.ObjectModel;

namespace Melrovex.Globalization
{
    #region LanguageSetInfo

    /// <summary>
    /// Informations de base sur un jeu de langues.
    /// </summary>
    public class LanguageSetInfo : ILanguageSetInfo
    {
        /// <summary>
        /// Priorité du jeu de langues.
        /// </summary>
        int mSetOrder;

        /// <summary>
        /// Identifiant du jeu de langues.
        /// </summary>
        string mSetId;

        /// <summary>
        /// Chemin de base du jeu de langues à utliser.
        /// </summary>
        string mSetPath;

        /// <summary>
        /// Nom des fichiers de resources à utliser.
        /// </summary>
        string mLangFileName;

        /// <summary>
        /// Nom de la langue par défaut du jeu de langues.
        /// </summary>
        string mLangDefault;

        /// <summary>
        /// Nom de la clé correspondant à la désignation de la langue.
        /// </summary>
        string mLangNameKey;

        /// <summary>
        /// Constructeur des informations de base du jeu de langues.
        /// </summary>
        /// <param name="setId">Identifiant du jeu de langues.</param>
        /// <param name="setPath">Chemin de base du jeu de langues à utliser.</param>
        /// <param name="langFileName">Nom des fichiers de resources à utliser.</param>
        /// <param name="langDefault">Nom de la langue par défaut du jeu de langues.</param>
        /// <param name="setOrder">Priorité du jeu de langues.</param>
        /// <param name="langNameKey">Nom de la clé correspondant à la désignation de la langue.</param>
        public LanguageSetInfo(string setId, string setPath, string langFileName, string langDefault, int setOrder, string langNameKey)
        {
            // Values are stored without checks. An empty id or path is rejected only later, when
            // RegisterSet receives them. A null langNameKey gets the "LanguageNameNative" default
            // only inside LanguageSet.
            mSetId = setId;
            mSetPath = setPath;
            mLangFileName = langFileName;
            mLangDefault = langDefault;
            mSetOrder = setOrder;
            mLangNameKey = langNameKey;
        }

        /// <summary>
        /// Obtenir la priorité du jeu de langues.
        /// </summary>
        public int SetOrder
        {
            // Same meaning as LanguageSet.SetOrder: lower values are looked up first.
            get { return mSetOrder; }
        }

        /// <summary>
        /// Obtenir l'identifiant du jeu de langues.
        /// </summary>
        public string SetId
        {
            get { return mSetId; }
        }

        /// <summary>
        /// Obtenir le chemin de base du jeu de langues à utliser.
        /// </summary>
        public string SetPath
        {
            get { return mSetPath; }
        }

        /// <summary>
        /// Obtenir le nom des fichiers de resources à utliser.
        /// </summary>
        public string LangFileName
        {
            get { return mLangFileName; }
        }

        /// <summary>
        /// Obtenir le nom de la langue par défaut du jeu de langues.
        /// </summary>
        public string LangDefault
        {
            get { return mLangDefault; }
        }

        /// <summary>
        /// Obtenir le nom de la clé correspondant à la désignation de la langue.
        /// </summary>
        public string LangNameKey
        {
            get { return mLangNameKey; }
        }
    }

    #endregion

    #region LanguageSetInfosCollection

    /// <summary>
    /// Collection typée pour les informations des jeux de langues
    /// </summary>
    public class LanguageSetInfosCollection : KeyedCollection<string, ILanguageSetInfo>
    {
        /// <summary>
        /// Clé identifiée de l'élément
        /// </summary>
        /// <param name="item">Elément concerné</param>
        /// <returns>Identifiant de l'élément</returns>
        protected override string GetKeyForItem(ILanguageSetInfo item)
        {
            // Keyed by SetId. Adding a second info with the same id throws ArgumentException,
            // which AddLanguageSetInfo swallows, so the later info is ignored.
            return item.SetId;
        }
    }

    #endregion
}
