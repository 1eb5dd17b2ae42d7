/*
 * Base user control for wizard pages that holds each page's settings for the wizard's navigation
 * buttons (enabled, visible, caption), its name, the page it was entered from and a map of
 * follow-on pages. A page is activated through EnterPage, which records the previous page, resets
 * the cancel caption from language resources and raises PageStateChanged. Subclasses raise the
 * same event through SendPageChangedEvent after changing their state, because the property setters
 * raise nothing. ResetPage, ValidatePage and Next throw unless a subclass overrides them, so each
 * concrete page has to supply all three.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Resources;
using Melrovex.Globalization;

namespace TORVATRA.Wizard.Base
{
    public partial class WizardPageBase : UserControl, TORVATRA.Wizard.Base.Interface.IWizardPage, TORVATRA.Wizard.Base.Interface.IView
    {
        /// <summary>
        /// Not assigned in this class, and PageName returns it, so it stays null unless a subclass
        /// sets it.
        /// </summary>
        protected string mName;

#region public events

        /// <summary>
        /// Always raised with this page as sender and null event args, so handlers must not read
        /// from the args.
        /// </summary>
        public event EventHandler<EventArgs> PageStateChanged;

#endregion

#region private/protected member
        /// <summary>
        /// Created empty in the constructor, but the NextPages setter can replace it with another
        /// instance or with null.
        /// </summary>
        protected Dictionary<string, bool> mNextPages;
        protected string mPreviousPage;

        /// <summary>
        /// All enabled flags start false, so a page shows every button disabled until it turns them
        /// on.
        /// </summary>
        protected bool mNextEnabled = false;
        protected bool mPreviousEnabled = false;
        protected bool mCancelEnabled = false;
        protected bool mFinishEnabled = false;
        protected bool mLanguageEnabled = false;
        protected bool mSaveTemplateEnabled = false;

        /// <summary>
        /// These five have no initializer and so start false.
        /// </summary>
        protected bool mNextVisible;
        protected bool mPreviousVisible;
        protected bool mCancelVisible;
        protected bool mFinishVisible;
        protected bool mLanguageVisible;
        protected bool mAboutVisible = false;
        protected bool mOptionsVisible = false;
        protected bool mSaveTemplateVisible = false;

        protected string mNextText;
        /// <summary>
        /// Backs the AboutText property.
        /// </summary>
        protected string mAbortText;
        protected string mCancelText;
#endregion

        /// <summary>
        /// Protected, so only subclasses can create a page.
        /// </summary>
        protected WizardPageBase()
        {
            InitializeComponent();
            mNextPages = new Dictionary<string, bool>();
        }

#region public properties

       #region Enabled Properties

        /// <summary>
        /// DisplayName sets the name shown in the designer's property grid, and DefaultValue tells
        /// the designer which value needs no serializing.
        /// </summary>
        [DisplayName("WizardNextEnabled")]
        [DefaultValue(false)]
        public bool NextEnabled
        {
            get { return mNextEnabled; }
            set { mNextEnabled = value; }
        }

        [DisplayName("WizardPreviousEnabled")]
        [DefaultValue(false)]
        public bool PreviousEnabled
        {
            get { return mPreviousEnabled; }
            set { mPreviousEnabled = value; }
        }

        [DisplayName("WizardCancelEnabled")]
        [DefaultValue(false)]
        public bool CancelEnabled
        {
            get { return mCancelEnabled; }
            set { mCancelEnabled = value; }
        }

        [DisplayName("WizardFinishEnabled")]
        [DefaultValue(false)]
        public bool FinishEnabled
        {
            get { return mFinishEnabled; }
            set { mFinishEnabled = value; }
        }


        [DisplayName("WizardLanguageEnabled")]
        [DefaultValue(false)]
        public bool LanguageEnabled
        {
            get { return mLanguageEnabled; }
            set { mLanguageEnabled = value; }
        }

        [DisplayName("WizardSaveTemplateEnabled")]
        [DefaultValue(false)]
        public bool SaveTemplateEnabled
        {
            get { return mSaveTemplateEnabled; }
            set { mSaveTemplateEnabled = value; }
        }

        #endregion

        #region Visible Properties

        [DisplayName("WizardNextVisible")]
        [DefaultValue(true)]
        public bool NextVisible
        {
            get { return mNextVisible; }
            set { mNextVisible = value; }
        }

        [DisplayName("WizardPreviousVisible")]
        [DefaultValue(true)]
        public bool PreviousVisible
        {
            get { return mPreviousVisible; }
            set { mPreviousVisible = value; }
        }

        [DisplayName("WizardCancelVisible")]
        [DefaultValue(true)]
        public bool CancelVisible
        {
            get { return mCancelVisible; }
            set { mCancelVisible = value; }
        }

        [DisplayName("WizardFinishVisible")]
        [DefaultValue(true)]
        public bool FinishVisible
        {
            get { return mFinishVisible; }
            set { mFinishVisible = value; }
        }

        [DisplayName("WizardLanguageVisible")]
        [DefaultValue(true)]
        public bool LanguageVisible
        {
            get { return mLanguageVisible; }
            set { mLanguageVisible = value; }
        }

        [DisplayName("WizardAboutVisible")]
        [DefaultValue(false)]
        public bool AboutVisible
        {
            get { return mAboutVisible; }
            set { mAboutVisible = value; }
        }

        [DisplayName("WizardOptionsVisible")]
        [DefaultValue(false)]
        public bool OptionVisible
        {
            get { return mOptionsVisible; }
            set { mOptionsVisible = value; }
        }

        [DisplayName("WizardSaveTemplateVisible")]
        [DefaultValue(false)]
        public bool SaveTemplateVisible
        {
            get { return mSaveTemplateVisible; }
            set { mSaveTemplateVisible = value; }
        }
        #endregion

        #region Text Properties

        [DisplayName("WizardNextText")]
        public string NextText
        {
            get { return mNextText; }
            set { mNextText = value; }
        }

        [DisplayName("WizardAboutText")]
        public string AboutText
        {
            get { return mAbortText; }
            set { mAbortText = value; }
        }

        [DisplayName("WizardCancelText")]
        public string CancelText
        {
            get { return mCancelText; }
            set { mCancelText = value; }
        }

        #endregion

#endregion

        /// <summary>
        /// Throws unless overridden, so every concrete page must provide its own reset logic.
        /// </summary>
        public virtual void ResetPage()
        {
            throw new InvalidOperationException("This method must be overriden!");
        }



        /// <summary>
        /// Throws unless overridden, so each concrete page must supply its own validation.
        /// </summary>
        public virtual bool ValidatePage()
        {
            throw new InvalidOperationException("This method must be overriden!");
        }

        /// <summary>
        /// Throws unless overridden, so a page that does not override it fails as soon as Next is
        /// read.
        /// </summary>
        public virtual string Next
        {
            get { throw new InvalidOperationException("This method must be overriden!"); }
        }

        public string PageName
        {
            get { return mName; }
        }

        

        /// <summary>
        /// The previous page and cancel caption are stored before the event is raised, so handlers
        /// already see the new values. An override that skips the base call raises no event and
        /// leaves Previous unchanged.
        /// </summary>
        public virtual  void EnterPage(string previous)
        {
            mPreviousPage = previous;
            // Each entry overwrites any CancelText set earlier with the localized string looked up
            // under the key Abort.
            mCancelText = LanguageResources.GetString("Abort");
            if (PageStateChanged != null)
                PageStateChanged(this, null);
        }

        /// <summary>
        /// Empty hook that subclasses can override.
        /// </summary>
        public virtual void LeavePage()
        {
            
        }

        /// <summary>
        /// Holds the value passed to the most recent EnterPage call, and is null before the first
        /// call.
        /// </summary>
        public string Previous
        {
            get { return mPreviousPage; }
        }


        public Dictionary<string, bool> NextPages
        {
            get { return mNextPages; }
            set { mNextPages = value; }
        }

        /// <summary>
        /// The null check avoids a NullReferenceException when no handler is subscribed.
        /// </summary>
        protected void SendPageChangedEvent()
        {
            if (PageStateChanged != null)
                PageStateChanged(this, null);
        }

        /// <summary>
        /// Empty hook; a subclass overrides it to refresh its own texts after a language switch.
        /// </summary>
        public virtual void ChangeLanguage()
        {
        }
    }
}
