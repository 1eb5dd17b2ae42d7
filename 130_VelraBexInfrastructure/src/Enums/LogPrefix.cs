namespace VelraBex.Infrastructure.Enums
{
    /// <summary>
    /// Area tag written in front of every log line.
    /// </summary>
    public enum LogPrefix
    {
        Empty,
        App,
        ArchiveLog,
        COMMON,
        Common,
        CommonGui,
        Core,
        DataModel,
        Device,
        DeviceComm,
        DeviceService,
        Dsp,
        ET,
        G5,
        General,
        LOCAL,
        Log,
        LogicWorkspace,
        MODEL,
        OFF,
        P6,
        PC,
        Parser,
        RBEN,
        ReceiveLog,
        Service,
        Services,
        UI,
        VF2FileCommonPrefix
    }
}
