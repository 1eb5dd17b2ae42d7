using Studio.Data.Facade.Context;
using Studio.Data.Library;

namespace Studio.View.Module.Document.SettingsDocumentContext
{
    /// <summary>
    /// Represents the to compare settings context.
    /// </summary>
    public class ToCompareSettingsContextElement : ContextElement
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ToCompareSettingsContextElement"/> class.
        /// </summary>
        /// <param name="item">The root element in the context.</param>
        public ToCompareSettingsContextElement(IElementProxy item)
            : base(item)
        {
        }
    }
}
