using System;
using System.Windows.Forms;

namespace Studio.View.Controls
{
    /// <summary>
    /// An information text followed by a link; a click on the link raises LinkClicked.
    /// </summary>
    public class UCInformationControl : UserControl
    {
        private readonly LinkLabel mLabel = new LinkLabel();
        private string mInfoText = string.Empty;
        private string mInfoLink = string.Empty;

        public event EventHandler LinkClicked;

        public UCInformationControl()
        {
            mLabel.Dock = DockStyle.Fill;
            mLabel.Padding = new Padding(4);
            mLabel.LinkClicked += (sender, e) =>
            {
                if (LinkClicked != null)
                    LinkClicked(this, EventArgs.Empty);
            };
            Controls.Add(mLabel);
        }

        public string InfoText
        {
            get { return mInfoText; }
            set
            {
                mInfoText = value ?? string.Empty;
                UpdateLabel();
            }
        }

        public string InfoLink
        {
            get { return mInfoLink; }
            set
            {
                mInfoLink = value ?? string.Empty;
                UpdateLabel();
            }
        }

        private void UpdateLabel()
        {
            string separator = mInfoText.Length > 0 && mInfoLink.Length > 0 ? " " : string.Empty;
            mLabel.Text = mInfoText + separator + mInfoLink;
            mLabel.LinkArea = new LinkArea(mInfoText.Length + separator.Length, mInfoLink.Length);
        }
    }
}
