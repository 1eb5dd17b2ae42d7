using System;
using System.IO;

namespace VelraBex.Infrastructure.Consts
{
    /// <summary>
    /// Paths of the logic workbench project files.
    /// </summary>
    public static class ISaGRAFConsts
    {
        /// <summary>
        /// Folder beside the program holding the default logic project.
        /// </summary>
        public const string DefaultPxfDirectoryPath = "ISaGRAF";

        /// <summary>
        /// Default signals of a logic resource, in DefaultPxfDirectoryPath.
        /// </summary>
        public const string DefaultPxfFileName = "DefaultResource.xml";

        /// <summary>
        /// The solution the workbench imports into and exports from.
        /// </summary>
        public static readonly string IsagrafProjectPath =
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "VelraBex", "ISaGRAF", "Project", "Project.sln");
    }
}
