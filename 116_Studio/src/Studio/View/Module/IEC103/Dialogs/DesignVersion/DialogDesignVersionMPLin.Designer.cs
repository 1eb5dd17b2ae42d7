namespace Studio.View.Module.IEC103.Dialogs.DesignVersion {
  partial class DialogDesignVersionMPLin {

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
      this.mTBMinimum = new System.Windows.Forms.TextBox();
      this.mLbMinimum = new System.Windows.Forms.Label();
      this.mLbMaximum = new System.Windows.Forms.Label();
      this.mLbIncrement = new System.Windows.Forms.Label();
      this.mLbNewValue = new System.Windows.Forms.Label();
      this.mTBMaximum = new System.Windows.Forms.TextBox();
      this.mTBIncrement = new System.Windows.Forms.TextBox();
      this.mUDNewValue = new System.Windows.Forms.NumericUpDown();
      this.mButtonOK = new System.Windows.Forms.Button();
      this.mButtonCancel = new System.Windows.Forms.Button();
      this.mCBBlocked = new System.Windows.Forms.CheckBox();
      this.mLbSettingDependent = new System.Windows.Forms.Label();
      this.mLbMasterTE = new System.Windows.Forms.Label();
      this.mLbUnit1 = new System.Windows.Forms.Label();
      this.mLbUnit2 = new System.Windows.Forms.Label();
      this.mLbUnit3 = new System.Windows.Forms.Label();
      this.mLbUnit4 = new System.Windows.Forms.Label();
      this.mLbUnit5 = new System.Windows.Forms.Label();
      ( (System.ComponentModel.ISupportInitialize)( this.mUDNewValue ) ).BeginInit();
      this.SuspendLayout();
      // 
      // mLbActiveValue
      // 
      this.mLbActiveValue.AutoSize = true;
      this.mLbActiveValue.Location = new System.Drawing.Point( 12, 15 );
      this.mLbActiveValue.Name = "mLbActiveValue";
      this.mLbActiveValue.Size = new System.Drawing.Size( 70, 13 );
      this.mLbActiveValue.TabIndex = 0;
      this.mLbActiveValue.Text = "Active Value:";
      // 
      // mTBActiveValue
      // 
      this.mTBActiveValue.Enabled = false;
      this.mTBActiveValue.Location = new System.Drawing.Point( 88, 12 );
      this.mTBActiveValue.Name = "mTBActiveValue";
      this.mTBActiveValue.Size = new System.Drawing.Size( 79, 21 );
      this.mTBActiveValue.TabIndex = 1;
      this.mTBActiveValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
      // 
      // mTBMinimum
      // 
      this.mTBMinimum.Enabled = false;
      this.mTBMinimum.Location = new System.Drawing.Point( 88, 38 );
      this.mTBMinimum.Name = "mTBMinimum";
      this.mTBMinimum.Size = new System.Drawing.Size( 79, 21 );
      this.mTBMinimum.TabIndex = 2;
      this.mTBMinimum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
      // 
      // mLbMinimum
      // 
      this.mLbMinimum.AutoSize = true;
      this.mLbMinimum.Location = new System.Drawing.Point( 12, 41 );
      this.mLbMinimum.Name = "mLbMinimum";
      this.mLbMinimum.Size = new System.Drawing.Size( 51, 13 );
      this.mLbMinimum.TabIndex = 3;
      this.mLbMinimum.Text = "Minimum:";
      // 
      // mLbMaximum
      // 
      this.mLbMaximum.AutoSize = true;
      this.mLbMaximum.Location = new System.Drawing.Point( 12, 67 );
      this.mLbMaximum.Name = "mLbMaximum";
      this.mLbMaximum.Size = new System.Drawing.Size( 55, 13 );
      this.mLbMaximum.TabIndex = 4;
      this.mLbMaximum.Text = "Maximum:";
      // 
      // mLbIncrement
      // 
      this.mLbIncrement.AutoSize = true;
      this.mLbIncrement.Location = new System.Drawing.Point( 12, 93 );
      this.mLbIncrement.Name = "mLbIncrement";
      this.mLbIncrement.Size = new System.Drawing.Size( 60, 13 );
      this.mLbIncrement.TabIndex = 5;
      this.mLbIncrement.Text = "Increment:";
      // 
      // mLbNewValue
      // 
      this.mLbNewValue.AutoSize = true;
      this.mLbNewValue.Location = new System.Drawing.Point( 12, 118 );
      this.mLbNewValue.Name = "mLbNewValue";
      this.mLbNewValue.Size = new System.Drawing.Size( 61, 13 );
      this.mLbNewValue.TabIndex = 6;
      this.mLbNewValue.Text = "New Value:";
      // 
      // mTBMaximum
      // 
      this.mTBMaximum.Enabled = false;
      this.mTBMaximum.Location = new System.Drawing.Point( 88, 64 );
      this.mTBMaximum.Name = "mTBMaximum";
      this.mTBMaximum.Size = new System.Drawing.Size( 79, 21 );
      this.mTBMaximum.TabIndex = 7;
      this.mTBMaximum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
      // 
      // mTBIncrement
      // 
      this.mTBIncrement.Enabled = false;
      this.mTBIncrement.Location = new System.Drawing.Point( 88, 90 );
      this.mTBIncrement.Name = "mTBIncrement";
      this.mTBIncrement.Size = new System.Drawing.Size( 79, 21 );
      this.mTBIncrement.TabIndex = 8;
      this.mTBIncrement.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
      // 
      // mUDNewValue
      // 
      this.mUDNewValue.Location = new System.Drawing.Point( 88, 116 );
      this.mUDNewValue.Name = "mUDNewValue";
      this.mUDNewValue.Size = new System.Drawing.Size( 79, 21 );
      this.mUDNewValue.TabIndex = 9;
      this.mUDNewValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
      // 
      // mButtonOK
      // 
      this.mButtonOK.Location = new System.Drawing.Point( 247, 12 );
      this.mButtonOK.Name = "mButtonOK";
      this.mButtonOK.Size = new System.Drawing.Size( 75, 23 );
      this.mButtonOK.TabIndex = 10;
      this.mButtonOK.Text = "OK";
      this.mButtonOK.UseVisualStyleBackColor = true;
      this.mButtonOK.Click += new System.EventHandler( this.OnOK );
      // 
      // mButtonCancel
      // 
      this.mButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.mButtonCancel.Location = new System.Drawing.Point( 247, 41 );
      this.mButtonCancel.Name = "mButtonCancel";
      this.mButtonCancel.Size = new System.Drawing.Size( 75, 23 );
      this.mButtonCancel.TabIndex = 11;
      this.mButtonCancel.Text = "Cancel";
      this.mButtonCancel.UseVisualStyleBackColor = true;
      this.mButtonCancel.Click += new System.EventHandler( this.OnCancel );
      // 
      // mCBBlocked
      // 
      this.mCBBlocked.AutoSize = true;
      this.mCBBlocked.Location = new System.Drawing.Point( 88, 142 );
      this.mCBBlocked.Name = "mCBBlocked";
      this.mCBBlocked.Size = new System.Drawing.Size( 62, 17 );
      this.mCBBlocked.TabIndex = 12;
      this.mCBBlocked.Text = "Blocked";
      this.mCBBlocked.UseVisualStyleBackColor = true;
      this.mCBBlocked.CheckedChanged += new System.EventHandler( this.mCBBlocked_CheckedChanged );
      // 
      // mLbSettingDependent
      // 
      this.mLbSettingDependent.AutoSize = true;
      this.mLbSettingDependent.Location = new System.Drawing.Point( 12, 175 );
      this.mLbSettingDependent.Name = "mLbSettingDependent";
      this.mLbSettingDependent.Size = new System.Drawing.Size( 98, 13 );
      this.mLbSettingDependent.TabIndex = 13;
      this.mLbSettingDependent.Text = "Setting-Dependent";
      // 
      // mLbMasterTE
      // 
      this.mLbMasterTE.AutoSize = true;
      this.mLbMasterTE.Location = new System.Drawing.Point( 12, 188 );
      this.mLbMasterTE.Name = "mLbMasterTE";
      this.mLbMasterTE.Size = new System.Drawing.Size( 34, 13 );
      this.mLbMasterTE.TabIndex = 14;
      this.mLbMasterTE.Text = "Static";
      // 
      // mLbUnit1
      // 
      this.mLbUnit1.AutoSize = true;
      this.mLbUnit1.Location = new System.Drawing.Point( 173, 15 );
      this.mLbUnit1.Name = "mLbUnit1";
      this.mLbUnit1.Size = new System.Drawing.Size( 34, 13 );
      this.mLbUnit1.TabIndex = 15;
      this.mLbUnit1.Text = "Static";
      // 
      // mLbUnit2
      // 
      this.mLbUnit2.AutoSize = true;
      this.mLbUnit2.Location = new System.Drawing.Point( 173, 41 );
      this.mLbUnit2.Name = "mLbUnit2";
      this.mLbUnit2.Size = new System.Drawing.Size( 34, 13 );
      this.mLbUnit2.TabIndex = 16;
      this.mLbUnit2.Text = "Static";
      // 
      // mLbUnit3
      // 
      this.mLbUnit3.AutoSize = true;
      this.mLbUnit3.Location = new System.Drawing.Point( 173, 67 );
      this.mLbUnit3.Name = "mLbUnit3";
      this.mLbUnit3.Size = new System.Drawing.Size( 34, 13 );
      this.mLbUnit3.TabIndex = 17;
      this.mLbUnit3.Text = "Static";
      // 
      // mLbUnit4
      // 
      this.mLbUnit4.AutoSize = true;
      this.mLbUnit4.Location = new System.Drawing.Point( 173, 93 );
      this.mLbUnit4.Name = "mLbUnit4";
      this.mLbUnit4.Size = new System.Drawing.Size( 34, 13 );
      this.mLbUnit4.TabIndex = 18;
      this.mLbUnit4.Text = "Static";
      // 
      // mLbUnit5
      // 
      this.mLbUnit5.AutoSize = true;
      this.mLbUnit5.Location = new System.Drawing.Point( 173, 118 );
      this.mLbUnit5.Name = "mLbUnit5";
      this.mLbUnit5.Size = new System.Drawing.Size( 34, 13 );
      this.mLbUnit5.TabIndex = 19;
      this.mLbUnit5.Text = "Static";
      // 
      // DialogDesignVersionMPLin
      // 
      this.AcceptButton = this.mButtonOK;
      this.AutoScaleDimensions = new System.Drawing.SizeF( 96F, 96F );
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
      this.CancelButton = this.mButtonCancel;
      this.ClientSize = new System.Drawing.Size( 334, 210 );
      this.Controls.Add( this.mLbUnit5 );
      this.Controls.Add( this.mLbUnit4 );
      this.Controls.Add( this.mLbUnit3 );
      this.Controls.Add( this.mLbUnit2 );
      this.Controls.Add( this.mLbUnit1 );
      this.Controls.Add( this.mLbMasterTE );
      this.Controls.Add( this.mLbSettingDependent );
      this.Controls.Add( this.mCBBlocked );
      this.Controls.Add( this.mButtonCancel );
      this.Controls.Add( this.mButtonOK );
      this.Controls.Add( this.mUDNewValue );
      this.Controls.Add( this.mTBIncrement );
      this.Controls.Add( this.mTBMaximum );
      this.Controls.Add( this.mLbNewValue );
      this.Controls.Add( this.mLbIncrement );
      this.Controls.Add( this.mLbMaximum );
      this.Controls.Add( this.mLbMinimum );
      this.Controls.Add( this.mTBMinimum );
      this.Controls.Add( this.mTBActiveValue );
      this.Controls.Add( this.mLbActiveValue );
      this.Font = new System.Drawing.Font( "Tahoma", 8.25F );
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "DialogDesignVersionMPLin";
      this.ShowIcon = false;
      this.ShowInTaskbar = false;
      this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
      this.Text = "DialogDesignVersionMPLin";
      this.Load += new System.EventHandler( this.OnLoad );
      ( (System.ComponentModel.ISupportInitialize)( this.mUDNewValue ) ).EndInit();
      this.ResumeLayout( false );
      this.PerformLayout();

    }

    private System.Windows.Forms.Label mLbActiveValue;
    private System.Windows.Forms.TextBox mTBActiveValue;
    private System.Windows.Forms.TextBox mTBMinimum;
    private System.Windows.Forms.Label mLbMinimum;
    private System.Windows.Forms.Label mLbMaximum;
    private System.Windows.Forms.Label mLbIncrement;
    private System.Windows.Forms.Label mLbNewValue;
    private System.Windows.Forms.TextBox mTBMaximum;
    private System.Windows.Forms.TextBox mTBIncrement;
    private System.Windows.Forms.NumericUpDown mUDNewValue;
    private System.Windows.Forms.Button mButtonOK;
    private System.Windows.Forms.Button mButtonCancel;
    private System.Windows.Forms.CheckBox mCBBlocked;
    private System.Windows.Forms.Label mLbSettingDependent;
    private System.Windows.Forms.Label mLbMasterTE;
    private System.Windows.Forms.Label mLbUnit1;
    private System.Windows.Forms.Label mLbUnit2;
    private System.Windows.Forms.Label mLbUnit3;
    private System.Windows.Forms.Label mLbUnit4;
    private System.Windows.Forms.Label mLbUnit5;
  }
}
