/// <summary>
/// Connection parameters passed as one group to the EthernetKomm constructor.
/// </summary>
public class EthernetSettings
{
	public string IpAddress;
	public int DeviceAddress;
	public int BayAddress;
	public int Timeout;
	public int TcpPort;
}
