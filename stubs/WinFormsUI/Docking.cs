// Stand-in for the DockPanel Suite docking library in its old namespace WinFormsUI.Docking (the served
// DockPanelSuite 3.x renames it and shows nothing without a theme it does not ship). A DockPanel hosts each
// DockContent as a child window filling the panel; the last one shown is in front.
using System;
using System.Windows.Forms;

namespace WinFormsUI.Docking
{
    [Flags]
    public enum DockAreas { Float = 1, DockLeft = 2, DockRight = 4, DockTop = 8, DockBottom = 16, Document = 32 }

    public enum DockState { Unknown, Float, DockTopAutoHide, DockLeftAutoHide, DockBottomAutoHide, DockRightAutoHide, Document, DockTop, DockLeft, DockBottom, DockRight, Hidden }

    public enum DocumentStyle { DockingMdi, DockingWindow, DockingSdi, SystemMdi }

    public class DockPanel : Panel
    {
        public DockContent ActiveAutoHideContent { get; set; }
        public double DockLeftPortion { get; set; }
        public DocumentStyle DocumentStyle { get; set; }
    }

    public class DockPane
    {
        private readonly DockContent mContent;
        internal DockPane(DockContent content) { mContent = content; }
        public bool AutoScroll
        {
            get { return mContent.AutoScroll; }
            set { mContent.AutoScroll = value; }
        }
    }

    public class DockContent : Form
    {
        public DockContent()
        {
            DockAreas = DockAreas.Document;
            ShowHint = DockState.Document;
        }

        public DockPanel DockPanel { get; private set; }
        public DockPane Pane { get; private set; }
        public string TabText { get; set; }
        public bool CloseButton { get; set; }
        public DockAreas DockAreas { get; set; }
        public DockState ShowHint { get; set; }

        public void Show(DockPanel dockPanel)
        {
            if (DockPanel != dockPanel)
            {
                DockPanel = dockPanel;
                Pane = new DockPane(this);
                TopLevel = false;
                FormBorderStyle = FormBorderStyle.None;
                Dock = DockStyle.Fill;
                dockPanel.Controls.Add(this);
            }
            Show();
            BringToFront();
        }
    }
}
