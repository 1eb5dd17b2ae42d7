using System;
using Lorvenia.MVVM.Interface.Services;

namespace Lorvenia.MVVM.Validators.Base
{
    /// <summary>
    /// A check of a project file before it is opened; Validate throws with the user message of
    /// the first rule broken.
    /// </summary>
    public abstract class ValidatorBase
    {
        protected ValidatorBase(IResourceService resourceService)
        {
            ResourceService = resourceService;
        }

        protected IResourceService ResourceService { get; }

        public abstract void Validate();

        protected void Fail(string messageKey)
        {
            throw new InvalidOperationException(ResourceService.Get(messageKey));
        }
    }
}
