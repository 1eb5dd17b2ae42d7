/*
 * Saves the diagnostic logs of an already opened IEC 103 file through the native library. Silent
 * mode can be requested at construction and applies to that save. On disposal the class releases
 * its own resources first and then the base.
 */
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System.Diagnostics;
using Studio.Data.Driver.Iec103;
using Studio.Data.Driver;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;


namespace Studio.Data.Driver.File.Iec103
{
	public partial class AIec103LogFileDiagnostic : AIec103LogFile
	{
		public AIec103LogFileDiagnostic([MarshalAs(UnmanagedType.U1)]bool silentMode) : this()
		{
			bool bInitialized = false;
			try
			{
				m_bSilentMode = silentMode;

				bInitialized = true;
			}
			finally 
			{
				if (bInitialized == false)
					base.Dispose(true);
			}
		}
		
		public AIec103LogFileDiagnostic()
		{
		}
		
		private void ReleaseResources()
		{
		}

    /// <summary> Download </summary>
    unsafe protected override int DownloadLogFile(sbyte* pFullPath, sbyte* pUserComment, int* pProgress, int* pCancel, sbyte* deviceSerialNumber)
    {
      // These preconditions are checked only in debug builds: the caller must pass non-null
      // pointers and an m_pFile that is present and opened.
      Debug.Assert(pFullPath != null);
      Debug.Assert(pUserComment != null);
      Debug.Assert(null != m_pFile);
      Debug.Assert(m_pFile.IsOpened());
      Debug.Assert(deviceSerialNumber != null);
      // Silent mode is switched on only around this save and is set back to false afterwards, so
      // later native calls are not silent. The native result is returned unchanged.
      AIec103FileDll.Iec103SetSilentMode(m_bSilentMode);
      int iRetVal = AIec103FileDll.Iec103SaveDiagnosticLogsC(m_pFile.FileId, pFullPath, pUserComment, pProgress, pCancel, deviceSerialNumber);
      AIec103FileDll.Iec103SetSilentMode(/* silent = */ false);
      return iRetVal;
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
