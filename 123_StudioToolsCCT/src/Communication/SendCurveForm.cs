/*
 * Lets the user push the curve being edited to a connected device and then check what the device
 * reports back. A two-row grid shows the reference and version of the curve beside the values read
 * from the device through a shared CommunicationPresenter. Get Curve Ref opens the connection,
 * writes the domain and subdomain records, and reads the version and reference cells; it enables
 * Send only when the offline and online versions match. Send saves the curve to a temporary .crv
 * file through the owning CurveGraphForm, transmits it as a block, and runs the check again. It
 * then puts back the curve's original file name, directory and creation method.
 */
namespace Studio.Tools.CCT.Communication
{
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;
    using System.Resources;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using UserCurveTool.Languages;
    using Studio.Tools.CCT.Data;
    using Studio.Tools.CCT.Interface;
    using Studio.Tools.CCT.View.Commands;
    using Studio.Tools.CCT.View.GraphView;
	using System.IO;
    using CCTCommunicationsLib;

    /// <summary>
    /// This form contain: top labels, bottom buttons, and tree containers.
    /// </summary>
    public class SendCurveForm : Form, IView
    {

        #region [Constants]

        /// <summary>
        /// Domain value.
        /// </summary>
        public const int DOMAIN_VALUE = 6;

        /// <summary>
        /// Domain cell address.
        /// </summary>
        public const int DOMAIN_RECORD_ADDRESS = 4;

        /// <summary>
        /// SubDomain cell address.
        /// </summary>
        public const int SUBDOMAIN_RECORD_ADDRESS = 8;

        /// <summary>
        /// Number of supported sub-domains.
        /// </summary>
        private const int NUMBER_OF_SUBDOMAINS_SUPPORTED = 4;
        #endregion [Constants]

        #region [Variables]

        /// <summary>
        /// Grid column that holds the value taken from the in-memory curve; it matches the position
        /// of OfflineValue in the grid's column list.
        /// </summary>
        public int OFFLINE_COLUMN_INDEX = 0;

        /// <summary>
        /// Grid column that holds the value read back from the device; it matches the position of
        /// OnlineValue in the grid's column list.
        /// </summary>
        public int ONLINE_COLUMN_INDEX = 1;

        /// <summary>
        /// Presenter instance.
        /// </summary>
        private CommunicationPresenter mPresenter;

        /// <summary>
        /// Holds the curve to be sent.
        /// </summary>
        private Curve mCurve;

        /// <summary>
        /// Shadow-curve file name saved by StoreCurrentCurveParams before the curve is pointed at a
        /// temporary file, and written back by RestoreCurrentCurveParams.
        /// </summary>
        private string mCurveOriginalFileName;

        /// <summary>
        /// Shadow-curve directory saved and restored together with the file name, so the curve ends
        /// up where it was before Send.
        /// </summary>
        private string mCurveOriginalFileDir;

        /// <summary>
        /// Creation method saved before Send switches it to BySend, and restored afterwards.
        /// </summary>
        private Curve.CurveCreationMethod mCurveOriginalCreationMethod;
        /// <summary>
        /// Model Number cell address.
        /// </summary>
        public const int MODEL_NUMBER_RECORD_ADDRESS = 6;

        /// <summary>
        /// Determines if the curve is ready to be sent.
        /// </summary>
        private bool mReadyToSend;

        /// <summary>
        /// Device cell read by UpdateReferenceRecord; only its first 16 characters are shown.
        /// </summary>
        public const int REFERENCE_RECORD_ADDRESS = 24;

        /// <summary>
        /// Row index of the reference record in the grid.
        /// </summary>
        private int mReferenceRowIndex;

        /// <summary>
        /// Device cell read by UpdateVersionRecord; its value is a 16-bit number packing major and
        /// minor version bytes.
        /// </summary>
        public const int VERSION_RECORD_ADDRESS = 12;
        /// <summary>
        /// Grid row for the version, as returned by Rows.Add in FillValuesToAttributesControl;
        /// buttonUpload_Click compares the two columns of this row.
        /// </summary>
        private int mVersionRowIndex;

        /// <summary>
        /// The byte mask used to perfom quick and dirty convertions
        /// from Int (System.Convert.ToInt16) and Byte (System.Convert.ToByte)
        /// </summary>
        private const int byteMask = 0x00FF;
        #endregion [Variables]

        #region [Properties]

        /// <summary>
        /// Gets and Sets the current associatd Curve.
        /// </summary>
        public Curve Curve
        {
            get
            {
                return mCurve;
            }

            set
            {
                mCurve = value;
            }
        }

        /// <summary>
        /// Gets and Sets the transfered curve original filename.
        /// </summary>
        private string CurveOriginalFileName
        {
            get
            {
                return mCurveOriginalFileName;
            }

            set
            {
                mCurveOriginalFileName = value;
            }
        }

        /// <summary>
        /// Gets and Sets the transfered curve original fie direcortery
        /// </summary>
        private string CurveOriginalFileDir
        {
            get
            {
                return mCurveOriginalFileDir;
            }

            set
            {
                mCurveOriginalFileDir = value;
            }
        }

        /// <summary>
        /// Gets and Sets the transfered curve original CreationMethod.
        /// </summary>
        private Curve.CurveCreationMethod CurveOriginalCreationMethod
        {
            get
            {
                return mCurveOriginalCreationMethod;
            }

            set
            {
                mCurveOriginalCreationMethod = value;
            }
        }
        #endregion [Properties]

        #region [Constructors]
        /// <summary>
        /// Initializes a new instance of the SendCurveForm class.
        /// </summary>
        /// <param name="parent">The owner form.</param>
        /// <param name="curve">The curve to be sent.</param>
        public SendCurveForm(Form parent, Curve curve)
        {
            // Owner is set before the null check, so it is assigned even when the constructor then
            // throws.
            Owner = parent;

            // SendCurveForm must have a valid curve
            if (null == curve)
            {
                throw new ArgumentNullException("curve parameter", "SendCurveForm constructor: parameter is null.");
            }

            // The controls must exist before any of the steps below write to the text box, grid or
            // combo box.
            InitializeComponent();

            Curve = curve;
            textBoxCurveName.Text = Curve.NameLow;
            // Creates the grid rows and stores their indices; ChangeLanguage relies on those
            // indices when it relabels the row headers, so this call must come first.
            FillValuesToAttributesControl();
            // The presenter is created here, so every later handler can assume mPresenter is set.
            PresenterSetup();
            SetControlsVisibility();
            // Besides setting the captions, this rebuilds the characteristic list and relabels the
            // grid rows in the current language.
            ChangeLanguage(UserCurveTool.Languages.LanguageResources.Manager);

            // Registers handlers defined using the command handler attribute
            CommandManager.RegisterHandlers(this);

            // Must be at end of constructor, all the objects must be built here
            FillValuesToSubDomainControl();
        }

        /// <summary>
        /// Binds this form to the presenter instance and gives it the curve and the preferred
        /// connection settings. StayConnectionOpened is set to true so the connection stays open
        /// across the separate commands issued by Upload and Send.
        /// </summary>
        private void PresenterSetup()
        {
            mPresenter = CommunicationPresenter.Instance(this);
            mPresenter.StayConnectionOpened = true;
            mPresenter.Curve = this.Curve;
            mPresenter.CommSettings = ConnectionManager.GetPreferedConnectionParams();
        }

        /// <summary>
        /// Called from Dispose. It resets StayConnectionOpened before disposing the presenter, so
        /// the presenter is no longer asked to hold the connection open while it shuts down.
        /// </summary>
        protected void DisposeEx(bool disposing)
        {
            if (disposing)
            {
                if (mPresenter != null)
                {
                    mPresenter.StayConnectionOpened = false;

                    mPresenter.Dispose();
                }
            }
        }

        /// <summary>
        /// This function fills in the DataGridView that shows the readed record's values.
        /// </summary>
        private void FillValuesToAttributesControl()
        {
            // With no curve the offline cells stay empty instead of throwing, although the
            // constructor has already rejected a null curve.
            string curveName = String.Empty;
            if (Curve != null)
            {
                curveName = Curve.NameLow;

            }

            object[] o = { curveName, String.Empty };
            // Rows.Add returns the new row's index. It is stored through the property, which
            // clamps negative values to 0.
            ReferenceRowIndex = dataGridViewRecordsPresenter.Rows.Add(o);
            dataGridViewRecordsPresenter.Rows[ReferenceRowIndex].HeaderCell.Value = LanguageResources.GetString("Reference");

            string curveVersion = String.Empty;
            if (Curve != null && Curve.Template != null)
            {
                // The template id is what buttonUpload_Click compares with the version the device
                // reports in major.minor form, for example "1.2".
                curveVersion = Curve.Template.Id;
            }

            object[] o2 = { curveVersion, String.Empty };
            VersionRowIndex = dataGridViewRecordsPresenter.Rows.Add(o2);
            dataGridViewRecordsPresenter.Rows[VersionRowIndex].HeaderCell.Value = LanguageResources.GetString("Version");

            // Resize columns and row headers to fit their content
            dataGridViewRecordsPresenter.AutoResizeColumns();
            dataGridViewRecordsPresenter.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders;
        }

        /// <summary>
        /// Shows an OK-only error box owned by this form, with the localized "Error" caption, and
        /// returns the button the user pressed.
        /// </summary>
        public DialogResult ShowErrorInMessageBox(string errorText)
        {
            return MessageBox.Show(this,
                                   errorText,
                                   LanguageResources.GetString("Error"),
                                   MessageBoxButtons.OK,
                                   MessageBoxIcon.Error);
        }

        /// <summary>
        /// Verifies that the device matches this curve. It opens the connection, writes the
        /// identification records, reads the version and reference, and enables Send only when the
        /// versions match. It also runs after a successful Send to confirm the transfer.
        /// </summary>
        private void buttonUpload_Click(object sender, EventArgs e)
        {
            // Rebinds the curve before each use, so the presenter works on the curve this form
            // currently holds.
            mPresenter.Curve = Curve;
            mPresenter.Execute(ExecuteCommandTag.OpenConnection);

            // If the connection does not open, no records are touched and the Send button keeps
            // its previous state.
            if (OperationResultTag.Ok != mPresenter.TransferResult)
            {
                MessageBox.Show(this,
                                LanguageResources.GetString("ErrorDuringConnectionOpening"),
                                LanguageResources.GetString("Error"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error);
                return;
            }

            // check if the version is the same
            if (UploadDataToCurveIdentification() &&
                dataGridViewRecordsPresenter[OFFLINE_COLUMN_INDEX, VersionRowIndex].Value.ToString().ToLowerInvariant().Trim().
                    Equals(dataGridViewRecordsPresenter[ONLINE_COLUMN_INDEX, VersionRowIndex].Value.ToString().ToLowerInvariant().Trim()))
            {
                // Both version strings are lower-cased and trimmed before comparing, so " V1.0"
                // and "v1.0" count as equal.
                mReadyToSend = true;
            }
            else
            {
                mReadyToSend = false;
            }

            // Applies the new mReadyToSend value to the Send button.
            SetControlsVisibility();
        }

        /// <summary>
        /// Writes the domain, then the subdomain, then reads the version and the reference, in that
        /// order. A failed write shows an error and returns false. A failed read shows an error but
        /// still lets the method return true, and its online cell stays unchanged.
        /// </summary>
        private bool UploadDataToCurveIdentification()
        {
            if (!SendDomainRecord())
            {
                ShowErrorInMessageBox(LanguageResources.GetString("ErrorDuringSendingDomainRecord"));
                return false;
            }

            if (!SendSubDomainRecord())
            {
                ShowErrorInMessageBox(LanguageResources.GetString("ErrorDuringSendingSubdomainRecord"));
                return false;
            }

            if (!UpdateVersionRecord())
            {
                ShowErrorInMessageBox(LanguageResources.GetString("ErrorDuringReadingVersionRecord"));
            }

            if (!UpdateReferenceRecord())
            {
                ShowErrorInMessageBox(LanguageResources.GetString("ErrorDuringReadingReferenceRecord"));
            }

            return true;
        }

        /// <summary>
        /// Sends the curve to the device. It stamps domain and subdomain on the curve, saves it
        /// silently to a temporary file, transmits that file as a block, and on success re-checks
        /// the device. The curve's file location and creation method are restored on every path
        /// after StoreCurrentCurveParams.
        /// </summary>
        private void buttonSend_Click(object sender, EventArgs e)
        {
            // Downcast succeeds only if active-form is indeed a proper curve graph
            CurveGraphForm activeCurveGraphForm = Owner as CurveGraphForm;
            // The save step below needs the owning CurveGraphForm, so the send stops here when the
            // owner is another kind of form.
            if ((null == Curve) || (null == activeCurveGraphForm))
            {
                MessageBox.Show(this,
                                LanguageResources.GetString("InternalError"),
                                LanguageResources.GetString("Error"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error);
                return;
            }

            // The domain is stored on the curve as text, so the constant 6 becomes "6".
            Curve.Domain = DOMAIN_VALUE.ToString();
            try
            {
                // This throws when the placeholder entry (index 0) is selected. The catch reports
                // the error before the curve file state is changed, so nothing needs restoring
                // here.
                Curve.SubDomain = SubDomainFromBox;
            }
            catch (IndexOutOfRangeException ex)
            {
                MessageBox.Show(this,
                                ex.Message,
                                LanguageResources.GetString("InternalError"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error);
                return;
            }

            // Save current curve as a temp curve
            StoreCurrentCurveParams();

            #region [Saving temporary curve section]

            // Must call save silently ...

            // Save curve as a curve temporary file
            int saved = 0;

            // silent save current curve as a [Product] object
            saved = activeCurveGraphForm.SaveProductCurve();

            // SaveProductCurve returns 0 for a saved file. 1 means the user declined to save and
            // returns quietly. Any other value is reported as a failed save.
            if (0 != saved)
            {
                // The early returns in this block first call RestoreCurrentCurveParams, so the
                // shadow curve gets back its original file name, directory and creation method.
                if (1 == saved)
                {
                    // The user doesn't save the curve ...
                    RestoreCurrentCurveParams();
                    return;
                }

                MessageBox.Show(this,
                                LanguageResources.GetString("SavingFailed"),
                                LanguageResources.GetString("Error"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error);
                RestoreCurrentCurveParams();
                return;
            }

            #endregion [Saving temporary curve section]

            // transmmit the curve file as curve block
            saved = SendCurveToRelay();

            // SendCurveToRelay returns 0 on success and -1 otherwise. A failed transfer skips the
            // message and the re-check and falls through to the restore.
            if (0 == saved)
            {
                MessageBox.Show(this,
                                LanguageResources.GetString("OperationSuccess"),
                                LanguageResources.GetString("Information"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information);

                // Check that really the curve is the same on the device
                buttonUpload_Click(sender, e);
            }

            // Restore current curve params
            RestoreCurrentCurveParams();
        }

        /// <summary>
        /// Saves the shadow curve's file name, directory and creation method. It then points the
        /// shadow curve at a temporary file so the silent save in buttonSend_Click writes there and
        /// not over the user's file.
        /// </summary>
        private void StoreCurrentCurveParams()
        {
            CurveOriginalFileName = this.Curve.ShadowCurve.FileName;
            CurveOriginalFileDir = this.Curve.ShadowCurve.FileDir;
            CurveOriginalCreationMethod = this.Curve.CreationMethod;

            try
            {
                Curve.ShadowCurve.FileDir = System.IO.Path.GetTempPath();

                // Path.GetRandomFileName yields a random 8.3 name. Its extension is dropped and
                // ".crv" is added, so the temporary file has the curve extension.
                Curve.ShadowCurve.FileName = Path.GetFileNameWithoutExtension(Path.GetRandomFileName()) + ".crv";
            }
            catch (Exception)
            {
                // If the temporary location cannot be set up, it falls back to an empty directory
                // and the original file name.
                Curve.ShadowCurve.FileDir = String.Empty;
                Curve.ShadowCurve.FileName = CurveOriginalFileName;
            }
            // Marks the curve as created by sending while the temporary copy is saved and
            // transmitted. RestoreCurrentCurveParams puts the saved method back.
            Curve.CreationMethod = Curve.CurveCreationMethod.BySend;
        }

        /// <summary>
        /// The delete must run before the original name and directory are put back. FilePath still
        /// points at the temporary copy here, so reversing the order would target the user's own
        /// curve file.
        /// </summary>
        private void RestoreCurrentCurveParams()
        {
            // delete the curve temporary file
            try
            {
                // Delete temporary saved copy
                File.Delete(this.Curve.ShadowCurve.FilePath);
            }
            catch (Exception)
            {
            }

            // These three assignments undo StoreCurrentCurveParams field for field.
            this.Curve.ShadowCurve.FileName = CurveOriginalFileName;
            this.Curve.ShadowCurve.FileDir = CurveOriginalFileDir;
            this.Curve.CreationMethod = CurveOriginalCreationMethod;
        }

        /// <summary>
        /// Executes a read form online-record operation, MODEL_NUMBER_RECORD_ADDRESS of course.
        /// It is assmed tha comm. presenter is already setup and ready ofr use.
        /// </summary>
        /// <returns></returns>
        private string ReadOnlineModelNumber()
        {
            // Returns an empty string when the read fails or the presenter is missing, so callers
            // never get null from this path.
            string modelNumber = String.Empty;
            if (!ReadOnlineRecord(MODEL_NUMBER_RECORD_ADDRESS))
            {
                return modelNumber;
            }

            if (mPresenter != null)
            {
                modelNumber = mPresenter.ReceivedCellValue;
            }

            return modelNumber;
        }

        #endregion [Constructors]

        /// <summary>
        /// Asks the presenter to close the connection, warns the user if that fails, and closes the
        /// form in either case.
        /// </summary>
        private void buttonClose_MouseClick(object sender, MouseEventArgs e)
        {
            if ((mPresenter != null) || (mPresenter.IsConnectionOpened))
            {
                mPresenter.Execute(ExecuteCommandTag.CloseConnection);
                if (OperationResultTag.Ok != mPresenter.TransferResult)
                {
                    MessageBox.Show(this,
                                    LanguageResources.GetString("ErrorDuringConnectionClosing"),
                                    LanguageResources.GetString("Warning"),
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Error);
                }
            }

            Close();
        }

        /// <summary>
        /// Any change of characteristic makes an earlier check invalid, so Send is disabled until
        /// Get Curve Ref has run again for the new subdomain.
        /// </summary>
        private void comboBoxCurveCharacteristic_SelectedIndexChanged(object sender, EventArgs e)
        {
            mReadyToSend = false;
            SetControlsVisibility();
        }

        /// <summary>
        /// Upload needs a real characteristic, meaning any index above the placeholder at 0. Send
        /// needs a passed version check.
        /// </summary>
        private void SetControlsVisibility()
        {
            buttonUpload.Enabled = (comboBoxCurveCharacteristic.SelectedIndex > 0);

            buttonSend.Enabled = mReadyToSend;
        }

        #region [Data Grid Auxiliar Methods]
        /// <summary>
        /// Gets and sets a value with the down casted value of ReferenceRowIndex
        /// </summary>
        private int ReferenceRowIndex
        {
            get
            {
                return mReferenceRowIndex;
            }

            set
            {
                // Rows.Add never returns a negative index; the clamp keeps the stored index usable
                // as a row index in any case.
                if (value < 0)
                {
                    value = 0;
                }

                mReferenceRowIndex = value;
            }
        }

        /// <summary>
        /// Gets and sets a value with the down casted value of VersionRowIndex.
        /// </summary>
        private int VersionRowIndex
        {
            get
            {
                return mVersionRowIndex;
            }
            set
            {
                // Same clamp as ReferenceRowIndex, so a negative value is stored as row 0.
                if (value < 0)
                {
                    value = 0;
                }

                mVersionRowIndex = value;
            }
        }

        /// <summary>
        /// Writes a device value into the online column of the given row and resizes the columns to
        /// fit. Exceptions, such as a bad row index, are swallowed, so the grid just keeps its old
        /// value.
        /// </summary>
        private void UpdateOnlineRecordValueOnForm(int rowIndex, string value)
        {
            try
            {
                dataGridViewRecordsPresenter.Rows[rowIndex].Cells[ONLINE_COLUMN_INDEX].Value = value;
                dataGridViewRecordsPresenter.AutoResizeColumns();
            }
            catch(Exception)
            {
                // don't update anything ... all the errors are ignored
            }
        }
        #endregion

        /// <summary>
        /// Gets a values with the SubDOmain of the subDomainComboBox:
        /// <list type="bullet">
        /// <item>if index = 1..4 { -&gt; subDomain = ComboBox.index - 1 }</item>
        /// <item>else { -&gt; IndexOutOfRangeException is thrown }</item>
        /// </list>
        /// </summary>
        private int SubDomainFromBox
        {
            // The combo box holds the placeholder at index 0 and then "Curve 1" to "Curve 4". The
            // subdomain is the index minus one, so "Curve 3" at index 3 gives subdomain 2. Index
            // 0, or -1 when nothing is selected, throws.
            get
            {
                int resultSubdomain = 0;
                switch (comboBoxCurveCharacteristic.SelectedIndex)
                {
                    case 1:
                    case 2:
                    case 3:
                    case 4:
                        {
                            resultSubdomain = comboBoxCurveCharacteristic.SelectedIndex - 1;
                            break;
                        }
                    default:
                        {
                            throw new IndexOutOfRangeException(
                                LanguageResources.GetString("TheSubdomainRecordIsOutOfRange"));
                        }
                }

                return resultSubdomain;
            }

        }


        /// <summary>
        /// This method fills the subdomain combobox with the
        /// "not selected" entry followed by the supported curves.
        /// </summary>
        public void FillValuesToSubDomainControl()
        {
            // The null check lets this run safely even when the combo box has not been created.
            ComboBox cb = this.comboBoxCurveCharacteristic;
            if (null == cb)
            {
                return;
            }

            // -Clears items
            ResetSubdomain(cb);
            cb.BeginUpdate();

            // adds one entry per supported subdomain
            string curveSubdomainPreffix = LanguageResources.GetString("Curve") + " ";
            // The loop runs for 1 to 4, so the items get indices 1 to 4, which is exactly what
            // SubDomainFromBox accepts.
            for (int i = 1; i <= NUMBER_OF_SUBDOMAINS_SUPPORTED; i++)
            {

                string curveDesc = curveSubdomainPreffix + i.ToString();

                cb.Items.Add(curveDesc);
            }

            cb.EndUpdate();
        }

        /// <summary>
        /// This method reset the content of a combobox with the predefined
        /// "not selected" value.
        /// </summary>
        /// <param name="cb"></param>
        public void ResetSubdomain(ComboBox cb)
        {
            // Clearing first keeps the placeholder at index 0 when the list is rebuilt, for
            // example after a language change.
            cb.Items.Clear();
            cb.Items.Add(LanguageResources.GetString("SelectCharacteristic"));
            cb.SelectedIndex = 0;
        }

        /// <summary>
        /// Reads the version cell and shows it as "major.minor" in the online column. It returns
        /// false only when the read itself fails. A value that is not a valid Int16 is shown as an
        /// empty string and still counts as success.
        /// </summary>
        private bool UpdateVersionRecord()
        {
            if (!ReadOnlineRecord(VERSION_RECORD_ADDRESS))
            {
                return false;
            }

            string receivedValue = String.Empty;
            if (OperationResultTag.Ok == mPresenter.TransferResult)
            {
                try
                {
                    // For example, a received "258" parses to 0x0102 and becomes "1.2".
                    receivedValue = ConvertIntToVersionRecordFormat(Convert.ToInt16(mPresenter.ReceivedCellValue));
                }
                catch (Exception)
                {
                    // don't do anything the value is not a number, is not valid and then the value is an empty string
                }
            }

            UpdateOnlineRecordValueOnForm(VersionRowIndex, receivedValue);
            return true;
        }

        /// <summary>
        /// The low byte becomes the minor version and the next byte the major version. For example,
        /// 258 (0x0102) gives "1.2". For a negative value the shift keeps the sign, but the mask
        /// keeps only 8 bits, so -1 gives "255.255".
        /// </summary>
        private string ConvertIntToVersionRecordFormat(short p)
        {
            // just successfukl convertions, not to check anything else
            string minorVersion = Convert.ToString(p & byteMask);
            string majorVersion = Convert.ToString(p >> 8 & byteMask);
            return String.Format(@"{0}.{1}", majorVersion, minorVersion);
        }

        /// <summary>
        /// Packs "major.minor" into a short, with major in the high byte and minor in the low byte.
        /// For example, "1.0" gives 256 and "2.5" gives 517 (0x0205). "3" gives 768. Each part is
        /// masked to 8 bits, so a major of 300 becomes 44.
        /// </summary>
        private short ConvertVersionRecordFormatToInt(string p)
        {
            // Split into two parts and create a numeric value .......
            string[] splitedVersion = p.Split('.');
            int minorVersion = 0;
            int majorVersion = 0;
            try
            {
                // Split always returns at least one element, so the first test holds even for an
                // empty string. Parsing that empty part then throws and both parts fall back to 0.
                if (splitedVersion.GetLength(0) > 0)
                {
                    majorVersion = Convert.ToInt16(splitedVersion[0]);
                }
                if (splitedVersion.GetLength(0) > 1)
                {
                    minorVersion = Convert.ToInt16(splitedVersion[1]);
                }
            }
            catch(Exception)
            {
                // set the values to the default ones because sometihing wong was detected
                minorVersion = majorVersion = 0;
            }
            return (short)(((majorVersion & byteMask) << 8) | (minorVersion & byteMask));
        }

        /// <summary>
        /// Reads the reference cell and shows its first 16 characters, trimmed, in the online
        /// column. A value shorter than 16 characters makes Substring throw, and the cell is set to
        /// an empty string. The result follows the transfer status, not the parsing.
        /// </summary>
        private bool UpdateReferenceRecord()
        {
            if (!ReadOnlineRecord(REFERENCE_RECORD_ADDRESS))
            {
                return false;
            }

            // read the 16 bytes seeting them as string in strict mode, if anyone fails, pop the error
            string receivedValue = String.Empty;
            if (OperationResultTag.Ok == mPresenter.TransferResult)
            {
                try
                {
                    receivedValue = mPresenter.ReceivedCellValue.Substring(0, 16).Trim();
                }
                catch (Exception)
                {
                    // don't do anything the value is not a number, is not valid and then the value is an empty string
                    receivedValue = String.Empty;
                }
            }

            UpdateOnlineRecordValueOnForm(ReferenceRowIndex, receivedValue);
            return OperationResultTag.Ok == mPresenter.TransferResult;
        }

        /// <summary>
        /// Every device read goes through here. The presenter takes the address as state, runs the
        /// receive command, and leaves the data in ReceivedCellValue for the caller to read. The
        /// int address constants fit in ushort, so they convert implicitly.
        /// </summary>
        private bool ReadOnlineRecord(ushort cellAddress)
        {
            mPresenter.CellAddress = cellAddress;
            mPresenter.Execute(ExecuteCommandTag.ReceiveCellFrom);
            return OperationResultTag.Ok == mPresenter.TransferResult;
        }

        private bool WriteOnlineRecord(ushort cellAddress)
        {
            mPresenter.CellAddress = cellAddress;
            mPresenter.Execute(ExecuteCommandTag.SendCellTo);
            return OperationResultTag.Ok == mPresenter.TransferResult;
        }

        /// <summary>
        /// Returns false when there is no presenter or the domain command reports anything other
        /// than Ok.
        /// </summary>
        private bool SendDomainRecord()
        {
            if (mPresenter == null)
            {
                return false;
            }
            mPresenter.Execute(ExecuteCommandTag.ChangeDomainValue);
            if (OperationResultTag.Ok != mPresenter.TransferResult)
            {
                return false;
            }
            return true;
        }

        private bool SendSubDomainRecord()
        {
            if (mPresenter == null)
            {
                return false;
            }
            // Uses the same index-minus-one mapping as SubDomainFromBox but without its range
            // check. It relies on Upload being enabled only when an index above 0 is selected.
            mPresenter.SendValue = (comboBoxCurveCharacteristic.SelectedIndex - 1).ToString();
            mPresenter.CellAddress = SUBDOMAIN_RECORD_ADDRESS;
            mPresenter.Execute(ExecuteCommandTag.ChangeSubDomainValue);
            if (OperationResultTag.Ok != mPresenter.TransferResult)
            {
                return false;
            }
            return true;
        }

        private bool SendVersionRecord()
        {
            if(mPresenter == null)
            {
                return false;
            }
            mPresenter.SendValue = ConvertVersionRecordFormatToInt("1.0").ToString();
            mPresenter.CellAddress = VERSION_RECORD_ADDRESS;
            mPresenter.Execute(ExecuteCommandTag.ChangeVersionValue);
            if(OperationResultTag.Ok != mPresenter.TransferResult)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Transmits the curve bound to the presenter as one block and reports 0 for Ok or -1 for
        /// any other result. buttonSend_Click calls it only after the curve has been saved to its
        /// temporary file.
        /// </summary>
        public int SendCurveToRelay()
        {
            // Set curve asociated with presenter
            mPresenter.Curve = Curve;
            mPresenter.Execute(ExecuteCommandTag.SendBlockTo);

            if (OperationResultTag.Ok != mPresenter.TransferResult)
            {
                return -1;
            }

            return 0;
        }

        #region [Change Language Section and auxiliars]
        /// <summary>
        /// Change the language of buttons, tab pages and labells
        /// using the specified ResourceManager.
        /// </summary>
        /// <param name="rm">The resource manager used for languages.</param>
        [CommandHandler("ChangeLanguage")]
        public void ChangeLanguage(ResourceManager rm)
        {
            buttonClose.Text = rm.GetString("&Cancel");
            buttonSend.Text = rm.GetString("&Send");
            labelCurveName.Text = rm.GetString("CurveName") + @":";
            labelCurveCharacteristic.Text = rm.GetString("&CurveCharacteristic") + ":";
            buttonUpload.Text = rm.GetString("&GetCurveRef");
            OfflineValue.HeaderText = rm.GetString("OfflineValue");
            OnlineValue.HeaderText = rm.GetString("OnlineValue");
            // Form title
            this.Text = rm.GetString("SendCurve");
            // Rebuilding the list resets the selection to the placeholder, so a language change
            // also clears any earlier check and disables Send.
            FillValuesToSubDomainControl();
            UpdateDataGridViewRecordsPresenter();
        }

        /// <summary>
        /// Relies on the row indices set by FillValuesToAttributesControl. Before that runs both
        /// indices are 0, and an empty grid would make these lookups throw.
        /// </summary>
        private void UpdateDataGridViewRecordsPresenter()
        {
            dataGridViewRecordsPresenter.Rows[ReferenceRowIndex].HeaderCell.Value = LanguageResources.GetString("Reference");
            dataGridViewRecordsPresenter.Rows[VersionRowIndex].HeaderCell.Value = LanguageResources.GetString("Version");
        }

        #endregion

        /// <summary>
        /// Disposes the designer components, then the presenter through DisposeEx, then the base
        /// form. The presenter is released before the window itself goes away.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            DisposeEx(disposing);
            base.Dispose(disposing);
        }


        #region [Forms Init Methods]
        /// <summary>
        /// Builds a 5-by-7 table layout with thin fixed-width margins. It holds the name and
        /// characteristic rows, a grid that fills the stretching row, and a bottom row with Send
        /// and Close. Close is both the dialog's cancel button and the source of
        /// DialogResult.Cancel.
        /// </summary>
        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.labelCurveName = new System.Windows.Forms.Label();
            this.labelCurveCharacteristic = new System.Windows.Forms.Label();
            this.textBoxCurveName = new System.Windows.Forms.TextBox();
            this.comboBoxCurveCharacteristic = new System.Windows.Forms.ComboBox();
            this.buttonUpload = new System.Windows.Forms.Button();
            this.dataGridViewRecordsPresenter = new System.Windows.Forms.DataGridView();
            this.buttonClose = new System.Windows.Forms.Button();
            this.buttonSend = new System.Windows.Forms.Button();
            this.dataSetCurvesParameters = new System.Data.DataSet();
            this.dataTableCurves = new System.Data.DataTable();
            this.dataColumnCurveAttribute = new System.Data.DataColumn();
            this.dataColumnSendingCurve = new System.Data.DataColumn();
            this.dataColumnConfigCurve = new System.Data.DataColumn();
            this.OfflineValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.OnlineValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewRecordsPresenter)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataSetCurvesParameters)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataTableCurves)).BeginInit();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 5;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 8F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 75.15528F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 24.84472F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80F));
            this.tableLayoutPanel1.Controls.Add(this.labelCurveName, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelCurveCharacteristic, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.textBoxCurveName, 2, 1);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxCurveCharacteristic, 2, 2);
            this.tableLayoutPanel1.Controls.Add(this.buttonUpload, 3, 2);
            this.tableLayoutPanel1.Controls.Add(this.dataGridViewRecordsPresenter, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.buttonClose, 4, 5);
            this.tableLayoutPanel1.Controls.Add(this.buttonSend, 3, 5);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 7;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(521, 270);
            this.tableLayoutPanel1.TabIndex = 1;
            // 
            // labelCurveName
            // 
            this.labelCurveName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.labelCurveName.AutoSize = true;
            this.labelCurveName.Location = new System.Drawing.Point(11, 16);
            this.labelCurveName.Name = "labelCurveName";
            this.labelCurveName.Size = new System.Drawing.Size(105, 13);
            this.labelCurveName.TabIndex = 0;
            this.labelCurveName.Text = "Curve Name:";
            this.labelCurveName.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // labelCurveCharacteristic
            // 
            this.labelCurveCharacteristic.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.labelCurveCharacteristic.AutoSize = true;
            this.labelCurveCharacteristic.Location = new System.Drawing.Point(11, 44);
            this.labelCurveCharacteristic.Name = "labelCurveCharacteristic";
            this.labelCurveCharacteristic.Size = new System.Drawing.Size(105, 13);
            this.labelCurveCharacteristic.TabIndex = 2;
            this.labelCurveCharacteristic.Text = "Curve Characteristic:";
            this.labelCurveCharacteristic.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // textBoxCurveName
            // 
            this.textBoxCurveName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxCurveName.Location = new System.Drawing.Point(122, 13);
            this.textBoxCurveName.Name = "textBoxCurveName";
            this.textBoxCurveName.ReadOnly = true;
            this.textBoxCurveName.Size = new System.Drawing.Size(236, 20);
            this.textBoxCurveName.TabIndex = 1;
            // 
            // comboBoxCurveCharacteristic
            // 
            this.comboBoxCurveCharacteristic.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.comboBoxCurveCharacteristic.FormattingEnabled = true;
            this.comboBoxCurveCharacteristic.Location = new System.Drawing.Point(122, 40);
            this.comboBoxCurveCharacteristic.Name = "comboBoxCurveCharacteristic";
            this.comboBoxCurveCharacteristic.Size = new System.Drawing.Size(236, 21);
            this.comboBoxCurveCharacteristic.TabIndex = 3;
            this.comboBoxCurveCharacteristic.SelectedIndexChanged += new System.EventHandler(this.comboBoxCurveCharacteristic_SelectedIndexChanged);
            // 
            // buttonUpload
            // 
            this.buttonUpload.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.tableLayoutPanel1.SetColumnSpan(this.buttonUpload, 2);
            this.buttonUpload.Location = new System.Drawing.Point(364, 39);
            this.buttonUpload.Name = "buttonUpload";
            this.buttonUpload.Size = new System.Drawing.Size(154, 23);
            this.buttonUpload.TabIndex = 4;
            this.buttonUpload.Text = "Get Curve Ref";
            this.buttonUpload.UseVisualStyleBackColor = true;
            this.buttonUpload.Click += new System.EventHandler(this.buttonUpload_Click);
            // 
            // dataGridViewRecordsPresenter
            // 
            this.dataGridViewRecordsPresenter.AllowUserToAddRows = false;
            this.dataGridViewRecordsPresenter.AllowUserToDeleteRows = false;
            this.dataGridViewRecordsPresenter.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewRecordsPresenter.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.OfflineValue,
            this.OnlineValue});
            this.tableLayoutPanel1.SetColumnSpan(this.dataGridViewRecordsPresenter, 4);
            this.dataGridViewRecordsPresenter.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dataGridViewRecordsPresenter.Location = new System.Drawing.Point(11, 78);
            this.dataGridViewRecordsPresenter.Name = "dataGridViewRecordsPresenter";
            this.dataGridViewRecordsPresenter.Size = new System.Drawing.Size(507, 150);
            this.dataGridViewRecordsPresenter.TabIndex = 5;
            // 
            // buttonClose
            // 
            this.buttonClose.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.buttonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonClose.Location = new System.Drawing.Point(444, 234);
            this.buttonClose.Name = "buttonClose";
            this.buttonClose.Size = new System.Drawing.Size(74, 23);
            this.buttonClose.TabIndex = 7;
            this.buttonClose.Text = "Close";
            this.buttonClose.UseVisualStyleBackColor = true;
            this.buttonClose.MouseClick += new System.Windows.Forms.MouseEventHandler(this.buttonClose_MouseClick);
            // 
            // buttonSend
            // 
            this.buttonSend.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.buttonSend.Location = new System.Drawing.Point(364, 234);
            this.buttonSend.Name = "buttonSend";
            this.buttonSend.Size = new System.Drawing.Size(74, 23);
            this.buttonSend.TabIndex = 6;
            this.buttonSend.Text = "Send";
            this.buttonSend.UseVisualStyleBackColor = true;
            this.buttonSend.Click += new System.EventHandler(this.buttonSend_Click);
            // 
            // dataSetCurvesParameters
            // 
            this.dataSetCurvesParameters.DataSetName = "NewDataSet";
            this.dataSetCurvesParameters.Tables.AddRange(new System.Data.DataTable[] {
            this.dataTableCurves});
            // 
            // dataTableCurves
            // 
            this.dataTableCurves.Columns.AddRange(new System.Data.DataColumn[] {
            this.dataColumnCurveAttribute,
            this.dataColumnSendingCurve,
            this.dataColumnConfigCurve});
            this.dataTableCurves.Constraints.AddRange(new System.Data.Constraint[] {
            new System.Data.UniqueConstraint("Constraint1", new string[] {
                        "Curve Attribute"}, true)});
            this.dataTableCurves.Locale = new System.Globalization.CultureInfo("");
            this.dataTableCurves.PrimaryKey = new System.Data.DataColumn[] {
        this.dataColumnCurveAttribute};
            this.dataTableCurves.TableName = "Curves";
            // 
            // dataColumnCurveAttribute
            // 
            this.dataColumnCurveAttribute.AllowDBNull = false;
            this.dataColumnCurveAttribute.ColumnName = "Curve Attribute";
            this.dataColumnCurveAttribute.ReadOnly = true;
            // 
            // dataColumnSendingCurve
            // 
            this.dataColumnSendingCurve.ColumnName = "Setting Curve";
            this.dataColumnSendingCurve.ReadOnly = true;
            // 
            // dataColumnConfigCurve
            // 
            this.dataColumnConfigCurve.ColumnName = "Config Curve";
            this.dataColumnConfigCurve.ReadOnly = true;
            // 
            // OfflineValue
            // 
            this.OfflineValue.FillWeight = 120F;
            this.OfflineValue.HeaderText = "Offline Value";
            this.OfflineValue.Name = "OfflineValue";
            this.OfflineValue.ReadOnly = true;
            this.OfflineValue.Width = 120;
            // 
            // OnlineValue
            // 
            this.OnlineValue.FillWeight = 120F;
            this.OnlineValue.HeaderText = "Online Value";
            this.OnlineValue.Name = "OnlineValue";
            this.OnlineValue.ReadOnly = true;
            this.OnlineValue.Width = 120;
            // 
            // SendCurveForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.buttonClose;
            this.ClientSize = new System.Drawing.Size(521, 270);
            this.Controls.Add(this.tableLayoutPanel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(380, 250);
            this.Name = "SendCurveForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "SendCurveForm";
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewRecordsPresenter)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataSetCurvesParameters)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataTableCurves)).EndInit();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// IContainer to dispose resources
        /// </summary>
        private IContainer components;

        /// <summary>
        /// Main layout panel gluing everything together.
        /// </summary>
        private TableLayoutPanel tableLayoutPanel1;

        /// <summary>
        /// Combobox to select the curve characteristic
        /// </summary>
        private ComboBox comboBoxCurveCharacteristic;

        /// <summary>
        /// Label showing the Curve name
        /// </summary>
        private Label labelCurveName;

        /// <summary>
        /// Textbox displaying the curve name
        /// </summary>
        private TextBox textBoxCurveName;

        /// <summary>
        /// Label showing the used curve characteristic
        /// </summary>
        private Label labelCurveCharacteristic;

        /// <summary>
        /// button to close the form
        /// </summary>
        private Button buttonClose;

        /// <summary>
        /// Dataset holding the curve parameters
        /// </summary>
        private System.Data.DataSet dataSetCurvesParameters;

        /// <summary>
        /// Datatable showing the curve parameters
        /// </summary>
        private System.Data.DataTable dataTableCurves;

        /// <summary>
        /// Datacolumn showing the curve attribute
        /// </summary>
        private System.Data.DataColumn dataColumnCurveAttribute;

        /// <summary>
        /// Datacolumn showing the curve value
        /// </summary>
        private System.Data.DataColumn dataColumnSendingCurve;

        /// <summary>
        /// Preconfigured data column
        /// </summary>
        private System.Data.DataColumn dataColumnConfigCurve;

        /// <summary>
        /// button to read the curve reference from the device
        /// </summary>
        private Button buttonUpload;

        /// <summary>
        /// dataGridViewPresenter to show data
        /// </summary>
        private DataGridView dataGridViewRecordsPresenter;

        /// <summary>
        /// button to send the curve
        /// </summary>
        private Button buttonSend;

        #endregion [Forms Init Methods]
        /// <summary>
        /// Added first to the grid, so its position matches OFFLINE_COLUMN_INDEX.
        /// </summary>
        private DataGridViewTextBoxColumn OfflineValue;
        /// <summary>
        /// Added second to the grid, so its position matches ONLINE_COLUMN_INDEX.
        /// </summary>
        private DataGridViewTextBoxColumn OnlineValue;
   
    }
}
