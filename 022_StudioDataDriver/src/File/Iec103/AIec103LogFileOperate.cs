/*
 * Saves the operating-data logs of an opened IEC 103 file through the native library. The path,
 * comment, progress and cancel pointers and the serial number pass straight through, and the
 * native code is returned as is.
 */
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using Studio.Data.Driver.Iec103;
using Studio.Data.Driver;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.File.Iec103
{
  public partial class AIec103LogFileOperate : AIec103LogFile
  {
    public AIec103LogFileOperate()
    {
    }

    private void ReleaseResources()
    {
    }

    /// <summary> Download </summary>
    unsafe protected override int DownloadLogFile(sbyte* pFullPath, sbyte* pUserComment, int* pProgress, int* pCancel, sbyte* deviceSerialNumber)
    {
      // These preconditions hold only in debug builds: all pointers must be non-null and m_pFile
      // must be present and opened.
      Debug.Assert(pFullPath != null);
      Debug.Assert(pUserComment != null);
      Debug.Assert(null != m_pFile);
      Debug.Assert(m_pFile.IsOpened());
      Debug.Assert(deviceSerialNumber != null);
      return AIec103FileDll.Iec103SaveOperatingDataLogsC(m_pFile.FileId, pFullPath, pUserComment, pProgress, pCancel, deviceSerialNumber);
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
  }
}
