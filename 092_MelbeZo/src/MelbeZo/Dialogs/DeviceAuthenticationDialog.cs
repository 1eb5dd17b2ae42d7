using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using MelbeZo.Main;

namespace MelbeZo.Communication_Settings
{
    /// <summary>
    /// Asks the password (and, for role-based access, the user name) to log into a device; shows
    /// the device's data and the warning of the previous attempt.
    /// </summary>
    public class DeviceAuthenticationDialog : Form
    {
        private ComboBox cboUserName = new ComboBox();
        private TextBox txtPassword = new TextBox();

        public string Password { get { return txtPassword.Text; } }
        public string Username { get { return cboUserName.Text; } }
        public int UserIndex { get { return cboUserName.SelectedIndex; } }

        public DeviceAuthenticationDialog(Dictionary<string, string> deviceData, string passwordWarning, CSVersion csVersion)
            : this(null, deviceData, passwordWarning, -1, csVersion)
        {
        }

        public DeviceAuthenticationDialog(List<string> availableUsernames, Dictionary<string, string> deviceData,
                                          string passwordWarning, int userIndex, CSVersion csVersion)
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(360, 250);
            Text = Get(availableUsernames == null ? "DAD_DevicePassword_Title" : "DAD_DeviceLoginInformation_Title");

            int y = 12;
            foreach (KeyValuePair<string, string> item in deviceData ?? new Dictionary<string, string>())
            {
                Controls.Add(new Label { Text = item.Key + ": " + item.Value, Bounds = new Rectangle(12, y, 336, 18) });
                y += 20;
            }
            if (!string.IsNullOrEmpty(passwordWarning))
            {
                Controls.Add(new Label { Text = passwordWarning, Bounds = new Rectangle(12, y, 336, 36), ForeColor = Color.Red });
                y += 40;
            }
            if (availableUsernames != null)
            {
                Controls.Add(new Label { Text = Get("DAD_lblUserName"), Bounds = new Rectangle(12, y + 3, 100, 18) });
                cboUserName.SetBounds(120, y, 228, 21);
                cboUserName.DropDownStyle = ComboBoxStyle.DropDownList;
                cboUserName.Items.AddRange(availableUsernames.ToArray());
                if (userIndex >= 0 && userIndex < cboUserName.Items.Count)
                {
                    cboUserName.SelectedIndex = userIndex;
                }
                else if (cboUserName.Items.Count > 0)
                {
                    cboUserName.SelectedIndex = 0;
                }
                Controls.Add(cboUserName);
                y += 28;
            }
            Controls.Add(new Label { Text = Get("DAD_lblPassword"), Bounds = new Rectangle(12, y + 3, 100, 18) });
            txtPassword.SetBounds(120, y, 228, 21);
            txtPassword.UseSystemPasswordChar = true;
            Controls.Add(txtPassword);
            y += 36;
            Button btnOk = new Button { Text = Get("DAD_btnOk"), Bounds = new Rectangle(192, y, 75, 25), DialogResult = DialogResult.OK };
            Button btnCancel = new Button { Text = Get("DAD_btnCancel"), Bounds = new Rectangle(273, y, 75, 25), DialogResult = DialogResult.Cancel };
            AcceptButton = btnOk;
            CancelButton = btnCancel;
            Controls.AddRange(new Control[] { btnOk, btnCancel });
            ClientSize = new Size(360, y + 37);
        }

        private static string Get(string key)
        {
            return Program.m_ResourceManager.GetString(key);
        }
    }
}
