using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Studio.View.Controls
{
	public partial class CCInfoPanel : UserControl
	{
		private IContainer components;
		private Timer timer;

		protected override void Dispose(Boolean disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}

			if (disposing && boldFont != null)
			{
				boldFont.Dispose();
				boldFont = null;
			}

			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			components = new Container();
			timer = new Timer(components);
			SuspendLayout();
			//
			// timer
			//
			timer.Interval = 5000;
			timer.Tick += timer_Tick;
			//
			// CCInfoPanel
			//
			AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
			AutoScaleMode = AutoScaleMode.Font;
			BackColor = System.Drawing.Color.Transparent;
			Name = "CCInfoPanel";
			Size = new System.Drawing.Size(394, 32);
			Click += CCInfoPanel_Click;
			ResumeLayout(false);
		}
	}
}
