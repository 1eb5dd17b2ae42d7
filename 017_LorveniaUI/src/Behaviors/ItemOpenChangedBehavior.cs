/*
 * Runs the bound Command with the newly selected item when a ComboBox selection changes while its
 * drop-down is open. The SelectionChanged hook is added on attach and removed on detach.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Microsoft.Xaml.Behaviors;

namespace Lorvenia.UI.Behaviors
{
    public class ItemOpenChangedBehavior : Behavior<ComboBox>
    {
        public static readonly DependencyProperty CommandProperty = DependencyProperty.Register(nameof(Command), typeof(ICommand), typeof(ItemOpenChangedBehavior), new UIPropertyMetadata(null));

        public ICommand Command
        {
            get => (ICommand)GetValue(CommandProperty);
            set => SetValue(CommandProperty, value);
        }

        protected override void OnAttached()
        {
            AssociatedObject.SelectionChanged += OnEventHandler;

            base.OnAttached();
        }

        protected override void OnDetaching()
        {
            AssociatedObject.SelectionChanged -= OnEventHandler;

            base.OnDetaching();
        }

        private void OnEventHandler(object sender, EventArgs e)
        {
            // This skips selection changes made while the list is closed, such as those from code,
            // a binding update or arrow keys on a closed box.
            if (this.AssociatedObject.IsDropDownOpen)
            {
                Command?.Execute(AssociatedObject.SelectedItem);
            }   
        }
    }
}
