namespace VelraBex.Infrastructure.Enums
{
    public enum DeviceConnectCyberSecurityLevel
    {
        Cyber,
        AllMemory
    }
}
