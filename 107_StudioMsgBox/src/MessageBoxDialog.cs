/*
 * Shows a modal message dialog that mimics the standard Windows message box, with optional
 * checkbox, sound and Ctrl+C copying. The Create factories pick an owner form and build the dialog
 * on that owner's UI thread. Every property setter that touches state marshals itself onto the
 * owner's thread before storing the value. Setters for buttons, icon and text then resize or
 * refresh the matching controls at once. The default-button focus and the beep are deferred until
 * OnShown, and each button click ends the dialog with its matching DialogResult.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Win32.Interop;
using Studio.Infrastructure;
using Melrovex;
using Melrovex.Common;
using Melrovex.Win32;
using Melrovex.Globalization;

namespace Studio.MsgBox
{
    /// <summary>
    /// The dialog class that is shown when the MessageBox is shown
    /// </summary>
    internal class MessageBoxDialog : Form
    {
        /// <summary>
        /// Framing line written above and below each block of the text that Ctrl+C puts on the
        /// clipboard.
        /// </summary>
        private const string ClipboardSeparator = "---------------------------";

        /// <summary>
        /// Backing fields for the MB* properties; they are written only by the Set methods below,
        /// on the owner's thread when one exists.
        /// </summary>
        private MessageBoxButtons mButtons;
        private MessageBoxDefaultButton mDefaultButton;
        private MessageBoxIcon mIcon;
        private MessageBoxOptions mOptions;
        private bool mHelpButton;
        private string mHelpFilePath;
        private string mHelpKeyword;
        private object mParam;
        private HelpNavigator mHelpNavigator;
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Returns a new MessageBoxDialog
        /// </summary>
        /// <returns></returns>
        public static MessageBoxDialog Create()
        {
            return Create(null);
        }

        /// <summary>
        /// Creates a new MessageBoxDialog
        /// </summary>
        /// <param name="owner">The owner of the dialog</param>
        /// <returns>A new MessageBoxDialog</returns>
        public static MessageBoxDialog Create(IWin32Window owner)
        {
            // An owner that is not a Form, or no owner at all, falls back to the application's
            // active form; with no open forms the dialog ends up ownerless.
            Form ownerForm = owner as Form;

            if (ownerForm == null)
            {
                // Checking OpenForms first keeps the application controller service from being
                // asked for an active form when no form exists.
                ownerForm = Application.OpenForms.Count > 0
                                ? ServicesManager.Get<IApplicationController>().GetActiveForm()
                                : null;
            }
                
            // Control.Invoke runs the call on the owner's UI thread and blocks until it returns,
            // so the dialog is constructed on that thread; passing ownerForm back in means the
            // nested call skips the lookup and sees InvokeRequired as false.
            if( ownerForm != null && ownerForm.InvokeRequired)
            {
                return (MessageBoxDialog)ownerForm.Invoke(new CreateDelegate(Create), new object[] { ownerForm });
            }
            return new MessageBoxDialog(ownerForm);
        }

        /// <summary>
        /// Matches the one-argument Create so it can be passed to Control.Invoke.
        /// </summary>
        private delegate MessageBoxDialog CreateDelegate(IWin32Window owner);

        /// <summary>
        /// Creates a new MessageBoxDialog
        /// </summary>
        /// <param name="owner">The owner of the dialog</param>
        /// <param name="text">The text of the dialog</param>
        /// <param name="caption">The caption of the dialog</param>
        /// <param name="buttons">The buttons that should be shown</param>
        /// <param name="icon">The icon that should be shown</param>
        /// <param name="defaultButton">The defaultbutton</param>
        /// <param name="options">3.0 options</param>
        /// <param name="helpFilePath">Path to a helpfile</param>
        /// <param name="navigator">Type of helpnavigator</param>
        /// <param name="param">A parameter that could be used to record state</param>
        /// <returns>A new MessageBoxDialog</returns>
        public static MessageBoxDialog Create(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon,  MessageBoxDefaultButton defaultButton, MessageBoxOptions options, string helpFilePath, HelpNavigator navigator, object param)
        {
            Form ownerForm = owner as Form;

            if (ownerForm == null)
            {
                // Same owner lookup as the one-argument Create; an explicit non-Form owner is also
                // replaced here.
                ownerForm = Application.OpenForms.Count > 0
                                ? ServicesManager.Get<IApplicationController>().GetActiveForm()
                                : null;
            }

            if (ownerForm != null && ownerForm.InvokeRequired)
            {
                // The nested call on the UI thread receives the resolved form, so it builds the
                // dialog there and applies all nine values in the initializer below.
                return (MessageBoxDialog)ownerForm.Invoke(new CreateWithParamsDelegate(Create), new object[] { ownerForm, text, caption, buttons, icon, defaultButton, options, helpFilePath, navigator, param });
            }
            // The initializer runs after the constructor's InitializeDefaults, so these values
            // overwrite the defaults; MBHelpButton and MBHelpKeyword keep their field defaults.
            return new MessageBoxDialog(ownerForm)
            {
                MBText = text,
                MBCaption = caption,
                MBButtons = buttons,
                MBIcon = icon,
                MBDefaultButton = defaultButton,
                MBOptions = options,
                MBHelpFilePath = helpFilePath,
                MBHelpNavigator = navigator,
                MBParam = param
            };
        }

        /// <summary>
        /// Signature mirrors the ten-argument Create so Control.Invoke can forward every argument
        /// unchanged.
        /// </summary>
        private delegate MessageBoxDialog CreateWithParamsDelegate(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon,  MessageBoxDefaultButton defaultButton, MessageBoxOptions options, string helpFilePath, HelpNavigator navigator, object param);

        /// <summary>
        /// Owner must be set first because every MB* setter reads Owner.InvokeRequired;
        /// InitializeDefaults must follow InitializeComponent because those setters touch the
        /// controls it creates.
        /// </summary>
        private MessageBoxDialog(Form ownerForm)
        {
            this.Owner = ownerForm;
            // With CacheText the form keeps its own copy of Text instead of reading it from the
            // window handle, and MBCaption reads that copy.
            this.SetStyle(ControlStyles.CacheText, true);
            InitializeComponent();
            InitializeDefaults();
        }

        private void InitializeDefaults()
        {
            // Caps the dialog at 60% of the work area's width and 90% of its height, e.g. a
            // 1920x1040 work area gives a 1152x936 maximum; UpdateText and UpdateCheckboxText
            // derive their wrap width from this.
            int maxWidth = (int)(SystemInformation.WorkingArea.Width * 0.6);
            int maxHeight = (int)(SystemInformation.WorkingArea.Height * 0.9);
            this.MaximumSize = new Size(maxWidth, maxHeight);
            // MaximumSize is set above before MBText is assigned, because the text measurement
            // depends on it.
            MBDefaultButton = MessageBoxDefaultButton.Button1;
            MBButtons = MessageBoxButtons.OK;
            MBIcon = MessageBoxIcon.None;
            MBText = "Welcome";
            MBCaption = "Studio Message Box";
            // InitializeComponent sets CenterParent; without an owner there is no parent to center
            // on, so the dialog centers on the screen instead.
            if (this.Owner == null)
            {
                this.StartPosition = FormStartPosition.CenterScreen;
            }
        }

        /// <summary>
        /// Gets or sets the buttons
        /// <remarks>
        /// Thread safe (may be called on any thread)
        /// </remarks>
        /// </summary>
        public MessageBoxButtons MBButtons
        {
            get
            {
                return mButtons;
            }
            set
            {
                SetMBButtons(value);
            }
        }

        /// <summary>
        /// Each Set method follows this pattern: if the owner's thread is not the caller's, it
        /// re-invokes itself there synchronously and returns, so the field write and any control
        /// update happen only on the UI thread; without an owner it runs on the calling thread.
        /// </summary>
        private void SetMBButtons(MessageBoxButtons value)
        {
            if( this.Owner != null && this.Owner.InvokeRequired)
            {
                object[] args = new object[] { value };
                this.Owner.Invoke(new Action<MessageBoxButtons>(SetMBButtons), args);
                return;
            }
            mButtons = value;
            // Changing the button set immediately rebuilds the visible buttons, the Accept/Cancel
            // mapping and the dialog width.
            UpdateButtons();
        }

        /// <summary>
        /// Gets or sets the default button
        /// <remarks>
        /// Thread safe (may be called on any thread)
        /// </remarks>
        /// </summary>
        public MessageBoxDefaultButton MBDefaultButton
        {
            get
            {
                return mDefaultButton;
            }
            set
            {
                SetMBDefaultButton(value);
            }
        }

        private void SetMBDefaultButton(MessageBoxDefaultButton value)
        {
            if (this.Owner != null && this.Owner.InvokeRequired)
            {
                object[] args = new object[] { value };
                this.Owner.Invoke(new Action<MessageBoxDefaultButton>(SetMBDefaultButton), args);
                return;
            }
            // Only stored here; UpdateDefaultButtons reads it when the dialog is shown, so changes
            // after that point have no effect on focus.
            mDefaultButton = value;
        }

        /// <summary>
        /// Gets or sets the options
        /// <remarks>
        /// Thread safe (may be called on any thread)
        /// </remarks>
        /// </summary>
        public MessageBoxOptions MBOptions
        {
            get
            {
                return mOptions;
            }
            set
            {
                SetMBOptions(value);
            }
        }

        private void SetMBOptions(MessageBoxOptions value)
        {
            if (this.Owner != null && this.Owner.InvokeRequired)
            {
                object[] args = new object[] { value };
                this.Owner.Invoke(new Action<MessageBoxOptions>(SetMBOptions), args);
                return;
            }
            mOptions = value;
        }

        /// <summary>
        /// Gets or sets the helpbutton
        /// <remarks>
        /// Thread safe (may be called on any thread)
        /// </remarks>
        /// </summary>
        public bool MBHelpButton
        {
            get
            {
                return mHelpButton;
            }
            set
            {
                SetMBHelpButton(value);
            }
        }

        private void SetMBHelpButton(bool value)
        {
            if (this.Owner != null && this.Owner.InvokeRequired)
            {
                object[] args = new object[] { value };
                this.Owner.Invoke(new Action<bool>(SetMBHelpButton), args);
                return;
            }
            mHelpButton = value;
        }

        /// <summary>
        /// Gets or sets the helpfile path
        /// <remarks>
        /// Thread safe (may be called on any thread)
        /// </remarks>
        /// </summary>
        public string MBHelpFilePath
        {
            get
            {
                return mHelpFilePath;
            }
            set
            {
                SetMBHelpFilePath(value);
            }
        }

        private void SetMBHelpFilePath(string value)
        {
            if (this.Owner != null && this.Owner.InvokeRequired)
            {
                object[] args = new object[] { value };
                this.Owner.Invoke(new Action<string>(SetMBHelpFilePath), args);
                return;
            }
            mHelpFilePath = value;
        }

        /// <summary>
        /// Gets or sets the helpkeyword
        /// <remarks>
        /// Thread safe (may be called on any thread)
        /// </remarks>
        /// </summary>
        public string MBHelpKeyword
        {
            get
            {
                return mHelpKeyword;
            }
            set
            {
                SetMBHelpKeyword(value);
            }
        }

        private void SetMBHelpKeyword(string value)
        {
            if (this.Owner != null && this.Owner.InvokeRequired)
            {
                object[] args = new object[] { value };
                this.Owner.Invoke(new Action<string>(SetMBHelpKeyword), args);
                return;
            }
            mHelpKeyword = value;
        }

        /// <summary>
        /// Gets or sets the helpnavigator
        /// <remarks>
        /// Thread safe (may be called on any thread)
        /// </remarks>
        /// </summary>
        public HelpNavigator MBHelpNavigator
        {
            get
            {
                return mHelpNavigator;
            }
            set
            {
                SetMBHelpNavigator(value);
            }
        }

        private void SetMBHelpNavigator(HelpNavigator value)
        {
            if (this.Owner != null && this.Owner.InvokeRequired)
            {
                object[] args = new object[] { value };
                this.Owner.Invoke(new Action<HelpNavigator>(SetMBHelpNavigator), args);
                return;
            }
            mHelpNavigator = value;
        }

        /// <summary>
        /// Gets or sets a parameter
        /// <remarks>
        /// Thread safe (may be called on any thread)
        /// </remarks>
        /// </summary>
        public object MBParam
        {
            get
            {
                return mParam;
            }
            set
            {
                SetMBParam(value);
            }
        }

        private void SetMBParam(object value)
        {
            if (this.Owner != null && this.Owner.InvokeRequired)
            {
                object[] args = new object[] { value };
                this.Owner.Invoke(new Action<object>(SetMBParam), args);
                return;
            }
            mParam = value;
        }

        /// <summary>
        /// Gets or sets the icon
        /// <remarks>
        /// Thread safe (may be called on any thread)
        /// </remarks>
        /// </summary>
        public MessageBoxIcon MBIcon
        {
            get
            {
                return mIcon;
            }
            set
            {
                SetMBIcon(value);
            }
        }

        private void SetMBIcon(MessageBoxIcon value)
        {
            if (this.Owner != null && this.Owner.InvokeRequired)
            {
                object[] args = new object[] { value };
                this.Owner.Invoke(new Action<MessageBoxIcon>(SetMBIcon), args);
                return;
            }
            mIcon = value;
            // The picture box is refreshed immediately and hidden when the icon is None.
            UpdateIcon();
        }

        /// <summary>
        /// Adds a checkbox to the dialog with the supplied text as label
        /// </summary>
        /// <param name="text">The label of the checkbox</param>
        public void AddCheckBoxSupport(string text)
        {
            // The checkbox becomes visible even when text is null or empty, in which case it is
            // shown with a blank label.
            mCBPrompt.Visible = true;

            if (string.IsNullOrEmpty(text))
            {
                mCBPrompt.Text = string.Empty;
            }
            else
            {
                mCBPrompt.Text = text;
            }
            // Grows the checkbox so the new label fits within the dialog's maximum width.
            UpdateCheckboxText();
        }

        /// <summary>
        /// Gets or sets the checkboxstate
        /// </summary>
        public bool MBCheckBox
        {
            // Reads the live checkbox, so after ShowDialog returns it holds whatever state the
            // user left it in.
            get
            {
                return mCBPrompt.Checked;
            }

            set
            {
                mCBPrompt.Checked = value;
            }
        }

        /// <summary>
        /// Gets or sets the text to show
        /// </summary>
        public string MBText
        {
            get
            {
                // Returns the label text as stored, so any ampersand appears doubled by SetMBText.
                return mTextLabel.Text;
            }
            set
            {
                SetMBText(value);
            }
        }

        private void SetMBText(string value)
        {
            if (this.Owner != null && this.Owner.InvokeRequired)
            {
                object[] args = new object[] { value };
                this.Owner.Invoke(new Action<string>(SetMBText), args);
                return;
            }
            if (value != null)
            {
                // A Label treats a single & as an accelerator marker, so doubling it keeps text
                // such as "Save & Exit" shown literally.
                mTextLabel.Text = value.Replace("&", "&&");
            }
            else
            {
                mTextLabel.Text = value;
            }
            // Runs for null too; the label is then only ever grown, never shrunk.
            UpdateText();
        }

        /// <summary>
        /// Gets or sets the caption
        /// </summary>
        public string MBCaption
        {
            get
            {
                // The caption is the form's own title text.
                return Text;
            }
            set
            {
                SetMBCaption(value);
            }
        }

        private void SetMBCaption(string value)
        {
            if (this.Owner != null && this.Owner.InvokeRequired)
            {
                object[] args = new object[] { value };
                this.Owner.Invoke(new Action<string>(SetMBCaption), args);
                return;
            }
            // Assigning Text on the UI thread updates the window title.
            Text = value;
        }

        /// <summary>
        /// Refreshes all four visual parts from the current property values.
        /// </summary>
        private void UpdateView()
        {
            UpdateButtons();
            UpdateIcon();
            UpdateText();
            UpdateCheckboxText();
        }

        private void UpdateButtons()
        {
            // Each flag is true only for the MessageBoxButtons values that include that button,
            // e.g. YesNoCancel enables Yes, No and Cancel.
            bool okEnabled = MBButtons == MessageBoxButtons.OK || MBButtons == MessageBoxButtons.OKCancel;
            bool abortEnabled = MBButtons == MessageBoxButtons.AbortRetryIgnore;
            bool retryEnabled = MBButtons == MessageBoxButtons.AbortRetryIgnore || MBButtons == MessageBoxButtons.RetryCancel;
            bool ignoreEnabled = MBButtons == MessageBoxButtons.AbortRetryIgnore;
            bool yesEnabled = MBButtons == MessageBoxButtons.YesNo || MBButtons == MessageBoxButtons.YesNoCancel;
            bool noEnabled = MBButtons == MessageBoxButtons.YesNo || MBButtons == MessageBoxButtons.YesNoCancel;
            bool cancelEnabled = MBButtons == MessageBoxButtons.OKCancel || MBButtons == MessageBoxButtons.RetryCancel || MBButtons == MessageBoxButtons.YesNoCancel;
            // Layout of the button table stays suspended while visibility, text and the form width
            // change, and is resumed at the end without forcing a layout.
            mButtonsTableLayoutPanel.SuspendLayout();

            // The inner assignment sets Enabled and yields the same value for Visible, so a hidden
            // button is also disabled.
            mOkButton.Visible = (mOkButton.Enabled = okEnabled);
            mAbortButton.Visible = (mAbortButton.Enabled = abortEnabled);
            mRetryButton.Visible = (mRetryButton.Enabled = retryEnabled);
            mIgnoreButton.Visible = (mIgnoreButton.Enabled = ignoreEnabled);
            mYesButton.Visible = (mYesButton.Enabled = yesEnabled);
            mNoButton.Visible = (mNoButton.Enabled = noEnabled);
            mCancelButton.Visible = (mCancelButton.Enabled = cancelEnabled);
            // Escape maps to the first available of Cancel, No, Ignore, OK: YesNo closes as No,
            // AbortRetryIgnore as Ignore, and OK alone as OK.
            if (cancelEnabled)
            {
                CancelButton = mCancelButton;
            }
            else if (noEnabled)
            {
                CancelButton = mNoButton;
            }
            else if (ignoreEnabled)
            {
                CancelButton = mIgnoreButton;
            }
            else if (okEnabled)
            {
                CancelButton = mOkButton;
            }
            else
            {
                CancelButton = null;
            }
            // Enter maps to the first available of OK, Yes, Abort; RetryCancel matches none, so it
            // has no accept button.
            if (okEnabled)
            {
                AcceptButton = mOkButton;
            }
            else if (yesEnabled)
            {
                AcceptButton = mYesButton;
            }
            else if (abortEnabled)
            {
                AcceptButton = mAbortButton;
            }
            else
            {
                AcceptButton = null;
            }
            // The title-bar close box exists only for the OK-only set; every other set must be
            // closed with one of its buttons.
            ControlBox = MBButtons == MessageBoxButtons.OK;
            // Captions come from LanguageResources with these keys; the & in a key marks the
            // accelerator letter of the English text.
            if (cancelEnabled)
            {
                mCancelButton.Text = LanguageResources.GetString("Cancel");
            }
            if (noEnabled)
            {
                mNoButton.Text = LanguageResources.GetString("&No");
            }
            if (yesEnabled)
            {
                mYesButton.Text = LanguageResources.GetString("&Yes");
            }
            if (abortEnabled)
            {
                mAbortButton.Text = LanguageResources.GetString("&Abort");
            }
            if (retryEnabled)
            {
                mRetryButton.Text = LanguageResources.GetString("&Retry");
            }
            if (ignoreEnabled)
            {
                mIgnoreButton.Text = LanguageResources.GetString("&Ignore");
            }
            if (okEnabled)
            {
                mOkButton.Text = LanguageResources.GetString("OK");
            }
            // Runs after visibility is final, because it sums only the buttons that are visible or
            // enabled.
            UpdateDialogWidth();
            mButtonsTableLayoutPanel.ResumeLayout(false);
        }

        private void UpdateIcon()
        {
            // The MessageBoxIcon aliases (Hand, Stop, Warning, Asterisk) share values with the
            // cases below and land on them; a value outside these cases leaves the current image.
            switch (MBIcon)
            {
                case MessageBoxIcon.Error:
                    mPictureBox.Image = Properties.Resources.Error_32x32_72;
                    break;
                case MessageBoxIcon.Exclamation:
                    mPictureBox.Image = Properties.Resources.Warning_32x32_72;
                    break;
                case MessageBoxIcon.Information:
                    mPictureBox.Image = Properties.Resources.Info_32x32_72;
                    break;
                case MessageBoxIcon.None:
                    mPictureBox.Image = null;
                    break;
                case MessageBoxIcon.Question:
                    mPictureBox.Image = Properties.Resources.Help_32x32_72;
                    break;
            }
            // The picture box is shown and enabled only when an image was picked.
            mPictureBox.Visible = mPictureBox.Enabled = mPictureBox.Image != null;
        }

        private void UpdateText()
        {
            // The wrap width is the maximum form width minus the 32-pixel icon and 40 pixels of
            // margins, e.g. 1152 - 32 - 40 = 1080.
            int maxWidth = this.MaximumSize.Width - mPictureBox.Width - 40 /*margins*/;
            Size size = MeasureString(MBText, maxWidth,
                                                 mTextLabel.Font);
            // The 10 and 15 pixel padding is added to the measured size; the label only grows, so
            // a shorter text keeps the earlier, larger size.
            size.Width = size.Width + 10;
            size.Height = size.Height + 15;
            if (size.Width > mTextLabel.Width)
            {
                mTextLabel.Width = size.Width;
            }
            if (size.Height > mTextLabel.Height)
            {
                mTextLabel.Height = size.Height;
            }
        }

        private void UpdateCheckboxText()
        {
            int maxWidth = this.MaximumSize.Width - mPictureBox.Width - 40;
            Size size = MeasureString(mCBPrompt.Text, maxWidth
                                 , mCBPrompt.Font);
            size.Width = size.Width + 10;
            size.Height = size.Height + 15;
            // The checkbox is widened to the padded text width plus another 20 pixels; like the
            // label it is never shrunk.
            if (size.Width + 20 > mCBPrompt.Width)
            {
                mCBPrompt.Width = size.Width + 20;
            }
            if (size.Height > mCBPrompt.Height)
            {
                mCBPrompt.Height = size.Height;
            }
        }

        private void UpdateDefaultButtons()
        {
            // The index follows the buttons' column order in the table. A default button beyond
            // the visible count leaves focus where it is.
            Button[] buttons = GetVisibleButtons();
            // GetVisibleButtons returns controls in collection order, so sorting by table column
            // yields the on-screen left-to-right order: OK, Yes, No, Cancel, Abort, Retry, Ignore.
            // For example, YesNoCancel with Button2 focuses No.
            Array.Sort(buttons, (a, b) => mButtonsTableLayoutPanel.GetColumn(a).CompareTo(mButtonsTableLayoutPanel.GetColumn(b)));

            switch (MBDefaultButton)
            {
                case MessageBoxDefaultButton.Button1:
                    {
                        if (buttons.Length >= 1)
                        {
                            buttons[0].Focus();
                        }
                        break;
                    }
                case MessageBoxDefaultButton.Button2:
                    {
                        if (buttons.Length >= 2)
                        {
                            buttons[1].Focus();
                        }
                        break;
                    }
                case MessageBoxDefaultButton.Button3:
                    {
                        if (buttons.Length >= 3)
                        {
                            buttons[2].Focus();
                        }
                        break;
                    }
            }
        }

        private void UpdateDialogWidth()
        {
            try
            {
                SuspendLayout();

                mButtonsPanel.SuspendLayout();

                // Starts at 10 pixels and adds each shown button's width plus horizontal margin,
                // e.g. three 75-pixel buttons with 3-pixel margins on each side give 10 + 3 * 81 =
                // 253.
                int buttonsWidth = 10;

                // Every control in the button table is a Button, so the cast in foreach holds for
                // this table.
                foreach (Button btn in mButtonsTableLayoutPanel.Controls)
                {
                    if (btn.Visible || btn.Enabled)
                    {
                        buttonsWidth += btn.Width + btn.Margin.Horizontal;
                    }
                }

                // The form is only widened to buttonsWidth, never narrowed; the addition sets
                // Width to exactly buttonsWidth.
                if (buttonsWidth > Width)
                {
                    Width += (buttonsWidth - Width);
                }
            }
            finally
            {
                // Layout is resumed in finally so a failure while measuring cannot leave the form
                // or the button panel suspended.
                mButtonsPanel.ResumeLayout(true);
                ResumeLayout(true);
            }
        }

        /// <summary>
        /// Order follows the table's Controls collection, which is the order the buttons were added
        /// in InitializeComponent, not their column order.
        /// </summary>
        private Button[] GetVisibleButtons()
        {
            List<Button> visibleButtons = new List<Button>();

            foreach (Control c in mButtonsTableLayoutPanel.Controls)
            {
                Button button = c as Button;

                if (button != null && button.Visible)
                {
                    visibleButtons.Add(button);
                }
            }
            return visibleButtons.ToArray();
        }

        /// <summary>
        /// Builds four separator-framed blocks: caption, message text, then the visible button
        /// captions joined by spaces, each line ending in CRLF.
        /// </summary>
        private void CopyMessageToClipboard()
        {
            System.Text.StringBuilder text = new System.Text.StringBuilder(ClipboardSeparator);
            text.Append("\r\n");
            text.Append(MBCaption);
            text.Append("\r\n");
            text.Append(ClipboardSeparator);
            text.Append("\r\n");
            text.Append(MBText);
            text.Append("\r\n");
            text.Append(ClipboardSeparator);
            text.Append("\r\n");

            foreach (Button b in GetVisibleButtons())
            {
                // Trim removes only leading and trailing ampersands, so "&Yes" becomes "Yes" while
                // an ampersand inside a caption stays.
                text.Append(b.Text.Trim(new [] {'&'}));//remove accelerator
                text.Append(" ");
            }

            text.Append("\r\n");
            text.Append(ClipboardSeparator);
            // The assembled text goes to the clipboard through ClipboardWrapper as Unicode text.
            ClipboardWrapper.SetText(text.ToString(), TextDataFormat.UnicodeText);
        }

        /// <summary>
        /// Measures with word wrapping at maxWidth using the label's graphics, then rounds each
        /// dimension up, e.g. 120.2 x 14.1 becomes 121 x 15.
        /// </summary>
        private Size MeasureString(string str, int maxWidth, Font font)
        {
            SizeF sizeF = SizeF.Empty;

            // The Graphics object holds a device context, so it is disposed as soon as measuring
            // is done.
            using (Graphics g = this.mTextLabel.CreateGraphics())
            {
                sizeF = g.MeasureString(str, font, maxWidth);
            }
            return new Size((int)Math.Ceiling(sizeF.Width), (int)Math.Ceiling(sizeF.Height));
        }

        /// <summary>
        /// See Control.OnKeyDown
        /// </summary>
        /// <param name="e"></param>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            try
            {
                // KeyPreview is on, so Ctrl+C reaches the form even while a button has focus.
                if (e.Control && e.KeyCode == Keys.C)
                {
                    CopyMessageToClipboard();
                }
            }
            finally
            {
                // The base handler runs in finally so key events still propagate if copying
                // throws.
                base.OnKeyDown(e);
            }
        }

        /// <summary>
        /// See Controls.OnShown
        /// </summary>
        /// <param name="e"></param>
        protected override void OnShown(EventArgs e)
        {
            try
            {
                UpdateDefaultButtons();
                // Focus can only move once the form is visible, which is why default-button
                // handling waits for OnShown; the icon value is passed straight to MessageBeep as
                // the sound type, so None gives 0.
                User32.MessageBeep((uint)MBIcon);
            }
            finally
            {
                // Shown subscribers are notified even if focusing or the beep fails.
                base.OnShown(e);
            }
        }

        #region OnClick

        /// <summary>
        /// Each click handler sets the DialogResult that ShowDialog returns and then closes the
        /// form.
        /// </summary>
        private void OnOkClick(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
            Close();
        }

        private void OnIgnoreClick(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Ignore;
            Close();
        }

        private void OnRetryClick(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Retry;
            Close();
        }

        private void OnAbortClick(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Abort;
            Close();
        }

        private void OnYesClick(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Yes;
            Close();
        }

        private void OnNoClick(object sender, EventArgs e)
        {
            DialogResult = DialogResult.No;
            Close();
        }

        private void OnCancelClick(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        #endregion

        /// <summary>
        /// Overloaded showdialog to make sure that the form is shown on the correct thread
        /// </summary>
        /// <param name="owner">The owner control</param>
        /// <returns>A DialogResult</returns>
        public DialogResult ShowDialog(IWin32Window owner)
        {
            // Passes the owner only when it is a Control whose handle belongs to the calling
            // thread; any other owner, a non-Control window or a cross-thread call falls back to
            // the parameterless ShowDialog. Because this method hides rather than overrides
            // Form.ShowDialog, it runs only when called through a MessageBoxDialog reference.
            if (owner != null)
            {
                Control control = owner as Control;

                if (control != null && !control.InvokeRequired)
                {
                    return base.ShowDialog(owner);
                }
            }
            return base.ShowDialog();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components is never assigned in this class, so this branch runs only if other code
            // fills it.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// MessageBoxDialogs InitializeComponent
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MessageBoxDialog));
            mContentPanel = new TableLayoutPanel();
            mPictureBox = new PictureBox();
            mTextLabel = new Label();
            mCBPrompt = new CheckBox();
            mButtonsPanel = new ButtonsPanel();
            mButtonsTableLayoutPanel = new TableLayoutPanel();
            mCancelButton = new Button();
            mRetryButton = new Button();
            mOkButton = new Button();
            mYesButton = new Button();
            mNoButton = new Button();
            mIgnoreButton = new Button();
            mAbortButton = new Button();
            mContentPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(mPictureBox)).BeginInit();
            mButtonsPanel.SuspendLayout();
            mButtonsTableLayoutPanel.SuspendLayout();
            SuspendLayout();
            // 
            // mContentPanel
            // 
            mContentPanel.AutoSize = true;
            mContentPanel.BackColor = Color.Transparent;
            mContentPanel.ColumnCount = 6;
            mContentPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 7F));
            mContentPanel.ColumnStyles.Add(new ColumnStyle());
            mContentPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 7F));
            mContentPanel.ColumnStyles.Add(new ColumnStyle());
            mContentPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 7F));
            mContentPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            mContentPanel.Controls.Add(mPictureBox, 1, 1);
            mContentPanel.Controls.Add(mTextLabel, 3, 1);
            mContentPanel.Controls.Add(mCBPrompt, 1, 3);
            mContentPanel.Dock = DockStyle.Fill;
            mContentPanel.Location = new Point(0, 0);
            mContentPanel.Name = "mContentPanel";
            mContentPanel.RowCount = 5;
            mContentPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 7F));
            mContentPanel.RowStyles.Add(new RowStyle());
            mContentPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 7F));
            mContentPanel.RowStyles.Add(new RowStyle());
            mContentPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 7F));
            mContentPanel.Size = new Size(144, 45);
            mContentPanel.TabIndex = 0;
            // 
            // mPictureBox
            // 
            mPictureBox.Dock = DockStyle.Top;
            mPictureBox.Image = Properties.Resources.Info_32x32_72;
            mPictureBox.Location = new Point(10, 10);
            mPictureBox.MaximumSize = new Size(32, 32);
            mPictureBox.MinimumSize = new Size(32, 32);
            mPictureBox.Name = "mPictureBox";
            mPictureBox.Size = new Size(32, 32);
            mPictureBox.SizeMode = PictureBoxSizeMode.AutoSize;
            mPictureBox.TabIndex = 0;
            mPictureBox.TabStop = false;
            // 
            // mTextLabel
            // 
            mTextLabel.Dock = DockStyle.Fill;
            mTextLabel.Font = new Font("Tahoma", 9F, FontStyle.Regular, GraphicsUnit.Point, ((Byte)(238)));
            mTextLabel.Location = new Point(52, 7);
            mTextLabel.Margin = new Padding(0);
            mTextLabel.Name = "mTextLabel";
            mTextLabel.Size = new Size(61, 38);
            mTextLabel.TabIndex = 0;
            mTextLabel.Text = "Text";
            mTextLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // mCBPrompt
            // 
            mContentPanel.SetColumnSpan(mCBPrompt, 3);
            mCBPrompt.Location = new Point(27, 75);
            mCBPrompt.Margin = new Padding(20, 23, 3, 3);
            mCBPrompt.Name = "mCBPrompt";
            mCBPrompt.Size = new Size(83, 17);
            mCBPrompt.TabIndex = 1;
            mCBPrompt.Text = "prompt text";
            mCBPrompt.UseVisualStyleBackColor = true;
            mCBPrompt.Visible = false;
            // 
            // mButtonsPanel
            // 
            mButtonsPanel.BackColor = SystemColors.Control;
            mButtonsPanel.Controls.Add(mButtonsTableLayoutPanel);
            mButtonsPanel.Dock = DockStyle.Bottom;
            mButtonsPanel.Location = new Point(0, 45);
            mButtonsPanel.Margin = new Padding(0);
            mButtonsPanel.Name = "mButtonsPanel";
            mButtonsPanel.Padding = new Padding(1);
            mButtonsPanel.Size = new Size(144, 36);
            mButtonsPanel.TabIndex = 1;
            // 
            // mButtonsTableLayoutPanel
            // 
            mButtonsTableLayoutPanel.ColumnCount = 10;
            mButtonsTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            mButtonsTableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            mButtonsTableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            mButtonsTableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            mButtonsTableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            mButtonsTableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            mButtonsTableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            mButtonsTableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            mButtonsTableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            mButtonsTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            mButtonsTableLayoutPanel.Controls.Add(mCancelButton, 4, 0);
            mButtonsTableLayoutPanel.Controls.Add(mRetryButton, 7, 0);
            mButtonsTableLayoutPanel.Controls.Add(mOkButton, 1, 0);
            mButtonsTableLayoutPanel.Controls.Add(mYesButton, 2, 0);
            mButtonsTableLayoutPanel.Controls.Add(mNoButton, 3, 0);
            mButtonsTableLayoutPanel.Controls.Add(mIgnoreButton, 8, 0);
            mButtonsTableLayoutPanel.Controls.Add(mAbortButton, 6, 0);
            mButtonsTableLayoutPanel.Dock = DockStyle.Fill;
            mButtonsTableLayoutPanel.Location = new Point(1, 1);
            mButtonsTableLayoutPanel.Name = "mButtonsTableLayoutPanel";
            mButtonsTableLayoutPanel.RowCount = 1;
            mButtonsTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            mButtonsTableLayoutPanel.Size = new Size(142, 34);
            mButtonsTableLayoutPanel.TabIndex = 0;
            // 
            // mCancelButton
            // 
            mCancelButton.Anchor = AnchorStyles.None;
            mCancelButton.Enabled = false;
            mCancelButton.Location = new Point(34, 4);
            mCancelButton.Name = "mCancelButton";
            mCancelButton.Size = new Size(75, 25);
            mCancelButton.TabIndex = 3;
            mCancelButton.Text = "Cancel";
            mCancelButton.UseVisualStyleBackColor = true;
            mCancelButton.Visible = false;
            mCancelButton.Click += OnCancelClick;
            // 
            // mRetryButton
            // 
            mRetryButton.Anchor = AnchorStyles.None;
            mRetryButton.Enabled = false;
            mRetryButton.Location = new Point(196, 4);
            mRetryButton.Name = "mRetryButton";
            mRetryButton.Size = new Size(75, 25);
            mRetryButton.TabIndex = 5;
            mRetryButton.Text = "&Retry";
            mRetryButton.UseVisualStyleBackColor = true;
            mRetryButton.Visible = false;
            mRetryButton.Click += OnRetryClick;
            // 
            // mOkButton
            // 
            mOkButton.Anchor = AnchorStyles.None;
            mOkButton.Enabled = false;
            mOkButton.Location = new Point(-209, 4);
            mOkButton.Name = "mOkButton";
            mOkButton.Size = new Size(75, 25);
            mOkButton.TabIndex = 0;
            mOkButton.Text = "OK";
            mOkButton.UseVisualStyleBackColor = true;
            mOkButton.Visible = false;
            mOkButton.Click += OnOkClick;
            // 
            // mYesButton
            // 
            mYesButton.Anchor = AnchorStyles.None;
            mYesButton.Enabled = false;
            mYesButton.Location = new Point(-128, 4);
            mYesButton.Name = "mYesButton";
            mYesButton.Size = new Size(75, 25);
            mYesButton.TabIndex = 1;
            mYesButton.Text = "&Yes";
            mYesButton.UseVisualStyleBackColor = true;
            mYesButton.Visible = false;
            mYesButton.Click += OnYesClick;
            // 
            // mNoButton
            // 
            mNoButton.Anchor = AnchorStyles.None;
            mNoButton.Enabled = false;
            mNoButton.Location = new Point(-47, 4);
            mNoButton.Name = "mNoButton";
            mNoButton.Size = new Size(75, 25);
            mNoButton.TabIndex = 2;
            mNoButton.Text = "&No";
            mNoButton.UseVisualStyleBackColor = true;
            mNoButton.Visible = false;
            mNoButton.Click += OnNoClick;
            // 
            // mIgnoreButton
            // 
            mIgnoreButton.Anchor = AnchorStyles.None;
            mIgnoreButton.Enabled = false;
            mIgnoreButton.Location = new Point(277, 4);
            mIgnoreButton.Name = "mIgnoreButton";
            mIgnoreButton.Size = new Size(75, 25);
            mIgnoreButton.TabIndex = 6;
            mIgnoreButton.Text = "&Ignore";
            mIgnoreButton.UseVisualStyleBackColor = true;
            mIgnoreButton.Visible = false;
            mIgnoreButton.Click += OnIgnoreClick;
            // 
            // mAbortButton
            // 
            mAbortButton.Anchor = AnchorStyles.None;
            mAbortButton.Enabled = false;
            mAbortButton.Location = new Point(115, 4);
            mAbortButton.Name = "mAbortButton";
            mAbortButton.Size = new Size(75, 25);
            mAbortButton.TabIndex = 4;
            mAbortButton.Text = "&Abort";
            mAbortButton.UseVisualStyleBackColor = true;
            mAbortButton.Visible = false;
            mAbortButton.Click += OnAbortClick;
            // 
            // MessageBoxDialog
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            AutoSize = true;
            BackColor = Color.White;
            ClientSize = new Size(144, 81);
            Controls.Add(mContentPanel);
            Controls.Add(mButtonsPanel);
            Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((Byte)(238)));
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Icon = Properties.Resources.studioIcon;
            KeyPreview = true;
            MaximizeBox = false;
            MinimizeBox = false;
            MinimumSize = new Size(150, 110);
            Name = "MessageBoxDialog";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Studio Message Box";
            mContentPanel.ResumeLayout(false);
            mContentPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(mPictureBox)).EndInit();
            mButtonsPanel.ResumeLayout(false);
            mButtonsTableLayoutPanel.ResumeLayout(false);
            ResumeLayout(false);
            PerformLayout();
        }

        /// <summary>
        /// mContentPanel is a 6x5 grid whose odd-indexed rows and columns hold content and whose
        /// others are 7-pixel spacers: the icon sits at column 1, the text at column 3 and the
        /// checkbox spans columns 1 to 3 of the second content row.
        /// </summary>
        private TableLayoutPanel mContentPanel;
        private ButtonsPanel mButtonsPanel;

        private Button mCancelButton;
        private Button mNoButton;
        private Button mYesButton;
        private Button mAbortButton;
        private Button mRetryButton;
        private Button mIgnoreButton;
        private Button mOkButton;
        private PictureBox mPictureBox;
        private Label mTextLabel;
        /// <summary>
        /// Columns 1 to 8 hold the buttons (column 5 stays empty) between two 50% columns, which
        /// centers whichever buttons are visible.
        /// </summary>
        private TableLayoutPanel mButtonsTableLayoutPanel;
        private CheckBox mCBPrompt;
        #endregion
    }
}
