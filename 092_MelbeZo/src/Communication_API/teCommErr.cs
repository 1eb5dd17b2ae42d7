namespace Communication_API
{
    public enum teCommErr
    {
    }
}
