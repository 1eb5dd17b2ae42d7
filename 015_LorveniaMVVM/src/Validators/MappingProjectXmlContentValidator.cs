using System;
using System.IO;
using System.IO.Compression;
using Lorvenia.Data.Models;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Utils;
using Lorvenia.MVVM.Validators.Base;

namespace Lorvenia.MVVM.Validators
{
    /// <summary>
    /// The project file in the mapping project archive reads as a project.
    /// </summary>
    public class MappingProjectXmlContentValidator : ValidatorBase
    {
        private readonly string _filePath;
        private readonly IXmlService _xmlService;
        private readonly ISettingsService _settingsService;

        public MappingProjectXmlContentValidator(string filePath, IXmlService xmlService, IResourceService resourceService, ISettingsService settingsService) : base(resourceService)
        {
            _filePath = filePath;
            _xmlService = xmlService;
            _settingsService = settingsService;
        }

        public override void Validate()
        {
            using (ZipArchive archive = ZipFile.OpenRead(_filePath))
            using (var reader = new StreamReader(archive.GetEntry(_settingsService.Get("ProjectZipName") as string).Open()))
            {
                try
                {
                    _xmlService.Deserialize<ProjectModel>(reader.ReadToEnd());
                }
                catch (Exception)
                {
                    Fail(ResourceKey.MappingProjectFileIsDamaged);
                }
            }
        }
    }
}
