using System.Collections.Generic;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Interface.Progress;

namespace Lorvenia.SettingConverter.Interface
{
    /// <summary>
    /// Loads the input, default and template files, then converts, reporting progress and
    /// collecting errors through IOperationProgress.
    /// </summary>
    public interface IConverter : IOperationProgress
    {
        IConverterSettings Settings { get; }

        void SetLanguage(string language);
        IEnumerable<IConversionTemplateInfo> GetConversionTemplateList();

        /// <summary>
        /// Attempts to load the input XML file with
        /// the specified file path as the input file
        /// for the current conversion.
        /// </summary>
        /// <param name="filePath">The input XML file path.</param>
        /// <returns>True if load is successful.</returns>
        bool LoadInputFile(string filePath);

        /// <summary>
        /// Attempts to load the default XML file with
        /// the specified file path as the default file
        /// for the current conversion.
        /// </summary>
        /// <param name="filePath">The default XML file path.</param>
        /// <returns>True if load is successful.</returns>
        bool LoadDefaultFile(string filePath);

        /// <summary>
        /// Attempts to load the conversion template XML file with
        /// the specified file path as the input file
        /// to be used for the current conversion.
        /// </summary>
        /// <param name="filePath">The conversion template XML file path.</param>
        /// <returns>True if load is successful.</returns>
        bool LoadConversionTemplate(string filePath);

        /// <summary>
        /// Attempts to perform the conversion with the loaded
        /// input file and conversion template file.
        /// If a valid output XML file path is specified,
        /// saves the resulting output XML to a file.
        /// If valid conversion report file path is specified,
        /// saves the conversion report to a file.
        /// </summary>
        /// <param name="outputFilePath">The optional output XML file path.</param>
        /// <param name="reportFilePath">The optional conversion report file path.</param>
        /// <returns>True if conversion is successful.</returns>
        bool Convert(string outputFilePath, string reportFilePath);
    }
}
