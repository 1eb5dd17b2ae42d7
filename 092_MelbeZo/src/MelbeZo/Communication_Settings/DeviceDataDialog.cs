/*
 * Builds a window that shows, for each of the phases A, B and C, the device address, model number,
 * serial number, description and scheme mode, taken from shared static state in
 * ActiveCommunicationSettings and Communication. The constructor stores the box mode passed in and
 * creates the controls. It then replaces the placeholder captions with localized strings and fills
 * each phase's value labels through one shared helper. Last, it hides the heading and detail table
 * of each phase whose connection flag is false. The values are read once when the window is built
 * and are not refreshed afterwards.
 */
using System.Windows.Forms;
using MelbeZo.Communication_Settings;
using MelbeZo.Globals;
using MelbeZo.Main;
using Syncfusion.Windows.Forms.Tools;
using System;
using System.Data;
using System.Drawing;
using System.Resources;

namespace MelbeZo.Communication_Settings
{
    public class DeviceDataDialog : Form
    {
        #region Private Variables
        /// <summary>
        /// Set once by the constructor and read only by SetDeviceDataVisibility, where it decides
        /// whether the Phase A heading stays visible.
        /// </summary>
        private teP746Mode activeSchemeBoxMode;

        #endregion

        #region Designer Variables
        private System.ComponentModel.IContainer components = null;
        private Label lblModelNumberPhaseA;
        private Label lblSerialNumberPhaseA;
        private Label lblDescriptionPhaseA;
        private Label lblDeviceAddressPhaseA;
        private Label lblDeviceModePhaseA;
        private Button btnDeviceDataOk;
        private Label lblDeviceAddrValuePhaseA;
        private Label lblModelNumberValuePhaseA;
        private Label lblSerialNumberValuePhaseA;
        private Label lblDescriptionValuePhaseA;
        private Label lblSchemeModeValuePhaseA;
        private TableLayoutPanel tableLayoutPanelPhaseA;
        private TableLayoutPanel tableLayoutPanelPhaseB;
        private Label lblSerialNumberPhaseB;
        private Label lblSchemeModeValuePhaseB;
        private Label lblModelNumberPhaseB;
        private Label lblDescriptionValuePhaseB;
        private Label lblDeviceAddressPhaseB;
        private Label lblSerialNumberValuePhaseB;
        private Label lblDescriptionPhaseB;
        private Label lblModelNumberValuePhaseB;
        private Label lblDeviceModePhaseB;
        private Label lblDeviceAddrValuePhaseB;
        private TableLayoutPanel tableLayoutPanelPhaseC;
        private Label lblSerialNumberPhaseC;
        private Label lblSchemeModeValuePhaseC;
        private Label lblModelNumberPhaseC;
        private Label lblDescriptionValuePhaseC;
        private Label lblDeviceAddressPhaseC;
        private Label lblSerialNumberValuePhaseC;
        private Label lblDescriptionPhaseC;
        private Label lblModelNumberValuePhaseC;
        private Label lblDeviceModePhaseC;
        private Label lblDeviceAddrValuePhaseC;
        private TableLayoutPanel tableLayoutPanelMain;
        private Label labelPhaseA;
        private Label labelPhaseB;
        private Label labelPhaseC;
        #endregion

        public DeviceDataDialog(teP746Mode boxMode)
        {
            activeSchemeBoxMode = boxMode;
            // Must come before the calls below, because they set properties on labels that are
            // still null until this method creates them.
            InitializeComponent();
            //Change the Language
            ChangeLanguage();
            //Get device data
            UpdateDeviceData();
            SetDeviceDataVisibility();
        }

        #region Form Handlers
        /// <summary>
        /// Fills the five value labels of one phase. A null string becomes an empty label, so the
        /// designer placeholders such as "SERIAL NO" never remain on screen. The byte address is
        /// shown in decimal, so an address of 12 reads "12".
        /// </summary>
        private void UpdateDeviceData(Label lblDeviceAddrValue, Label lblModelNumberValue, Label lblSerialNumberValue, Label lblDescriptionValue,
                                      Label lblSchemeModeValue, byte bDeviceAddress, DeviceData stDeviceData)
        {
            lblDeviceAddrValue.Text = bDeviceAddress.ToString();

            if (stDeviceData.strModelNo != null)
            {
                lblModelNumberValue.Text = stDeviceData.strModelNo;
            }
            else
            {
                lblModelNumberValue.Text = "";
            }

            if (stDeviceData.strSerialNo != null)
            {
                lblSerialNumberValue.Text = stDeviceData.strSerialNo;
            }
            else
            {
                lblSerialNumberValue.Text = "";
            }

            if (stDeviceData.strDescription != null)
            {
                lblDescriptionValue.Text = stDeviceData.strDescription;
            }
            else
            {
                lblDescriptionValue.Text = "";
            }
            // Any mode value other than One_Box_Mode shows the three-box text.
            if (teP746Mode.One_Box_Mode == stDeviceData.eP746Mode)
            {
                lblSchemeModeValue.Text = STR.ONE_BOX_MODE;
            }
            else
            {
                lblSchemeModeValue.Text = STR.THREE_BOX_MODE;
            }
        }

        /// <summary>
        /// The three calls differ only in which phase's labels, address and data they pass. Adding
        /// a phase means adding another call here with its own label set.
        /// </summary>
        private void UpdateDeviceData()
        {
            UpdateDeviceData(lblDeviceAddrValuePhaseA, lblModelNumberValuePhaseA, lblSerialNumberValuePhaseA, lblDescriptionValuePhaseA,
                      lblSchemeModeValuePhaseA, ActiveCommunicationSettings.gDevicePhaseAAddress, Communication.gDevicePhaseAData);
            UpdateDeviceData(lblDeviceAddrValuePhaseB, lblModelNumberValuePhaseB, lblSerialNumberValuePhaseB, lblDescriptionValuePhaseB,
                             lblSchemeModeValuePhaseB, ActiveCommunicationSettings.gDevicePhaseBAddress, Communication.gDevicePhaseBData);
            UpdateDeviceData(lblDeviceAddrValuePhaseC, lblModelNumberValuePhaseC, lblSerialNumberValuePhaseC, lblDescriptionValuePhaseC,
                              lblSchemeModeValuePhaseC, ActiveCommunicationSettings.gDevicePhaseCAddress, Communication.gDevicePhaseCData);
        }

        private void SetDeviceDataVisibility()
        {
            labelPhaseA.Visible = Communication.gP746PhaseAConnectionStatus;
            // The condition reduces to "not Ethernet, or one-box mode". For example, with Ethernet
            // in three-box mode the Phase A heading follows its connection flag. With a serial
            // link, or Ethernet in one-box mode, the heading is hidden even when Phase A is
            // connected.
            if (ActiveCommunicationSettings.gActiveCommType != CommunicationType.ETHERNET || activeSchemeBoxMode == teP746Mode.One_Box_Mode && ActiveCommunicationSettings.gActiveCommType == CommunicationType.ETHERNET)
            {
                labelPhaseA.Visible = false;
            }            
            // The Phase A table follows only the connection flag. So when the heading is hidden
            // above, a connected Phase A shows its details without a heading.
            tableLayoutPanelPhaseA.Visible = Communication.gP746PhaseAConnectionStatus;
            // For B and C, the heading and the table are always shown or hidden together, by the
            // same flag.
            labelPhaseB.Visible = Communication.gP746PhaseBConnectionStatus;
            tableLayoutPanelPhaseB.Visible = Communication.gP746PhaseBConnectionStatus;
            labelPhaseC.Visible = Communication.gP746PhaseCConnectionStatus;
            tableLayoutPanelPhaseC.Visible = Communication.gP746PhaseCConnectionStatus;
        }

        private void btnDeviceDataOk_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Each phase heading has its own resource key, while the five row captions reuse one key
        /// each across all three phases. A renamed caption key must therefore be changed in three
        /// places here.
        /// </summary>
        private void ChangeLanguage()
        {
            //Form
            this.Text = Program.m_ResourceManager.GetString("DD_01_Title");

            //label phase A
            labelPhaseA.Text = Program.m_ResourceManager.GetString("CS_tabEthPhaseA");
            lblDeviceAddressPhaseA.Text = Program.m_ResourceManager.GetString("DD_lblDeviceAddress");
            lblModelNumberPhaseA.Text = Program.m_ResourceManager.GetString("DD_lblModelNumber");
            lblSerialNumberPhaseA.Text = Program.m_ResourceManager.GetString("DD_lblSerialNumber");
            lblDescriptionPhaseA.Text = Program.m_ResourceManager.GetString("DD_lblDescription");
            lblDeviceModePhaseA.Text = Program.m_ResourceManager.GetString("DD_lblDeviceMode");

            //label phase B
            labelPhaseB.Text = Program.m_ResourceManager.GetString("CS_tabEthPhaseB");

            lblDeviceAddressPhaseB.Text = Program.m_ResourceManager.GetString("DD_lblDeviceAddress");
            lblModelNumberPhaseB.Text = Program.m_ResourceManager.GetString("DD_lblModelNumber");
            lblSerialNumberPhaseB.Text = Program.m_ResourceManager.GetString("DD_lblSerialNumber");
            lblDescriptionPhaseB.Text = Program.m_ResourceManager.GetString("DD_lblDescription");
            lblDeviceModePhaseB.Text = Program.m_ResourceManager.GetString("DD_lblDeviceMode");

            //label phase C
            labelPhaseC.Text = Program.m_ResourceManager.GetString("CS_tabEthPhaseC");

            lblDeviceAddressPhaseC.Text = Program.m_ResourceManager.GetString("DD_lblDeviceAddress");
            lblModelNumberPhaseC.Text = Program.m_ResourceManager.GetString("DD_lblModelNumber");
            lblSerialNumberPhaseC.Text = Program.m_ResourceManager.GetString("DD_lblSerialNumber");
            lblDescriptionPhaseC.Text = Program.m_ResourceManager.GetString("DD_lblDescription");
            lblDeviceModePhaseC.Text = Program.m_ResourceManager.GetString("DD_lblDeviceMode");

            //button
            btnDeviceDataOk.Text = Program.m_ResourceManager.GetString("DD_btnOk");
        }

        #endregion

        #region Designer Code
        /// <summary>
        /// Frees the container of designer components, if one exists, before the base form disposes
        /// its child controls.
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
        /// The main table has 5-pixel side columns around one stretching column. Its rows hold, in
        /// order: a 5-pixel top spacer, then a heading and a detail table for each of A, B and C in
        /// rows 1 to 6, a 10-pixel spacer, the OK button in row 8, and a 5-pixel bottom spacer.
        /// Each phase table has two half-width columns and five 25-pixel rows: address, model,
        /// serial, description and scheme mode.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblModelNumberPhaseA = new Label();
            this.lblSerialNumberPhaseA = new Label();
            this.lblDescriptionPhaseA = new Label();
            this.lblDeviceAddressPhaseA = new Label();
            this.lblDeviceModePhaseA = new Label();
            this.btnDeviceDataOk = new Button();
            this.lblDeviceAddrValuePhaseA = new Label();
            this.lblModelNumberValuePhaseA = new Label();
            this.lblSerialNumberValuePhaseA = new Label();
            this.lblDescriptionValuePhaseA = new Label();
            this.lblSchemeModeValuePhaseA = new Label();
            this.tableLayoutPanelPhaseA = new TableLayoutPanel();
            this.tableLayoutPanelPhaseB = new TableLayoutPanel();
            this.lblSerialNumberPhaseB = new Label();
            this.lblSchemeModeValuePhaseB = new Label();
            this.lblModelNumberPhaseB = new Label();
            this.lblDescriptionValuePhaseB = new Label();
            this.lblDeviceAddressPhaseB = new Label();
            this.lblSerialNumberValuePhaseB = new Label();
            this.lblDescriptionPhaseB = new Label();
            this.lblModelNumberValuePhaseB = new Label();
            this.lblDeviceModePhaseB = new Label();
            this.lblDeviceAddrValuePhaseB = new Label();
            this.tableLayoutPanelPhaseC = new TableLayoutPanel();
            this.lblSerialNumberPhaseC = new Label();
            this.lblSchemeModeValuePhaseC = new Label();
            this.lblModelNumberPhaseC = new Label();
            this.lblDescriptionValuePhaseC = new Label();
            this.lblDeviceAddressPhaseC = new Label();
            this.lblSerialNumberValuePhaseC = new Label();
            this.lblDescriptionPhaseC = new Label();
            this.lblModelNumberValuePhaseC = new Label();
            this.lblDeviceModePhaseC = new Label();
            this.lblDeviceAddrValuePhaseC = new Label();
            this.tableLayoutPanelMain = new TableLayoutPanel();
            this.labelPhaseA = new Label();
            this.labelPhaseB = new Label();
            this.labelPhaseC = new Label();
            this.tableLayoutPanelPhaseA.SuspendLayout();
            this.tableLayoutPanelPhaseB.SuspendLayout();
            this.tableLayoutPanelPhaseC.SuspendLayout();
            this.tableLayoutPanelMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblModelNumberPhaseA
            // 
            this.lblModelNumberPhaseA.AutoSize = true;
            this.lblModelNumberPhaseA.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblModelNumberPhaseA.Location = new Point(3, 25);
            this.lblModelNumberPhaseA.Name = "lblModelNumberPhaseA";
            this.lblModelNumberPhaseA.Size = new Size(92, 15);
            this.lblModelNumberPhaseA.TabIndex = 0;
            this.lblModelNumberPhaseA.Text = "Model Number:";
            this.lblModelNumberPhaseA.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblSerialNumberPhaseA
            // 
            this.lblSerialNumberPhaseA.AutoSize = true;
            this.lblSerialNumberPhaseA.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblSerialNumberPhaseA.Location = new Point(3, 50);
            this.lblSerialNumberPhaseA.Name = "lblSerialNumberPhaseA";
            this.lblSerialNumberPhaseA.Size = new Size(91, 15);
            this.lblSerialNumberPhaseA.TabIndex = 1;
            this.lblSerialNumberPhaseA.Text = "Serial Number:";
            this.lblSerialNumberPhaseA.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblDescriptionPhaseA
            // 
            this.lblDescriptionPhaseA.AutoSize = true;
            this.lblDescriptionPhaseA.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblDescriptionPhaseA.Location = new Point(3, 75);
            this.lblDescriptionPhaseA.Name = "lblDescriptionPhaseA";
            this.lblDescriptionPhaseA.Size = new Size(75, 15);
            this.lblDescriptionPhaseA.TabIndex = 2;
            this.lblDescriptionPhaseA.Text = "Description:";
            this.lblDescriptionPhaseA.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblDeviceAddressPhaseA
            // 
            this.lblDeviceAddressPhaseA.AutoSize = true;
            this.lblDeviceAddressPhaseA.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblDeviceAddressPhaseA.Location = new Point(3, 0);
            this.lblDeviceAddressPhaseA.Name = "lblDeviceAddressPhaseA";
            this.lblDeviceAddressPhaseA.Size = new Size(99, 15);
            this.lblDeviceAddressPhaseA.TabIndex = 3;
            this.lblDeviceAddressPhaseA.Text = "Device Address:";
            this.lblDeviceAddressPhaseA.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblDeviceModePhaseA
            // 
            this.lblDeviceModePhaseA.AutoSize = true;
            this.lblDeviceModePhaseA.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblDeviceModePhaseA.Location = new Point(3, 100);
            this.lblDeviceModePhaseA.Name = "lblDeviceModePhaseA";
            this.lblDeviceModePhaseA.Size = new Size(91, 15);
            this.lblDeviceModePhaseA.TabIndex = 4;
            this.lblDeviceModePhaseA.Text = "Scheme Mode:";
            this.lblDeviceModePhaseA.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // btnDeviceDataOk
            // 
            this.btnDeviceDataOk.Anchor = AnchorStyles.Top;
            this.btnDeviceDataOk.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.btnDeviceDataOk.Location = new Point(123, 465);
            this.btnDeviceDataOk.Name = "btnDeviceDataOk";
            this.btnDeviceDataOk.Size = new Size(62, 28);
            this.btnDeviceDataOk.TabIndex = 5;
            this.btnDeviceDataOk.Text = "OK";
            this.btnDeviceDataOk.UseVisualStyleBackColor = true;
            this.btnDeviceDataOk.Click += new EventHandler(this.btnDeviceDataOk_Click);
            // 
            // lblDeviceAddrValuePhaseA
            // 
            this.lblDeviceAddrValuePhaseA.AutoSize = true;
            this.lblDeviceAddrValuePhaseA.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblDeviceAddrValuePhaseA.Location = new Point(149, 0);
            this.lblDeviceAddrValuePhaseA.Name = "lblDeviceAddrValuePhaseA";
            this.lblDeviceAddrValuePhaseA.Size = new Size(14, 15);
            this.lblDeviceAddrValuePhaseA.TabIndex = 6;
            this.lblDeviceAddrValuePhaseA.Text = "1";
            this.lblDeviceAddrValuePhaseA.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblModelNumberValuePhaseA
            // 
            this.lblModelNumberValuePhaseA.AutoSize = true;
            this.lblModelNumberValuePhaseA.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblModelNumberValuePhaseA.Location = new Point(149, 25);
            this.lblModelNumberValuePhaseA.Name = "lblModelNumberValuePhaseA";
            this.lblModelNumberValuePhaseA.Size = new Size(36, 15);
            this.lblModelNumberValuePhaseA.TabIndex = 7;
            this.lblModelNumberValuePhaseA.Text = "P746";
            this.lblModelNumberValuePhaseA.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblSerialNumberValuePhaseA
            // 
            this.lblSerialNumberValuePhaseA.AutoSize = true;
            this.lblSerialNumberValuePhaseA.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblSerialNumberValuePhaseA.Location = new Point(149, 50);
            this.lblSerialNumberValuePhaseA.Name = "lblSerialNumberValuePhaseA";
            this.lblSerialNumberValuePhaseA.Size = new Size(68, 15);
            this.lblSerialNumberValuePhaseA.TabIndex = 8;
            this.lblSerialNumberValuePhaseA.Text = "SERIAL NO";
            this.lblSerialNumberValuePhaseA.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblDescriptionValuePhaseA
            // 
            this.lblDescriptionValuePhaseA.AutoSize = true;
            this.lblDescriptionValuePhaseA.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblDescriptionValuePhaseA.Location = new Point(149, 75);
            this.lblDescriptionValuePhaseA.Name = "lblDescriptionValuePhaseA";
            this.lblDescriptionValuePhaseA.Size = new Size(70, 15);
            this.lblDescriptionValuePhaseA.TabIndex = 9;
            this.lblDescriptionValuePhaseA.Text = "P746 Relay";
            this.lblDescriptionValuePhaseA.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblSchemeModeValuePhaseA
            // 
            this.lblSchemeModeValuePhaseA.AutoSize = true;
            this.lblSchemeModeValuePhaseA.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblSchemeModeValuePhaseA.Location = new Point(149, 100);
            this.lblSchemeModeValuePhaseA.Name = "lblSchemeModeValuePhaseA";
            this.lblSchemeModeValuePhaseA.Size = new Size(39, 15);
            this.lblSchemeModeValuePhaseA.TabIndex = 10;
            this.lblSchemeModeValuePhaseA.Text = "1 Box";
            this.lblSchemeModeValuePhaseA.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // tableLayoutPanelPhaseA
            // 
            this.tableLayoutPanelPhaseA.ColumnCount = 2;
            this.tableLayoutPanelPhaseA.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.tableLayoutPanelPhaseA.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.tableLayoutPanelPhaseA.Controls.Add(this.lblSerialNumberPhaseA, 0, 2);
            this.tableLayoutPanelPhaseA.Controls.Add(this.lblSchemeModeValuePhaseA, 1, 4);
            this.tableLayoutPanelPhaseA.Controls.Add(this.lblModelNumberPhaseA, 0, 1);
            this.tableLayoutPanelPhaseA.Controls.Add(this.lblDescriptionValuePhaseA, 1, 3);
            this.tableLayoutPanelPhaseA.Controls.Add(this.lblDeviceAddressPhaseA, 0, 0);
            this.tableLayoutPanelPhaseA.Controls.Add(this.lblSerialNumberValuePhaseA, 1, 2);
            this.tableLayoutPanelPhaseA.Controls.Add(this.lblDescriptionPhaseA, 0, 3);
            this.tableLayoutPanelPhaseA.Controls.Add(this.lblModelNumberValuePhaseA, 1, 1);
            this.tableLayoutPanelPhaseA.Controls.Add(this.lblDeviceModePhaseA, 0, 4);
            this.tableLayoutPanelPhaseA.Controls.Add(this.lblDeviceAddrValuePhaseA, 1, 0);
            this.tableLayoutPanelPhaseA.Dock = DockStyle.Fill;
            this.tableLayoutPanelPhaseA.Location = new Point(8, 29);
            this.tableLayoutPanelPhaseA.Name = "tableLayoutPanelPhaseA";
            this.tableLayoutPanelPhaseA.RowCount = 5;
            this.tableLayoutPanelPhaseA.RowStyles.Add(new RowStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanelPhaseA.RowStyles.Add(new RowStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanelPhaseA.RowStyles.Add(new RowStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanelPhaseA.RowStyles.Add(new RowStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanelPhaseA.RowStyles.Add(new RowStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanelPhaseA.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanelPhaseA.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanelPhaseA.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanelPhaseA.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanelPhaseA.Size = new Size(292, 122);
            this.tableLayoutPanelPhaseA.TabIndex = 11;
            // 
            // tableLayoutPanelPhaseB
            // 
            this.tableLayoutPanelPhaseB.ColumnCount = 2;
            this.tableLayoutPanelPhaseB.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.tableLayoutPanelPhaseB.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.tableLayoutPanelPhaseB.Controls.Add(this.lblSerialNumberPhaseB, 0, 2);
            this.tableLayoutPanelPhaseB.Controls.Add(this.lblSchemeModeValuePhaseB, 1, 4);
            this.tableLayoutPanelPhaseB.Controls.Add(this.lblModelNumberPhaseB, 0, 1);
            this.tableLayoutPanelPhaseB.Controls.Add(this.lblDescriptionValuePhaseB, 1, 3);
            this.tableLayoutPanelPhaseB.Controls.Add(this.lblDeviceAddressPhaseB, 0, 0);
            this.tableLayoutPanelPhaseB.Controls.Add(this.lblSerialNumberValuePhaseB, 1, 2);
            this.tableLayoutPanelPhaseB.Controls.Add(this.lblDescriptionPhaseB, 0, 3);
            this.tableLayoutPanelPhaseB.Controls.Add(this.lblModelNumberValuePhaseB, 1, 1);
            this.tableLayoutPanelPhaseB.Controls.Add(this.lblDeviceModePhaseB, 0, 4);
            this.tableLayoutPanelPhaseB.Controls.Add(this.lblDeviceAddrValuePhaseB, 1, 0);
            this.tableLayoutPanelPhaseB.Dock = DockStyle.Fill;
            this.tableLayoutPanelPhaseB.Location = new Point(8, 178);
            this.tableLayoutPanelPhaseB.Name = "tableLayoutPanelPhaseB";
            this.tableLayoutPanelPhaseB.RowCount = 5;
            this.tableLayoutPanelPhaseB.RowStyles.Add(new RowStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanelPhaseB.RowStyles.Add(new RowStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanelPhaseB.RowStyles.Add(new RowStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanelPhaseB.RowStyles.Add(new RowStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanelPhaseB.RowStyles.Add(new RowStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanelPhaseB.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanelPhaseB.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanelPhaseB.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanelPhaseB.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanelPhaseB.Size = new Size(292, 122);
            this.tableLayoutPanelPhaseB.TabIndex = 12;
            // 
            // lblSerialNumberPhaseB
            // 
            this.lblSerialNumberPhaseB.AutoSize = true;
            this.lblSerialNumberPhaseB.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblSerialNumberPhaseB.Location = new Point(3, 50);
            this.lblSerialNumberPhaseB.Name = "lblSerialNumberPhaseB";
            this.lblSerialNumberPhaseB.Size = new Size(91, 15);
            this.lblSerialNumberPhaseB.TabIndex = 1;
            this.lblSerialNumberPhaseB.Text = "Serial Number:";
            this.lblSerialNumberPhaseB.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblSchemeModeValuePhaseB
            // 
            this.lblSchemeModeValuePhaseB.AutoSize = true;
            this.lblSchemeModeValuePhaseB.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblSchemeModeValuePhaseB.Location = new Point(149, 100);
            this.lblSchemeModeValuePhaseB.Name = "lblSchemeModeValuePhaseB";
            this.lblSchemeModeValuePhaseB.Size = new Size(39, 15);
            this.lblSchemeModeValuePhaseB.TabIndex = 10;
            this.lblSchemeModeValuePhaseB.Text = "1 Box";
            this.lblSchemeModeValuePhaseB.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblModelNumberPhaseB
            // 
            this.lblModelNumberPhaseB.AutoSize = true;
            this.lblModelNumberPhaseB.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblModelNumberPhaseB.Location = new Point(3, 25);
            this.lblModelNumberPhaseB.Name = "lblModelNumberPhaseB";
            this.lblModelNumberPhaseB.Size = new Size(92, 15);
            this.lblModelNumberPhaseB.TabIndex = 0;
            this.lblModelNumberPhaseB.Text = "Model Number:";
            this.lblModelNumberPhaseB.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblDescriptionValuePhaseB
            // 
            this.lblDescriptionValuePhaseB.AutoSize = true;
            this.lblDescriptionValuePhaseB.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblDescriptionValuePhaseB.Location = new Point(149, 75);
            this.lblDescriptionValuePhaseB.Name = "lblDescriptionValuePhaseB";
            this.lblDescriptionValuePhaseB.Size = new Size(70, 15);
            this.lblDescriptionValuePhaseB.TabIndex = 9;
            this.lblDescriptionValuePhaseB.Text = "P746 Relay";
            this.lblDescriptionValuePhaseB.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblDeviceAddressPhaseB
            // 
            this.lblDeviceAddressPhaseB.AutoSize = true;
            this.lblDeviceAddressPhaseB.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblDeviceAddressPhaseB.Location = new Point(3, 0);
            this.lblDeviceAddressPhaseB.Name = "lblDeviceAddressPhaseB";
            this.lblDeviceAddressPhaseB.Size = new Size(99, 15);
            this.lblDeviceAddressPhaseB.TabIndex = 3;
            this.lblDeviceAddressPhaseB.Text = "Device Address:";
            this.lblDeviceAddressPhaseB.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblSerialNumberValuePhaseB
            // 
            this.lblSerialNumberValuePhaseB.AutoSize = true;
            this.lblSerialNumberValuePhaseB.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblSerialNumberValuePhaseB.Location = new Point(149, 50);
            this.lblSerialNumberValuePhaseB.Name = "lblSerialNumberValuePhaseB";
            this.lblSerialNumberValuePhaseB.Size = new Size(68, 15);
            this.lblSerialNumberValuePhaseB.TabIndex = 8;
            this.lblSerialNumberValuePhaseB.Text = "SERIAL NO";
            this.lblSerialNumberValuePhaseB.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblDescriptionPhaseB
            // 
            this.lblDescriptionPhaseB.AutoSize = true;
            this.lblDescriptionPhaseB.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblDescriptionPhaseB.Location = new Point(3, 75);
            this.lblDescriptionPhaseB.Name = "lblDescriptionPhaseB";
            this.lblDescriptionPhaseB.Size = new Size(75, 15);
            this.lblDescriptionPhaseB.TabIndex = 2;
            this.lblDescriptionPhaseB.Text = "Description:";
            this.lblDescriptionPhaseB.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblModelNumberValuePhaseB
            // 
            this.lblModelNumberValuePhaseB.AutoSize = true;
            this.lblModelNumberValuePhaseB.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblModelNumberValuePhaseB.Location = new Point(149, 25);
            this.lblModelNumberValuePhaseB.Name = "lblModelNumberValuePhaseB";
            this.lblModelNumberValuePhaseB.Size = new Size(36, 15);
            this.lblModelNumberValuePhaseB.TabIndex = 7;
            this.lblModelNumberValuePhaseB.Text = "P746";
            this.lblModelNumberValuePhaseB.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblDeviceModePhaseB
            // 
            this.lblDeviceModePhaseB.AutoSize = true;
            this.lblDeviceModePhaseB.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblDeviceModePhaseB.Location = new Point(3, 100);
            this.lblDeviceModePhaseB.Name = "lblDeviceModePhaseB";
            this.lblDeviceModePhaseB.Size = new Size(91, 15);
            this.lblDeviceModePhaseB.TabIndex = 4;
            this.lblDeviceModePhaseB.Text = "Scheme Mode:";
            this.lblDeviceModePhaseB.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblDeviceAddrValuePhaseB
            // 
            this.lblDeviceAddrValuePhaseB.AutoSize = true;
            this.lblDeviceAddrValuePhaseB.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblDeviceAddrValuePhaseB.Location = new Point(149, 0);
            this.lblDeviceAddrValuePhaseB.Name = "lblDeviceAddrValuePhaseB";
            this.lblDeviceAddrValuePhaseB.Size = new Size(14, 15);
            this.lblDeviceAddrValuePhaseB.TabIndex = 6;
            this.lblDeviceAddrValuePhaseB.Text = "1";
            this.lblDeviceAddrValuePhaseB.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // tableLayoutPanelPhaseC
            // 
            this.tableLayoutPanelPhaseC.ColumnCount = 2;
            this.tableLayoutPanelPhaseC.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.tableLayoutPanelPhaseC.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.tableLayoutPanelPhaseC.Controls.Add(this.lblSerialNumberPhaseC, 0, 2);
            this.tableLayoutPanelPhaseC.Controls.Add(this.lblSchemeModeValuePhaseC, 1, 4);
            this.tableLayoutPanelPhaseC.Controls.Add(this.lblModelNumberPhaseC, 0, 1);
            this.tableLayoutPanelPhaseC.Controls.Add(this.lblDescriptionValuePhaseC, 1, 3);
            this.tableLayoutPanelPhaseC.Controls.Add(this.lblDeviceAddressPhaseC, 0, 0);
            this.tableLayoutPanelPhaseC.Controls.Add(this.lblSerialNumberValuePhaseC, 1, 2);
            this.tableLayoutPanelPhaseC.Controls.Add(this.lblDescriptionPhaseC, 0, 3);
            this.tableLayoutPanelPhaseC.Controls.Add(this.lblModelNumberValuePhaseC, 1, 1);
            this.tableLayoutPanelPhaseC.Controls.Add(this.lblDeviceModePhaseC, 0, 4);
            this.tableLayoutPanelPhaseC.Controls.Add(this.lblDeviceAddrValuePhaseC, 1, 0);
            this.tableLayoutPanelPhaseC.Dock = DockStyle.Fill;
            this.tableLayoutPanelPhaseC.Location = new Point(8, 327);
            this.tableLayoutPanelPhaseC.Name = "tableLayoutPanelPhaseC";
            this.tableLayoutPanelPhaseC.RowCount = 5;
            this.tableLayoutPanelPhaseC.RowStyles.Add(new RowStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanelPhaseC.RowStyles.Add(new RowStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanelPhaseC.RowStyles.Add(new RowStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanelPhaseC.RowStyles.Add(new RowStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanelPhaseC.RowStyles.Add(new RowStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanelPhaseC.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanelPhaseC.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanelPhaseC.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanelPhaseC.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanelPhaseC.Size = new Size(292, 122);
            this.tableLayoutPanelPhaseC.TabIndex = 13;
            // 
            // lblSerialNumberPhaseC
            // 
            this.lblSerialNumberPhaseC.AutoSize = true;
            this.lblSerialNumberPhaseC.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblSerialNumberPhaseC.Location = new Point(3, 50);
            this.lblSerialNumberPhaseC.Name = "lblSerialNumberPhaseC";
            this.lblSerialNumberPhaseC.Size = new Size(91, 15);
            this.lblSerialNumberPhaseC.TabIndex = 1;
            this.lblSerialNumberPhaseC.Text = "Serial Number:";
            this.lblSerialNumberPhaseC.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblSchemeModeValuePhaseC
            // 
            this.lblSchemeModeValuePhaseC.AutoSize = true;
            this.lblSchemeModeValuePhaseC.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblSchemeModeValuePhaseC.Location = new Point(149, 100);
            this.lblSchemeModeValuePhaseC.Name = "lblSchemeModeValuePhaseC";
            this.lblSchemeModeValuePhaseC.Size = new Size(39, 15);
            this.lblSchemeModeValuePhaseC.TabIndex = 10;
            this.lblSchemeModeValuePhaseC.Text = "1 Box";
            this.lblSchemeModeValuePhaseC.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblModelNumberPhaseC
            // 
            this.lblModelNumberPhaseC.AutoSize = true;
            this.lblModelNumberPhaseC.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblModelNumberPhaseC.Location = new Point(3, 25);
            this.lblModelNumberPhaseC.Name = "lblModelNumberPhaseC";
            this.lblModelNumberPhaseC.Size = new Size(92, 15);
            this.lblModelNumberPhaseC.TabIndex = 0;
            this.lblModelNumberPhaseC.Text = "Model Number:";
            this.lblModelNumberPhaseC.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblDescriptionValuePhaseC
            // 
            this.lblDescriptionValuePhaseC.AutoSize = true;
            this.lblDescriptionValuePhaseC.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblDescriptionValuePhaseC.Location = new Point(149, 75);
            this.lblDescriptionValuePhaseC.Name = "lblDescriptionValuePhaseC";
            this.lblDescriptionValuePhaseC.Size = new Size(70, 15);
            this.lblDescriptionValuePhaseC.TabIndex = 9;
            this.lblDescriptionValuePhaseC.Text = "P746 Relay";
            this.lblDescriptionValuePhaseC.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblDeviceAddressPhaseC
            // 
            this.lblDeviceAddressPhaseC.AutoSize = true;
            this.lblDeviceAddressPhaseC.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblDeviceAddressPhaseC.Location = new Point(3, 0);
            this.lblDeviceAddressPhaseC.Name = "lblDeviceAddressPhaseC";
            this.lblDeviceAddressPhaseC.Size = new Size(99, 15);
            this.lblDeviceAddressPhaseC.TabIndex = 3;
            this.lblDeviceAddressPhaseC.Text = "Device Address:";
            this.lblDeviceAddressPhaseC.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblSerialNumberValuePhaseC
            // 
            this.lblSerialNumberValuePhaseC.AutoSize = true;
            this.lblSerialNumberValuePhaseC.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblSerialNumberValuePhaseC.Location = new Point(149, 50);
            this.lblSerialNumberValuePhaseC.Name = "lblSerialNumberValuePhaseC";
            this.lblSerialNumberValuePhaseC.Size = new Size(68, 15);
            this.lblSerialNumberValuePhaseC.TabIndex = 8;
            this.lblSerialNumberValuePhaseC.Text = "SERIAL NO";
            this.lblSerialNumberValuePhaseC.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblDescriptionPhaseC
            // 
            this.lblDescriptionPhaseC.AutoSize = true;
            this.lblDescriptionPhaseC.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblDescriptionPhaseC.Location = new Point(3, 75);
            this.lblDescriptionPhaseC.Name = "lblDescriptionPhaseC";
            this.lblDescriptionPhaseC.Size = new Size(75, 15);
            this.lblDescriptionPhaseC.TabIndex = 2;
            this.lblDescriptionPhaseC.Text = "Description:";
            this.lblDescriptionPhaseC.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblModelNumberValuePhaseC
            // 
            this.lblModelNumberValuePhaseC.AutoSize = true;
            this.lblModelNumberValuePhaseC.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblModelNumberValuePhaseC.Location = new Point(149, 25);
            this.lblModelNumberValuePhaseC.Name = "lblModelNumberValuePhaseC";
            this.lblModelNumberValuePhaseC.Size = new Size(36, 15);
            this.lblModelNumberValuePhaseC.TabIndex = 7;
            this.lblModelNumberValuePhaseC.Text = "P746";
            this.lblModelNumberValuePhaseC.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblDeviceModePhaseC
            // 
            this.lblDeviceModePhaseC.AutoSize = true;
            this.lblDeviceModePhaseC.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblDeviceModePhaseC.Location = new Point(3, 100);
            this.lblDeviceModePhaseC.Name = "lblDeviceModePhaseC";
            this.lblDeviceModePhaseC.Size = new Size(91, 15);
            this.lblDeviceModePhaseC.TabIndex = 4;
            this.lblDeviceModePhaseC.Text = "Scheme Mode:";
            this.lblDeviceModePhaseC.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblDeviceAddrValuePhaseC
            // 
            this.lblDeviceAddrValuePhaseC.AutoSize = true;
            this.lblDeviceAddrValuePhaseC.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblDeviceAddrValuePhaseC.Location = new Point(149, 0);
            this.lblDeviceAddrValuePhaseC.Name = "lblDeviceAddrValuePhaseC";
            this.lblDeviceAddrValuePhaseC.Size = new Size(14, 15);
            this.lblDeviceAddrValuePhaseC.TabIndex = 6;
            this.lblDeviceAddrValuePhaseC.Text = "1";
            this.lblDeviceAddrValuePhaseC.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // tableLayoutPanelMain
            // 
            this.tableLayoutPanelMain.AutoSize = true;
            this.tableLayoutPanelMain.ColumnCount = 3;
            this.tableLayoutPanelMain.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 5F));
            this.tableLayoutPanelMain.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanelMain.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 5F));
            this.tableLayoutPanelMain.Controls.Add(this.labelPhaseA, 1, 1);
            this.tableLayoutPanelMain.Controls.Add(this.tableLayoutPanelPhaseC, 1, 6);
            this.tableLayoutPanelMain.Controls.Add(this.labelPhaseB, 1, 3);
            this.tableLayoutPanelMain.Controls.Add(this.tableLayoutPanelPhaseB, 1, 4);
            this.tableLayoutPanelMain.Controls.Add(this.labelPhaseC, 1, 5);
            this.tableLayoutPanelMain.Controls.Add(this.tableLayoutPanelPhaseA, 1, 2);
            this.tableLayoutPanelMain.Controls.Add(this.btnDeviceDataOk, 1, 8);
            this.tableLayoutPanelMain.Dock = DockStyle.Fill;
            this.tableLayoutPanelMain.Location = new Point(0, 0);
            this.tableLayoutPanelMain.Name = "tableLayoutPanelMain";
            this.tableLayoutPanelMain.RowCount = 10;
            this.tableLayoutPanelMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 5F));
            this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
            this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
            this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
            this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
            this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
            this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
            this.tableLayoutPanelMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 10F));
            this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
            this.tableLayoutPanelMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 5F));
            this.tableLayoutPanelMain.Size = new Size(308, 503);
            this.tableLayoutPanelMain.TabIndex = 14;
            // 
            // labelPhaseA
            // 
            this.labelPhaseA.Anchor = AnchorStyles.Top;
            this.labelPhaseA.AutoSize = true;
            this.labelPhaseA.Location = new Point(127, 8);
            this.labelPhaseA.Margin = new Padding(3);
            this.labelPhaseA.Name = "labelPhaseA";
            this.labelPhaseA.Size = new Size(54, 15);
            this.labelPhaseA.TabIndex = 0;
            this.labelPhaseA.Text = "Phase A";
            // 
            // labelPhaseB
            // 
            this.labelPhaseB.Anchor = AnchorStyles.Top;
            this.labelPhaseB.AutoSize = true;
            this.labelPhaseB.Location = new Point(127, 157);
            this.labelPhaseB.Margin = new Padding(3);
            this.labelPhaseB.Name = "labelPhaseB";
            this.labelPhaseB.Size = new Size(54, 15);
            this.labelPhaseB.TabIndex = 1;
            this.labelPhaseB.Text = "Phase B";
            // 
            // labelPhaseC
            // 
            this.labelPhaseC.Anchor = AnchorStyles.Top;
            this.labelPhaseC.AutoSize = true;
            this.labelPhaseC.Location = new Point(127, 306);
            this.labelPhaseC.Margin = new Padding(3);
            this.labelPhaseC.Name = "labelPhaseC";
            this.labelPhaseC.Size = new Size(54, 15);
            this.labelPhaseC.TabIndex = 2;
            this.labelPhaseC.Text = "Phase C";
            // 
            // DeviceData
            // 
            this.AutoScaleDimensions = new SizeF(7F, 15F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.AutoSize = true;
            this.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.BackColor = Color.WhiteSmoke;
            this.ClientSize = new Size(308, 503);
            this.Controls.Add(this.tableLayoutPanelMain);
            this.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.Icon = Properties.Resources.FennoZa_P746_Remote_HMI;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DeviceData";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Device Data";
            this.tableLayoutPanelPhaseA.ResumeLayout(false);
            this.tableLayoutPanelPhaseA.PerformLayout();
            this.tableLayoutPanelPhaseB.ResumeLayout(false);
            this.tableLayoutPanelPhaseB.PerformLayout();
            this.tableLayoutPanelPhaseC.ResumeLayout(false);
            this.tableLayoutPanelPhaseC.PerformLayout();
            this.tableLayoutPanelMain.ResumeLayout(false);
            this.tableLayoutPanelMain.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
