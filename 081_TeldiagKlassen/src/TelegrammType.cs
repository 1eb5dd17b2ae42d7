using System;
using System.Diagnostics;
using System.Text;
using System.Threading;

/// <summary>
/// Link and application layer of the IEC 60870-5-103 master (the PC) towards one protection
/// device: builds the command telegrams into SendeTelegramm (Bef...), exchanges them over IKommPtr
/// (SendeEmpfange), and recognises (Erkenne...) and evaluates (Pruefe...) the reply telegram held in
/// EmpfangsTelegramm into EmpfTeleAuswertung.
/// Frames are FT 1.2: the single character E5, the fixed frame 10 C A CS 16, and the variable frame
/// 68 L L 68 C A TYP VSQ COT ADDR FUN INF data CS 16, whose checksum is the byte sum of C to the
/// last data byte. The proprietary telegrams carry the parameter address as FUN (AdrHi) and INF
/// (AdrLo) and their value from byte 12 on, low byte first.
/// </summary>
public class TelegrammType : IDisposable
{
	protected const int TRUE = 1;

	protected const int FALSE = 0;

	// Frame characters.
	public const byte FesteLaengeStart = 16;

	public const byte VariableLaengeStart = 104;

	public const byte EndeZeichen = 22;

	// Control field: PRM, FCB and FCV from the master; ACD and DFC from the device.
	public const byte Prm = 64;

	public const byte Fcb = 32;

	public const byte Fcv = 16;

	public const byte Acd = 32;

	public const byte Dfc = 16;

	public const byte FktRuecksetzenFcb = 7;

	public const byte FktSendenBestaetigen = 3;

	public const byte FktDatenKlasse1 = 10;

	public const byte FktDatenKlasse2 = 11;

	// VDEW (IEC 60870-5-103) type identifications.
	public const byte TypZeitMeldung = 1;

	public const byte TypRelativZeitMeldung = 2;

	public const byte TypMesswertRelativZeit = 4;

	public const byte TypIdentifikation = 5;

	public const byte TypGaEinleitung = 7;

	public const byte TypGaEnde = 8;

	public const byte TypVdewBefehl = 20;

	// Proprietary commands (see Module1.MmiTypToLannerel...).
	public const byte TypAdresseLesen = 140;

	public const byte TypAdresseAnalog = 144;

	public const byte TypAdresseEinAus = 232;

	public const byte TypAdresseText = 203;

	public const byte TypSpeicherBlockSchreiben = 200;

	public const byte TypSpeicherBlockLesen = 202;

	// Proprietary replies (see Module1.MmiTypToSpontanMldDtUr).
	public const byte TypDatenAdresse = 17;

	public const byte TypDatenEp = 105;

	public const byte TypDatenZeit = 13;

	public const byte TypDatenAnalog = 49;

	public const byte TypDatenText = 171;

	public const byte TypZaehler = 61;

	public const byte TypSpeicherBlock = 201;

	public const byte TypZurueckweisung = 126;

	public const byte TypUeberwachung = 127;

	public const byte TypBetriebsSpeicher = 160;

	public const byte TypDiagnoseSpeicher = 161;

	public const byte TypErrorliste = 162;

	// Causes of transmission.
	public const byte UrsacheRuecksetzenFcb = 3;

	public const byte UrsacheRuecksetzenKe = 4;

	public const byte UrsacheAnlauf = 5;

	public const byte UrsacheGa = 9;

	public const byte UrsacheGaEnde = 10;

	public const byte UrsacheBefehl = 20;

	public const byte UrsacheBefehlNegativ = 21;

	public const byte UrsacheSchreiben = 40;

	public const byte UrsacheSchreibenNegativ = 41;

	public const byte UrsacheLesen = 42;

	public const byte UrsacheLesenNegativ = 43;

	// Function type of the global VDEW requests.
	public const byte FunGlobal = 255;

	// Rejection codes (bytes 12 and 13 of the rejection telegram).
	public const int ZurueckweisungLoginErforderlich = 32912;

	public const int ZurueckweisungRechteFehlen = 32913;

	// Abort codes of the evaluated replies.
	public const int CodeKeineAntwort = 0;

	public const int CodeNegativ = 100;

	public const int CodeGueltig = 113;

	public const int CodeGaEnde = 116;

	public const int CodeText = 117;

	public const int CodeUeberwachung = -116;

	public byte[] SendeTelegramm;

	public byte[] EmpfangsTelegramm;

	public int SendeLaenge;

	public int EmpfangsLaenge;

	protected TelegrammPruefType EmpfTeleAuswertung;

	public IKomm IKommPtr;

	public int GeraeteAdresse;

	protected int ResponseDelay;

	protected int ComScanTimeout;

	protected int WarteZeit;

	protected int SchutzEmpfPufferVoll;

	protected int AdresseHiByte;

	protected int AdresseLoByte;

	protected GeraeteType GeraeteInfo;

	protected uint Offset;

	protected uint Selector;

	protected byte TeleByteAnzahl;

	protected byte[] BlockTransDaten;

	protected int BetriebsSpeicherUeberAktiv;

	protected int DiagnoseSpeicherUeberAktiv;

	protected int ErrorlisteUeberAktiv;

	protected int BetriebsMldAnzahl;

	protected int DiagnoseMldAnzahl;

	protected int ErrorMldAnzahl;

	protected bool ReadOnlyGeraet;

	private bool FcbBit;

	public TelegrammType(int Laenge)
		: this(Laenge, 1000, 5000, 0)
	{
	}

	/// <summary>
	/// SendEmpfTimeout limits one request and its polling, NormierTimeout the FCB normalisation,
	/// and WarteZeit is waited before every telegram sent.
	/// </summary>
	public TelegrammType(int Laenge, int SendEmpfTimeout, int NormierTimeout, int WarteZeit)
	{
		SendeTelegramm = new byte[Laenge];
		EmpfangsTelegramm = new byte[Laenge];
		EmpfTeleAuswertung = new TelegrammPruefType();
		GeraeteInfo = new GeraeteType();
		ResponseDelay = SendEmpfTimeout;
		ComScanTimeout = NormierTimeout;
		this.WarteZeit = WarteZeit;
	}

	protected virtual void Dispose(bool A_0)
	{
		if (A_0)
		{
			CloseCom();
		}
	}

	public void Dispose()
	{
		Dispose(true);
		GC.SuppressFinalize(this);
	}

	public TelegrammPruefType GetEmpfTeleAuswertung()
	{
		return EmpfTeleAuswertung;
	}

	public void CloseCom()
	{
		IKomm komm = IKommPtr;
		if (komm != null)
		{
			komm.Close();
			IKommPtr = null;
		}
	}

	// ---------------------------------------------------------------- frames

	public static byte Pruefsumme(byte[] Telegramm, int Start, int Anzahl)
	{
		int summe = 0;
		for (int i = Start; i < Start + Anzahl; i++)
		{
			summe += Telegramm[i];
		}
		return (byte)summe;
	}

	/// <summary>
	/// Control byte of a master telegram; the FCB toggles with every telegram that sets FCV.
	/// </summary>
	private byte SteuerByte(byte Funktion)
	{
		FcbBit = !FcbBit;
		return (byte)(Prm | Fcv | (FcbBit ? Fcb : 0) | Funktion);
	}

	protected void BaueFestenRahmen(byte Steuerung)
	{
		SendeTelegramm[0] = FesteLaengeStart;
		SendeTelegramm[1] = Steuerung;
		SendeTelegramm[2] = (byte)GeraeteAdresse;
		SendeTelegramm[3] = Pruefsumme(SendeTelegramm, 1, 2);
		SendeTelegramm[4] = EndeZeichen;
		SendeLaenge = 5;
	}

	/// <summary>
	/// Builds a variable frame (send/confirm) around the ASDU header and data.
	/// </summary>
	protected void BaueVariablenRahmen(byte Typ, byte Ursache, byte Fun, byte Inf, byte[] Daten)
	{
		int datenLaenge = (Daten == null) ? 0 : Daten.Length;
		int laenge = 8 + datenLaenge;
		SendeTelegramm[0] = VariableLaengeStart;
		SendeTelegramm[1] = (byte)laenge;
		SendeTelegramm[2] = (byte)laenge;
		SendeTelegramm[3] = VariableLaengeStart;
		SendeTelegramm[4] = SteuerByte(FktSendenBestaetigen);
		SendeTelegramm[5] = (byte)GeraeteAdresse;
		SendeTelegramm[6] = Typ;
		SendeTelegramm[7] = 129;
		SendeTelegramm[8] = Ursache;
		SendeTelegramm[9] = (byte)GeraeteAdresse;
		SendeTelegramm[10] = Fun;
		SendeTelegramm[11] = Inf;
		if (datenLaenge > 0)
		{
			Buffer.BlockCopy(Daten, 0, SendeTelegramm, 12, datenLaenge);
		}
		SendeTelegramm[4 + laenge] = Pruefsumme(SendeTelegramm, 4, laenge);
		SendeTelegramm[5 + laenge] = EndeZeichen;
		SendeLaenge = laenge + 6;
	}

	private static byte[] WertBytes(int Wert, int Anzahl)
	{
		byte[] bytes = new byte[Anzahl];
		for (int i = 0; i < Anzahl; i++)
		{
			bytes[i] = (byte)(Wert >> (8 * i));
		}
		return bytes;
	}

	/// <summary>
	/// Sends SendeTelegramm and receives one reply frame into EmpfangsTelegramm; returns its length,
	/// -1 when the link delivers nothing, -2 for a broken frame and -3 for a wrong checksum.
	/// </summary>
	public int SendeEmpfange()
	{
		if (WarteZeit > 0)
		{
			Thread.Sleep(WarteZeit);
		}
		Array.Clear(EmpfangsTelegramm, 0, EmpfangsTelegramm.Length);
		EmpfangsLaenge = 0;
		IKommPtr.WriteString(SendeTelegramm, SendeLaenge);
		if (!Empfangen(0, 1))
		{
			return -1;
		}
		switch (EmpfangsTelegramm[0])
		{
		case FesteLaengeStart:
			if (!Empfangen(1, 4))
			{
				return -1;
			}
			if (EmpfangsTelegramm[4] != EndeZeichen)
			{
				return -2;
			}
			if (EmpfangsTelegramm[3] != Pruefsumme(EmpfangsTelegramm, 1, 2))
			{
				return -3;
			}
			EmpfangsLaenge = 5;
			break;
		case VariableLaengeStart:
		{
			if (!Empfangen(1, 3))
			{
				return -1;
			}
			int laenge = EmpfangsTelegramm[1];
			if (EmpfangsTelegramm[2] != laenge || EmpfangsTelegramm[3] != VariableLaengeStart || laenge + 6 > EmpfangsTelegramm.Length)
			{
				return -2;
			}
			if (!Empfangen(4, laenge + 2))
			{
				return -1;
			}
			if (EmpfangsTelegramm[5 + laenge] != EndeZeichen)
			{
				return -2;
			}
			if (EmpfangsTelegramm[4 + laenge] != Pruefsumme(EmpfangsTelegramm, 4, laenge))
			{
				return -3;
			}
			EmpfangsLaenge = laenge + 6;
			break;
		}
		default:
			EmpfangsLaenge = 1;
			break;
		}
		return EmpfangsLaenge;
	}

	private bool Empfangen(int Start, int Anzahl)
	{
		byte[] puffer = new byte[Anzahl];
		int gelesen = 0;
		while (gelesen < Anzahl)
		{
			int anzahl = IKommPtr.ReadString(puffer, Anzahl - gelesen);
			if (anzahl <= 0)
			{
				return false;
			}
			Buffer.BlockCopy(puffer, 0, EmpfangsTelegramm, Start + gelesen, anzahl);
			gelesen += anzahl;
		}
		return true;
	}

	/// <summary>
	/// Shows the last exchange, sent and received telegram in hex, in the debug output.
	/// </summary>
	public void MonitorAusgabe()
	{
		Debug.WriteLine("TX: " + BitConverter.ToString(SendeTelegramm, 0, SendeLaenge) + "  RX: " + BitConverter.ToString(EmpfangsTelegramm, 0, EmpfangsLaenge));
	}

	// ---------------------------------------------------------------- commands

	/// <summary>
	/// Reset of the frame count bit; the device answers with its identification.
	/// </summary>
	public void BefNormFcb()
	{
		FcbBit = false;
		BaueFestenRahmen((byte)(Prm | FktRuecksetzenFcb));
	}

	public void LesenDatenKlasse1()
	{
		BaueFestenRahmen(SteuerByte(FktDatenKlasse1));
	}

	public void LesenDatenKlasse2()
	{
		BaueFestenRahmen(SteuerByte(FktDatenKlasse2));
	}

	public void BefAdresseLesen()
	{
		BaueVariablenRahmen(TypAdresseLesen, UrsacheLesen, (byte)AdresseHiByte, (byte)AdresseLoByte, null);
	}

	public void BefAdresseAnalog(int Wert)
	{
		BaueVariablenRahmen(TypAdresseAnalog, UrsacheSchreiben, (byte)AdresseHiByte, (byte)AdresseLoByte, WertBytes(Wert, 4));
	}

	public void BefAdresseEinAus(int Wert)
	{
		BaueVariablenRahmen(TypAdresseEinAus, UrsacheSchreiben, (byte)AdresseHiByte, (byte)AdresseLoByte, WertBytes(Wert, 2));
	}

	/// <summary>
	/// The text goes out as its length byte followed by its characters.
	/// </summary>
	public void BefAdresseText(string Wert)
	{
		byte[] text = Encoding.Default.GetBytes(Wert);
		byte[] daten = new byte[text.Length + 1];
		daten[0] = (byte)text.Length;
		Buffer.BlockCopy(text, 0, daten, 1, text.Length);
		BaueVariablenRahmen(TypAdresseText, UrsacheSchreiben, (byte)AdresseHiByte, (byte)AdresseLoByte, daten);
	}

	/// <summary>
	/// VDEW general command: Wert 0 switches off (DCO 1), 1 on (DCO 2); other values build nothing.
	/// </summary>
	public int BefVdewAdresseEinAus(int Wert)
	{
		if (Wert != 0 && Wert != 1)
		{
			return FALSE;
		}
		BaueVariablenRahmen(TypVdewBefehl, UrsacheBefehl, (byte)AdresseHiByte, (byte)AdresseLoByte, new byte[2] { (byte)(Wert + 1), 0 });
		return TRUE;
	}

	public void BefVdewGaRead()
	{
		BaueVariablenRahmen(TypGaEinleitung, UrsacheGa, FunGlobal, 0, new byte[1]);
	}

	/// <summary>
	/// The proprietary interrogation is addressed to the device's own function type.
	/// </summary>
	public void BefProprietaryGaRead()
	{
		BaueVariablenRahmen(TypGaEinleitung, UrsacheGa, (byte)GeraeteInfo.VdewTyp, 0, new byte[1]);
	}

	/// <summary>
	/// Memory block: offset (4 bytes), selector (2 bytes), byte count, then the bytes written.
	/// </summary>
	public void BefSpeicherBlockWrite()
	{
		byte[] daten = new byte[7 + TeleByteAnzahl];
		Buffer.BlockCopy(WertBytes((int)Offset, 4), 0, daten, 0, 4);
		Buffer.BlockCopy(WertBytes((int)Selector, 2), 0, daten, 4, 2);
		daten[6] = TeleByteAnzahl;
		Buffer.BlockCopy(BlockTransDaten, 0, daten, 7, TeleByteAnzahl);
		BaueVariablenRahmen(TypSpeicherBlockSchreiben, UrsacheSchreiben, 100, 127, daten);
	}

	public void BefSpeicherBlockRead()
	{
		byte[] daten = new byte[7];
		Buffer.BlockCopy(WertBytes((int)Offset, 4), 0, daten, 0, 4);
		Buffer.BlockCopy(WertBytes((int)Selector, 2), 0, daten, 4, 2);
		daten[6] = TeleByteAnzahl;
		BaueVariablenRahmen(TypSpeicherBlockLesen, UrsacheLesen, 100, 127, daten);
	}

	/// <summary>
	/// Device data type of a write for the MMI telegram type; VDEW types fall back to the general
	/// command.
	/// </summary>
	public int GetSendDataUnit(int TelegrammTyp)
	{
		int datenTyp = Module1.MmiTypToLannerelWriteBefDtSr(TelegrammTyp, ReadOnlyGeraet);
		if (datenTyp <= 0)
		{
			datenTyp = Module1.MmiTypToVdewWriteBefDtSr(TelegrammTyp);
		}
		return datenTyp;
	}

	// ---------------------------------------------------------------- link layer of the reply

	private int EmpfangsSteuerung()
	{
		switch (EmpfangsTelegramm[0])
		{
		case FesteLaengeStart:
			return EmpfangsTelegramm[1];
		case VariableLaengeStart:
			return EmpfangsTelegramm[4];
		default:
			return 0;
		}
	}

	/// <summary>
	/// The device has class 1 data waiting (ACD).
	/// </summary>
	public int ErkenneDatenKlasse1()
	{
		return ((EmpfangsSteuerung() & Acd) != 0) ? TRUE : FALSE;
	}

	/// <summary>
	/// The device's receive buffer is full (DFC): no new command until it is polled empty.
	/// </summary>
	public void ErkenneSchutzEmpfBufUeberlauf()
	{
		SchutzEmpfPufferVoll = ((EmpfangsSteuerung() & Dfc) != 0) ? 1 : 0;
	}

	// ---------------------------------------------------------------- recognition

	private bool IstDatenTelegramm()
	{
		return EmpfangsTelegramm[0] == VariableLaengeStart && EmpfangsTelegramm[3] == VariableLaengeStart;
	}

	private int Erkenne(byte Typ)
	{
		return (IstDatenTelegramm() && EmpfangsTelegramm[6] == Typ) ? TRUE : FALSE;
	}

	/// <summary>
	/// The standard function types; every other one is the device's proprietary range.
	/// </summary>
	private bool IstVdewFunktion()
	{
		switch (EmpfangsTelegramm[10])
		{
		case 128:
		case 160:
		case 176:
		case 192:
		case 254:
		case 255:
			return true;
		default:
			return false;
		}
	}

	public int ErkenneNormFcbMeldung()
	{
		byte ursache = EmpfangsTelegramm[8];
		return (Erkenne(TypIdentifikation) == TRUE && (ursache == UrsacheRuecksetzenFcb || ursache == UrsacheRuecksetzenKe || ursache == UrsacheAnlauf)) ? TRUE : FALSE;
	}

	public int ErkenneZurueckweisung()
	{
		return Erkenne(TypZurueckweisung);
	}

	public int ErkenneVdewDataUnit1()
	{
		return (Erkenne(TypZeitMeldung) == TRUE && IstVdewFunktion()) ? TRUE : FALSE;
	}

	public int ErkennePVdewDataUnit1()
	{
		return (Erkenne(TypZeitMeldung) == TRUE && !IstVdewFunktion()) ? TRUE : FALSE;
	}

	public int ErkenneVdewDataUnit2()
	{
		return (Erkenne(TypRelativZeitMeldung) == TRUE && IstVdewFunktion()) ? TRUE : FALSE;
	}

	public int ErkennePVdewDataUnit2()
	{
		return (Erkenne(TypRelativZeitMeldung) == TRUE && !IstVdewFunktion()) ? TRUE : FALSE;
	}

	public int ErkenneVdewDataUnit4()
	{
		return (Erkenne(TypMesswertRelativZeit) == TRUE && IstVdewFunktion()) ? TRUE : FALSE;
	}

	public int ErkennePVdewDataUnit4()
	{
		return (Erkenne(TypMesswertRelativZeit) == TRUE && !IstVdewFunktion()) ? TRUE : FALSE;
	}

	public int ErkenneLannerelDataUnit69()
	{
		return Erkenne(TypDatenEp);
	}

	public int ErkenneLannerelDataUnit11()
	{
		return Erkenne(TypDatenAdresse);
	}

	public int ErkenneLannerelDataUnit0D()
	{
		return Erkenne(TypDatenZeit);
	}

	public int ErkenneLannerelDataUnit31()
	{
		return Erkenne(TypDatenAnalog);
	}

	public int ErkenneLannerelDataUnitAB()
	{
		return Erkenne(TypDatenText);
	}

	public int ErkenneControlDataUnit42()
	{
		return Erkenne(66);
	}

	public int ErkenneControlDataUnit44()
	{
		return Erkenne(68);
	}

	public int ErkenneControlDataUnit46()
	{
		return Erkenne(70);
	}

	public int ErkenneControlDataUnit48()
	{
		return Erkenne(72);
	}

	public int ErkenneControlDataUnit49()
	{
		return Erkenne(73);
	}

	public int ErkenneControlDataUnit4F()
	{
		return Erkenne(79);
	}

	public int ErkenneZaehler()
	{
		return Erkenne(TypZaehler);
	}

	public int ErkenneUeberwachung()
	{
		return Erkenne(TypUeberwachung);
	}

	public int ErkenneSingleBlockTransferMeldung()
	{
		return Erkenne(TypSpeicherBlock);
	}

	public int ErkenneVdewGaMeld()
	{
		return (IstDatenTelegramm() && EmpfangsTelegramm[6] != TypGaEnde && EmpfangsTelegramm[8] == UrsacheGa && IstVdewFunktion()) ? TRUE : FALSE;
	}

	public int ErkenneVdewGaEndeMeld()
	{
		return (Erkenne(TypGaEnde) == TRUE && EmpfangsTelegramm[10] == FunGlobal) ? TRUE : FALSE;
	}

	public int ErkenneProprietaryGaMeld()
	{
		return (IstDatenTelegramm() && EmpfangsTelegramm[6] != TypGaEnde && EmpfangsTelegramm[8] == UrsacheGa && !IstVdewFunktion()) ? TRUE : FALSE;
	}

	public int ErkenneProprietaryGaEndeMeld()
	{
		return (Erkenne(TypGaEnde) == TRUE && EmpfangsTelegramm[10] != FunGlobal) ? TRUE : FALSE;
	}

	public int ErkenneBetriebsSpeicherDaten()
	{
		return (Erkenne(TypBetriebsSpeicher) == TRUE && EmpfangsTelegramm[8] != UrsacheGaEnde) ? TRUE : FALSE;
	}

	public int ErkenneBetriebsSpeicherEnde()
	{
		return (Erkenne(TypBetriebsSpeicher) == TRUE && EmpfangsTelegramm[8] == UrsacheGaEnde) ? TRUE : FALSE;
	}

	public int ErkenneDiagnoseSpeicherDaten()
	{
		return (Erkenne(TypDiagnoseSpeicher) == TRUE && EmpfangsTelegramm[8] != UrsacheGaEnde) ? TRUE : FALSE;
	}

	public int ErkenneDiagnoseSpeicherEnde()
	{
		return (Erkenne(TypDiagnoseSpeicher) == TRUE && EmpfangsTelegramm[8] == UrsacheGaEnde) ? TRUE : FALSE;
	}

	public int ErkenneErrorlisteDaten()
	{
		return (Erkenne(TypErrorliste) == TRUE && EmpfangsTelegramm[8] != UrsacheGaEnde) ? TRUE : FALSE;
	}

	public int ErkenneErrorlisteEnde()
	{
		return (Erkenne(TypErrorliste) == TRUE && EmpfangsTelegramm[8] == UrsacheGaEnde) ? TRUE : FALSE;
	}

	// ---------------------------------------------------------------- evaluation

	private int DatenLaenge()
	{
		return EmpfangsTelegramm[1] - 8;
	}

	/// <summary>
	/// Value of the data bytes from byte 12 on, low byte first (at most four bytes).
	/// </summary>
	private int DatenWert()
	{
		int anzahl = Math.Min(DatenLaenge(), 4);
		int wert = 0;
		for (int i = 0; i < anzahl; i++)
		{
			wert |= EmpfangsTelegramm[12 + i] << (8 * i);
		}
		return wert;
	}

	private static bool IstNegativ(byte Ursache)
	{
		return Ursache == UrsacheBefehlNegativ || Ursache == UrsacheSchreibenNegativ || Ursache == UrsacheLesenNegativ;
	}

	/// <summary>
	/// Takes the ASDU header into EmpfTeleAuswertung.
	/// </summary>
	private void PruefeKopf()
	{
		EmpfTeleAuswertung.DataUnit = EmpfangsTelegramm[6];
		EmpfTeleAuswertung.Ursache = EmpfangsTelegramm[8];
		EmpfTeleAuswertung.Adresse = EmpfangsTelegramm[9];
		EmpfTeleAuswertung.VdewTyp = EmpfangsTelegramm[10];
		EmpfTeleAuswertung.VdewInf = EmpfangsTelegramm[11];
		EmpfTeleAuswertung.AdrHi = EmpfangsTelegramm[10];
		EmpfTeleAuswertung.AdrLo = EmpfangsTelegramm[11];
	}

	/// <summary>
	/// A reply to a read or write of an address: its value, and a valid or negative code by its cause.
	/// </summary>
	private void PruefeAdressAntwort()
	{
		PruefeKopf();
		EmpfTeleAuswertung.Wert = DatenWert();
		EmpfTeleAuswertung.AbbruchCode = IstNegativ(EmpfangsTelegramm[8]) ? CodeNegativ : CodeGueltig;
	}

	/// <summary>
	/// A time-tagged VDEW message (DPI, four time bytes, SIN); it answers no request.
	/// </summary>
	private void PruefeZeitMeldung(bool RelativZeit)
	{
		PruefeKopf();
		byte[] t = EmpfangsTelegramm;
		int zeit = 13;
		EmpfTeleAuswertung.Wert = t[12] & 3;
		if (RelativZeit)
		{
			EmpfTeleAuswertung.RelativZeit = t[13] | (t[14] << 8);
			EmpfTeleAuswertung.StoerfallNr = t[15] | (t[16] << 8);
			zeit = 17;
		}
		int millisekunden = t[zeit] | (t[zeit + 1] << 8);
		EmpfTeleAuswertung.Sekunden = millisekunden / 1000;
		EmpfTeleAuswertung.Minuten = t[zeit + 2] & 63;
		EmpfTeleAuswertung.Stunden = t[zeit + 3] & 31;
		EmpfTeleAuswertung.ZusatzInfo = t[zeit + 4];
		EmpfTeleAuswertung.AbbruchCode = CodeKeineAntwort;
	}

	public void PruefeZurueckweisung()
	{
		PruefeKopf();
		EmpfTeleAuswertung.ZurueckweisungsCode = EmpfangsTelegramm[13] * 256 + EmpfangsTelegramm[12];
	}

	public int IsLoginRequired()
	{
		return (EmpfTeleAuswertung.ZurueckweisungsCode == ZurueckweisungLoginErforderlich) ? 1 : 0;
	}

	public int IsInsufficientRight()
	{
		return (EmpfTeleAuswertung.ZurueckweisungsCode == ZurueckweisungRechteFehlen) ? 1 : 0;
	}

	public void PruefeVdewDataUnit1()
	{
		PruefeZeitMeldung(false);
	}

	public void PruefePVdewDataUnit1()
	{
		PruefeZeitMeldung(false);
	}

	public void PruefeVdewDataUnit2()
	{
		PruefeZeitMeldung(true);
	}

	public void PruefePVdewDataUnit2()
	{
		PruefeZeitMeldung(true);
	}

	/// <summary>
	/// Measurands with relative time: the first measurand (value in bits 3 to 15) is kept.
	/// </summary>
	public void PruefeVdewDataUnit4()
	{
		PruefeKopf();
		EmpfTeleAuswertung.MesswertAnz = 1;
		EmpfTeleAuswertung.Wert = (short)(EmpfangsTelegramm[12] | (EmpfangsTelegramm[13] << 8)) >> 3;
		EmpfTeleAuswertung.RelativZeit = EmpfangsTelegramm[16] | (EmpfangsTelegramm[17] << 8);
		EmpfTeleAuswertung.StoerfallNr = EmpfangsTelegramm[18] | (EmpfangsTelegramm[19] << 8);
		EmpfTeleAuswertung.AbbruchCode = CodeKeineAntwort;
	}

	public void PruefePVdewDataUnit4()
	{
		PruefeVdewDataUnit4();
	}

	public void PruefeLannerelDataUnit69()
	{
		PruefeAdressAntwort();
	}

	public void PruefeLannerelDataUnit11()
	{
		PruefeAdressAntwort();
	}

	public void PruefeLannerelDataUnit31()
	{
		PruefeAdressAntwort();
	}

	/// <summary>
	/// Time synchronisation (CP56Time2a): answers no request.
	/// </summary>
	public void PruefeLannerelDataUnit0D()
	{
		PruefeKopf();
		int millisekunden = EmpfangsTelegramm[12] | (EmpfangsTelegramm[13] << 8);
		EmpfTeleAuswertung.Sekunden = millisekunden / 1000;
		EmpfTeleAuswertung.Minuten = EmpfangsTelegramm[14] & 63;
		EmpfTeleAuswertung.Stunden = EmpfangsTelegramm[15] & 31;
		EmpfTeleAuswertung.AbbruchCode = CodeKeineAntwort;
	}

	/// <summary>
	/// Text reply: length byte, then the characters; they go to strText and, zero terminated, to
	/// the shared Daten buffer.
	/// </summary>
	public void PruefeLannerelDataUnitAB()
	{
		PruefeKopf();
		int laenge = Math.Min(Math.Min((int)EmpfangsTelegramm[12], DatenLaenge() - 1), TelegrammPruefType.Daten.Length - 1);
		if (laenge < 0)
		{
			laenge = 0;
		}
		Buffer.BlockCopy(EmpfangsTelegramm, 13, TelegrammPruefType.Daten, 0, laenge);
		TelegrammPruefType.Daten[laenge] = 0;
		EmpfTeleAuswertung.strText = Encoding.Default.GetString(EmpfangsTelegramm, 13, laenge);
		EmpfTeleAuswertung.AbbruchCode = IstNegativ(EmpfangsTelegramm[8]) ? CodeNegativ : CodeText;
	}

	public void PruefeControlDataUnit42()
	{
		PruefeAdressAntwort();
	}

	public void PruefeControlDataUnit44()
	{
		PruefeAdressAntwort();
	}

	public void PruefeControlDataUnit46()
	{
		PruefeAdressAntwort();
	}

	public void PruefeControlDataUnit48()
	{
		PruefeAdressAntwort();
	}

	public void PruefeControlDataUnit49()
	{
		PruefeAdressAntwort();
	}

	public void PruefeControlDataUnit4F()
	{
		PruefeAdressAntwort();
	}

	/// <summary>
	/// Counter reading (four bytes): answers no request.
	/// </summary>
	public void PruefeZaehler()
	{
		PruefeKopf();
		EmpfTeleAuswertung.Wert = DatenWert();
		EmpfTeleAuswertung.AbbruchCode = CodeKeineAntwort;
	}

	/// <summary>
	/// The device reports a supervision state (warning value in byte 12); the running request ends.
	/// </summary>
	public void PruefeUeberwachung()
	{
		PruefeKopf();
		EmpfTeleAuswertung.WarnWert = EmpfangsTelegramm[12];
		EmpfTeleAuswertung.AbbruchCode = CodeUeberwachung;
	}

	/// <summary>
	/// Memory block reply: offset, selector, byte count and bytes (into Daten); TRUE when it answers
	/// the block requested (Offset, Selector).
	/// </summary>
	public int PruefeSingleBlockTransferMeldung()
	{
		PruefeKopf();
		byte[] t = EmpfangsTelegramm;
		EmpfTeleAuswertung.OffsetByte1 = t[12];
		EmpfTeleAuswertung.OffsetByte2 = t[13];
		EmpfTeleAuswertung.OffsetByte3 = t[14];
		EmpfTeleAuswertung.OffsetByte4 = t[15];
		EmpfTeleAuswertung.SelectorByteLo = t[16];
		EmpfTeleAuswertung.SelectorByteHi = t[17];
		EmpfTeleAuswertung.MesswertAnz = t[18];
		uint offset = (uint)(t[12] | (t[13] << 8) | (t[14] << 16) | (t[15] << 24));
		uint selector = (uint)(t[16] | (t[17] << 8));
		if (offset != Offset || selector != Selector || t[18] > DatenLaenge() - 7)
		{
			return FALSE;
		}
		Buffer.BlockCopy(t, 19, TelegrammPruefType.Daten, 0, t[18]);
		EmpfTeleAuswertung.AbbruchCode = IstNegativ(t[8]) ? CodeNegativ : CodeGueltig;
		return (EmpfTeleAuswertung.AbbruchCode == CodeGueltig) ? TRUE : FALSE;
	}

	public void PruefeVdewGaMeld()
	{
		PruefeKopf();
		EmpfTeleAuswertung.Wert = EmpfangsTelegramm[12] & 3;
		EmpfTeleAuswertung.AbbruchCode = CodeKeineAntwort;
	}

	public void PruefeVdewGaEndeMeld()
	{
		PruefeKopf();
		EmpfTeleAuswertung.AbbruchCode = CodeGaEnde;
	}

	public void PruefeProprietaryGaMeld()
	{
		PruefeVdewGaMeld();
	}

	public void PruefeProprietaryGaEndeMeld()
	{
		PruefeVdewGaEndeMeld();
	}
}
