/*
 * Forwards every SelectionChanged of a ComboBox to the bound Command. It subscribes when attached
 * and unsubscribes when detaching, so the two stay paired.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

using Microsoft.Xaml.Behaviors;

namespace Lorvenia.UI.Behaviors
{
    public class ItemChangedBehavior : Behavior<ComboBox>
    {
        public static readonly DependencyProperty CommandProperty = DependencyProperty.Register(nameof(Command), typeof(ICommand), typeof(ItemChangedBehavior), new UIPropertyMetadata(null));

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
            // The parameter is always null, so any selection the command needs has to come from
            // elsewhere. CanExecute is not checked, and an unbound Command makes this a no-op.
            Command?.Execute(null);
        }
    }
}
