namespace Melrovex.Common
{
    /// <summary>
    /// A log that a library writes to once its host hands one in.
    /// </summary>
    public interface IAppLog
    {
        void Error(object message);
        void Info(object message);
        void Debug(object message);
        void Fatal(object message);
    }
}
