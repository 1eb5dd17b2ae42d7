using System.Windows.Controls;

namespace Lorvenia.UI.UserControls
{
    /// <summary>
    /// The start page; its data context is the start page view-model.
    /// </summary>
    public class StartPageControl : UserControl
    {
    }
}
