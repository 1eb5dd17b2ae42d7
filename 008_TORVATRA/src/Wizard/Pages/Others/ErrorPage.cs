/*
 * Shows a wizard page saying the studio must be installed and naming which prerequisite check
 * failed, chosen from the two flags given to the constructor. The constructor stores the flags,
 * builds the controls, fills their text from the language resources and turns on the Finish and
 * Language buttons. ChangeLanguage runs the same text fill again after a language switch.
 */
using System.Windows.Forms;

using Melrovex.Globalization;

namespace TORVATRA.Wizard.Pages.Others
{
	/// <summary>
	/// Error page.
	/// </summary>
    public partial class ErrorPage : TORVATRAPageBase
    {
        private bool mIsComAvailable;
        private bool mAreFoldersAccessible;

        #region Constructor

        public ErrorPage(bool areFoldersAccessible, bool isComAvailable)
        {
            mName = "Error";
            // The flags must be stored before SetControlsTextInCurentLanguage runs, because it
            // reads them to choose the second message.
            mAreFoldersAccessible = areFoldersAccessible;
            mIsComAvailable = isComAvailable;
            

            InitializeComponent();
            SetControlsTextInCurentLanguage();

            mFinishVisible = true;
            mFinishEnabled = true;

            mLanguageVisible = true;
            mLanguageEnabled = true;
        }
        private void SetControlsTextInCurentLanguage()
        {
            this.MainMessage.Text = LanguageResources.GetString("MakeSureStudioIsInstalled");
            // When folders are accessible, only the COM message shows; otherwise, when COM is
            // available, only the folder message shows; otherwise both show, one per line.
            this.MissingElements.Text = mAreFoldersAccessible ? LanguageResources.GetString("ComNotRegistered") :
                                        mIsComAvailable ? LanguageResources.GetString("DMFoldersInaccessible") :
                                        string.Format("{0}\n{1}",LanguageResources.GetString("DMFoldersInaccessible"),LanguageResources.GetString("ComNotRegistered"));
        }
        #endregion

        #region Public Methods 

        public override void ChangeLanguage()
        {
            SetControlsTextInCurentLanguage();
            base.ChangeLanguage();
        }

        #endregion Public Methods

        #region Protected Methods

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion Protected Methods
    }
}
