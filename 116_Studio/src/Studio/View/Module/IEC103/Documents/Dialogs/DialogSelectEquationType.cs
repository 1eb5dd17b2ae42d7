/*
 * Shows a dialog where the user picks one of three equation types with radio buttons, and exposes
 * the pick through EquationType. OnOk maps the checked button to the enum before the base close
 * runs, and OnCancel sets None.
 */
using Studio.View.Module.Document.Dialogs;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Studio.View.Module.IEC103.Documents.Dialogs
{
  public class DialogSelectEquationType : DialogBase
  {
    #region Properties.

    /// <summary>
    /// Read by callers after the dialog closes. It keeps its default value until OnOk or OnCancel
    /// assigns it.
    /// </summary>
    public PSLEquationType EquationType { get; private set; }

    #endregion

    #region Auto-generated code

    private IContainer components = null;
    private GroupBox groupBoxEquationType;
    private RadioButton logicRadioButton;
    private RadioButton mOutOfNRadioButton;
    private RadioButton oneOutOfNRadioButton;

    public DialogSelectEquationType()
    {
      InitializeComponent();
    }

    protected override void OnOk()
    {
      // The buttons share one group box, so only one is checked. "1 out of N" starts checked.
      if (oneOutOfNRadioButton.Checked)
      {
        EquationType = PSLEquationType.OneOutOfN;
      }
      else if (mOutOfNRadioButton.Checked)
      {
        EquationType = PSLEquationType.MOutOfN;
      }
      else if (logicRadioButton.Checked)
      {
        EquationType = PSLEquationType.Logic;
      }
      base.OnOk();
    }

    protected override void OnCancel()
    {
      // Lets callers tell a cancelled dialog apart from a chosen type.
      EquationType = PSLEquationType.None;
      base.OnCancel();
    }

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
      this.groupBoxEquationType = new System.Windows.Forms.GroupBox();
      this.oneOutOfNRadioButton = new System.Windows.Forms.RadioButton();
      this.mOutOfNRadioButton = new System.Windows.Forms.RadioButton();
      this.logicRadioButton = new System.Windows.Forms.RadioButton();
      this.mPanelMain.SuspendLayout();
      this.mPanelTop.SuspendLayout();
      this.groupBoxEquationType.SuspendLayout();
      this.SuspendLayout();
      // 
      // mPanelMain
      // 
      this.mPanelMain.Controls.Add(this.groupBoxEquationType);
      this.mPanelMain.Size = new System.Drawing.Size(435, 163);
      // 
      // mPanelTop
      // 
      this.mPanelTop.Size = new System.Drawing.Size(435, 50);
      // 
      // mLabelHint
      // 
      this.mLabelHint.Size = new System.Drawing.Size(398, 50);
      // 
      // groupBoxEquationType
      // 
      this.groupBoxEquationType.Controls.Add(this.logicRadioButton);
      this.groupBoxEquationType.Controls.Add(this.mOutOfNRadioButton);
      this.groupBoxEquationType.Controls.Add(this.oneOutOfNRadioButton);
      this.groupBoxEquationType.Location = new System.Drawing.Point(13, 17);
      this.groupBoxEquationType.Name = "groupBoxEquationType";
      this.groupBoxEquationType.Size = new System.Drawing.Size(410, 100);
      this.groupBoxEquationType.TabIndex = 0;
      this.groupBoxEquationType.TabStop = false;
      this.groupBoxEquationType.Text = "Equation Type";
      // 
      // oneOutOfNRadioButton
      // 
      this.oneOutOfNRadioButton.AutoSize = true;
      this.oneOutOfNRadioButton.Checked = true;
      this.oneOutOfNRadioButton.Location = new System.Drawing.Point(6, 37);
      this.oneOutOfNRadioButton.Name = "oneOutOfNRadioButton";
      this.oneOutOfNRadioButton.Size = new System.Drawing.Size(91, 21);
      this.oneOutOfNRadioButton.TabIndex = 0;
      this.oneOutOfNRadioButton.TabStop = true;
      this.oneOutOfNRadioButton.Text = "1 out of N";
      this.oneOutOfNRadioButton.UseVisualStyleBackColor = true;
      // 
      // mOutOfNRadioButton
      // 
      this.mOutOfNRadioButton.AutoSize = true;
      this.mOutOfNRadioButton.Location = new System.Drawing.Point(147, 37);
      this.mOutOfNRadioButton.Name = "mOutOfNRadioButton";
      this.mOutOfNRadioButton.Size = new System.Drawing.Size(93, 21);
      this.mOutOfNRadioButton.TabIndex = 1;
      this.mOutOfNRadioButton.Text = "M out of N";
      this.mOutOfNRadioButton.UseVisualStyleBackColor = true;
      // 
      // logicRadioButton
      // 
      this.logicRadioButton.AutoSize = true;
      this.logicRadioButton.Location = new System.Drawing.Point(288, 37);
      this.logicRadioButton.Name = "logicRadioButton";
      this.logicRadioButton.Size = new System.Drawing.Size(61, 21);
      this.logicRadioButton.TabIndex = 2;
      this.logicRadioButton.Text = "Logic";
      this.logicRadioButton.UseVisualStyleBackColor = true;
      // 
      // DialogSelectEquationType
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 17F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.ClientSize = new System.Drawing.Size(435, 243);
      this.Name = "DialogSelectEquationType";
      this.Text = "Select Equation Type";
      this.mPanelMain.ResumeLayout(false);
      this.mPanelTop.ResumeLayout(false);
      this.groupBoxEquationType.ResumeLayout(false);
      this.groupBoxEquationType.PerformLayout();
      this.ResumeLayout(false);

    }

    #endregion Auto-generated code.
  }
}
