namespace Lorvenia.MVVM.Interface.FilesData
{
    public interface IFileExtensions
    {
        string DictionaryExtensionsFilter { get; set; }

        string MappingWorkspaceExtensionsFilter { get; set; }

        string ObsoleteMappingWorkspaceExtensionsFilter { get; set; }

        string ConversionWorkspaceExtensionsFilter { get; set; }

        string ObsoleteConversionWorkspaceExtensionsFilter { get; set; }
    }
}
