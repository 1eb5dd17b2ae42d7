/*
 * A header bar whose toggle button flips between an expanded and a collapsed state. The button's
 * Tag stores the current state as a string and decides each click. The Expanded dependency
 * property mirrors that state for bindings, and HeaderOpen and HeaderClose notify listeners.
 * HeaderText reaches the label only through its change callback.
 */
using System.Windows;
using System.Windows.Controls;

namespace Lorvenia.UI.CommonControls
{
    public partial class GridHeaderCollapsible : UserControl
    {
        private const string TagExpanded = "Expanded";
        private const string TagCollapsed = "Collapsed";

        public static readonly DependencyProperty HeaderTextProperty = DependencyProperty.Register("HeaderText", typeof(object), typeof(GridHeaderCollapsible), new PropertyMetadata(HeaderTextChanged));
        public static readonly DependencyProperty ExpandedProperty = DependencyProperty.Register("Expanded", typeof(bool), typeof(GridHeaderCollapsible));

        public delegate void OnHeaderOpen();

        public delegate void OnHeaderClose();

        public event OnHeaderOpen HeaderOpen;

        public event OnHeaderClose HeaderClose;

        private static void HeaderTextChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var _object = d as GridHeaderCollapsible;

            // The callback is registered only on HeaderTextProperty, so the label follows every
            // new HeaderText value, including null.
            if (_object != null && e.Property.Name == "HeaderText")
            {
                _object.LabelHeader.Content = e.NewValue;
            }
        }

        public GridHeaderCollapsible()
        {
            InitializeComponent();

            // The control starts expanded, with the Tag and Expanded set to match.
            ToggleButton.Tag = TagExpanded;
            this.Expanded = true;
        }
        public object HeaderText
        {
            get { return this.GetValue(HeaderTextProperty); }
            set { this.SetValue(HeaderTextProperty, value); }
        }

        public bool Expanded
        {
            get { return (bool)this.GetValue(ExpandedProperty); }
            set { this.SetValue(ExpandedProperty, value); }
        }

        private void ToggleButton_OnClick(object sender, RoutedEventArgs e)
        {
            // The decision reads the Tag, not Expanded, so setting Expanded from outside does not
            // change what the next click does.
            if (object.Equals(ToggleButton.Tag, TagExpanded))
            {
                // HeaderClose fires before the state flips, while HeaderOpen fires after it.
                // Handlers of either event therefore see Expanded as true.
                this.HeaderClose?.Invoke();

                ToggleButton.Tag = TagCollapsed;
                this.Expanded = false;
            }
            else
            {
                ToggleButton.Tag = TagExpanded;
                this.Expanded = true;
                this.HeaderOpen?.Invoke();
            }
        }
    }
}
