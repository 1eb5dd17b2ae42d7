using System.Windows.Controls;

namespace Lorvenia.UI.UserControls
{
    /// <summary>
    /// The tab content of a conversion project; its data context is the project's view-model.
    /// </summary>
    public partial class ProjectControl : UserControl
    {
        public ProjectControl()
        {
            InitializeComponent();
        }
    }
}
