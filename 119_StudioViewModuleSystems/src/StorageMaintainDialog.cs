/*
 * A modal dialog that collects a storage name, description and file path, either choosing an
 * existing file (attach mode) or a new destination file. The path box is disabled, so the path
 * changes only through the Browse button or through code, and its full value is kept in
 * properFilePath while the box shows a shortened copy. The name box and the path are kept in step:
 * editing the name rebuilds the path in create mode, and writing the path copies its file name
 * back into the name box. CheckName and CheckPath set ErrorProvider messages and the OK button
 * state, and OnFormClosing runs them again before an OK close is allowed.
 */
using Melrovex.Common;
using Melrovex.Globalization;

using Studio.MsgBox;
using Studio.Infrastructure;
using Studio.Settings.Properties;
using Studio.View.Library;
using Studio.View.Library.Classes;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Windows.Forms;

namespace Studio.View.Module.Systems
{
    using Settings = Studio.Settings.Properties.Settings;

    public partial class StorageMaintainDialog : Form, IView
    {
        #region ctor

        public StorageMaintainDialog(string formTitle, string title, string name, string description, string path, bool attach)
        {
            // InitializeComponent must run first because every property below reads or writes the
            // designer's controls. mAttach is still false while the properties are set, so the
            // change handlers fired here validate in create mode. A non-empty path also rewrites
            // the name box to the path's file name without extension, while startName keeps the
            // name argument.
            InitializeComponent();
            StorageName = name;
            StorageDescription = description;
            StoragePath = path;
            StoragePassword = "*_*_*";
            this.Text = formTitle;
            Title = title;
            mAttach = attach;

            if (!DesignMode)
            {
                ChangeLanguage(LanguageResources.Manager);
            }
        }

        /// <summary>
        /// Opens with every field empty, in attach mode.
        /// </summary>
        public StorageMaintainDialog()
            : this(string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, true)
        {
        }

        #endregion ctor

        #region Properties

        public string Title
        {
            get
            {
                return mTitleLabel.Text;
            }

            set
            {
                mTitleLabel.Text = value;
            }
        }

        public bool StorageNameEditable
        {
            get
            {
                return mNameTextBox.Enabled;
            }

            set
            {
                mNameTextBox.Enabled = value;
            }
        }

        public bool StorageDescriptionEditable
        {
            get
            {
                return mDescriptionTextBox.Enabled;
            }

            set
            {
                mDescriptionTextBox.Enabled = value;
            }
        }

        /// <summary>
        /// The getter trims spaces. The setter records startName, which NameTextChangedFinished and
        /// OnBrowse compare against to tell whether the user edited the name.
        /// </summary>
        public string StorageName
        {
            get
            {
                return mNameTextBox.Text.Trim();
            }

            set
            {
                startName = value;
                mNameTextBox.Text = value;
            }
        }

        public string StorageDescription
        {
            get
            {
                return mDescriptionTextBox.Text;
            }

            set
            {
                mDescriptionTextBox.Text = value;
            }
        }

        public string StoragePassword
        {
            get
            {
                return mPasswordTextBox.Text;
            }

            set
            {
                mPasswordTextBox.Text = value;
            }
        }

        /// <summary>
        /// Returns the full path, not the possibly shortened box text. Setting it writes the box
        /// and so raises OnPathTextChanged, unless that handler has been unhooked.
        /// </summary>
        public string StoragePath
        {
            get
            {
                return properFilePath;
            }

            set
            {
                properFilePath = value;
                mPathTextBox.Text = TruncateValue(properFilePath);
            }
        }

        public bool StorageLoadAfterOperation
        {
            get
            {
                return mLoadStorageCheckBox.Checked;
            }

            set
            {
                mLoadStorageCheckBox.Checked = value;
            }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Collapses directory names into "..." one at a time from the left until the text fits in
        /// 65 characters or no later separator pair is found. For example, C:\aaaa\bbbb\f.ext
        /// becomes C:\...\bbbb\f.ext on the first pass, because the first pass removes the text
        /// between the separators at 2 and 7. The second pass finds the separator after the "..."
        /// and yields C:\...\...\f.ext. The loop stops when endIndex is -1.
        /// </summary>
        private string TruncateValue(string storagePathValue)
        {
            int startIndex = 1;
            int endIndex = 1;
            while (storagePathValue.Length > MAX_TEXT_BOX_PATH_LENGTH)
            {
                startIndex = storagePathValue.IndexOf(PATH_DELIMITER, startIndex) + 1;
                endIndex = storagePathValue.IndexOf(PATH_DELIMITER, startIndex + 1);
                if (endIndex <= startIndex)
                {
                    break;
                }
                storagePathValue = storagePathValue.Remove(startIndex, endIndex - startIndex);
                storagePathValue = storagePathValue.Insert(startIndex, "...");
            }
            return storagePathValue;
        }

        /// <summary>
        /// CheckElementName returns an error text, and an empty result clears the error icon and
        /// means the name is valid. It checks the untrimmed box text.
        /// </summary>
        private bool CheckName()
        {
            string nameError = TextTools.CheckElementName(mNameTextBox.Text);
            mErrorProvider.SetError(mNameTextBox, nameError);
            return (string.IsNullOrEmpty(nameError));
        }

        /// <summary>
        /// Enables OK from the path result alone. Callers that also check the name, such as
        /// OnNameTextChanged, set the button again afterwards.
        /// </summary>
        private bool CheckPath()
        {
            string pathError = CheckElementPath(StoragePath, this.mAttach);
            if (string.IsNullOrEmpty(pathError) && StoragePath.Length > MAX_SYSTEM_PATH_LENGTH)
            {
                pathError = LanguageResources.GetString("PathIsTooLong");
            }
            mErrorProvider.SetError(mPathTextBox, pathError);
            if (string.IsNullOrEmpty(pathError))
            {
                mButtonOk.Enabled = true;
            }
            else
            {
                mButtonOk.Enabled = false;
            }
            return (String.IsNullOrEmpty(pathError));
        }

        /// <summary>
        /// Returns an error text or an empty string. The length and emptiness checks run first,
        /// then the character checks on the whole path and on its file name. In attach mode the
        /// file must exist. Otherwise the folder must exist, the extension must end with the
        /// configured system extension, the file must not exist yet, and the path must contain a
        /// separator.
        /// </summary>
        private string CheckElementPath(string path, bool shouldExist)
        {
            if (path.Length > MAX_SYSTEM_PATH_LENGTH)
            {
                return LanguageResources.GetString("PathIsTooLong");
            }
            if (string.IsNullOrEmpty(path))
            {
                return LanguageResources.GetString("ThisFieldCannotBeEmpty");
            }

            if (path.IndexOfAny(Path.GetInvalidPathChars()) > -1)
            {
                return string.Format(CultureInfo.InvariantCulture, "{0} - {1}: {2}", path, LanguageResources.GetString("ThisNameCannotContainAnyOfTheFollowingCharacters"), TextTools.CharsAsString(Path.GetInvalidPathChars()));
            }

            char[] invalidChars = Path.GetInvalidFileNameChars();
            List<char> temp = new List<char>(invalidChars);

            invalidChars = temp.ToArray();
            string shortName = Path.GetFileName(path);
            if (shortName.IndexOfAny(invalidChars) > -1)
            {
                return string.Format(CultureInfo.InvariantCulture, "{0} - {1}: {2}", shortName, LanguageResources.GetString("ThisNameCannotContainAnyOfTheFollowingCharacters"), TextTools.CharsAsString(invalidChars));
            }
            if (shouldExist)
            {
                if (!File.Exists(path))
                {
                    return LanguageResources.GetString("FileNotExistOnDisk");
                }

                return string.Empty;
            }
            else
            {
                try
                {
                    // GetDirectoryName and the other calls can throw on malformed input; the catch
                    // below turns any such exception into the WrongPath message.
                    if (!Directory.Exists(Path.GetDirectoryName(path)))
                    {
                        return LanguageResources.GetString("DestinationFolderDoesNotExists");
                    }

                    if (!Path.GetExtension(path).EndsWith(Settings.Default.FileExtenstionSystem, StringComparison.InvariantCultureIgnoreCase))
                    {
                        return LanguageResources.GetString("WrongSystemFileExtension");
                    }

                    if (File.Exists(path))
                    {
                        return LanguageResources.GetString("FileAlreadyExists");
                    }
                    if (!path.Contains(Path.DirectorySeparatorChar.ToString()) && !path.Contains(Path.AltDirectorySeparatorChar.ToString()))
                    {
                        return LanguageResources.GetString("WrongPath");
                    }
                }

                catch (Exception)
                {
                    return LanguageResources.GetString("WrongPath");
                }

                return string.Empty;
            }
        }

        /// <summary>
        /// Unhooked so that setting StoragePath here does not raise OnPathTextChanged, which would
        /// write the name box again and re-enter this handler.
        /// </summary>
        private void OnNameTextChanged(object sender, EventArgs e)
        {
            mPathTextBox.TextChanged -= OnPathTextChanged;

            // The path is rebuilt only in create mode and only once a path exists or Browse has
            // chosen one. An invalid non-empty name leaves the path unchanged.
            if (!String.IsNullOrEmpty(StoragePath) || isPathChanged)
            {
                if (!mAttach)
                {
                    if ((CheckName() || String.IsNullOrEmpty(StorageName)))
                    {

                        try
                        {
                            // Cuts the path just after its last separator and takes that folder.
                            // For D:\data\old.X with name new, this gives D:\data and then
                            // D:\data\new.X. For a root path such as D:\old.X, GetDirectoryName
                            // returns no folder, so GetPathRoot supplies D:\.
                            string startDir = Path.GetDirectoryName(StoragePath.Remove(StoragePath.LastIndexOf(PATH_DELIMITER) + PATH_DELIMITER.Length));
                            if (String.IsNullOrEmpty(startDir))
                            {
                                startDir = Path.GetPathRoot(StoragePath);
                            }

                            if (string.IsNullOrEmpty(StorageName))
                            {
                                // if you haven't written anything in the
                                // name text box, then you should have
                                // start directory followed by delimiter

                                StoragePath = Path.Combine(startDir + PATH_DELIMITER, string.Format(CultureInfo.InvariantCulture, "{0}.{1}", StorageName, Settings.Default.FileExtenstionSystem));
                            }
                            else
                            {
                                // if you have typed something in the
                                // name textbox, then it will give you
                                // the appropriate path

                                StoragePath = Path.Combine(startDir, string.Format(CultureInfo.InvariantCulture, "{0}.{1}", StorageName, Settings.Default.FileExtenstionSystem));
                            }
                        }
                        catch (Exception ex)
                        {
                            Studio.Logger.EventLogger.Instance.WriteException(ex);
                        }
                    }
                }
            }

            // CheckPath runs first, so its own setting of the OK button is overridden here when
            // the name fails.
            if ((!CheckPath()) || (!CheckName()))
            {
                mButtonOk.Enabled = false;
            }
            else
            {
                mButtonOk.Enabled = true;
            }

            mPathTextBox.TextChanged += OnPathTextChanged;
        }

        /// <summary>
        /// Raised whenever StoragePath is assigned with this handler attached. Writing the name box
        /// raises OnNameTextChanged, so the box is written only when it differs.
        /// </summary>
        private void OnPathTextChanged(object sender, EventArgs e)
        {
            CheckPath();
            string nameWithoutExtension = Path.GetFileNameWithoutExtension(StoragePath);
            if (!mNameTextBox.Text.Equals(nameWithoutExtension))
            {
                mNameTextBox.Text = nameWithoutExtension;
            }
        }

        /// <summary>
        /// Runs when the name box loses focus. The flag tells OnBrowse not to overwrite a name the
        /// user typed.
        /// </summary>
        private void NameTextChangedFinished(object sender, EventArgs e)
        {
            isNameChanged = !startName.Equals(StorageName);
        }

        /// <summary>
        /// The designer gives the buttons Retry and Ignore results; these handlers replace them
        /// with OK and Cancel, which OnFormClosing tests.
        /// </summary>
        private void OnOK(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
        }

        private void OnCancel(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// A null manager leaves the designer texts in place. The description fields use the
        /// Comment keys.
        /// </summary>
        public void ChangeLanguage(IResourceManager rm)
        {
            if (rm == null)
            {
                return;
            }

            mButtonCancel.Text = rm.GetString("Cancel");
            mNameLabel.Text = rm.GetString("&Name");
            mNameTextBox.PromptText = rm.GetString("Name");
            mDescriptionLabel.Text = rm.GetString("&Comment");
            mDescriptionTextBox.PromptText = rm.GetString("Comment");
            mPathTextBox.PromptText = rm.GetString("PathToSystemFile");
            mPathLabel.Text = rm.GetString("PathToSystemFile");
            mLabelInformation.Text = string.Format("{0}.", rm.GetString("PleaseEnterNameDescriptionPathAndPasswordForSystem"));
        }

        /// <summary>
        /// The caret is placed near the end of the path so the file name part is visible, and both
        /// checks run so error icons and the OK state are correct before the first edit.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            mNameTextBox.Focus();

            if (mPathTextBox.Text.Length > 0)
            {
                mPathTextBox.SelectionStart = mPathTextBox.Text.Length - 1;
            }

            CheckName();
            CheckPath();
            base.OnLoad(e);
        }

        /// <summary>
        /// Only an OK close is validated; cancelling the close keeps the dialog open with the error
        /// icons shown. Any other result closes without checks.
        /// </summary>
        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            if (DialogResult == DialogResult.OK)
            {
                e.Cancel = !CheckName() || !CheckPath();
            }
            base.OnFormClosing(e);
        }

        /// <summary>
        /// Attach mode uses an open dialog that requires an existing file. Create mode uses a save
        /// dialog with no overwrite prompt; an existing file is instead rejected later by
        /// CheckElementPath.
        /// </summary>
        private void OnBrowse(object sender, EventArgs e)
        {
            FileDialog dlg = null;
            if (mAttach)
            {
                dlg = new OpenFileDialog();
                dlg.Title = LanguageResources.GetString("PleaseSelectStorageDatabaseFile");
                dlg.CheckFileExists = true;
            }
            else
            {
                dlg = new SaveFileDialog();
                dlg.Title = LanguageResources.GetString("PleaseSelectDestinationFolderAndStorageDatabaseName");
                (dlg as SaveFileDialog).OverwritePrompt = false;
            }

            dlg.RestoreDirectory = true;
            dlg.ValidateNames = true;
            dlg.CheckPathExists = true;
            dlg.AddExtension = true;
            dlg.DefaultExt = Settings.Default.FileExtenstionSystem;
            try
            {
                if (!string.IsNullOrEmpty(StoragePath))
                {
                    try
                    {
                        // Invalid characters are stripped from the name so that it matches the
                        // file name part of the path before that part is removed to find the
                        // starting folder. For example, D:\data\new.X leaves D:\data\ and then
                        // D:\data.
                        string storageName = StorageName;
                        char[] invalidchars = Path.GetInvalidFileNameChars();
                        if (storageName.IndexOfAny(invalidchars) > -1)
                        {
                            storageName = String.Join("", StorageName.Split(invalidchars));

                        }

                        dlg.InitialDirectory = Path.GetDirectoryName(StoragePath.Replace(string.Format(CultureInfo.InvariantCulture, "{0}.{1}", storageName, Settings.Default.FileExtenstionSystem), ""));
                        dlg.FileName = string.Format(CultureInfo.InvariantCulture, "{0}.{1}", StorageName, Settings.Default.FileExtenstionSystem);
                    }
                    catch (Exception ex)
                    {
                        Studio.Logger.EventLogger.Instance.WriteException(ex);
                        // Falls back to the per-user application data folder when the current path
                        // cannot be split.
                        dlg.InitialDirectory = AppData.UserAppDataPath(Application.CompanyName, Application.ProductName, Application.ProductVersion);
                    }
                }
                else
                {
                    dlg.InitialDirectory = AppData.UserAppDataPath(Application.CompanyName, Application.ProductName, Application.ProductVersion);
                    if (CheckName())
                    {
                        dlg.FileName = Path.Combine(AppData.UserAppDataPath(Application.CompanyName, Application.ProductName, Application.ProductVersion), StorageName);
                    }
                    else
                    {
                        string initalName = string.Format("{0}", LanguageResources.GetString("NewSystem"));
                        dlg.FileName = Path.Combine(AppData.UserAppDataPath(Application.CompanyName, Application.ProductName, Application.ProductVersion), initalName);
                    }
                }

                dlg.Filter = string.Format(CultureInfo.InvariantCulture, "{0}|*.{1}", LanguageResources.GetString("System"), Settings.Default.FileExtenstionSystem);
                // Dlg_FileOk keeps the dialog open when the chosen name is over the length limit.
                dlg.FileOk += Dlg_FileOk;
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    // Assigning the path raises OnPathTextChanged, which revalidates it and copies
                    // its file name into the name box.
                    StoragePath = dlg.FileName;
                    if (!mAttach)
                    {
                        // Lets OnNameTextChanged rebuild the path from later name edits.
                        isPathChanged = true;
                    }
                }
            }
            catch (PathTooLongException ex)
            {
                Studio.Logger.EventLogger.Instance.WriteException(ex);
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), string.Format("{0}.", LanguageResources.GetString("PathIsTooLong")), LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            catch (Exception ex)
            {
                Studio.Logger.EventLogger.Instance.WriteException(ex);
            }

            // Runs even when the dialog was cancelled. An unedited name is replaced by the current
            // file name, and startName is reset so the next edit is measured from here.
            if (!isNameChanged)
            {
                StorageName = Path.GetFileNameWithoutExtension(StoragePath);
            }
            startName = StorageName;
            isNameChanged = false;
        }

        /// <summary>
        /// Setting e.Cancel keeps the file dialog open so the user can pick a shorter path.
        /// </summary>
        private void Dlg_FileOk(object sender, CancelEventArgs e)
        {
            try
            {
                if ((sender as FileDialog).FileName.Length > MAX_SYSTEM_PATH_LENGTH)
                {
                    StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), string.Format("{0}.", LanguageResources.GetString("PathIsTooLong")), LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    e.Cancel = true;
                }
            }
            catch (PathTooLongException ex)
            {
                Studio.Logger.EventLogger.Instance.WriteException(ex);
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), string.Format("{0}.", LanguageResources.GetString("PathIsTooLong")), LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                e.Cancel = true;
            }
        }
        #endregion methods

        #region Values

        /// <summary>
        /// Upper bound on path length used by CheckElementPath, CheckPath and Dlg_FileOk.
        /// </summary>
        private static readonly int MAX_SYSTEM_PATH_LENGTH = 247;
        /// <summary>
        /// Length at which TruncateValue starts shortening the displayed path.
        /// </summary>
        private static readonly int MAX_TEXT_BOX_PATH_LENGTH = 65;
        private static string PATH_DELIMITER = Path.DirectorySeparatorChar.ToString();
        /// <summary>
        /// True selects an existing file; false chooses a new file and switches on the path
        /// rebuilding in OnNameTextChanged.
        /// </summary>
        private bool mAttach = false;
        /// <summary>
        /// Set after a successful browse in create mode; once set it stays set.
        /// </summary>
        private bool isPathChanged = false;
        private bool isNameChanged = false;
        /// <summary>
        /// Name value at the last assignment of StorageName, compared against by
        /// NameTextChangedFinished.
        /// </summary>
        private string startName;
        /// <summary>
        /// Full, untruncated path behind StoragePath.
        /// </summary>
        private string properFilePath = string.Empty;

        #endregion Values
    }
}
