namespace P30DModEditor
{
    partial class UCEditMPItem
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UCEditMPItem));
            this.lblRefDescrpt = new System.Windows.Forms.Label();
            this.tbRefDescrpt = new System.Windows.Forms.TextBox();
            this.lblUsrDefDescrpt = new System.Windows.Forms.Label();
            this.tbUsrDefDescrpt = new System.Windows.Forms.TextBox();
            this.lblMPAddress = new System.Windows.Forms.Label();
            this.tbMPAddress = new System.Windows.Forms.TextBox();
            this.cbWriteProtected = new System.Windows.Forms.CheckBox();
            this.cbInvisible = new System.Windows.Forms.CheckBox();
            this.tbInfoFlag = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // lblRefDescrpt
            // 
            resources.ApplyResources(this.lblRefDescrpt, "lblRefDescrpt");
            this.lblRefDescrpt.Name = "lblRefDescrpt";
            // 
            // tbRefDescrpt
            // 
            resources.ApplyResources(this.tbRefDescrpt, "tbRefDescrpt");
            this.tbRefDescrpt.Name = "tbRefDescrpt";
            this.tbRefDescrpt.ReadOnly = true;
            // 
            // lblUsrDefDescrpt
            // 
            resources.ApplyResources(this.lblUsrDefDescrpt, "lblUsrDefDescrpt");
            this.lblUsrDefDescrpt.Name = "lblUsrDefDescrpt";
            // 
            // tbUsrDefDescrpt
            // 
            resources.ApplyResources(this.tbUsrDefDescrpt, "tbUsrDefDescrpt");
            this.tbUsrDefDescrpt.Name = "tbUsrDefDescrpt";
            this.tbUsrDefDescrpt.TextChanged += new System.EventHandler(this.tbUsrDefDescrpt_TextChanged);
            // 
            // lblMPAddress
            // 
            resources.ApplyResources(this.lblMPAddress, "lblMPAddress");
            this.lblMPAddress.Name = "lblMPAddress";
            // 
            // tbMPAddress
            // 
            resources.ApplyResources(this.tbMPAddress, "tbMPAddress");
            this.tbMPAddress.Name = "tbMPAddress";
            this.tbMPAddress.ReadOnly = true;
            // 
            // cbWriteProtected
            // 
            resources.ApplyResources(this.cbWriteProtected, "cbWriteProtected");
            this.cbWriteProtected.Name = "cbWriteProtected";
            this.cbWriteProtected.UseVisualStyleBackColor = true;
            this.cbWriteProtected.CheckStateChanged += new System.EventHandler(this.cbWriteProtected_CheckStateChanged);
            // 
            // cbInvisible
            // 
            this.cbInvisible.BackColor = System.Drawing.SystemColors.Control;
            resources.ApplyResources(this.cbInvisible, "cbInvisible");
            this.cbInvisible.Name = "cbInvisible";
            this.cbInvisible.UseVisualStyleBackColor = false;
            this.cbInvisible.CheckStateChanged += new System.EventHandler(this.cbInvisible_CheckStateChanged);
            // 
            // tbInfoFlag
            // 
            this.tbInfoFlag.BackColor = System.Drawing.SystemColors.Control;
            this.tbInfoFlag.BorderStyle = System.Windows.Forms.BorderStyle.None;
            resources.ApplyResources(this.tbInfoFlag, "tbInfoFlag");
            this.tbInfoFlag.MaximumSize = new System.Drawing.Size(250, 20);
            this.tbInfoFlag.Name = "tbInfoFlag";
            // 
            // UCEditMPItem
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.Controls.Add(this.tbInfoFlag);
            this.Controls.Add(this.cbInvisible);
            this.Controls.Add(this.cbWriteProtected);
            this.Controls.Add(this.tbMPAddress);
            this.Controls.Add(this.lblMPAddress);
            this.Controls.Add(this.tbUsrDefDescrpt);
            this.Controls.Add(this.lblUsrDefDescrpt);
            this.Controls.Add(this.tbRefDescrpt);
            this.Controls.Add(this.lblRefDescrpt);
            this.Name = "UCEditMPItem";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblRefDescrpt;
        private System.Windows.Forms.TextBox tbRefDescrpt;
        private System.Windows.Forms.Label lblUsrDefDescrpt;
        private System.Windows.Forms.TextBox tbUsrDefDescrpt;
        private System.Windows.Forms.Label lblMPAddress;
        private System.Windows.Forms.TextBox tbMPAddress;
        private System.Windows.Forms.CheckBox cbWriteProtected;
        private System.Windows.Forms.CheckBox cbInvisible;
        private System.Windows.Forms.TextBox tbInfoFlag;
    }
}
