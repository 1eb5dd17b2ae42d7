/*
 * String constants that name wizard pages, for use wherever a page is looked up or chosen by name.
 * Because they are const, each literal is compiled into every assembly that references it, so
 * changing a value requires rebuilding those callers.
 */
namespace TORVATRA.Wizard.Pages
{
    public static class PageNames
    {
        public const string AddSelectSource = "AddSelectSource";
        public const string AddSelectLanguage = "AddSelectLanguage";
        public const string AddSelectModels = "AddSelectModels";
        public const string RemoveSelectModels = "RemoveSelectModels";
        public const string ImportSelectFile = "ImportSelectFile";
        public const string ImportSelectMode = "ImportSelectMode";
        public const string ImportStartInfo = "ImportStartInfo";
        public const string ExportSelectFile = "ExportSelectFile";
        public const string ExportStartCreate = "ExportStartCreate";
        /// <summary>
        /// The stored value carries a Page suffix that the field name lacks, so code must use this
        /// constant rather than the field's name as text.
        /// </summary>
        public const string ExportSelectLanguage = "ExportSelectLanguagePage";
        public const string IndexModels = "IndexModels";
        public const string OperationProgress = "OperationProgress";
        public const string Welcome = "Welcome";
        public const string Error = "Error";
    }
}
