/*
 * Looks up a device in a list by name, identifier, number or file name, and derives related file
 * names from the selection. Each search compares against a field already set on Schutzgeraet, so
 * Schutzgeraet must not be null, and the caller sets Name or Kennung before searching. SetName or
 * SucheMitDateiname can set the name. Dispose drops the list and the selection and frees the
 * EEPROM ini handle block through Module1.
 */
using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

/// <summary>
/// Holds the device-type list and the currently selected device; each Suche method replaces
/// Schutzgeraet with a copy of the matching list entry.
/// </summary>
public partial class SchutzgeraetType : IDisposable
{
	/// <summary>
	/// A static block shared by every instance; GetEEPromIniDateiname returns this pointer.
	/// </summary>
	protected unsafe static sbyte* EEPromIniDatei = (sbyte*)Module1.AllocateBlock(256ul);

	readonly private SoftwareVersionenType SoftwareVersionen;

	readonly private GeraeteKenndatenType GeraeteKenndaten;

	readonly private KalibrierungsDatenType KalibrierungsDaten;

	readonly private ZusatzSachKNummernType ZusatzSachKNummern;

	protected unsafe IniFileHandle* EEPromIniDateiPtr;

	protected int EEPromIniDateiFileStatus;

	protected int EEPromIniDateiAllocStatus;

	protected int EEPromIniDateiZeilenGelesen;

	protected int EEPromIniDateiZeilenAnzahl;

	protected unsafe _iobuf* EEPromIniDateiFp;

	protected int EEPromIniDateiSpeicherBelegt;

	protected GeraeteListeType[] GeraeteListe;

	protected GeraeteListeType Schutzgeraet;

	/// <summary>
	/// Each search scans indexes 0 to SchutzgeraeteAnzahl-1, so this count must not exceed the
	/// length of GeraeteListe.
	/// </summary>
	protected int SchutzgeraeteAnzahl;

	protected int ListeAllocStatus;

	protected int GeraeteAllocStatus;

	/// <summary>
	/// Releases nothing when disposing is false.
	/// </summary>
	protected unsafe virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
	{
		if (disposing)
		{
			FreeResources();
		}
	}

	public void Dispose()
	{
		Dispose(true);
		GC.SuppressFinalize((object)this);
	}

	unsafe public string Dateipfad()
	{
		return Schutzgeraet.Dateipfad;
	}

	unsafe public string Dateiname()
	{
		return Schutzgeraet.Dateiname;
	}

	unsafe public string IntDateiname()
	{
		return Schutzgeraet.IntDateiname;
	}

	unsafe public string LeisteName()
	{
		return Schutzgeraet.LeisteName;
	}

	unsafe public string TabellenName()
	{
		return Schutzgeraet.TabellenName;
	}

	unsafe public string BauzustandName()
	{
		return Schutzgeraet.BauzustandName;
	}

	unsafe public string BinDatenmodellName()
	{
		return Schutzgeraet.BinDatenmodellName;
	}

	unsafe public string Name()
	{
		return Schutzgeraet.Name;
	}

	unsafe public int SetName(string Name)
	{
		// A name must be exactly five characters, the length that SucheMitDateiname cuts from a
		// file name. Any other length stores P???? and returns -1.
		if (Name.Length == 5)
		{
			Schutzgeraet.Name = Name;
			return 0;
		}
		Schutzgeraet.Name = "P????";
		return -1;
	}

	unsafe public string Version()
	{
		return Schutzgeraet.Version;
	}

	unsafe public string Kennung()
	{
		return Schutzgeraet.Kennung;
	}

	public int ListeStatus()
	{
		return ListeAllocStatus;
	}

	public int GeraeteStatus()
	{
		return GeraeteAllocStatus;
	}

	unsafe public IniFileHandle* GetEEPromIniDateiPtr()
	{
		return EEPromIniDateiPtr;
	}

	/// <summary>
	/// Returns the count of lines read, not EEPromIniDateiZeilenAnzahl.
	/// </summary>
	public int GetEEPromIniDateiZeilenAnzahl()
	{
		return EEPromIniDateiZeilenGelesen;
	}

	unsafe public sbyte* GetEEPromIniDateiname()
	{
		return EEPromIniDatei;
	}

	unsafe public SoftwareVersionenType GetSoftwareVersionen()
	{
		return SoftwareVersionen;
	}

	public void SetSoftwareVersionen(SoftwareVersionenType SwVerPtr)
	{
	}

	/// <summary>
	/// Sets all thirteen fields of the passed object to 32767.0, not the fields of this object's
	/// own SoftwareVersionen.
	/// </summary>
	public void InitSoftwareVersionen(SoftwareVersionenType SwVerPtr)
	{
		SwVerPtr.SwDatenmodellIst = 32767.0;
		SwVerPtr.SwBetriebssystemIst = 32767.0;
		SwVerPtr.SwGeraetIst = 32767.0;
		SwVerPtr.SwIlsaIst = 32767.0;
		SwVerPtr.SwEwiIst = 32767.0;
		SwVerPtr.SwAnalogIst = 32767.0;
		SwVerPtr.SwDatenmodellSoll = 32767.0;
		SwVerPtr.SwBetriebssystemSoll = 32767.0;
		SwVerPtr.SwGeraetSoll = 32767.0;
		SwVerPtr.SwIlsaSoll = 32767.0;
		SwVerPtr.SwEwiSoll = 32767.0;
		SwVerPtr.SwAnalogSoll = 32767.0;
		SwVerPtr.SwWinFpc = 32767.0;
	}

	unsafe public GeraeteKenndatenType GetGeraeteKenndatenListe()
	{
		return GeraeteKenndaten;
	}

	public void SetGeraeteKenndatenListe(GeraeteKenndatenType GerKennPtr)
	{
	}

	unsafe public ZusatzSachKNummernType GetAlleZusatzSachKNummern()
	{
		return ZusatzSachKNummern;
	}

	public void SetAlleZusatzSachKNummern(ZusatzSachKNummernType HelpPtr)
	{
	}

	unsafe public ZusatzSachKNummernType GetZusatzSachKNummernPtr()
	{
		return ZusatzSachKNummern;
	}

	/// <summary>
	/// Scans the list with culture-sensitive CompareTo, and the first match wins, so a duplicate
	/// later in the list is never selected. On no match it returns -1 and leaves Schutzgeraet
	/// unchanged.
	/// </summary>
	unsafe public int SucheGeraetMitName()
	{
		int index = 0;
		while (index < SchutzgeraeteAnzahl)
		{
			if (GeraeteListe[index].Name.CompareTo(Schutzgeraet.Name) == 0)
			{
				Schutzgeraet = GeraeteListe[index].Kopie();
				return 0;
			}
			index++;
		}
		return -1;
	}

	/// <summary>
	/// Same scan as SucheGeraetMitName, keyed on the Kennung already set on Schutzgeraet.
	/// </summary>
	unsafe public int SucheGeraetMitKennung()
	{
		int index = 0;
		while (index < SchutzgeraeteAnzahl)
		{
			if (GeraeteListe[index].Kennung.CompareTo(Schutzgeraet.Kennung) == 0)
			{
				Schutzgeraet = GeraeteListe[index].Kopie();
				return 0;
			}
			index++;
		}
		return -1;
	}

	/// <summary>
	/// Returns 0 on success, -1 if the name is not in the list, -2 if the file name is not exactly
	/// 12 characters long.
	/// </summary>
	unsafe public int SucheMitDateiname(string DateinamePfad)
	{
		string dateiname;
		int length;
		FileInfo fileInfo;
		dateiname = new FileInfo(DateinamePfad).Name;
		// Dateiname is overwritten before the length check, so it changes even when the method
		// returns -2.
		Schutzgeraet.Dateiname = dateiname.ToUpper();
		length = Schutzgeraet.Dateiname.Length;
		// Substring(1, 5) needs at least 6 characters and Substring(9, 3) needs exactly 12, so
		// only 12-character names are accepted.
		if (length == 12)
		{
			Schutzgeraet.Name = Schutzgeraet.Dateiname.Substring(1, 5);
			// On a miss, Name and Dateiname are already overwritten on the current selection. On a
			// hit, Schutzgeraet becomes a fresh list copy, so the file fields below must be set
			// again.
			if (SucheGeraetMitName() < 0)
			{
				return -1;
			}
			fileInfo = new FileInfo(DateinamePfad);
			Schutzgeraet.Dateipfad = fileInfo.DirectoryName.ToUpper();
			fileInfo = new FileInfo(DateinamePfad);
			Schutzgeraet.Dateiname = fileInfo.Name.ToUpper();
			// Each derived name swaps only the first character: D12345AB.678 gives B12345AB.678,
			// K12345AB.678 and so on, with Name 12345 and Version 678.
			Schutzgeraet.IntDateiname = "B" + Schutzgeraet.Dateiname.Substring(1, Schutzgeraet.Dateiname.Length - 1);
			Schutzgeraet.LeisteName = "K" + Schutzgeraet.Dateiname.Substring(1, Schutzgeraet.Dateiname.Length - 1);
			Schutzgeraet.TabellenName = "T" + Schutzgeraet.Dateiname.Substring(1, Schutzgeraet.Dateiname.Length - 1);
			Schutzgeraet.SortDateiname = "Y" + Schutzgeraet.Dateiname.Substring(1, Schutzgeraet.Dateiname.Length - 1);
			Schutzgeraet.BauzustandName = "C" + Schutzgeraet.Dateiname.Substring(1, Schutzgeraet.Dateiname.Length - 1);
			Schutzgeraet.BinDatenmodellName = "G" + Schutzgeraet.Dateiname.Substring(1, Schutzgeraet.Dateiname.Length - 1);
			Schutzgeraet.Version = Schutzgeraet.Dateiname.Substring(9, 3);
			return 0;
		}
		return -2;
	}

	/// <summary>
	/// Compares the three characters at positions 2 to 4 of each list name as integers, so 007
	/// matches 7. Entries holding ??? are skipped, and non-numeric text fails to match instead of
	/// throwing.
	/// </summary>
	unsafe public int SucheGeraetMitNummer(string Nummer)
	{
		int index = 0;
		while (index < SchutzgeraeteAnzahl)
		{
			string text = GeraeteListe[index].Name.Substring(2, 3);
			if (text != "???")
			{
				bool flag;
				try
				{
					int num2 = Convert.ToInt32(text);
					// Nummer is parsed again for each entry. Surrounding spaces are accepted, but
					// a value outside the int range throws OverflowException to the caller.
					flag = Convert.ToInt32(Nummer) == num2;
				}
				catch (ArgumentNullException)
				{
					flag = false;
				}
				catch (FormatException)
				{
					flag = false;
				}
				if (flag)
				{
					Schutzgeraet = GeraeteListe[index].Kopie();
					return 0;
				}
			}
			index++;
		}
		return -1;
	}

	/// <summary>
	/// Resets the counts and statuses to zero. The ini block is freed only when it is non-null and
	/// is then nulled, so a second call frees nothing.
	/// </summary>
	unsafe private void FreeResources()
	{
		if (GeraeteListe != null)
		{
			GeraeteListe = null;
		}
		GeraeteListeType val = Schutzgeraet;
		if (val != null)
		{
			IDisposable disposable = val as IDisposable;
			if (disposable != null)
			{
				disposable.Dispose();
			}
			Schutzgeraet = null;
		}
		SchutzgeraeteAnzahl = 0;
		ListeAllocStatus = 0;
		GeraeteAllocStatus = 0;
		IniFileHandle* pointer = EEPromIniDateiPtr;
		if (pointer != null)
		{
			Module1.FreeBlock((void*)pointer);
			EEPromIniDateiPtr = null;
			EEPromIniDateiAllocStatus = 0;
		}
	}
}
