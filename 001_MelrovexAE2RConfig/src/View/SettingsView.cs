/*
 * A WinForms user control that lists configured device connections in a grid, one row per INI key,
 * with buttons to set, change or clear a password and to test communication. AddConnData fills the
 * rows. A cell click or the Enter key sends a row to EditEntry or TestCommunication. EditEntry
 * writes an encrypted password straight into the INI file and then mirrors the change into the
 * parent form's IniManager and the grid cell. TestCommunication hands the INI path and key to a
 * BackgroundWorker, whose completion handler turns the native result code into a message. The
 * parent must be an AE2RConfigForm, and IniFilePath should be set before testing.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Text;
using System.Windows.Forms;

using Melrovex.AE2RConfig.Model;
using Melrovex.AE2RConfig.Toolbox;

namespace Melrovex.AE2RConfig.View
{
  public class SettingsView : UserControl
  {
    #region Constants

    /// <summary>
    /// Result code from NativeMethods.TestConn meaning success; it matches case 0 in
    /// TranslateTestCommunicationErrorCode.
    /// </summary>
    private const int C32_OK = 0;

    /// <summary>
    /// Result code 5: communication succeeded although the device needed no password.
    /// </summary>
    private const int OK_PASSWORD_NOTREQUIRED = 5;

    #endregion Constants

    #region Fields

    /// <summary>
    /// Starts empty and is passed unchanged to the native test, so testing before the path is
    /// assigned sends an empty path.
    /// </summary>
    private string mIniFilePath;
    /// <summary>
    /// One reusable worker; its IsBusy flag is what limits testing to one row at a time.
    /// </summary>
    private BackgroundWorker testCommBW;
    private IContainer components;
    private TextBox mPathTextBox;
    private Label mTitleLabel;
    private PictureBox mLogoPictureBox;
    private DataGridView mDataGridView;
    private Button mPathBrowseButton;
    private Label mPathLabel;
    private CustomTableLayoutPanel mHeaderTableLayoutPanel;
    private Panel mTopSeparatorPanel;
    private DataGridViewTextBoxColumn mEthernetDGC;
    private DataGridViewTextBoxColumn mDeviceDGC;
    private DataGridViewTextBoxColumn mBayDGC;
    private DataGridViewTextBoxColumn mININumDGC;
    private DataGridViewButtonColumn mPasswordDGC;
    private DataGridViewButtonColumn mCommunicationDGC;

    #endregion Fields

    #region Constructor

    public SettingsView()
    {
      InitializeComponent();

      this.mIniFilePath = String.Empty;

      // Handlers are attached once here, so repeated tests reuse the same worker without adding
      // duplicate handlers.
      this.testCommBW = new BackgroundWorker();
      this.testCommBW.DoWork += this.TestConnDoWork;
      this.testCommBW.RunWorkerCompleted += this.TestConnRunWorkerCompleted;
    }

    #endregion Constructor

    #region Properties

    public string IniFilePath
    {
      get
      {
        return this.mIniFilePath;
      }

      // Setting the path also refreshes the read-only text box through SetPathTextField.
      set
      {
        this.mIniFilePath = value;
        this.SetPathTextField(this.mIniFilePath);
      }
    }

    #endregion Properties

    #region Methods

    /// <summary>
    /// The array order must match the column order built in InitializeComponent: Ethernet, Device,
    /// Bus, INI #, Password, Communication. For example, passSet false gives a Password button
    /// reading "Set".
    /// </summary>
    public void AddConnData(string configurationName, string ethAddress, string devAddress, string bayAddress, bool passSet)
    {
      string passStatus = passSet ? "Change" : "Set";
      string[] data = { ethAddress, devAddress, bayAddress, configurationName, passStatus, "Test" };
      this.mDataGridView.Rows.Add(data);
    }

    public void Clear()
    {
      if (this.mDataGridView.Rows.Count > 0)
      {
        this.mDataGridView.Rows.Clear();
      }
    }

    /// <summary>
    /// Columns are addressed by collection index, and user reordering changes only display order,
    /// so 0 and 2 stay the Ethernet and Bus columns.
    /// </summary>
    public void SwitchSerialMode()
    {
      this.mTitleLabel.Text = "Serial Configuration File";
      this.mDataGridView.Columns[0].Visible = false;
      this.mDataGridView.Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
      this.mDataGridView.Columns[2].Visible = false;
    }

    public void SwitchModemMode()
    {
      this.mTitleLabel.Text = "Modem Configuration File";
      this.mDataGridView.Columns[0].Visible = false;
      this.mDataGridView.Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
      this.mDataGridView.Columns[2].Visible = false;
    }

    /// <summary>
    /// Restores the Ethernet and Bus columns and returns the Device column to content-based width.
    /// </summary>
    public void SwitchEthernetMode()
    {
      this.mTitleLabel.Text = "Ethernet Configuration File";
      this.mDataGridView.Columns[0].Visible = true;
      this.mDataGridView.Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
      this.mDataGridView.Columns[2].Visible = true;
    }

    private void SetPathTextField(string text)
    {
      // Hack: force horizontally float to the right, trick: add a space
      this.mPathTextBox.Text = text + " ";
      // The caret goes just before the appended space, so ScrollToCaret brings the end of a long
      // path into view.
      this.mPathTextBox.SelectionStart = text.Length;
      this.mPathTextBox.ScrollToCaret();
    }

    /// <summary>
    /// Picks the dialog from the cached INI value: an empty value opens SetPasswordDialog, anything
    /// else opens UpdatePasswordDialog, which may report that the password should be cleared. It
    /// returns silently without an AE2RConfigForm parent or when the dialog was not applied.
    /// </summary>
    private void EditEntry(int rowIndex)
    {
      AE2RConfigForm form = this.ParentForm as AE2RConfigForm;
      if (null == form)
      {
        return;
      }

      bool result = false;
      bool passSet = false;
      string iniNumber = (string)this.mDataGridView.Rows[rowIndex].Cells[this.mININumDGC.Name].Value;
      string iniPassword = form.IniManager.GetSetting("AE2R_PASSWORDS", iniNumber);
      string password = string.Empty;

      try
      {
        // Drag-and-drop on the form stays off while the dialogs and file writes run; the finally
        // block restores it even on early return.
        form.AllowDrop = false;

        if (String.IsNullOrEmpty(iniPassword))
        {
          using (SetPasswordDialog passwordDialog = new SetPasswordDialog())
          {
            passwordDialog.ShowDialog();
            result = passwordDialog.ApplyCilcked;
            password = passwordDialog.Password;
            passSet = true;
          }
        }
        else
        {
          using (UpdatePasswordDialog passwordDialog = new UpdatePasswordDialog())
          {
            passwordDialog.ShowDialog();
            result = passwordDialog.ApplyCilcked;
            passSet = passwordDialog.PasswordSet;
            password = passwordDialog.Password;
          }
        }

        if (!result)
        {
          return;
        }

        bool resWPPS = true;
        if (passSet)
        {
          try
          {
            // The buffer starts with a capacity of 22 and receives the encrypted text written by
            // NativeMethods.Encrypt.
            StringBuilder buffer = new StringBuilder(22);
            NativeMethods.Encrypt(password, buffer);
            // A nonzero return counts as success. The file is written first, and the cache and
            // grid cell change only after that succeeds, so all three stay in step.
            resWPPS = NativeMethods.WritePrivateProfileString("AE2R_PASSWORDS", iniNumber, buffer.ToString(), form.IniManager.IniFilePath) != 0;

            if (resWPPS)
            {
              form.IniManager.AddSetting("AE2R_PASSWORDS", iniNumber, buffer.ToString());
              this.mDataGridView.Rows[rowIndex].Cells[this.mPasswordDGC.Name].Value = "Change";
            }
          }
          catch (DllNotFoundException)
          {
            MessageBox.Show(
                Application.OpenForms[0],
                "The file AE2RTools.dll is missing. Please reinstall the application and try again.",
                "Error",
                MessageBoxButtons.OK,
                MessageBoxIcon.Error);
          }
        }
        else
        {
          // Clearing writes an empty value for the key rather than removing it from the file; the
          // cached setting is deleted and the button falls back to "Set".
          resWPPS =
            NativeMethods.WritePrivateProfileString("AE2R_PASSWORDS", iniNumber, String.Empty, form.IniManager.IniFilePath) != 0;

          if (resWPPS)
          {
            form.IniManager.DeleteSetting("AE2R_PASSWORDS", iniNumber);
            this.mDataGridView.Rows[rowIndex].Cells[this.mPasswordDGC.Name].Value = "Set";
          }
        }

        // Reached only when the native write returned zero, in either the set or the clear branch.
        if (!resWPPS)
        {
          String errorMessageFormat = "Unable to modify file “{0}”. " +
                                         "You do not have required privileges, file is used by another process or " +
                                         "the path is write protected.\nPlease choose another location to store data.";
          MessageBox.Show(
              this,
              String.Format(CultureInfo.InvariantCulture, errorMessageFormat, form.IniManager.IniFilePath),
              "Error",
              MessageBoxButtons.OK,
              MessageBoxIcon.Error);
        }
      }
      finally
      {
        form.AllowDrop = true;
      }
    }

    /// <summary>
    /// Rejects a second test while the worker runs, and rejects a row whose INI # cell is null or
    /// empty. The wait cursor set here is reset only in TestConnRunWorkerCompleted.
    /// </summary>
    private void TestCommunication(int rowIndex)
    {
      if (this.testCommBW.IsBusy)
      {
        MessageBox.Show(
            "Only one communication test allowed at a time.",
            "Information",
            MessageBoxButtons.OK,
            MessageBoxIcon.Information);

        return;
      }

      string iniNumber = this.mDataGridView.Rows[rowIndex].Cells[this.mININumDGC.Name].Value as string;
      if (null == iniNumber || 0 == iniNumber.Length)
      {
        MessageBox.Show("INI file AExxx device address key is invalid.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
        return;
      }

      this.Cursor = Cursors.WaitCursor;

      // The control's own mIniFilePath is passed, not form.IniManager.IniFilePath.
      string[] param = { this.mIniFilePath, iniNumber };
      this.testCommBW.RunWorkerAsync(param);
    }

    /// <summary>
    /// Runs on the worker thread. A malformed argument or a missing DLL leaves e.Result unset,
    /// which the completion handler treats as nothing to report.
    /// </summary>
    private void TestConnDoWork(object sender, DoWorkEventArgs e)
    {
      string[] param = e.Argument as string[];
      if (null == param || 2 > param.Length)
      {
        return;
      }

      try
      {
        e.Result = NativeMethods.TestConn(param[0], param[1]);
      }
      catch (DllNotFoundException)
      {
        MessageBox.Show(
            Application.OpenForms[0],
            "The file AE2RTools.dll is missing. Please reinstall the application and try again.",
            "Error",
            MessageBoxButtons.OK,
            MessageBoxIcon.Error);
      }
    }

    private void TestConnRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
    {
      // The cursor is reset before any early return, so error and no-result cases also leave the
      // wait state.
      this.Cursor = Cursors.Default;

      if (null != e.Error)
      {
        MessageBox.Show(e.Error.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
        return;
      }

      // Catches the unset result left by TestConnDoWork when the argument was malformed or the DLL
      // was missing.
      if (!(e.Result is int))
      {
        return;
      }

      int res = (int)e.Result;

      // Codes 0 and 5 get success boxes; any other code becomes a warning. For example, 6 yields
      // "Password was rejected by the device.".
      switch (res)
      {
        case C32_OK:
          {
            MessageBox.Show("Communication was successful.", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information);
          }

          break;

        case OK_PASSWORD_NOTREQUIRED:
          {
            MessageBox.Show(
                "Communication was successful." +
                "\n" +
                "Device does not require password, you may not define password in the INI file.",
                "Success",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information);
          }

          break;

        default:
          {
            MessageBox.Show(
                TranslateTestCommunicationErrorCode(res),
                "Warning",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning);
          }

          break;
      }
    }

    /// <summary>
    /// Maps the codes 0 through 14 to fixed texts; any other value, negative ones included, gets
    /// the generic "not recognized" text.
    /// </summary>
    private string TranslateTestCommunicationErrorCode(int errorCode)
    {
      string result;
      switch (errorCode)
      {
        case 0:
          result = "Communication was succesful.";
          break;

        case 1:
          result = "Unable to initialize C32CS.";
          break;

        case 2:
          result = "Unable to initialize AE2R. Use AE2R Test Mode to validate the INI file.";
          break;

        case 3:
          result = "No device adress defined in the INI file for the specified AExxx key.";
          break;

        case 4:
          result = "Unable to open communication port.";
          break;

        case 5:
          result = "Communication was succesful, no password was required but it is defined in the INI file.";
          break;

        case 6:
          result = "Password was rejected by the device.";
          break;

        case 7:
          result = "Unable to log off the device.";
          break;

        case 8:
          result = "Error in communication. The device is not connected or it does not respond.";
          break;

        case 9:
          result = "Unknown error in communication occured.";
          break;

        case 10:
          result = "Device password required.";
          break;

        case 11:
          result = "Maximum number of password attempts reached. Please wait a few minutes and try again.";
          break;

        case 12:
          result = "Unable to initialize COM library.";
          break;

        case 13:
          result = "Password level is insufficient.";
          break;

        case 14:
          result = "Test Connection failed due to unexpected internal error.";
          break;

        default:
          result = "Error code not recognized.";
          break;
      }

      return result;
    }

    #endregion Methods

    #region EventHandler

    /// <summary>
    /// Does nothing unless the control is hosted by an AE2RConfigForm.
    /// </summary>
    private void OnBrowseButtonClick(object sender, EventArgs e)
    {
      AE2RConfigForm form = this.ParentForm as AE2RConfigForm;
      if (null == form)
      {
        return;
      }

      form.LoadIniFile(null);
    }

    /// <summary>
    /// Header clicks arrive with index -1 and are ignored. Columns are matched by object identity,
    /// so only the two button columns act on a click.
    /// </summary>
    private void OnDataGridViewCellClick(object sender, DataGridViewCellEventArgs e)
    {
      if (0 > e.RowIndex || 0 > e.ColumnIndex)
      {
        return;
      }

      if (this.mPasswordDGC.Equals(this.mDataGridView.Columns[e.ColumnIndex]))
      {
        this.EditEntry(e.RowIndex);
      }
      else if (this.mCommunicationDGC.Equals(this.mDataGridView.Columns[e.ColumnIndex]))
      {
        this.TestCommunication(e.RowIndex);
      }
    }

    /// <summary>
    /// With MultiSelect off and full-row selection, at most one row is selected. Enter therefore
    /// opens password editing for that row, and Handled stops the grid's own Enter handling.
    /// </summary>
    private void OnDataGridViewKeyDown(object sender, KeyEventArgs e)
    {
      if (Keys.Enter != e.KeyCode)
      {
        return;
      }

      if (0 == this.mDataGridView.SelectedRows.Count)
      {
        return;
      }

      this.EditEntry(this.mDataGridView.SelectedRows[0].Index);
      e.Handled = true;
    }

    #endregion EventHandler

    #region Component Designer generated code

    /// <summary>
    /// components is disposed only when disposing is true, that is, on explicit disposal.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }

      base.Dispose(disposing);
    }

    /// <summary>
    /// The order of Columns.AddRange below fixes the indices used by the Switch…Mode methods and
    /// the value order in AddConnData. The grid is read-only, single-select and full-row, and the
    /// header table has six columns and five rows.
    /// </summary>
    private void InitializeComponent()
    {
      this.mPathTextBox = new System.Windows.Forms.TextBox();
      this.mTitleLabel = new System.Windows.Forms.Label();
      this.mPathBrowseButton = new System.Windows.Forms.Button();
      this.mPathLabel = new System.Windows.Forms.Label();
      this.mDataGridView = new System.Windows.Forms.DataGridView();
      this.mHeaderTableLayoutPanel = new CustomTableLayoutPanel();
      this.mTopSeparatorPanel = new System.Windows.Forms.Panel();
      this.mLogoPictureBox = new System.Windows.Forms.PictureBox();
      this.mEthernetDGC = new System.Windows.Forms.DataGridViewTextBoxColumn();
      this.mDeviceDGC = new System.Windows.Forms.DataGridViewTextBoxColumn();
      this.mBayDGC = new System.Windows.Forms.DataGridViewTextBoxColumn();
      this.mININumDGC = new System.Windows.Forms.DataGridViewTextBoxColumn();
      this.mPasswordDGC = new System.Windows.Forms.DataGridViewButtonColumn();
      this.mCommunicationDGC = new System.Windows.Forms.DataGridViewButtonColumn();
      ((System.ComponentModel.ISupportInitialize)(this.mDataGridView)).BeginInit();
      this.mHeaderTableLayoutPanel.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.mLogoPictureBox)).BeginInit();
      this.SuspendLayout();
      // 
      // mPathTextBox
      // 
      this.mPathTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
      this.mPathTextBox.BackColor = System.Drawing.Color.White;
      this.mPathTextBox.Location = new System.Drawing.Point(79, 41);
      this.mPathTextBox.Name = "mPathTextBox";
      this.mPathTextBox.ReadOnly = true;
      this.mPathTextBox.Size = new System.Drawing.Size(454, 21);
      this.mPathTextBox.TabIndex = 1;
      // 
      // mTitleLabel
      // 
      this.mTitleLabel.Anchor = System.Windows.Forms.AnchorStyles.Left;
      this.mTitleLabel.AutoEllipsis = true;
      this.mTitleLabel.AutoSize = true;
      this.mHeaderTableLayoutPanel.SetColumnSpan(this.mTitleLabel, 3);
      this.mTitleLabel.Font = new System.Drawing.Font("Verdana", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
      this.mTitleLabel.Location = new System.Drawing.Point(40, 10);
      this.mTitleLabel.Name = "mTitleLabel";
      this.mTitleLabel.Padding = new System.Windows.Forms.Padding(0, 3, 3, 3);
      this.mTitleLabel.Size = new System.Drawing.Size(285, 24);
      this.mTitleLabel.TabIndex = 4;
      this.mTitleLabel.Text = "Serial/Ethernet Configuration File";
      // 
      // mPathBrowseButton
      // 
      this.mPathBrowseButton.Anchor = System.Windows.Forms.AnchorStyles.Left;
      this.mPathBrowseButton.AutoSize = true;
      this.mPathBrowseButton.Location = new System.Drawing.Point(539, 40);
      this.mPathBrowseButton.Name = "mPathBrowseButton";
      this.mPathBrowseButton.Size = new System.Drawing.Size(66, 23);
      this.mPathBrowseButton.TabIndex = 10;
      this.mPathBrowseButton.Text = "&Browse...";
      this.mPathBrowseButton.UseVisualStyleBackColor = true;
      this.mPathBrowseButton.Click += new System.EventHandler(this.OnBrowseButtonClick);
      // 
      // mPathLabel
      // 
      this.mPathLabel.Anchor = System.Windows.Forms.AnchorStyles.Left;
      this.mPathLabel.AutoSize = true;
      this.mPathLabel.Location = new System.Drawing.Point(40, 45);
      this.mPathLabel.Name = "mPathLabel";
      this.mPathLabel.Size = new System.Drawing.Size(33, 13);
      this.mPathLabel.TabIndex = 9;
      this.mPathLabel.Text = "Path:";
      // 
      // mDataGridView
      // 
      this.mDataGridView.AllowUserToAddRows = false;
      this.mDataGridView.AllowUserToDeleteRows = false;
      this.mDataGridView.AllowUserToOrderColumns = true;
      this.mDataGridView.AllowUserToResizeRows = false;
      this.mDataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
      this.mDataGridView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders;
      this.mDataGridView.BackgroundColor = System.Drawing.Color.White;
      this.mDataGridView.BorderStyle = System.Windows.Forms.BorderStyle.None;
      this.mDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
      this.mDataGridView.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.mEthernetDGC,
            this.mDeviceDGC,
            this.mBayDGC,
            this.mININumDGC,
            this.mPasswordDGC,
            this.mCommunicationDGC});
      this.mDataGridView.Dock = System.Windows.Forms.DockStyle.Fill;
      this.mDataGridView.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically;
      this.mDataGridView.GridColor = System.Drawing.SystemColors.Control;
      this.mDataGridView.Location = new System.Drawing.Point(0, 75);
      this.mDataGridView.MultiSelect = false;
      this.mDataGridView.Name = "mDataGridView";
      this.mDataGridView.ReadOnly = true;
      this.mDataGridView.RowHeadersVisible = false;
      this.mDataGridView.RowHeadersWidth = 24;
      this.mDataGridView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
      this.mDataGridView.RowTemplate.Height = 24;
      this.mDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
      this.mDataGridView.Size = new System.Drawing.Size(615, 242);
      this.mDataGridView.TabIndex = 8;
      this.mDataGridView.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.OnDataGridViewCellClick);
      this.mDataGridView.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnDataGridViewKeyDown);
      // 
      // mHeaderTableLayoutPanel
      // 
      this.mHeaderTableLayoutPanel.AutoSize = true;
      this.mHeaderTableLayoutPanel.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(224)))), ((int)(((byte)(192)))));
      this.mHeaderTableLayoutPanel.ColumnCount = 6;
      this.mHeaderTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
      this.mHeaderTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
      this.mHeaderTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
      this.mHeaderTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.mHeaderTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
      this.mHeaderTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
      this.mHeaderTableLayoutPanel.Controls.Add(this.mTopSeparatorPanel, 0, 4);
      this.mHeaderTableLayoutPanel.Controls.Add(this.mPathBrowseButton, 4, 2);
      this.mHeaderTableLayoutPanel.Controls.Add(this.mLogoPictureBox, 1, 1);
      this.mHeaderTableLayoutPanel.Controls.Add(this.mPathLabel, 2, 2);
      this.mHeaderTableLayoutPanel.Controls.Add(this.mPathTextBox, 3, 2);
      this.mHeaderTableLayoutPanel.Controls.Add(this.mTitleLabel, 2, 1);
      this.mHeaderTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Top;
      this.mHeaderTableLayoutPanel.Location = new System.Drawing.Point(0, 0);
      this.mHeaderTableLayoutPanel.Name = "mHeaderTableLayoutPanel";
      this.mHeaderTableLayoutPanel.RowCount = 5;
      this.mHeaderTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
      this.mHeaderTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.mHeaderTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.mHeaderTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
      this.mHeaderTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.mHeaderTableLayoutPanel.Size = new System.Drawing.Size(615, 75);
      this.mHeaderTableLayoutPanel.TabIndex = 9;
      // 
      // mTopSeparatorPanel
      // 
      this.mTopSeparatorPanel.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(128)))), ((int)(((byte)(0)))));
      this.mHeaderTableLayoutPanel.SetColumnSpan(this.mTopSeparatorPanel, 6);
      this.mTopSeparatorPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
      this.mTopSeparatorPanel.Location = new System.Drawing.Point(0, 73);
      this.mTopSeparatorPanel.Margin = new System.Windows.Forms.Padding(0);
      this.mTopSeparatorPanel.Name = "mTopSeparatorPanel";
      this.mTopSeparatorPanel.Size = new System.Drawing.Size(615, 2);
      this.mTopSeparatorPanel.TabIndex = 10;
      // 
      // mLogoPictureBox
      // 
      this.mLogoPictureBox.Anchor = System.Windows.Forms.AnchorStyles.Left;
      this.mLogoPictureBox.Image = global::Melrovex.AE2RConfig.Properties.Resources.Options;
      this.mLogoPictureBox.Location = new System.Drawing.Point(10, 10);
      this.mLogoPictureBox.Name = "mLogoPictureBox";
      this.mLogoPictureBox.Size = new System.Drawing.Size(24, 24);
      this.mLogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
      this.mLogoPictureBox.TabIndex = 5;
      this.mLogoPictureBox.TabStop = false;
      // 
      // mEthernetDGC
      // 
      this.mEthernetDGC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
      this.mEthernetDGC.FillWeight = 96.4467F;
      this.mEthernetDGC.HeaderText = "Ethernet";
      this.mEthernetDGC.MinimumWidth = 95;
      this.mEthernetDGC.Name = "mEthernetDGC";
      this.mEthernetDGC.ReadOnly = true;
      // 
      // mDeviceDGC
      // 
      this.mDeviceDGC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
      this.mDeviceDGC.FillWeight = 96.4467F;
      this.mDeviceDGC.HeaderText = "Device";
      this.mDeviceDGC.MinimumWidth = 45;
      this.mDeviceDGC.Name = "mDeviceDGC";
      this.mDeviceDGC.ReadOnly = true;
      this.mDeviceDGC.Width = 62;
      // 
      // mBayDGC
      // 
      this.mBayDGC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
      this.mBayDGC.FillWeight = 96.4467F;
      this.mBayDGC.HeaderText = "Bus";
      this.mBayDGC.Name = "mBayDGC";
      this.mBayDGC.ReadOnly = true;
      this.mBayDGC.Width = 48;
      // 
      // mININumDGC
      // 
      this.mININumDGC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
      this.mININumDGC.FillWeight = 96.4467F;
      this.mININumDGC.HeaderText = "INI #";
      this.mININumDGC.Name = "mININumDGC";
      this.mININumDGC.ReadOnly = true;
      this.mININumDGC.Width = 56;
      // 
      // mPasswordDGC
      // 
      this.mPasswordDGC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
      this.mPasswordDGC.FillWeight = 114.2132F;
      this.mPasswordDGC.HeaderText = "Password";
      this.mPasswordDGC.MinimumWidth = 45;
      this.mPasswordDGC.Name = "mPasswordDGC";
      this.mPasswordDGC.ReadOnly = true;
      this.mPasswordDGC.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
      this.mPasswordDGC.Width = 76;
      // 
      // mCommunicationDGC
      // 
      this.mCommunicationDGC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
      this.mCommunicationDGC.HeaderText = "Communication";
      this.mCommunicationDGC.MinimumWidth = 45;
      this.mCommunicationDGC.Name = "mCommunicationDGC";
      this.mCommunicationDGC.ReadOnly = true;
      this.mCommunicationDGC.Width = 83;
      // 
      // SettingsView
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.mDataGridView);
      this.Controls.Add(this.mHeaderTableLayoutPanel);
      this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
      this.Name = "SettingsView";
      this.Size = new System.Drawing.Size(615, 317);
      ((System.ComponentModel.ISupportInitialize)(this.mDataGridView)).EndInit();
      this.mHeaderTableLayoutPanel.ResumeLayout(false);
      this.mHeaderTableLayoutPanel.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.mLogoPictureBox)).EndInit();
      this.ResumeLayout(false);
      this.PerformLayout();
    }

    #endregion Component Designer generated code
  }
}
