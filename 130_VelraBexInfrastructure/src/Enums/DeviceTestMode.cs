namespace VelraBex.Infrastructure.Enums
{
    public enum DeviceTestMode
    {
        Off,
        On,
        Secured
    }
}
