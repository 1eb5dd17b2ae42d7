using Lorvenia.SettingConverter.Interface;

namespace Lorvenia.SettingConverter
{
    /// <summary>
    /// Represents the converter factory.
    /// </summary>
    internal class ConverterFactory : IConverterFactory
    {
        /// <summary>
        /// Creates a new IConverter instance.
        /// </summary>
        /// <param name="settings">Converter settings.</param>
        /// <returns>A new IConverter instance.</returns>
        public IConverter Create(IConverterSettings settings)
        {
            // Each call builds a new converter from the settings supplied.
            return new Converter(settings);
        }
    }
}
