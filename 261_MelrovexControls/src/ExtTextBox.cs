using System.Windows.Forms;

namespace Melrovex.Controls
{
    /// <summary>
    /// The text box the program's own text controls derive from (e.g. the prompt text box).
    /// </summary>
    public class ExtTextBox : TextBox
    {
    }
}
