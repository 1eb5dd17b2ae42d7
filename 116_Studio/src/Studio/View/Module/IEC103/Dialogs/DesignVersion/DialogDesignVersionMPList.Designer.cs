namespace Studio.View.Module.IEC103.Dialogs.DesignVersion {
  partial class DialogDesignVersionMPList {

    private System.ComponentModel.IContainer components = null;

    protected override void Dispose( bool disposing ) {
      if( disposing && ( components != null ) ) {
        components.Dispose();
      }
      base.Dispose( disposing );
    }

    private void InitializeComponent() {
      this.mLbActiveValue = new System.Windows.Forms.Label();
      this.mTBActiveValue = new System.Windows.Forms.TextBox();
      this.mLbNewValue = new System.Windows.Forms.Label();
      this.mCBNewValue = new System.Windows.Forms.ComboBox();
      this.mButtonOK = new System.Windows.Forms.Button();
      this.mButtonCancel = new System.Windows.Forms.Button();
      this.SuspendLayout();
      // 
      // mLbActiveValue
      // 
      this.mLbActiveValue.AutoSize = true;
      this.mLbActiveValue.Location = new System.Drawing.Point( 12, 17 );
      this.mLbActiveValue.Name = "mLbActiveValue";
      this.mLbActiveValue.Size = new System.Drawing.Size( 70, 13 );
      this.mLbActiveValue.TabIndex = 0;
      this.mLbActiveValue.Text = "Active Value:";
      // 
      // mTBActiveValue
      // 
      this.mTBActiveValue.Enabled = false;
      this.mTBActiveValue.Location = new System.Drawing.Point( 15, 33 );
      this.mTBActiveValue.Name = "mTBActiveValue";
      this.mTBActiveValue.Size = new System.Drawing.Size( 208, 21 );
      this.mTBActiveValue.TabIndex = 1;
      // 
      // mLbNewValue
      // 
      this.mLbNewValue.AutoSize = true;
      this.mLbNewValue.Location = new System.Drawing.Point( 12, 59 );
      this.mLbNewValue.Name = "mLbNewValue";
      this.mLbNewValue.Size = new System.Drawing.Size( 61, 13 );
      this.mLbNewValue.TabIndex = 2;
      this.mLbNewValue.Text = "New Value:";
      // 
      // mCBNewValue
      // 
      this.mCBNewValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.mCBNewValue.FormattingEnabled = true;
      this.mCBNewValue.Location = new System.Drawing.Point( 15, 75 );
      this.mCBNewValue.Name = "mCBNewValue";
      this.mCBNewValue.Size = new System.Drawing.Size( 208, 21 );
      this.mCBNewValue.TabIndex = 3;
      // 
      // mButtonOK
      // 
      this.mButtonOK.Location = new System.Drawing.Point( 247, 12 );
      this.mButtonOK.Name = "mButtonOK";
      this.mButtonOK.Size = new System.Drawing.Size( 75, 23 );
      this.mButtonOK.TabIndex = 4;
      this.mButtonOK.Text = "OK";
      this.mButtonOK.UseVisualStyleBackColor = true;
      this.mButtonOK.Click += new System.EventHandler( this.OnOK );
      // 
      // mButtonCancel
      // 
      this.mButtonCancel.Location = new System.Drawing.Point( 247, 41 );
      this.mButtonCancel.Name = "mButtonCancel";
      this.mButtonCancel.Size = new System.Drawing.Size( 75, 23 );
      this.mButtonCancel.TabIndex = 5;
      this.mButtonCancel.Text = "Cancel";
      this.mButtonCancel.UseVisualStyleBackColor = true;
      this.mButtonCancel.Click += new System.EventHandler( this.OnCancel );
      // 
      // DialogDesignVersionMPList
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF( 96F, 96F );
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
      this.BackColor = System.Drawing.SystemColors.Control;
      this.ClientSize = new System.Drawing.Size( 334, 118 );
      this.Controls.Add( this.mButtonCancel );
      this.Controls.Add( this.mButtonOK );
      this.Controls.Add( this.mCBNewValue );
      this.Controls.Add( this.mLbNewValue );
      this.Controls.Add( this.mTBActiveValue );
      this.Controls.Add( this.mLbActiveValue );
      this.Font = new System.Drawing.Font( "Tahoma", 8.25F );
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "DialogDesignVersionMPList";
      this.ShowIcon = false;
      this.ShowInTaskbar = false;
      this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
      this.Text = "DialogDesignVersionMPList";
      this.Load += new System.EventHandler( this.OnLoad );
      this.ResumeLayout( false );
      this.PerformLayout();

    }

    private System.Windows.Forms.Label mLbActiveValue;
    private System.Windows.Forms.TextBox mTBActiveValue;
    private System.Windows.Forms.Label mLbNewValue;
    private System.Windows.Forms.ComboBox mCBNewValue;
    private System.Windows.Forms.Button mButtonOK;
    private System.Windows.Forms.Button mButtonCancel;
  }
}
