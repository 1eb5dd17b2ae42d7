using Lorvenia.Data.Schemas.ConversionTemplates;

namespace Lorvenia.MVVM.Generic
{
    /// <summary>
    /// A part of a project that writes its section into a conversion template.
    /// </summary>
    public abstract class ConversionComponent
    {
        public abstract void Process(template template);
    }
}
