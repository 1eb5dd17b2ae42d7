/*
 * Describes the main window as an interface, so other code can drive docking, menus, layout,
 * window geometry and cross-thread calls without holding the concrete form. Extending IWin32Window
 * lets an implementation be passed wherever Windows Forms expects an owner window.
 */
using Studio.View.Library;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Studio.Forms.Main
{
    public interface IMainFormView : IView, IWin32Window
    {
        Boolean LockInterface { get; set; }

        WinFormsUI.Docking.DockPanel DockingPanel { get; }

        MenuStrip MenuStrip { get; }

        TableLayoutPanel LayoutPanel { get; }

        /// <summary>
        /// As with Control.InvokeRequired, check this before using these members from a non-UI
        /// thread, and route such calls through Invoke.
        /// </summary>
        bool InvokeRequired { get; }

        object Invoke(Delegate method, params object[] args);

        nint GetHandle();

        void Close();

        Boolean Visible { get; set; }

        bool Disposing { get; }

        bool IsDisposed { get; }

        FormWindowState WindowState { get; set; }

        Size Size { get; set; }

        Size ClientSize { get; set; }

        Point Location { get; set; }

        Point DesktopLocation { get; set; }

        Rectangle RestoreBounds { get; }

        Form[] MdiChildren { get; }

        FormBorderStyle FormBorderStyle { get; set; }

        Rectangle Bounds { get; set; }

        Boolean TopMost { get; set; }

        void SuspendLayout();

        void ResumeLayout(bool p);

        void BringToFront();

        string Text { get; set; }
    }
}
