namespace P30DModEditor
{
    partial class UCEditMPAnalogValue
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UCEditMPAnalogValue));
            this.tbEdtVal_ActiveValue = new System.Windows.Forms.TextBox();
            this.lblEdtVal_ActiveValue = new System.Windows.Forms.Label();
            this.lblEdtVal_Minimum = new System.Windows.Forms.Label();
            this.tbEdtVal_Minimum = new System.Windows.Forms.TextBox();
            this.tbEdtVal_Increment = new System.Windows.Forms.TextBox();
            this.lblEdtVal_Increment = new System.Windows.Forms.Label();
            this.tbEdtVal_Maximum = new System.Windows.Forms.TextBox();
            this.lblEdtVal_Maximum = new System.Windows.Forms.Label();
            this.tbEdtVal_Unit1 = new System.Windows.Forms.TextBox();
            this.tbEdtVal_Unit2 = new System.Windows.Forms.TextBox();
            this.tbEdtVal_Unit3 = new System.Windows.Forms.TextBox();
            this.tbEdtVal_Unit4 = new System.Windows.Forms.TextBox();
            this.lblEdtVal_NewValue = new System.Windows.Forms.Label();
            this.numEdtVal_NewValue = new System.Windows.Forms.NumericUpDown();
            this.tbEdtVal_Unit5 = new System.Windows.Forms.TextBox();
            this.btnEdtVal_NewDefault = new System.Windows.Forms.Button();
            this.cbBlocked = new System.Windows.Forms.CheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.numEdtVal_NewValue)).BeginInit();
            this.SuspendLayout();
            // 
            // tbEdtVal_ActiveValue
            // 
            resources.ApplyResources(this.tbEdtVal_ActiveValue, "tbEdtVal_ActiveValue");
            this.tbEdtVal_ActiveValue.Name = "tbEdtVal_ActiveValue";
            this.tbEdtVal_ActiveValue.ReadOnly = true;
            this.tbEdtVal_ActiveValue.TextChanged += new System.EventHandler(this.tbEdtVal_ActiveValue_TextChanged);
            // 
            // lblEdtVal_ActiveValue
            // 
            resources.ApplyResources(this.lblEdtVal_ActiveValue, "lblEdtVal_ActiveValue");
            this.lblEdtVal_ActiveValue.Name = "lblEdtVal_ActiveValue";
            // 
            // lblEdtVal_Minimum
            // 
            resources.ApplyResources(this.lblEdtVal_Minimum, "lblEdtVal_Minimum");
            this.lblEdtVal_Minimum.Name = "lblEdtVal_Minimum";
            // 
            // tbEdtVal_Minimum
            // 
            resources.ApplyResources(this.tbEdtVal_Minimum, "tbEdtVal_Minimum");
            this.tbEdtVal_Minimum.Name = "tbEdtVal_Minimum";
            this.tbEdtVal_Minimum.ReadOnly = true;
            // 
            // tbEdtVal_Increment
            // 
            resources.ApplyResources(this.tbEdtVal_Increment, "tbEdtVal_Increment");
            this.tbEdtVal_Increment.Name = "tbEdtVal_Increment";
            this.tbEdtVal_Increment.ReadOnly = true;
            // 
            // lblEdtVal_Increment
            // 
            resources.ApplyResources(this.lblEdtVal_Increment, "lblEdtVal_Increment");
            this.lblEdtVal_Increment.Name = "lblEdtVal_Increment";
            // 
            // tbEdtVal_Maximum
            // 
            resources.ApplyResources(this.tbEdtVal_Maximum, "tbEdtVal_Maximum");
            this.tbEdtVal_Maximum.Name = "tbEdtVal_Maximum";
            this.tbEdtVal_Maximum.ReadOnly = true;
            // 
            // lblEdtVal_Maximum
            // 
            resources.ApplyResources(this.lblEdtVal_Maximum, "lblEdtVal_Maximum");
            this.lblEdtVal_Maximum.Name = "lblEdtVal_Maximum";
            // 
            // tbEdtVal_Unit1
            // 
            this.tbEdtVal_Unit1.BorderStyle = System.Windows.Forms.BorderStyle.None;
            resources.ApplyResources(this.tbEdtVal_Unit1, "tbEdtVal_Unit1");
            this.tbEdtVal_Unit1.Name = "tbEdtVal_Unit1";
            this.tbEdtVal_Unit1.ReadOnly = true;
            // 
            // tbEdtVal_Unit2
            // 
            this.tbEdtVal_Unit2.BorderStyle = System.Windows.Forms.BorderStyle.None;
            resources.ApplyResources(this.tbEdtVal_Unit2, "tbEdtVal_Unit2");
            this.tbEdtVal_Unit2.Name = "tbEdtVal_Unit2";
            this.tbEdtVal_Unit2.ReadOnly = true;
            // 
            // tbEdtVal_Unit3
            // 
            this.tbEdtVal_Unit3.BorderStyle = System.Windows.Forms.BorderStyle.None;
            resources.ApplyResources(this.tbEdtVal_Unit3, "tbEdtVal_Unit3");
            this.tbEdtVal_Unit3.Name = "tbEdtVal_Unit3";
            this.tbEdtVal_Unit3.ReadOnly = true;
            // 
            // tbEdtVal_Unit4
            // 
            this.tbEdtVal_Unit4.BorderStyle = System.Windows.Forms.BorderStyle.None;
            resources.ApplyResources(this.tbEdtVal_Unit4, "tbEdtVal_Unit4");
            this.tbEdtVal_Unit4.Name = "tbEdtVal_Unit4";
            this.tbEdtVal_Unit4.ReadOnly = true;
            // 
            // lblEdtVal_NewValue
            // 
            resources.ApplyResources(this.lblEdtVal_NewValue, "lblEdtVal_NewValue");
            this.lblEdtVal_NewValue.Name = "lblEdtVal_NewValue";
            // 
            // numEdtVal_NewValue
            // 
            resources.ApplyResources(this.numEdtVal_NewValue, "numEdtVal_NewValue");
            this.numEdtVal_NewValue.Name = "numEdtVal_NewValue";
            // 
            // tbEdtVal_Unit5
            // 
            this.tbEdtVal_Unit5.BorderStyle = System.Windows.Forms.BorderStyle.None;
            resources.ApplyResources(this.tbEdtVal_Unit5, "tbEdtVal_Unit5");
            this.tbEdtVal_Unit5.Name = "tbEdtVal_Unit5";
            this.tbEdtVal_Unit5.ReadOnly = true;
            // 
            // btnEdtVal_NewDefault
            // 
            resources.ApplyResources(this.btnEdtVal_NewDefault, "btnEdtVal_NewDefault");
            this.btnEdtVal_NewDefault.Name = "btnEdtVal_NewDefault";
            this.btnEdtVal_NewDefault.UseVisualStyleBackColor = true;
            this.btnEdtVal_NewDefault.Click += new System.EventHandler(this.btnEdtVal_NewDefault_Click);
            // 
            // cbBlocked
            // 
            resources.ApplyResources(this.cbBlocked, "cbBlocked");
            this.cbBlocked.Name = "cbBlocked";
            this.cbBlocked.UseVisualStyleBackColor = true;
            this.cbBlocked.CheckStateChanged += new System.EventHandler(this.cbBlocked_CheckStateChanged);
            // 
            // UCEditMPAnalogValue
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.cbBlocked);
            this.Controls.Add(this.btnEdtVal_NewDefault);
            this.Controls.Add(this.tbEdtVal_Unit5);
            this.Controls.Add(this.numEdtVal_NewValue);
            this.Controls.Add(this.lblEdtVal_NewValue);
            this.Controls.Add(this.tbEdtVal_Unit4);
            this.Controls.Add(this.tbEdtVal_Unit3);
            this.Controls.Add(this.tbEdtVal_Unit2);
            this.Controls.Add(this.tbEdtVal_Unit1);
            this.Controls.Add(this.tbEdtVal_Maximum);
            this.Controls.Add(this.lblEdtVal_Maximum);
            this.Controls.Add(this.tbEdtVal_Increment);
            this.Controls.Add(this.lblEdtVal_Increment);
            this.Controls.Add(this.tbEdtVal_Minimum);
            this.Controls.Add(this.lblEdtVal_Minimum);
            this.Controls.Add(this.lblEdtVal_ActiveValue);
            this.Controls.Add(this.tbEdtVal_ActiveValue);
            this.Name = "UCEditMPAnalogValue";
            this.Load += new System.EventHandler(this.UCEditMPAnalogValue_Load);
            ((System.ComponentModel.ISupportInitialize)(this.numEdtVal_NewValue)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.TextBox tbEdtVal_ActiveValue;
        private System.Windows.Forms.Label lblEdtVal_ActiveValue;
        private System.Windows.Forms.Label lblEdtVal_Minimum;
        private System.Windows.Forms.TextBox tbEdtVal_Minimum;
        private System.Windows.Forms.TextBox tbEdtVal_Increment;
        private System.Windows.Forms.Label lblEdtVal_Increment;
        private System.Windows.Forms.TextBox tbEdtVal_Maximum;
        private System.Windows.Forms.Label lblEdtVal_Maximum;
        private System.Windows.Forms.TextBox tbEdtVal_Unit1;
        private System.Windows.Forms.TextBox tbEdtVal_Unit2;
        private System.Windows.Forms.TextBox tbEdtVal_Unit3;
        private System.Windows.Forms.TextBox tbEdtVal_Unit4;
        private System.Windows.Forms.Label lblEdtVal_NewValue;
        private System.Windows.Forms.NumericUpDown numEdtVal_NewValue;
        private System.Windows.Forms.TextBox tbEdtVal_Unit5;
        private System.Windows.Forms.Button btnEdtVal_NewDefault;
        private System.Windows.Forms.CheckBox cbBlocked;
    }
}
