namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// DNP3 protocol variants; Dnp3Unknown is the default value 0.
    /// </summary>
    public enum Dnp3Version
    {
        Dnp3Unknown,
        Dnp3Legacy,
        Dnp3Evol,
        Dnp3Ethernet,
        Dnp3Unsolicited,
        Dnp3Unsolicited23,
        Dnp3Unsolicited24,
        Dnp3V1,
        Dnp3V3,
        Dnp3Version31x,
        Dnp3SubstationTime,
        Dnp3IEC104
    }
}
