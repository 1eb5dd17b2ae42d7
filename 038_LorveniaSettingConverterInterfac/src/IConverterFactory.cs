/*
 * Builds an IConverter from a supplied IConverterSettings instance.
 */
namespace Lorvenia.SettingConverter.Interface
{
    public interface IConverterFactory
    {
        IConverter Create(IConverterSettings settings);
    }
}
