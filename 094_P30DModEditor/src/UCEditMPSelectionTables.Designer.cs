namespace P30DModEditor
{
    partial class UCEditMPSelectionTables
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UCEditMPSelectionTables));
            this.lblEdtVal_ActiveValue = new System.Windows.Forms.Label();
            this.tbEdtVal_ActiveValueRef = new System.Windows.Forms.TextBox();
            this.dataGridView1 = new System.Windows.Forms.DataGridView();
            this.RowImage = new System.Windows.Forms.DataGridViewImageColumn();
            this.ReferenceLanguage = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.RegionalLanguage = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.TableIndex = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.btnNewDefault = new System.Windows.Forms.Button();
            this.tbEdtVal_ActiveValueReg = new System.Windows.Forms.TextBox();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).BeginInit();
            this.SuspendLayout();
            // 
            // lblEdtVal_ActiveValue
            // 
            resources.ApplyResources(this.lblEdtVal_ActiveValue, "lblEdtVal_ActiveValue");
            this.lblEdtVal_ActiveValue.Name = "lblEdtVal_ActiveValue";
            // 
            // tbEdtVal_ActiveValueRef
            // 
            resources.ApplyResources(this.tbEdtVal_ActiveValueRef, "tbEdtVal_ActiveValueRef");
            this.tbEdtVal_ActiveValueRef.Name = "tbEdtVal_ActiveValueRef";
            this.tbEdtVal_ActiveValueRef.ReadOnly = true;
            this.tbEdtVal_ActiveValueRef.TextChanged += new System.EventHandler(this.tbEdtVal_ActiveValueRef_TextChanged);
            // 
            // dataGridView1
            // 
            this.dataGridView1.AllowUserToAddRows = false;
            this.dataGridView1.AllowUserToDeleteRows = false;
            this.dataGridView1.AllowUserToResizeRows = false;
            resources.ApplyResources(this.dataGridView1, "dataGridView1");
            this.dataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dataGridView1.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells;
            this.dataGridView1.BackgroundColor = System.Drawing.Color.AliceBlue;
            this.dataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView1.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.RowImage,
            this.ReferenceLanguage,
            this.RegionalLanguage,
            this.TableIndex});
            this.dataGridView1.MultiSelect = false;
            this.dataGridView1.Name = "dataGridView1";
            this.dataGridView1.RowHeadersVisible = false;
            this.dataGridView1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders;
            this.dataGridView1.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dataGridView1_CellValidating);
            this.dataGridView1.RowValidating += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dataGridView1_RowValidating);
            this.dataGridView1.Scroll += new System.Windows.Forms.ScrollEventHandler(this.dataGridView1_Scroll);
            this.dataGridView1.DoubleClick += new System.EventHandler(this.dataGridView1_DoubleClick);
            this.dataGridView1.KeyDown += new System.Windows.Forms.KeyEventHandler(this.dataGridView1_KeyDown);
            // 
            // RowImage
            // 
            this.RowImage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            resources.ApplyResources(this.RowImage, "RowImage");
            this.RowImage.Name = "RowImage";
            this.RowImage.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.RowImage.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // ReferenceLanguage
            // 
            this.ReferenceLanguage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            resources.ApplyResources(this.ReferenceLanguage, "ReferenceLanguage");
            this.ReferenceLanguage.MaxInputLength = 20;
            this.ReferenceLanguage.Name = "ReferenceLanguage";
            this.ReferenceLanguage.ReadOnly = true;
            // 
            // RegionalLanguage
            // 
            this.RegionalLanguage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            resources.ApplyResources(this.RegionalLanguage, "RegionalLanguage");
            this.RegionalLanguage.MaxInputLength = 20;
            this.RegionalLanguage.Name = "RegionalLanguage";
            // 
            // TableIndex
            // 
            this.TableIndex.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells;
            resources.ApplyResources(this.TableIndex, "TableIndex");
            this.TableIndex.Name = "TableIndex";
            this.TableIndex.ReadOnly = true;
            // 
            // btnNewDefault
            // 
            resources.ApplyResources(this.btnNewDefault, "btnNewDefault");
            this.btnNewDefault.Name = "btnNewDefault";
            this.btnNewDefault.UseVisualStyleBackColor = true;
            this.btnNewDefault.Click += new System.EventHandler(this.btnNewDefault_Click);
            // 
            // tbEdtVal_ActiveValueReg
            // 
            resources.ApplyResources(this.tbEdtVal_ActiveValueReg, "tbEdtVal_ActiveValueReg");
            this.tbEdtVal_ActiveValueReg.Name = "tbEdtVal_ActiveValueReg";
            this.tbEdtVal_ActiveValueReg.ReadOnly = true;
            // 
            // UCEditMPSelectionTables
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tbEdtVal_ActiveValueReg);
            this.Controls.Add(this.btnNewDefault);
            this.Controls.Add(this.dataGridView1);
            this.Controls.Add(this.lblEdtVal_ActiveValue);
            this.Controls.Add(this.tbEdtVal_ActiveValueRef);
            this.MinimumSize = new System.Drawing.Size(450, 0);
            this.Name = "UCEditMPSelectionTables";
            this.Load += new System.EventHandler(this.UCEditMPSelectionTables_Load);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label lblEdtVal_ActiveValue;
        private System.Windows.Forms.TextBox tbEdtVal_ActiveValueRef;
        private System.Windows.Forms.DataGridView dataGridView1;
        private System.Windows.Forms.Button btnNewDefault;
        private System.Windows.Forms.TextBox tbEdtVal_ActiveValueReg;
        private System.Windows.Forms.DataGridViewImageColumn RowImage;
        private System.Windows.Forms.DataGridViewTextBoxColumn ReferenceLanguage;
        private System.Windows.Forms.DataGridViewTextBoxColumn RegionalLanguage;
        private System.Windows.Forms.DataGridViewTextBoxColumn TableIndex;
    }
}
