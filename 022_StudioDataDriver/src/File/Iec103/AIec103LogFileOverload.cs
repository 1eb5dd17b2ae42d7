/*
 * Starts overload recording for an opened IEC 103 file through the native library. The class owns
 * a native listen-transfer handle, which ReleaseResources destroys on disposal.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;

using Studio.Data.Driver.Iec103;
using Studio.Data.Driver;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.File.Iec103
{
  public partial class AIec103LogFileOverload : AIec103LogFile
  {
    public unsafe AIec103LogFileOverload()
    {
      bool bInitialized = false;
      try
      {
        // The handle starts as null, so ReleaseResources skips the destroy call when no handle was
        // ever created.
        m_bIsSelectionNecessary = true;
        m_pOverloadLog = null;

        bInitialized = true;
      }
      finally
      {
        if (bInitialized == false)
          base.Dispose(true);
      }
    }

    private unsafe void ReleaseResources()
    {
      if (m_pOverloadLog != null)
      {
        // A failure in the native destroy is caught and written only to debug output, so disposal
        // still reaches the base. The handle is cleared only when the destroy returns normally.
        try
        {
          AIec103FileDll.Iec103DestroyListenTransfer(m_pOverloadLog);
          m_pOverloadLog = null;
        }
        catch (Exception e)
        {
          Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103LogFileOverload::~AIec103LogFileOverload(): " + e.Message);
        }
      }
    }

    /// <summary> Download </summary>
    unsafe protected override int DownloadLogFile(sbyte* pFullPath, sbyte* pUserComment, int* pProgress, int* pCancel, sbyte* deviceSerialNumber)
    {
      Debug.Assert(pFullPath != null);
      Debug.Assert(pUserComment != null);
      Debug.Assert(null != m_pFile);
      Debug.Assert(m_pFile.IsOpened());
      // Only the file id and the target path reach the native call. The comment, progress, cancel
      // and serial-number arguments are not used here.
      return AIec103FileDll.Iec103StartOverloadRecordingGui(m_pFile.FileId, pFullPath);
    }

    [HandleProcessCorruptedStateExceptions]
    protected override void Dispose([MarshalAs(UnmanagedType.U1)]bool A_0)
    {
      if (A_0 != false)
      {
        try
        {
          ReleaseResources();
        }
        finally
        {
          base.Dispose(true);
        }
      }
      else
        base.Dispose(false);
    }

    private unsafe void* m_pOverloadLog;
  }
}
