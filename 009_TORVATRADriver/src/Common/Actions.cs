/*
 * Builds a callback that sets IsInstall on whatever model file it is given to one fixed value.
 */
using TORVATRA.Driver.Interface;
using System;

namespace TORVATRA.Driver.Common
{
    public static class Actions
    {
        public static Action<IModelFile> SetIsInstall(bool isInstall)
        {
            return (model) =>
            {
                model.IsInstall = isInstall;
            };
        }
    }
}
