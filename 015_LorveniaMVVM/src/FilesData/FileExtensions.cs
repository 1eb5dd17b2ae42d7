/*
 * Holds file dialog filter strings as plain settable properties, with no defaults or checks.
 */
using Lorvenia.MVVM.Interface.FilesData;
using Lorvenia.MVVM.Interface.Services;

namespace Lorvenia.MVVM.FilesData
{
    public class FileExtensions : IFileExtensions
    {
        public string InputExtensionsFilter { get; set; }
        public string DictionaryExtensionsFilter { get; set; }
        public string P5ExtensionsFilter { get; set; }
        public string OutputFileExtensions { get; set; }
        /// <summary>
        /// ProjectResolverService.IsMappingProject splits this filter and the obsolete mapping
        /// filter on '|' and reads the second piece, so each needs at least one '|'; for example,
        /// "Workspace|*.abc" yields ".abc".
        /// </summary>
        public string MappingWorkspaceExtensionsFilter { get; set; }
        public string ConversionWorkspaceExtensionsFilter { get; set; }
        public string ObsoleteMappingWorkspaceExtensionsFilter { get; set; }
        public string ObsoleteConversionWorkspaceExtensionsFilter { get; set; }
    }
}
