using System.Collections.Generic;
using System.Threading;
using System.Windows.Forms;
using c32cs_net_wrapper;

namespace CommunicationsLib
{
  /// <summary>
  /// Asks the user for the device password and logs in with it: the password goes, as the
  /// legacy Courier login does, into cell 0x0002 of the device.
  /// </summary>
  public class cHandlePasswordEntry
  {
    private const int PASSWORD_CELL = 0x0002;

    private readonly cCourierInstance mCourierInstance;
    private readonly int mIEDAddress;
    private readonly Form mOwner;
    private readonly Dictionary<string, string> mDeviceInfo;
    private readonly AutoResetEvent mWait = new AutoResetEvent(false);
    private bool mAccepted;

    public cHandlePasswordEntry(cCourierInstance courierInstance, int iedAddress, Form owner,
        Dictionary<string, string> deviceInfo)
        : this(courierInstance, iedAddress, owner, deviceInfo, new List<string>())
    {
    }

    public cHandlePasswordEntry(cCourierInstance courierInstance, int iedAddress, Form owner,
        Dictionary<string, string> deviceInfo, List<string> userList)
    {
      mCourierInstance = courierInstance;
      mIEDAddress = iedAddress;
      mOwner = owner;
      mDeviceInfo = deviceInfo;
      PasswordEntryResult = eResponseCode.RESPONSE_SHOULD_NOT_RESPOND;
    }

    public bool CyberCellExists { get; set; }
    public int CSVersion { get; set; }
    public bool IsCSEd3WithoutSAT { get; set; }
    public eResponseCode PasswordEntryResult { get; private set; }

    /// <summary>
    /// passwordAccepted: a password was accepted before and the device asks again.
    /// </summary>
    public void Execute(bool passwordAccepted)
    {
      var args = new PasswordEventArgs(0, mDeviceInfo, CyberCellExists, 8, 0, -1);
      using (var dialog = new DeviceAuthenticationDialog(false, string.Empty, args))
      {
        if (dialog.ShowDialog(mOwner) != DialogResult.OK)
        {
          PasswordEntryResult = eResponseCode.CANCEL;
          return;
        }
        if (mCourierInstance == null || mCourierInstance.Courier == null)
        {
          PasswordEntryResult = eResponseCode.NO_DEVICE_CONNECTION;
          return;
        }
        object request = new c32cs_std_change_cell("Password", (byte)mIEDAddress, PASSWORD_CELL,
            new cePassword().Encode_password(dialog.Password ?? string.Empty));
        ((c32cs.Ic32cs_Request)request).Response += (owner, data, result) => { mAccepted = result; mWait.Set(); };
        mCourierInstance.Courier.Add_request(ref request);
        mWait.WaitOne();
        PasswordEntryResult = mAccepted ? eResponseCode.RESPONSE_OK : eResponseCode.RESPONSE_BAD;
      }
    }
  }
}
