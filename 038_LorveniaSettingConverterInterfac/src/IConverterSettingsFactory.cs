/*
 * Produces an IConverterSettings instance without taking any arguments.
 */
namespace Lorvenia.SettingConverter.Interface
{
    public interface IConverterSettingsFactory
    {
        IConverterSettings Create();
    }
}
