using Lorvenia.MVVM.Utils;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Validators.Base;

namespace Lorvenia.MVVM.Validators
{
    /// <summary>
    /// Mapping projects are opened only by the program started as administrator.
    /// </summary>
    public class AdminValidator : ValidatorBase
    {
        public AdminValidator(IResourceService resourceService) : base(resourceService)
        {
        }

        public override void Validate()
        {
            if (!StartupParameter.IsAdmin)
            {
                Fail(ResourceKey.ErrorOnlyOpenInAdminMode);
            }
        }
    }
}
