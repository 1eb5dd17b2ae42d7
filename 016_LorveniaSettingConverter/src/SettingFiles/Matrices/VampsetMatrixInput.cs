/*
 * Wraps one file parameter as a matrix input; the parameter is fixed at construction.
 */
namespace Lorvenia.SettingConverter.SettingFiles.Matrices
{
    public class VampsetMatrixInput
    {
        public VampsetFileParameter Setting { get; }

        public VampsetMatrixInput(VampsetFileParameter setting)
        {
            Setting = setting;
        }
    }
}
