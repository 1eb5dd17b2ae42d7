/*
 * Keeps addressing and size state for reading device memory, and finds the size of a file to
 * upload from a 4-byte header on the device. getMCLFileSize starts with InitCom, looks the device
 * up by name and version, then reads and checks the header. Its InitCom, lookup and read failures
 * end in doProzedurEndeLabel, which closes the port and the result file if open. Disposal releases
 * the native result file and the Schutzgeraet object. Static 256-byte buffers and the ByteGelesen
 * counter are shared across instances.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

public partial class SpeicherDumpDlg : IDisposable
{
	[HandleProcessCorruptedStateExceptions]
	protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool bDisposing)
	{
		if (bDisposing)
		{
			try
			{
				ReleaseErgebnisDatei();
				return;
			}
			finally
			{
				Schutzgeraet.Dispose();
			}
		}
	}

	public void Dispose()
	{
		Dispose(true);
		GC.SuppressFinalize(this);
	}

	protected unsafe sbyte* GeraeteTextPtr;

	protected unsafe sbyte* MenueTextPtr;

	protected uint OffsetAdresse;

	protected int SelectorAdresse;

	protected int GesamtSoftwareStand;

	protected int Betriebsart;

	protected string Geraetename;

	protected int SchutzgeraetGefunden;

	protected int AdresseImSchutzGefunden;

	protected unsafe ErgebnisDateiType* ErgebnisDateiPtr;

	protected static unsafe sbyte* DatModName = (sbyte*)Module1.AllocateBlock(256ul);

	protected static unsafe sbyte* Geraeteversion = (sbyte*)Module1.AllocateBlock(256ul);

	protected static unsafe sbyte* Geraeteversion_7XX = (sbyte*)Module1.AllocateBlock(256ul);

	protected static unsafe sbyte* MenueName = (sbyte*)Module1.AllocateBlock(256ul);

	protected static unsafe sbyte* ErgebnisDateiname = (sbyte*)Module1.AllocateBlock(256ul);

	protected static unsafe sbyte* ErgebnisPfad = (sbyte*)Module1.AllocateBlock(256ul);

	protected static unsafe sbyte* ErgebnisDatei = (sbyte*)Module1.AllocateBlock(256ul);

	protected static unsafe sbyte* UnterVerzeichnisName = (sbyte*)Module1.AllocateBlock(256ul);

	protected static unsafe sbyte* BenutzerName = (sbyte*)Module1.AllocateBlock(256ul);

	protected string MCLUploadFile;

	protected TelegrammPruefType EmpfTeleAuswertung;

	protected readonly SchutzgeraetType Schutzgeraet;

	protected int ComLesenAnzahl;

	protected GeraeteType NormFcbInfo;

	protected KommProzedurType KommProcPtr;

	protected int m_iMclVersion;

	public int ByteAnzahl;

	public unsafe int* ByteAnzahl2;

	public static int ByteGelesen;

	/// <summary>
	/// Nulling the pointer after delete lets a second call skip the destruct and delete.
	/// </summary>
	private unsafe void ReleaseErgebnisDatei()
	{
		KommProcPtr = null;
		ErgebnisDateiType* datei = ErgebnisDateiPtr;
		if (Module1.IsResultFileOpen(datei) == 1L)
		{
			datei = ErgebnisDateiPtr;
			Module1.CloseResultFile(datei);
		}
		ErgebnisDateiType* current = ErgebnisDateiPtr;
		if (current != null)
		{
			Module1.DestructResultFile(current);
			Module1.delete(current);
			ErgebnisDateiPtr = null;
		}
	}

	/// <summary>
	/// Returns the file size, a negative status from a failed step, -131 for a negative ByteAnzahl,
	/// or -132 for a size out of range.
	/// </summary>
	public unsafe int getMCLFileSize()
	{
		DumpElementType[] emptyBereich = null;
		DumpElementType[] bereich = new DumpElementType[1];
		if (ByteAnzahl < 0)
		{
			ByteAnzahl = 0;
			return -131;
		}
		int status = InitCom();
		if (status < 0)
		{
			doProzedurEndeLabel(emptyBereich);
			return status;
		}
		status = Schutzgeraet.SucheMitGeraetename(Geraetename, Geraeteversion);
		if (status < 0)
		{
			// PG88GeraeteTyp is set to 0 when the lookup fails and to 1 when it succeeds.
			Module1.PG88GeraeteTyp = 0;
			doProzedurEndeLabel(emptyBereich);
			return status;
		}
		Module1.PG88GeraeteTyp = 1;
		status = KommProcPtr.SpeicherBereichLesen(16380u, 0u, 4, bereich, 1, 0L);
		if (status < 0)
		{
			doProzedurEndeLabel(emptyBereich);
			return status;
		}
		byte[] daten = bereich[0].Daten;
		// Bytes 2 and 3 form a big-endian size: 0x12 and 0x34 give 4660. ByteAnzahl takes this
		// value even if the range check below rejects it.
		int fileSize = daten[2] * 256 + daten[3];
		ByteAnzahl = fileSize;
		int maxSize;
		// Version 2 allows sizes below 16384, and version 3 below 2097152. Any other version sets
		// the limit to 0, so every size returns -132.
		switch (m_iMclVersion)
		{
		default:
			maxSize = 0;
			break;
		case 2:
			maxSize = 16384;
			break;
		case 3:
			maxSize = 2097152;
			break;
		}
		if (fileSize < maxSize && fileSize >= 4)
		{
			return fileSize;
		}
		return -132;
	}

	public unsafe void doProzedurEndeLabel(DumpElementType[] EmpfSpeicherBereichPtr)
	{
		KommProcPtr.CloseCom();
		Module1.CloseResultFileIfOpen(ErgebnisDateiPtr);
	}

	public unsafe sbyte* GetErgebnisDateiname()
	{
		return ErgebnisDatei;
	}

	public void SetSelOffsetByteAnz(int HelpSelector, uint HelpOffset, int HelpByteAnzahl)
	{
		SelectorAdresse = HelpSelector;
		OffsetAdresse = HelpOffset;
		ByteAnzahl = HelpByteAnzahl;
	}

	public void SetMCLUploadFileName(string MCLFile)
	{
		MCLUploadFile = MCLFile;
	}

	public int getByteAnzahl()
	{
		return ByteAnzahl;
	}

	/// <summary>
	/// ByteGelesen is static, so every instance reports the same count.
	/// </summary>
	public int getByteGelesen()
	{
		return ByteGelesen;
	}
}
