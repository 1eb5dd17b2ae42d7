/*
 * Turns each mouse double-click on a DataGrid into a call of the bound Command. The event is
 * hooked in OnAttached and removed in OnDetaching, so the grid keeps no handler after detaching.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Microsoft.Xaml.Behaviors;

namespace Lorvenia.UI.Behaviors
{
    internal class GridMouseDoubleSelectedClickBehavior : Behavior<DataGrid>
    {
        public static readonly DependencyProperty CommandProperty = DependencyProperty.Register(nameof(Command), typeof(ICommand), typeof(GridMouseDoubleSelectedClickBehavior), new UIPropertyMetadata(null));

        public ICommand Command
        {
            get => (ICommand)GetValue(CommandProperty);
            set => SetValue(CommandProperty, value);
        }

        protected override void OnAttached()
        {
            AssociatedObject.MouseDoubleClick += AssociatedObjectDoubleClick;

            base.OnAttached();
        }

        protected override void OnDetaching()
        {
            AssociatedObject.MouseDoubleClick -= AssociatedObjectDoubleClick;

            base.OnDetaching();
        }

        private void AssociatedObjectDoubleClick(object sender, RoutedEventArgs e)
        {
            // The command receives the grid's current SelectedItem, which is null when no row is
            // selected. CanExecute is not checked first, and with no Command bound the click does
            // nothing.
            Command?.Execute(AssociatedObject.SelectedItem);
        }
    }
}
