using System;
using System.Windows.Forms;

namespace Studio.View.Controls
{
    /// <summary>
    /// A strip holding a progress bar and a cancel button; clicking the button raises Cancel.
    /// </summary>
    public class UCProgressWithCancel : ToolStrip
    {
        private readonly ToolStripProgressBar mProgressBar = new ToolStripProgressBar();
        private readonly ToolStripButton mCancelButton = new ToolStripButton();

        public event EventHandler Cancel;

        public UCProgressWithCancel()
        {
            mProgressBar.Name = "mProgressBar";
            mCancelButton.Name = "mCancelButton";
            mCancelButton.DisplayStyle = ToolStripItemDisplayStyle.Text;
            mCancelButton.Text = "X";
            mCancelButton.ToolTipText = Melrovex.Globalization.LanguageResources.GetString("Cancel");
            mCancelButton.Click += (sender, e) =>
            {
                EventHandler handler = Cancel;
                if (handler != null)
                    handler(this, EventArgs.Empty);
            };
            Items.Add(mProgressBar);
            Items.Add(mCancelButton);
        }

        public int Maximum
        {
            get { return mProgressBar.Maximum; }
            set { mProgressBar.Maximum = value; }
        }

        public int Value
        {
            get { return mProgressBar.Value; }
            set { mProgressBar.Value = value; }
        }

        public ProgressBarStyle Style
        {
            get { return mProgressBar.Style; }
            set { mProgressBar.Style = value; }
        }

        public void PerformStep()
        {
            mProgressBar.PerformStep();
        }
    }
}
