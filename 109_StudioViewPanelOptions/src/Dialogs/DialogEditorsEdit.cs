/*
 * A modal form that collects an external editor's name, executable path, default arguments and two
 * flags: a Tools-menu shortcut and locking the studio after launch. The caller seeds the private
 * fields through the constructor or the properties, and OnLoad copies them into the controls.
 * OnOkClick copies the control values back into the same fields, which the properties then expose
 * to the caller. OK stays disabled while the trimmed name or path text is blank. The form closes
 * with DialogResult.OK only when ValidData accepts the stored name and path. Outside design mode,
 * visible texts are replaced from the language resources when the form loads.
 */
#region Using Directives

using System;
using System.Text;
using System.Windows.Forms;

using Melrovex.Globalization;

using Studio.Infrastructure;
using Studio.View.Controls;

#endregion

namespace Studio.View.Panel.Options.Dialogs
{
    /// <summary>
    /// Dialog editors edit.
    /// </summary>
    public partial class DialogEditorsEdit : Form
    {
        /// <summary>
        /// OnKeyPress swallows these characters while they are typed into the name and path boxes;
        /// text assigned through Text, such as a Browse result, is not filtered.
        /// </summary>
        static char[] DISALLOWED_CHARS = {',', '?', '/', '<', '>', '*', '|'};

        #region Private Data Members

        /// <summary>
        /// These fields are input before the form loads, since OnLoad reads them, and output after
        /// OK, since OnOkClick writes them; the public properties read and write them directly.
        /// </summary>
        private string     mEditorName;
        private string     mEditorPath;
        private string     mEditorArguments;
        private bool       mAddShortcut;
        private bool       mLockStudio;

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the DialogEditorsEdit class.
        /// </summary>
        public DialogEditorsEdit()
            : this(string.Empty, string.Empty, string.Empty, false, true)
        { }

        /// <summary>
        /// Initializes a new instance of the DialogEditorsEdit class.
        /// </summary>
        public DialogEditorsEdit(string name, string path, string arguments, bool createShortcut, bool lockStudio)
        {
            mEditorName = name;
            mEditorPath = path;
            mEditorArguments = arguments;
            mAddShortcut = createShortcut;
            mLockStudio = lockStudio;
            
            // The fields are pushed into the controls only in OnLoad, so property values set after
            // construction but before showing still appear.
            InitializeComponent();
        }

        #endregion

        #region Methods

        /// <summary>
        /// Assigning the chosen file to the path box raises its TextChanged handler, which
        /// re-evaluates whether OK is enabled.
        /// </summary>
        private void OnBrowseClick(object sender, EventArgs e)
        {
            OpenFileDialog ofd = new OpenFileDialog();

            ofd.RestoreDirectory = true;

            if (ofd.ShowDialog() == DialogResult.OK)
            {
                mEditorPathTextBox.Text = ofd.FileName;
            }
        }
        /// <summary>
        /// Fails when the stored name or path is null or empty; arguments are not checked. Because
        /// OnOkClick trims first, a name of "   " fails here.
        /// </summary>
        private bool ValidData()
        {
            bool ret = true;
            
            if (String.IsNullOrEmpty(mEditorName))
            {
                ret = false;
            }
            if (String.IsNullOrEmpty(mEditorPath))
            {
                ret = false;
            }
            
            return ret;
        }

        /// <summary>
        /// The fields are overwritten even when validation fails, and the trimmed text is written
        /// back into both boxes. The OK button has no DialogResult of its own, so the assignment
        /// below is what closes the form; otherwise the form stays open.
        /// </summary>
        private void OnOkClick(object sender, EventArgs e)
        {
            mEditorName         = mEditorNameTextBox.Text.Trim();
            mEditorPath         = mEditorPathTextBox.Text.Trim();
            mEditorArguments    = mEditorArgsTextBox.Text;
            mAddShortcut        = mCBShortcut.Checked;
            mLockStudio         = mLockStudioBox.Checked;
            mEditorNameTextBox.Text = mEditorName;
            mEditorPathTextBox.Text = mEditorPath;
            if (ValidData())
            {
                this.DialogResult = DialogResult.OK;
            }
        }

        /// <summary>
        /// Closing on Cancel comes from the button's DialogResult.Cancel, not from this handler.
        /// </summary>
        private void OnCancelClick(object sender, EventArgs e)
        { }

        [CommandHandler("ChangeLanguage")]
        private void OnLoad(object sender, EventArgs e)
        {
            this.mEditorNameTextBox.Text = this.mEditorName;
            this.mEditorPathTextBox.Text = this.mEditorPath;
            this.mEditorArgsTextBox.Text = this.mEditorArguments;
            this.mCBShortcut.Checked     = this.mAddShortcut;
            this.mLockStudioBox.Checked = this.mLockStudio;
            // Compares the untrimmed fields exactly against the empty string, so a name of " "
            // still leaves OK enabled at this point.
            if (this.mEditorName.Equals(string.Empty) || this.mEditorPath.Equals(string.Empty))
                this.mButtonOk.Enabled = false;

            // Resource lookup is skipped inside the designer.
            if (!DesignMode)
                ChangeLanguage(LanguageResources.Manager);
        }

        /// <summary>
        /// Overwrites every designer-set caption and prompt; the title and Browse texts get "..."
        /// appended, so "Editor" becomes "Editor...".
        /// </summary>
        public void ChangeLanguage(IResourceManager rm)
        {
            this.mButtonCancel.Text = rm.GetString("Cancel");
            this.mButtonOk.Text = rm.GetString("OK");
            this.mLblInfo.Text = rm.GetString("PleaseEnterNameEndExecutionPath");
            this.mLblTitle.Text = String.Format("{0}...", rm.GetString("Editor"));
            this.mArgsLabel.Text = rm.GetString("Arguments");
            this.mEditorArgsTextBox.PromptText = rm.GetString("TypeDefaultEditorParametersHere");
            this.mBrowseButton.Text = String.Format("{0}...", rm.GetString("Browse"));
            this.mPathLabel.Text = rm.GetString("Path");
            this.mEditorPathTextBox.PromptText = rm.GetString("TypeEditorPathHereOrPressBrowse");
            this.mNameLabel.Text = rm.GetString("Name");
            this.mEditorNameTextBox.PromptText = rm.GetString("TypeEditorNameHere");
            this.mCBShortcut.Text = rm.GetString("AddShortcutToTheToolsMenu");
            this.Text = rm.GetString("FileEditorManagment");
            this.mLockStudioBox.Text = rm.GetString("LockStudioAfterLaunch");

        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the editor name.
        /// </summary>
        public string EditorName
        {
            get { return mEditorName; }
            set { mEditorName = value; }
        }

        /// <summary>
        /// Gets or sets the editor path.
        /// </summary>
        public string EditorPath
        {
            get { return mEditorPath; }
            set { mEditorPath = value; }
        }

        /// <summary>
        /// Gets or sets the editor arguments.
        /// </summary>
        public string EditorArguments
        {
            get { return mEditorArguments; }
            set { mEditorArguments = value; }
        }

        /// <summary>
        /// Gets or sets the flag if dialog should check the 'create shortcut' flag.
        /// </summary>
        public bool CreateShortcut
        {
            get { return mAddShortcut; }
            set { mAddShortcut = value; }
        }

        /// <summary>
        /// Gets or sets the flag if dialog should check the 'lock studio' flag.
        /// </summary>
        public bool LockStudio
        {
            get { return mLockStudio; }
            set { mLockStudio = value; }
        }
		
		#region Key Press

        /// <summary>
        /// Handles the KeyPress event of the control.
        /// </summary>
        /// <param name="sender">Event sender.</param>
        /// <param name="e">Event arguments.</param>
        private void OnKeyPress(object sender, KeyPressEventArgs e)
        {
            // IndexOf returns -1 for characters not in the list; setting Handled drops the
            // keystroke, so typing '*' in the path box leaves its text unchanged.
            if (Array.IndexOf(DISALLOWED_CHARS, e.KeyChar) >= 0)
                e.Handled = true;
        }

        #endregion

        #endregion

        /// <summary>
        /// Both text boxes use the same check, so editing either box re-tests both. For example, a
        /// name of "  " with a path of "C:\e.exe" trims the name to empty and disables OK.
        /// </summary>
        private void mEditorNameTextBox_TextChanged(object sender, EventArgs e)
        {
            if (!String.IsNullOrEmpty(mEditorNameTextBox.Text.Trim()) && !String.IsNullOrEmpty(mEditorPathTextBox.Text.Trim()))
            {
                mButtonOk.Enabled = true;
            }
            else
            {
                mButtonOk.Enabled = false;
            }
        }

        /// <summary>
        /// Mirrors the name handler, so a path change can re-enable OK when the name is already
        /// filled in.
        /// </summary>
        private void mEditorPathTextBox_TextChanged(object sender, EventArgs e)
        {
            if (!String.IsNullOrEmpty(mEditorNameTextBox.Text.Trim()) && !String.IsNullOrEmpty(mEditorPathTextBox.Text.Trim()))
            {
                mButtonOk.Enabled = true;
            }
            else
            {
                mButtonOk.Enabled = false;
            }
        }

	}
}
