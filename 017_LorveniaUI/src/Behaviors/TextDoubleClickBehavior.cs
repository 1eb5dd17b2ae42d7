/*
 * Executes the bound Command with a null parameter when the left button is double-clicked on any
 * UIElement. It watches MouseLeftButtonDown between attach and detach.
 */
using System.Windows;
using System.Windows.Input;

using Microsoft.Xaml.Behaviors;

namespace Lorvenia.UI.Behaviors
{
    public class TextDoubleClickBehavior : Behavior<UIElement>
    {
        public static readonly DependencyProperty CommandProperty = DependencyProperty.Register(nameof(Command), typeof(ICommand), typeof(TextDoubleClickBehavior), new UIPropertyMetadata(null));

        public ICommand Command
        {
            get => (ICommand)GetValue(CommandProperty);
            set => SetValue(CommandProperty, value);
        }

        protected override void OnAttached()
        {
            AssociatedObject.MouseLeftButtonDown += OnEventHandler;

            base.OnAttached();
        }

        protected override void OnDetaching()
        {
            AssociatedObject.MouseLeftButtonDown -= OnEventHandler;

            base.OnDetaching();
        }

        private void OnEventHandler(object sender, MouseButtonEventArgs e)
        {
            // ClickCount counts rapid successive presses, so 1 is a single click and 2 is a double
            // click. A triple click reports 3 and does not fire again.
            if (e.ButtonState == MouseButtonState.Pressed && e.ClickCount == 2)
            {
                Command?.Execute(null);
            }
                
        }
    }
}
