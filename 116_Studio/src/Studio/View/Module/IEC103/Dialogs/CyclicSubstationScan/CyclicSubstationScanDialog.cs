/*
 * Lists devices that have a default connection, lets the user tick which ones to include in a
 * cyclic scan, and runs or stops an S30CyclicSubstationScanWorker in the background. On load,
 * FillGridView binds a DataTable to the grid. RowsAdded then greys out and locks every row with no
 * defined stations, and Run stays enabled only while some row is ticked. RunScan passes the ticked
 * devices, the two wait times in minutes and the dialog itself to the worker, which can report
 * back through SetStatusText. StopScan cancels the worker and waits for it, and closing the form
 * calls it too.
 */
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Module.IEC103.Workers.S30;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace Studio.View.Module.IEC103.Dialogs.CyclicSubstationScan
{
    public class CyclicSubstationScanDialog : Form
    {
        /// <summary>
        /// Devices given to the constructor; grid rows are built from them, and GetIncludedDevices
        /// maps ticked rows back to them by proxy FullName.
        /// </summary>
        private List<DataDevice> allDevices;

        /// <summary>
        /// Scratch flag reset for each device in FillGridView; it becomes the row's initial include
        /// value, so rows without stations start unticked.
        /// </summary>
        private bool isStationDefined;

        private IDataFacade mDataFacade;

        /// <summary>
        /// Null until the first Run; each Run replaces it with a new worker.
        /// </summary>
        private S30CyclicSubstationScanWorker worker;

        /// <summary>
        /// Owner's window state saved when this dialog is minimized and restored when it comes
        /// back.
        /// </summary>
        private FormWindowState lastWindowState;

        private IContainer components;

        private TableLayoutPanel tableLayoutPanel1;

        private Panel panel1;

        private Button _runBtn;

        private Button _stopBtn;

        private Button _closeBtn;

        private Button _checkAllBtn;

        private Button _uncheckAllBtn;

        private Button _minimizeBtn;

        private Panel panel2;

        private GroupBox _deadTimesGroupBox;

        private TableLayoutPanel tableLayoutPanel2;

        private Label _timeBetween2StationLabel;

        private Label _TimeToNewRunLabel;

        private MaskedTextBox _timeToNewRunTB;

        private MaskedTextBox _timeBetween2StationScanTB;

        private DataGridView contentGridView;

        private DataGridViewTextBoxColumn substationColumn;

        private DataGridViewTextBoxColumn connectionColumn;

        private DataGridViewTextBoxColumn stationsColumn;

        private DataGridViewCheckBoxColumn includeColumn;

        private TableLayoutPanel tableLayoutPanel3;

        private Label _statusLabel;

        private TextBox _statusTextBox;

        /// <summary>
        /// Written back by CheckWithDefault when a box is left empty; three characters to fit the
        /// "000" mask.
        /// </summary>
        private static string DEFAULT_TIME_NEW_RUN = "005";

        private static string DEFAULT_TIME_BETWEEN_STATIONS = "005";

        /// <summary>
        /// int.Parse throws if the box text is not a plain number; the setter pads to three digits,
        /// so 7 becomes "007".
        /// </summary>
        public int TimeBetweenSation
        {
            get
            {
                return int.Parse(this._timeBetween2StationScanTB.Text);
            }
            set
            {
                this._timeBetween2StationScanTB.Text = FillWithZero(value);
            }
        }

        public int TimeToNewRun
        {
            get
            {
                return int.Parse(this._timeToNewRunTB.Text);
            }
            set
            {
                this._timeToNewRunTB.Text = FillWithZero(value);
            }
        }

        /// <summary>
        /// SizeChanged is hooked only after InitializeComponent, so OnSizeChanged never sees
        /// controls that have not been created yet.
        /// </summary>
        public CyclicSubstationScanDialog(IDataFacade facade, List<DataDevice> devices)
        {
            this.allDevices = devices;
            this.mDataFacade = facade;
            this.InitializeComponent();
            this.SizeChanged += new EventHandler(this.OnSizeChanged);
            lastWindowState = FormWindowState.Normal;
        }

        /// <summary>
        /// Texts are translated only outside the designer; the grid is filled before base.OnLoad
        /// raises Load.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            if (!base.DesignMode)
            {
                this.ChangeLanguage(LanguageResources.Manager);
            }
            this.FillGridView();
            base.OnLoad(e);
        }

        /// <summary>
        /// Each DataColumn is named after its grid column, and DataPropertyName binds the two.
        /// Station names are joined with ", ", so folders A, B and C give "A, B, C". A null or
        /// empty station list gives "NotDefined" and false. A device with no default connection
        /// gets no row at all.
        /// </summary>
        private void FillGridView()
        {
            DataColumn dataColumn = new DataColumn(this.substationColumn.Name, typeof(string));
            DataColumn dataColumn2 = new DataColumn(this.connectionColumn.Name, typeof(string));
            DataColumn dataColumn3 = new DataColumn(this.stationsColumn.Name, typeof(string));
            DataColumn dataColumn4 = new DataColumn(this.includeColumn.Name, typeof(bool));
            DataTable content = new DataTable();
            content.Columns.AddRange(new DataColumn[]
            {
                dataColumn,
                dataColumn2,
                dataColumn3,
                dataColumn4
            });
            foreach (DataDevice current in this.allDevices)
            {
                string text = string.Empty;
                DataFileFolder[] stationsFromDevice = this.GetStationsFromDevice(current);
                this.isStationDefined = true;
                if (stationsFromDevice != null)
                {
                    for (int i = 0; i < stationsFromDevice.Length; i++)
                    {
                        text += stationsFromDevice[i].Name;
                        if (i < stationsFromDevice.Length - 1)
                        {
                            text += ", ";
                        }
                    }
                    if (stationsFromDevice.Length == 0)
                    {
                        this.isStationDefined = false;
                        text = LanguageResources.GetString("NotDefined");
                    }
                }
                else
                {
                    this.isStationDefined = false;
                    text = LanguageResources.GetString("NotDefined");
                }
                string connectionName = LanguageResources.GetString("NotDefined");
                // DefaultPort is dereferenced directly, so every listed device needs a port.
                DataConnection defaultConnection = current.DefaultPort.DefaultConnection;
                if (defaultConnection != null)
                {
                    connectionName = defaultConnection.Name;
                }
                if (defaultConnection != null)
                {
                    // The proxy's FullName is the row's first cell, which GetIncludedDevices later
                    // matches on.
                    IDeviceProxy deviceProxy = this.mDataFacade.Proxies[current] as IDeviceProxy;
                    content.Rows.Add(new object[]
                    {
                        deviceProxy.FullName,
                        connectionName,
                        text,
                        this.isStationDefined
                    });
                }
            }
            this.substationColumn.DataPropertyName = dataColumn.ColumnName;
            this.connectionColumn.DataPropertyName = dataColumn2.ColumnName;
            this.stationsColumn.DataPropertyName = dataColumn3.ColumnName;
            this.includeColumn.DataPropertyName = dataColumn4.ColumnName;
            // Binding adds the rows, which fires contentGridView_RowsAdded to style and lock them.
            this.contentGridView.DataSource = content;
        }

        /// <summary>
        /// Of all DataFileFolder children whose FolderTypeId is 16, the last one found wins. The
        /// method returns that folder's DataFileFolder children, or null when no folder matches.
        /// </summary>
        private DataFileFolder[] GetStationsFromDevice(DataDevice device)
        {
            DataFileFolder[] allChildrenByType = device.GetAllChildrenByType<DataFileFolder>();
            DataFileFolder dataFileFolder = null;
            foreach (DataFileFolder dataFileFolder2 in allChildrenByType)
            {
                if (dataFileFolder2.FolderTypeId == 16)
                {
                    dataFileFolder = dataFileFolder2;
                }
            }
            if (dataFileFolder != null)
            {
                return dataFileFolder.GetAllChildrenByType<DataFileFolder>();
            }
            return null;
        }

        /// <summary>
        /// A colon is appended to the status label's text; every other text is taken from the
        /// resource key as it stands.
        /// </summary>
        public void ChangeLanguage(IResourceManager rm)
        {
            base.Text = rm.GetString("CyclicSubstationScan");
            this._statusLabel.Text = rm.GetString("Status") + ":";
            this._timeBetween2StationLabel.Text = rm.GetString("TimeBetwee2StationScansInMinutes");
            this._TimeToNewRunLabel.Text = rm.GetString("TimeToNewRunInMinutes");
            this._runBtn.Text = rm.GetString("Run");
            this._stopBtn.Text = rm.GetString("Stop");
            this._closeBtn.Text = rm.GetString("Close");
            this._minimizeBtn.Text = rm.GetString("Minimize");
            this._checkAllBtn.Text = rm.GetString("CheckAll");
            this._uncheckAllBtn.Text = rm.GetString("UncheckAll");
            this._deadTimesGroupBox.Text = rm.GetString("DeadTimes");
            this.substationColumn.HeaderText = rm.GetString("Substation");
            this.connectionColumn.HeaderText = rm.GetString("ConnectionNode");
            this.stationsColumn.HeaderText = rm.GetString("StationsSelected");
            this.includeColumn.HeaderText = rm.GetString("IncludeInScan");
        }

        /// <summary>
        /// Run and both boxes are locked first; the wait times are parsed from the boxes now, and
        /// the dialog is passed so the worker can call SetStatusText.
        /// </summary>
        private void RunScan()
        {
            this.ChangeRunStopStatus(true);
            List<DataDevice> includedDevices = this.GetIncludedDevices();
            this.worker = new S30CyclicSubstationScanWorker(this.mDataFacade, includedDevices, int.Parse(this._timeToNewRunTB.Text), int.Parse(this._timeBetween2StationScanTB.Text), this);
            this.worker.RunWorkerAsync();
        }

        /// <summary>
        /// Cancel is sent only to a busy worker. DoEvents then pumps messages until the worker
        /// stops, so its Invoke calls into the UI thread through SetStatusText can still finish.
        /// With no worker, only the buttons are reset.
        /// </summary>
        private void StopScan()
        {
            if (this.worker != null)
            {
                if (this.worker.IsBusy)
                {
                    this.worker.Cancel();
                }
                while (this.worker.IsBusy)
                {
                    Application.DoEvents();
                }
            }
            this.ChangeRunStopStatus(false);
        }

        /// <summary>
        /// Run and Stop are enabled in turn. The time boxes are locked during a run because the
        /// worker already holds their values.
        /// </summary>
        private void ChangeRunStopStatus(bool isRun)
        {
            if (isRun)
            {
                this._runBtn.Enabled = false;
                this._stopBtn.Enabled = true;
                this._timeBetween2StationScanTB.Enabled = false;
                this._timeToNewRunTB.Enabled = false;
                return;
            }
            this._runBtn.Enabled = true;
            this._stopBtn.Enabled = false;
            this._timeBetween2StationScanTB.Enabled = true;
            this._timeToNewRunTB.Enabled = true;
        }

        private void runBtn_Click(object sender, EventArgs e)
        {
            this.RunScan();
        }

        private void stopBtn_Click(object sender, EventArgs e)
        {
            this.StopScan();
        }

        private void minimizeBtn_Click(object sender, EventArgs e)
        {
            WindowState = FormWindowState.Minimized;
        }

        /// <summary>
        /// Minimizing the dialog saves the owner's state and minimizes the owner too; any other
        /// size change sets the owner back to the saved state. Owner must be set, since it is read
        /// without a check.
        /// </summary>
        protected void OnSizeChanged(object sender, System.EventArgs e)
        {
            if (this.WindowState == FormWindowState.Minimized)
            {
                this.lastWindowState = this.Owner.WindowState;
                this.Owner.WindowState = FormWindowState.Minimized;
            }
            else
            {
                this.Owner.WindowState = this.lastWindowState;
            }
            base.Show();
        }

        private void closeBtn_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Cell 3 is the include column; read-only cells, which are rows without stations, are
        /// skipped.
        /// </summary>
        private void checkAllBtn_Click(object sender, EventArgs e)
        {
            foreach (DataGridViewRow dataGridViewRow in this.contentGridView.Rows)
            {
                DataGridViewCheckBoxCell dataGridViewCheckBoxCell = (DataGridViewCheckBoxCell)dataGridViewRow.Cells[3];
                if (!dataGridViewCheckBoxCell.ReadOnly)
                {
                    dataGridViewCheckBoxCell.Value = true;
                }
            }
        }

        /// <summary>
        /// Unticks every row; locked rows are already false, so skipping them is not needed.
        /// </summary>
        private void uncheckAllBtn_Click(object sender, EventArgs e)
        {
            foreach (DataGridViewRow dataGridViewRow in  this.contentGridView.Rows)
            {
                DataGridViewCheckBoxCell dataGridViewCheckBoxCell = (DataGridViewCheckBoxCell)dataGridViewRow.Cells[3];
                dataGridViewCheckBoxCell.Value = false;
            }
        }

        private void OnFormClosing(object sender, FormClosingEventArgs e)
        {
            this.StopScan();
        }

        /// <summary>
        /// Only digits and backspace reach the masked boxes; any other key is swallowed.
        /// </summary>
        private void TexBoxKeyPress(object sender, KeyPressEventArgs e)
        {
            if (!char.IsDigit(e.KeyChar) && e.KeyChar != '\b')
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Prefixes three zeros and keeps the last three characters: 5 gives "0005" then "005", 42
        /// gives "042", and 1234 gives "234".
        /// </summary>
        private string FillWithZero(int number)
        {
            string text = "000" + number.ToString();
            return text.Substring(text.Length - 3);
        }

        /// <summary>
        /// An empty box gets the default; otherwise the text is parsed and re-padded, so "7"
        /// becomes "007".
        /// </summary>
        private void CheckWithDefault(MaskedTextBox txtBox, string defValue)
        {
            if (txtBox.Text.Length == 0)
            {
                txtBox.Text = defValue;
                return;
            }
            txtBox.Text = this.FillWithZero(int.Parse(txtBox.Text));
        }

        /// <summary>
        /// Off the UI thread, the method calls itself again through Invoke on the application
        /// controller's active form. That call blocks the caller until the UI thread sets the text.
        /// </summary>
        public void SetStatusText(string newValue)
        {
            if (this._statusTextBox.InvokeRequired)
            {
                object[] args = new object[]
                {
                    newValue
                };
                Studio.Infrastructure.ServicesManager.Get<IApplicationController>().GetActiveForm().Invoke(new Action<string>(this.SetStatusText), args);
                return;
            }
            this._statusTextBox.Text = newValue;
        }

        /// <summary>
        /// Rows whose include value is false get a grey background, red station text and a locked
        /// checkbox; the others are reset to white, black and editable.
        /// </summary>
        private void contentGridView_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e)
        {
            for (int i = e.RowIndex; i < e.RowIndex + e.RowCount; i++)
            {
                DataGridViewRow dataGridViewRow = this.contentGridView.Rows[i];
                if (!(bool)dataGridViewRow.Cells[3].Value)
                {
                    dataGridViewRow.DefaultCellStyle.BackColor = Color.LightGray;
                    dataGridViewRow.Cells[2].Style.ForeColor = Color.Red;
                    dataGridViewRow.Cells[3].ReadOnly = true;
                }
                else
                {
                    dataGridViewRow.DefaultCellStyle.BackColor = Color.White;
                    dataGridViewRow.Cells[2].Style.ForeColor = Color.Black;
                    dataGridViewRow.Cells[3].ReadOnly = false;
                }
            }
            // Run needs at least one ticked row.
            this._runBtn.Enabled = (this.GetIncludedDevices().Count > 0);
        }

        /// <summary>
        /// For every ticked row, cell 0 is compared with each device's proxy FullName, and each
        /// matching device is added. The result follows grid row order.
        /// </summary>
        private List<DataDevice> GetIncludedDevices()
        {
            List<DataDevice> list = new List<DataDevice>();
            foreach (DataGridViewRow dataGridViewRow in this.contentGridView.Rows)
            {
                if ((bool)dataGridViewRow.Cells[3].Value)
                {
                    string str = dataGridViewRow.Cells[0].Value.ToString();
                    foreach (DataDevice current in this.allDevices)
                    {
                        IDeviceProxy deviceProxy = this.mDataFacade.Proxies[current] as IDeviceProxy;
                        if (deviceProxy.FullName.Equals(str))
                        {
                            list.Add(current);
                        }
                    }
                }
            }
            return list;
        }

        private void contentGridView_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            // Commits a checkbox click at once, so CellValueChanged fires on the click rather than
            // when the cell loses focus.
            this.contentGridView.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        private void contentGridView_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Run stays off while a scan runs, that is while Stop is enabled, and when nothing is
            // ticked.
            this._runBtn.Enabled = (!this._stopBtn.Enabled && this.GetIncludedDevices().Count > 0);
        }

        /// <summary>
        /// Both Leave handlers normalise their box, restoring the default when it is empty.
        /// </summary>
        private void OnBetweenTextBoxLeave(object sender, EventArgs e)
        {
            if (sender is MaskedTextBox)
            {
                this.CheckWithDefault(sender as MaskedTextBox, CyclicSubstationScanDialog.DEFAULT_TIME_BETWEEN_STATIONS);
            }
        }

        private void OnNewRunTextBoxLeave(object sender, EventArgs e)
        {
            if (sender is MaskedTextBox)
            {
                this.CheckWithDefault(sender as MaskedTextBox, CyclicSubstationScanDialog.DEFAULT_TIME_NEW_RUN);
            }
        }

        /// <summary>
        /// The components container is disposed only for managed disposal.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Layout: grid top left, buttons top right, dead-time box in row 1, status in row 2. The
        /// grid columns go in so that the include checkbox is index 3, which the handlers rely on.
        /// </summary>
        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new TableLayoutPanel();
            this.tableLayoutPanel3 = new TableLayoutPanel();
            this._statusLabel = new Label();
            this._statusTextBox = new TextBox();
            this.panel1 = new Panel();
            this._closeBtn = new Button();
            this._checkAllBtn = new Button();
            this._uncheckAllBtn = new Button();
            this._minimizeBtn = new Button();
            this._stopBtn = new Button();
            this._runBtn = new Button();
            this.panel2 = new Panel();
            this._deadTimesGroupBox = new GroupBox();
            this.tableLayoutPanel2 = new TableLayoutPanel();
            this._timeToNewRunTB = new MaskedTextBox();
            this._TimeToNewRunLabel = new Label();
            this._timeBetween2StationLabel = new Label();
            this._timeBetween2StationScanTB = new MaskedTextBox();
            this.contentGridView = new DataGridView();
            this.substationColumn = new DataGridViewTextBoxColumn();
            this.connectionColumn = new DataGridViewTextBoxColumn();
            this.stationsColumn = new DataGridViewTextBoxColumn();
            this.includeColumn = new DataGridViewCheckBoxColumn();
            this.tableLayoutPanel1.SuspendLayout();
            this.tableLayoutPanel3.SuspendLayout();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this._deadTimesGroupBox.SuspendLayout();
            this.tableLayoutPanel2.SuspendLayout();
            ((ISupportInitialize)this.contentGridView).BeginInit();
            base.SuspendLayout();
            // tableLayoutPanel1
            this.tableLayoutPanel1.ColumnCount = 2;
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 80.65574f));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 19.34426f));
            this.tableLayoutPanel1.Controls.Add(this.tableLayoutPanel3, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.panel1, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.panel2, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.contentGridView, 0, 0);
            this.tableLayoutPanel1.Dock = DockStyle.Fill;
            this.tableLayoutPanel1.Location = new Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.Padding = new Padding(10);
            this.tableLayoutPanel1.RowCount = 3;
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20f));
            this.tableLayoutPanel1.Size = new Size(630, 456);
            this.tableLayoutPanel1.TabIndex = 0;
            // tableLayoutPanel3
            this.tableLayoutPanel3.ColumnCount = 1;
            this.tableLayoutPanel1.SetColumnSpan(this.tableLayoutPanel3, 2);
            this.tableLayoutPanel3.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            this.tableLayoutPanel3.Controls.Add(this._statusLabel, 0, 0);
            this.tableLayoutPanel3.Controls.Add(this._statusTextBox, 0, 1);
            this.tableLayoutPanel3.Location = new Point(13, 397);
            this.tableLayoutPanel3.Name = "tableLayoutPanel3";
            this.tableLayoutPanel3.RowCount = 2;
            this.tableLayoutPanel3.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel3.Size = new Size(604, 47);
            this.tableLayoutPanel3.TabIndex = 4;
            // _statusLabel
            this._statusLabel.AutoSize = true;
            this._statusLabel.Location = new Point(3, 0);
            this._statusLabel.Name = "_statusLabel";
            this._statusLabel.Padding = new Padding(0, 0, 0, 5);
            this._statusLabel.Size = new Size(43, 18);
            this._statusLabel.TabIndex = 3;
            this._statusLabel.Text = "_Status";
            // _statusTextBox
            this._statusTextBox.BackColor = SystemColors.Control;
            this._statusTextBox.Dock = DockStyle.Fill;
            this._statusTextBox.Enabled = false;
            this._statusTextBox.Location = new Point(3, 21);
            this._statusTextBox.Name = "_statusTextBox";
            this._statusTextBox.Size = new Size(598, 20);
            this._statusTextBox.TabIndex = 4;
            // panel1
            this.panel1.Controls.Add(this._closeBtn);
            this.panel1.Controls.Add(this._checkAllBtn);
            this.panel1.Controls.Add(this._uncheckAllBtn);
            this.panel1.Controls.Add(this._minimizeBtn);
            this.panel1.Controls.Add(this._stopBtn);
            this.panel1.Controls.Add(this._runBtn);
            this.panel1.Dock = DockStyle.Fill;
            this.panel1.Location = new Point(505, 13);
            this.panel1.Name = "panel1";
            this.panel1.Padding = new Padding(10, 0, 0, 0);
            this.panel1.Size = new Size(112, 261);
            this.panel1.TabIndex = 1;
            // _closeBtn
            this._closeBtn.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this._closeBtn.Location = new Point(10, 114);
            this._closeBtn.Name = "_closeBtn";
            this._closeBtn.Size = new Size(102, 32);
            this._closeBtn.TabIndex = 5;
            this._closeBtn.Text = "_Close";
            this._closeBtn.UseVisualStyleBackColor = true;
            this._closeBtn.Click += new EventHandler(this.closeBtn_Click);
            // _checkAllBtn
            this._checkAllBtn.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this._checkAllBtn.Location = new Point(10, 188);
            this._checkAllBtn.Name = "_checkAllBtn";
            this._checkAllBtn.Size = new Size(103, 32);
            this._checkAllBtn.TabIndex = 4;
            this._checkAllBtn.Text = "_Check All";
            this._checkAllBtn.UseVisualStyleBackColor = true;
            this._checkAllBtn.Click += new EventHandler(this.checkAllBtn_Click);
            // _uncheckAllBtn
            this._uncheckAllBtn.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this._uncheckAllBtn.Location = new Point(10, 226);
            this._uncheckAllBtn.Name = "_uncheckAllBtn";
            this._uncheckAllBtn.Size = new Size(102, 32);
            this._uncheckAllBtn.TabIndex = 3;
            this._uncheckAllBtn.Text = "_Uncheck All";
            this._uncheckAllBtn.UseVisualStyleBackColor = true;
            this._uncheckAllBtn.Click += new EventHandler(this.uncheckAllBtn_Click);
            // _minimizeBtn
            this._minimizeBtn.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this._minimizeBtn.Location = new Point(10, 76);
            this._minimizeBtn.Name = "_minimizeBtn";
            this._minimizeBtn.Size = new Size(102, 32);
            this._minimizeBtn.TabIndex = 2;
            this._minimizeBtn.Text = "_Minimize";
            this._minimizeBtn.UseVisualStyleBackColor = true;
            this._minimizeBtn.Click += new EventHandler(this.minimizeBtn_Click);
            // _stopBtn
            this._stopBtn.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this._stopBtn.Enabled = false;
            this._stopBtn.Location = new Point(10, 38);
            this._stopBtn.Name = "_stopBtn";
            this._stopBtn.Size = new Size(103, 32);
            this._stopBtn.TabIndex = 1;
            this._stopBtn.Text = "_Stop";
            this._stopBtn.UseVisualStyleBackColor = true;
            this._stopBtn.Click += new EventHandler(this.stopBtn_Click);
            // _runBtn
            this._runBtn.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this._runBtn.Location = new Point(10, 0);
            this._runBtn.Name = "_runBtn";
            this._runBtn.Size = new Size(102, 32);
            this._runBtn.TabIndex = 0;
            this._runBtn.Text = "_Run";
            this._runBtn.UseVisualStyleBackColor = true;
            this._runBtn.Click += new EventHandler(this.runBtn_Click);
            // panel2
            this.tableLayoutPanel1.SetColumnSpan(this.panel2, 2);
            this.panel2.Controls.Add(this._deadTimesGroupBox);
            this.panel2.Dock = DockStyle.Fill;
            this.panel2.Location = new Point(13, 280);
            this.panel2.Name = "panel2";
            this.panel2.Padding = new Padding(0, 10, 0, 0);
            this.panel2.Size = new Size(604, 111);
            this.panel2.TabIndex = 2;
            // _deadTimesGroupBox
            this._deadTimesGroupBox.Controls.Add(this.tableLayoutPanel2);
            this._deadTimesGroupBox.Dock = DockStyle.Fill;
            this._deadTimesGroupBox.Location = new Point(0, 10);
            this._deadTimesGroupBox.Name = "_deadTimesGroupBox";
            this._deadTimesGroupBox.Padding = new Padding(5);
            this._deadTimesGroupBox.Size = new Size(604, 101);
            this._deadTimesGroupBox.TabIndex = 0;
            this._deadTimesGroupBox.TabStop = false;
            this._deadTimesGroupBox.Text = "_Dead Times";
            // tableLayoutPanel2
            this.tableLayoutPanel2.ColumnCount = 2;
            this.tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 6.695157f));
            this.tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 93.30484f));
            this.tableLayoutPanel2.Controls.Add(this._timeToNewRunTB, 0, 1);
            this.tableLayoutPanel2.Controls.Add(this._TimeToNewRunLabel, 1, 1);
            this.tableLayoutPanel2.Controls.Add(this._timeBetween2StationLabel, 1, 0);
            this.tableLayoutPanel2.Controls.Add(this._timeBetween2StationScanTB, 0, 0);
            this.tableLayoutPanel2.Dock = DockStyle.Fill;
            this.tableLayoutPanel2.Location = new Point(5, 18);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            this.tableLayoutPanel2.RowCount = 2;
            this.tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Percent, 50f));
            this.tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Percent, 50f));
            this.tableLayoutPanel2.Size = new Size(594, 78);
            this.tableLayoutPanel2.TabIndex = 0;
            // _timeToNewRunTB
            this._timeToNewRunTB.Anchor = AnchorStyles.None;
            this._timeToNewRunTB.Location = new Point(3, 48);
            this._timeToNewRunTB.Mask = "000";
            this._timeToNewRunTB.Name = "_timeToNewRunTB";
            this._timeToNewRunTB.RightToLeft = RightToLeft.Yes;
            this._timeToNewRunTB.Size = new Size(33, 20);
            this._timeToNewRunTB.TabIndex = 5;
            this._timeToNewRunTB.Text = "005";
            this._timeToNewRunTB.Leave += new EventHandler(this.OnNewRunTextBoxLeave);
            this._timeToNewRunTB.KeyPress += new KeyPressEventHandler(this.TexBoxKeyPress);
            // _TimeToNewRunLabel
            this._TimeToNewRunLabel.AutoSize = true;
            this._TimeToNewRunLabel.Dock = DockStyle.Left;
            this._TimeToNewRunLabel.Location = new Point(42, 39);
            this._TimeToNewRunLabel.Name = "_TimeToNewRunLabel";
            this._TimeToNewRunLabel.Size = new Size(150, 39);
            this._TimeToNewRunLabel.TabIndex = 3;
            this._TimeToNewRunLabel.Text = "_ Time to New Run in Minutes";
            this._TimeToNewRunLabel.TextAlign = ContentAlignment.MiddleLeft;
            // _timeBetween2StationLabel
            this._timeBetween2StationLabel.AutoSize = true;
            this._timeBetween2StationLabel.Dock = DockStyle.Left;
            this._timeBetween2StationLabel.Location = new Point(42, 0);
            this._timeBetween2StationLabel.Name = "_timeBetween2StationLabel";
            this._timeBetween2StationLabel.Size = new Size(209, 39);
            this._timeBetween2StationLabel.TabIndex = 2;
            this._timeBetween2StationLabel.Text = "_Time between 2 Station Scans in Minutes";
            this._timeBetween2StationLabel.TextAlign = ContentAlignment.MiddleLeft;
            // _timeBetween2StationScanTB
            this._timeBetween2StationScanTB.Anchor = AnchorStyles.None;
            this._timeBetween2StationScanTB.Location = new Point(3, 9);
            this._timeBetween2StationScanTB.Mask = "000";
            this._timeBetween2StationScanTB.Name = "_timeBetween2StationScanTB";
            this._timeBetween2StationScanTB.RightToLeft = RightToLeft.Yes;
            this._timeBetween2StationScanTB.Size = new Size(33, 20);
            this._timeBetween2StationScanTB.TabIndex = 4;
            this._timeBetween2StationScanTB.Text = "005";
            this._timeBetween2StationScanTB.Leave += new EventHandler(this.OnBetweenTextBoxLeave);
            this._timeBetween2StationScanTB.KeyPress += new KeyPressEventHandler(this.TexBoxKeyPress);
            // contentGridView
            this.contentGridView.AllowUserToAddRows = false;
            this.contentGridView.AllowUserToDeleteRows = false;
            this.contentGridView.AllowUserToResizeRows = false;
            this.contentGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            this.contentGridView.BackgroundColor = Color.White;
            this.contentGridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.contentGridView.Columns.AddRange(new DataGridViewColumn[]
            {
                this.substationColumn,
                this.connectionColumn,
                this.stationsColumn,
                this.includeColumn
            });
            this.contentGridView.Dock = DockStyle.Fill;
            this.contentGridView.Location = new Point(13, 13);
            this.contentGridView.Name = "contentGridView";
            this.contentGridView.RowHeadersVisible = false;
            this.contentGridView.ScrollBars = ScrollBars.Vertical;
            this.contentGridView.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            this.contentGridView.Size = new Size(486, 261);
            this.contentGridView.TabIndex = 4;
            this.contentGridView.CellValueChanged += new DataGridViewCellEventHandler(this.contentGridView_CellValueChanged);
            this.contentGridView.RowsAdded += new DataGridViewRowsAddedEventHandler(this.contentGridView_RowsAdded);
            this.contentGridView.CellContentClick += new DataGridViewCellEventHandler(this.contentGridView_CellContentClick);
            // substationColumn
            this.substationColumn.HeaderText = "Substation";
            this.substationColumn.Name = "substationColumn";
            this.substationColumn.ReadOnly = true;
            // connectionColumn
            this.connectionColumn.HeaderText = "Connection node";
            this.connectionColumn.Name = "connectionColumn";
            this.connectionColumn.ReadOnly = true;
            // stationsColumn
            this.stationsColumn.HeaderText = "Stations selected";
            this.stationsColumn.Name = "stationsColumn";
            this.stationsColumn.ReadOnly = true;
            // includeColumn
            this.includeColumn.HeaderText = "Include in scan";
            this.includeColumn.Name = "includeColumn";
            // CyclicSubstationScanDialog
            base.AutoScaleDimensions = new SizeF(6f, 13f);
            base.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = Color.White;
            base.ClientSize = new Size(630, 456);
            base.Controls.Add(this.tableLayoutPanel1);
            base.FormBorderStyle = FormBorderStyle.FixedDialog;
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            base.Name = "CyclicSubstationScanDialog";
            base.StartPosition = FormStartPosition.CenterParent;
            this.Text = "_Cyclic Substation Scan";
            base.FormClosing += new FormClosingEventHandler(this.OnFormClosing);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel3.ResumeLayout(false);
            this.tableLayoutPanel3.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this._deadTimesGroupBox.ResumeLayout(false);
            this.tableLayoutPanel2.ResumeLayout(false);
            this.tableLayoutPanel2.PerformLayout();
            ((ISupportInitialize)this.contentGridView).EndInit();
            base.ResumeLayout(false);
        }
    }
}
