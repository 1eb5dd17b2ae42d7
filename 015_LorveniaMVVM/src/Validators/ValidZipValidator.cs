using System;
using System.IO.Compression;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Utils;
using Lorvenia.MVVM.Validators.Base;

namespace Lorvenia.MVVM.Validators
{
    /// <summary>
    /// The mapping project file is a zip archive.
    /// </summary>
    public class ValidZipValidator : ValidatorBase
    {
        private readonly string _filePath;

        public ValidZipValidator(string filePath, IResourceService resourceService) : base(resourceService)
        {
            _filePath = filePath;
        }

        public override void Validate()
        {
            try
            {
                using (ZipFile.OpenRead(_filePath))
                {
                }
            }
            catch (Exception)
            {
                Fail(ResourceKey.MappingProjectFileIsDamaged);
            }
        }
    }
}
