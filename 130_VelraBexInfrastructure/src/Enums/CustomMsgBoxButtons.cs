namespace VelraBex.Infrastructure.Enums
{
    public enum CustomMsgBoxButtons
    {
        Ok,
        OkCancel,
        YesNo,
        YesNoCancel
    }
}
