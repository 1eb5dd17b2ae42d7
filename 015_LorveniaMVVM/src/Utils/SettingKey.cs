/*
 * Constant string names for preference settings, grouped in a preferences region, where each value
 * equals its constant's name.
 */
namespace Lorvenia.MVVM.Utils
{
    public static class SettingKey
    {
        #region preferences
        /// <summary>
        /// Being const, these values are compiled into calling code, so changing one needs its
        /// callers rebuilt.
        /// </summary>
        public const string AutoOutputPath = "AutoOutputPath";
        public const string ForceExportTemplate = "ForceExportTemplate";

        public const string ProjectZipName = "ProjectZipName";
        public const string CTZipName = "CTZipName";
        public const string ExtractedDirectoryExtension = "ExtractedDirectoryExtension";
        public const string DefaultExportLocationPattern = "DefaultExportLocationPattern";
        public const string WorkspaceRelativePaths = "WorkspaceRelativePaths";

        #endregion preferences
    }
}
