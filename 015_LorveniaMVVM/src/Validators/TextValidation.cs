using System;

namespace Lorvenia.MVVM.Validators
{
    /// <summary>
    /// A text to check, and where the checker reports whether it is valid and, if not, why.
    /// </summary>
    public class TextValidation
    {
        public string ToValidate { get; set; }

        public Action<bool, string> Callback { get; set; }
    }
}
