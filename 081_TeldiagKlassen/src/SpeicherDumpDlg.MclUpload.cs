using System.ComponentModel;
using System.IO;

/// <summary>
/// The rest of SpeicherDumpDlg: the upload of the MCL file from the device memory into
/// MCLUploadFile.
/// </summary>
public partial class SpeicherDumpDlg
{
	public SpeicherDumpDlg(KommProzedurType KommProc, int MclVersion)
	{
		KommProcPtr = KommProc;
		m_iMclVersion = MclVersion;
		Schutzgeraet = new SchutzgeraetType();
		NormFcbInfo = new GeraeteType();
		EmpfTeleAuswertung = new TelegrammPruefType();
	}

	/// <summary>
	/// Opens the link anew; the device's name and data-model version become Geraetename and
	/// Geraeteversion. 0 when the device answered.
	/// </summary>
	protected unsafe int InitCom()
	{
		KommProcPtr.CloseCom();
		int result = KommProcPtr.SchnittstelleOefnen();
		if (result == 0)
		{
			Geraetename = KommProcPtr.deviceName;
			int i = 0;
			for (; i < KommProcPtr.dmodVersion.Length && i < 255; i++)
			{
				Geraeteversion[i] = (sbyte)KommProcPtr.dmodVersion[i];
			}
			Geraeteversion[i] = 0;
		}
		return result;
	}

	/// <summary>
	/// Reads the MCL file (its size from getMCLFileSize) from OffsetAdresse of the memory selected
	/// by SelectorAdresse and writes it to MCLUploadFile, reporting the progress in percent.
	/// Returns the number of bytes uploaded or a negative code; a cancelled worker throws
	/// OperationCancelledException.
	/// </summary>
	public int MCLUpload(BackgroundWorker worker, DoWorkEventArgs e)
	{
		int size = getMCLFileSize();
		if (size < 0)
		{
			KommProcPtr.CloseCom();
			return size;
		}
		byte[] datei = new byte[size];
		DumpElementType[] bereich = new DumpElementType[1];
		ByteGelesen = 0;
		while (ByteGelesen < size)
		{
			if (worker.CancellationPending)
			{
				e.Cancel = true;
				KommProcPtr.CloseCom();
				throw new OperationCancelledException();
			}
			int anzahl = System.Math.Min(KommProzedurType.SPEICHER_BLOCK_BYTES, size - ByteGelesen);
			int status = KommProcPtr.SpeicherBereichLesen((uint)(OffsetAdresse + ByteGelesen), (uint)SelectorAdresse, anzahl, bereich, 1, 0L);
			if (status < 0)
			{
				doProzedurEndeLabel(bereich);
				return status;
			}
			System.Buffer.BlockCopy(bereich[0].Daten, 0, datei, ByteGelesen, anzahl);
			ByteGelesen += anzahl;
			worker.ReportProgress((int)(100L * ByteGelesen / size));
		}
		KommProcPtr.CloseCom();
		File.WriteAllBytes(MCLUploadFile, datei);
		return ByteGelesen;
	}
}
