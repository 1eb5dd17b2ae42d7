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
        Dnp3IEC104,
        // Names the Courier DNP 3 document and its point dialogs use: the file versions, the
        // protocol editions and the Studio releases that wrote the file
        V1 = Dnp3V1,
        V2 = Dnp3IEC104 + 1,
        V3 = Dnp3V3,
        V4 = V2 + 1,
        V4_0,
        Dnp3_Version_1,
        Dnp3_Version_2,
        Dnp3_Version_3,
        Dnp3_Version_4,
        Dnp3_Version_5,
        Ver1999_s1998_1,
        Ver2005_s2005,
        Ver2005_Britevo8,
        Ver2009_s2009,
        Ver2009_Britevo8,
        Studio2_12,
        Studio2_13,
        Studio2_14_Full,
        Studio2_14_Lite,
        Studio2_15,
        DNP_VIRTUAL,
        DNP_NEW_1,
        DNP_NEW_2,
        DNP_NEW_3,
        DNP_2005
    }
}
