/*
 * Lets two grid rows, one for matrices and one for rulesets, shrink to their content and later go
 * back to a fixed pixel height. It also commits a pending rule-subset edit when the search field
 * gets focus. Each close handler records the row's rendered height before switching the row to
 * Auto sizing, so the matching open handler can restore that height.
 */
using Lorvenia.UI.CommonControls;
using Lorvenia.MVVM.ViewModels;
using System.Windows;
using System.Windows.Controls;

namespace Lorvenia.UI.UserControls
{
    /// <summary>
    /// Interaction logic for MatrixMappingControl.xaml
    /// </summary>
    public partial class MatrixMappingControl : UserControl
    {
        /// <summary>
        /// These hold the last rendered heights. If an open handler runs before its close handler,
        /// it applies the starting value of 1 pixel.
        /// </summary>
        private double _prevGridMatricesHeight = 1;
        private double _prevGridRulesetsHeight = 1;
        public MatrixMappingControl()
        {
            InitializeComponent();
        }

        private void OnMatrixGridHeaderClose()
        {
            _prevGridMatricesHeight = GridMatrices.ActualHeight;
            GridMatrices.Height = new GridLength(1, GridUnitType.Auto);
        }

        private void OnMatrixGridHeaderOpen()
        {
            GridMatrices.Height = new GridLength(_prevGridMatricesHeight, GridUnitType.Pixel);
        }

        private void OnRuleSetsHeaderOpen()
        {
            GridRulesets.Height = new GridLength(_prevGridRulesetsHeight, GridUnitType.Pixel);
        }

        private void OnRuleSetsHeaderClose()
        {
            _prevGridRulesetsHeight = GridRulesets.ActualHeight;
            GridRulesets.Height = new GridLength(1, GridUnitType.Auto);
        }

        private void SearchGotFocus(object sender, RoutedEventArgs e)
        {
            // Passing true also leaves editing mode, so the edited row is pushed to its bound item
            // before the search field is used.
            DataGridRuleSubsets.CommitEdit(DataGridEditingUnit.Row, true);
        }
    }
}
