namespace VelraBex.Infrastructure.Enums
{
    public enum CustomMsgBoxImgType
    {
        None,
        Information,
        Question,
        Warning,
        Error
    }
}
