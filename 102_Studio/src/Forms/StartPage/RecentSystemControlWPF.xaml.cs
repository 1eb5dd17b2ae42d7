/*
 * A start-page entry that shows one recent system's name and path and reports user actions as
 * events carrying the stored path. The constructor fills the labels and flags, attaches a tooltip
 * and a context menu whose items depend on the pinned and opened flags, then applies the normal
 * colours. Highlighting follows the mouse, except while the context menu is open; opening and
 * closing the menu sets the highlight from the menu's open state.
 */
using System;

namespace Studio.Forms.StartPage
{
    /// <summary>
    /// Interaction logic for RecentSystemControlWPF.xaml
    /// </summary>
    public partial class RecentSystemControlWPF
    {
        internal string SystemPath
        {
            get => mSystemPath;
            // The setter is private, so the path is fixed at construction, and it also writes
            // PathLabel so the shown text always matches the path sent with events.
            private set
            {
                mSystemPath = value;
                PathLabel.Text = value;
            }
        }

        internal bool Pinned
        {
            get => mPinned;
            // Only the stored flag changes here; the context menu keeps the pin or unpin text and
            // icon chosen when it was built.
            set => mPinned = value;
        }

        /// <summary>
        /// Read-only and set once in the constructor, so the enabled state of the remove item never
        /// changes after construction.
        /// </summary>
        internal bool Opened => mOpened;

        private string mSystemPath;
        private bool mPinned;
        private bool mOpened;

        /// <summary>
        /// Each of these events passes mSystemPath as its argument, so subscribers identify the
        /// entry by path rather than by control.
        /// </summary>
        internal event EventHandler<string> Clicked;
        internal event EventHandler<string> RecentPin;
        internal event EventHandler<string> RecentRemoveFromList;
        internal event EventHandler<string> RecentDelete;

        #region WPF control appearance

        private System.Windows.Media.Color systemNameColor = System.Windows.Media.Colors.Black;
        private System.Windows.Media.Color systemNameColorHighlight = System.Windows.Media.Colors.White;

        private System.Windows.Media.Color systemPathColor = System.Windows.Media.Colors.Gray;
        private System.Windows.Media.Color systemPathColorHighlight = System.Windows.Media.Colors.White;

        private System.Windows.Media.Color controlBackgroundColor = System.Windows.Media.Colors.Transparent;
        /// <summary>
        /// Green used as the background while highlighted, paired with white text for both labels.
        /// </summary>
        private System.Windows.Media.Color controlBackgroundColorHighlight = System.Windows.Media.Color.FromRgb(0, 171, 40);

        #endregion

        public RecentSystemControlWPF(string systemName, string path, string toolTipText, bool isPinned, bool isOpened)
        {
            InitializeComponent();

            NameLabel.Text = systemName;
            // Assigned through the property rather than the field so PathLabel is filled as well.
            SystemPath = path;
            mPinned = isPinned;
            mOpened = isOpened;

            // Tool tip and context menu
            ToolTip = new System.Windows.Controls.ToolTip { Content = toolTipText };
            // Must run after mPinned and mOpened are set, because the menu reads both flags to
            // choose texts, icons and the enabled state.
            PrepareContextMenu();

            // Starts in the unhighlighted colours: transparent background, black name, grey path.
            ResetStyle();
        }

        private void PrepareContextMenu()
        {
            var menu = new System.Windows.Controls.ContextMenu();
            // A pinned entry offers unpinning and an unpinned one offers pinning; the icon below
            // follows the same flag.
            var pinText = mPinned ? Melrovex.Globalization.LanguageResources.GetString("UnpinFromRecentSystems") : Melrovex.Globalization.LanguageResources.GetString("PinToRecentSystems");
            var itemPinToList = new System.Windows.Controls.MenuItem { Header = pinText };
            itemPinToList.Click += OnPinClick;
            itemPinToList.Icon = new System.Windows.Controls.Image
            {
                Source = new System.Windows.Media.Imaging.BitmapImage(
                    new Uri(mPinned ? "/Studio;component/Resources/unpin_16_green.png" : "/Studio;component/Resources/pin_16_green.png",
                        UriKind.Relative)),
                Width = 16,
                Height = 16
            };
            menu.Items.Add(itemPinToList);

            var itemRemoveFromList = new System.Windows.Controls.MenuItem { Header = Melrovex.Globalization.LanguageResources.GetString("RemoveFromRecentSystems") };
            itemRemoveFromList.Click += OnRemoveFromRecent;
            itemRemoveFromList.Icon = new System.Windows.Controls.Image
            {
                Source = new System.Windows.Media.Imaging.BitmapImage(
                    new Uri(mOpened ? "/Studio;component/Resources/removeFromList_16.png" : "/Studio;component/Resources/removeFromList_16_green.png",
                        UriKind.Relative)),
                Width = 16,
                Height = 16
            };
            // An opened system cannot be removed from the list; its item is disabled and uses the
            // non-green icon.
            itemRemoveFromList.IsEnabled = !mOpened;
            menu.Items.Add(itemRemoveFromList);

            var itemDelete = new System.Windows.Controls.MenuItem { Header = Melrovex.Globalization.LanguageResources.GetString("DeleteSystem") };
            itemDelete.Click += OnDeleteClick;
            itemDelete.Icon = new System.Windows.Controls.Image
            {
                Source = new System.Windows.Media.Imaging.BitmapImage(
                    new Uri("/Studio;component/Resources/bin_16_green.png",
                        UriKind.Relative)),
                Width = 16,
                Height = 16
            };
            menu.Items.Add(itemDelete);

            // Both handlers run the same check, so the highlight follows the menu's open state in
            // either direction.
            menu.Opened += ContextMenu_Opened;
            menu.Closed += ContextMenu_Closed;
            ContextMenu = menu;
        }

        private void ContextMenu_Opened(object sender, System.Windows.RoutedEventArgs e)
        {
            ValidateContextHighlight();
        }

        private void ContextMenu_Closed(object sender, System.Windows.RoutedEventArgs e)
        {
            ValidateContextHighlight();
        }

        private void ResetStyle()
        {
            Background = new System.Windows.Media.SolidColorBrush(controlBackgroundColor);
            NameLabel.Foreground = new System.Windows.Media.SolidColorBrush(systemNameColor);
            PathLabel.Foreground = new System.Windows.Media.SolidColorBrush(systemPathColor);
        }

        #region Custom control Events

        private void OnPinClick(object sender, System.Windows.RoutedEventArgs e)
        {
            RecentPin?.Invoke(this, mSystemPath);
        }

        private void OnRemoveFromRecent(object sender, System.Windows.RoutedEventArgs e)
        {
            RecentRemoveFromList?.Invoke(this, mSystemPath);
        }

        private void OnDeleteClick(object sender, System.Windows.RoutedEventArgs e)
        {
            RecentDelete?.Invoke(this, mSystemPath);
        }

        #endregion

        #region Highlight Mechanism

        private void ValidateContextHighlight()
        {
            // After the menu closes, IsOpen is false, so the entry is unhighlighted even if the
            // pointer is still over it, until the pointer enters again.
            HighlightControl(ContextMenu.IsOpen);
        }

        private void HighlightControl(bool highlight)
        {
            // Each call creates new brushes from the colour fields rather than reusing shared
            // brush objects.
            if (highlight)
            {
                Background = new System.Windows.Media.SolidColorBrush(controlBackgroundColorHighlight);
                NameLabel.Foreground = new System.Windows.Media.SolidColorBrush(systemNameColorHighlight);
                PathLabel.Foreground = new System.Windows.Media.SolidColorBrush(systemPathColorHighlight);
            }
            else
            {
                Background = new System.Windows.Media.SolidColorBrush(controlBackgroundColor);
                NameLabel.Foreground = new System.Windows.Media.SolidColorBrush(systemNameColor);
                PathLabel.Foreground = new System.Windows.Media.SolidColorBrush(systemPathColor);
            }
        }

        private void UserControl_MouseEnter(object sender, System.Windows.Input.MouseEventArgs e)
        {
            // Mouse enter and leave are ignored while the menu is open, so moving the pointer over
            // the menu does not drop the highlight set by ContextMenu_Opened.
            if (!ContextMenu.IsOpen)
            {
                HighlightControl(true);
            }
        }
        private void UserControl_MouseLeave(object sender, System.Windows.Input.MouseEventArgs e)
        {
            if (!ContextMenu.IsOpen)
            {
                HighlightControl(false);
            }
        }

        private void UserControl_MouseLeftButtonUp(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            // Raised on left button release; right-clicks open the context menu instead, and its
            // items raise their own events.
            Clicked?.Invoke(this, mSystemPath);
        }
        
        #endregion
    }
}
