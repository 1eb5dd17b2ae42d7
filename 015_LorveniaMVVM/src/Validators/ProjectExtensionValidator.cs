using System;
using System.Linq;
using Lorvenia.MVVM.Interface.FilesData;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Validators.Base;

namespace Lorvenia.MVVM.Validators
{
    /// <summary>
    /// The project file has one of the project extensions.
    /// </summary>
    public class ProjectExtensionValidator : ValidatorBase
    {
        private readonly string _filePath;
        private readonly IFileExtensions _fileExtensions;

        public ProjectExtensionValidator(string filePath, IResourceService resourceService, IFileExtensions fileExtensions) : base(resourceService)
        {
            _filePath = filePath;
            _fileExtensions = fileExtensions;
        }

        public override void Validate()
        {
            // A filter reads "Description|*.ext"; the project may have any of the project extensions.
            string[] filters = { _fileExtensions.ConversionWorkspaceExtensionsFilter, _fileExtensions.ObsoleteConversionWorkspaceExtensionsFilter,
                _fileExtensions.MappingWorkspaceExtensionsFilter, _fileExtensions.ObsoleteMappingWorkspaceExtensionsFilter };
            bool known = filters.Where(x => !string.IsNullOrWhiteSpace(x) && x.Contains("|"))
                .Select(x => x.Split('|')[1].Replace("*", string.Empty))
                .Any(x => _filePath.EndsWith(x, StringComparison.OrdinalIgnoreCase));
            if (!known)
            {
                Fail("ErrorProjectFileExtension");
            }
        }
    }
}
