using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Panel.Explorer
{
    /// <summary>
    /// What the explorer shows while the data facade is not initialized yet: a "loading" text
    /// over a running progress bar.
    /// </summary>
    public class ExplorerProgressPanel : UserControl
    {
        private readonly Label mLabel;
        private readonly ProgressBar mProgressBar;

        public ExplorerProgressPanel()
        {
            mProgressBar = new ProgressBar();
            mProgressBar.Name = "mProgressBar";
            mProgressBar.Dock = DockStyle.Top;
            mProgressBar.Style = ProgressBarStyle.Marquee;

            mLabel = new Label();
            mLabel.Name = "mLabel";
            mLabel.Dock = DockStyle.Top;
            mLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            mLabel.Text = LanguageResources.GetString("LoadingPleaseWait");

            Controls.Add(mProgressBar);
            Controls.Add(mLabel);
        }
    }
}
