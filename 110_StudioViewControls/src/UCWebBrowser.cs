/*
 * Passes mouse-activation messages and left, right and middle button-down messages straight to the
 * default window procedure, bypassing WebBrowser's own handling of them; every other message takes
 * the normal path.
 */
using System.Windows.Forms;

namespace Studio.View.Controls
{
	public class UCWebBrowser : WebBrowser
	{
		private const int WM_MOUSEACTIVATE = 0x0021;
		private const int WM_LBUTTONDOWN = 0x0201;
		private const int WM_RBUTTONDOWN = 0x0204;
		private const int WM_MBUTTONDOWN = 0x0207;

		protected override void WndProc(ref Message m)
		{
			switch (m.Msg)
			{
				case WM_MOUSEACTIVATE:
				case WM_LBUTTONDOWN:
				case WM_RBUTTONDOWN:
				case WM_MBUTTONDOWN:
					DefWndProc(ref m);
					break;
				default:
					base.WndProc(ref m);
					break;
			}
		}
	}
}
