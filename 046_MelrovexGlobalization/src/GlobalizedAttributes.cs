using System;
using System.Text;
using System.ComponentModel;

namespace Melrovex.Globalization
{
    /// <summary>
    /// Attribut de catégorie et son mécanisme d'internationalisation
    /// </summary>
	[AttributeUsage(AttributeTargets.Property,AllowMultiple=false,Inherited=true)]
	[ReadOnly(true)]
    public sealed class GlobalizedCategoryAttribute : CategoryAttribute
    {
        /// <summary>
        /// Clé internationalisée de description contenue dans la librairie de ressources utilisée
        /// </summary>
        private readonly string mLanguageKey;

        /// <summary>
        /// Clé internationalisée contenue dans le ResourceManager associée au contrôle
        /// </summary>
        public string LanguageKey
        {
            // Only the key is stored. Translation happens each time the text is read, so the grid
            // follows language changes without rebuilding the attribute.
            get { return mLanguageKey; }
        }

        /// <summary>
        /// Constructeur
        /// </summary>
        /// <param name="category">Description du paramètre (ou clef de fichier de ressources)</param>
        public GlobalizedCategoryAttribute(string category) : base(category)
        {
            // Récupération de la traduction
            mLanguageKey = category;
        }

        /// <summary>
        /// Renvoi la chaine de caractère internationalisée correspondante à la clé passée en paramètre
        /// </summary>
        /// <param name="value">Clé à internationaliser</param>
        /// <returns>La chaine traduite</returns>
        protected override string GetLocalizedString(string value)
        {
            // The base CategoryAttribute calls this when its own Category text is read. A key with
            // no translation comes back unchanged from the manager.
            return LanguageResources.GetString(value);
        }

        /// <summary>
        /// Texte de catégorie associé au paramètre fonctionnel
        /// </summary>
        public string Category
        {
            get
            {
                // This property hides the base Category rather than overriding it, so only reads
                // through this type get a fresh lookup each time. Every '&' is removed, so
                // "&Options" becomes "Options". An empty key yields an empty string, which
                // GetPropertyAttributes treats as no category.
                return LanguageResources.GetString(mLanguageKey).Replace("&", string.Empty);
            }
        }
    }

    /// <summary>
    /// Attribut de description et son mécanisme d'internationalisation
    /// </summary>
	[AttributeUsage(AttributeTargets.Property,AllowMultiple=false,Inherited=true)]
	[ReadOnly(true)]
    public sealed class GlobalizedDescriptionAttribute : DescriptionAttribute
    {
        /// <summary>
        /// Clé internationalisée de description contenue dans la librairie de ressources utilisée
        /// </summary>
        private readonly string mLanguageKey;

        /// <summary>
        /// Clé internationalisée contenue dans le ResourceManager associée au contrôle
        /// </summary>
        public string LanguageKey
        {
            get { return mLanguageKey; }
        }

        /// <summary>
        /// Constructeur
        /// </summary>
        /// <param name="languageKey">Description du paramètre (ou clef de fichier de ressources)</param>
        public GlobalizedDescriptionAttribute(string languageKey) : base(languageKey)
        {
            // Récupération de la traduction
            mLanguageKey = languageKey;
        }

        /// <summary>
        /// Description associée au paramètre fonctionnel
        /// </summary>
        public override string Description
        {
            get
            {
                // A null or empty key skips the lookup and keeps the text given to the base
                // constructor.
                if (string.IsNullOrEmpty(mLanguageKey)) return base.Description;
                // The lookup runs on every read so the grid shows the current language. '&'
                // characters are removed, as for the category.
                return LanguageResources.GetString(mLanguageKey).Replace("&", string.Empty);
            }
        }
    }

    /// <summary>
    /// Atribut de nom de paramètre et son mécanisme d'internationalisation
    /// </summary>
	[AttributeUsage(AttributeTargets.Property,AllowMultiple=false,Inherited=true)]
	[ReadOnly(true)]
    public sealed class GlobalizedDisplayNameAttribute : DisplayNameAttribute
    {
        /// <summary>
        /// Clé internationalisée du nom d'affichage contenue dans la librairie de ressources utilisée
        /// </summary>
        private readonly string mLanguageKey;

        /// <summary>
        /// Clé internationalisée contenue dans le ResourceManager associée au contrôle
        /// </summary>
        public string LanguageKey
        {
            get { return mLanguageKey; }
        }

        /// <summary>
        /// Constructeur
        /// </summary>
        /// <param name="languageKey">Description du paramètre (ou clef de fichier de ressources)</param>
        public GlobalizedDisplayNameAttribute(string languageKey) : base(languageKey)
        {
            // Récupération de la traduction
            mLanguageKey = languageKey;
        }

        /// <summary>
        /// Nom d'affichage associé au paramètre fonctionnel
        /// </summary>
        public override String DisplayName
        {
            get
            {
                // Same rule as Description: an empty key skips the lookup. Otherwise each read
                // returns a fresh translation with '&' removed.
                if (string.IsNullOrEmpty(mLanguageKey)) return base.DisplayName;
                return LanguageResources.GetString(mLanguageKey).Replace("&",string.Empty);
            }
        }
    }
    
    #region GlobalizedPropertyAttribute

    /// <summary>
    /// Attribut de propriété et son mécanisme d'internationalisation
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public sealed class GlobalizedPropertyAttribute : Attribute
    {
        /// <summary>
        /// Only GetPropertyAttributes reads these keys. A non-empty key there takes precedence over
        /// the Globalized display name, description and category attributes on the same property.
        /// </summary>
        private string mDisplayNameId;
        private string mDescriptionId;
        private string mCategoryId;

        public string DisplayNameId
        {
            get { return mDisplayNameId; }
            set { mDisplayNameId = value; }
        }


        public string DescriptionId
        {
            get { return mDescriptionId; }
            set { mDescriptionId = value; }
        }


        public string CategoryId
        {
            get { return mCategoryId; }
            set { mCategoryId = value; }
        }
    }

    #endregion
}
