namespace FPN_Editor.Controls
{
    partial class Popup_ExtRef_Qual : System.Windows.Forms.UserControl
    {
        
        //UserControl overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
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
        
        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;
        
        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.chkInaccurate = new System.Windows.Forms.CheckBox();
            this.chkInconsistent = new System.Windows.Forms.CheckBox();
            this.chkOldData = new System.Windows.Forms.CheckBox();
            this.chkFailure = new System.Windows.Forms.CheckBox();
            this.chkOscillatory = new System.Windows.Forms.CheckBox();
            this.chkBadRef = new System.Windows.Forms.CheckBox();
            this.chkOutOfRange = new System.Windows.Forms.CheckBox();
            this.chkOverflow = new System.Windows.Forms.CheckBox();
            this.AcceptButton = new System.Windows.Forms.Button();
            this.Label1 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            //chkInaccurate
            this.chkInaccurate.AutoSize = true;
            this.chkInaccurate.BackColor = System.Drawing.Color.Transparent;
            this.chkInaccurate.Location = new System.Drawing.Point(231, 115);
            this.chkInaccurate.Name = "chkInaccurate";
            this.chkInaccurate.Size = new System.Drawing.Size(77, 17);
            this.chkInaccurate.TabIndex = 27;
            this.chkInaccurate.Text = "Inaccurate";
            this.chkInaccurate.UseVisualStyleBackColor = false;
            //chkInconsistent
            this.chkInconsistent.AutoSize = true;
            this.chkInconsistent.BackColor = System.Drawing.Color.Transparent;
            this.chkInconsistent.Location = new System.Drawing.Point(231, 92);
            this.chkInconsistent.Name = "chkInconsistent";
            this.chkInconsistent.Size = new System.Drawing.Size(83, 17);
            this.chkInconsistent.TabIndex = 26;
            this.chkInconsistent.Text = "Inconsistent";
            this.chkInconsistent.UseVisualStyleBackColor = false;
            //chkOldData
            this.chkOldData.AutoSize = true;
            this.chkOldData.BackColor = System.Drawing.Color.Transparent;
            this.chkOldData.Location = new System.Drawing.Point(231, 69);
            this.chkOldData.Name = "chkOldData";
            this.chkOldData.Size = new System.Drawing.Size(68, 17);
            this.chkOldData.TabIndex = 25;
            this.chkOldData.Text = "Old Data";
            this.chkOldData.UseVisualStyleBackColor = false;
            //chkFailure
            this.chkFailure.AutoSize = true;
            this.chkFailure.BackColor = System.Drawing.Color.Transparent;
            this.chkFailure.Location = new System.Drawing.Point(231, 46);
            this.chkFailure.Name = "chkFailure";
            this.chkFailure.Size = new System.Drawing.Size(57, 17);
            this.chkFailure.TabIndex = 24;
            this.chkFailure.Text = "Failure";
            this.chkFailure.UseVisualStyleBackColor = false;
            //chkOscillatory
            this.chkOscillatory.AutoSize = true;
            this.chkOscillatory.BackColor = System.Drawing.Color.Transparent;
            this.chkOscillatory.Location = new System.Drawing.Point(75, 115);
            this.chkOscillatory.Name = "chkOscillatory";
            this.chkOscillatory.Size = new System.Drawing.Size(74, 17);
            this.chkOscillatory.TabIndex = 23;
            this.chkOscillatory.Text = "Oscillatory";
            this.chkOscillatory.UseVisualStyleBackColor = false;
            //chkBadRef
            this.chkBadRef.AutoSize = true;
            this.chkBadRef.BackColor = System.Drawing.Color.Transparent;
            this.chkBadRef.Location = new System.Drawing.Point(75, 92);
            this.chkBadRef.Name = "chkBadRef";
            this.chkBadRef.Size = new System.Drawing.Size(98, 17);
            this.chkBadRef.TabIndex = 22;
            this.chkBadRef.Text = "Bad Reference";
            this.chkBadRef.UseVisualStyleBackColor = false;
            //chkOutOfRange
            this.chkOutOfRange.AutoSize = true;
            this.chkOutOfRange.BackColor = System.Drawing.Color.Transparent;
            this.chkOutOfRange.Location = new System.Drawing.Point(75, 69);
            this.chkOutOfRange.Name = "chkOutOfRange";
            this.chkOutOfRange.Size = new System.Drawing.Size(90, 17);
            this.chkOutOfRange.TabIndex = 21;
            this.chkOutOfRange.Text = "Out of Range";
            this.chkOutOfRange.UseVisualStyleBackColor = false;
            //chkOverflow
            this.chkOverflow.AutoSize = true;
            this.chkOverflow.BackColor = System.Drawing.Color.Transparent;
            this.chkOverflow.Location = new System.Drawing.Point(75, 46);
            this.chkOverflow.Name = "chkOverflow";
            this.chkOverflow.Size = new System.Drawing.Size(68, 17);
            this.chkOverflow.TabIndex = 20;
            this.chkOverflow.Text = "Overflow";
            this.chkOverflow.UseVisualStyleBackColor = false;
            //AcceptButton
            this.AcceptButton.AutoSize = true;
            this.AcceptButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.AcceptButton.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ButtonShadow;
            this.AcceptButton.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.ButtonHighlight;
            this.AcceptButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.AcceptButton.Location = new System.Drawing.Point(301, 146);
            this.AcceptButton.Name = "AcceptButton";
            this.AcceptButton.Size = new System.Drawing.Size(56, 25);
            this.AcceptButton.TabIndex = 19;
            this.AcceptButton.Text = "Accept";
            this.AcceptButton.UseVisualStyleBackColor = true;
            this.AcceptButton.Click += new System.EventHandler(AcceptButton_Click);
            //Label1
            this.Label1.AutoSize = true;
            this.Label1.BackColor = System.Drawing.Color.Transparent;
            this.Label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            this.Label1.Location = new System.Drawing.Point(18, 18);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(185, 15);
            this.Label1.TabIndex = 18;
            this.Label1.Text = "Specify Quality Detail mask:";
            //Popup_ExtRef_Qual
            this.AutoScaleDimensions = new System.Drawing.SizeF(6.0F, 13.0F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.Controls.Add(this.chkInaccurate);
            this.Controls.Add(this.chkInconsistent);
            this.Controls.Add(this.chkOldData);
            this.Controls.Add(this.chkFailure);
            this.Controls.Add(this.chkOscillatory);
            this.Controls.Add(this.chkBadRef);
            this.Controls.Add(this.chkOutOfRange);
            this.Controls.Add(this.chkOverflow);
            this.Controls.Add(this.AcceptButton);
            this.Controls.Add(this.Label1);
            this.Name = "Popup_ExtRef_Qual";
            this.Size = new System.Drawing.Size(370, 186);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        public System.Windows.Forms.CheckBox chkInaccurate;
        public System.Windows.Forms.CheckBox chkInconsistent;
        public System.Windows.Forms.CheckBox chkOldData;
        public System.Windows.Forms.CheckBox chkFailure;
        public System.Windows.Forms.CheckBox chkOscillatory;
        public System.Windows.Forms.CheckBox chkBadRef;
        public System.Windows.Forms.CheckBox chkOutOfRange;
        public System.Windows.Forms.CheckBox chkOverflow;
        internal System.Windows.Forms.Button AcceptButton;
        internal System.Windows.Forms.Label Label1;
    }
}
