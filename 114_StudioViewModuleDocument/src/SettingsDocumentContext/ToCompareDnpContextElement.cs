using Studio.Data.Facade.Context;
using Studio.Data.Library;

namespace Studio.View.Module.Document.SettingsDocumentContext
{
    /// <summary>
    /// Represents the to compare DNP context.
    /// </summary>
    public class ToCompareDnpContextElement : ContextElement
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ToCompareDnpContextElement"/> class.
        /// </summary>
        /// <param name="item">The root element in the context.</param>
        public ToCompareDnpContextElement(IElementProxy item)
            : base(item)
        {
        }
    }
}
