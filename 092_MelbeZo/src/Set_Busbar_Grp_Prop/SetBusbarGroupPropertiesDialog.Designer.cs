namespace Set_Busbar_Grp_Prop
{
    partial class SetBusbarGroupPropertiesDialog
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
            this.cboBbCT1 = new System.Windows.Forms.ComboBox();
            this.lblBbCT1 = new System.Windows.Forms.Label();
            this.grpLinkWithP746 = new System.Windows.Forms.GroupBox();
            this.cboBbCT2 = new System.Windows.Forms.ComboBox();
            this.lblBbCT2 = new System.Windows.Forms.Label();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnApply = new System.Windows.Forms.Button();
            this.lblBbGrpTypeValue = new System.Windows.Forms.Label();
            this.lblBbGrpType = new System.Windows.Forms.Label();
            this.grpLinkWithP746.SuspendLayout();
            this.SuspendLayout();
            // 
            // cboBbCT1
            // 
            this.cboBbCT1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboBbCT1.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cboBbCT1.FormattingEnabled = true;
            this.cboBbCT1.Location = new System.Drawing.Point(161, 39);
            this.cboBbCT1.Name = "cboBbCT1";
            this.cboBbCT1.Size = new System.Drawing.Size(77, 23);
            this.cboBbCT1.TabIndex = 3;
            // 
            // lblBbCT1
            // 
            this.lblBbCT1.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBbCT1.ForeColor = System.Drawing.Color.Black;
            this.lblBbCT1.Location = new System.Drawing.Point(17, 34);
            this.lblBbCT1.Name = "lblBbCT1";
            this.lblBbCT1.Size = new System.Drawing.Size(133, 31);
            this.lblBbCT1.TabIndex = 2;
            this.lblBbCT1.Text = "Busbar CT 1";
            this.lblBbCT1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // grpLinkWithP746
            // 
            this.grpLinkWithP746.Controls.Add(this.cboBbCT2);
            this.grpLinkWithP746.Controls.Add(this.lblBbCT2);
            this.grpLinkWithP746.Controls.Add(this.cboBbCT1);
            this.grpLinkWithP746.Controls.Add(this.lblBbCT1);
            this.grpLinkWithP746.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.grpLinkWithP746.ForeColor = System.Drawing.Color.Black;
            this.grpLinkWithP746.Location = new System.Drawing.Point(57, 67);
            this.grpLinkWithP746.Name = "grpLinkWithP746";
            this.grpLinkWithP746.Size = new System.Drawing.Size(268, 128);
            this.grpLinkWithP746.TabIndex = 18;
            this.grpLinkWithP746.TabStop = false;
            this.grpLinkWithP746.Text = "Associate with P746";
            // 
            // cboBbCT2
            // 
            this.cboBbCT2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboBbCT2.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cboBbCT2.FormattingEnabled = true;
            this.cboBbCT2.Location = new System.Drawing.Point(161, 79);
            this.cboBbCT2.Name = "cboBbCT2";
            this.cboBbCT2.Size = new System.Drawing.Size(77, 23);
            this.cboBbCT2.TabIndex = 5;
            // 
            // lblBbCT2
            // 
            this.lblBbCT2.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBbCT2.ForeColor = System.Drawing.Color.Black;
            this.lblBbCT2.Location = new System.Drawing.Point(20, 73);
            this.lblBbCT2.Name = "lblBbCT2";
            this.lblBbCT2.Size = new System.Drawing.Size(130, 32);
            this.lblBbCT2.TabIndex = 4;
            this.lblBbCT2.Text = "Busbar CT 2";
            this.lblBbCT2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // btnCancel
            // 
            this.btnCancel.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnCancel.ForeColor = System.Drawing.Color.Black;
            this.btnCancel.Location = new System.Drawing.Point(210, 220);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(121, 33);
            this.btnCancel.TabIndex = 17;
            this.btnCancel.Text = "&CANCEL";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnApply
            // 
            this.btnApply.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnApply.ForeColor = System.Drawing.Color.Black;
            this.btnApply.Location = new System.Drawing.Point(49, 220);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new System.Drawing.Size(121, 33);
            this.btnApply.TabIndex = 16;
            this.btnApply.Text = "&APPLY";
            this.btnApply.UseVisualStyleBackColor = true;
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            // 
            // lblBbGrpTypeValue
            // 
            this.lblBbGrpTypeValue.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBbGrpTypeValue.ForeColor = System.Drawing.Color.Black;
            this.lblBbGrpTypeValue.Location = new System.Drawing.Point(215, 13);
            this.lblBbGrpTypeValue.Name = "lblBbGrpTypeValue";
            this.lblBbGrpTypeValue.Size = new System.Drawing.Size(148, 39);
            this.lblBbGrpTypeValue.TabIndex = 15;
            this.lblBbGrpTypeValue.Text = "Busbar Group 4";
            this.lblBbGrpTypeValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblBbGrpType
            // 
            this.lblBbGrpType.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBbGrpType.ForeColor = System.Drawing.Color.Black;
            this.lblBbGrpType.Location = new System.Drawing.Point(28, 13);
            this.lblBbGrpType.Name = "lblBbGrpType";
            this.lblBbGrpType.Size = new System.Drawing.Size(181, 39);
            this.lblBbGrpType.TabIndex = 14;
            this.lblBbGrpType.Text = "Busbar Group Type:";
            this.lblBbGrpType.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // SetBusbarGroupPropertiesDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(238)))), ((int)(((byte)(238)))), ((int)(((byte)(238)))));
            this.ClientSize = new System.Drawing.Size(397, 276);
            this.Controls.Add(this.grpLinkWithP746);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnApply);
            this.Controls.Add(this.lblBbGrpTypeValue);
            this.Controls.Add(this.lblBbGrpType);
            this.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = global::MelbeZo.Properties.Resources.FennoZa_P746_Remote_HMI;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SetBbGrpProp";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Busbar Group Properties";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.SetBbGrpProp_FormClosed);
            this.grpLinkWithP746.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.ComboBox cboBbCT1;
        private System.Windows.Forms.Label lblBbCT1;
        private System.Windows.Forms.GroupBox grpLinkWithP746;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnApply;
        private System.Windows.Forms.Label lblBbGrpTypeValue;
        private System.Windows.Forms.Label lblBbGrpType;
        private System.Windows.Forms.ComboBox cboBbCT2;
        private System.Windows.Forms.Label lblBbCT2;
    }
}
