/*
 * A search box that starts a search at once when its text becomes blank, or after typing pauses
 * for 300 ms otherwise. Edits flow from SearchTextBox_TextChanged through a lazily created
 * DispatcherTimer to HandleTypingTimerTimeout. That method executes SearchCommand and copies the
 * settled text into PartialText, whose change callback writes values set from outside back into
 * the text box. The clear icon empties the box and then raises OnSearch and SearchCommand
 * directly.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Threading;

namespace Lorvenia.UI.CommonControls
{
    public partial class FilteringBrowser : UserControl
    {
        public static readonly DependencyProperty SearchCommandProperty = DependencyProperty.Register("SearchCommand", typeof(ICommand), typeof(FilteringBrowser));
        /// <summary>
        /// Defaults to null and binds two-way, so a bound view model both receives the settled text
        /// and can set the box's text.
        /// </summary>
        public static readonly DependencyProperty PartialTextProperty = DependencyProperty.Register("PartialText", typeof(string), typeof(FilteringBrowser), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, PropertyChangedCallback));

        private IDictionary<string, string> filteringResults;
        private DispatcherTimer _typingTimer;

        public event EventHandler<TextChangedEventArgs> OnSearch;

        public FilteringBrowser()
        {
            this.InitializeComponent();

            this.filteringResults = new Dictionary<string, string>();
        }

        public ICommand SearchCommand
        {
            get { return (ICommand)this.GetValue(SearchCommandProperty); }
            set { this.SetValue(SearchCommandProperty, value); }
        }

        private static void PropertyChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            FilteringBrowser fBrowser = (FilteringBrowser)d;
            // The equality check keeps the box from being rewritten with text it already holds,
            // which would raise TextChanged and restart the timer.
            if (e.NewValue != null && !string.Equals(e.NewValue.ToString(), fBrowser.SearchTextBox.Text))
            {
                fBrowser.SearchTextBox.Text = e.NewValue.ToString();
            }
            else if (e.NewValue == null)
            {
                fBrowser.SearchTextBox.Text = string.Empty;
            }
        }

        public string PartialText
        {
            get { return (string)GetValue(PartialTextProperty); }
            set { SetValue(PartialTextProperty, value); }
        }



        private void SearchTextBox_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (this.SearchTextBox.Text.Trim().Any())
            {
                this.searchIcon.Visibility = Visibility.Visible;
                this.clearIcon.Visibility = Visibility.Collapsed;
            }
            else
            {
                this.searchIcon.Visibility = Visibility.Collapsed;
                this.clearIcon.Visibility = Visibility.Visible;
            }

            // Blank or whitespace-only text skips the delay. OnSearch and SearchCommand run at
            // once with the raw text, and PartialText is left unchanged.
            if (string.IsNullOrWhiteSpace(this.SearchTextBox.Text.Trim()))
            {
                OnSearch?.Invoke(sender, e);

                this.SearchCommand?.Execute(this.SearchTextBox.Text);

                return;
            }

            if (this._typingTimer == null)
            {
                this._typingTimer = new DispatcherTimer();
                this._typingTimer.Interval = TimeSpan.FromMilliseconds(300);
                this._typingTimer.Tick += this.HandleTypingTimerTimeout;
            }

            // Calling Stop before Start resets the 300 ms interval, so when "abc" is typed quickly
            // the tick fires once, 300 ms after the c.
            this._typingTimer.Stop();
            this._typingTimer.Tag = (sender as TextBox).Text;
            this._typingTimer.Start();
        }

        private void HandleTypingTimerTimeout(object sender, EventArgs e)
        {
            DispatcherTimer _timer = sender as DispatcherTimer;

            if (_timer == null)
            {
                return;
            }

            // Executed when the text has not changed for 300 ms.
            this.SearchCommand?.Execute(this.SearchTextBox.Text);
            // This is set after the command runs and pushes the settled text through the binding.
            // The callback then finds the box already equal and leaves it alone.
            PartialText = this.SearchTextBox.Text;

            _timer.Stop();
        }

        private void clearIcon_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            this.SearchTextBox.Focus();

            // When the box held text, Clear raises TextChanged, whose blank-text branch runs
            // OnSearch and SearchCommand before the calls below.
            this.SearchTextBox.Clear();

            OnSearch?.Invoke(sender, new TextChangedEventArgs(e.RoutedEvent, UndoAction.Clear));
            this.SearchCommand?.Execute(this.SearchTextBox.Text);
        }
    }
}
