namespace VelraBex.Infrastructure.Enums
{
    public enum CustomMsgBoxResult
    {
        Unknown,
        Ok,
        Cancel,
        Yes,
        No
    }
}
