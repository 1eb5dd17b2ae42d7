namespace Syncfusion.Windows.Forms.Diagram.MelbeZo
{
    using System.ComponentModel;
    using System.Windows.Forms;

    partial class DesignForm
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ContextMenuStrip cxtEditScheme;
        private System.Windows.Forms.ToolStripMenuItem cxtItmEditText;
        private System.Windows.Forms.ToolStripMenuItem cxtItmCutSelection;
        private System.Windows.Forms.ToolStripMenuItem cxtItmCopySelection;
        private System.Windows.Forms.ToolStripMenuItem cxtItmPasteSelection;
        private System.Windows.Forms.ToolStripMenuItem cxtItmEditLabel;
        private System.Windows.Forms.ToolStripMenuItem cxtItmMoveBBLabelToRight;
        private System.Windows.Forms.ToolStripMenuItem cxtItmMoveBBLabelToLeft;
        private MyDesign.MyDesign Design;
        private Syncfusion.Windows.Forms.Diagram.Model designModel;
        private System.Windows.Forms.ToolStripMenuItem cxtItmEditProperties;
        private System.Windows.Forms.ToolStripMenuItem cxtItmEditLabels;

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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DesignForm));
            this.cxtEditScheme = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.cxtItmEditText = new System.Windows.Forms.ToolStripMenuItem();
            this.cxtItmEditProperties = new System.Windows.Forms.ToolStripMenuItem();
            this.cxtItmEditLabel = new System.Windows.Forms.ToolStripMenuItem();
            this.cxtItmEditLabels = new System.Windows.Forms.ToolStripMenuItem();
            this.cxtItmCutSelection = new System.Windows.Forms.ToolStripMenuItem();
            this.cxtItmCopySelection = new System.Windows.Forms.ToolStripMenuItem();
            this.cxtItmPasteSelection = new System.Windows.Forms.ToolStripMenuItem();
            this.cxtItmMoveBBLabelToRight = new System.Windows.Forms.ToolStripMenuItem();
            this.cxtItmMoveBBLabelToLeft = new System.Windows.Forms.ToolStripMenuItem();
            this.Design = new MyDesign.MyDesign();
            this.designModel = new Syncfusion.Windows.Forms.Diagram.Model(this.components);
            this.cxtEditScheme.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.Design)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.designModel)).BeginInit();
            this.SuspendLayout();
            // 
            // cxtEditScheme
            // 
            this.cxtEditScheme.Font = new System.Drawing.Font("Arial", 9.75F, ((System.Drawing.FontStyle)((System.Drawing.FontStyle.Regular | System.Drawing.FontStyle.Bold))), System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cxtEditScheme.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.cxtItmEditText,
            this.cxtItmEditProperties,
            this.cxtItmEditLabel,
            this.cxtItmEditLabels,
            this.cxtItmCutSelection,
            this.cxtItmCopySelection,
            this.cxtItmPasteSelection,
            this.cxtItmMoveBBLabelToRight,
            this.cxtItmMoveBBLabelToLeft});
            this.cxtEditScheme.Name = "cxtEditScheme";
            this.cxtEditScheme.Size = new System.Drawing.Size(256, 224);
            // 
            // cxtItmEditText
            // 
            this.cxtItmEditText.Image = ((System.Drawing.Image)(resources.GetObject("cxtItmEditText.Image")));
            this.cxtItmEditText.ImageTransparentColor = System.Drawing.Color.Transparent;
            this.cxtItmEditText.Name = "cxtItmEditText";
            this.cxtItmEditText.Size = new System.Drawing.Size(255, 22);
            this.cxtItmEditText.Text = "Edit Text";
            this.cxtItmEditText.Click += new System.EventHandler(this.cxtItmEditText_Click);
            // 
            // cxtItmEditProperties
            // 
            this.cxtItmEditProperties.Name = "cxtItmEditProperties";
            this.cxtItmEditProperties.Size = new System.Drawing.Size(255, 22);
            this.cxtItmEditProperties.Text = "Edit Properties";
            this.cxtItmEditProperties.Click += new System.EventHandler(this.cxtItmEditProperties_Click);
            // 
            // cxtItmEditLabel
            // 
            this.cxtItmEditLabel.Name = "cxtItmEditLabel";
            this.cxtItmEditLabel.Size = new System.Drawing.Size(255, 22);
            this.cxtItmEditLabel.Text = "Edit Label";
            this.cxtItmEditLabel.Click += new System.EventHandler(this.cxtItmEditLabel_Click);
            // 
            // cxtItmEditLabels
            // 
            this.cxtItmEditLabels.Name = "cxtItmEditLabels";
            this.cxtItmEditLabels.Size = new System.Drawing.Size(255, 22);
            this.cxtItmEditLabels.Text = "Edit Labels";
            this.cxtItmEditLabels.Click += new System.EventHandler(this.cxtItmEditLabels_Click);
            // 
            // cxtItmCutSelection
            // 
            this.cxtItmCutSelection.Image = ((System.Drawing.Image)(resources.GetObject("cxtItmCutSelection.Image")));
            this.cxtItmCutSelection.Name = "cxtItmCutSelection";
            this.cxtItmCutSelection.Size = new System.Drawing.Size(255, 22);
            this.cxtItmCutSelection.Text = "Cut Selection";
            this.cxtItmCutSelection.Click += new System.EventHandler(this.cxtItmCutSelection_Click);
            // 
            // cxtItmCopySelection
            // 
            this.cxtItmCopySelection.Image = ((System.Drawing.Image)(resources.GetObject("cxtItmCopySelection.Image")));
            this.cxtItmCopySelection.Name = "cxtItmCopySelection";
            this.cxtItmCopySelection.Size = new System.Drawing.Size(255, 22);
            this.cxtItmCopySelection.Text = "Copy Selection";
            this.cxtItmCopySelection.Click += new System.EventHandler(this.cxtItmCopySelection_Click);
            // 
            // cxtItmPasteSelection
            // 
            this.cxtItmPasteSelection.Image = ((System.Drawing.Image)(resources.GetObject("cxtItmPasteSelection.Image")));
            this.cxtItmPasteSelection.Name = "cxtItmPasteSelection";
            this.cxtItmPasteSelection.Size = new System.Drawing.Size(255, 22);
            this.cxtItmPasteSelection.Text = "Paste Selection";
            this.cxtItmPasteSelection.Click += new System.EventHandler(this.cxtItmPasteSelection_Click);
            // 
            // cxtItmMoveBBLabelToRight
            // 
            this.cxtItmMoveBBLabelToRight.Name = "cxtItmMoveBBLabelToRight";
            this.cxtItmMoveBBLabelToRight.Size = new System.Drawing.Size(255, 22);
            this.cxtItmMoveBBLabelToRight.Text = "Move Busbar Label To Right";
            this.cxtItmMoveBBLabelToRight.Click += new System.EventHandler(this.cxtItmMoveBBLabelToRight_Click);
            // 
            // cxtItmMoveBBLabelToLeft
            // 
            this.cxtItmMoveBBLabelToLeft.Name = "cxtItmMoveBBLabelToLeft";
            this.cxtItmMoveBBLabelToLeft.Size = new System.Drawing.Size(255, 22);
            this.cxtItmMoveBBLabelToLeft.Text = "Move Busbar Label To Left";
            this.cxtItmMoveBBLabelToLeft.Click += new System.EventHandler(this.cxtItmMoveBBLabelToLeft_Click);
            // 
            // Design
            // 
            this.Design.AllowDrop = true;
            this.Design.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(238)))), ((int)(((byte)(238)))), ((int)(((byte)(238)))));
            this.Design.Controller.PasteOffset = new System.Drawing.SizeF(10F, 10F);
            this.Design.Dock = System.Windows.Forms.DockStyle.Fill;
            this.Design.HScroll = true;
            this.Design.LayoutManager = null;
            this.Design.Location = new System.Drawing.Point(0, 0);
            this.Design.Model = this.designModel;
            this.Design.Name = "Design";
            this.Design.ScrollVirtualBounds = ((System.Drawing.RectangleF)(resources.GetObject("Design.ScrollVirtualBounds")));
            this.Design.ShowRulers = false;
            this.Design.Size = new System.Drawing.Size(792, 566);
            this.Design.SmartSizeBox = false;
            this.Design.TabIndex = 1;
            this.Design.View.Grid.HorizontalSpacing = 60F;
            this.Design.View.Grid.VerticalSpacing = 60F;
            this.Design.View.MouseTrackingEnabled = false;
            this.Design.View.ScrollVirtualBounds = ((System.Drawing.RectangleF)(resources.GetObject("Design.View.ScrollVirtualBounds")));
            this.Design.VScroll = true;
            this.Design.MouseDown += new System.Windows.Forms.MouseEventHandler(this.Design_MouseDown);
            this.Design.DragDrop += new System.Windows.Forms.DragEventHandler(this.Design_DragDrop);
            this.Design.KeyShiftRequired += new System.EventHandler<System.Windows.Forms.KeyEventArgs>(this.Design_KeyShiftRequired);
            this.Design.MouseUp += new System.Windows.Forms.MouseEventHandler(this.Design_MouseUp);
            this.Design.DragOver += new System.Windows.Forms.DragEventHandler(this.Design_DragOver);
            this.Design.MouseMove += new System.Windows.Forms.MouseEventHandler(this.Design_MouseMove);
            // 
            // designModel
            // 
            this.designModel.BackgroundStyle.Color = System.Drawing.Color.White;
            this.designModel.BackgroundStyle.PathBrushStyle = Syncfusion.Windows.Forms.Diagram.PathGradientBrushStyle.RectangleCenter;
            this.designModel.CanUngroup = false;
            this.designModel.DocumentScale = ((Syncfusion.Windows.Forms.Diagram.PageScale)(resources.GetObject("designModel.DocumentScale")));
            this.designModel.DocumentSize = ((Syncfusion.Windows.Forms.Diagram.PageSize)(resources.GetObject("designModel.DocumentSize")));
            this.designModel.LineStyle.DashPattern = null;
            this.designModel.LineStyle.LineColor = System.Drawing.Color.Black;
            this.designModel.LogicalSize = new System.Drawing.SizeF(827F, 1169F);
            this.designModel.OptimizeLineBridging = false;
            this.designModel.ShadowStyle.Color = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(105)))), ((int)(((byte)(105)))), ((int)(((byte)(105)))));
            this.designModel.ShadowStyle.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(105)))), ((int)(((byte)(105)))), ((int)(((byte)(105)))));
            // 
            // DesignForm
            // 
            this.AllowDrop = true;
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(238)))), ((int)(((byte)(238)))), ((int)(((byte)(238)))));
            this.ClientSize = new System.Drawing.Size(792, 566);
            this.Controls.Add(this.Design);
            this.Icon = global::MelbeZo.Properties.Resources.FennoZa_P746_Remote_HMI;
            this.Name = "DesignForm";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "New P746 Scheme";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.MouseUp += new System.Windows.Forms.MouseEventHandler(this.Design_MouseUp);
            this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.Design_MouseDown);
            this.cxtEditScheme.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.Design)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.designModel)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
