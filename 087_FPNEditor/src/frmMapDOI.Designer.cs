using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace FPN_Editor
{
    public partial class frmMapDOI
    {
        private System.ComponentModel.IContainer components;
        private TableLayoutPanel TableLayoutPanel1;
        private DataGridView _MapDOIDataGridView;
        private FlowLayoutPanel FlowLayoutPanel1;
        private Button _btnCancel;
        private Button _btnOk;
        private DataGridViewTextBoxColumn Virtual_IEDCol;
        private DataGridViewComboBoxColumn Physc_IEDCol;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn1;

        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        private void InitializeComponent()
        {
            this.TableLayoutPanel1 = new TableLayoutPanel();
            this._MapDOIDataGridView = new DataGridView();
            this.Virtual_IEDCol = new DataGridViewTextBoxColumn();
            this.Physc_IEDCol = new DataGridViewComboBoxColumn();
            this.FlowLayoutPanel1 = new FlowLayoutPanel();
            this._btnCancel = new Button();
            this._btnOk = new Button();
            this.dataGridViewTextBoxColumn1 = new DataGridViewTextBoxColumn();
            this.TableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this._MapDOIDataGridView).BeginInit();
            this.FlowLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.TableLayoutPanel1.Controls.Add(this._MapDOIDataGridView, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.FlowLayoutPanel1, 1, 2);
            this.TableLayoutPanel1.Dock = DockStyle.Fill;
            this.TableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 3;
            this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 50F));
            this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 50F));
            this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 36F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(384, 262);
            this.TableLayoutPanel1.TabIndex = 0;
            // 
            // _MapDOIDataGridView
            // 
            this._MapDOIDataGridView.AllowUserToDeleteRows = false;
            this._MapDOIDataGridView.AllowUserToResizeColumns = false;
            this._MapDOIDataGridView.AllowUserToResizeRows = false;
            this._MapDOIDataGridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this._MapDOIDataGridView.Columns.AddRange(new DataGridViewColumn[] { this.Virtual_IEDCol, this.Physc_IEDCol });
            this.TableLayoutPanel1.SetColumnSpan(this._MapDOIDataGridView, 2);
            this._MapDOIDataGridView.Dock = DockStyle.Fill;
            this._MapDOIDataGridView.Location = new System.Drawing.Point(3, 3);
            this._MapDOIDataGridView.MultiSelect = false;
            this._MapDOIDataGridView.Name = "_MapDOIDataGridView";
            this.TableLayoutPanel1.SetRowSpan(this._MapDOIDataGridView, 2);
            this._MapDOIDataGridView.Size = new System.Drawing.Size(378, 220);
            this._MapDOIDataGridView.TabIndex = 0;
            this._MapDOIDataGridView.CellValueChanged += new DataGridViewCellEventHandler(this.MapDOIDataGridView_CellValueChanged);
            this._MapDOIDataGridView.DataError += new DataGridViewDataErrorEventHandler(this.MapDOIDataGridView_DataError);
            this._MapDOIDataGridView.EditingControlShowing += new DataGridViewEditingControlShowingEventHandler(this.MapDOIDataGridView_EditingControlShowing);
            // 
            // Virtual_IEDCol
            // 
            this.Virtual_IEDCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.Virtual_IEDCol.HeaderText = "Virtual IED";
            this.Virtual_IEDCol.Name = "Virtual_IEDCol";
            this.Virtual_IEDCol.ReadOnly = true;
            this.Virtual_IEDCol.SortMode = DataGridViewColumnSortMode.NotSortable;
            this.Virtual_IEDCol.ToolTipText = "Virtual IED";
            // 
            // Physc_IEDCol
            // 
            this.Physc_IEDCol.AutoComplete = false;
            this.Physc_IEDCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.Physc_IEDCol.FlatStyle = FlatStyle.Flat;
            this.Physc_IEDCol.HeaderText = "Physical IED";
            this.Physc_IEDCol.Name = "Physc_IEDCol";
            this.Physc_IEDCol.Resizable = DataGridViewTriState.True;
            this.Physc_IEDCol.ToolTipText = "Physical IED";
            // 
            // FlowLayoutPanel1
            // 
            this.FlowLayoutPanel1.Controls.Add(this._btnCancel);
            this.FlowLayoutPanel1.Controls.Add(this._btnOk);
            this.FlowLayoutPanel1.Dock = DockStyle.Fill;
            this.FlowLayoutPanel1.FlowDirection = FlowDirection.RightToLeft;
            this.FlowLayoutPanel1.Location = new System.Drawing.Point(195, 229);
            this.FlowLayoutPanel1.Name = "FlowLayoutPanel1";
            this.FlowLayoutPanel1.Size = new System.Drawing.Size(186, 30);
            this.FlowLayoutPanel1.TabIndex = 1;
            // 
            // _btnCancel
            // 
            this._btnCancel.DialogResult = DialogResult.Cancel;
            this._btnCancel.Location = new System.Drawing.Point(108, 3);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(75, 23);
            this._btnCancel.TabIndex = 0;
            this._btnCancel.Text = "Cancel";
            this._btnCancel.UseVisualStyleBackColor = true;
            this._btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // _btnOk
            // 
            this._btnOk.DialogResult = DialogResult.OK;
            this._btnOk.Location = new System.Drawing.Point(27, 3);
            this._btnOk.Name = "_btnOk";
            this._btnOk.Size = new System.Drawing.Size(75, 23);
            this._btnOk.TabIndex = 1;
            this._btnOk.Text = "OK";
            this._btnOk.UseVisualStyleBackColor = true;
            this._btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // dataGridViewTextBoxColumn1
            // 
            this.dataGridViewTextBoxColumn1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn1.HeaderText = "Virtual IED";
            this.dataGridViewTextBoxColumn1.Name = "dataGridViewTextBoxColumn1";
            this.dataGridViewTextBoxColumn1.ReadOnly = true;
            this.dataGridViewTextBoxColumn1.SortMode = DataGridViewColumnSortMode.NotSortable;
            this.dataGridViewTextBoxColumn1.ToolTipText = "Virtual IED";
            // 
            // frmMapDOI
            // 
            this.AcceptButton = this._btnOk;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.AutoSize = true;
            this.ClientSize = new System.Drawing.Size(384, 262);
            this.Controls.Add(this.TableLayoutPanel1);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(400, 300);
            this.Name = "frmMapDOI";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Map DOs";
            this.FormClosed += new FormClosedEventHandler(this.frmMapDOIdlg_FormClosed);
            this.TableLayoutPanel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)this._MapDOIDataGridView).EndInit();
            this.FlowLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        public DataGridView MapDOIDataGridView
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get
            {
                return _MapDOIDataGridView;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                if (_MapDOIDataGridView != null)
                {
                    _MapDOIDataGridView.CellValueChanged -= MapDOIDataGridView_CellValueChanged;
                    _MapDOIDataGridView.DataError -= MapDOIDataGridView_DataError;
                    _MapDOIDataGridView.EditingControlShowing -= MapDOIDataGridView_EditingControlShowing;
                }
                _MapDOIDataGridView = value;
                if (_MapDOIDataGridView != null)
                {
                    _MapDOIDataGridView.CellValueChanged += MapDOIDataGridView_CellValueChanged;
                    _MapDOIDataGridView.DataError += MapDOIDataGridView_DataError;
                    _MapDOIDataGridView.EditingControlShowing += MapDOIDataGridView_EditingControlShowing;
                }
            }
        }

        internal Button btnCancel
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get
            {
                return _btnCancel;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                if (_btnCancel != null)
                {
                    _btnCancel.Click -= btnCancel_Click;
                }
                _btnCancel = value;
                if (_btnCancel != null)
                {
                    _btnCancel.Click += btnCancel_Click;
                }
            }
        }

        internal Button btnOk
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get
            {
                return _btnOk;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                if (_btnOk != null)
                {
                    _btnOk.Click -= btnOk_Click;
                }
                _btnOk = value;
                if (_btnOk != null)
                {
                    _btnOk.Click += btnOk_Click;
                }
            }
        }
    }
}
