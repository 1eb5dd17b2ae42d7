/*
 * Shows a modal progress window for a long-running background operation and relays that
 * operation's state to the user. It also lets the user answer choices the operation asks for. The
 * static Create overloads build the dialog on the owner's UI thread. Start then shows it modally,
 * and OnShown hands control to the presenter, which drives the dialog back through Value, Label,
 * Works, AllowChoice and the other members. Setters called from worker threads are marshalled to
 * the control's thread before touching any control. Button clicks and window closing are turned
 * into presenter choices or cancellation, and each line shown on the label is also appended to a
 * history grid that can be expanded and copied.
 */
namespace CommonsLib.Dialogs.Progress
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Text;
    using System.Windows.Forms;

    using CommonsLib.BackgroundOperation;
    using CommonsLib.Common;
    using Melrovex.Common;

    using Properties;

    /// <summary>Dialog di progresso delle operazioni ripetitive e lunghe</summary>
    public class ProgressDialog : Form, IProgessDialogView
    {
        #region Fields
        /// <summary>
        /// Owner used as the default parent for Start, as the thread to marshal Create onto, and as
        /// a second target for cursor changes.
        /// </summary>
        private Form mOwnerForm;
        /// <summary>
        /// True while Yes/No buttons are showing and unanswered; OnClosing uses it to answer No
        /// when the window is closed without a cancel button visible.
        /// </summary>
        private bool mWaitingForChose;
        /// <summary>
        /// True once the operation has stopped and the cancel button reads Close, so a click just
        /// closes instead of flagging a cancellation.
        /// </summary>
        private bool mButtonCancelCloseMode;
        private DateTime mStartTime;
        private bool mShowWaitCursor;
        /// <summary>
        /// When true, a run that ends with errors still auto-closes; see ChangeWorksLT.
        /// </summary>
        private bool mAutoCloseOnError;
        /// <summary>
        /// When true, a close request that reaches the cancel path also sets DialogResult to
        /// Cancel.
        /// </summary>
        private bool mCloseOnCancel;
        /// <summary>
        /// Set by a cancel click while working, so OnClosing takes the cancel path even if the
        /// presenter reports it has already stopped working by then.
        /// </summary>
        private bool mOperationCancelled;
        private ProgressDialogPresenter mPresenter;
        /// <summary>
        /// Size captured when the log pane is expanded, restored when it is collapsed.
        /// </summary>
        private Size mProgressDialogSizeBeforeResizing;

        /// <summary>
        /// Serialises OnClosing so two overlapping close requests cannot both run the cancel logic.
        /// </summary>
        private object lockObj = new object();
        private bool mAutoClose = true;
        /// <summary>
        /// Cleared only for BackgroundChoiceButtons.YesNoEx; OnClosing then skips one presenter
        /// cancellation and sets it back to true.
        /// </summary>
        private bool mCancelOnNo = true;
        /// <summary>
        /// When true, Label updates are dropped while the presenter has a cancellation pending.
        /// </summary>
        private bool mBlockMessagesWhenCancellationPending = true;
        /// <summary>
        /// When true, the dialog auto-closes after the presenter reports it was cancelled (only
        /// consulted while AutoClose is on).
        /// </summary>
        private bool mCloseOnCancelled = true;
        /// <summary>
        /// Button set given at creation; each choice click restores this set after the answer is
        /// posted.
        /// </summary>
        private BackgroundChoiceButtons mButtons = BackgroundChoiceButtons.Nothing;

        private IContainer components;
        private Button mButtonCancel;
        private Button mButtonNo;
        private Button mButtonYes;
        private Button mButtonIgnore;
        private PictureBox mPictureBox;
        private ProgressBar mProgressBar;
        private ImageList mImageList;
        private DataGridView mHistoryDataGridView;
        private TableLayoutPanel mMessageTLP;
        private CheckBox mLogCheckBox;
        private DataGridViewTextBoxColumn mDateTimeColumn;
        private DataGridViewTextBoxColumn mMessageColumn;
        private Button mCopyButton;
        private TableLayoutPanel mButtonsTLB;
        private Label mLabel;
        private Panel mSeparatorPanel;
        private CheckBox mCheckBoxSkipChoice;
        private Button mButtonSkip;
        private Button mButtonRename;
        #endregion

        /// <summary>
        /// Same signature as the main Create, so Create can re-invoke itself through Control.Invoke
        /// on the owner's thread.
        /// </summary>
        private delegate ProgressDialog CreateDelegate(
            IWin32Window ownerForm,
            string name,
            string label,
            BackgroundChoiceButtons buttons,
            IBackgroundOperation worker,
            bool autoClose,
            bool closeOnCancel,
            bool blockMessagesWhenCancellationPending,
            bool closeOnCancelled);

        /// <summary>
        /// Matches Start(Form) so Start can re-invoke itself on the parent's UI thread and return
        /// its bool.
        /// </summary>
        private delegate bool DelegatePvoidRbool(Form parent);

        #region Factory
        /// <summary>
        /// Main factory that every other overload funnels into. When the owner is a Form on another
        /// thread, the whole call is replayed on that thread, so the dialog's handle and controls
        /// belong to the owner's UI thread.
        /// </summary>
        public static ProgressDialog Create(
            IWin32Window owner,
            string name,
            string label,
            BackgroundChoiceButtons buttons,
            IBackgroundOperation worker,
            bool autoClose,
            bool closeOnCancel,
            bool blockMessagesWhenCancellationPending,
            bool closeOnCancelled)
        {
            // An owner that is an IWin32Window but not a Form becomes null here; such a dialog has
            // no owner form for marshalling or cursor changes.
            Form ownerForm = owner as Form;
            if (ownerForm != null && ownerForm.InvokeRequired)
            {
                var param = new object[] { ownerForm, name, label, buttons, worker, autoClose, closeOnCancel, blockMessagesWhenCancellationPending, closeOnCancelled };
                // Invoke blocks until the dialog has been constructed on the owner's thread and
                // returns it boxed as object.
                return (ProgressDialog)ownerForm.Invoke(new CreateDelegate(Create), param);
            }

            // With no buttons there is no way to close a cancelled dialog by hand, so
            // closeOnCancelled is forced to true regardless of the argument.
            if (buttons == BackgroundChoiceButtons.Nothing)
            {
                return new ProgressDialog(ownerForm, name, label, buttons, worker, autoClose, closeOnCancel, blockMessagesWhenCancellationPending, true);
            }

            return new ProgressDialog(ownerForm, name, label, buttons, worker, autoClose, closeOnCancel, blockMessagesWhenCancellationPending, closeOnCancelled);
        }

        public static ProgressDialog Create(
            string name,
            string label,
            BackgroundChoiceButtons buttons,
            IBackgroundOperation worker,
            bool autoClose,
            bool closeOnCancel,
            bool blockMessagesWhenCancellationPending,
            bool closeOnCancelled)
        {
            return Create(null, name, label, buttons, worker, autoClose, closeOnCancel, blockMessagesWhenCancellationPending, closeOnCancelled);
        }

        /// <summary>
        /// Short overloads from here down fill in defaults: closeOnCancel false, messages blocked
        /// during cancellation, and close on cancelled.
        /// </summary>
        public static ProgressDialog Create(IWin32Window owner, string name, string label, BackgroundChoiceButtons buttons, IBackgroundOperation worker, bool autoClose)
        {
            return Create(owner, name, label, buttons, worker, autoClose, false, true, true);
        }

        public static ProgressDialog Create(string name, string label, BackgroundChoiceButtons buttons, IBackgroundOperation worker, bool autoClose)
        {
            return Create(null, name, label, buttons, worker, autoClose, false, true, true);
        }

        /// <summary>
        /// These overloads always show only the Cancel button.
        /// </summary>
        public static ProgressDialog Create(IWin32Window owner, string name, string label, IBackgroundOperation worker, bool autoClose, bool closeOnCancel)
        {
            return Create(owner, name, label, BackgroundChoiceButtons.Cancel, worker, autoClose, closeOnCancel, true, true);
        }

        public static ProgressDialog Create(string name, string label, IBackgroundOperation worker, bool autoClose, bool closeOnCancel)
        {
            return Create(null, name, label, BackgroundChoiceButtons.Cancel, worker, autoClose, closeOnCancel, true, true);
        }

        public static ProgressDialog Create(IWin32Window owner, string name, string label, IBackgroundOperation worker, bool autoClose)
        {
            return Create(owner, name, label, BackgroundChoiceButtons.Cancel, worker, autoClose);
        }

        public static ProgressDialog Create(string name, string label, IBackgroundOperation worker, bool autoClose)
        {
            return Create(null, name, label, BackgroundChoiceButtons.Cancel, worker, autoClose);
        }

        /// <summary>
        /// These overloads also turn auto-close off, so the dialog stays open with a Close button
        /// after the run.
        /// </summary>
        public static ProgressDialog Create(IWin32Window owner, string name, string label, IBackgroundOperation worker)
        {
            return Create(owner, name, label, worker, false);
        }

        public static ProgressDialog Create(string name, string label, IBackgroundOperation worker)
        {
            return Create(null, name, label, worker, false);
        }
        #endregion

        #region Ctor
        /// <summary>
        /// Builds only the controls; mPresenter stays null until InitializeMembers runs, so a
        /// derived class using this constructor must call it before showing the dialog.
        /// </summary>
        protected ProgressDialog()
        {
            this.InitializeComponent();
        }

        protected ProgressDialog(
            Form ownerForm,
            string name,
            string label,
            BackgroundChoiceButtons buttons,
            IBackgroundOperation worker,
            bool autoClose,
            bool closeOnCancel,
            bool blockMessagesWhenCancellationPending,
            bool closeOnCancelled)
        {
            // CreateControls is virtual and runs before InitializeMembers, so an override must
            // create every field InitializeMembers touches. It is called from the base
            // constructor, which means the override runs before the derived constructor body.
            this.CreateControls();
            this.InitializeMembers(ownerForm, name, label, buttons, worker, autoClose, closeOnCancel, blockMessagesWhenCancellationPending, closeOnCancelled);
        }

        protected virtual void CreateControls()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Wires the dialog to its owner, flags and presenter; separate from the constructor so a
        /// derived class can call it after building its own controls.
        /// </summary>
        protected void InitializeMembers(
            Form ownerForm,
            string name,
            string label,
            BackgroundChoiceButtons buttons,
            IBackgroundOperation worker,
            bool autoClose,
            bool closeOnCancel,
            bool blockMessagesWhenCancellationPending,
            bool closeOnCancelled)
        {
            this.mOwnerForm = ownerForm;

            // Image list order is info, warning, error (indices 0, 1, 2).
            this.mImageList.Images.AddRange(new Image[]
            {
                Resources.Info_16x16_72,
                Resources.Warning_16x16_72,
                Resources.Error_16x16_72
            });

            this.mButtons = buttons;
            this.mBlockMessagesWhenCancellationPending = blockMessagesWhenCancellationPending;
            this.mCloseOnCancelled = closeOnCancelled;
            this.mCloseOnCancel = closeOnCancel;

            // The presenter must exist before AllowChoice below, because AllowChoiceLT reads
            // mPresenter.IsWorking.
            this.mPresenter = this.CreatePresenter(worker);

            this.mAutoClose = autoClose;
            this.mLabel.Text = label;
            this.Text = name;

            // Starts with the history collapsed; this also switches the form to AutoSize so it
            // sizes itself to the message area.
            this.ShowLogPane(false);
            this.AllowChoice(buttons);

            // The title-bar close box is kept only for sets that contain a Cancel button, where
            // closing from the X can be routed into a cancellation by OnClosing.
            if (buttons != BackgroundChoiceButtons.Cancel &&
                buttons != BackgroundChoiceButtons.YesNoCancel &&
                buttons != BackgroundChoiceButtons.YesNoIgnoreCancel)
            {
                this.ControlBox = false;
            }
        }

        /// <summary>
        /// Override to supply a different presenter; it receives this dialog as its view.
        /// </summary>
        protected virtual ProgressDialogPresenter CreatePresenter(IBackgroundOperation worker)
        {
            return new ProgressDialogPresenter(this, worker);
        }

        /// <summary>See base class</summary>
        protected override void Dispose(bool disposing)
        {
            // The presenter is disposed together with the form's components, so the dialog owns
            // its presenter.
            if (disposing)
            {
                if (this.components != null)
                {
                    this.components.Dispose();
                }

                // Dispose the presenter
                if (this.mPresenter != null)
                {
                    this.mPresenter.Dispose();
                }
            }

            base.Dispose(disposing);
        }
        #endregion

        #region Public
        /// <summary>
        /// Protected accessors let derived dialogs restyle the message area.
        /// </summary>
        protected TableLayoutPanel MessageTableLayoutPanel => this.mMessageTLP;

        protected Label MessageLabel => this.mLabel;

        protected PictureBox MessagePictureBox => this.mPictureBox;

        /// <summary>
        /// Create progress bar windows and start work
        /// </summary>
        /// <returns>Process result</returns>
        public bool Start()
        {
            return this.Start(null);
        }

        /// <summary>
        /// Create progress bar windows and start work
        /// </summary>
        /// <returns>Process result</returns>
        public bool Start(Form parent)
        {
            // Without an explicit parent, the owner passed to Create is used, which may be null.
            if (parent == null)
            {
                parent = this.mOwnerForm;
            }

            // Called from another thread, Start replays itself on the parent's UI thread and
            // returns the boxed result.
            if (parent != null && parent.InvokeRequired)
            {
                return (bool)parent.Invoke(new DelegatePvoidRbool(this.Start), parent);
            }

            this.mProgressBar.Visible = true;
            // ShowDialog blocks until the form closes; the presenter is started from OnShown, so
            // the run happens while this call is waiting.
            this.ShowDialog(parent);
            return this.mPresenter.IsSucceeded;
        }

        /// <summary>Progress controlled value</summary>
        public int Value
        {
            get { return 0; }
            set
            {
                // Value, Maximum and Minimum setters marshal onto the progress bar's thread with a
                // blocking Invoke, so a worker thread waits until the change is applied.
                if (this.mProgressBar.InvokeRequired)
                {
                    var param = new object[] { value };
                    this.mProgressBar.Invoke(new Action<int>(this.SetValueLT), param);
                }
                else
                {
                    this.SetValueLT(value);
                }
            }
        }

        /// <summary>
        /// Show cursor
        /// </summary>
        public bool ShowWaitCursor
        {
            get { return this.mShowWaitCursor; }
            set { this.mShowWaitCursor = value; }
        }

        /// <summary>
        /// Close the dilaog when finished
        /// </summary>
        public bool AutoClose
        {
            get { return this.mAutoClose; }
            set { this.mAutoClose = value; }
        }

        /// <summary>
        /// Close the dilaog when finished (autoClose ===> true)
        /// </summary>
        public bool AutoCloseOnErrorFinish
        {
            get { return this.mAutoCloseOnError; }
            set
            {
                // Turning this on also forces AutoClose on; turning it off leaves AutoClose
                // unchanged.
                this.mAutoCloseOnError = value;
                if (this.mAutoCloseOnError)
                {
                    this.mAutoClose = true;
                }
            }
        }

        /// <summary>
        /// Close the (cancel) dilaog
        /// </summary>
        public bool CloseOnCancel
        {
            get { return this.mCloseOnCancel; }
            set { this.mCloseOnCancel = value; }
        }

        /// <summary>
        /// Close the (cancel) dilaog when Presenter.Cancelled is signaled
        /// </summary>
        public bool CloseOnCanceled
        {
            get { return this.mCloseOnCancelled; }
            set { this.mCloseOnCancelled = value; }
        }

        /// <summary>Progress maximum value</summary>
        public int Maximum
        {
            get { return 0; }
            set
            {
                if (this.mProgressBar.InvokeRequired)
                {
                    var param = new object[] { value };
                    this.mProgressBar.Invoke(new Action<int>(this.SetMaximumLT), param);
                }
                else
                {
                    this.SetMaximumLT(value);
                }
            }
        }

        /// <summary>Progress minimum value</summary>
        public int Minimum
        {
            get { return 0; }
            set
            {
                if (this.mProgressBar.InvokeRequired)
                {
                    var param = new object[] { value };
                    this.mProgressBar.Invoke(new Action<int>(this.SetMinimumLT), param);
                }
                else
                {
                    this.SetMinimumLT(value);
                }
            }
        }

        /// <summary>Progress label</summary>
        [Browsable(false)]
        public string Label
        {
            get { return string.Empty; }
            set
            {
                // During a pending cancellation new text is dropped entirely, so it neither
                // replaces the label nor reaches the history.
                if (this.mBlockMessagesWhenCancellationPending && this.mPresenter.IsCancellationPending)
                {
                    return;
                }

                if (this.mLabel.InvokeRequired)
                {
                    var param = new object[] { value };
                    this.mLabel.Invoke(new Action<string>(this.SetLabelLT), param);
                }
                else
                {
                    this.SetLabelLT(value);
                }
            }
        }

        /// <summary>Works in progress</summary>
        [Browsable(false)]
        public bool Works
        {
            get
            {
                // At design time no presenter is involved, so the designer always sees false.
                if (this.DesignMode)
                {
                    return false;
                }

                return this.mPresenter.IsWorking;
            }

            // true puts the dialog in working mode (Abort button, progress bar shown); false
            // switches to Close mode and may auto-close. See ChangeWorksLT.
            set
            {
                if (this.InvokeRequired)
                {
                    var param = new object[] { value };
                    this.Invoke(new Action<bool>(this.ChangeWorksLT), param);
                }
                else
                {
                    this.ChangeWorksLT(value);
                }
            }
        }

        #region Marquee
        /// <summary>
        /// Switches the bar to an indeterminate marquee, marshalling if needed.
        /// </summary>
        public void MarqueeStart()
        {
            if (this.mProgressBar.InvokeRequired)
            {
                this.mProgressBar.Invoke(new MethodInvoker(this.MarqueeStartLT));
            }
            else
            {
                this.MarqueeStartLT();
            }
        }
        #endregion

        /// <summary>
        /// Activate yes-no choice mode
        /// </summary>
        public void AllowChoice(BackgroundChoiceButtons buttons)
        {
            // Shows the button set for a choice; this runs on the UI thread even when a worker
            // asks.
            if (this.InvokeRequired)
            {
                var param = new object[] { buttons };
                this.Invoke(new Action<BackgroundChoiceButtons>(this.AllowChoiceLT), param);
            }
            else
            {
                this.AllowChoiceLT(buttons);
            }
        }

        #region Internal
        /// <summary>
        /// Picks the status picture; the getter does not report the current icon.
        /// </summary>
        internal MessageBoxIcon Image
        {
            get { return MessageBoxIcon.Asterisk; }
            set
            {
                if (this.mPictureBox.InvokeRequired)
                {
                    var param = new object[] { value };
                    this.mPictureBox.Invoke(new Action<MessageBoxIcon>(this.SetIconLT), param);
                }
                else
                {
                    this.SetIconLT(value);
                }
            }
        }
        #endregion
        #endregion

        #region Privates

        #region Set propertis in safe thread
        /// <summary>
        /// A determinate value leaves marquee mode first. A value the bar rejects (outside
        /// Minimum..Maximum throws ArgumentOutOfRangeException) falls back to marquee instead of
        /// failing the caller. Reaching Maximum also switches back to marquee. Example: Maximum
        /// 100, value 100 gives marquee; value 150 throws and also gives marquee. The nested
        /// MarqueeStart re-enters the same lock on the same thread, which Monitor allows.
        /// </summary>
        private void SetValueLT(int value)
        {
            lock (this.mProgressBar)
            {
                if (this.mProgressBar.Style == ProgressBarStyle.Marquee)
                {
                    this.mProgressBar.Style = ProgressBarStyle.Blocks;
                }

                try
                {
                    this.mProgressBar.Value = value;
                }
                catch
                {
                    this.MarqueeStart();
                }

                if (this.mProgressBar.Value == this.mProgressBar.Maximum)
                {
                    this.MarqueeStart();
                }
            }
        }

        /// <summary>
        /// Only writes when the value differs, avoiding a needless repaint; Minimum below follows
        /// the same pattern.
        /// </summary>
        private void SetMaximumLT(int value)
        {
            if (this.mProgressBar.Maximum != value)
            {
                lock (this.mProgressBar)
                {
                    this.mProgressBar.Maximum = value;
                }
            }
        }

        private void SetMinimumLT(int value)
        {
            if (this.mProgressBar.Minimum != value)
            {
                lock (this.mProgressBar)
                {
                    this.mProgressBar.Minimum = value;
                }
            }
        }

        private void SetLabelLT(string value)
        {
            this.SetMessage(value, true);
        }

        /// <summary>
        /// Like Label but without a history row; it is not subject to the cancellation-pending
        /// filter.
        /// </summary>
        public void SetLabelWithoutLog(string message)
        {
            if (this.InvokeRequired)
            {
                var param = new object[] { message };
                this.mLabel.Invoke(new Action<string>(this.SetLabelWithoutLog), param);
            }
            else
            {
                this.SetMessage(message, false);
            }
        }

        /// <summary>
        /// MaximumSize is pinned to the current size while the text changes, so the auto-sized form
        /// does not grow to fit a long message; the previous limit is restored afterwards. Messages
        /// of 10000 or more characters leave the label unchanged but are still logged.
        /// </summary>
        private void SetMessage(string message, bool withLogMessage)
        {
            Size tmpSize = this.MaximumSize;
            this.MaximumSize = this.Size;

            // If lenght is too big it is possible to get errors when the window is created
            if (message.Length < 10000)
            {
                lock (this.mLabel)
                {
                    this.mLabel.Text = message;
                }
            }

            if (withLogMessage)
            {
                this.LogMessage(message);
            }

            this.MaximumSize = tmpSize;
        }

        /// <summary>
        /// Log message in History
        /// </summary>
        /// <param name="message">Message to log</param>
        public void LogMessage(string message)
        {
            if (this.mHistoryDataGridView.InvokeRequired)
            {
                var param = new object[] { message };
                this.mHistoryDataGridView.Invoke(new Action<string>(this.LogMessage), param);
            }
            else
            {
                // Maximum number of lines per history row; longer messages are split across
                // several rows.
                const int windowSize = 8;

                // CR and LF are both separators and empty entries are dropped, so blank lines
                // disappear when a message is split. A message of eight lines or fewer is stored
                // unchanged, blank lines included.
                string[] windows = message.Split(new char[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries);

                int lastIndex = 0;
                if (windows.Length <= windowSize)
                {
                    lastIndex = this.mHistoryDataGridView.Rows.Add(
                        DateTime.Now.ToString("HH:mm:ss.ff"), message);
                }
                else
                {
                    // Number of rows is the line count divided by eight, rounded up. Example: 20
                    // lines gives ceil(2.5) = 3 rows of 8, 8 and 4 lines, all stamped with the
                    // current time.
                    int windowsCount = (int)Math.Ceiling((double)windows.Length / (double)windowSize);
                    for (int windIndex = 0; windIndex < windowsCount; windIndex++)
                    {
                        var str = new StringBuilder();
                        for (int windDeep = 0; windDeep < windowSize; windDeep++)
                        {
                            int bigIndex = (windIndex * windowSize) + windDeep;
                            if (bigIndex < windows.Length)
                            {
                                str.Append(windows[bigIndex] + Environment.NewLine);
                            }
                        }

                        // Every chunk holds at least one line, so a trailing newline always exists
                        // and removing it cannot fail.
                        int lastNewLineIndex = str.ToString().LastIndexOf(Environment.NewLine);
                        str.Remove(lastNewLineIndex, Environment.NewLine.Length);

                        lastIndex = this.mHistoryDataGridView.Rows.Add(DateTime.Now.ToString("HH:mm:ss.ff"), str.ToString());
                    }
                }

                // When the user has sorted a column, the grid is re-sorted in the same direction
                // so new rows follow that order.
                if (this.mHistoryDataGridView.SortedColumn != null)
                {
                    this.mHistoryDataGridView.Sort(this.mHistoryDataGridView.SortedColumn,
                        this.mHistoryDataGridView.SortOrder == SortOrder.Ascending ?
                            ListSortDirection.Ascending : ListSortDirection.Descending);
                }

                // Scrolls so the last added row is at the top of the visible area.
                this.mHistoryDataGridView.FirstDisplayedScrollingRowIndex = lastIndex;

                this.ResumeLayout(true);
            }
        }

        /// <summary>
        /// Expanding remembers the compact size, makes the form resizable and 150 pixels taller,
        /// and locks that as the minimum. Collapsing restores the remembered size and AutoSize.
        /// </summary>
        protected void ShowLogPane(bool show)
        {
            // Flushes pending paints before the layout changes.
            this.Update();

            // History visibility
            this.mHistoryDataGridView.Visible = show;
            this.mCopyButton.Visible = show;

            // Resize window
            if (show)
            {
                this.mProgressDialogSizeBeforeResizing = this.Size;

                this.FormBorderStyle = FormBorderStyle.Sizable;
                this.mLogCheckBox.Image = Resources.FillUpHS;
                this.mLogCheckBox.Text = "Hide Details";
                this.mMessageTLP.Dock = DockStyle.Top;
                this.mHistoryDataGridView.Dock = DockStyle.Fill;
                this.Height += 150;
                this.AutoSize = false;
                this.MinimumSize = this.Size;
            }
            else
            {
                this.FormBorderStyle = FormBorderStyle.FixedDialog;
                this.mLogCheckBox.Image = Resources.FillDownHS;
                this.mLogCheckBox.Text = "Show Details";
                this.mMessageTLP.Dock = DockStyle.Fill;
                this.mHistoryDataGridView.Dock = DockStyle.Bottom;
                this.MinimumSize = this.mProgressDialogSizeBeforeResizing;
                this.Size = this.mProgressDialogSizeBeforeResizing;
                this.AutoSize = true;
            }
        }

        /// <summary>
        /// Selects every row so the whole history goes to the clipboard; nothing is copied when the
        /// grid yields no content.
        /// </summary>
        private void CopyLogToClipborad()
        {
            this.mHistoryDataGridView.SelectAll();
            DataObject dataObj = this.mHistoryDataGridView.GetClipboardContent();
            if (dataObj != null)
            {
                ClipboardWrapper.SetDataObject(dataObj);
            }
        }

        /// <summary>
        /// The previous picture is disposed before being replaced.
        /// </summary>
        private void SetIconLT(MessageBoxIcon value)
        {
            if (this.mPictureBox.Image != null)
            {
                this.mPictureBox.Image.Dispose();
            }

            // Only Error and Warning get their own picture; every other value, such as Asterisk or
            // Information, shows the info picture.
            switch (value)
            {
                case MessageBoxIcon.Error:
                    this.mPictureBox.Image = Resources.Error_32x32_72;
                    break;
                case MessageBoxIcon.Warning:
                    this.mPictureBox.Image = Resources.Warning_32x32_72;
                    break;
                default:
                    this.mPictureBox.Image = Resources.Info_32x32_72;
                    break;
            }
        }

        private void MarqueeStartLT()
        {
            lock (this.mProgressBar)
            {
                this.mProgressBar.Style = ProgressBarStyle.Marquee;
            }
        }

        /// <summary>
        /// cancelMode true means the operation is running: Abort text, wait cursor and progress bar
        /// visible. false means it has ended: Close text, default cursor and bar hidden.
        /// </summary>
        private void ChangeWorksLT(bool cancelMode)
        {
            this.mButtonCancelCloseMode = !cancelMode;
            this.mButtonCancel.Text = cancelMode ? Resources.Abort : Resources.Close;
            // Re-enables a cancel button that OnClosing disabled while a cancellation was in
            // progress, so the user can close the finished dialog.
            if (!cancelMode && !this.mButtonCancel.Enabled)
            {
                this.mButtonCancel.Enabled = true;
            }

            if (this.mShowWaitCursor)
            {
                if (cancelMode)
                {
                    this.ChangeMouseCursor(Cursors.WaitCursor);
                }
                else
                {
                    this.ChangeMouseCursor(Cursors.Default);
                }
            }

            // Modo Cancelar - default para classe
            this.mProgressBar.Visible = cancelMode;

            // The final icon comes from the presenter's status, such as error or warning.
            this.SetIconLT(this.mPresenter.StatusIcon);

            // Mudança para modo "Close"
            if (!cancelMode)
            {
                if (this.mAutoClose)
                {
                    // end of operation or cancelled
                    if ((this.mPresenter.IsCanceled && this.mCloseOnCancelled) ||
                        (this.mPresenter.HasErrors && this.mAutoCloseOnError) ||
                        !this.mPresenter.HasErrors)
                    {
                        // The presenter is no longer working at this point, so OnClosing lets this
                        // close go through unless a cancel click is still flagged.
                        this.Close();
                    }
                    else
                    {
                        this.AllowChoice(BackgroundChoiceButtons.Cancel);
                    }
                }
                else
                {
                    // allow to close with cancel button
                    this.AllowChoice(BackgroundChoiceButtons.Cancel);
                }
            }
        }

        /// <summary>
        /// Maps the button set to visible buttons. Rename and Skip reuse the Yes and Ignore
        /// handlers. Nothing (and any other value) hides every choice button and the Cancel button,
        /// clears the form's CancelButton and shows the wait cursor.
        /// </summary>
        private void AllowChoiceLT(BackgroundChoiceButtons buttons)
        {
            bool yesNoButtons = buttons == BackgroundChoiceButtons.YesNoIgnoreCancel ||
                                buttons == BackgroundChoiceButtons.YesNoCancel ||
                                buttons == BackgroundChoiceButtons.YesNo ||
                                buttons == BackgroundChoiceButtons.YesNoEx;

            bool ignoreButton = buttons == BackgroundChoiceButtons.YesNoIgnoreCancel ||
                                buttons == BackgroundChoiceButtons.Ignore;

            bool cancelButton = buttons == BackgroundChoiceButtons.Cancel ||
                                buttons == BackgroundChoiceButtons.YesNoCancel ||
                                buttons == BackgroundChoiceButtons.YesNoIgnoreCancel ||
                                buttons == BackgroundChoiceButtons.RenameSkipCancel;

            bool renameSkipButtons = buttons == BackgroundChoiceButtons.RenameSkipCancel;
            bool choice = yesNoButtons || ignoreButton || renameSkipButtons;

            // Only Yes/No sets mark a pending answer; Ignore and Rename/Skip alone do not.
            this.mWaitingForChose = yesNoButtons;

            // We don't know what kind of icon it's, only that it should be different from the info one
            if (choice)
            {
                // Any choice shows the warning picture; the click handlers switch it back to info
                // after the answer.
                this.SetIconLT(MessageBoxIcon.Warning);
            }

            // The progress bar hides while a choice is offered and is shown again only if the
            // presenter is still working.
            this.mProgressBar.Visible = !choice && this.mPresenter.IsWorking;

            this.mButtonYes.Visible = yesNoButtons;
            this.mButtonNo.Visible = yesNoButtons;
            this.mButtonIgnore.Visible = ignoreButton;
            this.mButtonCancel.Visible = cancelButton;
            this.mButtonRename.Visible = renameSkipButtons;
            this.mButtonSkip.Visible = renameSkipButtons;
            this.mCheckBoxSkipChoice.Visible = renameSkipButtons;

            // Cancel takes priority for Escape and focus, so YesNoCancel and YesNoIgnoreCancel
            // land here and leave mCancelOnNo unchanged.
            if (cancelButton)
            {
                this.ChangeMouseCursor(Cursors.Default);
                this.CancelButton = this.mButtonCancel;
                this.mButtonCancel.Focus();
            }
            else if (yesNoButtons)
            {
                // YesNoEx is the only set that clears mCancelOnNo, so a close request skips one
                // presenter cancellation.
                this.mCancelOnNo = buttons != BackgroundChoiceButtons.YesNoEx;
                this.ChangeMouseCursor(Cursors.Default);
                this.CancelButton = this.mButtonNo;
                this.mButtonNo.Focus();
            }
            else if (ignoreButton)
            {
                this.ChangeMouseCursor(Cursors.Default);
                this.CancelButton = this.mButtonIgnore;
                this.mButtonIgnore.Focus();
            }
            else
            {
                this.CancelButton = null;
                this.ChangeMouseCursor(Cursors.WaitCursor);
            }
        }

        /// <summary>
        /// The owner's cursor is changed only when already on its thread; from another thread only
        /// the dialog's cursor changes.
        /// </summary>
        private void ChangeMouseCursor(Cursor cursor)
        {
            this.Cursor = cursor;
            if (this.mOwnerForm != null && !this.mOwnerForm.InvokeRequired)
            {
                this.mOwnerForm.Cursor = cursor;
            }
        }
        #endregion

        /// <summary>Raised when window is shown</summary>
        protected override void OnShown(EventArgs e)
        {
            if (this.DesignMode)
            {
                base.OnShown(e);
                return;
            }

            try
            {
                // The first shown size becomes the minimum for both the message area and the form,
                // and the presenter starts only after the window is visible.
                this.mMessageTLP.MinimumSize = this.mMessageTLP.Size;
                this.mStartTime = DateTime.Now;
                this.MinimumSize = this.Size;
                this.mPresenter.Start();
            }
            finally
            {
                base.OnShown(e);
            }
        }

        /// <summary>See base class</summary>
        protected override void OnSizeChanged(EventArgs e)
        {
            if (this.DesignMode)
            {
                base.OnSizeChanged(e);
                return;
            }

            try
            {
                base.OnSizeChanged(e);
            }
            finally
            {
                // While auto-sized, each size change re-centres the dialog: on its owner when the
                // owner is visible and not minimised, otherwise on the screen.
                if (this.AutoSize)
                {
                    if (this.Owner != null && this.Owner.Visible && this.Owner.WindowState != FormWindowState.Minimized)
                    {
                        this.CenterToParent();
                    }
                    else
                    {
                        this.CenterToScreen();
                    }
                }
            }
        }

        /// <summary>See base class</summary>
        protected override void OnClosing(CancelEventArgs e)
        {
            lock (this.lockObj)
            {
                try
                {
                    // A close request while working, or after a cancel click, is turned into a
                    // cancellation or a No answer and the close is vetoed. The form actually
                    // closes later, when ChangeWorksLT(false) calls Close.
                    if (this.mPresenter.IsWorking || this.mOperationCancelled)
                    {
                        // The cancel-click flag is consumed once per close request.
                        this.mOperationCancelled = false;

                        // Is the working cancelled with the cancel button or the X ?
                        if (this.mButtonCancel.Visible)
                        {
                            // Close w/o confirmation is managed here
                            if (this.mCloseOnCancel)
                            {
                                // The close itself is still vetoed below; this only records Cancel
                                // as the dialog result.
                                this.DialogResult = DialogResult.Cancel;
                            }

                            if (this.mCancelOnNo)
                            {
                                // The button is disabled so repeated clicks cannot request
                                // cancellation again; ChangeWorksLT re-enables it when the run
                                // ends.
                                this.mButtonCancel.Enabled = false;
                                this.mPresenter.Cancel();
                            }
                            else
                            {
                                this.mCancelOnNo = true;
                            }

                            // Keeps the window open until the presenter reports it has stopped.
                            e.Cancel = true;
                            return;
                        }
                        else
                        {
                            // Without a visible cancel button, closing the window answers a
                            // pending Yes/No question with No and the dialog stays open.
                            if (this.mWaitingForChose)
                            {
                                this.mWaitingForChose = false;
                                this.mPresenter.Choice = DialogResult.No;
                            }

                            e.Cancel = true;
                        }
                    }
                }
                finally
                {
                    // The cursor is reset whether or not the close was vetoed, and base.OnClosing
                    // still raises Closing with the final Cancel value.
                    this.ChangeMouseCursor(Cursors.Default);
                    base.OnClosing(e);
                }
            }
        }

        /// <summary>
        /// In working mode the click is flagged as a cancellation before Close, so OnClosing
        /// cancels the presenter; in Close mode it just closes.
        /// </summary>
        private void OnButtonCancelClick(object sender, EventArgs e)
        {
            if (!this.mButtonCancelCloseMode)
            {
                this.mOperationCancelled = true;
            }

            this.Close();
        }

        /// <summary>
        /// Posts the answer, then restores the original buttons. AllowChoiceLT marks the choice as
        /// pending again and sets the warning icon, so the flag and icon are reset after it. The
        /// Rename button also uses this handler.
        /// </summary>
        private void OnButtonYesClick(object sender, EventArgs e)
        {
            this.mPresenter.Choice = DialogResult.Yes;
            this.AllowChoiceLT(this.mButtons);
            this.mWaitingForChose = false;
            this.SetIconLT(MessageBoxIcon.Asterisk);
        }

        /// <summary>
        /// Same order as the Yes handler, posting No instead.
        /// </summary>
        private void OnButtonNoClick(object sender, EventArgs e)
        {
            this.mPresenter.Choice = DialogResult.No;
            this.AllowChoiceLT(this.mButtons);
            this.mWaitingForChose = false;
            this.SetIconLT(MessageBoxIcon.Asterisk);
        }

        /// <summary>
        /// Also used by the Skip button. Unlike Yes and No it leaves mWaitingForChose as
        /// AllowChoiceLT set it.
        /// </summary>
        private void OnButtonIgnoreClick(object sender, EventArgs e)
        {
            this.mPresenter.Choice = DialogResult.Ignore;
            this.AllowChoiceLT(this.mButtons);
            this.SetIconLT(MessageBoxIcon.Asterisk);
        }

        /// <summary>
        /// Passes the "apply to all" checkbox state straight to the presenter.
        /// </summary>
        private void OnCheckBoxSkipChoiceCheckedChanged(object sender, EventArgs e)
        {
            this.mPresenter.SkipChoice = this.mCheckBoxSkipChoice.Checked;
        }

        /// <param name="sender">O objeto emissor.</param>
        /// <param name="e">Os argumentos do evento.</param>
        private void OnShowHideLog(object sender, EventArgs e)
        {
            // Layout is suspended while the pane changes size so the form relayouts once; the
            // finally block resumes and repaints it even if resizing throws.
            try
            {
                this.SuspendLayout();
                this.ShowLogPane(this.mLogCheckBox.Checked);
                this.SetDefaultButton();
            }
            finally
            {
                this.ResumeLayout(true);
                this.Update();
            }
        }

        private void OnCopyHistory(object sender, EventArgs e)
        {
            this.CopyLogToClipborad();
        }

        /// <summary>Set the default button</summary>
        private void SetDefaultButton()
        {
            // Focus goes to No first, then Ignore, then Cancel, matching the Escape target chosen
            // in AllowChoiceLT.
            if (this.mButtonNo.Visible)
            {
                this.mButtonNo.Focus();
            }
            else if (this.mButtonIgnore.Visible)
            {
                this.mButtonIgnore.Focus();
            }
            else if (this.mButtonCancel.Visible)
            {
                this.mButtonCancel.Focus();
            }
        }
        #endregion

        #region Designer
        /// <summary>
        /// Builds the controls. The message table holds the icon and label in row 2, the progress
        /// bar in row 3, the apply-to-all checkbox in row 4 and the button strip in row 7, with the
        /// history grid docked below. The button strip orders the details toggle, Copy, a
        /// stretching gap, then Yes, Rename, No, Skip, Ignore and Cancel. Cancel carries
        /// DialogResult.Cancel and is the initial Escape button.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            var alternatingCellStyle = new DataGridViewCellStyle();
            var defaultCellStyle = new DataGridViewCellStyle();
            var rowsCellStyle = new DataGridViewCellStyle();
            this.mButtonCancel = new Button();
            this.mButtonNo = new Button();
            this.mButtonYes = new Button();
            this.mButtonIgnore = new Button();
            this.mProgressBar = new ProgressBar();
            this.mImageList = new ImageList(this.components);
            this.mHistoryDataGridView = new DataGridView();
            this.mDateTimeColumn = new DataGridViewTextBoxColumn();
            this.mMessageColumn = new DataGridViewTextBoxColumn();
            this.mMessageTLP = new TableLayoutPanel();
            this.mButtonsTLB = new TableLayoutPanel();
            this.mButtonSkip = new Button();
            this.mButtonRename = new Button();
            this.mCopyButton = new Button();
            this.mLogCheckBox = new CheckBox();
            this.mSeparatorPanel = new Panel();
            this.mLabel = new Label();
            this.mPictureBox = new PictureBox();
            this.mCheckBoxSkipChoice = new CheckBox();
            ((ISupportInitialize)this.mHistoryDataGridView).BeginInit();
            this.mMessageTLP.SuspendLayout();
            this.mButtonsTLB.SuspendLayout();
            ((ISupportInitialize)this.mPictureBox).BeginInit();
            this.SuspendLayout();

            // mButtonCancel
            this.mButtonCancel.Anchor = AnchorStyles.Right;
            this.mButtonCancel.AutoSize = true;
            this.mButtonCancel.DialogResult = DialogResult.Cancel;
            this.mButtonCancel.Location = new Point(382, 6);
            this.mButtonCancel.Margin = new Padding(0, 5, 3, 5);
            this.mButtonCancel.MinimumSize = new Size(50, 25);
            this.mButtonCancel.Name = "mButtonCancel";
            this.mButtonCancel.Size = new Size(70, 25);
            this.mButtonCancel.TabIndex = 3;
            this.mButtonCancel.Text = "Abort";
            this.mButtonCancel.UseVisualStyleBackColor = true;
            this.mButtonCancel.Click += new EventHandler(this.OnButtonCancelClick);

            // mButtonNo
            this.mButtonNo.Anchor = AnchorStyles.Right;
            this.mButtonNo.AutoSize = true;
            this.mButtonNo.Location = new Point(163, 6);
            this.mButtonNo.Margin = new Padding(0, 5, 3, 5);
            this.mButtonNo.MinimumSize = new Size(50, 25);
            this.mButtonNo.Name = "mButtonNo";
            this.mButtonNo.Size = new Size(70, 25);
            this.mButtonNo.TabIndex = 1;
            this.mButtonNo.Text = "&No";
            this.mButtonNo.UseVisualStyleBackColor = true;
            this.mButtonNo.Visible = false;
            this.mButtonNo.Click += new EventHandler(this.OnButtonNoClick);

            // mButtonYes
            this.mButtonYes.Anchor = AnchorStyles.Right;
            this.mButtonYes.AutoSize = true;
            this.mButtonYes.Location = new Point(17, 6);
            this.mButtonYes.Margin = new Padding(0, 5, 3, 5);
            this.mButtonYes.MinimumSize = new Size(50, 25);
            this.mButtonYes.Name = "mButtonYes";
            this.mButtonYes.Size = new Size(70, 25);
            this.mButtonYes.TabIndex = 0;
            this.mButtonYes.Text = "&Yes";
            this.mButtonYes.UseVisualStyleBackColor = true;
            this.mButtonYes.Visible = false;
            this.mButtonYes.Click += new EventHandler(this.OnButtonYesClick);

            // mButtonIgnore
            this.mButtonIgnore.Anchor = AnchorStyles.Right;
            this.mButtonIgnore.AutoSize = true;
            this.mButtonIgnore.Location = new Point(309, 6);
            this.mButtonIgnore.Margin = new Padding(0, 5, 3, 5);
            this.mButtonIgnore.MinimumSize = new Size(50, 25);
            this.mButtonIgnore.Name = "mButtonIgnore";
            this.mButtonIgnore.Size = new Size(70, 25);
            this.mButtonIgnore.TabIndex = 2;
            this.mButtonIgnore.Text = "&Ignore";
            this.mButtonIgnore.UseVisualStyleBackColor = true;
            this.mButtonIgnore.Visible = false;
            this.mButtonIgnore.Click += new EventHandler(this.OnButtonIgnoreClick);

            // mProgressBar
            this.mProgressBar.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.mProgressBar.BackColor = SystemColors.Control;
            this.mMessageTLP.SetColumnSpan(this.mProgressBar, 3);
            this.mProgressBar.Location = new Point(10, 43);
            this.mProgressBar.Margin = new Padding(10, 3, 10, 3);
            this.mProgressBar.Name = "mProgressBar";
            this.mProgressBar.Size = new Size(428, 19);
            this.mProgressBar.Style = ProgressBarStyle.Marquee;
            this.mProgressBar.TabIndex = 1;

            // mImageList
            this.mImageList.ColorDepth = ColorDepth.Depth32Bit;
            this.mImageList.ImageSize = new Size(16, 16);
            this.mImageList.TransparentColor = Color.Transparent;

            // mHistoryDataGridView
            this.mHistoryDataGridView.AllowUserToAddRows = false;
            this.mHistoryDataGridView.AllowUserToDeleteRows = false;
            this.mHistoryDataGridView.AllowUserToResizeColumns = false;
            this.mHistoryDataGridView.AllowUserToResizeRows = false;
            alternatingCellStyle.Alignment = DataGridViewContentAlignment.TopLeft;
            alternatingCellStyle.WrapMode = DataGridViewTriState.True;
            this.mHistoryDataGridView.AlternatingRowsDefaultCellStyle = alternatingCellStyle;
            this.mHistoryDataGridView.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells;
            this.mHistoryDataGridView.BackgroundColor = SystemColors.Window;
            this.mHistoryDataGridView.BorderStyle = BorderStyle.None;
            this.mHistoryDataGridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.mHistoryDataGridView.Columns.AddRange(new DataGridViewColumn[] { this.mDateTimeColumn, this.mMessageColumn });
            defaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft;
            defaultCellStyle.BackColor = SystemColors.Window;
            defaultCellStyle.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
            defaultCellStyle.ForeColor = SystemColors.ControlText;
            defaultCellStyle.SelectionBackColor = SystemColors.Highlight;
            defaultCellStyle.SelectionForeColor = SystemColors.HighlightText;
            defaultCellStyle.WrapMode = DataGridViewTriState.True;
            this.mHistoryDataGridView.DefaultCellStyle = defaultCellStyle;
            this.mHistoryDataGridView.Dock = DockStyle.Fill;
            this.mHistoryDataGridView.GridColor = SystemColors.Control;
            this.mHistoryDataGridView.Location = new Point(0, 131);
            this.mHistoryDataGridView.Margin = new Padding(0);
            this.mHistoryDataGridView.Name = "mHistoryDataGridView";
            this.mHistoryDataGridView.ReadOnly = true;
            this.mHistoryDataGridView.RowHeadersVisible = false;
            this.mHistoryDataGridView.RowHeadersWidth = 20;
            this.mHistoryDataGridView.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            rowsCellStyle.WrapMode = DataGridViewTriState.True;
            this.mHistoryDataGridView.RowsDefaultCellStyle = rowsCellStyle;
            this.mHistoryDataGridView.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            this.mHistoryDataGridView.Size = new Size(455, 76);
            this.mHistoryDataGridView.StandardTab = true;
            this.mHistoryDataGridView.TabIndex = 4;

            // mDateTimeColumn
            this.mDateTimeColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            this.mDateTimeColumn.HeaderText = "Time";
            this.mDateTimeColumn.Name = "mDateTimeColumn";
            this.mDateTimeColumn.ReadOnly = true;
            this.mDateTimeColumn.Resizable = DataGridViewTriState.False;
            this.mDateTimeColumn.Width = 54;

            // mMessageColumn
            this.mMessageColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.mMessageColumn.HeaderText = "Message";
            this.mMessageColumn.Name = "mMessageColumn";
            this.mMessageColumn.ReadOnly = true;
            this.mMessageColumn.Resizable = DataGridViewTriState.False;

            // mMessageTLP
            this.mMessageTLP.AutoSize = true;
            this.mMessageTLP.BackColor = Color.Transparent;
            this.mMessageTLP.ColumnCount = 4;
            this.mMessageTLP.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 7F));
            this.mMessageTLP.ColumnStyles.Add(new ColumnStyle());
            this.mMessageTLP.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.mMessageTLP.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 7F));
            this.mMessageTLP.Controls.Add(this.mButtonsTLB, 0, 7);
            this.mMessageTLP.Controls.Add(this.mProgressBar, 0, 3);
            this.mMessageTLP.Controls.Add(this.mLabel, 2, 2);
            this.mMessageTLP.Controls.Add(this.mPictureBox, 1, 2);
            this.mMessageTLP.Controls.Add(this.mCheckBoxSkipChoice, 1, 4);
            this.mMessageTLP.Dock = DockStyle.Top;
            this.mMessageTLP.Location = new Point(0, 0);
            this.mMessageTLP.Name = "mMessageTLP";
            this.mMessageTLP.RowCount = 7;
            this.mMessageTLP.RowStyles.Add(new RowStyle(SizeType.Absolute, 7F));
            this.mMessageTLP.RowStyles.Add(new RowStyle(SizeType.Percent, 50F));
            this.mMessageTLP.RowStyles.Add(new RowStyle());
            this.mMessageTLP.RowStyles.Add(new RowStyle());
            this.mMessageTLP.RowStyles.Add(new RowStyle());
            this.mMessageTLP.RowStyles.Add(new RowStyle(SizeType.Percent, 50F));
            this.mMessageTLP.RowStyles.Add(new RowStyle(SizeType.Absolute, 7F));
            this.mMessageTLP.RowStyles.Add(new RowStyle());
            this.mMessageTLP.Size = new Size(455, 131);
            this.mMessageTLP.TabIndex = 0;

            // mButtonsTLB
            this.mButtonsTLB.AutoSize = true;
            this.mButtonsTLB.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.mButtonsTLB.BackColor = SystemColors.Control;
            this.mButtonsTLB.ColumnCount = 9;
            this.mMessageTLP.SetColumnSpan(this.mButtonsTLB, 4);
            this.mButtonsTLB.ColumnStyles.Add(new ColumnStyle());
            this.mButtonsTLB.ColumnStyles.Add(new ColumnStyle());
            this.mButtonsTLB.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.mButtonsTLB.ColumnStyles.Add(new ColumnStyle());
            this.mButtonsTLB.ColumnStyles.Add(new ColumnStyle());
            this.mButtonsTLB.ColumnStyles.Add(new ColumnStyle());
            this.mButtonsTLB.ColumnStyles.Add(new ColumnStyle());
            this.mButtonsTLB.ColumnStyles.Add(new ColumnStyle());
            this.mButtonsTLB.ColumnStyles.Add(new ColumnStyle());
            this.mButtonsTLB.Controls.Add(this.mButtonSkip, 6, 1);
            this.mButtonsTLB.Controls.Add(this.mButtonRename, 4, 1);
            this.mButtonsTLB.Controls.Add(this.mButtonCancel, 8, 1);
            this.mButtonsTLB.Controls.Add(this.mCopyButton, 1, 1);
            this.mButtonsTLB.Controls.Add(this.mButtonIgnore, 7, 1);
            this.mButtonsTLB.Controls.Add(this.mLogCheckBox, 0, 1);
            this.mButtonsTLB.Controls.Add(this.mButtonNo, 5, 1);
            this.mButtonsTLB.Controls.Add(this.mButtonYes, 3, 1);
            this.mButtonsTLB.Controls.Add(this.mSeparatorPanel, 0, 0);
            this.mButtonsTLB.Dock = DockStyle.Bottom;
            this.mButtonsTLB.Location = new Point(0, 95);
            this.mButtonsTLB.Margin = new Padding(0);
            this.mButtonsTLB.Name = "mButtonsTLB";
            this.mButtonsTLB.RowCount = 2;
            this.mButtonsTLB.RowStyles.Add(new RowStyle());
            this.mButtonsTLB.RowStyles.Add(new RowStyle());
            this.mButtonsTLB.Size = new Size(455, 36);
            this.mButtonsTLB.TabIndex = 5;

            // mButtonSkip
            this.mButtonSkip.Anchor = AnchorStyles.Right;
            this.mButtonSkip.AutoSize = true;
            this.mButtonSkip.Location = new Point(236, 6);
            this.mButtonSkip.Margin = new Padding(0, 5, 3, 5);
            this.mButtonSkip.MinimumSize = new Size(50, 25);
            this.mButtonSkip.Name = "mButtonSkip";
            this.mButtonSkip.Size = new Size(70, 25);
            this.mButtonSkip.TabIndex = 6;
            this.mButtonSkip.Text = "Skip";
            this.mButtonSkip.UseVisualStyleBackColor = true;
            this.mButtonSkip.Visible = false;
            this.mButtonSkip.Click += new EventHandler(this.OnButtonIgnoreClick);

            // mButtonRename
            this.mButtonRename.Anchor = AnchorStyles.Right;
            this.mButtonRename.AutoSize = true;
            this.mButtonRename.Location = new Point(90, 6);
            this.mButtonRename.Margin = new Padding(0, 5, 3, 5);
            this.mButtonRename.MinimumSize = new Size(50, 25);
            this.mButtonRename.Name = "mButtonRename";
            this.mButtonRename.Size = new Size(70, 25);
            this.mButtonRename.TabIndex = 5;
            this.mButtonRename.Text = "Rename";
            this.mButtonRename.UseVisualStyleBackColor = true;
            this.mButtonRename.Visible = false;
            this.mButtonRename.Click += new EventHandler(this.OnButtonYesClick);

            // mCopyButton
            this.mCopyButton.Anchor = AnchorStyles.None;
            this.mCopyButton.AutoSize = true;
            this.mCopyButton.Image = Resources.CopyHS;
            this.mCopyButton.Location = new Point(100, 6);
            this.mCopyButton.Margin = new Padding(0, 5, 3, 5);
            this.mCopyButton.MinimumSize = new Size(50, 25);
            this.mCopyButton.Name = "mCopyButton";
            this.mCopyButton.Size = new Size(58, 25);
            this.mCopyButton.TabIndex = 1;
            this.mCopyButton.Text = "&Copy";
            this.mCopyButton.TextImageRelation = TextImageRelation.ImageBeforeText;
            this.mCopyButton.UseVisualStyleBackColor = true;
            this.mCopyButton.Visible = false;
            this.mCopyButton.Click += new EventHandler(this.OnCopyHistory);

            // mLogCheckBox
            this.mLogCheckBox.Appearance = Appearance.Button;
            this.mLogCheckBox.AutoSize = true;
            this.mLogCheckBox.Image = Resources.FillDownHS;
            this.mLogCheckBox.ImageAlign = ContentAlignment.MiddleLeft;
            this.mLogCheckBox.Location = new Point(3, 6);
            this.mLogCheckBox.Margin = new Padding(3, 5, 3, 5);
            this.mLogCheckBox.MinimumSize = new Size(50, 25);
            this.mLogCheckBox.Name = "mLogCheckBox";
            this.mLogCheckBox.Size = new Size(94, 25);
            this.mLogCheckBox.TabIndex = 0;
            this.mLogCheckBox.Text = "Show &Details";
            this.mLogCheckBox.TextImageRelation = TextImageRelation.ImageBeforeText;
            this.mLogCheckBox.UseVisualStyleBackColor = true;
            this.mLogCheckBox.CheckedChanged += new EventHandler(this.OnShowHideLog);

            // mSeparatorPanel
            this.mSeparatorPanel.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mSeparatorPanel.BackColor = SystemColors.ControlDark;
            this.mButtonsTLB.SetColumnSpan(this.mSeparatorPanel, 9);
            this.mSeparatorPanel.Location = new Point(0, 0);
            this.mSeparatorPanel.Margin = new Padding(0);
            this.mSeparatorPanel.MaximumSize = new Size(0, 1);
            this.mSeparatorPanel.MinimumSize = new Size(0, 1);
            this.mSeparatorPanel.Name = "mSeparatorPanel";
            this.mSeparatorPanel.Size = new Size(455, 1);
            this.mSeparatorPanel.TabIndex = 4;

            // mLabel
            this.mLabel.AutoSize = true;
            this.mLabel.Dock = DockStyle.Fill;
            this.mLabel.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
            this.mLabel.ForeColor = SystemColors.ControlText;
            this.mLabel.Location = new Point(37, 7);
            this.mLabel.Margin = new Padding(0);
            this.mLabel.Name = "mLabel";
            this.mLabel.Padding = new Padding(10);
            this.mLabel.Size = new Size(411, 33);
            this.mLabel.TabIndex = 0;
            this.mLabel.Text = "Operation in progress, please wait...";
            this.mLabel.TextAlign = ContentAlignment.MiddleLeft;
            this.mLabel.UseMnemonic = false;

            // mPictureBox
            this.mPictureBox.Anchor = AnchorStyles.Right;
            this.mPictureBox.Image = Resources.Info_24x24_72;
            this.mPictureBox.Location = new Point(10, 11);
            this.mPictureBox.Name = "mPictureBox";
            this.mPictureBox.Size = new Size(24, 24);
            this.mPictureBox.SizeMode = PictureBoxSizeMode.AutoSize;
            this.mPictureBox.TabIndex = 2;
            this.mPictureBox.TabStop = false;

            // mCheckBoxSkipChoice
            this.mCheckBoxSkipChoice.AutoSize = true;
            this.mMessageTLP.SetColumnSpan(this.mCheckBoxSkipChoice, 2);
            this.mCheckBoxSkipChoice.Location = new Point(10, 68);
            this.mCheckBoxSkipChoice.Name = "mCheckBoxSkipChoice";
            this.mCheckBoxSkipChoice.Size = new Size(135, 17);
            this.mCheckBoxSkipChoice.TabIndex = 6;
            this.mCheckBoxSkipChoice.Text = "Do this for all elements";
            this.mCheckBoxSkipChoice.UseVisualStyleBackColor = true;
            this.mCheckBoxSkipChoice.Visible = false;
            this.mCheckBoxSkipChoice.CheckedChanged += new EventHandler(this.OnCheckBoxSkipChoiceCheckedChanged);

            // ProgressDialog
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.AutoSize = true;
            this.BackColor = Color.White;
            this.CancelButton = this.mButtonCancel;
            this.ClientSize = new Size(455, 207);
            this.Controls.Add(this.mHistoryDataGridView);
            this.Controls.Add(this.mMessageTLP);
            this.DoubleBuffered = true;
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ProgressDialog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = " Progress Dialog";
            ((ISupportInitialize)this.mHistoryDataGridView).EndInit();
            this.mMessageTLP.ResumeLayout(false);
            this.mMessageTLP.PerformLayout();
            this.mButtonsTLB.ResumeLayout(false);
            this.mButtonsTLB.PerformLayout();
            ((ISupportInitialize)this.mPictureBox).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
