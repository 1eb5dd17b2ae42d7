namespace Melrovex.Globalization
{
    /// <summary>
    /// Description of a registered language set
    /// </summary>
    public interface ILanguageSetInfo
    {
        /// <summary>
        /// The order of the set
        /// </summary>
        int SetOrder { get; }

        /// <summary>
        /// The identification of the set
        /// </summary>
        string SetId { get; }

        /// <summary>
        /// The path of the set
        /// </summary>
        string SetPath { get; }

        /// <summary>
        /// The name of the language file in the language sub-directory
        /// </summary>
        string LangFileName { get; }

        /// <summary>
        /// The default language of the set
        /// </summary>
        string LangDefault { get; }

        /// <summary>
        /// The key of the language name
        /// </summary>
        string LangNameKey { get; }
    }
}
