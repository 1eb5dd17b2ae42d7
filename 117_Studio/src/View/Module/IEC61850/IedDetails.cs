using System;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Iec61850Bridge.Interface;

namespace Studio.View.Module.IEC61850
{
    /// <summary>
    /// Shows the details of one IED of an SCL file (name, type, manufacturer, configuration version,
    /// model numbers and state), read only.
    /// </summary>
    public class IedDetails : Form
    {
        private ListView mDetailsListView;
        private Button mCloseButton;

        public IedDetails(ISclIed ied)
        {
            InitializeComponent();
            this.Text = ied.Name;
            AddDetail("Name", ied.Name);
            AddDetail("Type", ied.Type);
            AddDetail("Manufacturer", ied.Manufacturer);
            AddDetail("ConfigVersion", ied.ConfigVersion);
            AddDetail("IEDModel", ied.ModelNumber);
            AddDetail("DeviceType", ied.DeviceType);
            AddDetail("DeviceModelNumber", ied.DeviceModelNumber);
            AddDetail("SupportedModelNumbers", string.Join(", ", ied.SupportedModelNumbers));
            AddDetail("InvalidModelNumbers", string.Join(", ", ied.InvalidModelNumbers));
            AddDetail("State", ied.State.ToString());
        }

        private void AddDetail(string key, string value)
        {
            mDetailsListView.Items.Add(new ListViewItem(new[] { LanguageResources.GetString(key), value ?? string.Empty }));
        }

        private void InitializeComponent()
        {
            this.mDetailsListView = new ListView();
            this.mCloseButton = new Button();
            this.SuspendLayout();
            // 
            // mDetailsListView
            // 
            this.mDetailsListView.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.mDetailsListView.Columns.Add(LanguageResources.GetString("Property"), 160);
            this.mDetailsListView.Columns.Add(LanguageResources.GetString("Value"), 260);
            this.mDetailsListView.FullRowSelect = true;
            this.mDetailsListView.HeaderStyle = ColumnHeaderStyle.Nonclickable;
            this.mDetailsListView.Location = new System.Drawing.Point(12, 12);
            this.mDetailsListView.Name = "mDetailsListView";
            this.mDetailsListView.Size = new System.Drawing.Size(440, 250);
            this.mDetailsListView.View = System.Windows.Forms.View.Details;
            // 
            // mCloseButton
            // 
            this.mCloseButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.mCloseButton.DialogResult = DialogResult.Cancel;
            this.mCloseButton.Location = new System.Drawing.Point(377, 272);
            this.mCloseButton.Name = "mCloseButton";
            this.mCloseButton.Size = new System.Drawing.Size(75, 23);
            this.mCloseButton.Text = LanguageResources.GetString("Close");
            // 
            // IedDetails
            // 
            this.AcceptButton = this.mCloseButton;
            this.CancelButton = this.mCloseButton;
            this.ClientSize = new System.Drawing.Size(464, 307);
            this.Controls.Add(this.mDetailsListView);
            this.Controls.Add(this.mCloseButton);
            this.MinimizeBox = false;
            this.MaximizeBox = false;
            this.Name = "IedDetails";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.ResumeLayout(false);
        }
    }
}
