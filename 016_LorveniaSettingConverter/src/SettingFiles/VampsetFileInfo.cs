/*
 * Immutable holder for one group name string, set at construction.
 */
namespace Lorvenia.SettingConverter.SettingFiles
{
    public class VampsetFileInfo
    {
        public string LedNamesGroupName { get; }

        public VampsetFileInfo(string ledNamesGroupName)
        {
            LedNamesGroupName = ledNamesGroupName;
        }
    }
}
