using System;
using System.Diagnostics;
using System.IO;
using Studio.Data.Driver.IEC103DllWrapper;

namespace Studio.Data.Driver.File.Iec103
{
	public partial class AIec103BTCFile
	{
		/// <summary>
		/// Sends the BTC file FilePath\FileName to the device; returns the bridge's code (0 when
		/// sent).
		/// </summary>
		public override unsafe int Upload()
		{
			sbyte* pcFileName = Module1.ToAnsiString(Path.Combine(FilePath, FileName));
			try
			{
				fixed (int* pProgress = &m_iProgress)
				{
					return AIec103FileDll.Iec103SendBtcFile(pcFileName, 0, pProgress);
				}
			}
			catch (Exception ex)
			{
				Debug.WriteLine(nameof(AIec103BTCFile) + "::" + nameof(Upload) + "(): " + ex.Message);
				return -1;
			}
			finally
			{
				Module1.FreeAnsiString(pcFileName);
			}
		}
	}
}
