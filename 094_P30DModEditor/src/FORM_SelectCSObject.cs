/*
 * Defines the layout of a small fixed-size tool window with an explanatory label, a combo box for
 * choosing an object, and OK and Cancel buttons. StartPosition is Manual, so the window appears
 * wherever its Location is set before it is shown. The combo box keeps the default drop-down
 * style, so text can also be typed into it.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace P30DModEditor
{
    public class FORM_SelectCSObject : System.Windows.Forms.Form
    {
        #region MEMBER DEFS

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Filled and read outside this class.
        /// </summary>
        private ComboBox cbCSObjects;
        private Button bntCancel;
        private Button btnOK;

        private Label lblSelectCSObject;

        #endregion


        #region CONSTRUCTORS

        public FORM_SelectCSObject()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
        }

        #endregion


        #region Windows Form Designer generated code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }


        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.cbCSObjects = new System.Windows.Forms.ComboBox();
            this.bntCancel = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.lblSelectCSObject = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // cbCSObjects
            // 
            this.cbCSObjects.FormattingEnabled = true;
            this.cbCSObjects.Location = new System.Drawing.Point(15, 60);
            this.cbCSObjects.Name = "cbCSObjects";
            this.cbCSObjects.Size = new System.Drawing.Size(170, 21);
            this.cbCSObjects.TabIndex = 0;
            // 
            // bntCancel
            // 
            this.bntCancel.Location = new System.Drawing.Point(110, 101);
            this.bntCancel.Name = "bntCancel";
            this.bntCancel.Size = new System.Drawing.Size(75, 23);
            this.bntCancel.TabIndex = 13;
            this.bntCancel.Text = "Cancel";
            this.bntCancel.UseVisualStyleBackColor = true;
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(15, 101);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 14;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            // 
            // lblSelectCSObject
            // 
            this.lblSelectCSObject.Font = new System.Drawing.Font("Arial", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSelectCSObject.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblSelectCSObject.Location = new System.Drawing.Point(12, 9);
            this.lblSelectCSObject.Name = "lblSelectCSObject";
            this.lblSelectCSObject.Size = new System.Drawing.Size(207, 48);
            this.lblSelectCSObject.TabIndex = 16;
            this.lblSelectCSObject.Text = "Assign the selectes Cyber Security Object to item of the selected range.";
            // 
            // FORM_SelectCSObject
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(222, 151);
            this.Controls.Add(this.lblSelectCSObject);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.bntCancel);
            this.Controls.Add(this.cbCSObjects);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "FORM_SelectCSObject";
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Select Cyber Security Object";
            this.ResumeLayout(false);

        }
        #endregion
    }
}
