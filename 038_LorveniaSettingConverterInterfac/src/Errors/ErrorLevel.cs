/*
 * Orders error severities from Info at 0 up to Fatal at 4.
 */
namespace Lorvenia.SettingConverter.Interface.Errors
{
    public enum ErrorLevel
    {
        Info = 0,
        Warning = 1,
        Error = 2,
        Exception = 3,
        Fatal = 4
    }
}
