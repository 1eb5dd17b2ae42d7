using VelraBex.Infrastructure.Enums;

namespace VelraBex.Infrastructure.Translator
{
    /// <summary>
    /// Translates texts of the parameter database into the user's language.
    /// </summary>
    public interface ITranslator
    {
        /// <summary>
        /// True for dictionaries keyed by item name and attribute (Translate); false for the older
        /// description dictionaries (TranslateDescription).
        /// </summary>
        bool NewVersion { get; }

        /// <summary>
        /// Null when there is no translation.
        /// </summary>
        string Translate(string text, string itemName, ParameterAttributeType attributeType);

        /// <summary>
        /// The text itself when there is no translation.
        /// </summary>
        string TranslateDescription(string text, string itemName, ParameterAttributeType attributeType);

        /// <summary>
        /// The text itself when there is no translation.
        /// </summary>
        string TranslateText(string text, string itemName, ParameterAttributeType attributeType);
    }
}
