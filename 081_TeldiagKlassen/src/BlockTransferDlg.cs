/*
 * Reads and writes single device parameters, each addressed as AdrHi.AdrLo, through the
 * KommProcPtr communication object. On disposal it releases a native result-file object and the
 * Schutzgeraet object. Each transfer method starts with InitCom and continues only on a zero
 * result. It then makes one KommProcPtr read or write and treats a status as success only when it
 * is non-negative and neither 0 nor 112. Read results come from GetEmpfTeleAuswertung and are also
 * kept in EmpfTeleAuswertung.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

internal partial class BlockTransferDlg : IDisposable
{
	/// <summary>
	/// With true, the result file is released inside try, so Schutzgeraet is still disposed in the
	/// finally if the release throws; with false nothing is freed.
	/// </summary>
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

	protected int OffsetAdresse;

	protected int SelectorAdresse;

	protected int ByteAnzahl;

	protected int GesamtSoftwareStand;

	protected int Betriebsart;

	protected string BinDateiName;

	protected string Geraetename;

	protected bool SchutzgeraetGefunden;

	protected bool AdresseImSchutzGefunden;

	protected unsafe ErgebnisDateiType* ErgebnisDateiPtr;

	/// <summary>
	/// Allocated once when the class is initialised and shared by all instances, like the other
	/// static 256-byte blocks below.
	/// </summary>
	protected static unsafe sbyte* Geraeteversion = (sbyte*)Module1.AllocateBlock(256ul);

	protected static unsafe sbyte* Geraeteversion_7XX = (sbyte*)Module1.AllocateBlock(256ul);

	protected static unsafe sbyte* MenueName = (sbyte*)Module1.AllocateBlock(256ul);

	protected static unsafe sbyte* ErgebnisDateiname = (sbyte*)Module1.AllocateBlock(256ul);

	protected static unsafe sbyte* ErgebnisPfad = (sbyte*)Module1.AllocateBlock(256ul);

	protected static unsafe sbyte* ErgebnisDatei = (sbyte*)Module1.AllocateBlock(256ul);

	protected static unsafe sbyte* UnterVerzeichnisName = (sbyte*)Module1.AllocateBlock(256ul);

	protected static unsafe sbyte* BenutzerName = (sbyte*)Module1.AllocateBlock(256ul);

	protected TelegrammPruefType EmpfTeleAuswertung;

	protected readonly SchutzgeraetType Schutzgeraet;

	protected int ComLesenAnzahl;

	protected GeraeteType NormFcbInfo;

	protected KommProzedurType KommProcPtr;

	protected int m_iMclVersion;

	/// <summary>
	/// After the native object is destructed and its block deleted, the pointer is set to null, so
	/// a second call skips the destruct and delete.
	/// </summary>
	private unsafe void ReleaseErgebnisDatei()
	{
		KommProcPtr = null;
		ErgebnisDateiType* datei = ErgebnisDateiPtr;
		// IsResultFileOpen returning 1 gates the CloseResultFile call; DestructResultFile and delete run whenever the pointer is non-null.
		if (Module1.IsResultFileOpen(datei) == 1L)
		{
			datei = ErgebnisDateiPtr;
			Module1.CloseResultFile(datei);
		}
		ErgebnisDateiType* current = ErgebnisDateiPtr;
		if (current != null)
		{
			Module1.DestructResultFile(current);
			Module1.delete(current, 1296ul);
			ErgebnisDateiPtr = null;
		}
	}

	/// <summary>
	/// Returns the numeric value, or -99999 when the reply is text and strData is non-null; the
	/// text is then in strData. With a null strData, a text reply throws instead.
	/// </summary>
	public int MPRead(int AdrHi, int AdrLo, ref string strData)
	{
		int result;
		// Exceptions from InitCom close the port before being rethrown, so a failed start does not
		// leave the link open.
		try
		{
			result = InitCom();
		}
		catch (IOException ex)
		{
			KommProcPtr.CloseCom();
			throw ex;
		}
		catch (ArgumentOutOfRangeException ex)
		{
			KommProcPtr.CloseCom();
			throw ex;
		}
		catch (ArgumentNullException ex)
		{
			KommProcPtr.CloseCom();
			throw ex;
		}
		catch (ArgumentException ex)
		{
			KommProcPtr.CloseCom();
			throw ex;
		}
		catch (InvalidOperationException ex)
		{
			KommProcPtr.CloseCom();
			throw ex;
		}
		if (result == 0)
		{
			int status = KommProcPtr.AdresseLesen(AdrHi, AdrLo, 0);
			if (status >= 0 && status != 112 && status != 0)
			{
				TelegrammPruefType telegrammPruefType = KommProcPtr.GetEmpfTeleAuswertung();
				EmpfTeleAuswertung = telegrammPruefType;
				// Abort code 117 sends the reply down the text path instead of returning Wert.
				if (telegrammPruefType.AbbruchCode == 117)
				{
					if (strData != null)
					{
						strData = "";
						int index = 0;
						// Copies bytes from the static TelegrammPruefType.Daten as characters up
						// to the first zero byte: Daten = {65, 66, 0} gives "AB", and a leading
						// zero leaves strData empty.
						if (TelegrammPruefType.Daten[0] != 0)
						{
							do
							{
								strData += (char)TelegrammPruefType.Daten[index];
								index++;
							}
							while (TelegrammPruefType.Daten[index] != 0);
						}
						KommProcPtr.CloseCom();
						return -99999;
					}
					// The port is closed on this path and on the numeric return path below,
					// like the error paths.
					KommProcPtr.CloseCom();
					throw new AccessViolationException(string.Concat(new object[]
					{
						"MP: ",
						AdrHi,
						".",
						AdrLo,
						" This parameter should return a string!"
					}));
				}
				else
				{
					// On a numeric reply, a given strData is cleared so it holds no text from an
					// earlier call.
					if (strData != null)
					{
						strData = "";
					}
					int wert = EmpfTeleAuswertung.Wert;
					KommProcPtr.CloseCom();
					return wert;
				}
			}
			else
			{
				KommProcPtr.CloseCom();
				throw new AccessViolationException("MP: " + AdrHi + "." + AdrLo + " Function group not configured or not available");
			}
		}
		KommProcPtr.CloseCom();
		throw new AccessViolationException();
	}

	/// <summary>
	/// The abort code is not checked here, so Wert is returned whatever the reply type; any failure
	/// throws.
	/// </summary>
	public int MPRead(int AdrHi, int AdrLo)
	{
		if (InitCom() == 0)
		{
			int status = KommProcPtr.AdresseLesen(AdrHi, AdrLo, 0);
			if (status >= 0 && status != 112 && status != 0)
			{
				KommProcPtr.CloseCom();
				TelegrammPruefType telegrammPruefType = KommProcPtr.GetEmpfTeleAuswertung();
				EmpfTeleAuswertung = telegrammPruefType;
				return telegrammPruefType.Wert;
			}
			KommProcPtr.CloseCom();
			throw new AccessViolationException("MP: " + AdrHi + "." + AdrLo + " Function group not configured or not available");
		}
		KommProcPtr.CloseCom();
		throw new AccessViolationException();
	}

	/// <summary>
	/// Returns -1 when InitCom fails and 0 when either of two write attempts succeeds; otherwise it
	/// throws.
	/// </summary>
	public int MPWrite(int AdrHi, int AdrLo, int wert)
	{
		if (InitCom() != 0)
		{
			return -1;
		}
		int secondCode;
		int firstCode;
		// The code order depends on wert: 0 and 1 try 41 then 40, and any other value tries 40
		// then 41, so wert = 5 passes 40 first.
		switch (wert)
		{
		default:
			firstCode = 40;
			secondCode = 41;
			break;
		case 0:
			firstCode = 41;
			secondCode = 40;
			break;
		case 1:
			firstCode = 41;
			secondCode = 40;
			break;
		}
		int status = KommProcPtr.AdresseSchreiben(AdrHi, AdrLo, wert, firstCode);
		if (status >= 0 && status != 112 && status != 0)
		{
			KommProcPtr.CloseCom();
			return 0;
		}
		status = KommProcPtr.AdresseSchreiben(AdrHi, AdrLo, wert, secondCode);
		if (status >= 0 && status != 112 && status != 0)
		{
			// On the second attempt a status of 100 passes the success test but is still reported
			// as a rejected operation.
			if (status != 100)
			{
				KommProcPtr.CloseCom();
				return 0;
			}
			KommProcPtr.CloseCom();
			throw new AccessViolationException("MP: " + AdrHi + "." + AdrLo + " Operation rejected");
		}
		KommProcPtr.CloseCom();
		throw new AccessViolationException("MP: " + AdrHi + "." + AdrLo + " Function group not configured or not available");
	}

	/// <summary>
	/// One text write with code 56; it returns -1 when InitCom fails and 0 on success, and throws
	/// otherwise.
	/// </summary>
	public int TextMPWrite(int AdrHi, int AdrLo, string wert)
	{
		if (InitCom() != 0)
		{
			return -1;
		}
		int status = KommProcPtr.AdresseSchreibenText(AdrHi, AdrLo, wert, 56);
		if (status >= 0 && status != 112 && status != 0)
		{
			KommProcPtr.CloseCom();
			return 0;
		}
		KommProcPtr.CloseCom();
		throw new AccessViolationException("MP: " + AdrHi + "." + AdrLo + " Function group not configured or not available");
	}

	public int MPSFWrite(ArrayList AdrHi, ArrayList AdrLo, ArrayList Wert, ArrayList Logik)
	{
		if (InitCom() != 0)
		{
			return -1;
		}
		int status;
		try
		{
			// An AccessViolationException from the list write closes the port before it is
			// rethrown.
			status = KommProcPtr.AdresseSchreibenSf(AdrHi, AdrLo, Wert, Logik, 53);
		}
		catch (AccessViolationException ex)
		{
			KommProcPtr.CloseCom();
			throw ex;
		}
		if (status >= 0 && status != 112 && status != 0)
		{
			KommProcPtr.CloseCom();
			return 0;
		}
		KommProcPtr.CloseCom();
		throw new AccessViolationException("MP: " + AdrHi + "." + AdrLo + " Function group not configured or not available");
	}

	/// <summary>
	/// Hands out the static buffer shared by all instances, not a copy.
	/// </summary>
	public unsafe sbyte* GetErgebnisDateiname()
	{
		return ErgebnisDatei;
	}

	/// <summary>
	/// Reads the fixed parameter 104.63 with code 40, reporting 50 percent progress after the read
	/// and 100 before returning.
	/// </summary>
	public string GetMCLFileVersionInfo(BackgroundWorker worker, DoWorkEventArgs e)
	{
		int result;
		try
		{
			result = InitCom();
		}
		catch (IOException ex)
		{
			throw ex;
		}
		catch (ArgumentOutOfRangeException ex)
		{
			throw ex;
		}
		catch (ArgumentNullException ex)
		{
			throw ex;
		}
		catch (ArgumentException ex)
		{
			throw ex;
		}
		catch (InvalidOperationException ex)
		{
			throw ex;
		}
		if (result != 0)
		{
			KommProcPtr.CloseCom();
			throw new InvalidOperationException("Device not ready");
		}
		int status = KommProcPtr.AdresseLesen(104, 63, 40);
		worker.ReportProgress(50);
		if (status >= 0 && status != 112 && status != 0)
		{
			TelegrammPruefType telegrammPruefType = KommProcPtr.GetEmpfTeleAuswertung();
			EmpfTeleAuswertung = telegrammPruefType;
			string text = Convert.ToString(telegrammPruefType.Wert);
			// A dot goes before the last digit, so Wert 123 gives "12.3".
			string version = text.Insert(text.Length - 1, ".");
			worker.ReportProgress(100);
			KommProcPtr.CloseCom();
			return version;
		}
		KommProcPtr.CloseCom();
		throw new InvalidOperationException("Device not ready");
	}

	/// <summary>
	/// Same read and formatting without progress reporting.
	/// </summary>
	public string GetMCLFileVersionInfo()
	{
		int result;
		try
		{
			result = InitCom();
		}
		catch (IOException ex)
		{
			throw ex;
		}
		catch (ArgumentOutOfRangeException ex)
		{
			throw ex;
		}
		catch (ArgumentNullException ex)
		{
			throw ex;
		}
		catch (ArgumentException ex)
		{
			throw ex;
		}
		catch (InvalidOperationException ex)
		{
			throw ex;
		}
		if (result == 0)
		{
			int status = KommProcPtr.AdresseLesen(104, 63, 40);
			if (status >= 0 && status != 112 && status != 0)
			{
				TelegrammPruefType telegrammPruefType = KommProcPtr.GetEmpfTeleAuswertung();
				EmpfTeleAuswertung = telegrammPruefType;
				string text = Convert.ToString(telegrammPruefType.Wert);
				string version = text.Insert(text.Length - 1, ".");
				KommProcPtr.CloseCom();
				return version;
			}
			KommProcPtr.CloseCom();
			throw new InvalidOperationException("Device not ready");
		}
		KommProcPtr.CloseCom();
		throw new InvalidOperationException("Device not ready");
	}

	public void SetSelOffsetByteAnz(int HelpSelector, int HelpOffset, int HelpByteAnzahl)
	{
		SelectorAdresse = HelpSelector;
		OffsetAdresse = HelpOffset;
		ByteAnzahl = HelpByteAnzahl;
	}
}
