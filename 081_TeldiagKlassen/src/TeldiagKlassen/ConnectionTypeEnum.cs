namespace TeldiagKlassen
{
    /// <summary>
    /// Transport of a KommProzedurType: SerialKomm or EthernetKomm.
    /// </summary>
    public enum ConnectionTypeEnum
    {
        ConnTypeSerial,
        ConnTypeEthernet
    }
}
