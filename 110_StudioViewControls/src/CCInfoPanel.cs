/*
 * A self-hiding notification strip that paints text over a rounded gradient shape, yellow with an
 * orange border for information and red for errors. ShowPanel stores the text and error flag,
 * repaints, shows the panel and arms the timer. timer_Tick or a click hides it again. ShowPanelInf
 * passes a negative interval, so the panel stays until it is clicked or hidden from code.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using Studio.View.Library;

namespace Studio.View.Controls
{
	public partial class CCInfoPanel : UserControl
	{
		private static int DEFAULT_INTERVAL = 5000;
		private Font boldFont = new Font("Tahoma", 8.0f, FontStyle.Bold);
		private bool mError = false;

		/// <summary>
		/// Constructor
		/// </summary>
		public CCInfoPanel()
		{
			InitializeComponent();
		}

		private void CCInfoPanel_Click(object sender, EventArgs e)
		{
			Hide();
		}

		private void labelInfo_Click(object sender, EventArgs e)
		{
			Hide();
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			Cursor.Current = Cursors.Hand;
		}

		private void labelInfo_MouseMove(object sender, MouseEventArgs e)
		{
			Cursor.Current = Cursors.Hand;
		}

		public void ShowPanel(string text, bool error)
		{
			ShowPanel(text, error, 5000);
		}

		public void ShowPanelInf(string text, bool error)
		{
			ShowPanel(text, error, -1);
		}

		/// <summary>
		/// Shows the panel
		/// </summary>
		/// <param name="text"></param>
		/// <param name="error">indicates if the panel will show information or
		/// error</param>
		public void ShowPanel(string text, bool error, int interval)
		{
			Text = text;
			BackColor = Color.Transparent;
			mError = error;
			Invalidate();
			Show();
			// Intervals at or below DEFAULT_INTERVAL are raised to it: 2000 becomes 5000, while
			// 8000 stays 8000.
			if (interval > DEFAULT_INTERVAL)
				timer.Interval = interval;
			else
				timer.Interval = DEFAULT_INTERVAL;

			// Stopping first makes a repeated call restart the countdown; a negative interval
			// leaves the timer stopped.
			timer.Stop();
			if (interval >= 0)
				timer.Start();
		}

		private void timer_Tick(object sender, EventArgs e)
		{
			timer.Stop();
			Hide();
		}

		/// <summary>
		/// Overridden. Draws and rounded Rectangle
		/// </summary>
		/// <param name="e"></param>
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			// The shape is inset inside the client area: a (0,0,394,32) client becomes
			// (1,1,394,32) and then (3,3,390,28) after Inflate, so the outline stays inside the
			// control.
			Rectangle rect = ClientRectangle;
			rect.X += 1;
			rect.Y += 1;
			rect.Inflate(-2, -2);
			LinearGradientBrush bckgr = new LinearGradientBrush(ClientRectangle, Color.WhiteSmoke, mError ? Color.Red : Color.Yellow, LinearGradientMode.Vertical);
			using (GraphicsPath path = GraphicsTools.CreateRoundRectangle(rect, 3))
			{
				e.Graphics.FillPath(bckgr, path);
				e.Graphics.DrawPath(mError ? Pens.Red : Pens.Orange, path);
			}
			bckgr.Dispose();
			// The text starts 5 pixels right of the shape's left edge and is vertically centred in
			// it.
			rect.X += 5;
			TextRenderer.DrawText(e.Graphics, Text, boldFont, rect, Color.Black,
				 TextFormatFlags.VerticalCenter | TextFormatFlags.NoPrefix);
		}

		/// <summary>
		/// hides the control ensuring thread safeness
		/// </summary>
		public void HideThreadSafe()
		{
			// Calls from another thread are marshalled onto the control's UI thread with Invoke,
			// which re-enters this method there.
			if (InvokeRequired)
			{
				Invoke(new MethodInvoker(HideThreadSafe));
				return;
			}
			Hide();
		}
	}
}
