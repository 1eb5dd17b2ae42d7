using System.IO.Compression;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Utils;
using Lorvenia.MVVM.Validators.Base;

namespace Lorvenia.MVVM.Validators
{
    /// <summary>
    /// The mapping project archive holds the project file.
    /// </summary>
    public class MappingProjectContentValidator : ValidatorBase
    {
        private readonly string _filePath;
        private readonly ISettingsService _settingsService;

        public MappingProjectContentValidator(string filePath, IResourceService resourceService, ISettingsService settingsService) : base(resourceService)
        {
            _filePath = filePath;
            _settingsService = settingsService;
        }

        public override void Validate()
        {
            using (ZipArchive archive = ZipFile.OpenRead(_filePath))
            {
                if (archive.GetEntry(_settingsService.Get("ProjectZipName") as string) == null)
                {
                    Fail(ResourceKey.MappingProjectFileIsDamaged);
                }
            }
        }
    }
}
