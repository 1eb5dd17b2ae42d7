using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.Document.Dialogs
{
    /// <summary>
    /// Edits an IPv4 address setting. With a base address and a mask the new address must lie in
    /// the base address's subnet, and it must differ from the addresses of the other groups.
    /// </summary>
    public class DialogIpAddress : DialogBase
    {
        private readonly TextBox mTextBox = new TextBox();
        private readonly string mBaseAddress;
        private readonly string mMask;
        private readonly Dictionary<string, string> mOtherAddresses;
        private readonly string mGroupName;

        public DialogIpAddress(string header, string currentValue)
            : this(header, currentValue, null, null, null, null)
        {
        }

        public DialogIpAddress(string header, string currentValue, string baseAddress, string mask, Dictionary<string, string> otherAddresses, string groupName)
        {
            Text = header;
            mBaseAddress = baseAddress;
            mMask = mask;
            mOtherAddresses = otherAddresses;
            mGroupName = groupName;
            mTextBox.Text = currentValue;
            AddRows(null, new Label { AutoSize = true, Text = string.Format("{0}: {1}", LanguageResources.GetString("CurrentValue"), currentValue) },
                LanguageResources.GetString("NewValue"), mTextBox);
        }

        public string NewValue
        {
            get { return mTextBox.Text.Trim(); }
        }

        public bool Verify(string value, ref string errorText)
        {
            byte[] address;
            if (!TryParse(value, out address))
            {
                errorText = string.Format(LanguageResources.CultureInformation, "{0}: {1}", LanguageResources.GetString("InvalidIPAddress"), value);
                return false;
            }

            byte[] baseAddress, mask;
            if (TryParse(mBaseAddress, out baseAddress) && TryParse(mMask, out mask))
            {
                for (int i = 0; i < 4; i++)
                {
                    if ((address[i] & mask[i]) != (baseAddress[i] & mask[i]))
                    {
                        errorText = string.Format(LanguageResources.CultureInformation, "{0}: {1}/{2}", LanguageResources.GetString("TheAddressIsNotInTheSubnet"), mBaseAddress, mMask);
                        return false;
                    }
                }
            }

            if (mOtherAddresses != null)
            {
                foreach (KeyValuePair<string, string> other in mOtherAddresses)
                {
                    if (other.Key != mGroupName && other.Value != null && other.Value.Trim() == value.Trim())
                    {
                        errorText = string.Format(LanguageResources.CultureInformation, "{0}: {1}", LanguageResources.GetString("TheAddressIsAlreadyUsedBy"), other.Key);
                        return false;
                    }
                }
            }

            errorText = string.Empty;
            return true;
        }

        protected override void OnOk()
        {
            string errorText = string.Empty;
            if (!Verify(NewValue, ref errorText))
            {
                ShowError(errorText);
                return;
            }
            base.OnOk();
        }

        private static bool TryParse(string text, out byte[] bytes)
        {
            bytes = null;
            IPAddress address;
            if (string.IsNullOrEmpty(text) || text.Trim().Split('.').Length != 4 || !IPAddress.TryParse(text.Trim(), out address)
                || address.AddressFamily != AddressFamily.InterNetwork)
                return false;
            bytes = address.GetAddressBytes();
            return true;
        }
    }
}
