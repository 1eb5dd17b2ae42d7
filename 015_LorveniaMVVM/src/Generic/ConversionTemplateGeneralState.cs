using Lorvenia.Data.Enums;

namespace Lorvenia.MVVM.Generic
{
    /// <summary>
    /// The state of a project's conversion template together with whether it is a custom one.
    /// </summary>
    public class ConversionTemplateGeneralState
    {
        public bool IsCustom { get; set; }

        public ConversionTemplateState ConversionTemplateState { get; set; }
    }
}
