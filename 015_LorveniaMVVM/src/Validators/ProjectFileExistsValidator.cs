using System.IO;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Validators.Base;

namespace Lorvenia.MVVM.Validators
{
    /// <summary>
    /// The project file exists.
    /// </summary>
    public class ProjectFileExistsValidator : ValidatorBase
    {
        private readonly string _filePath;

        public ProjectFileExistsValidator(string filePath, IResourceService resourceService) : base(resourceService)
        {
            _filePath = filePath;
        }

        public override void Validate()
        {
            if (!File.Exists(_filePath))
            {
                Fail("ErrorProjectFileNotFound");
            }
        }
    }
}
