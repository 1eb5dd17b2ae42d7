using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using Melrovex.Globalization;
using TORVATRA.Configuration;
using System.IO;
using System.Diagnostics;
using System.Globalization;
using TORVATRA.Dialog.AdvancedConfiguration;
using TORVATRA.Properties;
using TORVATRA.Driver.Common;


namespace TORVATRA.Wizard.Pages.AddRemove
{
    /// <summary> 
    /// Class that represents AddSelectSource Page which is the first page in the wizard.
    /// </summary>
    [DebuggerDisplay("Local Folder path = {mLocalFolderPath}, Server path = {mServerAddress}, CD Path = {mCdPath}")]
    public partial class AddSelectSourcePage : TORVATRAPageBase
    {
        /// <summary>
        /// Constant for HTTPS prefix
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private const string HTTPS_PREFIX = "https://";

        /// <summary>
        /// Constant for HTTP prefix
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private const string HTTP_PREFIX = "http://";

        /// <summary>
        /// Constant for FTP prefix
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private const string FTP_PREFIX = "ftp://";

        /// <summary>
        /// Constant for BOX prefix
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private const string BOX_PREFIX = "box://";

        ///<summary>
        /// Field containing path to select source
        ///</summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mLocalFolderPath;

        ///<summary>
        /// Field containing server address.
        ///</summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mServerAddress;

        ///<summary>
        /// Field containing path to CD-ROM.
        ///</summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mCdPath;

        /// <summary>
        /// Server name added to internet button
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mServerDescription = string.Empty;
        #region StaticFields

        ///<summary>
        /// Field that contains list of sites.
        ///</summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private static List<DMsServer> mSourceList;

        #endregion //StaticFields

        ///<summary>
        /// Field containing current source type.
        ///</summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private SourceTypeEnum mSource;

        ///<summary>
        /// Error provider for the local folder path.
        ///</summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ErrorProvider errorProvider;

        ///<summary>
        /// Currently selected server.
        ///</summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DMsServer mSelectedSource;

        ///<summary>
        /// List of templates.
        ///</summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<DMsTemplate> mDMsTemplateList;

        ///<summary>
        /// Currently selected template.
        ///</summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DMsTemplate mSelectedTemplate;

        #region Definitions
        /// <summary>
        /// Enumeration which defines what source is in use.
        /// </summary>
        public enum SourceTypeEnum : int
        {
            ///<summary>
            /// Sets source to CD-Rom.
            ///</summary>
            Cd,

            ///<summary>
            /// Sets source to LocalFolder.
            ///</summary>
            LocalFolder,

            ///<summary>
            /// Sets source to Server.
            ///</summary>
            Server,

            ///<summary>
            /// Sets source to Template.
            ///</summary>
            Template,

            ///<summary>
            /// Undefined source wath will set CD as default source.
            ///</summary>
            None,
        }
        #endregion //Definitions


        /// <summary>
        /// Constructor of class.
        /// </summary>
        public AddSelectSourcePage()
        {
            //Name of page
            mName = "AddSelectSource";

            //Initialize all components
            InitializeComponent();

            //Clear all string paths
            mLocalFolderPath = string.Empty;
            // Empty rather than null, so ServerPath can call Trim and the IsNullOrEmpty checks
            // behave the same before any source is chosen.
            mCdPath = string.Empty;
            mServerAddress = string.Empty;

            //Set source to none
            mSource = SourceTypeEnum.None;

            //Set all text for controls in current language
            SetControlsTextInCurentLanguage();

            //Next page in wizard
            mNextPages.Add("OperationProgress", false);

            //Instantiate list of sites
            mSourceList = new List<DMsServer>();

            //Disable combo box until 
            mComboBoxServerNames.Enabled = false;
            if (mComboBoxServerNames.Items.Count == 0)
            {
                mComboBoxServerNames.Items.Add(LanguageResources.GetString("ServerYetDontAdded"));
            }
            // The language refresh above can leave no selection, so the first entry is selected
            // again here. The combo holds at least one entry at this point, so index 0 exists.
            mComboBoxServerNames.SelectedIndex = 0;

            // The template combo stays disabled until the template option is checked. The list is
            // created here so the index check in the template handler can read Count.
            mComboBoxTemplates.Enabled = false;
            mDMsTemplateList = new List<DMsTemplate>();

            //Setup CD as default source.
            mCdRadioButton.Checked = true;
            // Checking the CD button above already raised CheckedChanged, so SourceChanged runs a
            // second time here. errorProvider is still null at this point; only the CD branch
            // runs, and it tests for null before using the provider.
            SourceChanged(null, null);
            
            //Instantiate error provider
            errorProvider = new ErrorProvider();

            //Setup error provider blink style to AlwaysBlink
            errorProvider.BlinkStyle = ErrorBlinkStyle.AlwaysBlink;
        }


        /// <summary>
        /// Function which sets text to all controls which should be displayed depending on current language.
        /// </summary>
        private void SetControlsTextInCurentLanguage()
        {
            mAdvancedButton.Text = LanguageResources.GetString("&Advanced");
            mRefreshButton.ToolTipText = LanguageResources.GetString("RefreshDrives");
            mRefreshButton.Text = LanguageResources.GetString("Refresh");
            mCdComboButton.Text = LanguageResources.GetString("Drive");
            mLocalFolderBrowseButton.Text = LanguageResources.GetString("Browse");
            // The leading '&' makes the first letter of the caption the access key.
            mCdRadioButton.Text = string.Format("&{0}", LanguageResources.GetString("CD_ROM"));
            mLocalFolderRadioButton.Text = LanguageResources.GetString("LocalFolder");
            mServerRadioButton.Text = LanguageResources.GetString("Internet");
            mTemplateRadioButton.Text = LanguageResources.GetString("Template");
            mCDDescription.Text = LanguageResources.GetString("SelectSourcePageCDDescription");
            mLocalFolderDescription.Text = LanguageResources.GetString("SelectSourcePageLocalFolderDescription");
            mServerSiteDescription.Text = LanguageResources.GetString("SelectSourcePageHTTPFTPDescription");
            mTemplateDescription.Text = LanguageResources.GetString("SelectSourcePageTemplateDescription");
            mWelcomeDescriptionLabel.Text = LanguageResources.GetString("SelectSourcePageMainDescription");
            mAddSelectSourceLabel.Text = LanguageResources.GetString("SelectSourcePageMainText");
            int current = mComboBoxServerNames.SelectedIndex;
            AddListToComboBox();
            // When current was -1, as on the first fill from the constructor, this test passes and
            // the selection is cleared again. The constructor selects index 0 afterwards.
            if (mComboBoxServerNames.Items.Count > current)
            {
                mComboBoxServerNames.SelectedIndex = current;
            }
            if (mComboBoxServerNames.Items.Count == 0)
            {
                mComboBoxServerNames.Items.Add(LanguageResources.GetString("ServerYetDontAdded"));
                mComboBoxServerNames.SelectedIndex = 0;

            }

            //CD drive option.
            if (SearchCD() == 1 && mCdComboButton.DropDown.Items[0].Enabled)
            {
                UpdateCDSource(mCdComboButton.DropDown.Items[0]);
            }

            //If nothing is selected in directory.
            if (mLocalFolderRadioButton.Checked == true && string.IsNullOrEmpty(mLocalFolderPathTextBox.Text.Trim()))
            {
                NextEnabled = false;
            }

            //If server address doesnt exist
            if (mServerRadioButton.Checked && string.IsNullOrEmpty(mServerAddress))
            {
                NextEnabled = false;
            }

            //Send Page changed event.
            SendPageChangedEvent();

        }

        /// <summary>
        /// Function which changes language of all items which may contain translated text.
        /// </summary>
        private void ChangeLanguageForDiscItem()
        {
            // Rewrites a caption only when ']' is not followed by a space. Example: "[E:\]x"
            // splits into "[E:\" and "x" and becomes "[E:\]" plus the NoDisc text. A caption
            // ending in ']' splits into one part and stays unchanged.
            if (mCdComboButton != null && mCdComboButton.DropDown != null && mCdComboButton.DropDown.Items != null && mCdComboButton.DropDown.Items.Count > 0)
            {
                string[] stringSeparators = new string[] { "]" };
                foreach (ToolStripItem item in mCdComboButton.DropDown.Items)
                {
                    if (!item.Text.Contains("] ") && item.Text.Contains("]"))
                    {
                        string[] result = item.Text.Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries);
                        if (result.Length == 2)
                        {
                            result[1] = LanguageResources.GetString("NoDisc");
                            item.Text = result[0] + "]" + result[1];
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Function which changes language of all controls on this page.
        /// </summary>
        public override void ChangeLanguage()
        {
            //Call function which changes text in controls which should be displayed depending on current language.
            SetControlsTextInCurentLanguage();

            //Call base function.
            base.ChangeLanguage();
        }

        /// <summary>
        /// Function that is called when entering page.
        /// </summary>
        /// <param name="previous">Previous page where user comes from.</param>
        public override void EnterPage(string previous)
        {
            //Call base function.
            base.EnterPage(previous);

            //CD drive option.
            if (mCdRadioButton.Checked == true && SearchCD() == 1 && mCdComboButton.DropDown.Items[0].Enabled)
            {
                UpdateCDSource(mCdComboButton.DropDown.Items[0]);
            }
            //Send Page changed event.
            SendPageChangedEvent();
            // The lists are reloaded before SourceChanged, so the branch for the checked option
            // sees fresh data.
            RefreshServerList();
            RefreshTemplateList();
            SourceChanged(null, null);
            TORVATRAAuth.ResetCounter();
        }

        /// <summary>
        /// Function that validates current page.
        /// </summary>
        /// <returns>True if page is valide; False otherwise.</returns>
        public override bool ValidatePage()
        {
            if (mCdRadioButton.Checked == true)
            {
                try
                {
                    if (mCdComboButton.Tag != null)
                    {
                        // The index location is reset to the defaults before each CD check, so the
                        // CD is always searched at the default place.
                        Commons.IndexPath = Commons.DefaultIndexPath; //Containes information about path where CMF file is located
                        Commons.IndexFileName = Commons.DefaultIndexFileName; //Containes information about CMF file name

                        // Example: with the Tag E:\DataModels the result is
                        // E:\DataModels\<IndexPath>\<IndexFileName>. If IndexPath is rooted,
                        // Path.Combine drops the drive part.
                        string index = Path.Combine(Path.Combine((string)mCdComboButton.Tag, Commons.IndexPath), Commons.IndexFileName);
                        if (!string.IsNullOrEmpty(index))
                        {
                            return File.Exists(index);
                        }
                        else
                            return false;
                    }
                    else
                        return false;
                }
                catch
                {
                    // Invalid path characters, a null index path or name, or a Tag that is not a
                    // string all land here and count as invalid.
                    return false;
                }
            }
            if (mLocalFolderRadioButton.Checked == true)
            {
                // The saved setting is copied into the text box first, so the setting is what gets
                // checked, not the previous text. The TextChanged handler then writes the same
                // value back into the setting and mLocalFolderPath.
                mLocalFolderPathTextBox.Text = Settings.Default.LocalSourcePath;
                // For C:\Models\index.xml this gives C:\Models, the folder searched for
                // description files and data model folders.
                string localFolderPath = string.IsNullOrEmpty(mLocalFolderPathTextBox.Text.Trim()) ? null : System.IO.Path.GetDirectoryName(mLocalFolderPathTextBox.Text.Trim());
                // The previous message is cleared first, so an old error does not stay after a
                // successful check.
                errorProvider.SetError(mLocalFolderPathTextBox, string.Empty);
                if (string.IsNullOrEmpty(mLocalFolderPathTextBox.Text.Trim()))
                {
                    return false;
                }
                if (!File.Exists(mLocalFolderPathTextBox.Text.Trim()))
                {
                    errorProvider.SetError(mLocalFolderPathTextBox, LanguageResources.GetString("FileDoesNotExist"));
                    return false;
                }

                // A missing description file only sets a message and does not fail validation. The
                // data model check below decides the result and may replace the message.
                if (!IsContainsDescriptions(localFolderPath))
                {
                    errorProvider.SetError(mLocalFolderPathTextBox, LanguageResources.GetString("DescriptionFileDontExist"));
                }
                if (!this.DataModelsFolderExist(mLocalFolderPathTextBox.Text.Trim()))
                {
                    errorProvider.SetError(mLocalFolderPathTextBox, LanguageResources.GetString("FolderWithDataModelsDontExist"));
                    return false;
                }
                else
                    return true;
            }
            if (mServerRadioButton.Checked == true)
            {
                // The server option passes only when a configured server is selected.
                if (mComboBoxServerNames.SelectedIndex < 0 || mComboBoxServerNames.SelectedIndex >= mSourceList.Count)
                {
                    return false;
                }
                mNextEnabled = true;
                return true;
            }
            // The template option, and the case where no option is checked, fall through to false.
            // For templates, Next is set by RefreshTemplateList instead.
            return false;
        }

        /// <summary>
        /// Check if folder contain description file
        /// </summary>
        /// <param name="folder"></param>
        /// <returns></returns>
        private bool IsContainsDescriptions(string folder)
        {
            // Only the top folder is searched. A name such as descriptions.en-US.xml fits the
            // pattern.
            string[] searchDefaultDescriptions = Directory.GetFiles(folder, "descriptions.*-*.xml", SearchOption.TopDirectoryOnly);
            if (searchDefaultDescriptions != null && searchDefaultDescriptions.Length > 0)
            {
                for (int i = 0; i < searchDefaultDescriptions.Length; i++)
                {
                    if (searchDefaultDescriptions[i].Contains("descriptions"))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// These subfolder names are looked for next to the selected index file.
        /// </summary>
        private const string IEC870Folder = "IEC870-5-103";
        private const string ModbusFolder = "Modbus";
        private const string CourierFolder = "Courier";

        /// <summary>
        /// Check if has default folders with Data Models
        /// </summary>
        /// <param name="path">Path of index file</param>
        /// <returns></returns>
        public bool DataModelsFolderExist(string path)
        {
            string folder = System.IO.Path.GetDirectoryName(path);
            string IEC880Path = System.IO.Path.Combine(folder, IEC870Folder);
            bool IEC870DMExist = System.IO.Directory.Exists(IEC880Path);
            bool IEC870HasData = false;
            bool ModbasHasData = false;
            bool CourierHasData = false;
            if (IEC870DMExist)
            {
                string[] folders = System.IO.Directory.GetDirectories(IEC880Path);
                string[] files = System.IO.Directory.GetFiles(IEC880Path);
                if (folders.Length <= 0 && files.Length <= 0)
                {
                    IEC870HasData = false;
                }
                else
                {
                    IEC870HasData = true;
                }
            }
            string ModbusPath = System.IO.Path.Combine(folder, ModbusFolder);
            bool ModbusDMExist = System.IO.Directory.Exists(ModbusPath);
            if (ModbusDMExist)
            {
                string[] folders = System.IO.Directory.GetDirectories(ModbusPath);
                string[] files = System.IO.Directory.GetFiles(ModbusPath);
                if (folders.Length <= 0 && files.Length <= 0)
                {
                    ModbasHasData = false;
                }
                else
                {
                    ModbasHasData = true;
                }
            }
            string CourierPath = System.IO.Path.Combine(folder, CourierFolder);
            bool CourierDMExist = System.IO.Directory.Exists(CourierPath);
            if (CourierDMExist)
            {
                string[] folders = System.IO.Directory.GetDirectories(CourierPath);
                string[] files = System.IO.Directory.GetFiles(CourierPath);
                if (folders.Length <= 0 && files.Length <= 0)
                {
                    CourierHasData = false;
                }
                else
                {
                    CourierHasData = true;
                }
            }
            // True when at least one of the three folders exists and holds any file or subfolder.
            // Example: an empty Modbus folder and a Courier folder holding one file give true. A
            // missing folder counts as empty.
            return IEC870HasData || ModbasHasData || CourierHasData;
        }

        /// <summary>
        /// Function which contains logic wich should be displayed when current server server changed
        /// </summary>
        private void SetupServerData(int selectIndex)
        {
            // An index outside the list, such as -1 or the placeholder entry while the list is
            // empty, leaves the previous server selection unchanged.
            if (selectIndex >= 0 && selectIndex < mSourceList.Count)
            {

                mSelectedSource = mSourceList[selectIndex];
                mServerAddress = mSourceList[selectIndex].Protocol + "://" + mSourceList[selectIndex].Path.Trim();
                mServerDescription = mSourceList[selectIndex].Description.Trim();
                TORVATRAAuth.AuthObject = Configuration.DMsServerAuth.AuthObjectsFactory.Create(mSourceList[selectIndex].AuthObject);
                // Servers not marked Editable never ask for credentials and reset the counter;
                // editable ones do ask.
                if (!mSourceList[selectIndex].Editable)
                {
                    TORVATRAAuth.AskForAuth = false;
                    TORVATRAAuth.ResetCounter();
                }
                else
                {
                    TORVATRAAuth.AskForAuth = true;
                }
            }
        }

        /// <summary>
        /// Search for available CD devices.
        /// </summary>
        /// <returns>Returns number of available CD-ROM drives</returns>
        private int SearchCD()
        {
            int nrOfItems = 0;
            Cursor.Current = Cursors.WaitCursor;
            try
            {
                //Get all drives available.
                DriveInfo[] driveInfos = DriveInfo.GetDrives();

                //Clear all items in "CD-ROM" drop down button
                mCdComboButton.DropDown.Items.Clear();

                // This flag is not reset for each drive. After the first ready drive, later drives
                // that are not ready go on to the file check, and its exception path disables them
                // instead.
                bool noDirectory = true;
                string drive = string.Empty;

                StringBuilder text = null;

                //Insert all CD-ROMs found into drop down button
                foreach (DriveInfo driveInfo in driveInfos)
                {
                    if (DriveType.CDRom == driveInfo.DriveType)
                    {
                        drive = driveInfo.Name;
                        text = new StringBuilder();
                        // Caption example: drive E:\ with label DM gives "[E:\]  DM" (two spaces);
                        // with no disc it gives "[E:\] " followed by the translated NoDisc text.
                        text.AppendFormat("[{0}] ", drive);

                        //Compose button caption from disk label and drive letter.
                        if (driveInfo.IsReady == true)
                        {
                            text.AppendFormat(" {0}", driveInfo.VolumeLabel);
                            noDirectory = false;
                        }
                        else
                        {
                            text.Append(LanguageResources.GetString("NoDisc"));
                        }

                        //Insert found CD-ROM drive into drop down button.
                        if (text != null && !string.IsNullOrEmpty(text.ToString()))
                        {
                            ToolStripItem item = mCdComboButton.DropDown.Items.Add(text.ToString());
                            // Example: drive E:\ gives the Tag E:\DataModels, the base that
                            // ValidatePage and CdPath use.
                            string path = Path.Combine(drive, "DataModels");
                            item.Tag = path;
                            item.Click += new EventHandler(OnCDDriveSelectionClick);

                            if (noDirectory)
                            {
                                item.Enabled = false;
                            }
                            else
                            {
                                try
                                {
                                    // A drive is usable only if its DataModels folder has at least
                                    // one .scdm or .cdm entry. GetFileSystemEntries counts folders
                                    // as well as files.
                                    if (Directory.GetFileSystemEntries(path, "*.scdm").Length == 0
                                        && Directory.GetFileSystemEntries(path, "*.cdm").Length == 0)
                                    {
                                        item.Enabled = false;
                                    }
                                }
                                catch (Exception ex)
                                {
                                    // A missing DataModels folder or a drive that is not ready
                                    // ends here. The item stays in the list, disabled, and is
                                    // still counted.
                                    Logger.TORVATRALog.Debug(ex.ToString());
                                    item.Enabled = false;
                                }
                            }

                            // Every optical drive found is counted, enabled or not, so a result of
                            // 1 means exactly one drive, not one usable disc. Callers therefore
                            // also check that the first item is enabled.
                            ++nrOfItems;
                        }
                    }
                }

                // The first usable drive is already selected here, so callers that then pick item
                // 0 repeat that selection.
                SelectDefaultCDSource();
            }
            catch (IOException ioEx)
            {
                // After a failure the count found so far is returned, and the drop-down may be
                // only partly filled.
                Logger.TORVATRALog.Debug(string.Format("IO Exception occured {0}", ioEx.Message));
            }
            catch (Exception ex)
            {
                Logger.TORVATRALog.Debug(string.Format("Exception occured {0}", ex.Message));
            }
            finally
            {
                // The wait cursor is reset in finally, so it is restored even when an exception is
                // logged.
                Cursor.Current = Cursors.Default;
            }

            return nrOfItems;
        }

        /// <summary>
        /// Function which searches first available CD and selects it as default source.
        /// </summary>
        private void SelectDefaultCDSource()
        {
            //Select first drive when it's available.

            try
            {
                int index = SearchFirstAvailableCD();

                // With no drives, index 0 fails the Count test and nothing changes.
                if (index > -1 && index < mCdComboButton.DropDown.Items.Count)
                {
                    if (mCdComboButton.DropDown.Items[index] != null && mCdComboButton.DropDown.Items[index].Enabled == true)
                    {
                        UpdateCDSource(mCdComboButton.DropDown.Items[index]);
                    }
                    else
                    {
                        mCdComboButton.Text = LanguageResources.GetString("Drive");
                        // Clearing the Tag makes ValidatePage's CD branch return false until
                        // another drive is picked.
                        mCdComboButton.Tag = null;
                        mNextEnabled = false;
                        SendPageChangedEvent();
                    }
                }
            }
            catch
            { }
        }

        /// <summary>
        /// Function which return index of first available CD ROM drive which contains DataModels
        /// </summary>
        /// <returns>Id of available drive.</returns>
        private int SearchFirstAvailableCD()
        {
            int i = 0;
            bool isFound = false;
            for (i = 0; i < mCdComboButton.DropDown.Items.Count; ++i)
            {
                if (mCdComboButton.DropDown.Items[i].Enabled)
                {
                    isFound = true;
                    break;
                }
            }

            // Returns 0 both when item 0 is enabled and when no item is, including an empty list,
            // so callers must check Enabled again.
            if (isFound)
                return i;
            else
                return 0; // better to show first drive anyway to user
        }

        /// <summary>
        /// Function which updates current CD drive as source of data models.
        /// </summary>
        /// <param name="item">Item which contains information about CD-ROM.</param>
        private void UpdateCDSource(ToolStripItem item)
        {
            if (item == null)
            {
                throw new ArgumentNullException("item");
            }
            //Update text on drop down button.
            mCdComboButton.Text = item.Text;
            // The Tag is copied to the drop-down button before validation because ValidatePage's
            // CD branch reads the button's Tag, not the item's.
            mCdComboButton.Tag = item.Tag;

            //try to validate page.
            if (ValidatePage())
            {
                //If success make source active.
                mCdPath = item.Tag.ToString();

                //Make page valid
                mNextEnabled = true;
            }
            else
            {
                mNextEnabled = false;
            }

            //Update page
            SendPageChangedEvent();
        }

        /// <summary>
        /// Function which handles click event on CD-ROM drive item in drop down button.
        /// </summary>
        /// <param name="sender">Sender of event.</param>
        /// <param name="e">Arguments of event.</param>
        private void OnCDDriveSelectionClick(object sender, EventArgs e)
        {
            UpdateCDSource(sender as ToolStripItem);
        }

        /// <summary>
        /// Function which handles click event on LocalFolderBrowseButton.
        /// </summary>
        /// <param name="sender">Sender of event.</param>
        /// <param name="e">Arguments of event.</param>
        private void OnLocalFolderBrowseButtonClick(object sender, EventArgs e)
        {
            using (OpenFileDialog dialog = new OpenFileDialog())
            {
                dialog.DefaultExt = "xml";
                dialog.FileName = "index.xml";
                dialog.Filter = "Index File|*.xml";
                dialog.ShowReadOnly = true;

                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    // The setting is written before validation because ValidatePage reloads the
                    // text box from Settings.Default.LocalSourcePath.
                    Settings.Default.LocalSourcePath = mLocalFolderPathTextBox.Text = dialog.FileName;
                    // Next is turned off and announced first, so a failed check leaves it off.
                    mNextEnabled = false;
                    SendPageChangedEvent();
                    if (ValidatePage())
                    {
                        mNextEnabled = true;
                        SendPageChangedEvent();
                    }
                }
            }
        }


        /// <summary>
        /// Function which calls when test ftp button clicked.
        /// </summary>
        /// <param name="sender">Sender of event.</param>
        /// <param name="e">Arguments of event.</param>
        private void OnFTPTestButtonClick(object sender, EventArgs e)
        {
            using (AdvancedConfigurationSite dialog = new AdvancedConfigurationSite())
            {
                if (dialog.ShowDialog() == DialogResult.OK)
                {
                    // The list is reloaded only when the dialog is confirmed.
                    RefreshServerList();
                }
            }
            NextEnabled = ValidatePage();
            SendPageChangedEvent();
            
        }

        /// <summary>
        /// Function which calls when currente server changed
        /// </summary>
        private void OnComboBoxServerNamesSelectedIndexChanged(object sender, EventArgs e)
        {
            // SelectedIndexChanged also fires when code sets SelectedIndex, so server data is
            // refreshed on programmatic changes too.
            int selectIndex = mComboBoxServerNames.SelectedIndex;
            SetupServerData(selectIndex);
        }

        /// <summary>
        /// Function which calls when current template changed
        /// </summary>
        private void OnComboTemplatesNamesSelectedIndexChanged(object sender, EventArgs e)
        {
            int selectIndex = mComboBoxTemplates.SelectedIndex;
            // An index outside the list leaves the previous template selected.
            if (selectIndex >= 0 && selectIndex < mDMsTemplateList.Count)
            {
                mSelectedTemplate = mDMsTemplateList[selectIndex];
            }
        }

        /// <summary>
        /// Function wich adds information from hard disk(Sites.xml) to comobobox
        /// </summary>
        private void AddListToComboBox()
        {
            try
            {
                if (mSourceList != null && mSourceList.Count > 0)
                {
                    mSourceList.Clear();
                }
                // mSourceList is static, so every instance of this page shares the reloaded list.
                mSourceList = DMsServersFile.GetCheckedSources();
                mComboBoxServerNames.Items.Clear();
                foreach (DMsServer source in mSourceList)
                {
                    mComboBoxServerNames.Items.Add(source.Description.Trim());
                }
                if (mComboBoxServerNames.Items.Count > 0)
                {
                    mComboBoxServerNames.Enabled = true;
                    // Setting the index raises SelectedIndexChanged, which runs SetupServerData.
                    mComboBoxServerNames.SelectedIndex = 0;
                    mNextEnabled = true;
                }
                else
                {
                    mComboBoxServerNames.Items.Clear();
                    mComboBoxServerNames.Items.Add(LanguageResources.GetString("ServerYetDontAdded"));
                    mComboBoxServerNames.SelectedIndex = 0;
                    mComboBoxServerNames.Enabled = false;
                    mNextEnabled = false;
                }
                // This repeats what the handler already did. With an empty list, the bounds check
                // in SetupServerData makes it do nothing.
                SetupServerData(0);

            }
            catch
            {
                // Any failure while reading the sites leaves an empty list, the placeholder entry
                // and Next off.
                mSourceList = new List<DMsServer>();
                mComboBoxServerNames.Items.Clear();
                mComboBoxServerNames.Items.Add(LanguageResources.GetString("ServerYetDontAdded"));
                mComboBoxServerNames.SelectedIndex = 0;
                mComboBoxServerNames.Enabled = false;
                mNextEnabled = false;
            }
        }

        /// <summary>
        /// Refresh list of servers and keep the current selection.
        /// </summary>
        private void RefreshServerList()
        {
            // Save current selection.
            int selectedIndex = mComboBoxServerNames.SelectedIndex;
            
            // Save current selected server.
            object selectedServer = mComboBoxServerNames.Items[selectedIndex];

            // Refresh list.
            AddListToComboBox();

            // Get index of server that was selected before refresh.
            int index = mComboBoxServerNames.Items.IndexOf(selectedServer);

            // Select server that was selected before refresh.
            if (index > -1 && index < mComboBoxServerNames.Items.Count)
            {
                // Matching is by displayed description, so duplicate descriptions resolve to the
                // first one. The placeholder text also matches itself when no server is
                // configured.
                mComboBoxServerNames.SelectedIndex = index;
                mNextEnabled = true;
                SetupServerData(index);
            }
        }

        /// <summary>
        /// Refresh list of templates and keep the current selection.
        /// </summary>
        private void RefreshTemplateList()
        {
            // Save current selection.
            int selectedIndex = mComboBoxTemplates.SelectedIndex;
            // With no valid selection there is nothing to keep, so the list is simply reloaded.
            if (selectedIndex < 0 || selectedIndex >= mComboBoxTemplates.Items.Count)
            {
                this.AddTemplatesListToComboBox();
            }
            else
            {
                // Save current selected template.
                object selectedTemplate = mComboBoxTemplates.Items[selectedIndex];

                // Refresh list.
                this.AddTemplatesListToComboBox();

                // Get index of template that was selected before refresh.
                int index = mComboBoxTemplates.Items.IndexOf(selectedTemplate);

                // Select template that was selected before refresh.
                if (index > -1 && index < mComboBoxTemplates.Items.Count)
                {
                    mComboBoxTemplates.SelectedIndex = index;
                    mNextEnabled = true;
                    // mDMsTemplateList and the combo are filled in the same loop, so a combo index
                    // is also a list index.
                    mSelectedTemplate = mDMsTemplateList[index];
                    return;
                }
            }
            // Falls back to the first template. With no templates, Next keeps its previous state.
            if (mComboBoxTemplates.Items.Count > 0)
            {
                mComboBoxTemplates.SelectedIndex = 0;
                mNextEnabled = true;
                mSelectedTemplate = mDMsTemplateList[0];
            }
        }       

        /// <summary>
        /// Reloads the templates from their file and lists their trimmed names in file order.
        /// </summary>
        private void AddTemplatesListToComboBox()
        {
            try
            {
                if (this.mDMsTemplateList != null && this.mDMsTemplateList.Count > 0)
                {
                    this.mDMsTemplateList.Clear();
                }
                DMsTemplatesFile templatesFile = new DMsTemplatesFile();
                this.mDMsTemplateList = templatesFile.ReadTemplatesXmlFile();
                mComboBoxTemplates.Items.Clear();
                foreach (DMsTemplate source in mDMsTemplateList)
                {
                    mComboBoxTemplates.Items.Add(source.Name.Trim());
                }
            }
            catch
            {
                // A failed read, including a null result that makes the loop throw, leaves both
                // the list and the combo empty.
                mDMsTemplateList = new List<DMsTemplate>();
                mComboBoxTemplates.Items.Clear();
                mNextEnabled = false;
            }
        }

        /// <summary>
        /// Function which calls when source changed
        /// </summary>
        private void SourceChanged(object sender, EventArgs e)
        {
            // Next is turned off first, and each branch turns it back on only when its source is
            // ready. This handler runs for both the unchecked and the checked radio button, and it
            // reads Checked states rather than the sender.
            mNextEnabled = false;

            if (mTemplateRadioButton.Checked == true)
            {
                NextText = LanguageResources.GetString("Install");
                mComboButtonToolStrip.Enabled = false;
                mLocalFolderPathTextBox.Enabled = false;
                mLocalFolderBrowseButton.Enabled = false;
                mComboBoxServerNames.Enabled = false;
                mAdvancedButton.Enabled = false;
                mComboBoxTemplates.Enabled = true;
                // This turns Next back on when at least one template exists.
                RefreshTemplateList();
                
                SendPageChangedEvent();
                mSource = SourceTypeEnum.Template;
            }
            else
            {
                // The caption is assigned only when it differs, which undoes the Install caption
                // set for templates.
                if (string.IsNullOrEmpty(NextText) || !NextText.Equals(LanguageResources.GetString("Next")))
                {
                    NextText = LanguageResources.GetString("Next");
                }
                if (mCdRadioButton.Checked == true)
                {
                    if (this.errorProvider != null)
                    { 
                        this.errorProvider.SetError(this.mLocalFolderPathTextBox, string.Empty);
                    }
                    mComboButtonToolStrip.Enabled = true;
                    mLocalFolderPathTextBox.Enabled = false;
                    mLocalFolderBrowseButton.Enabled = false;
                    mComboBoxServerNames.Enabled = false;
                    mAdvancedButton.Enabled = false;
                    mComboBoxTemplates.Enabled = false;
                    mSource = SourceTypeEnum.Cd;
                    // A drive is picked automatically only when exactly one optical drive exists
                    // and it holds data models.
                    if (SearchCD() == 1 && mCdComboButton.DropDown.Items[0].Enabled)
                    {
                        UpdateCDSource(mCdComboButton.DropDown.Items[0]);
                    }
                }
                else if (mLocalFolderRadioButton.Checked == true)
                {
                    mComboButtonToolStrip.Enabled = false;
                    mLocalFolderPathTextBox.Enabled = true;
                    mLocalFolderBrowseButton.Enabled = true;
                    mComboBoxServerNames.Enabled = false;
                    mAdvancedButton.Enabled = false;
                    mComboBoxTemplates.Enabled = false;
                    SendPageChangedEvent();
                    if (!string.IsNullOrEmpty(Settings.Default.LocalSourcePath))
                    {
                        mLocalFolderPathTextBox.Text = Settings.Default.LocalSourcePath;
                    }

                    // ValidatePage is reached only with a non-empty path. It rewrites the text box
                    // from the saved setting and may show an error icon.
                    if (!string.IsNullOrEmpty(mLocalFolderPathTextBox.Text) && ValidatePage())
                    {
                        mNextEnabled = true;
                        SendPageChangedEvent();
                    }
                    mSource = SourceTypeEnum.LocalFolder;
                }
                // if Web Server RadioButton is selected
                else if (mServerRadioButton.Checked == true)
                {
                    // errorProvider is used without a null test, so this branch must not run
                    // before the constructor has created it.
                    errorProvider.SetError(mLocalFolderPathTextBox, string.Empty);
                    mComboButtonToolStrip.Enabled = false;
                    mLocalFolderPathTextBox.Enabled = false;
                    mLocalFolderBrowseButton.Enabled = false;
                    mComboBoxServerNames.Enabled = true;
                    mAdvancedButton.Enabled = true;
                    mComboBoxTemplates.Enabled = false;
                    // The combo is not rebuilt here. Its entries come from the last
                    // AddListToComboBox call, so combo indices match this list only while the
                    // sites file is unchanged in between.
                    mSourceList = DMsServersFile.GetCheckedSources();
                    mNextEnabled = ValidatePage();
                    SendPageChangedEvent();
                    mSource = SourceTypeEnum.Server;
                }
            }
        }

        /// <summary>
        /// Function which handles click event on refresh button.
        /// </summary>
        /// <param name="sender">Sender of event.</param>
        /// <param name="e">Arguments of event.</param>
        private void OnRefreshButtonClick(object sender, EventArgs e)
        {
            // With several drives, the else branch clears the choice, and SelectDefaultCDSource
            // below then picks the first drive with data models.
            if (SearchCD() == 1 && mCdComboButton.DropDown.Items[0].Enabled)
            {
                UpdateCDSource(mCdComboButton.DropDown.Items[0]);
            }
            else
            {
                mCdComboButton.Text = LanguageResources.GetString("Drive");
                mCdComboButton.Tag = null;
                mNextEnabled = false;
                SendPageChangedEvent();
            }

            //Call select default cd source
            SelectDefaultCDSource();
        }

        private void mLocalFolderPathTextBox_TextChanged(object sender, EventArgs e)
        {
            // This runs for changes made by code as well, such as ValidatePage and the
            // LocalFolderPath setter, which keeps the setting and field equal to the text box.
            Settings.Default.LocalSourcePath = mLocalFolderPath = mLocalFolderPathTextBox.Text;
        }

        /// <summary>
        /// Property that contains source type.
        /// </summary>
        public SourceTypeEnum Source
        {
            get
            {
                return mSource;
            }

            set
            {
                // Checking a radio button runs SourceChanged, which overwrites mSource. Setting
                // None while CD is unchecked therefore ends as Cd, but if CD is already checked it
                // stays None.
                mSource = value;
                switch (mSource)
                {
                    case SourceTypeEnum.Cd:
                    case SourceTypeEnum.None:
                        mCdRadioButton.Checked = true;
                        break;

                    case SourceTypeEnum.LocalFolder:
                        mLocalFolderRadioButton.Checked = true;
                        break;

                    case SourceTypeEnum.Server:
                        mServerRadioButton.Checked = true;
                        break;
                    case SourceTypeEnum.Template:
                        mTemplateRadioButton.Checked = true;
                        break;
                }
            }
        }


        /// <summary>
        /// Property that contains local folder path.
        /// </summary>
        public string LocalFolderPath
        {
            get
            {
                return mLocalFolderPath;

            }
            set
            {
                // Writing the text box raises TextChanged, which also stores the value in the
                // saved setting.
                mLocalFolderPath = mLocalFolderPathTextBox.Text = value;
            }
        }

        /// <summary>
        /// Property that contains path of DataModels directory on selected cd source.
        /// </summary>
        public string CdPath
        {
            get
            {
                return mCdPath;
            }
        }

        /// <summary>
        /// Property that contains path of server.
        /// </summary>
        public string ServerPath
        {
            get
            {
                return GetServerAddressWithPrefix(mServerAddress.Trim());
            }
        }

        /// <summary>
        /// Function which gets server address with url prefix.
        /// </summary>
        /// <param name="serverAddress">Server address raw string.</param>
        /// <returns>Server address with url prefix.</returns>
        private static string GetServerAddressWithPrefix(string serverAddress)
        {
            string result = serverAddress;

            CompareInfo comparer = CultureInfo.InvariantCulture.CompareInfo;
            //Check for default HTTP prefix.
            if (comparer.IsPrefix(serverAddress, HTTP_PREFIX) == false &&
            comparer.IsPrefix(serverAddress, FTP_PREFIX) == false &&
            comparer.IsPrefix(serverAddress, HTTPS_PREFIX) == false &&
            comparer.IsPrefix(serverAddress, BOX_PREFIX) == false)
            {
                result = HTTP_PREFIX + result;
            }

            return result;
        }

        /// <summary>
        /// Server description
        /// </summary>
        public string ServerDescription
        {
            get { return mServerDescription; }
        }

        /// <summary>
        /// Function that returns next page in wizard as string.
        /// </summary>
        public override string Next
        {
            get
            {
                // This must match the page name registered in mNextPages in the constructor.
                return "OperationProgress";
            }
        }

        /// <summary>
        /// Property that contains name of source protocol
        /// </summary>
        public string SelectedSourceProtocol
        {
            // Valid only after a server has been accepted. mSelectedSource stays null until
            // SetupServerData takes an index in range, and reading this before then throws
            // NullReferenceException.
            get { return mSelectedSource.Protocol; }
        }

        /// <summary>
        /// Property that contains selected source(FTP, HTTP, PATH)
        /// </summary>
        public string SelectedSourceAddress
        {
            get { return mSelectedSource.Path; }
        }

        public string SelectedTemplatePhisicalName
        {
            // mSelectedTemplate stays null until a template is selected, so reading this before
            // then throws NullReferenceException.
            get { return mSelectedTemplate.PhisicalName;}
        }
    }
}
