using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Infrastructure;

namespace Studio.View.Panel.Explorer
{
    /// <summary>
    /// What the explorer shows while no system is open: links to create a new system or to open
    /// one (the commands of the explorer's default context menu).
    /// </summary>
    public class ExplorerStartPanel : UserControl
    {
        private readonly LinkLabel mNewSystemLink;
        private readonly LinkLabel mOpenSystemLink;

        public ExplorerStartPanel()
        {
            FlowLayoutPanel layout = new FlowLayoutPanel();
            layout.Dock = DockStyle.Fill;
            layout.FlowDirection = FlowDirection.TopDown;
            layout.Padding = new Padding(10);

            mNewSystemLink = new LinkLabel();
            mNewSystemLink.Name = "mNewSystemLink";
            mNewSystemLink.AutoSize = true;
            mNewSystemLink.Image = Properties.Resources.NewFolderHS;
            mNewSystemLink.ImageAlign = ContentAlignment.MiddleLeft;
            mNewSystemLink.Padding = new Padding(20, 2, 0, 2);
            mNewSystemLink.LinkClicked += (sender, e) => CommandManager.GetCommand("NodeNewStorage").Execute();

            mOpenSystemLink = new LinkLabel();
            mOpenSystemLink.Name = "mOpenSystemLink";
            mOpenSystemLink.AutoSize = true;
            mOpenSystemLink.Image = Properties.Resources.MoveFolderHS;
            mOpenSystemLink.ImageAlign = ContentAlignment.MiddleLeft;
            mOpenSystemLink.Padding = new Padding(20, 2, 0, 2);
            mOpenSystemLink.LinkClicked += (sender, e) => CommandManager.GetCommand("NodeAttachStorage").Execute();

            layout.Controls.Add(mNewSystemLink);
            layout.Controls.Add(mOpenSystemLink);
            Controls.Add(layout);

            ChangeLanguage(LanguageResources.Manager);
        }

        public void ChangeLanguage(IResourceManager rm)
        {
            if (rm == null)
                return;
            mNewSystemLink.Text = rm.GetString("NewSystem");
            mOpenSystemLink.Text = rm.GetString("OpenSystem");
        }
    }
}
