using System;
using System.Windows.Forms;
using CommunicationsLib;
using UserCurveTool.Languages;

namespace Studio.Tools.CCT.Communication
{
  /// <summary>
  /// The curve tool's connection configuration: the Courier serial options of CommunicationsLib
  /// and the address of the device.
  /// </summary>
  public class DialogConnections : Form
  {
    private readonly frmOptionsTab mOptions = new frmOptionsTab();
    private readonly NumericUpDown mAddress = new NumericUpDown();
    private readonly bool mReadOnly;

    /// <param name="settings">the connection shown first</param>
    /// <param name="selectedTab">the index of the connection type shown first</param>
    /// <param name="readOnly">true shows the settings without letting them be changed</param>
    public DialogConnections(ConnectionParametersAsSettings settings, int selectedTab, bool readOnly)
    {
      mReadOnly = readOnly;
      ConnectionType = settings.ConnectionType;
      if (Enum.IsDefined(typeof(ConnectionType), selectedTab))
        ConnectionType = (ConnectionType)selectedTab;

      Text = LanguageResources.GetString("ConnectionConfiguration");
      FormBorderStyle = FormBorderStyle.FixedDialog;
      StartPosition = FormStartPosition.CenterParent;
      MinimizeBox = false;
      MaximizeBox = false;

      mOptions.TopLevel = false;
      mOptions.FormBorderStyle = FormBorderStyle.None;
      mOptions.PopulateTabPages();
      mOptions.Location = new System.Drawing.Point(0, 0);
      mOptions.Enabled = !readOnly;
      Controls.Add(mOptions);
      mOptions.Show();

      int y = mOptions.Height + 8;
      var label = new Label { Text = "Address", AutoSize = true, Left = 8, Top = y + 3 };
      mAddress.SetBounds(80, y, 80, 20);
      mAddress.Minimum = 0;
      mAddress.Maximum = 255;
      mAddress.Value = Math.Max(0, Math.Min(255, settings.DeviceAddress));
      mAddress.Enabled = !readOnly;

      var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Left = mOptions.Width - 170, Top = y };
      var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Left = mOptions.Width - 85, Top = y };
      Controls.AddRange(new Control[] { label, mAddress, ok, cancel });
      AcceptButton = ok;
      CancelButton = cancel;
      ClientSize = new System.Drawing.Size(mOptions.Width, y + 32);
    }

    public ConnectionType ConnectionType { get; private set; }

    /// <summary>
    /// Copies what the user set into the given parameters; the Courier options are saved with them.
    /// </summary>
    public void GetConnectionFromMembers(ConnectionParameters parameters)
    {
      parameters.ConnectionType = ConnectionType;
      parameters.DeviceAddress = (int)mAddress.Value;
      if (!mReadOnly)
        mOptions.UpdateApplicationSettings();
    }
  }
}
