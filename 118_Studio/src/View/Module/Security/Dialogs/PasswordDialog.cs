/*
 * A modal password prompt whose outcome the caller reads from Result and EnteredPassword after it
 * closes. Each showing resets Result to None and clears and focuses the box. OK is enabled only
 * while the box holds text. OK stores the text with OKClicked, Cancel sets CancelClicked, and any
 * other close is marked CloseClicked when the form closes.
 */
using System.Globalization;
using System.Windows.Forms;

namespace Studio.View.Module.Security.Dialogs
{
    public partial class PasswordDialog : Form
    {
        private string mEnteredPassword;
        public string EnteredPassword
        {
            get { return mEnteredPassword; }
            private set { mEnteredPassword = value; }
        }

        private PasswordDialogResult mResult;
        public PasswordDialogResult Result
        {
            get { return mResult; }
            private set { mResult = value; }
        }

        public PasswordDialog()
        {
            InitializeComponent();
            ChangeLanguage();
        }

        private void OnPasswordDialogShown(object sender, System.EventArgs e)
        {
            // Resetting on each showing lets OnFormClosed tell a button close from any other
            // close, even when the same dialog instance is shown again.
            Result = PasswordDialogResult.None;

            mPasswordBox.Text = string.Empty;
            mPasswordBox.Focus();
        }

        private void ChangeLanguage()
        {
            mTitleLabel.Text = Melrovex.Globalization.LanguageResources.GetString("S1StudioRequiresAPassword");
            mInfoLabel.Text = Melrovex.Globalization.LanguageResources.GetString("PleaseTypeThePassword");
            mOKButton.Text = Melrovex.Globalization.LanguageResources.GetString("OK");
            mCancelButton.Text = Melrovex.Globalization.LanguageResources.GetString("Cancel");
            mPasswordLabel.Text = Melrovex.Globalization.LanguageResources.GetString("Password");

            Text = string.Format(CultureInfo.InvariantCulture, "{0}", Melrovex.Globalization.LanguageResources.GetString("MiCOMS1StudioPassword"));
        }

        private void OnOKClick(object sender, System.EventArgs e)
        {
            Result = PasswordDialogResult.OKClicked;
            // EnteredPassword is set only on this path, so read it only when Result is OKClicked.
            EnteredPassword = mPasswordBox.Text;
            Close();
        }

        private void OnCancelClick(object sender, System.EventArgs e)
        {
            Result = PasswordDialogResult.CancelClicked;
            Close();
        }

        private void OnFormClosed(object sender, FormClosedEventArgs e)
        {
            // Only a close that bypassed both buttons, such as the title-bar close box, still has
            // None here.
            if (Result == PasswordDialogResult.None)
            {
                Result = PasswordDialogResult.CloseClicked;
            }
        }

        private void OnPasswordBoxTextChanged(object sender, System.EventArgs e)
        {                      
            // Clearing the box in the Shown handler also passes through here, so each showing
            // starts with OK disabled.
            mOKButton.Enabled = mPasswordBox.Text.Length != 0;
        }             
    }
}
