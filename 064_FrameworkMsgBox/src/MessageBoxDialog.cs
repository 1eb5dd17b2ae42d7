/*
 * A modal WinForms message box that stands in for the standard one. The Create factories pick an
 * owner: the given Form, or else the first open form. When that owner needs invoking, they
 * re-enter themselves on its thread, and every MB property setter marshals through Owner.Invoke in
 * the same way. Setting the buttons, icon or text rebuilds the visible buttons, their
 * Accept/Cancel mapping, the picture and the label size right away. The default-button focus and
 * the beep wait for OnShown. Ctrl+C copies caption, text and button labels to the clipboard, and
 * each button click sets DialogResult and closes the form.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using Melrovex.Common;
using Melrovex.Win32.Interop;
using Framework.MsgBox.Properties;

namespace Framework.MsgBox
{
    internal class MessageBoxDialog : Form
    {
        /// <summary>
        /// Written three times by CopyMessageToClipboard, around the caption, the text and the
        /// button list.
        /// </summary>
        private const string ClipboardSeparator = "---------------------------";

        /// <summary>
        /// Read by UpdateButtons through MBButtons, so changing it anywhere but SetMBButtons leaves
        /// the visible buttons stale.
        /// </summary>
        private MessageBoxButtons mButtons;
        private MessageBoxDefaultButton mDefaultButton;
        /// <summary>
        /// Also cast to uint in OnShown and passed to MessageBeep, so the icon picks both the
        /// picture and the sound.
        /// </summary>
        private MessageBoxIcon mIcon;
        private MessageBoxOptions mOptions;
        private bool mHelpButton;
        private string mHelpFilePath;
        private string mHelpKeyword;
        private object mParam;
        private HelpNavigator mHelpNavigator;

        /// <summary>
        /// Passes a null owner, so the first open form, if there is one, becomes owner.
        /// </summary>
        public static MessageBoxDialog Create()
        {
            return Create(null);
        }
        public static MessageBoxDialog Create(IWin32Window owner)
        {
            Form ownerForm = owner as Form;
            if (ownerForm == null)
            {
                // Without a usable Form owner, the first open form is borrowed as owner and for
                // thread marshalling. When no form is open, the dialog is built on the calling thread.
                ownerForm = (Application.OpenForms.Count > 0 ? Application.OpenForms[0] : null);
            }
            // Invoke runs Create on the owner's thread; in that nested call InvokeRequired is
            // false, so it goes on to construct the dialog there.
            if (ownerForm != null && ownerForm.InvokeRequired)
            {
                // Control.Invoke returns object, so the dialog built on the other thread is cast
                // back here.
                return (MessageBoxDialog)ownerForm.Invoke(new CreateDelegate(MessageBoxDialog.Create), ownerForm);
            }
            return new MessageBoxDialog(ownerForm);
        }
        /// <summary>
        /// The object initializer runs after the constructor, so these values replace what
        /// InitializeDefaults set. For example, buttons = YesNo makes UpdateButtons run a second
        /// time. MBHelpButton and MBHelpKeyword are not set here and keep false and null.
        /// </summary>
        public static MessageBoxDialog Create(IWin32Window owner, string text, string caption, MessageBoxButtons buttons,
                                              MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, MessageBoxOptions options,
                                              string helpFilePath, HelpNavigator navigator, object param)
        {
            Form ownerForm = owner as Form;
            if (ownerForm == null)
            {
                ownerForm = (Application.OpenForms.Count > 0 ? Application.OpenForms[0] : null);
            }
            if (ownerForm != null && ownerForm.InvokeRequired)
            {
                // Arguments are passed in the order of CreateWithParamsDelegate, so a change to
                // this signature needs the same change to that delegate.
                return (MessageBoxDialog)ownerForm.Invoke(new CreateWithParamsDelegate(MessageBoxDialog.Create), 
                    ownerForm, text, caption, buttons, icon, defaultButton, options, helpFilePath, navigator, param);
            }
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
        /// ownerForm is assigned to Owner here, so the setters' Owner checks marshal calls made
        /// from other threads onto the owner's thread.
        /// </summary>
        private MessageBoxDialog(Form ownerForm)
        {
            Owner = ownerForm;
            // CacheText makes the form keep its own copy of Text instead of reading it back from
            // the window handle.
            SetStyle(ControlStyles.CacheText, true);
            InitializeComponent();
            // Must follow InitializeComponent, because the setters it calls write to the label,
            // picture box and buttons created there.
            InitializeDefaults();
        }
        private void InitializeDefaults()
        {
            // Caps the dialog at 60% of the working area's width and 90% of its height. On a
            // 1920×1040 working area that gives 1152×936. MaximumSize is set before MBText so that
            // UpdateText wraps at this cap.
            int maxWidth = (int)(SystemInformation.WorkingArea.Width * 0.6);
            int maxHeight = (int)(SystemInformation.WorkingArea.Height * 0.9);
            MaximumSize = new Size(maxWidth, maxHeight);
            MBDefaultButton = MessageBoxDefaultButton.Button1;
            MBButtons = MessageBoxButtons.OK;
            MBIcon = MessageBoxIcon.None;
            MBText = "Welcome";
            MBCaption = "Studio Message Box";
        }

        public MessageBoxButtons MBButtons
        {
            get { return mButtons; }
            set { SetMBButtons(value); }
        }
        /// <summary>
        /// Without an owner, or on the owner's thread, the value is stored and applied at once;
        /// otherwise the call is repeated on the owner's thread and this one returns.
        /// </summary>
        private void SetMBButtons(MessageBoxButtons value)
        {
            if (Owner != null && Owner.InvokeRequired)
            {
                Owner.Invoke(new Action<MessageBoxButtons>(SetMBButtons), value);
                return;
            }
            mButtons = value;
            UpdateButtons();
        }
        public MessageBoxDefaultButton MBDefaultButton
        {
            get { return mDefaultButton; }
            set { SetMBDefaultButton(value); }
        }
        /// <summary>
        /// Only stored; UpdateDefaultButtons applies it when the dialog is shown.
        /// </summary>
        private void SetMBDefaultButton(MessageBoxDefaultButton value)
        {
            if (Owner != null && Owner.InvokeRequired)
            {
                Owner.Invoke(new Action<MessageBoxDefaultButton>(SetMBDefaultButton), value);
                return;
            }
            mDefaultButton = value;
        }
        public MessageBoxOptions MBOptions
        {
            get { return mOptions; }
            set { SetMBOptions(value); }
        }
        private void SetMBOptions(MessageBoxOptions value)
        {
            if (Owner != null && Owner.InvokeRequired)
            {
                Owner.Invoke(new Action<MessageBoxOptions>(SetMBOptions), value);
                return;
            }
            mOptions = value;
        }
        public bool MBHelpButton
        {
            get { return mHelpButton; }
            set { SetMBHelpButton(value); }
        }
        private void SetMBHelpButton(bool value)
        {
            if (Owner != null && Owner.InvokeRequired)
            {
                Owner.Invoke(new Action<bool>(SetMBHelpButton), value);
                return;
            }
            mHelpButton = value;
        }
        public string MBHelpFilePath
        {
            get { return mHelpFilePath; }
            set { SetMBHelpFilePath(value); }
        }
        private void SetMBHelpFilePath(string value)
        {
            if (Owner != null && Owner.InvokeRequired)
            {
                Owner.Invoke(new Action<string>(SetMBHelpFilePath), value);
                return;
            }
            mHelpFilePath = value;
        }

        public string MBHelpKeyword
        {
            get { return mHelpKeyword; }
            set { SetMBHelpKeyword(value); }
        }
        private void SetMBHelpKeyword(string value)
        {
            if (Owner != null && Owner.InvokeRequired)
            {
                Owner.Invoke(new Action<string>(SetMBHelpKeyword), value);
                return;
            }
            mHelpKeyword = value;
        }

        public HelpNavigator MBHelpNavigator
        {
            get { return mHelpNavigator; }
            set { SetMBHelpNavigator(value); }
        }
        private void SetMBHelpNavigator(HelpNavigator value)
        {
            if (Owner != null && Owner.InvokeRequired)
            {
                Owner.Invoke(new Action<HelpNavigator>(SetMBHelpNavigator), value);
                return;
            }
            mHelpNavigator = value;
        }

        public object MBParam
        {
            get { return mParam; }
            set { SetMBParam(value); }
        }
        private void SetMBParam(object value)
        {
            if (Owner != null && Owner.InvokeRequired)
            {
                Owner.Invoke(new Action<object>(SetMBParam), value);
                return;
            }
            mParam = value;
        }
        public MessageBoxIcon MBIcon
        {
            get { return mIcon; }
            set { SetMBIcon(value); }
        }
        private void SetMBIcon(MessageBoxIcon value)
        {
            if (Owner != null && Owner.InvokeRequired)
            {
                Owner.Invoke(new Action<MessageBoxIcon>(SetMBIcon), value);
                return;
            }
            mIcon = value;
            UpdateIcon();
        }

        /// <summary>
        /// Unlike the MB setters, this does not go through Owner.Invoke, so it must be called on
        /// the dialog's thread. Null or empty text still shows the check box, with no label.
        /// </summary>
        public void AddCheckBoxSupport(string text)
        {
            mCBPrompt.Visible = true;
            if (string.IsNullOrEmpty(text)) mCBPrompt.Text = string.Empty;
            else mCBPrompt.Text = text;
            UpdateCheckboxText();
        }
        /// <summary>
        /// Can be read after ShowDialog returns to learn the user's choice.
        /// </summary>
        public bool MBCheckBox
        {
            get { return mCBPrompt.Checked; }
            set { mCBPrompt.Checked = value; }
        }

        public string MBText
        {
            get { return mTextLabel.Text; }
            set { SetMBText(value); }
        }
        private void SetMBText(string value)
        {
            if (Owner != null && Owner.InvokeRequired)
            {
                Owner.Invoke(new Action<string>(SetMBText), value);
                return;
            }
            if (value != null)
            {
                // A lone & in a Label marks a mnemonic, so it is doubled to show literally: "A &
                // B" is stored as "A && B". The getter returns the doubled form, so reading MBText
                // and setting it again doubles it again, and the clipboard copy holds "&&".
                mTextLabel.Text = value.Replace("&", "&&"); // for multiple file paths
            }
            else
            {
                mTextLabel.Text = value;
            }
            UpdateText();
        }

        public string MBCaption
        {
            // The caption is the form's own title text.
            get { return Text; }
            set { SetMBCaption(value); }
        }
        private void SetMBCaption(string value)
        {
            if (Owner != null && Owner.InvokeRequired)
            {
                Owner.Invoke(new Action<string>(SetMBCaption), value);
                return;
            }
            Text = value;
        }

        /// <summary>
        /// Reapplies buttons, icon, label size and check box size from the current state, in that
        /// order.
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
            // Example: YesNoCancel makes Yes, No and Cancel visible and hides the rest.
            bool okVisible = (MBButtons == MessageBoxButtons.OK || MBButtons == MessageBoxButtons.OKCancel);
            bool abortVisible = (MBButtons == MessageBoxButtons.AbortRetryIgnore);
            bool retryVisible = (MBButtons == MessageBoxButtons.AbortRetryIgnore || MBButtons == MessageBoxButtons.RetryCancel);
            bool ignoreVisible = (MBButtons == MessageBoxButtons.AbortRetryIgnore);
            bool yesVisible = (MBButtons == MessageBoxButtons.YesNo || MBButtons == MessageBoxButtons.YesNoCancel);
            bool noVisible = (MBButtons == MessageBoxButtons.YesNo || MBButtons == MessageBoxButtons.YesNoCancel);
            bool cancelVisible = (MBButtons == MessageBoxButtons.OKCancel || MBButtons == MessageBoxButtons.RetryCancel || MBButtons == MessageBoxButtons.YesNoCancel);

            mButtonsTableLayoutPanel.SuspendLayout();

            // Enabled is kept equal to Visible because UpdateDialogWidth counts a button when
            // either is true. Before the form is shown, Visible reads false for every child.
            mOkButton.Visible = mOkButton.Enabled = okVisible;
            mAbortButton.Visible = mAbortButton.Enabled = abortVisible;
            mRetryButton.Visible = mRetryButton.Enabled = retryVisible;
            mIgnoreButton.Visible = mIgnoreButton.Enabled = ignoreVisible;
            mYesButton.Visible = mYesButton.Enabled = yesVisible;
            mNoButton.Visible = mNoButton.Enabled = noVisible;
            mCancelButton.Visible = mCancelButton.Enabled = cancelVisible;

            // Escape maps to the most negative visible choice. YesNo maps it to No, and
            // AbortRetryIgnore maps it to Ignore.
            if (cancelVisible) CancelButton = mCancelButton;
            else if (noVisible) CancelButton = mNoButton;
            else if (ignoreVisible) CancelButton = mIgnoreButton;
            else if (okVisible) CancelButton = mOkButton;
            else CancelButton = null;

            // Enter maps to OK, Yes or Abort. RetryCancel matches none of them and leaves no
            // accept button.
            if (okVisible) AcceptButton = mOkButton;
            else if (yesVisible) AcceptButton = mYesButton;
            else if (abortVisible) AcceptButton = mAbortButton;
            else AcceptButton = null;

            // The title bar close box is shown only when OK is the sole button.
            ControlBox = (MBButtons == MessageBoxButtons.OK);

            // Only visible buttons get a localized label; hidden ones keep their earlier text.
            if (cancelVisible) mCancelButton.Text = Melrovex.Globalization.LanguageResources.GetString("Cancel");
            if (noVisible) mNoButton.Text = Melrovex.Globalization.LanguageResources.GetString("&No");
            if (yesVisible) mYesButton.Text = Melrovex.Globalization.LanguageResources.GetString("&Yes");
            if (abortVisible) mAbortButton.Text = Melrovex.Globalization.LanguageResources.GetString("&Abort");
            if (retryVisible) mRetryButton.Text = Melrovex.Globalization.LanguageResources.GetString("&Retry");
            if (ignoreVisible) mIgnoreButton.Text = Melrovex.Globalization.LanguageResources.GetString("&Ignore");
            if (okVisible) mOkButton.Text = Melrovex.Globalization.LanguageResources.GetString("OK");

            // Runs while the button table is suspended, so the new width is in place before the
            // table lays out again.
            UpdateDialogWidth();

            mButtonsTableLayoutPanel.ResumeLayout(false);
        }
        /// <summary>
        /// Asterisk, Exclamation, Hand and Stop share values with Information, Warning and Error,
        /// so they reach those cases. Any other value leaves the previous image.
        /// </summary>
        private void UpdateIcon()
        {
            switch (MBIcon)
            {
                case MessageBoxIcon.Error:
                    mPictureBox.Image = Resources.Error_32x32_72;
                    break;
                case MessageBoxIcon.Information:
                    mPictureBox.Image = Resources.Info_32x32_72;
                    break;
                case MessageBoxIcon.None:
                    mPictureBox.Image = null;
                    break;
                case MessageBoxIcon.Question:
                    mPictureBox.Image = Resources.Help_32x32_72;
                    break;
                case MessageBoxIcon.Warning:
                    mPictureBox.Image = Resources.Warning_32x32_72;
                    break;
            }
            // The picture box is hidden whenever no image is set.
            mPictureBox.Visible = mPictureBox.Enabled = (mPictureBox.Image != null);
        }

        /// <summary>
        /// Wrap width is MaximumSize.Width minus the 32-pixel picture and 40 more; a 1152 cap gives
        /// 1080. Measured size is padded by 10×15, and the label only ever grows, so a shorter
        /// later text keeps the larger size.
        /// </summary>
        private void UpdateText()
        {
            int xMaxWidth = MaximumSize.Width - mPictureBox.Width - 40;
            Size sText = MeasureString(MBText, xMaxWidth, mTextLabel.Font);
            sText.Width = sText.Width + 10;
            sText.Height = sText.Height + 15;
            if (sText.Width > mTextLabel.Width) mTextLabel.Width = sText.Width;
            if (sText.Height > mTextLabel.Height) mTextLabel.Height = sText.Height;
        }

        /// <summary>
        /// Same wrap width as UpdateText. The check box width gets 20 more pixels on top of the
        /// text padding, and like the label it never shrinks.
        /// </summary>
        private void UpdateCheckboxText()
        {
            int xMaxWidth = MaximumSize.Width - mPictureBox.Width - 40;
            Size sText = MeasureString(mCBPrompt.Text, xMaxWidth, mCBPrompt.Font);
            sText.Width = sText.Width + 10;
            sText.Height = sText.Height + 15;
            if ((sText.Width + 20) > mCBPrompt.Width) mCBPrompt.Width = sText.Width + 20;
            if (sText.Height > mCBPrompt.Height) mCBPrompt.Height = sText.Height;
        }
        private void UpdateDefaultButtons()
        {
            // Button1 to Button3 index the visible buttons in their column order in the table.
            // If that index does not exist, focus is left as it is.
            Button[] buttons = GetVisibleButtons();
            // Controls are held in the order they were added (Cancel first), so sorting by column
            // gives left-to-right order. For YesNoCancel, Button2 is then No.
            Array.Sort(buttons, (a, b) => mButtonsTableLayoutPanel.GetColumn(a).CompareTo(mButtonsTableLayoutPanel.GetColumn(b)));
            switch (MBDefaultButton)
            {
                case MessageBoxDefaultButton.Button1:
                    if (buttons.Length > 0) buttons[0].Focus();
                    break;
                case MessageBoxDefaultButton.Button2:
                    if (buttons.Length > 1) buttons[1].Focus();
                    break;
                case MessageBoxDefaultButton.Button3:
                    if (buttons.Length > 2) buttons[2].Focus();
                    break;
            }
        }

        /// <summary>
        /// Width = 10 plus each counted button's width and horizontal margin. Three 75-pixel
        /// buttons with 3-pixel side margins give 10 + 3×81 = 253. The form only widens, to exactly
        /// that sum.
        /// </summary>
        private void UpdateDialogWidth()
        {
            try
            {
                this.SuspendLayout();
                this.mButtonsPanel.SuspendLayout();
                int xSumWidth = 10;
                foreach (Button ctrl in mButtonsTableLayoutPanel.Controls)
                {
                    if (ctrl.Visible || ctrl.Enabled) xSumWidth = xSumWidth + ctrl.Width + ctrl.Margin.Horizontal;
                }
                if (xSumWidth > this.Width)
                    this.Width = this.Width + (xSumWidth - this.Width);
            }
            finally
            {
                // ResumeLayout(true) forces an immediate layout pass with the new width.
                this.mButtonsPanel.ResumeLayout(true);
                this.ResumeLayout(true);
            }
        }

        private Button[] GetVisibleButtons()
        {
            List<Button> buttons = new List<Button>();
            foreach (Control ctrl in mButtonsTableLayoutPanel.Controls)
            {
                Button btn = ctrl as Button;
                if (btn != null)
                {
                    if (btn.Visible) buttons.Add(btn);
                }
            }
            return buttons.ToArray();
        }
        private void CopyMessageToClipboard()
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder(ClipboardSeparator);
            sb.Append("\r\n");
            sb.Append(this.MBCaption);
            sb.Append("\r\n");
            sb.Append(ClipboardSeparator);
            sb.Append("\r\n");
            sb.Append(this.MBText);
            sb.Append("\r\n");
            sb.Append(ClipboardSeparator);
            sb.Append("\r\n");
            foreach (Button button in GetVisibleButtons())
            {
                // Trim removes only leading and trailing ampersands, so "&Yes" becomes "Yes".
                // Buttons come in Controls order, not column order: YesNoCancel lists "Cancel Yes
                // No".
                sb.Append(button.Text.Trim(new char[] { '&' }));
                sb.Append(" ");
            }
            sb.Append("\r\n");
            sb.Append(ClipboardSeparator);

            ClipboardWrapper.SetText(sb.ToString(), TextDataFormat.UnicodeText);
        }
        /// <summary>
        /// Uses the label's Graphics whatever font is passed, and wraps at maxWidth. Each dimension
        /// is rounded up, so 100.2 becomes 101.
        /// </summary>
        private Size MeasureString(string str, int maxWidth, Font font)
        {
            SizeF tSize = SizeF.Empty;
            using (Graphics g = this.mTextLabel.CreateGraphics())
            {
                tSize = g.MeasureString(str, font, maxWidth);
            }
            return new Size((int)Math.Ceiling(tSize.Width), (int)Math.Ceiling(tSize.Height));
        }

        #region Events

        /// <summary>
        /// KeyPreview is on, so the form sees Ctrl+C before the focused button. base runs in
        /// finally, so key handling goes on even if the copy throws.
        /// </summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            try
            {
                if (e.Control && e.KeyCode == Keys.C)
                {
                    CopyMessageToClipboard();
                }
            }
            finally
            {
                base.OnKeyDown(e);
            }
        }
        /// <summary>
        /// Focus only takes effect once the form is visible, which is why the default button is
        /// chosen here. MessageBoxIcon values match the icon flags MessageBeep takes, and None
        /// passes 0, the default sound.
        /// </summary>
        protected override void OnShown(EventArgs e)
        {
            try
            {
                UpdateDefaultButtons();
                User32.MessageBeep((uint)MBIcon);
            }
            finally
            {
                base.OnShown(e);
            }
        }

        /// <summary>
        /// Each click handler sets the matching DialogResult, which ShowDialog returns, and then
        /// closes the form.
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
        /// Declared new, not override, so a call made through a Form reference runs the base method
        /// and skips this owner check.
        /// </summary>
        public new DialogResult ShowDialog(IWin32Window owner)
        {
            // The owner overload is used only when the owner is a Control on this thread. In every
            // other case, including owners that are not controls, the dialog is shown without an
            // explicit owner.
            if (owner != null)
            {
                Control ctrl = owner as Control;
                if (ctrl != null && !ctrl.InvokeRequired)
                {
                    return base.ShowDialog(owner);
                }
            }
            return ShowDialog();
        }

        /// <summary>
        /// base.Dispose runs after components are released and also disposes the child controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        ///    Erforderliche Methode für die Designerunterstützung.
        ///    Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MessageBoxDialog));
            this.mContentPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mPictureBox = new System.Windows.Forms.PictureBox();
            this.mTextLabel = new System.Windows.Forms.Label();
            this.mCBPrompt = new System.Windows.Forms.CheckBox();
            this.mButtonsPanel = new Framework.MsgBox.ButtonsPanel();
            this.mButtonsTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mCancelButton = new System.Windows.Forms.Button();
            this.mRetryButton = new System.Windows.Forms.Button();
            this.mOkButton = new System.Windows.Forms.Button();
            this.mYesButton = new System.Windows.Forms.Button();
            this.mNoButton = new System.Windows.Forms.Button();
            this.mIgnoreButton = new System.Windows.Forms.Button();
            this.mAbortButton = new System.Windows.Forms.Button();
            this.mContentPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).BeginInit();
            this.mButtonsPanel.SuspendLayout();
            this.mButtonsTableLayoutPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mContentPanel
            // 
            this.mContentPanel.AutoSize = true;
            this.mContentPanel.BackColor = System.Drawing.Color.Transparent;
            this.mContentPanel.ColumnCount = 6;
            this.mContentPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.mContentPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mContentPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.mContentPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mContentPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.mContentPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mContentPanel.Controls.Add(this.mPictureBox, 1, 1);
            this.mContentPanel.Controls.Add(this.mTextLabel, 3, 1);
            this.mContentPanel.Controls.Add(this.mCBPrompt, 1, 3);
            this.mContentPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mContentPanel.Location = new System.Drawing.Point(0, 0);
            this.mContentPanel.Name = "mContentPanel";
            this.mContentPanel.RowCount = 5;
            this.mContentPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.mContentPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mContentPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.mContentPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mContentPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.mContentPanel.Size = new System.Drawing.Size(144, 42);
            this.mContentPanel.TabIndex = 0;
            // 
            // mPictureBox
            // 
            this.mPictureBox.Dock = System.Windows.Forms.DockStyle.Top;
            this.mPictureBox.Image = global::Framework.MsgBox.Properties.Resources.Info_32x32_72;
            this.mPictureBox.Location = new System.Drawing.Point(10, 10);
            this.mPictureBox.MaximumSize = new System.Drawing.Size(32, 32);
            this.mPictureBox.MinimumSize = new System.Drawing.Size(32, 32);
            this.mPictureBox.Name = "mPictureBox";
            this.mPictureBox.Size = new System.Drawing.Size(32, 32);
            this.mPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.mPictureBox.TabIndex = 0;
            this.mPictureBox.TabStop = false;
            // 
            // mTextLabel
            // 
            this.mTextLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mTextLabel.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTextLabel.Location = new System.Drawing.Point(52, 7);
            this.mTextLabel.Margin = new System.Windows.Forms.Padding(0);
            this.mTextLabel.Name = "mTextLabel";
            this.mTextLabel.Size = new System.Drawing.Size(61, 38);
            this.mTextLabel.TabIndex = 0;
            this.mTextLabel.Text = "Text";
            this.mTextLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mCBPrompt
            // 
            this.mContentPanel.SetColumnSpan(this.mCBPrompt, 3);
            this.mCBPrompt.Location = new System.Drawing.Point(27, 75);
            this.mCBPrompt.Margin = new System.Windows.Forms.Padding(20, 23, 3, 3);
            this.mCBPrompt.Name = "mCBPrompt";
            this.mCBPrompt.Size = new System.Drawing.Size(83, 17);
            this.mCBPrompt.TabIndex = 1;
            this.mCBPrompt.Text = "prompt text";
            this.mCBPrompt.UseVisualStyleBackColor = true;
            this.mCBPrompt.Visible = false;
            // 
            // mButtonsPanel
            // 
            this.mButtonsPanel.BackColor = System.Drawing.SystemColors.Control;
            this.mButtonsPanel.Controls.Add(this.mButtonsTableLayoutPanel);
            this.mButtonsPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.mButtonsPanel.Location = new System.Drawing.Point(0, 42);
            this.mButtonsPanel.Margin = new System.Windows.Forms.Padding(0);
            this.mButtonsPanel.Name = "mButtonsPanel";
            this.mButtonsPanel.Padding = new System.Windows.Forms.Padding(1);
            this.mButtonsPanel.Size = new System.Drawing.Size(144, 36);
            this.mButtonsPanel.TabIndex = 1;
            // 
            // mButtonsTableLayoutPanel
            // 
            this.mButtonsTableLayoutPanel.ColumnCount = 10;
            this.mButtonsTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.mButtonsTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mButtonsTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mButtonsTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mButtonsTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mButtonsTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mButtonsTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mButtonsTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mButtonsTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mButtonsTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.mButtonsTableLayoutPanel.Controls.Add(this.mCancelButton, 4, 0);
            this.mButtonsTableLayoutPanel.Controls.Add(this.mRetryButton, 7, 0);
            this.mButtonsTableLayoutPanel.Controls.Add(this.mOkButton, 1, 0);
            this.mButtonsTableLayoutPanel.Controls.Add(this.mYesButton, 2, 0);
            this.mButtonsTableLayoutPanel.Controls.Add(this.mNoButton, 3, 0);
            this.mButtonsTableLayoutPanel.Controls.Add(this.mIgnoreButton, 8, 0);
            this.mButtonsTableLayoutPanel.Controls.Add(this.mAbortButton, 6, 0);
            this.mButtonsTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mButtonsTableLayoutPanel.Location = new System.Drawing.Point(1, 1);
            this.mButtonsTableLayoutPanel.Name = "mButtonsTableLayoutPanel";
            this.mButtonsTableLayoutPanel.RowCount = 1;
            this.mButtonsTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mButtonsTableLayoutPanel.Size = new System.Drawing.Size(142, 34);
            this.mButtonsTableLayoutPanel.TabIndex = 0;
            // 
            // mCancelButton
            // 
            this.mCancelButton.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.mCancelButton.Enabled = false;
            this.mCancelButton.Location = new System.Drawing.Point(34, 4);
            this.mCancelButton.Name = "mCancelButton";
            this.mCancelButton.Size = new System.Drawing.Size(75, 25);
            this.mCancelButton.TabIndex = 3;
            this.mCancelButton.Text = "Cancel";
            this.mCancelButton.UseVisualStyleBackColor = true;
            this.mCancelButton.Visible = false;
            this.mCancelButton.Click += new System.EventHandler(this.OnCancelClick);
            // 
            // mRetryButton
            // 
            this.mRetryButton.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.mRetryButton.Enabled = false;
            this.mRetryButton.Location = new System.Drawing.Point(196, 4);
            this.mRetryButton.Name = "mRetryButton";
            this.mRetryButton.Size = new System.Drawing.Size(75, 25);
            this.mRetryButton.TabIndex = 5;
            this.mRetryButton.Text = "&Retry";
            this.mRetryButton.UseVisualStyleBackColor = true;
            this.mRetryButton.Visible = false;
            this.mRetryButton.Click += new System.EventHandler(this.OnRetryClick);
            // 
            // mOkButton
            // 
            this.mOkButton.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.mOkButton.Enabled = false;
            this.mOkButton.Location = new System.Drawing.Point(-209, 4);
            this.mOkButton.Name = "mOkButton";
            this.mOkButton.Size = new System.Drawing.Size(75, 25);
            this.mOkButton.TabIndex = 0;
            this.mOkButton.Text = "OK";
            this.mOkButton.UseVisualStyleBackColor = true;
            this.mOkButton.Visible = false;
            this.mOkButton.Click += new System.EventHandler(this.OnOkClick);
            // 
            // mYesButton
            // 
            this.mYesButton.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.mYesButton.Enabled = false;
            this.mYesButton.Location = new System.Drawing.Point(-128, 4);
            this.mYesButton.Name = "mYesButton";
            this.mYesButton.Size = new System.Drawing.Size(75, 25);
            this.mYesButton.TabIndex = 1;
            this.mYesButton.Text = "&Yes";
            this.mYesButton.UseVisualStyleBackColor = true;
            this.mYesButton.Visible = false;
            this.mYesButton.Click += new System.EventHandler(this.OnYesClick);
            // 
            // mNoButton
            // 
            this.mNoButton.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.mNoButton.Enabled = false;
            this.mNoButton.Location = new System.Drawing.Point(-47, 4);
            this.mNoButton.Name = "mNoButton";
            this.mNoButton.Size = new System.Drawing.Size(75, 25);
            this.mNoButton.TabIndex = 2;
            this.mNoButton.Text = "&No";
            this.mNoButton.UseVisualStyleBackColor = true;
            this.mNoButton.Visible = false;
            this.mNoButton.Click += new System.EventHandler(this.OnNoClick);
            // 
            // mIgnoreButton
            // 
            this.mIgnoreButton.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.mIgnoreButton.Enabled = false;
            this.mIgnoreButton.Location = new System.Drawing.Point(277, 4);
            this.mIgnoreButton.Name = "mIgnoreButton";
            this.mIgnoreButton.Size = new System.Drawing.Size(75, 25);
            this.mIgnoreButton.TabIndex = 6;
            this.mIgnoreButton.Text = "&Ignore";
            this.mIgnoreButton.UseVisualStyleBackColor = true;
            this.mIgnoreButton.Visible = false;
            this.mIgnoreButton.Click += new System.EventHandler(this.OnIgnoreClick);
            // 
            // mAbortButton
            // 
            this.mAbortButton.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.mAbortButton.Enabled = false;
            this.mAbortButton.Location = new System.Drawing.Point(115, 4);
            this.mAbortButton.Name = "mAbortButton";
            this.mAbortButton.Size = new System.Drawing.Size(75, 25);
            this.mAbortButton.TabIndex = 4;
            this.mAbortButton.Text = "&Abort";
            this.mAbortButton.UseVisualStyleBackColor = true;
            this.mAbortButton.Visible = false;
            this.mAbortButton.Click += new System.EventHandler(this.OnAbortClick);
            // 
            // MessageBoxDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(144, 78);
            this.Controls.Add(this.mContentPanel);
            this.Controls.Add(this.mButtonsPanel);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(150, 110);
            this.Name = "MessageBoxDialog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Studio Message Box";
            this.mContentPanel.ResumeLayout(false);
            this.mContentPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).EndInit();
            this.mButtonsPanel.ResumeLayout(false);
            this.mButtonsTableLayoutPanel.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private IContainer components;
        /// <summary>
        /// Hosts the button table along the bottom edge, separate from the white content area.
        /// </summary>
        private ButtonsPanel mButtonsPanel;
        private Button mCancelButton;
        private Button mNoButton;
        private Button mYesButton;
        private Button mAbortButton;
        private Button mRetryButton;
        private Button mIgnoreButton;
        private Button mOkButton;
        private TableLayoutPanel mContentPanel;
        private PictureBox mPictureBox;
        private Label mTextLabel;
        /// <summary>
        /// Columns 0 and 9 are 50% spacers that center the buttons. OK sits in column 1, Yes 2, No
        /// 3, Cancel 4, Abort 6, Retry 7 and Ignore 8, and this column order drives
        /// UpdateDefaultButtons.
        /// </summary>
        private TableLayoutPanel mButtonsTableLayoutPanel;
        /// <summary>
        /// Hidden until AddCheckBoxSupport makes it visible.
        /// </summary>
        private CheckBox mCBPrompt;

        #region Nested type: CreateDelegate

        /// <summary>
        /// Matches Create(IWin32Window) so that Invoke can call it on the owner's thread.
        /// </summary>
        private delegate MessageBoxDialog CreateDelegate(IWin32Window owner);

        #endregion

        #region Nested type: CreateWithParamsDelegate

        /// <summary>
        /// Parameter order must match the full Create overload, since Invoke passes its arguments
        /// positionally.
        /// </summary>
        private delegate MessageBoxDialog CreateWithParamsDelegate(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, MessageBoxOptions options, string helpFilePath, HelpNavigator navigator, object param);

        #endregion
    }
}
