/// <summary>
/// Thirteen version numbers: six Ist fields, six Soll fields and SwWinFpc. InitSoftwareVersionen
/// sets each of them to 32767.0.
/// </summary>
public class SoftwareVersionenType
{
	public double SwDatenmodellIst;

	public double SwBetriebssystemIst;

	public double SwGeraetIst;

	public double SwIlsaIst;

	public double SwEwiIst;

	public double SwAnalogIst;

	public double SwDatenmodellSoll;

	public double SwBetriebssystemSoll;

	public double SwGeraetSoll;

	public double SwIlsaSoll;

	public double SwEwiSoll;

	public double SwAnalogSoll;

	public double SwWinFpc;
}
