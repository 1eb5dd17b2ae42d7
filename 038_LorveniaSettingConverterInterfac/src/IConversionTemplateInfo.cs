/*
 * Describes a conversion template's file, version, date and description, and tests input and
 * output devices for compatibility separately.
 */
namespace Lorvenia.SettingConverter.Interface
{
    public interface IConversionTemplateInfo
    {
        string FilePath { get; }
        string Version { get; }
        string Date { get; }
        string Description { get; }

        bool IsInputDeviceCompatible(IDevice device);

        bool IsOutputDeviceCompatible(IDevice device);
    }
}
