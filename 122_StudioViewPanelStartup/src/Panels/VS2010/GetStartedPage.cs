/*
 * Shows the welcome page with introductory text and a link to help, and exposes it to its host
 * through the IPage members Id, Title and AsControl. The constructor builds the controls and
 * subscribes to the shared language-changed event. Both that event and ChangeLanguage(rm) end in
 * ChangeLanguage(), which reloads every label and the link text from LanguageResources.
 */
using System;
using System.Windows.Forms;
using Studio.Infrastructure;
using Studio.View.Library.Panel;
using Studio.View.Panel.Startup.Properties;
using Melrovex.Globalization;

namespace Studio.View.Panel.Startup.Panels.VS2010
{
    /// <summary>
    /// User control for the Get Started screen
    /// </summary>
    public partial class GetStartedPage : UserControl, IPage
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="GetStartedPage" /> class.
        /// </summary>
        public GetStartedPage()
        {
            InitializeComponent();

            // The link's visibility is decided once, here; a help panel registered after
            // construction does not make it appear.
            this.mMoreInfoButton.Visible = PanelsManager.Instance.ContainsInstance(@"HelpPanelModule");

            LanguageResources.Manager.LanguageChanged += Manager_LanguageChanged;
        }

        private void Manager_LanguageChanged(object sender, EventArgs e)
        {
            this.ChangeLanguage();
        }

        #region IPage Members

        /// <summary>
        /// The rm argument is ignored; all texts come from LanguageResources instead.
        /// </summary>
        public void ChangeLanguage(IResourceManager rm)
        {
            ChangeLanguage();
        }

        public string Id
        {
            get { return "getstarted"; }
        }

        public string Title
        {
            get { return LanguageResources.GetString("GettingStarted"); }
        }

        public Control AsControl()
        {
            return this;
        }

        #endregion IPage Members

        public void ChangeLanguage()
        {
            // These keys replace the designer's default texts, so the page shows the current
            // language only after this runs.
            this.mLabel1.Text = LanguageResources.GetString("MiCOMS1StudioEnablesYouToManageTheFennoZaDevices");
            this.mLabel2.Text = LanguageResources.GetString("MiCOMS1StudioCatersBoth");
            this.mTitleLabel.Text = LanguageResources.GetString("WelcomeToMelrovexTDMiCOMS1Studio");
            this.mLabel3.Text = LanguageResources.GetString("FeaturesInclude");
            this.mLabel4.Text = LanguageResources.GetString("FeaturesInclude2");

            this.mMoreInfoButton.Text = LanguageResources.GetString("LearnMore");
        }

        private void OnMoreInfoButtonClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // Show the help
            try
            {
               // Any exception from looking up or running the command is caught, so a click never
               // propagates an error.
               CommandManager.GetCommand("DocumentHelpShow").Execute();
            }
            catch (Exception)
            { }
        }

        // Prevents the page from white flickering when scrolling using the mouse
        protected override void OnScroll(ScrollEventArgs se)
        {
            base.OnScroll(se);

            // Passing true also invalidates every child control.
            Invalidate(true);
        }
    }
}
