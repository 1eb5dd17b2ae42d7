/*
 * Plain holder for serial link settings: parity, response delay, timeouts, baud-rate index range,
 * device address range and debug options.
 */
using System.IO.Ports;

internal class ComDeviceDataType
{
	public int ResponseDelay;

	public string AusgabeComAktiv;

	public Parity ComParity;

	public bool AusgabeInMonitorDatei;

	public int StartBaudrateIndex;

	public int EndBaudrateIndex;

	public int StartGeraeteAdresse;

	public int EndGeraeteAdresse;

	public int DebugMode;

	public int SendeEmpfangsTimeout;

	public int NormierTimeout;

	public int BefehlsVerzoegerung;
}
