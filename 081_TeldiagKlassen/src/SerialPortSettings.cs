using System.IO.Ports;

/// <summary>
/// Groups port name, framing, speed and a millisecond timeout for SerialKomm.
/// </summary>
public class SerialPortSettings
{
	public int deviceAddress;

	public string ComNr;

	public int baudrate;
	public Parity parity;
	public int dataBits;

	public StopBits stopBits;

	public int timeout;

}
