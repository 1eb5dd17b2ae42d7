using System;
using Lorvenia.Data.Models;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Utils;
using Lorvenia.MVVM.Validators.Base;

namespace Lorvenia.MVVM.Validators
{
    /// <summary>
    /// The conversion project file reads as a project.
    /// </summary>
    public class ConversionProjectContentValidator : ValidatorBase
    {
        private readonly string _filePath;
        private readonly IXmlService _xmlService;

        public ConversionProjectContentValidator(string filePath, IXmlService xmlService, IResourceService resourceService) : base(resourceService)
        {
            _filePath = filePath;
            _xmlService = xmlService;
        }

        public override void Validate()
        {
            try
            {
                _xmlService.Load<ProjectModel>(_filePath);
            }
            catch (Exception)
            {
                Fail(ResourceKey.ProjectContentNotValid);
            }
        }
    }
}
