using System.Windows.Forms;

namespace Studio.View.Controls
{
    /// <summary>
    /// Text box that refuses the kinds of characters not allowed (letters, punctuation, symbols,
    /// white space) and the characters listed in ForbiddenCharacters; digits and control keys
    /// always pass.
    /// </summary>
    public class ExtendedTextBox : TextBox
    {
        public bool AllowLiterals { get; set; } = true;

        public bool AllowPunctuations { get; set; } = true;

        public bool AllowSymbols { get; set; } = true;

        public bool AllowWhiteSpaces { get; set; } = true;

        public string ForbiddenCharacters { get; set; }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            char c = e.KeyChar;
            if (!char.IsControl(c))
            {
                bool allowed = char.IsDigit(c)
                               || (char.IsLetter(c) && AllowLiterals)
                               || (char.IsPunctuation(c) && AllowPunctuations)
                               || (char.IsSymbol(c) && AllowSymbols)
                               || (char.IsWhiteSpace(c) && AllowWhiteSpaces);
                if (!allowed || (ForbiddenCharacters != null && ForbiddenCharacters.IndexOf(c) >= 0))
                    e.Handled = true;
            }
            base.OnKeyPress(e);
        }
    }
}
