using System.Windows.Forms;

namespace Studio.Forms.StartPage
{
    /// <summary>
    /// Green bar panel.
    /// </summary>
    public partial class GreenBarPanel : UserControl
    {
        #region Public Methods

        /// <summary>
        /// Initializes a new instance of the <see cref="GreenBarPanel" /> class.
        /// </summary>
        public GreenBarPanel()
        {
            // Builds a 3x3 table whose 50% outer rows vertically centre the right-docked label.
            InitializeComponent();
        }

        #endregion
    }
}
