/*
 * Collapses and restores two grid rows and commits pending row edits in two data grids. When a
 * header closes, its row's current pixel height is saved and the row switches to Auto sizing. When
 * the header reopens, the row gets that saved pixel height back. Both saved heights start at 1.
 */
using System.Windows;
using System.Windows.Controls;

namespace Lorvenia.UI.UserControls
{
    /// <summary>
    /// Logique d'interaction pour MappingControl.xaml
    /// </summary>
    public partial class MappingControl : UserControl
    {
        private double _prevGridSettingsHeight = 1;
        private double _prevGridRulesetsHeight = 1;

        public MappingControl()
        {
            InitializeComponent();
        }


        private void OnSettingGridHeaderClose()
        {
            // Read ActualHeight before switching to Auto, because afterwards it would report the
            // collapsed size.
            _prevGridSettingsHeight = GridSettings.ActualHeight;
            GridSettings.Height = new GridLength(1, GridUnitType.Auto);
        }
        private void OnSettingGridHeaderOpen()
        {
            GridSettings.Height = new GridLength(_prevGridSettingsHeight, GridUnitType.Pixel);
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
        private void OnSearchGotFocus(object sender, RoutedEventArgs e)
        {
            // The Row unit with exitEditingMode true ends any open row edit, so edited values
            // reach the bound items before focus stays on search.
            DataGridSettings.CommitEdit(DataGridEditingUnit.Row, true);
            GridRuleSubsets.CommitEdit(DataGridEditingUnit.Row, true);
        }
    }
}
