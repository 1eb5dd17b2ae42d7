/*
 * Progress-reporting base for setting files that stores the path of the file it works on.
 */
using Lorvenia.SettingConverter.Progress;

namespace Lorvenia.SettingConverter.SettingFiles
{
    public abstract class BaseFile : OperationProgress
    {
        public string FilePath { get; set; }

        protected BaseFile(string filePath)
        {
            FilePath = filePath;
        }
    }
}
