using Lorvenia.SettingConverter.Interface;

namespace Lorvenia.SettingConverter
{
    /// <summary>
    /// Represents the converter settings factory.
    /// </summary>
    internal class ConverterSettingsFactory : IConverterSettingsFactory
    {
        /// <summary>
        /// Creates a new IConverterSettings instance.
        /// </summary>
        /// <returns>A new IConverterSettings instance.</returns>
        public IConverterSettings Create()
        {
            // Each call builds new settings, so the registry and assembly are read again every
            // time.
            return new ConverterSettings();
        }
    }
}
