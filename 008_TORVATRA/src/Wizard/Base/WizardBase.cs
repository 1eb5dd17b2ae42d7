/*
 * Windows Forms wizard shell that keeps pages registered by name, shows one of them at a time in a
 * content panel and drives a bottom button strip from that page's flags. Navigation (MoveNext,
 * MovePrevious, MoveTo) swaps mActualPage, raises the leave and enter events, then hands the old
 * page to UpdateView, which hides it and docks and shows the new one. Pages report state changes
 * through PageStateChanged, which republishes PageChangedEvent and reloads the buttons. Closing
 * the form raises the cancel event and then the finish event unless a handler cancels the close.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Text;
using System.Collections.Generic;
using TORVATRA.Wizard.Base.Interface;
using TORVATRA.Helpers;
using TORVATRA.Logger;
using System.Diagnostics.CodeAnalysis;
using Melrovex.Globalization;
using TORVATRA.MVP;

namespace TORVATRA.Wizard.Base
{
    /// <summary>
    /// Base form for the wizards; the constructor is protected, so only subclasses create it.
    /// </summary>
    internal class WizardBase : Form, IWizard, IView
    {
        #region Memeber attributes

        /// <summary>
        /// Pages keyed by PageName; RegisterPage keeps the first page under a name and ignores
        /// later ones with the same name.
        /// </summary>
        private readonly Dictionary<string, IWizardPage> mPages = new Dictionary<string, IWizardPage>();

        /// <summary>
        /// Null until the first MoveTo; MoveNext, MovePrevious and UpdateButtons dereference it, so
        /// a page must be shown before they run.
        /// </summary>
        private IWizardPage mActualPage;

        private IContainer components;

        /// <summary>
        /// The content panel hosts the page controls and the table layout holds the button strip;
        /// both are protected so subclasses can adjust them.
        /// </summary>
        protected Panel mContentPanel;
        protected TableLayoutPanel mTableLayout;
        private Button mNextButton;
        private Button mBackButton;
        protected Button mFinishButton;
        protected Button mCancelButton;
        private Button mLanguageButton;
        private Button mAboutButton;
        private Button mOptionsButton;
        private Button mSaveTemplateButton;
        #endregion Memeber attributes

        #region Events

        /// <summary>
        /// Raised by Finish with null args, and by OnClosing with the closing args when the close
        /// is not cancelled.
        /// </summary>
        public event EventHandler<EventArgs> WizardFinishEvent;

        public event EventHandler<EventArgs> WizardCancelEvent;

        /// <summary>
        /// Raised after mActualPage already points at the new page; when raised from MovePrevious
        /// its argument carries a null page.
        /// </summary>
        public event EventHandler<EventArg<IWizardPage>> EnterPageEvent;

        /// <summary>
        /// Raised before mActualPage changes, so the argument is the page being left.
        /// </summary>
        public event EventHandler<EventArg<IWizardPage>> LeavePageEvent;

        public event EventHandler<EventArg<IWizardPage>> PageChangedEvent;

        #endregion Events

        #region Constructors

        /// <summary>
        /// Outside design mode the literal designer captions are replaced by localized texts from
        /// LanguageResources.
        /// </summary>
        protected WizardBase()
        {
            InitializeComponent();

            if (!DesignMode)
            {
                SetControlTextInCurentLanguage();
            }
        }

        #endregion Constructors

        #region Button properties

        public bool NextButtonEnabled
        {
            get { return mNextButton.Enabled; }
            internal set { mNextButton.Enabled = value; }
        }

        public bool BackButtonEnabled
        {
            get { return mBackButton.Enabled; }
            internal set { mBackButton.Enabled = value; }
        }

        /// <summary>
        /// Enabling also makes Finish the form's CancelButton, so Escape activates it; disabling
        /// leaves CancelButton as it was.
        /// </summary>
        public bool FinishButtonEnabled
        {
            get { return mFinishButton.Enabled; }
            internal set
            {
                if (value)
                {
                    CancelButton = mFinishButton;
                }
                mFinishButton.Enabled = value;
            }
        }

        public bool CancelButtonEnabled
        {
            get { return mCancelButton.Enabled; }
            // Like FinishButtonEnabled, whichever of the two buttons was enabled last owns Escape;
            // UpdateButtons sets Finish first, so with both enabled Cancel wins.
            internal set
            {
                if (value)
                {
                    CancelButton = mCancelButton;
                }
                mCancelButton.Enabled = value;
            }
        }

        public bool SaveTemplateButtonEnabled
        {
            get { return mSaveTemplateButton.Enabled; }
            internal set { mSaveTemplateButton.Enabled = value; }
        }

        public bool LanguageButtonVisible
        {
            get { return mLanguageButton.Visible; }
            internal set { mLanguageButton.Visible = value; }
        }

        public bool AboutButtonVisible
        {
            get { return mAboutButton.Visible; }
            internal set { mAboutButton.Visible = value; }
        }

        public bool NextButtonVisible
        {
            get { return mNextButton.Visible; }
            internal set { mNextButton.Visible = value; }
        }

        public bool BackButtonVisible
        {
            get { return mBackButton.Visible; }
            internal set { mBackButton.Visible = value; }
        }

        public bool FinishButtonVisible
        {
            get { return mFinishButton.Visible; }
            internal set { mFinishButton.Visible = value; }
        }

        public bool CancelButtonVisible
        {
            get { return mCancelButton.Visible; }
            internal set { mCancelButton.Visible = value; }
        }

        public bool OptionButtonVisible
        {
            get { return mOptionsButton.Visible; }
            internal set { mOptionsButton.Visible = value; }
        }

        public bool SaveTemplateButtonVisible
        {
            get { return mSaveTemplateButton.Visible; }
            internal set { mSaveTemplateButton.Visible = value; }
        }

        /// <summary>
        /// A null or empty value restores the localized "&amp;Next" caption, so a page may return
        /// null for NextText to get the default.
        /// </summary>
        public string NexButtonText
        {
            get { return mNextButton.Text; }
            internal set
            {
                if (string.IsNullOrEmpty(value))
                {
                    mNextButton.Text = LanguageResources.GetString("&Next");
                    return;
                }
                mNextButton.Text = value;
            }
        }

        public string AboutButtonText
        {
            get { return mAboutButton.Text; }
            internal set
            {
                if (string.IsNullOrEmpty(value))
                {
                    mAboutButton.Text = LanguageResources.GetString("About");
                }
                else
                {
                    mAboutButton.Text = value;
                }
                // Repaints the button at once so the new caption shows before the next layout
                // pass.
                mAboutButton.Refresh();
            }
        }

        public string CancelButtonText
        {
            get { return mCancelButton.Text; }
            // A null or empty value falls back to the localized "Abort" caption, the same text
            // SetControlTextInCurentLanguage uses.
            internal set
            {
                if (string.IsNullOrEmpty(value))
                {
                    mCancelButton.Text = LanguageResources.GetString("Abort");
                    return;
                }
                mCancelButton.Text = value;
            }
        }

        #endregion Button properties

        #region Private methods

        /// <summary>
        /// Sets the text of the controls in the current language.
        /// </summary>
        private void SetControlTextInCurentLanguage()
        {
            mNextButton.Text = LanguageResources.GetString("&Next");
            mBackButton.Text = LanguageResources.GetString("&Back");
            mFinishButton.Text = LanguageResources.GetString("Close");
            mCancelButton.Text = LanguageResources.GetString("Abort");
            mLanguageButton.Text = LanguageResources.GetString("&Language");
            mAboutButton.Text = LanguageResources.GetString("About");
            mOptionsButton.Text = LanguageResources.GetString("Options");
            // The localized caption gets "..." appended because clicking the button opens a
            // dialog.
            mSaveTemplateButton.Text = string.Format("{0}...", LanguageResources.GetString("SaveTemplate"));
        }

        #endregion Private methods

        #region IWizard implementation

        /// <summary>
        /// Returns the dictionary's live value collection, so later registrations and removals show
        /// up in it.
        /// </summary>
        public ICollection<IWizardPage> Pages
        {
            get { return mPages.Values; }
        }

        public IWizardPage ActualPage
        {
            get { return mActualPage; }
        }

        public TORVATRAWizardPresenter Presenter { get; set; }

        /// <summary>
        /// Raises the cancel event with null args; unlike OnCancelButtonClick it does not consult
        /// the presenter.
        /// </summary>
        public virtual void Cancel()
        {
            if (WizardCancelEvent != null)
            {
                WizardCancelEvent(this, null);
            }
        }

        public virtual void Finish()
        {
            if (WizardFinishEvent != null)
            {
                WizardFinishEvent(this, null);
            }
        }

        /// <summary>
        /// Calls from another thread are re-dispatched to the UI thread with Invoke. An empty Next
        /// name is a no-op; a name that is not registered throws. LeavePageEvent fires while the
        /// old page is still current, then the page switch, the page's EnterPage and
        /// EnterPageEvent, then UpdateView.
        /// </summary>
        public void MoveNext()
        {
            if (InvokeRequired)
            {
                Invoke(new MethodInvoker(MoveNext));
                return;
            }

            IWizardPage nextPage = null;
            string nextPageName = mActualPage.Next;

            if (string.IsNullOrEmpty(nextPageName))
            {
                return;
            }

            if (mPages.TryGetValue(nextPageName, out nextPage))
            {
                IWizardPage prevPage = mActualPage;
                LeavePage();
                mActualPage = nextPage;
                EnterPage(prevPage.PageName);
                UpdateView(prevPage);
            }
            else
            {
                throw new InvalidOperationException("Next page does not exist");
            }
        }

        /// <summary>
        /// The Dictionary indexer throws when Previous is not registered (KeyNotFoundException) or
        /// null (ArgumentNullException). No LeavePageEvent is raised here, and the parameterless
        /// EnterPage reloads the buttons; the old page still gets its LeavePage call inside
        /// UpdateView.
        /// </summary>
        public void MovePrevious()
        {
            if (InvokeRequired)
            {
                Invoke(new MethodInvoker(MovePrevious));
                return;
            }

            IWizardPage prevPage = mPages[mActualPage.Previous];
            IWizardPage oldPage = mActualPage;
            mActualPage = prevPage;
            EnterPage();
            UpdateView(oldPage);
        }

        /// <summary>
        /// A null page is ignored; the page is looked up by name, so it must have been registered.
        /// </summary>
        public void MoveTo(IWizardPage page)
        {
            if (page != null)
            {
                MoveTo(page.PageName);
            }
        }

        /// <summary>
        /// With no current page (the first call) the page is entered with an empty previous name
        /// and no LeavePageEvent is raised. If the name is not registered, mActualPage stays the
        /// same but UpdateView still runs with it as both old and new page, so it is left, hidden,
        /// re-entered and shown again.
        /// </summary>
        public void MoveTo(string pageName)
        {
            if (!string.IsNullOrEmpty(pageName))
            {
                IWizardPage newPage = null;
                IWizardPage oldPage = mActualPage;

                if (mPages.TryGetValue(pageName, out newPage))
                {
                    if (oldPage != null)
                    {
                        LeavePage();

                        mActualPage = newPage;
                        EnterPage(oldPage.PageName);
                    }
                    else
                    {
                        mActualPage = newPage;
                        EnterPage(string.Empty);
                    }
                }

                UpdateView(oldPage);
            }
        }

        /// <summary>
        /// Returns null for an unknown name; a null name makes TryGetValue throw
        /// ArgumentNullException.
        /// </summary>
        public IWizardPage GetPage(string pageName)
        {
            IWizardPage result = null;

            if (mPages.TryGetValue(pageName, out result))
            {
                return result;
            }

            return null;
        }

        /// <summary>
        /// A duplicate name is skipped without subscribing the new page, but the link status of all
        /// pages is recomputed in either case.
        /// </summary>
        public void RegisterPage(IWizardPage page)
        {
            if (page == null)
            {
                throw new ArgumentNullException("page");
            }

            if (string.IsNullOrEmpty(page.PageName))
            {
                throw new ArgumentNullException("page.PageName");
            }

            if (!mPages.ContainsKey(page.PageName))
            {
                mPages.Add(page.PageName, page);
                page.PageStateChanged += PageChangedHandler;
            }
            UpdateAllPages();
        }

        public void UnregisterPage(IWizardPage page)
        {
            if (page != null)
            {
                UnregisterPage(page.PageName);
            }
        }

        /// <summary>
        /// Removing an unknown name is a no-op for Dictionary.Remove; the recompute afterwards
        /// marks links to the removed name as false on the remaining pages.
        /// </summary>
        public void UnregisterPage(string pageName)
        {
            if (string.IsNullOrEmpty(pageName))
            {
                throw new ArgumentNullException("pageName");
            }

            mPages.Remove(pageName);

            UpdateAllPages();
        }

        /// <summary>
        /// Refreshes the form's own captions first, then asks every registered page to relocalize
        /// itself.
        /// </summary>
        public void ChangeLanguage()
        {
            SetControlTextInCurentLanguage();
            foreach (IWizardPage page in mPages.Values)
            {
                page.ChangeLanguage();
            }
        }

        #endregion

        /// <summary>
        /// Handler exceptions are logged at Debug level and swallowed so navigation continues; a
        /// throwing handler still stops the handlers after it in the same delegate list.
        /// </summary>
        private void LeavePage()
        {
            EventArg<IWizardPage> eventArg = new EventArg<IWizardPage>(mActualPage);

            try
            {
                if (LeavePageEvent != null)
                {
                    LeavePageEvent(this, eventArg);
                }
            }
            catch (Exception ex)
            {
                TORVATRALog.Debug(ex.ToString());
            }
        }

        /// <summary>
        /// The page's own EnterPage runs outside the try, so its exceptions escape MoveNext or
        /// MoveTo after mActualPage has already been switched.
        /// </summary>
        private void EnterPage(string previousPageName)
        {
            mActualPage.EnterPage(previousPageName);
            EventArg<IWizardPage> eventArg = new EventArg<IWizardPage>(mActualPage);

            try
            {
                if (EnterPageEvent != null)
                {
                    EnterPageEvent(this, eventArg);
                }
            }
            catch (Exception ex)
            {
                TORVATRALog.Debug(ex.ToString());
            }
        }

        /// <summary>
        /// The finally block reloads the buttons even when an EnterPageEvent handler throws.
        /// </summary>
        private void EnterPage()
        {
            EventArg<IWizardPage> eventArg = new EventArg<IWizardPage>(null);

            try
            {
                if (EnterPageEvent != null)
                {
                    EnterPageEvent(this, eventArg);
                }
            }
            catch (Exception ex)
            {
                TORVATRALog.Debug(ex.ToString());
            }
            finally
            {
                UpdateButtons();
            }
        }

        /// <summary>
        /// Updates the state of the next pages.
        /// </summary>
        private void UpdateAllPages()
        {
            foreach (IWizardPage page in mPages.Values)
            {
                if (page != null)
                {
                    Dictionary<string, bool> nextPageStatus = new Dictionary<string, bool>(page.NextPages);

                    foreach (string pageName in page.NextPages.Keys)
                    {
                        nextPageStatus[pageName] = mPages.ContainsKey(pageName) && mPages[pageName] != null;
                    }
                    page.NextPages = nextPageStatus;
                }
            }
        }

        /// <summary>
        /// Updates the view of new page
        /// </summary>
        /// <param name="oldPage">The old page</param>
        private void UpdateView(IWizardPage oldPage)
        {
            SuspendLayout();
            try
            {
                WizardPageBase newPage = mActualPage as WizardPageBase;
                if (newPage != null)
                {
                    if (oldPage != null)
                    {
                        Control oldView = oldPage as Control;

                        oldPage.LeavePage();
                        oldView.Visible = false;
                    }

                    if (!mContentPanel.Controls.Contains(newPage))
                    {
                        mContentPanel.Controls.Add(newPage);
                        newPage.Dock = DockStyle.Fill;
                    }

                    newPage.EnterPage(newPage.Previous);
                    newPage.Visible = true;
                    newPage.Focus();
                }
            }
            finally
            {
                ResumeLayout();
            }

            Refresh();
        }

        /// <summary>
        /// Rebroadcasts the current page without a state change; unlike PageChangedHandler it does
        /// not reload the buttons.
        /// </summary>
        public void ForcePageChangedEvent()
        {
            if (PageChangedEvent != null)
            {
                PageChangedEvent.Invoke(this, new EventArg<IWizardPage>(mActualPage));
            }
        }

        /// <summary>
        /// Subscribed to every registered page; it ignores the sender and always reports the
        /// current page, then reloads the buttons.
        /// </summary>
        protected virtual void PageChangedHandler(object sender, EventArgs e)
        {
            //Send message to listeners
            PageChangedEvent?.Invoke(this, new EventArg<IWizardPage>(mActualPage));
            //Update buttons visibility
            UpdateButtons();
        }

        /// <summary>
        /// Re-dispatches to the UI thread if needed, then copies five enabled flags, eight
        /// visibility flags and two captions from the current page. Finish is set before Cancel,
        /// which decides who owns Escape.
        /// </summary>
        public void UpdateButtons()
        {
            if (InvokeRequired)
            {
                Invoke(new MethodInvoker(UpdateButtons));
                return;
            }


            NextButtonEnabled = mActualPage.NextEnabled;
            BackButtonEnabled = mActualPage.PreviousEnabled;
            FinishButtonEnabled = mActualPage.FinishEnabled;
            CancelButtonEnabled = mActualPage.CancelEnabled;
            SaveTemplateButtonEnabled = mActualPage.SaveTemplateEnabled;

            NextButtonVisible = mActualPage.NextVisible;
            BackButtonVisible = mActualPage.PreviousVisible;
            FinishButtonVisible = mActualPage.FinishVisible;
            CancelButtonVisible = mActualPage.CancelVisible;
            LanguageButtonVisible = mActualPage.LanguageVisible;
            AboutButtonVisible = mActualPage.AboutVisible;
            OptionButtonVisible = mActualPage.OptionVisible;
            SaveTemplateButtonVisible = mActualPage.SaveTemplateVisible;

            NexButtonText = mActualPage.NextText;
            CancelButtonText = mActualPage.CancelText;

            Refresh();
        }

        #region Event Map Methods

        /// <summary>
        /// Close raises FormClosing, so OnClosing raises the cancel and finish events.
        /// </summary>
        protected virtual void OnFinishButtonClick(object sender, EventArgs e)
        {
            Close();
        }

        protected virtual void OnCancelButtonClick(object sender, EventArgs e)
        {
            // The presenter is only consulted when a cancel handler is attached, but then it must
            // be set; its ClosingWithoutCancel flag suppresses the event.
            if (WizardCancelEvent != null && !Presenter.ClosingWithoutCancel)
            {
                WizardCancelEvent(this, e);
            }
        }

        protected virtual void OnNextButtonClick(object sender, EventArgs e)
        {
            MoveNext();
        }

        protected virtual void OnBackButtonClick(object sender, EventArgs e)
        {
            MovePrevious();
        }

        /// <summary>
        /// The cancel event comes first; a handler that sets e.Cancel to true keeps the form open
        /// and suppresses the finish event. Form.OnClosing is called in finally, so it runs even
        /// when a handler throws.
        /// </summary>
        private void OnClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                if (!e.Cancel)
                {
                    if (WizardCancelEvent != null && !Presenter.ClosingWithoutCancel)
                    {
                        WizardCancelEvent(this, e);
                    }

                    if (!e.Cancel)
                    {
                        WizardFinishEvent?.Invoke(this, e);
                    }
                }
            }
            finally
            {
                base.OnClosing(e);
            }
        }

        #endregion Event Map Methods

        #region Language button methods

        /// <summary>
        /// Occurs when the language has been changed through the language dialog.
        /// </summary>
        public event EventHandler LanguageChanged;

        /// <summary>
        /// Handles the click event on language button
        /// </summary>
        /// <param name="sender"> the event sender. </param>
        /// <param name="e"> event arguments. </param>
        /// <exception cref="ObjectDisposedException"></exception>
        private void mLanguageButton_Click(object sender, EventArgs e)
        {
            // The wizard and its pages are relocalized, and LanguageChanged raised, only when the
            // dialog returns OK.
            using (TORVATRA.Dialog.Language.LanguageDialog dialog = new TORVATRA.Dialog.Language.LanguageDialog())
            {
                if (dialog.ShowDialog() == DialogResult.OK)
                {
                    ChangeLanguage();
                    if (LanguageChanged != null)
                    {
                        LanguageChanged(this, EventArgs.Empty);
                    }
                }
            }
        }

        #endregion Language button methods

        #region ...click event handler.

        /// <summary>
        /// Handles the click event on about button.
        /// </summary>
        /// <param name="sender">the event sender. </param>
        /// <param name="e"> event arguments. </param>
        [SuppressMessage("Microsoft.Security", "CA2000:DisposeObjectsBeforeLosingScope", Justification = "Manage dialog in the using")]
        private void mAboutButton_Click(object sender, EventArgs e)
        {
            // The wizard is hidden while the modal About dialog is open and shown again after it
            // closes.
            this.Hide();
            using (TORVATRA.Dialog.Others.AboutDialog dialog = new TORVATRA.Dialog.Others.AboutDialog())
            {
                dialog.ShowDialog(this);
            }
            this.Show();
        }

        /// <summary>
        /// Handles the click event on options button.
        /// </summary>
        /// <param name="sender">the event sender. </param>
        /// <param name="e"> event arguments. </param>
        [SuppressMessage("Microsoft.Security", "CA2000:DisposeObjectsBeforeLosingScope", Justification = "Manage dialog in the using")]
        private void mOptionsButton_Click(object sender, EventArgs e)
        {
            using (TORVATRA.Dialog.Options.OptionsDialog dialog = new TORVATRA.Dialog.Options.OptionsDialog())
            {
                // The dialog's owner is the first form in Application.OpenForms, not necessarily
                // this wizard.
                dialog.ShowDialog(System.Windows.Forms.Application.OpenForms[0]);
            }
        }

        /// <summary>
        /// Handles the click event on save template button
        /// </summary>
        /// <param name="sender"> the event sender. </param>
        /// <param name="e"> event arguments. </param>
        private void mSaveTemplateButton_Click(object sender, EventArgs e)
        {
            // The dialog works on a new DMsTemplatesFile; on OK the chosen template goes to the
            // presenter, which must be set.
            using (TORVATRA.Dialog.Template.TemplateDialog dialog = new TORVATRA.Dialog.Template.TemplateDialog(new Configuration.DMsTemplatesFile()))
            {
                if (dialog.ShowDialog() == DialogResult.OK)
                {
                    Presenter.CreateDMsTemplate(dialog.Template);
                }
            }
        }

        #endregion ...click event handler.

        #region Designer

        /// <summary>
        /// Releases the designer components container when it exists, then lets Form dispose its
        /// controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds an eight-column button strip docked at the bottom: column 3 takes all spare
        /// width, pushing Back, Next, Finish and Cancel to the right and Language, Options, About
        /// and Save template to the left. Enter triggers Next, Escape starts on Finish, and both
        /// Finish and Cancel carry DialogResult.Cancel. FormClosing is wired to OnClosing.
        /// </summary>
        private void InitializeComponent()
        {
            mContentPanel = new Panel();
            mTableLayout = new TableLayoutPanel();
            mBackButton = new Button();
            mNextButton = new Button();
            mFinishButton = new Button();
            mCancelButton = new Button();
            mLanguageButton = new Button();
            mOptionsButton = new Button();
            mAboutButton = new Button();
            mSaveTemplateButton = new Button();
            mTableLayout.SuspendLayout();
            SuspendLayout();
            //
            // mContentPanel
            //
            mContentPanel.BackColor = Color.White;
            mContentPanel.Dock = DockStyle.Fill;
            mContentPanel.Location = new Point(0, 0);
            mContentPanel.Margin = new Padding(0);
            mContentPanel.Name = "mContentPanel";
            mContentPanel.Size = new Size(632, 342);
            mContentPanel.TabIndex = 0;
            //
            // mTableLayout
            //
            mTableLayout.AutoSize = true;
            mTableLayout.BackColor = Color.WhiteSmoke;
            mTableLayout.ColumnCount = 8;
            mTableLayout.ColumnStyles.Add(new ColumnStyle());
            mTableLayout.ColumnStyles.Add(new ColumnStyle());
            mTableLayout.ColumnStyles.Add(new ColumnStyle());
            mTableLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            mTableLayout.ColumnStyles.Add(new ColumnStyle());
            mTableLayout.ColumnStyles.Add(new ColumnStyle());
            mTableLayout.ColumnStyles.Add(new ColumnStyle());
            mTableLayout.ColumnStyles.Add(new ColumnStyle());
            mTableLayout.Controls.Add(mBackButton, 4, 0);
            mTableLayout.Controls.Add(mNextButton, 5, 0);
            mTableLayout.Controls.Add(mFinishButton, 6, 0);
            mTableLayout.Controls.Add(mCancelButton, 7, 0);
            mTableLayout.Controls.Add(mLanguageButton, 0, 0);
            mTableLayout.Controls.Add(mOptionsButton, 1, 0);
            mTableLayout.Controls.Add(mAboutButton, 2, 0);
            mTableLayout.Controls.Add(mSaveTemplateButton, 3, 0);
            mTableLayout.Dock = DockStyle.Bottom;
            mTableLayout.Location = new Point(0, 342);
            mTableLayout.Name = "mTableLayout";
            mTableLayout.RowCount = 1;
            mTableLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            mTableLayout.Size = new Size(632, 33);
            mTableLayout.TabIndex = 1;
            //
            // mBackButton
            //
            mBackButton.AutoSize = true;
            mBackButton.Location = new Point(311, 3);
            mBackButton.Name = "mBackButton";
            mBackButton.Size = new Size(75, 27);
            mBackButton.TabIndex = 2;
            mBackButton.Text = "&Back";
            mBackButton.UseVisualStyleBackColor = true;
            mBackButton.Click += OnBackButtonClick;
            //
            // mNextButton
            //
            mNextButton.AutoSize = true;
            mNextButton.Location = new Point(392, 3);
            mNextButton.Name = "mNextButton";
            mNextButton.Size = new Size(75, 27);
            mNextButton.TabIndex = 3;
            mNextButton.Text = "&Next";
            mNextButton.UseVisualStyleBackColor = true;
            mNextButton.Click += OnNextButtonClick;
            //
            // mFinishButton
            //
            mFinishButton.AutoSize = true;
            mFinishButton.DialogResult = DialogResult.Cancel;
            mFinishButton.Location = new Point(473, 3);
            mFinishButton.Name = "mFinishButton";
            mFinishButton.Size = new Size(75, 27);
            mFinishButton.TabIndex = 4;
            mFinishButton.Text = "&Finish";
            mFinishButton.UseVisualStyleBackColor = true;
            mFinishButton.Click += OnFinishButtonClick;
            //
            // mCancelButton
            //
            mCancelButton.AutoSize = true;
            mCancelButton.DialogResult = DialogResult.Cancel;
            mCancelButton.Location = new Point(554, 3);
            mCancelButton.Name = "mCancelButton";
            mCancelButton.Size = new Size(75, 27);
            mCancelButton.TabIndex = 5;
            mCancelButton.Text = "&Cancel";
            mCancelButton.UseVisualStyleBackColor = true;
            mCancelButton.Click += OnCancelButtonClick;
            //
            // mLanguageButton
            //
            mLanguageButton.AutoSize = true;
            mLanguageButton.Location = new Point(3, 3);
            mLanguageButton.Name = "mLanguageButton";
            mLanguageButton.Size = new Size(82, 27);
            mLanguageButton.TabIndex = 0;
            mLanguageButton.Text = "&Language";
            mLanguageButton.UseVisualStyleBackColor = true;
            mLanguageButton.Click += mLanguageButton_Click;
            //
            // mOptionsButton
            //
            mOptionsButton.AutoSize = true;
            mOptionsButton.Location = new Point(91, 3);
            mOptionsButton.Name = "mOptionsButton";
            mOptionsButton.Size = new Size(75, 27);
            mOptionsButton.TabIndex = 6;
            mOptionsButton.Text = "&Options";
            mOptionsButton.UseVisualStyleBackColor = true;
            mOptionsButton.Click += mOptionsButton_Click;
            //
            // mAboutButton
            //
            mAboutButton.AutoSize = true;
            mAboutButton.Location = new Point(172, 3);
            mAboutButton.Name = "mAboutButton";
            mAboutButton.Size = new Size(75, 27);
            mAboutButton.TabIndex = 1;
            mAboutButton.Text = "&About";
            mAboutButton.UseVisualStyleBackColor = true;
            mAboutButton.Click += mAboutButton_Click;
            //
            // mSaveTemplateButton
            //
            mSaveTemplateButton.AutoSize = true;
            mSaveTemplateButton.Location = new Point(253, 3);
            mSaveTemplateButton.Name = "mSaveTemplateButton";
            mSaveTemplateButton.Size = new Size(52, 27);
            mSaveTemplateButton.TabIndex = 2;
            mSaveTemplateButton.Text = "Save template";
            mSaveTemplateButton.UseVisualStyleBackColor = true;
            mSaveTemplateButton.Click += mSaveTemplateButton_Click;
            //
            // WizardBase
            //
            AcceptButton = mNextButton;
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = Color.White;
            CancelButton = mFinishButton;
            ClientSize = new Size(632, 375);
            Controls.Add(mContentPanel);
            Controls.Add(mTableLayout);
            Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
            KeyPreview = true;
            Name = "WizardBase";
            Text = "WizardBase";
            FormClosing += OnClosing;
            mTableLayout.ResumeLayout(false);
            mTableLayout.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion Designer
    }
}
