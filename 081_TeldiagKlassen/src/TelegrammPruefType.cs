/// <summary>
/// Field holder for one checked telegram: byte header and address fields, int time and code fields,
/// four offset bytes, two selector bytes and text. Daten is static, so every instance shares one
/// 256-byte buffer.
/// </summary>
public class TelegrammPruefType
{
	public static byte[] Daten = new byte[256];

	public byte DataUnit;

	public byte Adresse;
	public byte VdewTyp;
	public byte VdewInf;
	public byte AdrLo;
	public byte AdrHi;
	public byte Ursache;
	public byte ZusatzInfo;
	public byte WarnWert;
	public byte MesswertAnz;

	public int Wert;
	public int ZurueckweisungsCode;
	public int RelativZeit;
	public int Stunden;
	public int Minuten;
	public int Sekunden;
	public int StoerfallNr;
	public int ResultCode;
	public int AbbruchCode;
	public byte OffsetByte1;
	public byte OffsetByte2;
	public byte OffsetByte3;
	public byte OffsetByte4;
	public byte SelectorByteLo;
	public byte SelectorByteHi;
	public string strText;
}
