/*
 * Holds the data for BackgroundOperation's MessageChanged event: the text, a dialog icon and two
 * flags. Every constructor ends in the one that takes a message and an icon.
 */
using Melrovex.Common;
using System.Windows.Forms;

namespace Studio.Data.Facade
{
    public class BackgroundMessageEventArgs : EventArgs<string>
    {
        private MessageBoxIcon mIcon;
        private bool mIsStatusMessage;
        private bool mReferDetails;

        public MessageBoxIcon Icon
        {
            get { return mIcon; }
        }

        public bool IsStatusMessage
        {
            get { return mIsStatusMessage; }
        }

        public bool ReferDetails
        {
            get { return mReferDetails; }
        }

        /// <summary>
        /// Values left unset default to the Information icon, with both flags false.
        /// </summary>
        public BackgroundMessageEventArgs(string message)
            : this(message, MessageBoxIcon.Information)
        {
        }

        public BackgroundMessageEventArgs(string message, bool isStatusMessage)
            : this(message, MessageBoxIcon.Information)
        {
            mIsStatusMessage = isStatusMessage;
        }

        public BackgroundMessageEventArgs(string message, MessageBoxIcon icon)
            : base (message)
        {
            mIcon = icon;
        }

        /// <summary>
        /// At completion the operation passes true for both flags when its status is
        /// SuccessWithWarning or Error, and only the status flag otherwise.
        /// </summary>
        public BackgroundMessageEventArgs(string message, bool isStatusMessage, bool referDetails)
            : this(message, MessageBoxIcon.Information)
        {
            mIsStatusMessage = isStatusMessage;
            mReferDetails = referDetails;
        }
    }
}
