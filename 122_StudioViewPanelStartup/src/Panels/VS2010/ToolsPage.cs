using System;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Infrastructure;

namespace Studio.View.Panel.Startup.Panels.VS2010
{
	public partial class ToolsPage : UserControl, IPage
    {
        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="ToolsPage"/> class.
        /// </summary>
		public ToolsPage()
		{
			InitializeComponent();
			// Labels follow later language changes through this event; the designer texts are only
			// the initial values.
			LanguageResources.Manager.LanguageChanged += new EventHandler(Manager_LanguageChanged);
		}
        #endregion

		#region Event Handlers
		private void Manager_LanguageChanged(object sender, EventArgs e)
		{
            ChangeLanguage();
		}
		#endregion

        #region IResourceManaged Members

        /// <summary>
        /// Change the language
        /// </summary>
        /// <param name="rm"></param>
		public void ChangeLanguage(Melrovex.Globalization.IResourceManager rm)
		{
            // The resource manager argument is not used; the texts always come from
            // LanguageResources.
            ChangeLanguage();
		}

		#endregion

        private void OnRunTool(object sender, EventArgs e)
        {
            MessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), "TODO: starting tool...", "FennoZa S1 V3 TODO");
        }

        #region IPage Members

        /// <summary>
        /// Gets the identifier.
        /// </summary>
        /// <value>The identifier.</value>
        public string Id
        {
            // A fixed key, unlike Title, so the page keeps the same identity when the language
            // changes.
            get { return "tools"; }
        }

        /// <summary>
        /// Gets the title.
        /// </summary>
        /// <value>The title.</value>
        public string Title
        {
            get { return LanguageResources.GetString("Tools"); }
        }

        /// <summary>
        /// Returns an instance of the control for a most "native" use in .NET (no wrapper would be needed)
        /// </summary>
        /// <value>The as control.</value>
        public Control AsControl()
        {
            return this;
        }

        #endregion
        #region ILanguageManaged Members

        /// <summary>
        /// Change Language
        /// </summary>
		public void ChangeLanguage()
		{
            // Uses the same "Tools" key as Title, so the heading and the page title always match.
            this.mDescriptionLabel.Text = LanguageResources.GetString("Tools");
            label2.Text = LanguageResources.GetString("MiCOMS1StudioRelatedTools");
		}

        #endregion
    }
}
