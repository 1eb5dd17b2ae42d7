/*
 * Groups the application versions, directories, template, schema, transformation and report file
 * paths, language, VelraBex installation details, a reload switch and a logging switch that a
 * converter is configured with. Only ApplicationDataDir, Language, VelraBexDir, Reload and
 * EnableLogging have setters, and every other member is read-only through this interface. A change
 * to one settable member therefore has to go through the object that implements it, not through a
 * derived path property.
 */
namespace Lorvenia.SettingConverter.Interface
{
    public interface IConverterSettings
    {
        #region Dependent properties

        string ApplicationProductVersion { get; }

        string ApplicationFileVersion { get; }

        #endregion Dependent properties

        #region Independent properties

        string ApplicationDataDir { get; set; }

        string ConversionTemplatesDir { get; }

        string ConversionTemplateSchemasDir { get; }

        string ConversionTemplateSchemaFilePath { get; }

        string ConversionTemplateTransformationsDir { get; }

        string ConversionTemplateTransformationsFilePath { get; }

        string ConversionTemplateTransformationsSchemaFilePath { get; }

        string UnitTemplateFilePath { get; }

        string UnitTemplateSchemaFilePath { get; }

        string StandardReportTemplateFilePath { get; }

        string DiagnosticReportTemplateFilePath { get; }

        string Language { get; set; }

        #endregion Independent properties

        #region Setting files

        bool VelraBexInstalled { get; }

        string VelraBexProductVersion { get; }

        string VelraBexFileVersion { get; }

        string VelraBexDir { get; set; }

        string VelraBexDeviceLabelsDir { get; }

        #endregion Setting files

        #region Conversion

        bool Reload { get; set; }

        #endregion Conversion

        #region Diagnostic files

        bool EnableLogging { get; set; }

        #endregion Diagnostic files
    }
}
