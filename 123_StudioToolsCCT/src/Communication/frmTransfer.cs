using System;
using System.IO;
using System.Windows.Forms;
using c32cs_net_wrapper;
using UserCurveTool.Languages;

namespace CommunicationsLib
{
  /// <summary>
  /// Moves one curve file to or from a Courier device by domain block transfer and shows that it
  /// is under way; it closes itself when the device has answered.
  /// </summary>
  public class frmTransfer : Form
  {
    public enum eTransferType
    {
      SEND_TO_IED,
      RECEIVE_FROM_IED,
    }

    private readonly string mFilePath;
    private readonly eTransferType mTransferType;
    private readonly int mDomain;
    private readonly int mSubDomain;
    private readonly cCourierInstance mCourierInstance;
    private readonly int mIEDAddress;
    private readonly ProgressBar mProgress = new ProgressBar();

    public frmTransfer(string filePath, eTransferType transferType, int domain, int subDomain,
        cCourierInstance courierInstance, int iedAddress)
    {
      mFilePath = filePath;
      mTransferType = transferType;
      mDomain = domain;
      mSubDomain = subDomain;
      mCourierInstance = courierInstance;
      mIEDAddress = iedAddress;
      TransferResult = eResponseCode.RESPONSE_SHOULD_NOT_RESPOND;

      Text = LanguageResources.GetString("SendCurve");
      FormBorderStyle = FormBorderStyle.FixedDialog;
      StartPosition = FormStartPosition.CenterParent;
      ClientSize = new System.Drawing.Size(320, 40);
      mProgress.SetBounds(10, 10, 300, 20);
      Controls.Add(mProgress);
    }

    public eResponseCode TransferResult { get; private set; }

    /// <summary>
    /// Checks that there is a link and, for a download, a file to send.
    /// </summary>
    public bool PerformPreProcessing()
    {
      if (mCourierInstance == null || mCourierInstance.Courier == null)
      {
        TransferResult = eResponseCode.NO_DEVICE_CONNECTION;
        return false;
      }
      if (mTransferType == eTransferType.SEND_TO_IED && !File.Exists(mFilePath))
      {
        TransferResult = eResponseCode.FAIL;
        return false;
      }
      return true;
    }

    protected override void OnShown(EventArgs e)
    {
      base.OnShown(e);
      object request;
      if (mTransferType == eTransferType.SEND_TO_IED)
      {
        var download = new c32cs_Block_transfer_download("BlockDownload", Convert.ToByte(mIEDAddress), mFilePath,
            (uint)mDomain, (uint)mSubDomain, c32cs_block_transfer.Transfer_mode.Generic);
        download.Validate_model = false;
        download.Progress += OnProgress;
        request = download;
      }
      else
      {
        var upload = new c32cs_Block_transfer_upload("BlockUpload", Convert.ToByte(mIEDAddress), mFilePath,
            (uint)mDomain, (uint)mSubDomain, c32cs_block_transfer.Transfer_mode.Generic);
        upload.Progress += OnProgress;
        request = upload;
      }
      ((c32cs.Ic32cs_Request)request).Response += OnResponse;
      mCourierInstance.Courier.Add_request(ref request);
    }

    private void OnProgress(object sender, c32cs_progress_data progress)
    {
      BeginInvoke((MethodInvoker)delegate
      {
        mProgress.Maximum = Math.Max(1, (int)progress.Total_number_of_steps);
        mProgress.Value = Math.Min(mProgress.Maximum, (int)progress.Current_step);
      });
    }

    private void OnResponse(object owner, c32cs_data data, bool result)
    {
      BeginInvoke((MethodInvoker)delegate
      {
        if (result)
          TransferResult = eResponseCode.SUCCESS;
        else if (data != null && data.c32cs_response_code == (long)C32status.LAYER_CANCEL_OPERATION)
          TransferResult = eResponseCode.CANCEL;
        else
          TransferResult = eResponseCode.FAIL;
        DialogResult = DialogResult.OK;
        Close();
      });
    }
  }
}
