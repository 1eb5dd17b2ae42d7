using System;
using System.Collections.Generic;

namespace IEC61850_IED_Configurator
{
    public partial class frmQuickPick
    {
        
        // This form overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components is object)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        
        // Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;

        private System.Windows.Forms.Button _OK_Button;
        private System.Windows.Forms.Button _Cancel_Button;
        internal System.Windows.Forms.StatusStrip StatusStrip1;
        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel2;
        private System.Windows.Forms.TreeView _tvQuickPick;
        internal System.Windows.Forms.ImageList Images_tv;
        internal System.Windows.Forms.ToolStripStatusLabel StatusLabel;
        private System.Windows.Forms.RadioButton _radShowConnectedOnly;
        private System.Windows.Forms.RadioButton _radShowAll;
        internal System.Windows.Forms.HelpProvider MyHelpProvider;
        private System.Windows.Forms.RadioButton _radShowSubnet2;

        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(frmQuickPick));
            _OK_Button = new System.Windows.Forms.Button();
            _OK_Button.Click += new System.EventHandler(OK_Button_Click);
            _Cancel_Button = new System.Windows.Forms.Button();
            _Cancel_Button.Click += new System.EventHandler(Cancel_Button_Click);
            StatusStrip1 = new System.Windows.Forms.StatusStrip();
            StatusLabel = new System.Windows.Forms.ToolStripStatusLabel();
            TableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            _tvQuickPick = new System.Windows.Forms.TreeView();
            _tvQuickPick.NodeMouseClick += new System.Windows.Forms.TreeNodeMouseClickEventHandler(tvQuickPick_NodeMouseClick);
            Images_tv = new System.Windows.Forms.ImageList(components);
            _radShowConnectedOnly = new System.Windows.Forms.RadioButton();
            _radShowConnectedOnly.CheckedChanged += new System.EventHandler(Display_options_Changed);
            _radShowAll = new System.Windows.Forms.RadioButton();
            _radShowAll.CheckedChanged += new System.EventHandler(Display_options_Changed);
            MyHelpProvider = new System.Windows.Forms.HelpProvider();
            _radShowSubnet2 = new System.Windows.Forms.RadioButton();
            _radShowSubnet2.CheckedChanged += new System.EventHandler(Display_options_Changed);
            StatusStrip1.SuspendLayout();
            TableLayoutPanel2.SuspendLayout();
            SuspendLayout();
            // 
            // OK_Button
            // 
            _OK_Button.Dock = System.Windows.Forms.DockStyle.Fill;
            _OK_Button.Enabled = false;
            _OK_Button.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            _OK_Button.Location = new System.Drawing.Point(360, 421);
            _OK_Button.Name = "_OK_Button";
            _OK_Button.Size = new System.Drawing.Size(72, 22);
            _OK_Button.TabIndex = 0;
            _OK_Button.Text = "Select";
            // 
            // Cancel_Button
            // 
            _Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            _Cancel_Button.Dock = System.Windows.Forms.DockStyle.Fill;
            _Cancel_Button.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            _Cancel_Button.Location = new System.Drawing.Point(282, 421);
            _Cancel_Button.Name = "_Cancel_Button";
            _Cancel_Button.Size = new System.Drawing.Size(72, 22);
            _Cancel_Button.TabIndex = 1;
            _Cancel_Button.Text = "Cancel";
            // 
            // StatusStrip1
            // 
            StatusStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Visible;
            StatusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { StatusLabel });
            StatusStrip1.Location = new System.Drawing.Point(0, 446);
            StatusStrip1.Name = "StatusStrip1";
            StatusStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional;
            StatusStrip1.Size = new System.Drawing.Size(452, 22);
            StatusStrip1.TabIndex = 1;
            StatusStrip1.Text = "StatusStrip1";
            // 
            // StatusLabel
            // 
            StatusLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            StatusLabel.Name = "StatusLabel";
            StatusLabel.Size = new System.Drawing.Size(437, 17);
            StatusLabel.Spring = true;
            StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // TableLayoutPanel2
            // 
            TableLayoutPanel2.BackColor = System.Drawing.Color.Transparent;
            TableLayoutPanel2.ColumnCount = 5;
            TableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0f));
            TableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 63.15258f));
            TableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.42286f));
            TableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.42456f));
            TableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 16.0f));
            TableLayoutPanel2.Controls.Add(_tvQuickPick, 1, 4);
            TableLayoutPanel2.Controls.Add(_Cancel_Button, 2, 5);
            TableLayoutPanel2.Controls.Add(_OK_Button, 3, 5);
            TableLayoutPanel2.Controls.Add(_radShowAll, 1, 3);
            TableLayoutPanel2.Controls.Add(_radShowConnectedOnly, 1, 1);
            TableLayoutPanel2.Controls.Add(_radShowSubnet2, 1, 2);
            TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
            TableLayoutPanel2.Location = new System.Drawing.Point(0, 0);
            TableLayoutPanel2.Name = "TableLayoutPanel2";
            TableLayoutPanel2.RowCount = 6;
            TableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0f));
            TableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0f));
            TableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0f));
            TableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0f));
            TableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0f));
            TableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0f));
            TableLayoutPanel2.Size = new System.Drawing.Size(452, 446);
            TableLayoutPanel2.TabIndex = 2;
            // 
            // tvQuickPick
            // 
            TableLayoutPanel2.SetColumnSpan(_tvQuickPick, 3);
            _tvQuickPick.Dock = System.Windows.Forms.DockStyle.Fill;
            MyHelpProvider.SetHelpKeyword(_tvQuickPick, "goosequickpick.html#TREEVIEW");
            MyHelpProvider.SetHelpNavigator(_tvQuickPick, System.Windows.Forms.HelpNavigator.Topic);
            _tvQuickPick.HideSelection = false;
            _tvQuickPick.ImageIndex = 0;
            _tvQuickPick.ImageList = Images_tv;
            _tvQuickPick.ItemHeight = 16;
            _tvQuickPick.Location = new System.Drawing.Point(13, 87);
            _tvQuickPick.Name = "_tvQuickPick";
            _tvQuickPick.SelectedImageIndex = 0;
            MyHelpProvider.SetShowHelp(_tvQuickPick, true);
            _tvQuickPick.Size = new System.Drawing.Size(419, 328);
            _tvQuickPick.TabIndex = 1;
            // 
            // Images_tv
            // 
            // the list's pictures (plain, one for each key below)
            Images_tv.Images.AddRange(new System.Drawing.Image[] { new System.Drawing.Bitmap(16, 16), new System.Drawing.Bitmap(16, 16), new System.Drawing.Bitmap(16, 16), new System.Drawing.Bitmap(16, 16), new System.Drawing.Bitmap(16, 16) });
            Images_tv.TransparentColor = System.Drawing.Color.Transparent;
            Images_tv.Images.SetKeyName(0, IMAGE_KEY_SUBNET);
            Images_tv.Images.SetKeyName(1, IMAGE_KEY_IED);
            Images_tv.Images.SetKeyName(2, IMAGE_KEY_PUBLISHER);
            Images_tv.Images.SetKeyName(3, IMAGE_KEY_FCDA_UNSUPP);
            Images_tv.Images.SetKeyName(4, IMAGE_KEY_FCDA);
            // 
            // radShowConnectedOnly
            // 
            _radShowConnectedOnly.AutoSize = true;
            _radShowConnectedOnly.Checked = true;
            TableLayoutPanel2.SetColumnSpan(_radShowConnectedOnly, 3);
            MyHelpProvider.SetHelpKeyword(_radShowConnectedOnly, "goosequickpick.html#CONNECTED_ONLY");
            MyHelpProvider.SetHelpNavigator(_radShowConnectedOnly, System.Windows.Forms.HelpNavigator.Topic);
            _radShowConnectedOnly.Location = new System.Drawing.Point(13, 13);
            _radShowConnectedOnly.Name = "_radShowConnectedOnly";
            MyHelpProvider.SetShowHelp(_radShowConnectedOnly, true);
            _radShowConnectedOnly.Size = new System.Drawing.Size(311, 17);
            _radShowConnectedOnly.TabIndex = 3;
            _radShowConnectedOnly.Text = "Only show GOOSE Control Blocks connected to SubNet '%s'";
            _radShowConnectedOnly.UseVisualStyleBackColor = true;
            // 
            // radShowAll
            // 
            _radShowAll.AutoSize = true;
            TableLayoutPanel2.SetColumnSpan(_radShowAll, 3);
            MyHelpProvider.SetHelpKeyword(_radShowAll, "goosequickpick.html#SHOW_ALL");
            MyHelpProvider.SetHelpNavigator(_radShowAll, System.Windows.Forms.HelpNavigator.Topic);
            _radShowAll.Location = new System.Drawing.Point(13, 61);
            _radShowAll.Name = "_radShowAll";
            MyHelpProvider.SetShowHelp(_radShowAll, true);
            _radShowAll.Size = new System.Drawing.Size(339, 17);
            _radShowAll.TabIndex = 4;
            _radShowAll.Text = "Show all GOOSE Control Blocks (even those on different SubNets)";
            _radShowAll.UseVisualStyleBackColor = true;
            // 
            // radShowSubnet2
            // 
            _radShowSubnet2.AutoSize = true;
            TableLayoutPanel2.SetColumnSpan(_radShowSubnet2, 3);
            MyHelpProvider.SetHelpKeyword(_radShowSubnet2, "goosequickpick.html#CONNECTED_ONLY");
            MyHelpProvider.SetHelpNavigator(_radShowSubnet2, System.Windows.Forms.HelpNavigator.Topic);
            _radShowSubnet2.Location = new System.Drawing.Point(13, 37);
            _radShowSubnet2.Name = "_radShowSubnet2";
            MyHelpProvider.SetShowHelp(_radShowSubnet2, true);
            _radShowSubnet2.Size = new System.Drawing.Size(304, 17);
            _radShowSubnet2.TabIndex = 5;
            _radShowSubnet2.Text = "Only show GOOSE Control Blocks connected to SubNet '2'";
            _radShowSubnet2.UseVisualStyleBackColor = true;
            // 
            // frmQuickPick
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            ClientSize = new System.Drawing.Size(452, 468);
            Controls.Add(TableLayoutPanel2);
            Controls.Add(StatusStrip1);
            HelpButton = true;
            MyHelpProvider.SetHelpKeyword(this, "goosequickpick.html");
            MyHelpProvider.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
            MaximizeBox = false;
            MinimizeBox = false;
            MinimumSize = new System.Drawing.Size(328, 212);
            Name = "frmQuickPick";
            MyHelpProvider.SetShowHelp(this, true);
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = "frmQuickPick";
            StatusStrip1.ResumeLayout(false);
            StatusStrip1.PerformLayout();
            TableLayoutPanel2.ResumeLayout(false);
            TableLayoutPanel2.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }
        internal System.Windows.Forms.Button OK_Button
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            get
            {
                return _OK_Button;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if (_OK_Button != null)
                {
                    _OK_Button.Click -= OK_Button_Click;
                }

                _OK_Button = value;
                if (_OK_Button != null)
                {
                    _OK_Button.Click += OK_Button_Click;
                }
            }
        }

        internal System.Windows.Forms.Button Cancel_Button
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            get
            {
                return _Cancel_Button;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if (_Cancel_Button != null)
                {
                    _Cancel_Button.Click -= Cancel_Button_Click;
                }

                _Cancel_Button = value;
                if (_Cancel_Button != null)
                {
                    _Cancel_Button.Click += Cancel_Button_Click;
                }
            }
        }

        internal System.Windows.Forms.TreeView tvQuickPick
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            get
            {
                return _tvQuickPick;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if (_tvQuickPick != null)
                {
                    _tvQuickPick.NodeMouseClick -= tvQuickPick_NodeMouseClick;
                }

                _tvQuickPick = value;
                if (_tvQuickPick != null)
                {
                    _tvQuickPick.NodeMouseClick += tvQuickPick_NodeMouseClick;
                }
            }
        }

        internal System.Windows.Forms.RadioButton radShowConnectedOnly
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            get
            {
                return _radShowConnectedOnly;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if (_radShowConnectedOnly != null)
                {
                    _radShowConnectedOnly.CheckedChanged -= Display_options_Changed;
                }

                _radShowConnectedOnly = value;
                if (_radShowConnectedOnly != null)
                {
                    _radShowConnectedOnly.CheckedChanged += Display_options_Changed;
                }
            }
        }

        internal System.Windows.Forms.RadioButton radShowAll
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            get
            {
                return _radShowAll;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if (_radShowAll != null)
                {
                    _radShowAll.CheckedChanged -= Display_options_Changed;
                }

                _radShowAll = value;
                if (_radShowAll != null)
                {
                    _radShowAll.CheckedChanged += Display_options_Changed;
                }
            }
        }

        internal System.Windows.Forms.RadioButton radShowSubnet2
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            get
            {
                return _radShowSubnet2;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if (_radShowSubnet2 != null)
                {
                    _radShowSubnet2.CheckedChanged -= Display_options_Changed;
                }

                _radShowSubnet2 = value;
                if (_radShowSubnet2 != null)
                {
                    _radShowSubnet2.CheckedChanged += Display_options_Changed;
                }
            }
        }
    }
}
